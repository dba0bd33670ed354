' Payroll concept formulas for one worker and one period, written as methods of a partial class
' that implements I_FORMULARIO. Each method reads concept items by key from the period's concept
' collection (Total, Cap1 to Cap3, Capturado) and, where it needs them, month-to-date figures
' (AcumuladoMensual) from the annual collection and settings from gPARAMS02. Each writes its
' results back into the same collection. The collection is the shared state: p_45, p_50 and p_56B
' add to PSGR or PGR1, and d_51_ISPT_ later reads those two items as its taxable base, so they
' must run before it. Errors are caught in each method and shown in a message box instead of being
' rethrown.
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_CRYSTAL_MELTANIA_507
    Implements I_FORMULARIO

#Region "Calculos de Conceptos"

    ''' <summary>
    ''' Computes concept 45 and its exempt share. A captured Cap1 is used as entered. Otherwise a
    ''' formula is chosen by CategoriaFactor and ClaveCompania, and the result is capped at LimGrav.
    ''' In both paths the exempt part is limited to what remains of the monthly exempt allowance.
    ''' When the amount is positive, it writes 45, 49 and EX49 and adds the taxable remainder to
    ''' PSGR.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        With mANUALES
                            Dim DiasActuales As Double
                            Dim DiasAcumulados As Double
                            Dim DiasTotales As Double
                            ' Current-period days are the sum of four day counts. Absences are
                            ' then reduced by DIASO before they are subtracted.
                            DiasActuales = mCONCEPTOS.Item("DVIG").Total + _
                                            mCONCEPTOS.Item("DVAC").Total + _
                                            mCONCEPTOS.Item("SEPD").Total + _
                                            mCONCEPTOS.Item("DPEND").Total
                            ' Example: DVIG 15, DAUS 2, DIASO 1 gives 15 - (2 - 1) = 14 days.
                            DiasActuales = DiasActuales - (mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIASO").Total)

                            ' A hire date inside the period replaces the whole day count, absences
                            ' included, with inclusive calendar days to period end. Example: hired
                            ' on the 10th with the period ending on the 15th gives DateDiff 5 + 1
                            ' = 6.
                            If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                                DiasActuales = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                            End If

                            ' The unqualified .Item binds to the innermost With, which is
                            ' mANUALES, so these are month-to-date figures and not current ones.
                            DiasAcumulados = .Item("DVIG").AcumuladoMensual + _
                                                .Item("DVAC").AcumuladoMensual + _
                                                .Item("SEPD").AcumuladoMensual + _
                                                .Item("DPEND").AcumuladoMensual
                            DiasAcumulados = DiasAcumulados - (.Item("DAUS").AcumuladoMensual - .Item("DIASO").AcumuladoMensual)

                            ' DiasTotales is read only by the month-end formulas for companies
                            ' 006, 002 and 003.
                            DiasTotales = DiasActuales + DiasAcumulados

                            ' This is the calendar length of the month that holds the period
                            ' start, so 28 or 29 in February. It is used to prorate fixed monthly
                            ' amounts.
                            Dim DiasDelMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))


                            ' IIf evaluates both parameters before choosing one. VSM is the daily
                            ' reference for the cap, and VSMEXento is the daily reference for the
                            ' exempt allowance; each is picked by its own flag.
                            Dim VSM As Double = IIf(mCONCEPTOS.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim VSMEXento As Double = IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' Example: VSM 100 with DPEND Total 0 gives a cap of 1500.
                            Dim LimGrav As Double = VSM * (15 + mCONCEPTOS.Item("DPEND").Total)
                            Dim ExentoMensual As Double = VSMEXento * 30
                            Dim ExentoDisp As Double
                            Dim ValDesp As Double = 0
                            Dim Factor As Double
                            Dim ValExento As Double

                            ' This is the monthly allowance less the EX49 already accumulated this
                            ' month. Example: 3000 - 2500 = 500. With 3200 accumulated, the result
                            ' is -200, and the next line clamps it to 0.
                            ExentoDisp = ExentoMensual - mANUALES.Item("EX49").AcumuladoMensual
                            ExentoDisp = IIf(ExentoDisp <= 0, 0, ExentoDisp)

                            ' Captured amounts skip the LimGrav cap. Only their exempt share is
                            ' limited.
                            If mCONCEPTOS.Item("45").Capturado Then
                                If mCONCEPTOS.Item("45").Cap1 <> 0 Then
                                    ValDesp = mCONCEPTOS.Item("45").Cap1
                                Else
                                    ValDesp = 0
                                End If
                                If ValDesp > ExentoDisp Then
                                    ValExento = ExentoDisp
                                Else
                                    ValExento = ValDesp
                                End If

                            Else
                                ' These checks are separate Ifs, not ElseIf, and a later match
                                ' overwrites ValDesp. A combination that matches none of them,
                                ' such as 006 outside month end, leaves ValDesp at 0, so nothing
                                ' is written.
                                If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                                    If mTRABAJADOR.ClaveCompania.Trim <> "009" And mTRABAJADOR.ClaveCompania.Trim <> "012" And mTRABAJADOR.ClaveCompania.Trim <> "002".Trim And mTRABAJADOR.ClaveCompania.Trim <> "003".Trim And mTRABAJADOR.ClaveCompania.Trim <> "006".Trim Then
                                        Factor = gPARAMS02.ValesDespensaSp
                                        ' Example: SueldoDiario 200, 15 days and Factor 0.1 give
                                        ' 300.
                                        ValDesp = mTRABAJADOR.SueldoDiario * DiasActuales * Factor
                                    End If
                                    If mTRABAJADOR.ClaveCompania.Trim = "009" And (mTRABAJADOR.TipoFactor.Trim = "SPB") Then
                                        ' A fixed monthly amount is prorated by calendar days.
                                        ' Example: with a 30-day month and 15 days, 135 / 30 * 15
                                        ' = 67.5.
                                        ValDesp = (135 / DiasDelMes) * DiasActuales
                                    End If
                                    If mTRABAJADOR.ClaveCompania.Trim = "009" And (mTRABAJADOR.TipoFactor.Trim = "SNB") Then
                                        ValDesp = (350 / DiasDelMes) * DiasActuales
                                    End If
                                    If mTRABAJADOR.ClaveCompania.Trim = "012" Then
                                        ' Here the parameter amount is prorated over the period
                                        ' length, and DIASO days are added back to the day count.
                                        ValDesp = ((gPARAMS02.ValesDespensaSc / mPERIODO.Dias) * (DiasActuales + mCONCEPTOS.Item("DIASO").Total))
                                    End If
                                    If mTRABAJADOR.ClaveCompania.Trim = "006" And mPERIODO.IsMesFin Then
                                        ' This runs at month end only. It takes 250 less what
                                        ' concept 45 already paid this month and spreads it over
                                        ' the month's days, DIASO included. Example: 100 paid, a
                                        ' 30-day month, DiasTotales 30 and no DIASO give 150 / 30
                                        ' * 30 = 150.
                                        ValDesp = ((250 - mANUALES.Item("45").AcumuladoMensual) / DiasDelMes * (DiasTotales + _
                                                                    (mCONCEPTOS.Item("DIASO").Total + mANUALES.Item("DIASO").AcumuladoMensual)))
                                    End If
                                    ' These are flat month-end amounts. The SPA case accepts
                                    ' exactly 21 days, while the SNA case needs more than 21.
                                    If mTRABAJADOR.ClaveCompania.Trim = "002" And mPERIODO.IsMesFin And mTRABAJADOR.TipoFactor.Trim = "SPA" And DiasTotales >= 21 Then
                                        ValDesp = 440
                                    End If
                                    If mTRABAJADOR.ClaveCompania.Trim = "002" And mPERIODO.IsMesFin And mTRABAJADOR.TipoFactor.Trim = "SNA" And DiasTotales > 21 Then
                                        ValDesp = 470
                                    End If
                                    If mTRABAJADOR.ClaveCompania.Trim = "003" And mPERIODO.IsMesFin Then
                                        ' Example: a 31-day month and DiasTotales 31 give the full
                                        ' 530.
                                        ValDesp = (530 / DiasDelMes * DiasTotales)
                                    End If

                                Else
                                    ' For categories other than S, company 009 uses a fixed 8% of
                                    ' daily salary. Every other company uses the ValesDespensaCp
                                    ' factor on days that include DIASO.
                                    If mTRABAJADOR.ClaveCompania.Trim <> "009" Then
                                        Factor = gPARAMS02.ValesDespensaCp
                                        ValDesp = (mTRABAJADOR.SueldoDiario * (DiasActuales + mCONCEPTOS.Item("DIASO").Total)) * Factor
                                    End If
                                    If mTRABAJADOR.ClaveCompania.Trim = "009" Then
                                        ' Example: SueldoDiario 300 * 0.08 * 15 days = 360.
                                        ValDesp = mTRABAJADOR.SueldoDiario * 0.08 * DiasActuales
                                    End If
                                End If
                                ' The cap is applied before the exempt split, so ValExento never
                                ' exceeds the capped amount.
                                If ValDesp > LimGrav Then ValDesp = LimGrav
                                If ValDesp > ExentoDisp Then
                                    ValExento = ExentoDisp
                                Else
                                    ValExento = ValDesp
                                End If
                            End If

                            ' A zero or negative result writes nothing, so 45, 49 and EX49 keep
                            ' their earlier values and PSGR is not touched. Example: ValDesp 1200
                            ' with ValExento 500 adds 700 to PSGR.
                            If ValDesp > 0 Then
                                mCONCEPTOS.Item("45").Total = ValDesp
                                mCONCEPTOS.Item("45").Exento = ValExento
                                mCONCEPTOS.Item("49").Total = ValExento
                                mCONCEPTOS.Item("EX49").Total = ValExento
                                mCONCEPTOS.Item("PSGR").Total += mCONCEPTOS.Item("45").Total - mCONCEPTOS.Item("45").Exento
                            End If

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            ' The message includes the worker key, so mTRABAJADOR must not be Nothing even on this
            ' path.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 45A, which is fully taxable. Cap1 is treated as a monthly amount and prorated
    ''' by days for the listed company and branch keys when captured. Without a capture, only
    ''' company 006 in category C gets a computed amount, capped by a day-based reference. Unlike
    ''' p_45, this method adds nothing to PGR1 or PSGR.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mANUALES
                        With mPERIODO
                            ' The total is reset first, so any key combination that matches no
                            ' rule below ends at 0 instead of keeping a stale value.
                            mCONCEPTOS.Item("45A").Total = 0
                            mTRABAJADOR.LoadKardexBasico()

                            Dim DiasActuales As Double
                            Dim DiasTotales As Double
                            Dim DiasAcumulados As Double
                            Dim DiasDelMes As Double

                            DiasDelMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                            'DiasActuales
                            DiasActuales = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                            ' Unlike p_45, absences are subtracted in full and DIASO days are
                            ' added back. Example: DVIG 15, DAUS 2, DIASO 1 gives 15 - 2 + 1 = 14.
                            DiasActuales = DiasActuales - (mCONCEPTOS.Item("DAUS").Total)
                            DiasActuales = DiasActuales + (mCONCEPTOS.Item("DIASO").Total)

                            'DiasAcumulados 
                            DiasAcumulados = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                            DiasAcumulados = DiasAcumulados - (mANUALES.Item("DAUS").AcumuladoMensual)
                            DiasAcumulados = DiasAcumulados + (mANUALES.Item("DIASO").AcumuladoMensual)

                            ' Only current-period days drive the proration and the cap here.
                            DiasTotales = DiasActuales

                            ' The daily reference (UMA_Diario or SalarioMinimoDf, chosen by
                            ' AplicaUma) is multiplied by the day count to give a period amount.
                            Dim VSM As Double = IIf(mCONCEPTOS.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * DiasTotales


                            ' In this block, category C prorates over a fixed 30-day month and
                            ' other categories over the calendar month. Example: Cap1 600 for 15
                            ' days gives 300 for C and about 321.43 in a 28-day February.
                            If mCONCEPTOS.Item("45A").Capturado = True Then
                                If (mTRABAJADOR.ClaveCompania.Trim = "001") Or (mTRABAJADOR.ClaveCompania.Trim = "004") Then
                                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                        mCONCEPTOS.Item("45A").Total = (mCONCEPTOS.Item("45A").Cap1 / 30) * DiasTotales
                                    Else
                                        mCONCEPTOS.Item("45A").Total = (mCONCEPTOS.Item("45A").Cap1 / DiasDelMes) * DiasTotales
                                    End If
                                End If
                                ' Company 005 qualifies only for branches 005 and 012.
                                If (mTRABAJADOR.ClaveCompania.Trim = "005") And (mTRABAJADOR.ClaveSucursal.Trim = "005") Then
                                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                        mCONCEPTOS.Item("45A").Total = (mCONCEPTOS.Item("45A").Cap1 / 30) * DiasTotales
                                    Else
                                        mCONCEPTOS.Item("45A").Total = (mCONCEPTOS.Item("45A").Cap1 / DiasDelMes) * DiasTotales
                                    End If
                                End If
                                If (mTRABAJADOR.ClaveCompania.Trim = "005") And (mTRABAJADOR.ClaveSucursal.Trim = "012") Then
                                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                        mCONCEPTOS.Item("45A").Total = (mCONCEPTOS.Item("45A").Cap1 / 30) * DiasTotales
                                    Else
                                        mCONCEPTOS.Item("45A").Total = (mCONCEPTOS.Item("45A").Cap1 / DiasDelMes) * DiasTotales
                                    End If
                                End If
                                If (mTRABAJADOR.ClaveCompania.Trim = "002") Or (mTRABAJADOR.ClaveCompania.Trim = "003") Then
                                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                        mCONCEPTOS.Item("45A").Total = (mCONCEPTOS.Item("45A").Cap1 / 30) * DiasTotales
                                    Else
                                        mCONCEPTOS.Item("45A").Total = (mCONCEPTOS.Item("45A").Cap1 / DiasDelMes) * DiasTotales
                                    End If
                                End If
                                ' For company 006, only category S uses the captured amount,
                                ' always prorated over calendar days.
                                If mTRABAJADOR.ClaveCompania.Trim = "006" AndAlso mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                                    mCONCEPTOS.Item("45A").Total = (mCONCEPTOS.Item("45A").Cap1 / DiasDelMes) * DiasTotales
                                End If
                            Else
                                If mTRABAJADOR.ClaveCompania.Trim = "006" AndAlso mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                    VSM = IIf(mCONCEPTOS.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * DiasTotales
                                    ' Math.Round with no mode rounds halves to even. Example:
                                    ' 100.3 * 15 = 1504.5 rounds to 1504.
                                    VSM = System.Math.Round(VSM, 0)
                                    ' This is 10% of daily salary per day. Example: 500 * 0.1 * 15
                                    ' = 750, kept if it is under the rounded cap.
                                    mCONCEPTOS.Item("45A").Total = mTRABAJADOR.SueldoDiario * 0.1 * (DiasTotales)
                                    If mCONCEPTOS.Item("45A").Total > VSM Then
                                        mCONCEPTOS.Item("45A").Total = VSM
                                    End If
                                End If
                            End If

                            ' Exento is forced to 0, so Gravado equals the whole Total.
                            mCONCEPTOS.Item("45A").Exento = 0
                            mCONCEPTOS.Item("45A").Gravado = mCONCEPTOS.Item("45A").Total - mCONCEPTOS.Item("45A").Exento

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Applies only when the Subsidio_Incap setting is nonzero. The first nonzero of Cap1, Cap2 or
    ''' Cap3 picks the formula: Cap1 days at 40% of daily salary, Cap2 days at full daily salary, or
    ''' Cap3 as a direct amount. Example: SueldoDiario 300 with Cap1 3 gives 360. If all three are
    ''' zero, Total keeps its prior value.
    ''' </summary>
    Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If gPARAMS02.Subsidio_Incap <> 0 Then
                        If mCONCEPTOS.Item("46").Cap1 <> 0 Then
                            mCONCEPTOS.Item("46").Total = .SueldoDiario * 0.4 * mCONCEPTOS.Item("46").Cap1
                        ElseIf mCONCEPTOS.Item("46").Cap2 <> 0 Then
                            mCONCEPTOS.Item("46").Total = .SueldoDiario * mCONCEPTOS.Item("46").Cap2
                        ElseIf mCONCEPTOS.Item("46").Cap3 <> 0 Then
                            mCONCEPTOS.Item("46").Total = mCONCEPTOS.Item("46").Cap3
                        End If
                        ' Setting 1 makes everything taxable and setting 2 makes everything
                        ' exempt. Any other value leaves Exento and Gravado as they were.
                        If gPARAMS02.Subsidio_Incap = 1 Then
                            mCONCEPTOS.Item("46").Exento = 0
                            mCONCEPTOS.Item("46").Gravado = mCONCEPTOS.Item("46").Total
                        End If
                        If gPARAMS02.Subsidio_Incap = 2 Then
                            mCONCEPTOS.Item("46").Exento = mCONCEPTOS.Item("46").Total
                            mCONCEPTOS.Item("46").Gravado = 0
                        End If
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first nonzero capture becomes concept 50's Total, which is then added to PGR1 so
    ''' d_51_ISPT_ taxes it. The addition happens even when no capture is set, and each call adds it
    ''' again.
    ''' </summary>
    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If
                .Item("PGR1").Total += .Item("50").Total
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Follows the same capture-priority pattern as concept 50. The first nonzero of Cap1 to Cap3
    ''' is added to PGR1 and treated as fully taxable.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured Cap1 becomes the total; otherwise the item is left as it was.
    ''' </summary>
    Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("890Z").Capturado Then
                    .Item("890Z").Total = .Item("890Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 becomes the total; otherwise the item is left as it was.
    ''' </summary>
    Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("590Z").Capturado Then
                    .Item("590Z").Total = .Item("590Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes 51B as the extra tax attributed to items 08A, 31 and 31A when their Reglamento is
    ''' 86. Each amount's monthly share is added to a 30-day salary, the tax rise per unit of that
    ''' share is measured, and that rate is applied to the full amount. A captured 51B replaces the
    ''' calculation.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS

                Dim Dias_Mes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim SV As Double
                Dim Dias_Proyecta As Double
                Dim Proye_Q As Double
                Dim BASE_ARRIBA As Double
                Dim PORCENTAJE_EXC As Double
                Dim ISPT_DIFERENCIA As Double
                Dim TakIsptGravable As CLS_IMPUESTOS = New CLS_IMPUESTOS
                Dim TakIsptGravadoArriba As CLS_IMPUESTOS = New CLS_IMPUESTOS
                Dim TakIsptExento As CLS_IMPUESTOS = New CLS_IMPUESTOS

                Dim Isr86 As Double = 0
                Dim Ptu86 As Double = 0

                ' A 30-day monthly salary is the baseline. Example: SueldoDiario 400 gives 12000.
                SV = mTRABAJADOR.SueldoDiario * 30

                ' The baseline tax is read afterwards from TakIsptGravable.ISPT and subtracted for
                ' each item.
                TakIsptGravable.CalculoReglamento113SinSubsEmp_(SV)

                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    'PTU 
                    If .Item("08A").Reglamento = 86 Then
                        BASE_ARRIBA = .Item("08A").Total
                        ' This is the item's monthly share. Example: 3650 / 365 * 30.4 = 304.
                        Dias_Proyecta = (BASE_ARRIBA / 365) * (30.4)
                        Proye_Q = SV + Dias_Proyecta
                        TakIsptGravadoArriba.CalculoReglamento113SinSubsEmp_(Proye_Q)
                        ' The tax rise divided by the share is the marginal rate. Example:
                        ' baseline tax 1000 and projected tax 1060 give 60 / 304 ≈ 0.1974, and
                        ' 3650 * 0.1974 ≈ 720.39.
                        ISPT_DIFERENCIA = TakIsptGravadoArriba.ISPT - TakIsptGravable.ISPT
                        ' A zero amount would divide by zero here, so it contributes nothing.
                        If Dias_Proyecta <> 0 Then
                            PORCENTAJE_EXC = ISPT_DIFERENCIA / Dias_Proyecta
                            Ptu86 = BASE_ARRIBA * PORCENTAJE_EXC
                        Else
                            Ptu86 = 0
                        End If
                    Else
                        Ptu86 = 0
                    End If
                    'FIN PTU

                    'AGUINALDO
                    If .Item("31").Reglamento = 86 Then
                        ' Only the taxable part of 31 is used, its Total less EX31.
                        BASE_ARRIBA = .Item("31").Total - .Item("EX31").Total
                        Dias_Proyecta = (BASE_ARRIBA / 365) * (30.4)
                        Proye_Q = SV + Dias_Proyecta
                        ' The same projection object is recalculated for each item, and its ISPT
                        ' is read right after each call.
                        TakIsptGravadoArriba.CalculoReglamento113SinSubsEmp_(Proye_Q)
                        ISPT_DIFERENCIA = TakIsptGravadoArriba.ISPT - TakIsptGravable.ISPT
                        If Dias_Proyecta <> 0 Then
                            PORCENTAJE_EXC = ISPT_DIFERENCIA / Dias_Proyecta
                            ' Isr86 adds up the contributions of 31 and 31A, while the 08A result
                            ' stays separate in Ptu86.
                            Isr86 = Isr86 + (BASE_ARRIBA * PORCENTAJE_EXC)
                        Else
                            Isr86 = Isr86 + 0
                        End If
                    Else
                        Isr86 = Isr86 + 0
                    End If
                    If .Item("31A").Reglamento = 86 Then
                        BASE_ARRIBA = .Item("31A").Total
                        Dias_Proyecta = (BASE_ARRIBA / 365) * (30.4)
                        Proye_Q = SV + Dias_Proyecta
                        TakIsptGravadoArriba.CalculoReglamento113SinSubsEmp_(Proye_Q)
                        ISPT_DIFERENCIA = TakIsptGravadoArriba.ISPT - TakIsptGravable.ISPT
                        If Dias_Proyecta <> 0 Then
                            PORCENTAJE_EXC = ISPT_DIFERENCIA / Dias_Proyecta
                            Isr86 = Isr86 + (BASE_ARRIBA * PORCENTAJE_EXC)
                        Else
                            Isr86 = Isr86 + 0
                        End If
                    Else
                        Isr86 = Isr86 + 0
                    End If
                    'FIN AGUINALDO

                    .Item("51B").Total = (Isr86 + Ptu86)
                    ' A negative sum is floored at zero.
                    If .Item("51B").Total < 0 Then
                        .Item("51B").Total = 0
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' All the work is delegated to CalculaISRNominaSegunTabla. This wrapper only adds the error
    ''' message.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes the table tax IMP1 and the credit CRED from the PGR1 and PSGR base, then nets them
    ''' into 51 when positive or 51A when negative. At month end it uses the real month total and
    ''' subtracts what was already recorded; otherwise it projects the base over DiasProyecta days
    ''' and prorates the results back to the days worked.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        With mANUALES

                            Dim DiasProyecta As Double = gPARAMS02.DiasProyecta
                            Dim LimInf As Double
                            Dim CuotaFija As Double
                            Dim Excedente As Double
                            Dim FactExce As Double
                            Dim SubsEmp As Double
                            Dim ISR As Double
                            Dim Base_Q As Double
                            Dim DiasActiv As Double
                            Dim Dias As Double

                            ' Worked days here count DIASC but not DIASO, unlike the p_45 methods.
                            DiasActiv = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total
                            DiasActiv = DiasActiv - (mCONCEPTOS.Item("DAUS").Total)

                            ' .Item binds to mANUALES, the innermost With, so these are
                            ' month-to-date days.
                            Dias = .Item("DVIG").AcumuladoMensual + .Item("SEPD").AcumuladoMensual + .Item("DPEND").AcumuladoMensual + .Item("DVAC").AcumuladoMensual + .Item("DIASC").AcumuladoMensual
                            Dias = Dias - (.Item("DAUS").AcumuladoMensual)

                            ' Without a positive current base, IMP1, SUBS and CRED are zeroed, and
                            ' the net step below then yields 0.
                            If mCONCEPTOS.Item("PGR1").Total + mCONCEPTOS.Item("PSGR").Total > 0 Then
                                If mPERIODO.IsMesFin Then
                                    ' At month end the base is the month's real total. Otherwise
                                    ' it is a daily average projected over DiasProyecta. Example:
                                    ' 7500 over 15 days with DiasProyecta 30.4 gives 500 * 30.4 =
                                    ' 15200.
                                    Base_Q = IIf(DiasActiv > 0, (.Item("PGR1").AcumuladoMensual + mCONCEPTOS.Item("PGR1").Total + .Item("PSGR").AcumuladoMensual + mCONCEPTOS.Item("PSGR").Total), 0)
                                Else
                                    Base_Q = IIf(DiasActiv > 0, ((.Item("PGR1").AcumuladoMensual + mCONCEPTOS.Item("PGR1").Total + .Item("PSGR").AcumuladoMensual + mCONCEPTOS.Item("PSGR").Total) / (DiasActiv + Dias) * DiasProyecta), 0)
                                End If
                                ' A captured PGR1 overwrites both the item total and the base,
                                ' with no projection.
                                If mCONCEPTOS.Item("PGR1").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap1
                                    Base_Q = mCONCEPTOS.Item("PGR1").Total
                                ElseIf mCONCEPTOS.Item("PGR1").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap2
                                    Base_Q = mCONCEPTOS.Item("PGR1").Total
                                ElseIf mCONCEPTOS.Item("PGR1").Cap3 <> 0 Then
                                    mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap3
                                    Base_Q = mCONCEPTOS.Item("PGR1").Total
                                End If


                                ' The brackets are looked up by base. 113 supplies the tax bracket
                                ' and 115 supplies the credit amount.
                                Dim tbl113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Base_Q)
                                Dim tbl114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Base_Q)
                                Dim tbl115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Base_Q)

                                'Calculo ISR05
                                LimInf = tbl113.LimiteInferior
                                CuotaFija = tbl113.CuotaFija
                                Excedente = tbl113.Excedente
                                FactExce = Excedente / 100
                                ' Example: base 15200, LimInf 10000, Excedente 20 and CuotaFija
                                ' 1000 give 5200 * 0.2 + 1000 = 2040.
                                ISR = (Base_Q - LimInf) * (FactExce) + CuotaFija

                                If mPERIODO.IsMesFin Then
                                    ' At month end the IMP1 already recorded this month is
                                    ' subtracted, so the result can be negative. Otherwise the tax
                                    ' is prorated. Example: 2040 / 30.4 * 15 ≈ 1006.58.
                                    ISR = ISR - (.Item("IMP1").AcumuladoMensual)
                                Else
                                    ISR = ISR / DiasProyecta * DiasActiv
                                End If
                                mCONCEPTOS.Item("IMP1").Total = ISR
                                If mCONCEPTOS.Item("IMP1").Capturado Then mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap1
                                mCONCEPTOS.Item("SUBS").Total = 0

                                'Calculo SE05
                                SubsEmp = tbl115.CuotaFija
                                If mPERIODO.IsMesFin Then
                                    SubsEmp = SubsEmp - (.Item("CRED").AcumuladoMensual)
                                    SubsEmp = SubsEmp / mPERIODO.Dias * DiasActiv
                                Else
                                    SubsEmp = SubsEmp / DiasProyecta * DiasActiv
                                End If
                                mCONCEPTOS.Item("CRED").Total = SubsEmp
                                If mCONCEPTOS.Item("CRED").Capturado Then mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap1
                            Else
                                mCONCEPTOS.Item("IMP1").Total = 0
                                mCONCEPTOS.Item("SUBS").Total = 0
                                mCONCEPTOS.Item("CRED").Total = 0
                            End If
                            ' A net of exactly zero leaves 51 and 51A with whatever they held
                            ' before.
                            ISR = mCONCEPTOS.Item("IMP1").Total - mCONCEPTOS.Item("CRED").Total
                            If ISR > 0 Then
                                mCONCEPTOS.Item("51").Total = ISR
                                mCONCEPTOS.Item("51A").Total = 0
                            ElseIf ISR < 0 Then
                                mCONCEPTOS.Item("51").Total = 0
                                mCONCEPTOS.Item("51A").Total = ISR
                            End If

                            ' This block handles a negative month-end IMP1. DiasRetro51 combines
                            ' current and month-to-date days, less absences and the absolute value
                            ' of DINCAP.
                            If (mPERIODO.IsMesFin = True) And (mCONCEPTOS.Item("PERC").Total > 0) Then
                                Dim Dias_Mes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                                Dim DiasRetro51 As Double = 0
                                DiasRetro51 = DiasRetro51 + CDbl(mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DVAC").Total)
                                ' The IIf takes the absolute value, so DINCAP -2 and DINCAP 2 both
                                ' subtract 2 days.
                                DiasRetro51 = DiasRetro51 - ((mCONCEPTOS.Item("DAUS").Total) + IIf((mCONCEPTOS.Item("DINCAP").Total < 0), mCONCEPTOS.Item("DINCAP").Total * -1, mCONCEPTOS.Item("DINCAP").Total))
                                DiasRetro51 = DiasRetro51 + CDbl(.Item("DVIG").AcumuladoMensual + .Item("SEPD").AcumuladoMensual + .Item("DPEND").AcumuladoMensual + .Item("DVAC").AcumuladoMensual)
                                DiasRetro51 = DiasRetro51 - ((.Item("DAUS").AcumuladoMensual) + IIf((.Item("DINCAP").AcumuladoMensual < 0), .Item("DINCAP").AcumuladoMensual * -1, .Item("DINCAP").AcumuladoMensual))
                                ' When refunds are allowed, 800 receives the negative IMP1 as a
                                ' positive amount, and 51A becomes the credit prorated over
                                ' calendar days, negated. Example: CRED 300, a 30-day month and 30
                                ' days give -300.
                                If (mTRABAJADOR.Aplica_Dev_ISR = True) And (mCONCEPTOS.Item("IMP1").Total < 0) Then
                                    mCONCEPTOS.Item("800").Total = (mCONCEPTOS.Item("IMP1").Total) * -1
                                    mCONCEPTOS.Item("51").Total = 0
                                    mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("CRED").Total / Dias_Mes * DiasRetro51 * -1
                                    If mCONCEPTOS.Item("PERC").Total <= 0 Then
                                        mCONCEPTOS.Item("IMP1").Total = 0
                                        mCONCEPTOS.Item("CRED").Total = 0
                                        mCONCEPTOS.Item("800").Total = 0
                                    End If
                                ElseIf ((mTRABAJADOR.Aplica_Dev_ISR = False) And (mCONCEPTOS.Item("IMP1").Total < 0)) Then
                                    mCONCEPTOS.Item("IMP1").Total = 0
                                    mCONCEPTOS.Item("CRED").Total = 0
                                    mCONCEPTOS.Item("51").Total = 0
                                    mCONCEPTOS.Item("51A").Total = 0
                                End If
                            End If

                            ' Captured overrides come last. Because 51A is checked after 51, a
                            ' capture on both leaves 51 at 0 and 51A at its Cap1.
                            If mCONCEPTOS.Item("51").Capturado Then
                                mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap1
                                mCONCEPTOS.Item("51A").Total = 0
                            End If

                            If mCONCEPTOS.Item("51A").Capturado Then
                                mCONCEPTOS.Item("51").Total = 0
                                mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap1
                            End If

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

#End Region

End Class
