' Calculates payroll tax deductions, each stored under a string concept key ("51", "51A", "51B"
' and so on) in the concept collection passed to every method. Each method reads other concepts'
' totals from that collection and writes Total, and sometimes Exento, Gravado or Saldo, back into
' it, so the collection is the shared state and call order matters. For example,
' d_51F_IVA_RETENIDO_ reads the 51J total that d_51J_IVA_CAUSADO_HONORARIOS_ writes. A recurring
' pattern lets captured values Cap1, Cap2 and Cap3 replace a computed Total, with the first
' nonzero one winning. Every method catches exceptions and shows a message box; only d_51_ISPT_SA_
' rethrows.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.CONECTION_TRABAJADOR
Imports LORVAVEX.ZALBENO.CONECTION_ELVIZA

Imports LORVAVEX.ZALBENO.CALCULO.CLS_REGISTRO_PATRONAL
Imports LORVAVEX.ZALBENO.CALCULO.CLS_ENTIDAD_FEDERATIVA
Imports LORVAVEX.ZALBENO.CALCULO.CLS_GRUPO_NOMINA
Imports LORVAVEX.ZALBENO.CALCULO.CLS_DATO_TIPO

Imports LORVAVEX.ZALBENO.CALCULO.JORNADAS
Imports LORVAVEX.ZALBENO.CALCULO

Imports LORVAVEX.ZALBENO.MOD_CRYSTAL
Imports LORVAVEX.ZALBENO.MOD_IMPUESTOS
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.ZALBENO

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_RENBERO_031

    Implements I_FORMULARIO

