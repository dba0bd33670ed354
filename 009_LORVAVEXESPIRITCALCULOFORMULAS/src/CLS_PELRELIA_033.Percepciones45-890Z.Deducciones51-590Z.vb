' Computes individual concept amounts for one mTRABAJADOR in one mPERIODO from captured values
' (Capturado, Cap1 to Cap3), period dates, month accumulations in mANUALES and global limits in
' gPARAMS02. Each method writes its result into the shared mCONCEPTOS collection (Total, Exento,
' Gravado) and has no Return statement. p_45_ValesDespensa, p_50_AJUSTE_SUELDOS_NETOS_ and
' p_56B_RembolsoInfonavit add into the PSGR or PGR1 totals, which d_51_ISPT_ reads as its base, so
' they must run before it. d_51x_REGLAMENTO_86_PTU_ likewise reads the totals of 08A, 31, EX31,
' 31A and 16A. Every method catches its own exceptions and shows them in a message box, leaving
' whatever it had already written in the collection.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO

Partial Public Class CLS_PELRELIA_033 : Implements I_FORMULARIO

    ''' <summary>
    ''' Produces concepts 45, 49 and EX49 and adds to PSGR. The exempt part is capped by a monthly
    ''' limit that is reduced by what EX49 already accumulated this month. Only the part above the
    ''' exempt amount counts as taxable.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mPERIODOx As CLS_PERIODO = mPERIODO
            Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mANUALESx = mANUALES

            Dim MontoMensual As Double
            Dim TopeMensual As Double
            Dim MontoMensual_ManualX As Double
            ' The next line subtracts the difference DAUS minus DIASO, so DAUS lowers the count
            ' and DIASO raises it. For example, 15 DVIG days with DAUS 2 and DIASO 1 gives 14.
            Dim diasAPagar = mCONCEPTOSx("DVIG").Total + mCONCEPTOSx("DVAC").Total + mCONCEPTOSx("SEPD").Total + mCONCEPTOSx("DPEND").Total
            diasAPagar -= mCONCEPTOSx("DAUS").Total - mCONCEPTOSx("DIASO").Total
            ' An entry date inside the period replaces the day count with the days from entry to
            ' period end, both ends included. For example, entry on the 10th and a period ending
            ' on the 15th gives DateDiff 5 plus 1 = 6.
            If mTRABAJADORx.FechaIngreso >= mPERIODOx.FechaInicial And mTRABAJADORx.FechaIngreso <= mPERIODOx.FechaFinal Then
                diasAPagar = DateDiff(DateInterval.Day, mTRABAJADORx.FechaIngreso, mPERIODOx.FechaFinal) + 1
            End If

            Dim DiasAcumuladosManual = mANUALESx("DVIG").AcumuladoMensual + mANUALESx("DVAC").AcumuladoMensual + mANUALESx("SEPD").AcumuladoMensual + mANUALESx("DPEND").AcumuladoMensual
            DiasAcumuladosManual -= mANUALESx("DAUS").AcumuladoMensual - mANUALESx("DIASO").AcumuladoMensual

            Dim TopeDiarioX, SP_x, ValesXdia, TopeDiarioEx, TOPE_X_PERIODO_x As Double
            Dim ValesDespensaReales, ValesDespensaExentos As Double
            Dim DiasMesX = Date.DaysInMonth(Year(mPERIODOx.FechaInicial), Month(mPERIODOx.FechaInicial))


            ' TopeDiarioX follows the concept's AplicaUma text flag and drives the per-period cap.
            ' TopeDiarioEx follows the Exento_UMA flag and drives the exempt monthly cap, so the
            ' two can come from different parameters.
            TopeDiarioX = IIf(mCONCEPTOSx("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            TopeDiarioEx = IIf(mCONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' The per-period cap covers 15 days plus DPEND. For example, a daily limit of 100 with
            ' DPEND 2 gives 1700.
            TOPE_X_PERIODO_x = TopeDiarioX * (15 + mCONCEPTOSx("DPEND").Total)

            ' Exempt room is 30 daily limits minus the EX49 exempt amount already accumulated this
            ' month, floored at 0. For example, 100 × 30 = 3000 less 2000 accumulated leaves 1000,
            ' and 3500 accumulated leaves 0.
            TopeMensual = TopeDiarioEx * 30
            TopeMensual = TopeMensual - mANUALESx("EX49").AcumuladoMensual
            TopeMensual = IIf(TopeMensual <= 0, 0, TopeMensual)

            ValesDespensaReales = 0
            ' A captured Cap1 amount is taken as is, without the per-period cap. Only its exempt
            ' share is limited by TopeMensual.
            If mCONCEPTOSx("45").Capturado = True Then
                If mCONCEPTOSx("45").Cap1 <> 0 Then ValesDespensaReales = mCONCEPTOSx("45").Cap1 Else ValesDespensaReales = 0
                If ValesDespensaReales > TopeMensual Then
                    ValesDespensaExentos = TopeMensual
                Else
                    ValesDespensaExentos = ValesDespensaReales
                End If
            Else
                ' Category "S" companies outside the listed keys use the ValesDespensaSp rate on
                ' SueldoDiario × days. Inside the list, only 009 with TipoFactor SPB or SNB gets
                ' an amount. The other listed companies stay at 0, so nothing is written for them.
                If mTRABAJADORx.CategoriaFactor.Trim = "S" Then
                    If mTRABAJADORx.ClaveCompania.Trim <> "009" And mTRABAJADORx.ClaveCompania.Trim <> "012" And mTRABAJADORx.ClaveCompania.Trim <> "002" And mTRABAJADORx.ClaveCompania.Trim <> "003" And mTRABAJADORx.ClaveCompania.Trim <> "006" Then
                        SP_x = gPARAMS02.ValesDespensaSp
                        ValesDespensaReales = mTRABAJADORx.SueldoDiario * diasAPagar * SP_x
                    Else
                        ' Fixed amounts are prorated by the calendar days of the period's starting
                        ' month. For example, 160 in a 30-day month for 15 days gives 80.
                        If mTRABAJADORx.ClaveCompania.Trim = "009" And mTRABAJADORx.TipoFactor.Trim = "SPB" Then ValesDespensaReales = 160 / DiasMesX * diasAPagar
                        If mTRABAJADORx.ClaveCompania.Trim = "009" And mTRABAJADORx.TipoFactor.Trim = "SNB" Then ValesDespensaReales = 375 / DiasMesX * diasAPagar
                    End If

                Else
                    ' Other categories use ValesDespensaCp, except company 009, which uses a fixed
                    ' 0.08 rate. For example, SueldoDiario 500 × 0.08 × 15 = 600.
                    If mTRABAJADORx.ClaveCompania.Trim <> "009" Then
                        SP_x = gPARAMS02.ValesDespensaCp
                        ValesDespensaReales = mTRABAJADORx.SueldoDiario * diasAPagar * SP_x
                    ElseIf mTRABAJADORx.ClaveCompania.Trim = "009" Then
                        ValesDespensaReales = mTRABAJADORx.SueldoDiario * 0.08 * diasAPagar
                    End If
                End If
                ' On this computed path the per-period cap applies before the exempt split, so the
                ' exempt amount is the smaller of both caps.
                If ValesDespensaReales > TOPE_X_PERIODO_x Then ValesDespensaReales = TOPE_X_PERIODO_x
                If ValesDespensaReales > TopeMensual Then
                    ValesDespensaExentos = TopeMensual

                Else
                    ValesDespensaExentos = ValesDespensaReales

                End If
            End If

            ' A zero or negative result writes nothing, so 45, 49, EX49 and PSGR keep their prior
            ' values.
            If ValesDespensaReales > 0 Then
                mCONCEPTOSx("45").Total = ValesDespensaReales
                mCONCEPTOSx("45").Exento = ValesDespensaExentos
                ' 49 and EX49 both receive the exempt amount. EX49 is the concept whose
                ' AcumuladoMensual in mANUALES lowers TopeMensual above.
                mCONCEPTOSx("49").Total = ValesDespensaExentos
                mCONCEPTOSx("EX49").Total = ValesDespensaExentos

                ' Only the excess over the exempt part is added to PSGR, and d_51_ISPT_ includes
                ' PSGR in its taxable base. For example, a total of 1200 with 1000 exempt adds
                ' 200.
                mCONCEPTOSx("PSGR").Total += mCONCEPTOSx("45").Total - mCONCEPTOSx("45").Exento

            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is reset to 0 first, so any company, branch or category combination matched by no
    ''' condition below ends at 0. Captured amounts are prorated from Cap1. The uncaptured path only
    ''' computes for company 006 with category "C". The whole result is taxable and is not added to
    ''' PSGR or PGR1 here.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                .Item("45A").Total = 0
                mTRABAJADOR.LoadKardexBasico()

                Dim DiasMes As Double = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim MontoMensual As Double
                Dim TopeMensual As Double
                Dim MontoMensual_ManualX As Double
                ' Unlike p_45_ValesDespensa, this count subtracts DAUS and adds DIASO as two
                ' separate steps.
                Dim diasAPagar = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                diasAPagar -= .Item("DAUS").Total
                diasAPagar += .Item("DIASO").Total

                MontoMensual_ManualX = mANUALES("DVIG").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual
                MontoMensual_ManualX -= mANUALES("DAUS").AcumuladoMensual
                MontoMensual_ManualX += mANUALES("DIASO").AcumuladoMensual

                ' The limit is the daily UMA or minimum-wage value times the days to pay. Only the
                ' 006/"C" path below compares against it.
                TopeMensual = CDbl(IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * diasAPagar
                ' Category "C" prorates over a fixed 30-day month, and other categories over the
                ' calendar days of the period's starting month. For example, Cap1 3000 for 15 days
                ' gives 1500 with "C" and about 1451.61 in a 31-day month. The checks are separate
                ' Ifs, and combinations outside them leave 0.
                If .Item("45A").Capturado Then
                    If mTRABAJADOR.ClaveCompania.Trim = "001" Or mTRABAJADOR.ClaveCompania.Trim = "004" Then
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = .Item("45A").Cap1 / 30 * diasAPagar
                        Else
                            .Item("45A").Total = .Item("45A").Cap1 / DiasMes * diasAPagar
                        End If
                    End If
                    ' Company 005 is covered only for branches 005 and 012.
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = .Item("45A").Cap1 / 30 * diasAPagar
                        Else
                            .Item("45A").Total = .Item("45A").Cap1 / DiasMes * diasAPagar
                        End If
                    End If

                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "012" Then
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = .Item("45A").Cap1 / 30 * diasAPagar
                        Else
                            .Item("45A").Total = .Item("45A").Cap1 / DiasMes * diasAPagar
                        End If
                    End If
                    If mTRABAJADOR.ClaveCompania.Trim = "002" Or mTRABAJADOR.ClaveCompania.Trim = "003" Then
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = .Item("45A").Cap1 / 30 * diasAPagar
                        Else
                            .Item("45A").Total = .Item("45A").Cap1 / DiasMes * diasAPagar
                        End If
                    End If

                    ' Company 006 prorates a captured amount only for category "S". Company 006
                    ' with "C" is handled only when nothing is captured.
                    If mTRABAJADOR.ClaveCompania.Trim = "006" AndAlso mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        .Item("45A").Total = .Item("45A").Cap1 / DiasMes * diasAPagar
                    End If
                Else
                    If mTRABAJADOR.ClaveCompania.Trim = "006" AndAlso mTRABAJADOR.CategoriaFactor.Trim = "C" Then

                        TopeMensual = CDbl(IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * diasAPagar

                        ' Ten percent of the daily salary per day, capped at the limit. For
                        ' example, 500 × 0.1 × 15 = 750, reduced if the daily limit × 15 is lower.
                        .Item("45A").Total = mTRABAJADOR.SueldoDiario * 0.1 * diasAPagar
                        If .Item("45A").Total > TopeMensual Then .Item("45A").Total = TopeMensual

                    End If
                End If


                ' Exento is forced to 0, so Gravado always equals Total.
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Does nothing when Subsidio_Incap is 0. The first nonzero of Cap1, Cap2 and Cap3 picks the
    ''' formula: Cap1 days at 40% of SueldoDiario (400 × 0.4 × 3 = 480), Cap2 days at the full
    ''' SueldoDiario, or Cap3 as a direct amount. With all three at zero, Total keeps its previous
    ''' value.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If gPARAMS02.Subsidio_Incap <> 0 Then
                    If .Item("46").Cap1 <> 0 Then
                        .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                    ElseIf .Item("46").Cap2 <> 0 Then
                        .Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2
                    ElseIf .Item("46").Cap3 <> 0 Then
                        .Item("46").Total = .Item("46").Cap3
                    End If

                    ' Mode 1 makes the total fully taxable and mode 2 fully exempt. Any other
                    ' nonzero mode sets Total but leaves Exento and Gravado as they were.
                    If gPARAMS02.Subsidio_Incap = 1 Then
                        .Item("46").Exento = 0
                        .Item("46").Gravado = .Item("46").Total
                    End If
                    If gPARAMS02.Subsidio_Incap = 2 Then
                        .Item("46").Exento = .Item("46").Total
                        .Item("46").Gravado = 0
                    End If


                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first nonzero capture among Cap1, Cap2 and Cap3 becomes the Total, and the whole amount
    ''' is taxable.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If

                ' Whatever Total holds is added to PGR1, including a value left from before when
                ' all three captures are zero. Because the add is cumulative, running this twice
                ' in one calculation counts the amount twice.
                .Item("PGR1").Total += .Item("50").Total
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Follows the same capture order and PGR1 accumulation as p_50_AJUSTE_SUELDOS_NETOS_, applied
    ''' to concept 56B.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("56B").Cap1 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap3
                End If

                .Item("PGR1").Total += .Item("56B").Total
                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' Cap1 is copied into Total only when the concept is captured. Otherwise Total is
                ' untouched, and no Exento, Gravado or accumulator is updated.
                If .Item("890Z").Capturado Then
                    .Item("890Z").Total = .Item("890Z").Cap1
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' Same rule as 890Z: Total follows Cap1 only when captured.
                If .Item("590Z").Capturado Then
                    .Item("590Z").Total = .Item("590Z").Cap1
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills 51B from Cap1 when captured. Otherwise, for each of 08A, 31 and 31A marked Reglamento
    ''' 86, it finds the extra tax that a monthly slice of the amount adds on top of a 30-day salary
    ''' base. It turns that into an effective rate and applies the rate to the whole amount. The
    ''' results are summed and floored at 0.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim _Imp_9_MENS As New CLS_IMPUESTOS
        Dim _Imp_SumadoA_9_PTU As New CLS_IMPUESTOS

        Dim _Imp_SumadoA_9_AGUI As New CLS_IMPUESTOS

        Try
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DiasMesX = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            ' The reference base is always SueldoDiario × 30, whatever the calendar length of the
            ' month.
            Dim ImpuestoSinAdicionalBrutoMensual = mTRABAJADOR.SueldoDiario * 30
            Dim ImpuestoPTU2_ As Double = 0
            Dim ImpuestoPTU1 As Double = 0
            Dim ImpuestoSinAdicionalBrutoMensualPTU As Double

            Dim ImpuestoConAdicionalBrutoMensual As Double

            Dim Imp86MenPTU As Double
            Dim ImpuestoSinAdicionalNetoDiario As Double
            Dim ImpuestoConAdicionalNetoDiario As Double
            Dim ImpuestoDiarioPTU As Double
            Dim ImpuestoPTU86 As Double
            Dim Saldo_Result As Double

            ' The salary-only tax is computed before the capture check, so this call runs even
            ' when 51B is captured.
            _Imp_9_MENS.CalculoReglamento113SinSubsEmp_(ImpuestoSinAdicionalBrutoMensual)


            If mCONCEPTOSx("51B").Capturado = True Then
                mCONCEPTOSx("51B").Total = mCONCEPTOSx("51B").Cap1
            Else


                If mCONCEPTOSx("08A").Reglamento = 86 Then
                    Imp86MenPTU = mCONCEPTOSx("08A").Total
                    ' The monthly slice is the amount / 365 × 30.4. For example, 3650 gives 304.
                    ImpuestoDiarioPTU = (Imp86MenPTU / 365) * 30.4
                    ImpuestoSinAdicionalBrutoMensualPTU = ImpuestoSinAdicionalBrutoMensual + ImpuestoDiarioPTU

                    _Imp_SumadoA_9_PTU.CalculoReglamento113SinSubsEmp_(ImpuestoSinAdicionalBrutoMensualPTU)

                    ' Extra tax divided by the slice gives the effective rate. For example, extra
                    ' tax 30.4 on a slice of 304 gives 0.1, and 3650 × 0.1 = 365 becomes
                    ' ImpuestoPTU1.
                    ImpuestoPTU86 = _Imp_SumadoA_9_PTU.ISPT - _Imp_9_MENS.ISPT

                    ' A zero slice skips the ratio and contributes 0.
                    If ImpuestoDiarioPTU <> 0 Then
                        Saldo_Result = ImpuestoPTU86 / ImpuestoDiarioPTU
                        ImpuestoPTU1 = Imp86MenPTU * Saldo_Result
                    Else
                        ImpuestoPTU1 = 0
                    End If

                Else
                    ImpuestoPTU1 = 0
                End If

                If mCONCEPTOSx("31").Reglamento = 86 Then


                    ' For 31 only the part above EX31 is used. Both compared bases include the 16A
                    ' total, so the rate is measured above salary plus 16A rather than salary
                    ' alone.
                    Imp86MenPTU = mCONCEPTOSx("31").Total - mCONCEPTOSx("EX31").Total
                    ImpuestoDiarioPTU = (Imp86MenPTU / 365) * 30.4
                    ImpuestoSinAdicionalBrutoMensualPTU = ImpuestoSinAdicionalBrutoMensual + ImpuestoDiarioPTU + mCONCEPTOSx("16A").Total
                    _Imp_SumadoA_9_PTU.CalculoReglamento113SinSubsEmp_(ImpuestoSinAdicionalBrutoMensualPTU)
                    ' _Imp_SumadoA_9_AGUI supplies the salary-plus-16A reference tax that the 31
                    ' slice is compared against.
                    _Imp_SumadoA_9_AGUI.CalculoReglamento113SinSubsEmp_(ImpuestoSinAdicionalBrutoMensual + mCONCEPTOSx("16A").Total)

                    ImpuestoPTU86 = _Imp_SumadoA_9_PTU.ISPT - _Imp_SumadoA_9_AGUI.ISPT

                    If ImpuestoDiarioPTU <> 0 Then
                        Saldo_Result = ImpuestoPTU86 / ImpuestoDiarioPTU
                        ImpuestoPTU2_ += (Imp86MenPTU * Saldo_Result)
                    Else
                        ImpuestoPTU2_ += 0
                    End If

                Else
                    ImpuestoPTU2_ += 0
                End If


                ' 31A uses its full Total and is compared against the salary-only tax, as 08A is.
                If mCONCEPTOSx("31A").Reglamento = 86 Then
                    Imp86MenPTU = mCONCEPTOSx("31A").Total
                    ImpuestoDiarioPTU = (Imp86MenPTU / 365) * 30.4
                    ImpuestoSinAdicionalBrutoMensualPTU = ImpuestoSinAdicionalBrutoMensual + ImpuestoDiarioPTU
                    _Imp_SumadoA_9_PTU.CalculoReglamento113SinSubsEmp_(ImpuestoSinAdicionalBrutoMensualPTU)

                    ImpuestoPTU86 = _Imp_SumadoA_9_PTU.ISPT - _Imp_9_MENS.ISPT

                    If ImpuestoDiarioPTU <> 0 Then
                        Saldo_Result = ImpuestoPTU86 / ImpuestoDiarioPTU
                        ImpuestoPTU2_ += (Imp86MenPTU * Saldo_Result)
                    Else
                        ImpuestoPTU2_ += 0
                    End If

                Else
                    ImpuestoPTU2_ += 0
                End If


                ' The 08A part and the accumulated 31 and 31A parts are summed. A negative sum,
                ' which is possible when a tax difference is negative, is clamped to 0.
                mCONCEPTOSx("51B").Total = ImpuestoPTU2_ + ImpuestoPTU1

                If mCONCEPTOSx("51B").Total < 0 Then mCONCEPTOSx("51B").Total = 0

            End If 'Imp Reglamento 86

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates entirely to CalculaISRNominaSegunTabla. Being Overridable, a derived class can
    ''' replace this step.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes tax IMP1 and credit CRED, then puts the net in 51 when positive or in 51A as a
    ''' negative value. Outside month end, the base is projected to DiasProyecta days and the tax
    ''' scaled back to the days paid. At month end, actual month totals are used, and what IMP1 and
    ''' CRED already accumulated this month is subtracted.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim DiasProyectar = gPARAMS02.DiasProyecta
                Dim DiasLim As Double, LimiteInferior As Double, CuotaFija As Double, Excedente As Double
                Dim ISPTNeto As Double, CreditoEmpleo As Double, ISRMensual As Double
                ' This count includes DIASC and ignores DIASO, unlike the day counts in the 45 and
                ' 45A methods.
                Dim DiasAPagar = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total
                DiasAPagar -= .Item("DAUS").Total

                Dim DiasAPagarManual = mANUALES("DVIG").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual + mANUALES("DIASC").AcumuladoMensual
                DiasAPagarManual -= mANUALES("DAUS").AcumuladoMensual

                Dim BaseGravApl As Double
                ' With no positive PGR1 plus PSGR, IMP1, SUBS and CRED are all set to 0.
                If .Item("PGR1").Total + .Item("PSGR").Total > 0 Then
                    ' The month-end base is this month's accumulated plus current PGR1 and PSGR,
                    ' or 0 when DiasAPagar is not positive.
                    If mPERIODO.IsMesFin = True Then
                        BaseGravApl = IIf(DiasAPagar > 0, (mANUALES("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANUALES("PSGR").AcumuladoMensual + .Item("PSGR").Total), 0)
                    Else
                        ' Projection divides by all days paid this month and multiplies by
                        ' DiasProyecta. For example, a first period with 5000 over 15 days and
                        ' DiasProyecta 30 gives 10000.
                        BaseGravApl = IIf(DiasAPagar > 0, ((mANUALES("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANUALES("PSGR").AcumuladoMensual + .Item("PSGR").Total) / (DiasAPagar + DiasAPagarManual)) * DiasProyectar, 0)
                    End If
                    ' A captured PGR1 replaces both the PGR1 total and the base directly, with no
                    ' projection. The first nonzero capture wins.
                    If .Item("PGR1").Cap1 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        BaseGravApl = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        BaseGravApl = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        BaseGravApl = .Item("PGR1").Total
                    End If

                    Dim AuxSuma = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseGravApl)
                    Dim obj114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseGravApl)
                    Dim obj115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseGravApl)

                    LimiteInferior = AuxSuma.LimiteInferior
                    CuotaFija = AuxSuma.CuotaFija
                    Excedente = AuxSuma.Excedente / 100
                    ' Tax is the excess over the table row's lower limit times its rate percentage
                    ' plus its fixed fee. For example, base 10000, limit 8000, 20% and fee 1000
                    ' give 1400.
                    ISPTNeto = ((BaseGravApl - LimiteInferior) * Excedente) + CuotaFija

                    ' At month end, the tax already accumulated this month is subtracted.
                    ' Otherwise the projected tax is scaled to the days paid, for example 1400 /
                    ' 30 × 15 = 700.
                    If mPERIODO.IsMesFin = True Then
                        ISPTNeto -= mANUALES("IMP1").AcumuladoMensual
                    Else
                        ISPTNeto = (ISPTNeto / DiasProyectar) * DiasAPagar
                    End If

                    .Item("IMP1").Total = ISPTNeto
                    If .Item("IMP1").Capturado Then .Item("IMP1").Total = .Item("IMP1").Cap1

                    .Item("SUBS").Total = 0
                    ' The credit is the fixed amount of the table 115 row for the same base. At
                    ' month end, the accumulated CRED is subtracted and the rest is prorated over
                    ' mPERIODO.Dias. Otherwise it is scaled from DiasProyecta days to the days
                    ' paid.
                    CreditoEmpleo = obj115.CuotaFija
                    If mPERIODO.IsMesFin = True Then
                        CreditoEmpleo -= mANUALES("CRED").AcumuladoMensual
                        CreditoEmpleo = CreditoEmpleo / mPERIODO.Dias * DiasAPagar
                    Else
                        CreditoEmpleo = (CreditoEmpleo / DiasProyectar) * DiasAPagar
                    End If

                    .Item("CRED").Total = CreditoEmpleo
                    If .Item("CRED").Capturado Then .Item("CRED").Total = .Item("CRED").Cap1
                Else
                    .Item("IMP1").Total = 0
                    .Item("SUBS").Total = 0
                    .Item("CRED").Total = 0
                End If
                ' A positive net goes to 51, and a negative net goes to 51A keeping its sign. A
                ' net of exactly 0 leaves both 51 and 51A as they were.
                ISRMensual = .Item("IMP1").Total - .Item("CRED").Total

                If ISRMensual > 0 Then
                    .Item("51").Total = ISRMensual
                    .Item("51A").Total = 0
                ElseIf ISRMensual < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = ISRMensual
                End If
                If mPERIODO.IsMesFin And .Item("PERC").Total > 0 Then 'Preguntar Solo si el trabajador percibio algún pago?
                    Dim DiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    Dim DiasPagadosMes As Double = 0
                    ' Month days paid combine the current and accumulated counts. DAUS and the
                    ' absolute value of DINCAP are subtracted whether DINCAP is stored positive or
                    ' negative. For example, 15 + 15 − 1 − |−2| = 27.
                    DiasPagadosMes += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total
                    DiasPagadosMes -= (.Item("DAUS").Total + (IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total)))
                    DiasPagadosMes += mANUALES("DVIG").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual
                    DiasPagadosMes -= (mANUALES("DAUS").AcumuladoMensual + (IIf(mANUALES("DINCAP").AcumuladoMensual < 0, mANUALES("DINCAP").AcumuladoMensual * -1, mANUALES("DINCAP").AcumuladoMensual)))

                    ' With Aplica_Dev_ISR and a negative IMP1, the tax goes to 800 as a positive
                    ' amount, 51 is cleared, and 51A gets the credit prorated over days paid,
                    ' negated. For example, CRED 300 in a 31-day month with 27 days paid gives
                    ' about −261.29.
                    If mTRABAJADOR.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                        .Item("800").Total = .Item("IMP1").Total * -1
                        .Item("51").Total = 0
                        .Item("51A").Total = .Item("CRED").Total / DiasMes * DiasPagadosMes * -1
                        If .Item("PERC").Total <= 0 Then
                            .Item("IMP1").Total = 0
                            .Item("CRED").Total = 0
                            .Item("800").Total = 0
                        End If

                    ElseIf Not mTRABAJADOR.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                        ' Without Aplica_Dev_ISR, a negative month tax clears IMP1, CRED, 51 and
                        ' 51A.
                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                        .Item("51").Total = 0
                        .Item("51A").Total = 0
                    End If
                End If
                ' Captures apply last and override the computed values. 51A is checked after 51,
                ' so when both are captured, 51A wins and 51 ends at 0.
                If .Item("51").Capturado Then
                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0
                End If
                If .Item("51A").Capturado Then
                    .Item("51").Total = 0
                    .Item("51A").Total = .Item("51A").Cap1
                End If
            End With ' :CONCEPTOS
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

End Class
