' Calculates payroll totals for one worker and period by reading and overwriting the Total of
' keyed entries in the concept collection, such as DEDU, PERC, CHEQ, TOTA, TARJ, EXEN and PGR1.
' Later formulas read totals that earlier ones leave behind. For example, the net-pay formulas
' subtract DEDU from PERC, and the deductible-exempt split reads EXEN, so those producers must run
' first. Each method catches its own exception, shows it in a message box and returns normally, so
' any totals already written stay in the collection. The helper routines fill perception and
' deduction totals from captured values or balances, and compute the last work anniversary.
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT
Imports Microsoft.VisualBasic
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_LORRITOR_505
    Implements I_FORMULARIO

#Region "Formulas"

    ''' <summary>
    ''' Rebuilds DEDU as the sum of all deduction ("D") concepts marked Totaliza. Concepts that do
    ''' not total, or that are of another type, add nothing.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Cpt As CLS_CONCEPTO
            With mCONCEPTOS
                ' The reset makes repeated runs idempotent; without it each call would add the
                ' deductions again on top of the previous result.
                .Item("DEDU").Total = 0
                For Each Cpt In mCONCEPTOS
                    If Cpt.TipoConcepto.Trim = "D" And Cpt.Totaliza Then
                        .Item("DEDU").Total += Cpt.Total
                    End If
                Next
            End With
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Routes net pay (PERC minus DEDU) into exactly one of TARJ, CHEQ or TOTA by the worker's pay
    ''' type. It reads DEDU, so the deduction total must be computed before this runs.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim val As Double
            With mCONCEPTOS
                ' For example, PERC 1000 and DEDU 300 give 700; with pay type "tarjeta " this ends
                ' as TARJ 700, CHEQ 0 and TOTA 0.
                val = .Item("PERC").Total - .Item("DEDU").Total
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                ' Pay types are compared trimmed and upper-cased. A type other than these three
                ' leaves all three totals at zero.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = val
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = val
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = val
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like the previous routing, but when there are deductions it first registers the net
    ''' amount through CLS_CONCEPTO.CreaSobreGiro and records any shortfall in SGIRO.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim val As Double
            Dim importeSobre As Double
            With mCONCEPTOS
                val = .Item("PERC").Total - .Item("DEDU").Total
                ' With DEDU at zero, neither CreaSobreGiro is called nor SGIRO touched, so SGIRO
                ' keeps whatever value it had.
                If .Item("DEDU").Total <> 0 Then
                    CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, val, mPERIODO.Clave.Trim)
                    ' For example, PERC 500 and DEDU 800 give -300, so SGIRO becomes 300. The
                    ' negative -300 is still routed to the pay-type total below.
                    If val < 0 Then
                        importeSobre = val * -1
                        .Item("SGIRO").Total = importeSobre
                    Else
                        .Item("SGIRO").Total = 0
                    End If

                End If
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = val
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = val
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = val
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only for card or cheque payment, CHEQ1 becomes PERC minus the totals of concepts 51, 59, 65
    ''' and REDO. For any other pay type CHEQ1 is left unchanged.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets TOTA to net pay only for cash ("EFECTIVO") workers. Other workers' TOTA is not reset
    ''' here.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Overwrites EXEN with the sum of the Exento amounts of every perception with a nonzero total.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Cpt As CLS_CONCEPTO
            With mCONCEPTOS
                Dim val As Double
                val = 0
                For Each Cpt In mCONCEPTOS
                    ' Concept 49 is counted whatever its type or total.
                    If (Cpt.TipoConcepto.Trim = "P" And Cpt.Total <> 0) Or Cpt.Clave.Trim = "49" Then
                        val += Cpt.Exento
                    End If
                Next
                .Item("EXEN").Total = val
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Splits EXEN into a deductible part (EXDED) and a non-deductible part (EXNDE) using
    ''' FactorSubcidio as a percentage. It therefore needs EXEN calculated first.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim PorSbc As Double
            Dim ExentoDed As Double
            Dim ExentoNDed As Double
            With mCONCEPTOS
                ' When the factor is zero, EXDED and EXNDE are left untouched rather than zeroed.
                ' For example, EXEN 1000 with factor 40 gives EXDED 400 and EXNDE 600.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    PorSbc = gPARAMS02.FactorSubcidio / 100
                    ExentoDed = .Item("EXEN").Total * PorSbc
                    ExentoNDed = .Item("EXEN").Total - ExentoDed
                    .Item("EXDED").Total = ExentoDed
                    .Item("EXNDE").Total = ExentoNDed
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Wraps GENERA_PERCEPCION_GRAVADA_ so that any error it raises is reported under this
    ''' formula's name.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Recomputes the payroll-tax base and amount (B2%N, 2%SN) and the BIETU base from the concept
    ''' lists held in gPARAMS02.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Cpt As CLS_CONCEPTO
            Dim StrClave As String
            With mCONCEPTOS
                ' All three are reset before the loop because the loop only accumulates into them.
                .Item("2%SN").Total = 0
                .Item("B2%N").Total = 0
                .Item("BIETU").Total = 0
                For Each Cpt In mCONCEPTOS
                    ' The commas keep a clave from matching part of a longer one in the comma
                    ' list, so "1," does not match "10," nor "2," match "12,". Spaces are ignored.
                    StrClave = Cpt.Clave.Trim & ","
                    ' InStr returns a position. And-ing it with the Boolean part (True is -1) is
                    ' nonzero only when both the list match and the concept checks hold.
                    If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & StrClave) And (Cpt.TipoConcepto.Trim = "P" And Cpt.Total <> 0 And Cpt.Totaliza) Then
                        ' The rate is applied as a multiplier as it stands. For example, a factor
                        ' of 0.02 on a total of 1000 adds 20, while B2%N gets the full 1000.
                        .Item("2%SN").Total += Cpt.Total * gPARAMS02._2PorcientoSobreNomina
                        .Item("B2%N").Total += Cpt.Total
                    End If
                    ' Unlike the 2% check, this match needs no trailing comma in the list and
                    ' ignores type, Totaliza and zero totals. The clave must be a whole entry.
                    If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & Cpt.Clave.Trim & ",") Then
                        .Item("BIETU").Total += Cpt.Total
                    End If
                Next
            End With
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies the worker's incapacity and absence days into DINCAP and DAUS, and clears the payment
    ''' total.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
            ' Card and cheque workers get CHEQ zeroed (not TARJ). Every other pay type, including
            ' unrecognised ones, gets TOTA zeroed.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs only when concept 01A has any nonzero capture. It then derives 01A, and defaults 61 and
    ''' 50 from it, unless those were captured.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim objPeriodo As CLS_PERIODO
        Dim objConceptos As CLS_COLLECTION_CONCEPTOS
        Dim NominaMaximo As Double
        Try
            objPeriodo = mPERIODO
            objConceptos = mCONCEPTOS
            With objConceptos
                Dim inttotalD As Integer = DateTime.DaysInMonth(Year(objPeriodo.FechaInicial), Month(objPeriodo.FechaInicial))
                Dim NominaMensual As Double = .Item("50").Total
                If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                    If .Item("01A").Cap1 <> 0 Then
                        ' Only Cap1 is treated as a foreign amount and converted with TipoCambio.
                        ' Cap2 and Cap3 are taken as already converted.
                        .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                        ' NominaMaximo is half the converted amount. For example, Cap1 100 at
                        ' TipoCambio 20 gives 01A 2000 and NominaMaximo 1000.
                        NominaMaximo = .Item("01A").Total / 2
                    ElseIf .Item("01A").Cap2 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap2
                        NominaMaximo = .Item("01A").Total / 2
                    ElseIf .Item("01A").Cap3 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap3
                        NominaMaximo = .Item("01A").Total / 2
                    End If
                    ' The first nonzero capture wins, checked in the order Cap1, Cap2, Cap3.
                    If .Item("61").Cap1 <> 0 Then
                        .Item("61").Total = .Item("61").Cap1
                    ElseIf .Item("61").Cap2 <> 0 Then
                        .Item("61").Total = .Item("61").Cap2
                    ElseIf .Item("61").Cap3 <> 0 Then
                        .Item("61").Total = .Item("61").Cap3
                    Else
                        ' The default is written back into Cap1, flagged as captured and stored as
                        ' an incidence, so a later run takes the Cap1 branch instead. For example,
                        ' NominaMaximo 1000 and 65A 150 give 850.
                        .Item("61").Total = NominaMaximo - .Item("65A").Total
                        .Item("61").Cap1 = .Item("61").Total
                        .Item("61").Capturado = True
                        .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                    End If
                    If .Item("50").Cap1 <> 0 Then
                        ' Cap1 already holds the amount net of CHEQ, so it is used as it is and
                        ' saved as an incidence.
                        .Item("50").Total = .Item("50").Cap1
                        .Item("50").Capturado = True
                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    ElseIf .Item("50").Cap2 <> 0 Then
                        .Item("50").Total = .Item("50").Cap2
                    ElseIf .Item("50").Cap3 <> 0 Then
                        .Item("50").Total = .Item("50").Cap3
                    Else
                        ' This uses the CHEQ total as it stands at this point. For example, 61 at
                        ' 850 and CHEQ at 300 make 50 equal to 550, which is then saved like the
                        ' default for 61.
                        .Item("50").Cap1 = .Item("61").Total - .Item("CHEQ").Total
                        .Item("50").Total = .Item("50").Cap1
                        .Item("50").Capturado = True
                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Cpt As CLS_CONCEPTO
            With mCONCEPTOS
                For Each Cpt In mCONCEPTOS
                    Dim blnIETU = InStr(gPARAMS02.ConceptosIETU, Cpt.Clave.Trim) <> 0
                Next
            End With
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function
#End Region