#Region "ISPT SUELDOS Y ASIMILABLES Y AGUINALDO"

    ''' <summary>
    ''' Projects the period's taxable amount to a monthly figure and looks it up in three tax
    ''' tables. It derives monthly tax, subsidy and credit, then scales each back to the period by
    ''' TotalG / DiasProyeccionMensual. Finally it nets them into "51" (positive result) or "51A"
    ''' (zero or negative result). It writes PGR1, IMP1, SUBS, SUBN, CRED, 51 and 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Try
            oTRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                Dim WLI As Double
                Dim WCuotaFija As Double
                Dim WFactor As Double
                Dim WImp As Double
                Dim WLI2 As Double
                Dim WCF2 As Double
                Dim WF2 As Double
                Dim WImp2 As Double
                Dim WSubE As Double
                Dim WCredito As Double

                Dim TotalG, TotalGMen As Double
                Dim DiasProyeccionMensual As Double


                DiasProyeccionMensual = gPARAMS02.DiasProyecta
                ' This constant overwrites the parameter read on the line above, so every
                ' projection below uses 30.4166 days.
                DiasProyeccionMensual = 30.4166


                ' With Double division, a TotalG of zero does not throw. It yields Infinity or
                ' NaN, so the monthly figure is set to zero before the table lookups.
                TotalG = .Item("DNOM").Total + .Item("DPEND").Total

                ' Converts the period amount to a monthly one, e.g. PGR1 = 3000 with TotalG = 15
                ' gives 3000 / 15 * 30.4166 = 6083.32.
                TotalGMen = .Item("PGR1").Total / TotalG * DiasProyeccionMensual

                ' A nonzero capture replaces PGR1's Total in the collection itself, not just
                ' locally, so later readers of PGR1 see the captured base. Capturado is not
                ' checked here. The monthly figure is recomputed from the new total.
                If .Item("PGR1").Cap1 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    TotalGMen = .Item("PGR1").Total / TotalG * DiasProyeccionMensual

                ElseIf .Item("PGR1").Cap2 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap2
                    TotalGMen = .Item("PGR1").Total / TotalG * DiasProyeccionMensual

                ElseIf .Item("PGR1").Cap3 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap3
                    TotalGMen = .Item("PGR1").Total / TotalG * DiasProyeccionMensual

                End If
                If TotalG = 0 Then
                    TotalGMen = 0
                End If
                ' Each lookup returns the bracket row for the monthly amount. Of the credit table
                ' (115), only CuotaFija is used below.
                Dim oImp01_113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(TotalGMen)
                Dim oSubs114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(TotalGMen)
                Dim oCred115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(TotalGMen)

                'IMP01
                WLI = oImp01_113.LimiteInferior
                WCuotaFija = oImp01_113.CuotaFija
                ' Excedente is a percentage, hence the division by 100.
                WFactor = oImp01_113.Excedente / 100
                ' Bracket formula, e.g. monthly 6083.32 in a bracket with lower limit 5000, fixed
                ' quota 300 and 10% gives 1083.32 * 0.10 + 300 = 408.33.
                WImp = (TotalGMen - WLI) * WFactor + WCuotaFija
                ' Prorates monthly tax back to the period, e.g. 408.33 / 30.4166 * 15 = 201.37.
                .Item("IMP1").Total = WImp / DiasProyeccionMensual * TotalG

                ' Unlike PGR1 and CRED, the IMP1 override applies only when the concept is flagged
                ' as captured.
                If .Item("IMP1").Capturado = True Then
                    If .Item("IMP1").Cap1 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1

                    ElseIf .Item("IMP1").Cap2 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap2

                    ElseIf .Item("IMP1").Cap3 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap3

                    End If
                End If

                'SUBS014
                WLI2 = oSubs114.LimiteInferior
                WCF2 = oSubs114.CuotaFija
                WF2 = oSubs114.Excedente / 100
                ' The subsidy multiplies the excess by both the tax-table factor (WFactor) and the
                ' subsidy-table factor (WF2). Only the portion given by gPARAMS02.FactorSubcidio
                ' goes to SUBS.
                WImp2 = ((TotalGMen - WLI2) * WFactor * WF2 + WCF2) * gPARAMS02.FactorSubcidio
                .Item("SUBS").Total = WImp2 / DiasProyeccionMensual * TotalG

                'SUBN014
                .Item("SUBN").Total = (((TotalGMen - WLI2) * WFactor * WF2 + WCF2) - WImp2) / DiasProyeccionMensual * TotalG

                'CRED015
                WSubE = oCred115.CuotaFija
                ' The credit is the table's fixed quota prorated to the period. Captures below
                ' replace it without a Capturado check.
                .Item("CRED").Total = WSubE / DiasProyeccionMensual * TotalG
                If .Item("CRED").Cap1 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap1

                ElseIf .Item("CRED").Cap2 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap2

                ElseIf .Item("CRED").Cap3 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap3

                End If
                ' Netting uses the IMP1 and CRED totals after any overrides, e.g. IMP1 201.37,
                ' SUBS 50 and CRED 180 give -28.63. That result goes to 51A, and 51 is set to
                ' zero.
                WCredito = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)

                If WCredito > 0 Then
                    .Item("51").Total = WCredito
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    .Item("51A").Total = WCredito

                End If
                ' Overriding 51 here does not recalculate 51A, which keeps the value from the
                ' netting above.
                If .Item("51").Capturado Then

                    If .Item("51").Cap1 <> 0 Then

                        .Item("51").Total = .Item("51").Cap1

                    ElseIf .Item("51").Cap2 <> 0 Then

                        .Item("51").Total = .Item("51").Cap2

                    ElseIf .Item("51").Cap3 <> 0 Then

                        .Item("51").Total = .Item("51").Cap3

                    End If
                End If

                'IMPUESTO A FAVOR
                If .Item("51A").Cap1 <> 0 Then

                    .Item("51A").Total = .Item("51A").Cap1

                ElseIf .Item("51A").Cap2 <> 0 Then

                    .Item("51A").Total = .Item("51A").Cap2

                ElseIf .Item("51A").Cap3 <> 0 Then

                    .Item("51A").Total = .Item("51A").Cap3

                End If


            End With

        Catch ex As Exception
            ' Includes the worker key in the message, then rethrows so the caller also sees the
            ' failure.
            MessageBox.Show("d_51_ISPT_SA_ (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
            Throw

        End Try
    End Function

    '[REGLAMENTO CON FORMULA NUEVA] 
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Builds 51B from the tax attributable to concepts 30, 08A, 21 and 29 when each has
        ' Reglamento 86. Each concept uses the same marginal-rate method. Tax the monthly salary
        ' alone, then tax it plus the concept's amount spread as amount / 365 * 30. The difference
        ' divided by that spread amount gives a rate, which is applied to the whole amount.
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim SB30, SB21, SB29, SB08A As Double
        Dim SC30B, SC30A As Double
        Dim TGV30n, TGV30n1 As Double
        Dim RP30, RP21, RP29, RP08A As Double

        Dim impuestos1_113 As New CLS_IMPUESTOS
        Dim impuestos6_113 As New CLS_IMPUESTOS '30
        Dim impuestos8_113 As New CLS_IMPUESTOS '08A, 21 Y 29

        Dim SueldoDiario As Double
        Dim DiasCorresPeriodo As Integer
        Try
            oCONCEPTOS = mCONCEPTOS

            RP29 = 0
            RP30 = 0
            RP21 = 0
            DiasCorresPeriodo = 30
            ' Despite its name, SueldoDiario holds the 30-day salary here, e.g. daily 300 gives
            ' 9000. impuestos1_113 then holds the baseline tax on that salary.
            SueldoDiario = mTRABAJADOR.SueldoDiario * DiasCorresPeriodo
            impuestos1_113.CalculoReglamento113SinSubsEmp_(SueldoDiario)
            If oCONCEPTOS.Item("30").Reglamento = 86 Then
                If oCONCEPTOS.Item("51B").Capturado = True Then
                    ' A captured 51B short-circuits only concept 30's calculation. The later 51B
                    ' step uses Cap1 directly anyway, so the other RP values do not matter when
                    ' 51B is captured.
                    RP30 = oCONCEPTOS.Item("51B").Cap1
                Else
                    ' Concepts 30 and 21 subtract their exempt counterparts (EX30, EX21); 08A and
                    ' 29 use their full totals.
                    SB30 = oCONCEPTOS.Item("30").Total - oCONCEPTOS.Item("EX30").Total
                    SC30A = SB30 / 365 * DiasCorresPeriodo
                    SC30B = SueldoDiario + SC30A
                    impuestos6_113.CalculoReglamento113SinSubsEmp_(SC30B)
                    TGV30n = impuestos6_113.ISPT - impuestos1_113.ISPT
                    ' Example: SB30 = 7300 gives SC30A = 600. If tax on 9600 exceeds tax on 9000
                    ' by 120, the rate is 0.2 and RP30 = 1460. A zero SC30A (zero amount) yields
                    ' zero instead of dividing.
                    If SC30A <> 0 Then
                        TGV30n1 = TGV30n / SC30A
                        RP30 = SB30 * TGV30n1
                    Else
                        RP30 = 0
                    End If
                    ' Zeroes RP30 when either 890Z or 590Z is captured and either one has a
                    ' nonzero Cap1. The two checks need not match the same concept.
                    If (oCONCEPTOS.Item("890Z").Capturado Or oCONCEPTOS.Item("590Z").Capturado) And (oCONCEPTOS.Item("890Z").Cap1 <> 0 Or oCONCEPTOS.Item("590Z").Cap1 <> 0) Then
                        RP30 = 0
                    End If
                End If
            Else
                RP30 = 0
            End If

            If oCONCEPTOS.Item("08A").Reglamento = 86 Then
                SB08A = oCONCEPTOS.Item("08A").Total
                SC30A = SB08A / 365 * DiasCorresPeriodo
                SC30B = SueldoDiario + SC30A
                ' SC30A, SC30B, TGV30n and impuestos8_113 are reused by the 08A, 21 and 29 blocks.
                ' Each block reassigns them before reading.
                impuestos8_113.CalculoReglamento113SinSubsEmp_(SC30B)
                TGV30n = impuestos8_113.ISPT - impuestos1_113.ISPT
                If SC30A <> 0 Then
                    TGV30n1 = TGV30n / SC30A
                    RP08A = SB08A * TGV30n1
                Else
                    RP08A = 0
                End If
            Else
                RP08A = 0
            End If

            If oCONCEPTOS.Item("21").Reglamento = 86 Then
                SB21 = oCONCEPTOS.Item("21").Total - oCONCEPTOS.Item("EX21").Total
                SC30A = SB21 / 365 * DiasCorresPeriodo
                SC30B = SueldoDiario + SC30A
                impuestos8_113.CalculoReglamento113SinSubsEmp_(SC30B)
                TGV30n = impuestos8_113.ISPT - impuestos1_113.ISPT
                If SC30A <> 0 Then
                    TGV30n1 = TGV30n / SC30A
                    RP21 = SB21 * TGV30n1
                Else
                    RP21 = 0
                End If
            Else
                RP21 = 0
            End If

            If oCONCEPTOS.Item("29").Reglamento = 86 Then
                SB29 = oCONCEPTOS.Item("29").Total
                SC30A = SB29 / 365 * DiasCorresPeriodo
                SC30B = SueldoDiario + SC30A
                impuestos8_113.CalculoReglamento113SinSubsEmp_(SC30B)
                TGV30n = impuestos8_113.ISPT - impuestos1_113.ISPT
                If SC30A <> 0 Then
                    TGV30n1 = TGV30n / SC30A
                    RP29 = SB29 * TGV30n1
                Else
                    RP29 = 0
                End If
            Else
                RP29 = 0
            End If

            ' A captured 51B takes Cap1 as is. Otherwise it is the sum of the four parts, floored
            ' at zero.
            If oCONCEPTOS.Item("51B").Capturado Then
                oCONCEPTOS.Item("51B").Total = oCONCEPTOS.Item("51B").Cap1
            Else
                oCONCEPTOS.Item("51B").Total = RP30 + RP21 + RP29 + RP08A
                If oCONCEPTOS.Item("51B").Total < 0 Then
                    oCONCEPTOS.Item("51B").Total = 0
                End If
            End If

            ' In a period that is special but not special2, ISR, the tax-in-favor, IMP1 and CRED
            ' are zeroed. This sticks only if d_51_ISPT_SA_ does not run afterwards, since that
            ' method rewrites all four.
            If (mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2) Then
                oCONCEPTOS.Item("51A").Total = 0
                oCONCEPTOS.Item("51").Total = 0
                oCONCEPTOS.Item("IMP1").Total = 0
                oCONCEPTOS.Item("CRED").Total = 0
            End If

        Catch ex As Exception
            ' The exception is swallowed after the message, so 51B may keep whatever value it had
            ' when the error occurred.
            MessageBox.Show("CLS_RENBERO_031.d__REGLAMENTO_86_ : " & ex.Message)

        End Try
    End Function

    '[REGLAMENTO CON FORMULA NUEVA] 
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' A captured 51C takes the first nonzero capture, or zero. Otherwise the effective tax
        ' rate on one month's salary is applied to PGR3. The month's length comes from the
        ' period's start date, e.g. 28 days at 400 per day gives 11200. If its tax is 1120, the
        ' rate is 0.10, and PGR3 = 5000 gives 500.
        Dim mDiasDelMes As Integer
        Dim mIngresoMensual As Double
        Dim TasaPresentePeriodo As Double = 0
        Dim mp As Double

        Dim impuestos11_113 As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS("51C")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    mDiasDelMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    mIngresoMensual = mTRABAJADOR.SueldoDiario * mDiasDelMes
                    'CALCULA ISR ACUMULADO SOBRE EL PERIODO
                    impuestos11_113.CalculoReglamento113SinSubsEmp_(mIngresoMensual)

                    ' This is an average rate (tax / income), not the marginal rate used by the
                    ' Reglamento 86 method.
                    TasaPresentePeriodo = impuestos11_113.ISPT / mIngresoMensual

                    mp = mCONCEPTOS("PGR3").Total * TasaPresentePeriodo

                    ' SE VERIFICA SI EXISTE CREDITO
                    If mp < 0 Then
                        ' A negative result is stored as a positive amount in concept 800, and 51C
                        ' is set to zero.
                        mCONCEPTOS("800").Total = mp * -1
                        .Total = 0
                    Else
                        .Total = mp
                    End If


                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)

        End Try
    End Function

#End Region

    ''' <summary>
    ''' Consumes a captured 51D once. A negative Cap1 goes to 890Z as a positive amount, and a
    ''' positive Cap1 goes to 590Z. All 51D fields and its Capturado flag are then cleared, so a
    ''' second call does nothing. Cap2 and Cap3 are cleared without being routed anywhere.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("51D")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        If .Cap1 < 0 Then
                            mCONCEPTOS("890Z").Total = .Cap1 * -1
                        ElseIf .Cap1 > 0 Then
                            mCONCEPTOS("590Z").Total = .Cap1
                        End If
                    End If
                    mCONCEPTOS("51D").Cap1 = 0
                    mCONCEPTOS("51D").Cap2 = 0
                    mCONCEPTOS("51D").Cap3 = 0
                    mCONCEPTOS("51D").Total = 0
                    mCONCEPTOS("51D").Exento = 0
                    mCONCEPTOS("51D").Capturado = False

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Applies only the first nonzero capture of 51B, without checking Capturado. If all captures
    ''' are zero, the existing Total is left unchanged.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("51B").Cap1 <> 0 Then

                    .Item("51B").Total = .Item("51B").Cap1

                ElseIf .Item("51B").Cap2 <> 0 Then

                    .Item("51B").Total = .Item("51B").Cap2

                ElseIf .Item("51B").Cap3 <> 0 Then

                    .Item("51B").Total = .Item("51B").Cap3

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)

        End Try
    End Function

    '51c
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' A captured 51C takes Cap1, or zero. Otherwise each saved balance for 51C is drawn down
        ' by its installment. Saldo 500 with Descuento 200 adds 200 and leaves 300. Saldo 150 with
        ' Descuento 200 adds only 150 and leaves 0.
        Dim oSALDO As CLS_SALDOS
        Dim mSaldoActual As Double
        Try
            If mCONCEPTOS("51C").Capturado Then
                If Not mCONCEPTOS("51C").Cap1 = 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            ElseIf mSALDOS IsNot Nothing Then
                For Each oSALDO In mSALDOS
                    If oSALDO.ClaveConcepto = "51C" Then
                        mSaldoActual = oSALDO.Saldo - oSALDO.Descuento
                        With mCONCEPTOS("51C")
                            ' The += accumulates onto the Total 51C already holds, so several 51C
                            ' balances add together. Saldo, however, keeps only the last matching
                            ' record's remainder.
                            .Total += IIf(mSaldoActual > 0, oSALDO.Descuento, oSALDO.Saldo)
                        End With
                        mCONCEPTOS("51C").Saldo = IIf(mSaldoActual > 0, mSaldoActual, 0)
                    End If
                Next
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Same capture-override pattern as 51B. Without a nonzero capture, the 51E total is left
    ''' untouched.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51E").Cap1 <> 0 Then

                    .Item("51E").Total = .Item("51E").Cap1

                ElseIf .Item("51E").Cap2 <> 0 Then

                    .Item("51E").Total = .Item("51E").Cap2

                ElseIf .Item("51E").Cap3 <> 0 Then

                    .Item("51E").Total = .Item("51E").Cap3

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)

        End Try
    End Function

#Region "CFDI 2.4"
    ''' <summary>
    ''' A captured 51B takes only Cap1; Cap2 and Cap3 are ignored, and an uncaptured Total is left
    ''' as it was. Exento and Gravado are always zeroed. The CFDI methods below for 51C, 51D, 51E,
    ''' 51H and 51I follow this same shape for their own concept.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                End If

                .Item("51B").Exento = 0
                .Item("51B").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same shape as the method above, applied to 51C.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51C").Capturado Then
                    .Item("51C").Total = .Item("51C").Cap1
                End If

                .Item("51C").Exento = 0
                .Item("51C").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same shape, applied to 51D. Unlike d_51D_AjusteAnualIspt, it leaves the capture in place.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51D").Capturado Then
                    .Item("51D").Total = .Item("51D").Cap1
                End If

                .Item("51D").Exento = 0
                .Item("51D").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same shape, applied to 51E.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51E").Capturado Then
                    .Item("51E").Total = .Item("51E").Cap1
                End If

                .Item("51E").Exento = 0
                .Item("51E").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Always 10% of the 01A total, with no capture override and no change to Exento or Gravado,
    ''' e.g. 01A = 10000 gives 1000.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCOL_CON As CLS_COLLECTION_CONCEPTOS
            Dim mISR As Double
            mCOL_CON = mCONCEPTOS
            mISR = mCOL_CON.Item("01A").Total * 0.1
            mCOL_CON.Item("51G").Total = mISR
        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-only shape, applied to 51H.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51H").Capturado Then
                    .Item("51H").Total = .Item("51H").Cap1
                End If

                .Item("51H").Exento = 0
                .Item("51H").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-only shape, applied to 51I.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51I").Capturado Then
                    .Item("51I").Total = .Item("51I").Cap1
                End If

                .Item("51I").Exento = 0
                .Item("51I").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51J").Capturado Then
                    .Item("51J").Total = .Item("51J").Cap1
                Else
                    ' Without a capture, 51J is stored negative: 16% of 01A with the sign flipped,
                    ' e.g. 01A = 10000 gives -1600.
                    .Item("51J").Total = .Item("01A").Total * 0.16 * -1
                End If

                .Item("51J").Exento = 0
                .Item("51J").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51F").Capturado Then
                    .Item("51F").Total = .Item("51F").Cap1
                Else
                    ' Two thirds of 51J with the sign flipped, e.g. 51J = -1600 gives 1066.67. 51J
                    ' must already be computed for this period, or the stale value is used.
                    .Item("51F").Total = .Item("51J").Total / 3 * 2 * -1
                End If

                .Item("51F").Exento = 0
                .Item("51F").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function
#End Region

End Class

End Namespace
