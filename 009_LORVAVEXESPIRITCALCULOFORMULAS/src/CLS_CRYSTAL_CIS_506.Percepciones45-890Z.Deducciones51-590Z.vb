' Computes individual payroll concepts for one worker and one period by reading and writing
' entries of a concept collection keyed by code strings. It also reads a parallel collection of
' month-to-date figures (AcumuladoMensual) and global parameters in gPARAMS02. Each method copies
' its arguments into locals and sets Total, and often Exento and Gravado, on its concept. Some
' methods add to the shared running totals PGR1 and PSGR, which d_51_ISPT_ and d_51_ISPT_Proyecta
' later read as the taxable base, so those perception methods have to run before the tax methods.
' Captured values (Capturado, Cap1 to Cap3) replace computed amounts. Each method catches its own
' exceptions and shows them in a message box, and any writes made before the failure stay in the
' collection.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_CRYSTAL_CIS_506
    Implements I_FORMULARIO

#Region "PROYECCION DE CONCEPTOS FIJOS"

    ''' <summary>
    ''' Sets concept 45's total and exempt part, copies the exempt amount into 49 and EX49, and adds
    ''' the taxable remainder to PSGR. When the final amount is zero or less, nothing is written, so
    ''' those concepts keep whatever values they already had.
    ''' </summary>
    Public Overloads Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mPERIODO_ As CLS_PERIODO
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADOR_ As CLS_TRABAJADORc

        Dim mSALDOS_ As CLS_SALDOS_COLLECTION
        Dim mTIEMPoEXTRA_ As CLS_TIEMPoEXTRA_COLLECTION

        Dim DiasBase As Double
        Dim DiasBaseManuales As Double

        Dim DiasLaborados As Double
        Dim DiasAcumuladoMensual As Double

        Dim topeDiario As Double
        Dim topeTotal As Double

        Dim monto As Double
        Dim montoExento As Double

        Dim topeDiasLaborados As Double

        Dim topeBaseDiaria As Double

        Try

            mPERIODO_ = mPERIODO
            mTRABAJADOR_ = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS
            mANUALES_ = mANUALES
            mSALDOS_ = mSALDOS
            mTIEMPoEXTRA_ = mTIEMPoEXTRA

            ' Day count for the period: DVIG + DVAC + SEPD + DPEND minus (DAUS − DIASO), so DIASO
            ' days cancel absences. Example: 15 with DAUS 2 and DIASO 1 gives 14.
            DiasLaborados = mCONCEPTOS_.Item("DVIG").Total + mCONCEPTOS_.Item("DVAC").Total + mCONCEPTOS_.Item("SEPD").Total + mCONCEPTOS_.Item("DPEND").Total
            DiasLaborados = DiasLaborados - (mCONCEPTOS_.Item("DAUS").Total - mCONCEPTOS_.Item("DIASO").Total)

            ' A worker hired inside the period gets inclusive calendar days from the hire date to
            ' the period end instead of the concept-based count. Example: hired on the 10th with
            ' the period ending on the 15th gives 6.
            If mTRABAJADOR_.FechaIngreso >= mPERIODO_.FechaInicial And mTRABAJADOR_.FechaIngreso <= mPERIODO_.FechaFinal Then
                DiasLaborados = DateDiff(DateInterval.Day, mTRABAJADOR_.FechaIngreso, mPERIODO_.FechaFinal) + 1
            End If

            DiasAcumuladoMensual = mANUALES_.Item("DVIG").AcumuladoMensual + mANUALES_.Item("DVAC").AcumuladoMensual + mANUALES_.Item("SEPD").AcumuladoMensual + mANUALES_.Item("DPEND").AcumuladoMensual
            DiasAcumuladoMensual = DiasAcumuladoMensual - (mANUALES_.Item("DAUS").AcumuladoMensual - mANUALES_.Item("DIASO").AcumuladoMensual)

            Dim montoCaptura As Double
            Dim montoExentoCaptura As Double
            ' Divisor for the monthly voucher amount, taken from the month of the period start.
            ' February is forced to 28 even in a leap year.
            Dim DiasMes As Integer = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO_.FechaInicial), DateAndTime.Month(mPERIODO_.FechaInicial))
            If DateAndTime.Month(mPERIODO_.FechaInicial) = 2 Then DiasMes = 28 ' febrero

            ' The base for the total cap follows the AplicaUma string ("SI"), while the exempt cap
            ' follows the separate Exento_UMA flag, so the two caps can use different daily bases.
            topeBaseDiaria = IIf(mCONCEPTOS_.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            topeDiario = IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Total cap is the daily base × (15 + DPEND days). Example: a base of 100 with 2 DPEND
            ' days gives 1700.
            topeTotal = topeBaseDiaria * (15 + mCONCEPTOS_.Item("DPEND").Total)
            'modificado para que descuente acumulo del mes V.2
            topeDiario = (topeDiario * 30)
            topeDiario = topeDiario - mANUALES_.Item("EX49").AcumuladoMensual
            topeDiario = IIf(topeDiario <= 0, 0, topeDiario)

            monto = 0
            ' A captured amount is taken from Cap1 as is and is not limited by the total cap; only
            ' its exempt share is capped. A capture with Cap1 of zero ends with nothing written.
            If mCONCEPTOS_.Item("45").Capturado Then
                If mCONCEPTOS_.Item("45").Cap1 <> 0 Then
                    monto = mCONCEPTOS_.Item("45").Cap1

                Else
                    monto = 0
                End If

                If monto > topeDiario Then
                    montoExento = topeDiario
                Else
                    montoExento = monto
                End If

            Else

                ' Only a CategoriaFactor of "S" (after trimming) earns vouchers: the monthly
                ' ValesDespensaSc prorated by days worked. Example: 1500 / 30 × 15 = 750, then
                ' limited to the total cap.
                If mTRABAJADOR_.CategoriaFactor.Trim = "S" Then
                    monto = (gPARAMS02.ValesDespensaSc / DiasMes) * DiasLaborados
                Else
                    monto = 0
                End If

                If monto > topeTotal Then
                    monto = topeTotal
                End If

                ' The exempt part is the smaller of the amount and the remaining monthly
                ' allowance. Example: 750 against 1800 left is fully exempt.
                If monto > topeDiario Then
                    montoExento = topeDiario
                Else
                    montoExento = monto
                End If

            End If


            If monto > 0 Then
                mCONCEPTOS_.Item("45").Total = monto
                mCONCEPTOS_.Item("45").Exento = montoExento

                ' EX49 is the same code whose monthly accumulation reduces the exempt allowance
                ' above.
                mCONCEPTOS_.Item("49").Total = montoExento
                mCONCEPTOS_.Item("EX49").Total = montoExento
                ' Uses += on a shared total, so running this method twice in one calculation adds
                ' the taxable part twice.
                mCONCEPTOS_.Item("PSGR").Total += mCONCEPTOS_.Item("45").Total - mCONCEPTOS_.Item("45").Exento
            End If


        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR_.Clave.Trim & ") : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Sets the voucher complement 45A. Its total is reset to zero first, so any path that assigns
    ''' nothing leaves it at zero.
    ''' </summary>
    Public Overloads Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mPERIODO_ As CLS_PERIODO
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Dim mSALDOS_ As CLS_SALDOS_COLLECTION
        Dim mTIEMPoEXTRA_ As CLS_TIEMPoEXTRA_COLLECTION

        Dim diasbase As Double
        Dim diasAcumMensual As Double
        Dim diasMes As Double
        Dim topeDiarioBase As Double
        Try

            mCONCEPTOS_ = mCONCEPTOS
            mTRABAJADOR_ = mTRABAJADOR
            mANUALES_ = mANUALES
            mPERIODO_ = mPERIODO

            mCONCEPTOS_.Item("45A").Total = 0
            ' Called before SueldoDiario and CategoriaFactor are read below.
            mTRABAJADOR_.LoadKardexBasico()

            ' Uses the real number of days in the month, without the February override used for
            ' concept 45.
            diasMes = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO_.FechaInicial), DateAndTime.Month(mPERIODO_.FechaInicial))

            ' Same day arithmetic as concept 45 (DAUS subtracted, DIASO added back), but without
            ' the hire-date adjustment.
            diasbase = mCONCEPTOS_.Item("DVIG").Total + mCONCEPTOS_.Item("DVAC").Total + mCONCEPTOS_.Item("SEPD").Total + mCONCEPTOS_.Item("DPEND").Total
            diasbase = diasbase - mCONCEPTOS_.Item("DAUS").Total
            diasbase = diasbase + mCONCEPTOS_.Item("DIASO").Total


            diasAcumMensual = mANUALES_.Item("DVIG").AcumuladoMensual + mANUALES_.Item("DVAC").AcumuladoMensual + mANUALES_.Item("SEPD").AcumuladoMensual + mANUALES_.Item("DPEND").AcumuladoMensual
            diasAcumMensual = diasAcumMensual - mANUALES_.Item("DAUS").AcumuladoMensual
            diasAcumMensual = diasAcumMensual + mANUALES_.Item("DIASO").AcumuladoMensual

            topeDiarioBase = IIf(mCONCEPTOS_.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            topeDiarioBase = topeDiarioBase * diasbase
            topeDiarioBase = Math.Round(topeDiarioBase, 0)

            ' Among captures, a nonzero Cap3 is taken as a fixed amount. Otherwise, only factor
            ' "S" prorates Cap1 as a monthly amount. Example: 600 / 30 × 15 = 300.
            If mCONCEPTOS_.Item("45A").Capturado Then
                If mCONCEPTOS_.Item("45A").Cap3 <> 0 Then
                    mCONCEPTOS_.Item("45A").Total = mCONCEPTOS_.Item("45A").Cap3
                Else
                    If mTRABAJADOR_.CategoriaFactor.Trim = "S" Then
                        mCONCEPTOS_.Item("45A").Total = mCONCEPTOS_.Item("45A").Cap1 / diasMes * diasbase
                    End If
                End If
            Else

                ' The computed amount applies only to factor "C" workers whose period category
                ' starts with "M" or "Q". Everyone else keeps zero.
                If mTRABAJADOR_.CategoriaFactor.Trim = "C" And (Mid(mPERIODO_.Categoria, 1, 1) = "M" Or Mid(mPERIODO_.Categoria, 1, 1) = "Q") Then

                    ' Recomputes the cap without rounding, replacing the rounded value computed
                    ' above.
                    topeDiarioBase = IIf(mCONCEPTOS_.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    topeDiarioBase = topeDiarioBase * diasbase

                    ' The amount is 10% of the daily salary per base day, limited by the cap.
                    ' Example: 500 × 0.1 × 15 = 750 against a cap of 100 × 15 = 1500, so 750
                    ' stays.
                    mCONCEPTOS_.Item("45A").Total = mTRABAJADOR_.SueldoDiario * 0.1 * diasbase
                    If mCONCEPTOS_.Item("45A").Total > topeDiarioBase Then mCONCEPTOS_.Item("45A").Total = topeDiarioBase

                End If
            End If

            ' The whole amount is treated as taxable. Unlike concept 45, nothing is added to PSGR
            ' or PGR1 here.
            mCONCEPTOS_.Item("45A").Exento = 0
            mCONCEPTOS_.Item("45A").Gravado = mCONCEPTOS_.Item("45A").Total - mCONCEPTOS_.Item("45A").Exento

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets the incapacity subsidy only when Subsidio_Incap is nonzero. The first nonzero capture
    ''' wins: Cap1 is days paid at 40% of the daily salary, Cap2 is days at the full salary, and
    ''' Cap3 is a fixed amount. Example: 400 × 0.4 × 3 = 480.
    ''' </summary>
    Public Overloads Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Try

            mCONCEPTOS_ = mCONCEPTOS
            mTRABAJADOR_ = mTRABAJADOR

            If gPARAMS02.Subsidio_Incap <> 0 Then
                If mCONCEPTOS_.Item("46").Cap1 <> 0 Then
                    mCONCEPTOS_.Item("46").Total = mTRABAJADOR_.SueldoDiario * 0.4 * mCONCEPTOS_.Item("46").Cap1
                ElseIf mCONCEPTOS_.Item("46").Cap2 <> 0 Then
                    mCONCEPTOS_.Item("46").Total = mTRABAJADOR_.SueldoDiario * mCONCEPTOS_.Item("46").Cap2
                ElseIf mCONCEPTOS_.Item("46").Cap3 <> 0 Then
                    mCONCEPTOS_.Item("46").Total = mCONCEPTOS_.Item("46").Cap3
                End If

                ' Mode 1 makes the amount fully taxable and mode 2 fully exempt. Any other nonzero
                ' mode sets Total but leaves Exento and Gravado untouched. With all captures at
                ' zero, Total keeps its prior value.
                If gPARAMS02.Subsidio_Incap = 1 Then
                    mCONCEPTOS_.Item("46").Exento = 0
                    mCONCEPTOS_.Item("46").Gravado = mCONCEPTOS_.Item("46").Total
                End If

                If gPARAMS02.Subsidio_Incap = 2 Then
                    mCONCEPTOS_.Item("46").Exento = mCONCEPTOS_.Item("46").Total
                    mCONCEPTOS_.Item("46").Gravado = 0
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The first nonzero of Cap1, Cap2 or Cap3 becomes the total. If all three are zero, the
    ''' existing total is kept.
    ''' </summary>
    Public Overloads Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS

        Try
            mCONCEPTOS_ = mCONCEPTOS

            If mCONCEPTOS_.Item("50").Cap1 <> 0 Then
                mCONCEPTOS_.Item("50").Total = mCONCEPTOS_.Item("50").Cap1
            ElseIf mCONCEPTOS_.Item("50").Cap2 <> 0 Then
                mCONCEPTOS_.Item("50").Total = mCONCEPTOS_.Item("50").Cap2
            ElseIf mCONCEPTOS_.Item("50").Cap3 <> 0 Then
                mCONCEPTOS_.Item("50").Total = mCONCEPTOS_.Item("50").Cap3
            End If

            ' The total is added to PGR1 on every call, whether or not a capture set it, so an
            ' existing total also feeds the taxable base.
            mCONCEPTOS_.Item("PGR1").Total += mCONCEPTOS_.Item("50").Total
            mCONCEPTOS_.Item("50").Exento = 0
            mCONCEPTOS_.Item("50").Gravado = mCONCEPTOS_.Item("50").Total - mCONCEPTOS_.Item("50").Exento

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same capture precedence and PGR1 accumulation as concept 50, applied to 56B. The amount is
    ''' fully taxable.
    ''' </summary>
    Public Overloads Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS

        Try
            mCONCEPTOS_ = mCONCEPTOS

            If mCONCEPTOS_.Item("56B").Cap1 <> 0 Then
                mCONCEPTOS_.Item("56B").Total = mCONCEPTOS_.Item("56B").Cap1
            ElseIf mCONCEPTOS_.Item("56B").Cap2 <> 0 Then
                mCONCEPTOS_.Item("56B").Total = mCONCEPTOS_.Item("56B").Cap2
            ElseIf mCONCEPTOS_.Item("56B").Cap3 <> 0 Then
                mCONCEPTOS_.Item("56B").Total = mCONCEPTOS_.Item("56B").Cap3
            End If

            mCONCEPTOS_.Item("PGR1").Total += mCONCEPTOS_.Item("56B").Total
            mCONCEPTOS_.Item("56B").Exento = 0
            mCONCEPTOS_.Item("56B").Gravado = mCONCEPTOS_.Item("56B").Total - mCONCEPTOS_.Item("56B").Exento

        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets the total. Without a capture, 890Z is left as it was.
    ''' </summary>
    Public Overloads Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS

        Try
            mCONCEPTOS_ = mCONCEPTOS

            If mCONCEPTOS_.Item("890Z").Capturado Then
                mCONCEPTOS_.Item("890Z").Total = mCONCEPTOS_.Item("890Z").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets the total. Without a capture, 590Z is left as it was.
    ''' </summary>
    Public Overloads Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS

        Try
            mCONCEPTOS_ = mCONCEPTOS

            If mCONCEPTOS_.Item("590Z").Capturado Then
                mCONCEPTOS_.Item("590Z").Total = mCONCEPTOS_.Item("590Z").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets 51B, the extra tax attributed to concepts 08A, 31 and 31A when their Reglamento is 86.
    ''' For each one, the amount is converted to a monthly equivalent (amount / 365 × 30.4) and
    ''' added to a 30-day salary base. The tax increase from that addition is divided by the monthly
    ''' equivalent to get a marginal rate, which is then applied to the full amount. Example: 3650
    ''' gives 304 monthly; a tax increase of 30.4 gives a rate of 0.1, so the result is 365.
    ''' </summary>
    Public Overloads Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS

        Dim DiasMes As Integer

        Dim baseMensual As Double
        Dim baseMensualCon As Double


        Dim monto As Double
        Dim montoAux As Double
        Dim montoAntesSub As Double
        Dim subsemp As Double

        Dim oImp As New CLS_IMPUESTOS
        Dim oISPTSMAT As New CLS_IMPUESTOS
        Dim oISPTCMAT As New CLS_IMPUESTOS

        Dim impSin As Double
        Dim impCon As Double

        Dim diferencia As Double
        Dim factor As Double

        Dim montoPTU As Double
        Dim montoPTU_IMSS As Double
        Dim montoPTU_SAR As Double

        Dim montoPTU_ACUM_M As Double

        Dim montoPTUAUX0 As Double
        Dim montoPTUAUX1 As Double

        Dim montoAUX3 As Double
        Dim montoAUX4 As Double
        Dim montoAUX5 As Double
        Dim montoAUX6 As Double
        Dim montoAUX7 As Double
        Dim montoAUX8 As Double

        Dim montoPTU0 As Double
        Try

            mCONCEPTOS_ = mCONCEPTOS

            DiasMes = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))


            baseMensual = mTRABAJADOR.SueldoDiario * 30
            montoAUX3 = 0
            montoAUX4 = 0

            ' Tax on the salary alone is computed once and reused as the subtrahend for all three
            ' concepts.
            oImp.CalculoReglamento113SinSubsEmp_(baseMensual)

            ' A captured 51B takes Cap1 and skips the whole computation.
            If mCONCEPTOS_.Item("51B").Capturado Then
                mCONCEPTOS_.Item("51B").Total = mCONCEPTOS_.Item("51B").Cap1
            Else

                '****************** PTU ********************************************************************************
                If mCONCEPTOS_.Item("08A").Reglamento = 86 Then

                    montoPTU = mCONCEPTOS_.Item("08A").Total
                    montoPTU_SAR = montoPTU / 365 * 30.4
                    baseMensualCon = baseMensual + montoPTU_SAR

                    oISPTCMAT.CalculoReglamento113SinSubsEmp_(baseMensualCon)
                    montoPTUAUX0 = oISPTCMAT.ISPT - oImp.ISPT

                    If montoPTU_SAR <> 0 Then
                        montoPTUAUX1 = montoPTUAUX0 / montoPTU_SAR
                        montoPTU0 = montoPTU * montoPTUAUX1
                    Else
                        ' A zero monthly equivalent would divide by zero, so it contributes
                        ' nothing instead.
                        montoPTU0 = 0
                    End If

                Else
                    montoPTU0 = 0
                End If

                If mCONCEPTOS_.Item("31").Reglamento = 86 Then

                    ' For concept 31 only the taxable part (total minus EX31) is used, while 08A
                    ' and 31A use their full totals.
                    montoPTU = mCONCEPTOS_.Item("31").Total - mCONCEPTOS_.Item("EX31").Total
                    montoPTU_SAR = montoPTU / 365 * 30.4
                    baseMensualCon = baseMensual + montoPTU_SAR

                    ' The same tax object is reused for each concept, and its ISPT is read right
                    ' after each recalculation.
                    oISPTCMAT.CalculoReglamento113SinSubsEmp_(baseMensualCon)
                    montoPTUAUX0 = oISPTCMAT.ISPT - oImp.ISPT

                    If montoPTU_SAR <> 0 Then
                        montoPTUAUX1 = montoPTUAUX0 / montoPTU_SAR
                        montoAUX3 += montoPTU * montoPTUAUX1
                    Else
                        montoAUX3 += 0
                    End If

                Else
                    montoAUX3 += 0
                End If

                If mCONCEPTOS_.Item("31A").Reglamento = 86 Then

                    montoPTU = mCONCEPTOS_.Item("31A").Total
                    montoPTU_SAR = montoPTU / 365 * 30.4
                    baseMensualCon = baseMensual + montoPTU_SAR

                    oISPTCMAT.CalculoReglamento113SinSubsEmp_(baseMensualCon)
                    montoPTUAUX0 = oISPTCMAT.ISPT - oImp.ISPT

                    If montoPTU_SAR <> 0 Then
                        montoPTUAUX1 = montoPTUAUX0 / montoPTU_SAR
                        montoAUX3 += montoPTU * montoPTUAUX1
                    Else
                        montoAUX3 += 0
                    End If

                Else
                    montoAUX3 += 0
                End If

                ' The sum of the three contributions is floored at zero.
                mCONCEPTOS_.Item("51B").Total = montoAUX3 + montoPTU0

                If mCONCEPTOS_.Item("51B").Total < 0 Then mCONCEPTOS_.Item("51B").Total = 0

            End If

        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Delegates the whole calculation to CalculaISRNominaSegunTabla and only adds the error
    ''' message.
    ''' </summary>
    Public Overridable Overloads Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)


        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets IMP1 (tax from table 113), CRED (from the CuotaFija of table 115) and their net into 51
    ''' or 51A. Mid-month, the taxable base is projected to DiasProy days and the tax is scaled back
    ''' to the period's days. At month end, actual month totals are used and amounts already
    ''' accumulated are subtracted.
    ''' </summary>
    Public Overridable Overloads Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODO_ As CLS_PERIODO
        Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADOR_ As CLS_TRABAJADORc

        Dim LimInf As Double
        Dim CuotaFija As Double
        Dim margenExederTabla As Double
        Dim factorAjusteAcumuladoMensual As Double
        Dim montoImpuestosXPeYAcumulado As Double
        Dim CreditoXPeYAcumulado As Double

        Dim montoPGR1MasProv As Double
        Dim diasAjuste As Double


        Dim diasNatPeriodoASubDevengadosYMen As Double
        Dim ISPTSinComprobacioMen As Double

        Dim DiasPeriodoAcumulado As Double

        Dim DiasProy As Double

        Dim ISPTSinComprobacio As Double
        Dim SUBSSinComprobacio As Double

        Dim ISPTSUBSConComprobacioMen As Double

        Dim CreditoXPeYAcumuladoAux As Double
        Dim CreditoXPeYAcumuladoAux1 As Double

        Dim ISPTSUBSConComprobaCre As Double
        Dim ISPTSUBSConComprobaCre1 As Double

        Dim AcumuladoDiasSinCreditoSalario As Double

        Try

            mTRABAJADOR_ = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS
            mPERIODO_ = mPERIODO
            mANUALES_ = mANUALES
            DiasProy = gPARAMS02.DiasProyecta

            ' Period days include DIASC and subtract DAUS. Unlike the voucher methods, DIASO is
            ' not added back.
            diasNatPeriodoASubDevengadosYMen = mCONCEPTOS_.Item("DVIG").Total + mCONCEPTOS_.Item("SEPD").Total + mCONCEPTOS_.Item("DPEND").Total + mCONCEPTOS_.Item("DVAC").Total + mCONCEPTOS_.Item("DIASC").Total
            diasNatPeriodoASubDevengadosYMen = diasNatPeriodoASubDevengadosYMen - mCONCEPTOS_.Item("DAUS").Total


            DiasPeriodoAcumulado = mANUALES_.Item("DVIG").AcumuladoMensual + mANUALES_.Item("SEPD").AcumuladoMensual + mANUALES_.Item("DPEND").AcumuladoMensual + mANUALES_.Item("DVAC").AcumuladoMensual + mANUALES_.Item("DIASC").AcumuladoMensual
            DiasPeriodoAcumulado = DiasPeriodoAcumulado - mANUALES_.Item("DAUS").AcumuladoMensual

            ' Tax and credit are computed only when the current PGR1 + PSGR is positive. Otherwise
            ' IMP1, SUBS and CRED are zeroed.
            If mCONCEPTOS_.Item("PGR1").Total + mCONCEPTOS_.Item("PSGR").Total > 0 Then

                If mPERIODO_.IsMesFin Then
                    ' At month end, the base is this month's accumulated plus current taxable
                    ' amounts, with no projection.
                    montoPGR1MasProv = IIf(diasNatPeriodoASubDevengadosYMen > 0, ((mANUALES_.Item("PGR1").AcumuladoMensual + mCONCEPTOS_.Item("PGR1").Total) + ((mANUALES_.Item("PSGR").AcumuladoMensual + mCONCEPTOS_.Item("PSGR").Total))), 0)
                Else
                    ' Mid-month, the accumulated plus current amount is divided by the current
                    ' period's days and scaled to DiasProy. Example: 0 + 7500 over 15 days with
                    ' DiasProy 30 gives 15000. IIf evaluates both branches, so with zero days the
                    ' Double division still runs, yielding Infinity or NaN rather than an
                    ' exception, and the 0 is chosen.
                    montoPGR1MasProv = IIf(diasNatPeriodoASubDevengadosYMen > 0, (((mANUALES_.Item("PGR1").AcumuladoMensual + mCONCEPTOS_.Item("PGR1").Total) + (mANUALES_.Item("PSGR").AcumuladoMensual + mCONCEPTOS_.Item("PSGR").Total)) / diasNatPeriodoASubDevengadosYMen * DiasProy), 0)
                End If

                diasAjuste = 0


                ' A captured PGR1 (first nonzero of Cap1 to Cap3) replaces both the projected base
                ' and the current total. It is used directly as the table base, without
                ' projection.
                If mCONCEPTOS_.Item("PGR1").Cap1 <> 0 Then
                    montoPGR1MasProv = mCONCEPTOS_.Item("PGR1").Cap1
                    mCONCEPTOS_.Item("PGR1").Total = montoPGR1MasProv

                ElseIf mCONCEPTOS_.Item("PGR1").Cap2 <> 0 Then
                    montoPGR1MasProv = mCONCEPTOS_.Item("PGR1").Cap2
                    mCONCEPTOS_.Item("PGR1").Total = montoPGR1MasProv

                ElseIf mCONCEPTOS_.Item("PGR1").Cap3 <> 0 Then
                    montoPGR1MasProv = mCONCEPTOS_.Item("PGR1").Cap3
                    mCONCEPTOS_.Item("PGR1").Total = montoPGR1MasProv
                End If

                Dim oTABLASISPT_113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(montoPGR1MasProv)
                Dim oTABLASISPT_114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(montoPGR1MasProv)
                Dim oTABLASISPT_115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(montoPGR1MasProv)

                LimInf = oTABLASISPT_113.LimiteInferior
                CuotaFija = oTABLASISPT_113.CuotaFija
                margenExederTabla = oTABLASISPT_113.Excedente / 100

                ' Tax = (base − lower limit) × excess percent + fixed fee. Example: base 15000,
                ' limit 10000 and 20% give 1000, plus a fee of 500, for 1500.
                montoImpuestosXPeYAcumulado = ((montoPGR1MasProv - LimInf) * margenExederTabla) + CuotaFija

                ' At month end, tax already accumulated this month is subtracted. Mid-month, the
                ' projected tax is prorated to the period. Example: 1500 / 30 × 15 = 750.
                If mPERIODO_.IsMesFin Then
                    montoImpuestosXPeYAcumulado = montoImpuestosXPeYAcumulado - mANUALES_.Item("IMP1").AcumuladoMensual
                Else
                    montoImpuestosXPeYAcumulado = montoImpuestosXPeYAcumulado / DiasProy * diasNatPeriodoASubDevengadosYMen
                End If

                mCONCEPTOS_.Item("IMP1").Total = montoImpuestosXPeYAcumulado


                ' A captured IMP1 replaces the table result, and the credit is still computed
                ' afterwards.
                If mCONCEPTOS_.Item("IMP1").Capturado Then
                    mCONCEPTOS_.Item("IMP1").Total = mCONCEPTOS_.Item("IMP1").Cap1
                End If

                'SUBSIDIO

                mCONCEPTOS_.Item("SUBS").Total = 0


                'CREDITO


                CreditoXPeYAcumulado = oTABLASISPT_115.CuotaFija

                'PARA IMPUESTO A CARGO

                If mPERIODO_.IsMesFin Then
                    ' At month end, the accumulated credit is subtracted and the remainder is
                    ' scaled by period days over mPERIODO_.Dias.
                    CreditoXPeYAcumulado = CreditoXPeYAcumulado - mANUALES_.Item("CRED").AcumuladoMensual
                    CreditoXPeYAcumulado = CreditoXPeYAcumulado / mPERIODO_.Dias * diasNatPeriodoASubDevengadosYMen
                Else
                    ' Mid-month, the credit is prorated by period days over DiasProy, the same way
                    ' as the tax.
                    CreditoXPeYAcumulado = CreditoXPeYAcumulado / DiasProy * diasNatPeriodoASubDevengadosYMen
                End If

                mCONCEPTOS_.Item("CRED").Total = CreditoXPeYAcumulado

                If mCONCEPTOS_.Item("CRED").Capturado Then
                    mCONCEPTOS_.Item("CRED").Total = mCONCEPTOS_.Item("CRED").Cap1
                End If
            Else
                mCONCEPTOS_.Item("IMP1").Total = 0
                mCONCEPTOS_.Item("SUBS").Total = 0
                mCONCEPTOS_.Item("CRED").Total = 0
            End If

            ' A positive net goes to 51 and a negative net goes to 51A, kept as a negative value.
            ' A net of exactly zero leaves both concepts as they were.
            ISPTSinComprobacioMen = mCONCEPTOS_.Item("IMP1").Total - mCONCEPTOS_.Item("CRED").Total

            If ISPTSinComprobacioMen > 0 Then
                mCONCEPTOS_.Item("51").Total = ISPTSinComprobacioMen
                mCONCEPTOS_.Item("51A").Total = 0

            ElseIf ISPTSinComprobacioMen < 0 Then
                mCONCEPTOS_.Item("51").Total = 0
                mCONCEPTOS_.Item("51A").Total = ISPTSinComprobacioMen
            End If

            'FAVOR DEL TRABAJADOR  '' CORRECION EN MENSUALES
            If mPERIODO_.IsMesFin And (mCONCEPTOS_.Item("PERC").Total > 0) Then   '' agregamos este validador para que aplique las formulas de mes ya que las quincenales no se sacan
                ' The month-end correction runs only when PERC is positive.
                Dim DiasMes As Integer = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO_.FechaInicial), DateAndTime.Month(mPERIODO_.FechaInicial))

                Dim DiasNatAnuales As Double = 0
                ' Days combine the current and month-accumulated counts, subtracting absences and
                ' the absolute value of DINCAP.
                DiasNatAnuales = DiasNatAnuales + mCONCEPTOS_.Item("DVIG").Total + mCONCEPTOS_.Item("SEPD").Total + mCONCEPTOS_.Item("DPEND").Total + mCONCEPTOS_.Item("DVAC").Total
                DiasNatAnuales = DiasNatAnuales - (mCONCEPTOS_.Item("DAUS").Total + IIf(mCONCEPTOS_.Item("DINCAP").Total < 0, mCONCEPTOS_.Item("DINCAP").Total * -1, mCONCEPTOS_.Item("DINCAP").Total))
                DiasNatAnuales = DiasNatAnuales + mANUALES_.Item("DVIG").AcumuladoMensual + mANUALES_.Item("SEPD").AcumuladoMensual + mANUALES_.Item("DPEND").AcumuladoMensual + mANUALES_.Item("DVAC").AcumuladoMensual
                DiasNatAnuales = DiasNatAnuales - (mANUALES_.Item("DAUS").AcumuladoMensual + IIf(mANUALES_.Item("DINCAP").AcumuladoMensual < 0, mANUALES_.Item("DINCAP").AcumuladoMensual * -1, mANUALES_.Item("DINCAP").AcumuladoMensual))

                ' With Aplica_Dev_ISR set and a negative IMP1, concept 800 takes IMP1's absolute
                ' value, 51 is cleared, and 51A becomes −(CRED / days in month × days). Example:
                ' −(300 / 30 × 30) = −300.
                If mTRABAJADOR_.Aplica_Dev_ISR And mCONCEPTOS_.Item("IMP1").Total < 0 Then

                    mCONCEPTOS_.Item("800").Total = mCONCEPTOS_.Item("IMP1").Total * -1
                    mCONCEPTOS_.Item("51").Total = 0
                    mCONCEPTOS_.Item("51A").Total = mCONCEPTOS_.Item("CRED").Total / DiasMes * DiasNatAnuales * -1

                    If mCONCEPTOS_.Item("PERC").Total <= 0 Then
                        mCONCEPTOS_.Item("IMP1").Total = 0
                        mCONCEPTOS_.Item("CRED").Total = 0
                        mCONCEPTOS_.Item("800").Total = 0
                    End If

                ElseIf Not mTRABAJADOR_.Aplica_Dev_ISR And mCONCEPTOS_.Item("IMP1").Total < 0 Then
                    mCONCEPTOS_.Item("IMP1").Total = 0
                    mCONCEPTOS_.Item("CRED").Total = 0
                    mCONCEPTOS_.Item("51").Total = 0
                    mCONCEPTOS_.Item("51A").Total = 0
                End If
            End If

            ' Captures are applied last. If both 51 and 51A are captured, 51A wins because it is
            ' checked second and clears 51.
            If mCONCEPTOS_.Item("51").Capturado Then
                mCONCEPTOS_.Item("51").Total = mCONCEPTOS_.Item("51").Cap1
                mCONCEPTOS_.Item("51A").Total = 0
            End If

            If mCONCEPTOS_.Item("51A").Capturado Then
                mCONCEPTOS_.Item("51").Total = 0
                mCONCEPTOS_.Item("51A").Total = mCONCEPTOS_.Item("51A").Cap1
            End If


        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR_.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets IMP1 and CRED for the whole month from the projected monthly base, then spreads what
    ''' remains after month-to-date amounts evenly over the periods left in the month.
    ''' </summary>
    Public Overridable Overloads Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODO_ As CLS_PERIODO
        Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADOR_ As CLS_TRABAJADORc

        Dim LimInf As Double
        Dim CuotaFija As Double
        Dim margenExederTabla As Double
        Dim factorAjusteAcumuladoMensual As Double
        Dim montoImpuestosXPeYAcumulado As Double
        Dim CreditoXPeYAcumulado As Double

        Dim montoPGR1MasProv As Double
        Dim factorProyeccionLimitePeriodo As Double
        Dim diasNatPeriodoASubDevengadosYMen As Double
        Dim ISPTSinComprobacioMen As Double

        Dim SubsidioEmpleoAcumuladoMensual As Double
        Dim DiasPeriodoAcumulado As Double

        Dim DiasProy As Double

        Dim ISPTSinComprobacio As Double
        Dim SUBSSinComprobacio As Double

        Dim ISPTSUBSConComprobacioMen As Double

        Dim CreditoXPeYAcumuladoAux As Double
        Dim CreditoXPeYAcumuladoAux1 As Double

        Dim ISPTSUBSConComprobaCre As Double
        Dim ISPTSUBSConComprobaCre1 As Double

        Dim AcumuladoDiasSinCreditoSalario As Double

        Dim tablaISR_113 As CLS_TABLAS_IMPUESTOS
        Dim tablaISR_114 As CLS_TABLAS_IMPUESTOS
        Dim tablaISR_115 As CLS_TABLAS_IMPUESTOS

        Dim periodosASubsidiar As Integer

        Try

            mTRABAJADOR_ = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS
            mPERIODO_ = mPERIODO
            mANUALES_ = mANUALES

            ' Periods left include the current one. Example: 2 sequences per month with the
            ' current sequence at 1 gives 2. The count is floored at 1 so the later divisions
            ' never use zero.
            periodosASubsidiar = mPERIODO_.SecuenciasMes - mPERIODO.SecuenciaActual + 1

            If periodosASubsidiar <= 0 Then
                periodosASubsidiar = 1
            End If

            ' A captured PGR1 is used as the whole monthly base. Otherwise the current amount is
            ' repeated for the remaining periods and added to the accumulated amount. Example:
            ' 5000 × 2 + 0 = 10000.
            If mCONCEPTOS_.Item("PGR1").Capturado Then
                mCONCEPTOS_.Item("PGR1").Total = mCONCEPTOS_.Item("PGR1").Cap1
                montoPGR1MasProv = mCONCEPTOS_.Item("PGR1").Total
            Else
                montoPGR1MasProv = (mCONCEPTOS_.Item("PGR1").Total * periodosASubsidiar) + mANUALES_.Item("PGR1").AcumuladoMensual
            End If

            ' The test uses the current period's PGR1, not the projected base.
            If mCONCEPTOS_.Item("PGR1").Total > 0 Then

                tablaISR_113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(montoPGR1MasProv)
                tablaISR_114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(montoPGR1MasProv)
                tablaISR_115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(montoPGR1MasProv)

                If mCONCEPTOS_.Item("IMP1").Capturado Then
                    mCONCEPTOS_.Item("IMP1").Total = mCONCEPTOS_.Item("IMP1").Cap1
                Else
                    LimInf = tablaISR_113.LimiteInferior
                    CuotaFija = tablaISR_113.CuotaFija
                    margenExederTabla = tablaISR_113.Excedente / 100

                    montoImpuestosXPeYAcumulado = ((montoPGR1MasProv - LimInf) * margenExederTabla) + CuotaFija

                    ' Monthly tax minus IMP1 already accumulated gives what is still owed this
                    ' month.
                    mCONCEPTOS_.Item("IMP1").Total = montoImpuestosXPeYAcumulado - mANUALES_.Item("IMP1").AcumuladoMensual
                End If

                If mCONCEPTOS_.Item("CRED").Capturado Then
                    mCONCEPTOS_.Item("CRED").Total = mCONCEPTOS_.Item("CRED").Cap1
                Else

                    CreditoXPeYAcumulado = tablaISR_115.CuotaFija

                    ' The credit from table 115 is reduced by the credit already accumulated this
                    ' month.
                    mCONCEPTOS_.Item("CRED").Total = CreditoXPeYAcumulado - mANUALES_.Item("CRED").AcumuladoMensual
                End If

                ' Both captured and computed values are divided by the periods left. Example: 1200
                ' owed over 2 periods gives 600 now.
                mCONCEPTOS_.Item("IMP1").Total = mCONCEPTOS_.Item("IMP1").Total / periodosASubsidiar
                mCONCEPTOS_.Item("CRED").Total = mCONCEPTOS_.Item("CRED").Total / periodosASubsidiar

            Else
                mCONCEPTOS_.Item("IMP1").Total = 0
                mCONCEPTOS_.Item("CRED").Total = 0
                mCONCEPTOS_.Item("SUBS").Total = 0
            End If

            ' Same netting as the month-based method: positive goes to 51, negative to 51A, and
            ' zero changes neither.
            ISPTSinComprobacioMen = mCONCEPTOS_.Item("IMP1").Total - mCONCEPTOS_.Item("CRED").Total

            If ISPTSinComprobacioMen > 0 Then
                mCONCEPTOS_.Item("51").Total = ISPTSinComprobacioMen
                mCONCEPTOS_.Item("51A").Total = 0

            ElseIf ISPTSinComprobacioMen < 0 Then
                mCONCEPTOS_.Item("51").Total = 0
                mCONCEPTOS_.Item("51A").Total = ISPTSinComprobacioMen
            End If

            'ISPT GRAVADO
            If mCONCEPTOS_.Item("51").Capturado Then
                ' The first nonzero capture wins. With all captures at zero, 51 keeps its computed
                ' value, but 51A is still cleared.
                If mCONCEPTOS_.Item("51").Cap1 <> 0 Then
                    mCONCEPTOS_.Item("51").Total = mCONCEPTOS_.Item("51").Cap1
                ElseIf mCONCEPTOS_.Item("51").Cap2 <> 0 Then
                    mCONCEPTOS_.Item("51").Total = mCONCEPTOS_.Item("51").Cap2
                ElseIf mCONCEPTOS_.Item("51").Cap3 <> 0 Then
                    mCONCEPTOS_.Item("51").Total = mCONCEPTOS_.Item("51").Cap3
                End If

                mCONCEPTOS_.Item("51A").Total = 0

            End If

            'ISPT EXENTO
            If mCONCEPTOS_.Item("51A").Capturado Then

                ' The first nonzero capture wins and 51 is cleared. This runs after the 51
                ' capture, so it wins when both are captured.
                If mCONCEPTOS_.Item("51A").Cap1 <> 0 Then
                    mCONCEPTOS_.Item("51A").Total = mCONCEPTOS_.Item("51A").Cap1
                ElseIf mCONCEPTOS_.Item("51A").Cap2 <> 0 Then
                    mCONCEPTOS_.Item("51A").Total = mCONCEPTOS_.Item("51A").Cap2
                ElseIf mCONCEPTOS_.Item("51A").Cap3 <> 0 Then
                    mCONCEPTOS_.Item("51A").Total = mCONCEPTOS_.Item("51A").Cap3
                End If

                mCONCEPTOS_.Item("51").Total = 0

            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR_.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Passes all inputs, including the Operacion string, to CalculaISRNominaIncisoCMixto and only
    ''' adds the error message.
    ''' </summary>
    Public Overridable Overloads Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal Operacion As String)

        Try
            CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try

    End Function

#End Region


End Class
