' Computes payroll totals for one worker and period by reading and writing the Total of named
' concepts in a concept collection. The totals cover vacation-premium and SAR provisions, sums of
' perceptions and deductions, the net split by payment type, exempt amounts, the 2% payroll base
' and foreign-currency cash concepts. Every formula takes the worker, period and concepts, and
' shows any exception in a message box instead of raising it, so a failed step leaves earlier
' totals as they were. Order matters: the net methods read PERC and DEDU, c_EXEN_DEDUCIBLE_ reads
' EXEN, and the foreign-currency method reads CHEQ, so those totals must be computed first.
Imports Espiritu_metodos_globales
Imports System.Runtime.InteropServices
Imports LORVAVEX.ESPIRIT.CALCULO.VARIABLES
Imports LORVAVEX.ESPIRIT.VARIABLES
Imports LORVAVEX.ESPIRIT.CONFIGURACION
Imports System.Math
Imports System.Windows.Forms
Partial Public Class CLS_VALRERO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Looks up vacation days and premium percentage by worker type and seniority, then provisions
    ''' the premium in PROPV. For example, 12 vacation days, a 25% premium, DNOM+DPEND+SEPD of 15
    ''' days and a daily salary of 400 give (12/365)*15*400*0.25 ≈ 49.32.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The completed years of service, so a hire in December and a period ending the
                ' next January give 0. The +1 then makes the first year of service look up
                ' antiguedad 1.
                Dim ManyCant As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                ' Quotes in the worker type are doubled so the DataTable.Select filter still
                ' parses, and the seniority is compared as a quoted literal.
                Dim rwsCANT As DataRow() = dbTIPOSINTEGRACION.Select(String.Concat("CLAVE_FACTOR = '", mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''"), "' AND ", _
                                                                        "antiguedad = '", CStr(ManyCant), "'"))
                Dim DiasVaca As Integer, PorcentajePrima As Double, Provision As Double
                ' With no matching row Provision keeps its default of 0, so PROPV is overwritten
                ' with 0 rather than left as it was.
                If rwsCANT.Length > 0 Then
                    ' Only the first row is used if several rows share the same type and
                    ' seniority.
                    DiasVaca = rwsCANT(0).Item("dias_vacaciones")
                    PorcentajePrima = CDbl(rwsCANT(0).Item("porcentaje_prima"))
                    Provision = ((DiasVaca / 365) * (.Item("DNOM").Total + .Item("DPEND").Total + .Item("SEPD").Total) * mTRABAJADOR.SueldoDiario) * (PorcentajePrima / 100)
                End If
                .Item("PROPV").Total = Provision
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Provisions SAR as 2% of the integrated salary times the paid days less absences. For
    ''' example, paid days of 15, DAUS of 2 and an integrated salary of 500 give 500*13*0.02 = 130.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim DAus As Integer, DiasPagar As Double
            With mCONCEPTOS
                ' CInt rounds a fractional absence count to the nearest even integer on a tie, so
                ' 2.5 absent days subtract 2.
                DAus = CInt(.Item("DAUS").Total)
                DiasPagar = .Item("DNOM").Total + .Item("SEPD").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DIASC").Total + .Item("DIASZ").Total
                .Item("SAR").Total = mTRABAJADOR.SueldoIntegrado * (DiasPagar - DAus) * 0.02
            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' PERC and NOGR are zeroed and then rebuilt from the whole collection, so a repeated call does
    ''' not add the totals twice.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c As CLS_CONCEPTO
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0
            For Each c In mCONCEPTOS
                ' PERC takes only perceptions flagged Totaliza, while NOGR below takes
                ' AJUSTE-class perceptions whether or not they totalize, so one concept can count
                ' in both.
                If c.TipoConcepto.Trim = "P" And c.Totaliza Then
                    mCONCEPTOS.Item("PERC").Total += c.Total
                End If
                '******con esto consignificamos las percepciones no gravadas de presidio
                If c.TipoConcepto.Trim = "P" And c.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS.Item("NOGR").Total += c.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds DEDU from zero as the sum of every deduction concept flagged Totaliza, on the same
    ''' pattern as the perception sum.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c As CLS_CONCEPTO
            mCONCEPTOS.Item("DEDU").Total = 0
            For Each c In mCONCEPTOS
                If c.TipoConcepto.Trim = "D" And c.Totaliza Then
                    mCONCEPTOS.Item("DEDU").Total += c.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Needs PERC and DEDU already summed. The net goes whole into one of TARJ, CHEQ or TOTA,
    ''' chosen by the payment type compared without case, and a negative net is written unchanged.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Neto As Double = .Item("PERC").Total - .Item("DEDU").Total
                '****limpiamos a fuerzas antes de meterle
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = Neto
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = Neto
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = Neto
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function
    'NUEVO
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Neto As Double = .Item("PERC").Total - .Item("DEDU").Total

                ' When DEDU is 0 nothing is recorded and SGIRO keeps whatever value it already
                ' held.
                If .Item("DEDU").Total <> 0 Then
                    ' The overdraft record is created whenever there are deductions, whatever the
                    ' sign of the net, keyed by worker, current sequence and period.
                    CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, Neto, mPERIODO.Clave.Trim)
                    If Neto < 0 Then
                        Dim vTotalS As Double = Neto * -1
                        .Item("SGIRO").Total = vTotalS
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If

                '****limpiamos a fuerzas antes de meterle
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = Neto
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = Neto
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = Neto
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only card and check payments get CHEQ1, taken as PERC less the four listed concepts. Other
    ''' payment types leave CHEQ1 unchanged.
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
    ''' Writes the net to TOTA only for cash payment; for any other type TOTA keeps its current
    ''' value.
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
    ''' Sums Exento over perceptions with a nonzero Total, whether or not they totalize. The sum is
    ''' built in a local and assigned at the end, so EXEN needs no reset.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c As CLS_CONCEPTO, Exento As Double = 0
            For Each c In mCONCEPTOS
                If c.TipoConcepto.Trim = "P" And Not c.Total = 0 Then
                    Exento += c.Exento
                End If
            Next
            mCONCEPTOS.Item("EXEN").Total = Exento
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits EXEN by the FactorSubcidio percentage. For example, EXEN 1000 with a factor of 30
    ''' gives EXDED 300 and EXNDE 700.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'se recupera la variable de control que tiene el porcentaje de impuesto a deducir por concepto de subsidios
                If gPARAMS02.FactorSubcidio Then
                    ' A zero factor makes the condition false, so EXDED and EXNDE are then left
                    ' untouched rather than set to 0 and EXEN.
                    Dim FactorControl As Double = gPARAMS02.FactorSubcidio / 100, dExDuc As Double = .Item("EXEN").Total * FactorControl, dExNdu As Double = .Item("EXEN").Total - dExDuc
                    .Item("EXDED").Total = dExDuc
                    .Item("EXNDE").Total = dExNdu
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    'Importante esta funcion pues es la que calcula la percepcion gravada "PGR1
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' The gravado work is done by GENERA_PERCEPCION_GRAVADA_ with the same arguments, and
            ' any exception it lets out is reported by this Catch.
            Call GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the 2% payroll tax, its base and the IETU base from zero on each call, walking
    ''' every concept once.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c As CLS_CONCEPTO
            Dim ConCadena As String
            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0
            For Each c In mCONCEPTOS
                ' The key with a trailing comma matches only a whole entry of the list, spaces
                ' taken out.
                ConCadena = c.Clave.Trim & ","
                ' InStr returns a match position, and any nonzero position counts as true; VB's
                ' And evaluates all four conditions even when an earlier one fails.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & ConCadena) And (c.TipoConcepto.Trim = "P") And (Not c.Total = 0) And c.Totaliza Then
                    ' The rate multiplies the total directly, so a concept total of 2000 with a
                    ' rate of 0.02 adds 40 to 2%SN and 2000 to B2%N.
                    mCONCEPTOS.Item("2%SN").Total += c.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS.Item("B2%N").Total += c.Total
                End If
                ' Here the key is matched as a whole entry of the comma-separated ConceptosIETU.
                ' Any concept type is included, with or without Totaliza.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & c.Clave.Trim & ",") Then
                    mCONCEPTOS.Item("BIETU").Total += c.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's incapacity, vacation and absence days into their concepts and zeroes the
    ''' payment concept. Card and check payments clear CHEQ, and every other type, unknown ones
    ''' included, clears TOTA.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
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
    ''' Converts the captured foreign-currency amount and derives the cash concepts 61 and 50 from
    ''' it. It runs only when 01A has some captured value.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                'se recupera el periodo de control 
                Dim diasMes = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial)) 'Devuelve un integer con el total de días que tiene un mes.
                Dim DoceSueldoDiario As Double
                With mCONCEPTOS
                    'dia de ausentismo
                    Dim Cleident As Double = .Item("50").Total
                    If Not .Item("01A").Cap1 = 0 Or Not .Item("01A").Cap2 = 0 Or Not .Item("01A").Cap3 = 0 Then
                        If .Item("01A").Cap1 <> 0 Then 'capturado en la entrada
                            ' With Cap1 = 100 and TipoCambio = 20, 01A becomes 2000 and the half
                            ' used below is 1000. If only Cap2 is set, the Total stays as it was
                            ' and the half stays 0.
                            .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                            DoceSueldoDiario = .Item("01A").Total / 2
                        ElseIf .Item("01A").Cap3 <> 0 Then 'capturado en las vacaciones
                            .Item("01A").Total = .Item("01A").Cap3
                            DoceSueldoDiario = .Item("01A").Total / 2
                        End If
                        'Calculo el efectivo
                        If .Item("61").Cap1 <> 0 Then
                            .Item("61").Total = .Item("61").Cap1
                        ElseIf .Item("61").Cap2 <> 0 Then
                            .Item("61").Total = .Item("61").Cap2
                        ElseIf .Item("61").Cap3 <> 0 Then
                            .Item("61").Total = .Item("61").Cap3
                        Else
                            ' Captured values win in order Cap1, Cap2, Cap3; otherwise 61 is the
                            ' half less 65A, so a half of 1000 with 65A at 150 gives 850.
                            .Item("61").Total = (DoceSueldoDiario) - .Item("65A").Total
                            ' Saving the computed value as a capture, with an incidence for the
                            ' worker, means later runs take the Cap1 branch and keep it.
                            .Item("61").Cap1 = .Item("61").Total
                            .Item("61").Capturado = True
                            .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                        End If
                        'Aqui se empiezan el resto de conceptos ausentismo
                        If .Item("50").Cap1 <> 0 Then ' solo perm efectivo
                            ' Cap1 is reduced by the current CHEQ and written back before being
                            ' saved as an incidence, so CHEQ must already hold this run's value.
                            .Item("50").Cap1 = .Item("50").Cap1 - .Item("CHEQ").Total
                            .Item("50").Total = .Item("50").Cap1
                            .Item("50").Capturado = True
                            .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        ElseIf .Item("50").Cap2 <> 0 Then
                            .Item("50").Total = .Item("50").Cap2
                        ElseIf .Item("50").Cap3 <> 0 Then
                            .Item("50").Total = .Item("50").Cap3
                        Else
                            ' With nothing captured, 50 is 61 less CHEQ, so 850 and 300 give 550,
                            ' which is then stored as a capture like 61 above.
                            .Item("50").Cap1 = .Item("61").Total - .Item("CHEQ").Total
                            .Item("50").Total = .Item("50").Cap1
                            .Item("50").Capturado = True
                            .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c As CLS_CONCEPTO

            For Each c In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, c.Clave.Trim) Then

                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills only perceptions whose Total is still 0. A captured one takes its first nonzero Cap
    ''' value, and an uncaptured one stays 0.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            Dim c As CLS_CONCEPTO
            For Each c In mCONCEPTOS
                If c.TipoConcepto.Trim.ToUpper = "P" And c.Total = 0 Then
                    If (c.Capturado) Then
                        If c.Cap1 <> 0 Then
                            c.Total = c.Cap1
                        ElseIf c.Cap2 <> 0 Then
                            c.Total = c.Cap2
                        ElseIf c.Cap3 <> 0 Then
                            c.Total = c.Cap3
                        Else
                            c.Total = 0
                        End If
                    End If
                    c.Exento = 0
                    ' Exento is reset to 0 and only NORMAL-class perceptions count their Total as
                    ' gravado, so every other class ends with neither part set.
                    c.Gravado = IIf(c.ClaseCon = "NORMAL", c.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one concept's taxable part, Total less Exento, to PGR1, PGR2 or PGR3 by its Reglamento
    ''' code. For example, Total 1000, Exento 200 and code 86 add 800 to PGR2. Other codes add
    ''' nothing, and since the totals only grow, the caller must zero them first.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80 '**************Si
                    mCONCEPTOS.Item("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento) 'PGR1
                Case 86 '**************No
                    mCONCEPTOS.Item("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento) 'PGR2
                Case 79 '*************no+
                    mCONCEPTOS.Item("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento) 'PGR3
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the perception pass, every deduction is processed, even one with a nonzero Total. A
    ''' captured deduction whose Cap fields are all 0 therefore drops to 0.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            Dim c As CLS_CONCEPTO
            '*********Aplicamos los saldos
            For Each c In mCONCEPTOS
                If (c.TipoConcepto.Trim.ToUpper = "D") Then
                    If (c.Capturado) Then
                        If c.Cap1 <> 0 Then
                            c.Total = c.Cap1
                        ElseIf c.Cap2 <> 0 Then
                            c.Total = c.Cap2
                        ElseIf c.Cap3 <> 0 Then
                            c.Total = c.Cap3
                        Else
                            c.Total = 0
                        End If
                    ElseIf AplicaSaldos Then
                        ' Uncaptured deductions change only when saldos apply and the concept
                        ' keeps a balance. The balance routine gets the concept, the balance
                        ' collection and the operation.
                        If c.IsManejaSaldo Then Call MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(c, mSALDOS, Operacion)
                    End If
                    c.Exento = 0
                    ' Deductions never carry exempt or gravado parts, so both are cleared on every
                    ' pass.
                    c.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the most recent anniversary of the hire date: this year's, when the day count puts
    ''' it before now, otherwise last year's. A 29 February hire falls on 28 February in non-leap
    ''' years.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim FechaReturn As Date
        Dim FortokyString As String, FechaCalculo As Date
        Dim vMes As Integer = FechaIngreso.Month, vDia As Integer = FechaIngreso.Day

        If vMes = 2 And vDia = 29 Then
            If Not Date.IsLeapYear(Date.Now.Year) Then
                FortokyString = CStr(vDia - 1) & "/" & vMes & "/" & Date.Now.Year.ToString
            Else
                FortokyString = vDia & "/" & vMes & "/" & Date.Now.Year.ToString
            End If
        Else
            FortokyString = vDia & "/" & vMes & "/" & Date.Now.Year.ToString
        End If

        ' The string is day/month/year, so parsing with the current culture gives the intended
        ' date only where that culture reads the day first.
        FechaCalculo = Convert.ToDateTime(FortokyString)

        ' A positive day difference means this year's anniversary is already past; otherwise the
        ' date is rebuilt for the previous year, with the same leap-year adjustment.
        If DateDiff(DateInterval.Day, FechaCalculo, Date.Now) > 0 Then
            FechaReturn = FechaCalculo
        Else
            If vMes = 2 And vDia = 29 Then
                If Not Date.IsLeapYear(Date.Now.Year - 1) Then
                    FortokyString = CStr(vDia - 1) & "/" & vMes & "/" & Date.Now.Year - 1
                Else
                    FortokyString = vDia & "/" & vMes & "/" & Date.Now.Year - 1
                End If
            Else
                FortokyString = vDia & "/" & vMes & "/" & Date.Now.Year - 1
            End If
            FechaReturn = Convert.ToDateTime(FortokyString)
        End If

        Return FechaReturn

    End Function

End Class