#Region "Funciones Formularios"

    ''' <summary>
    ''' Fills perception concepts whose total is still zero and resets their exempt and taxable
    ''' parts. Perceptions that already have a total are skipped entirely.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)

        Try
            Dim Cpt As CLS_CONCEPTO
            For Each Cpt In mCONCEPTOS
                ' An uncaptured perception keeps its zero total but still has Exento and Gravado
                ' reset.
                If Cpt.TipoConcepto.Trim.ToUpper = "P" And Cpt.Total = 0 Then ''valores que no se capturaron
                    If Cpt.Capturado = True Then
                        If Cpt.Cap1 <> 0 Then
                            Cpt.Total = Cpt.Cap1
                        ElseIf Cpt.Cap2 <> 0 Then
                            Cpt.Total = Cpt.Cap2
                        ElseIf Cpt.Cap3 <> 0 Then
                            Cpt.Total = Cpt.Cap3
                        Else
                            Cpt.Total = 0
                        End If
                    End If
                    Cpt.Exento = 0
                    ' ClaseCon is compared exactly, without trimming or case folding. Any class
                    ' other than "NORMAL" makes the whole amount non-taxable here.
                    Cpt.Gravado = CDbl(IIf(Cpt.ClaseCon = "NORMAL", Cpt.Total, 0))


                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds a concept's taxable part (Total minus Exento) to PGR1, PGR2 or PGR3 according to its
    ''' Reglamento of 80, 86 or 79. Other values add nothing. Because it accumulates, calling it
    ''' twice for the same concept counts it twice.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS.Item("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86
                    mCONCEPTOS.Item("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79
                    mCONCEPTOS.Item("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Settles every deduction concept: captured ones take their first nonzero capture, and
    ''' uncaptured ones may be computed from balances. Exento and Gravado are always zeroed.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            Dim Cpt As CLS_CONCEPTO
            For Each Cpt In mCONCEPTOS
                If Cpt.TipoConcepto.Trim.ToUpper = "D" Then
                    ' Unlike perceptions, deductions are processed even when they already have a
                    ' total, so a captured value always replaces it.
                    If Cpt.Capturado = True Then
                        If Cpt.Cap1 <> 0 Then
                            Cpt.Total = Cpt.Cap1
                        ElseIf Cpt.Cap2 <> 0 Then
                            Cpt.Total = Cpt.Cap2
                        ElseIf Cpt.Cap3 <> 0 Then
                            Cpt.Total = Cpt.Cap3
                        Else
                            Cpt.Total = 0
                        End If
                    Else
                        ' Only when balances are applied and the concept manages one does
                        ' fnCALCULaSALDoCONCEPTo set it. Otherwise the existing Total is kept.
                        If AplicaSaldos Then
                            If Cpt.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(Cpt, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    Cpt.Exento = 0
                    Cpt.Gravado = 0
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the worker's entry day and month in the current year if that date has already passed
    ''' by at least a whole day, otherwise the same date one year earlier. For example, an entry of
    ''' 15 March returns 15 March of this year when today is 1 June, and of last year when today is
    ''' 1 March or 15 March.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date

        '' Si el dia y el mes es 29 de febrero y no es año bisiesto
        Dim FechaAuxiliar As String
        Dim FechaAnivers As Date

        ' Here dia holds the month and mes holds the day. The strings below are therefore built as
        ' day/month/year, and Convert.ToDateTime reads them with the current culture's date order.
        Dim dia As Integer = FechaIngreso.Month
        Dim mes As Integer = FechaIngreso.Day

        ' A 29 February entry becomes 28 February in a non-leap year, so the parsed date exists.
        If (dia = 2 And mes = 29) AndAlso Date.IsLeapYear(Date.Now.Year) = False Then
            FechaAuxiliar = (mes - 1).ToString & "/" & dia.ToString & "/" & Date.Now.Year.ToString
        Else
            FechaAuxiliar = (mes).ToString & "/" & dia.ToString & "/" & Date.Now.Year.ToString
        End If

        FechaAnivers = Convert.ToDateTime(FechaAuxiliar)

        Dim DifDiasAniver As Integer

        ' DateDiff counts whole days from the anniversary to now, so on the anniversary itself the
        ' result is 0 and the previous year is chosen.
        DifDiasAniver = DateDiff(DateInterval.Day, FechaAnivers, Date.Now)

        If (DifDiasAniver > 0) Then
            fnUltimoAniversario = FechaAnivers
        Else
            ' The leap-year check is repeated for the previous year, because that year's February
            ' may differ from the current one.
            If (dia = 2 And mes = 29) AndAlso Date.IsLeapYear(Date.Now.Year - 1) = False Then
                FechaAuxiliar = (mes - 1).ToString & "/" & dia.ToString & "/" & (Date.Now.Year - 1).ToString
            Else
                FechaAuxiliar = (mes).ToString & "/" & dia.ToString & "/" & (Date.Now.Year - 1).ToString
            End If
            fnUltimoAniversario = Convert.ToDateTime(FechaAuxiliar)
        End If

    End Function

#End Region

End Class
