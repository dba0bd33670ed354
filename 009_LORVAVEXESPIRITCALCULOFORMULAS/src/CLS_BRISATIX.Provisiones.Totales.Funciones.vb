' Routines that read and write the Total, capture and flag fields of entries in a concept
' collection, looked up by clave, for one worker and period, using global parameters in gPARAMS02
' and the dbTIPOSINTEGRACION table. Several routines read totals that others fill, so order
' matters: PERC and DEDU must be summed before the CHEQ, TOTA and CHEQ1 payout routines, and EXEN
' before its deductible split. The fn helpers set Total, Exento and Gravado per concept, which the
' summing routines read afterwards. Each routine catches its own exceptions and shows the message,
' so a failed step leaves its target totals as they were.
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FECHAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES


Partial Public Class CLS_BRISATIX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets PROPV from the vacation days and premium percentage in the dbTIPOSINTEGRACION row for
    ''' the worker type and seniority. The day counters DNOM, DPEND and SEPD must already hold their
    ''' values.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' Completed years of service plus 1. A hire in December with a period ending the
                ' next January gives 0 + 1 = 1.
                Dim Antig As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim DiasVacas As Integer
                Dim PorcentajePrima As Double
                ' Seniority is compared as a quoted text value, so the table's antiguedad column
                ' must match the plain integer text, for example '3'.
                Dim drTIPOSINTEGRACION() As System.Data.DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & Antig & "'")
                Dim Resultado As Double

                ' With no matching row, Resultado keeps its default of 0 and PROPV is written as
                ' 0. Example: 6 days, 15 counted days, a daily wage of 200 and a 25 percent
                ' premium give 6/365 × 15 × 200 × 0.25 ≈ 12.33.
                If drTIPOSINTEGRACION.Length > 0 Then
                    DiasVacas = drTIPOSINTEGRACION(0).Item("dias_vacaciones")
                    PorcentajePrima = drTIPOSINTEGRACION(0).Item("porcentaje_prima")
                    Resultado = (DiasVacas / 365) * (.Item("DNOM").Total + .Item("DPEND").Total + .Item("SEPD").Total) * mTRABAJADOR.SueldoDiario * (PorcentajePrima / 100)
                End If

                .Item("PROPV").Total = Resultado

            End With

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets SAR to 2 percent of the integrated wage times the paid days less absences. Example: a
    ''' wage of 500, 15 summed days and 1 absence day give 500 × 14 × 0.02 = 140.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' DAUS is converted to Integer, so a fractional absence total is rounded before it
                ' is subtracted.
                Dim DAUS As Integer = .Item("DAUS").Total
                Dim Dias = .Item("DNOM").Total + .Item("SEPD").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DIASC").Total + .Item("DIASZ").Total

                .Item("SAR").Total = (mTRABAJADOR.SueldoIntegrado * (Dias - DAUS)) * 0.02

            End With

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds PERC and NOGR from scratch. Both are reset first because the loop adds with +=, and
    ''' a second call would otherwise double them.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim wCONCEPTO As CLS_CONCEPTO
        Try
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0

            For Each wCONCEPTO In mCONCEPTOS
                ' PERC takes only P concepts with Totaliza set. NOGR takes P concepts of class
                ' AJUSTE whether or not they totalize, so one concept can feed both.
                If wCONCEPTO.TipoConcepto.Trim() = "P" And wCONCEPTO.Totaliza Then
                    mCONCEPTOS.Item("PERC").Total += wCONCEPTO.Total
                End If

                If wCONCEPTO.TipoConcepto.Trim() = "P" And wCONCEPTO.ClaseCon.Trim() = "AJUSTE" Then
                    mCONCEPTOS.Item("NOGR").Total += wCONCEPTO.Total
                End If


            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds DEDU as the sum of D concepts with Totaliza set, resetting it first for the same +=
    ''' reason as PERC.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim wCONCEPTO As CLS_CONCEPTO
        Try
            mCONCEPTOS.Item("DEDU").Total = 0
            For Each wCONCEPTO In mCONCEPTOS

                If wCONCEPTO.TipoConcepto.Trim() = "D" And wCONCEPTO.Totaliza Then
                    mCONCEPTOS.Item("DEDU").Total += wCONCEPTO.Total
                End If

            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Needs PERC and DEDU already summed. All three payout totals are cleared so that only the one
    ''' matching the pay type holds the net amount. A pay type other than TARJETA, CHEQUE or
    ''' EFECTIVO leaves all three at 0. Example: PERC 5000 and DEDU 1200 put 3800 in the matching
    ''' total.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                Dim Neto As Double = .Item("PERC").Total - .Item("DEDU").Total

                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Then
                    .Item("TARJ").Total = Neto
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                    .Item("CHEQ").Total = Neto
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                    .Item("TOTA").Total = Neto
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                Dim Neto As Double = .Item("PERC").Total - .Item("DEDU").Total

                ' SGIRO is touched only when there are deductions. Otherwise it keeps whatever
                ' value it held before.
                If .Item("DEDU").Total <> 0 Then
                    ' The worker clave, the current sequence, the net amount and the period clave
                    ' are handed to CreaSobreGiro before SGIRO is set.
                    CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, Neto, mPERIODO.Clave.Trim())
                    ' A negative net is stored as a positive amount. Example: PERC 1000 and DEDU
                    ' 1300 give a net of -300, so SGIRO becomes 300. The payout total below still
                    ' receives -300.
                    If Neto < 0 Then
                        Dim nmDIFERENCIA As Double = Neto * -1
                        .Item("SGIRO").Total = nmDIFERENCIA
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If

                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Then
                    .Item("TARJ").Total = Neto
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                    .Item("CHEQ").Total = Neto
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                    .Item("TOTA").Total = Neto
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For card or cheque pay only, CHEQ1 is PERC less the totals of concepts 51, 59, 65 and REDO.
    ''' For any other pay type CHEQ1 is not written. Example: PERC 8000 and those four summing to
    ''' 2500 give 5500.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes TOTA only for cash pay and does not clear it for other pay types, unlike the CHEQ
    ''' routines.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sums Exento over every P concept with a nonzero Total, ignoring Totaliza, and overwrites
    ''' EXEN with the result.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim wCONCEPTO As CLS_CONCEPTO
        Dim wEXENTO As Double

        Try
            wEXENTO = 0
            For Each wCONCEPTO In mCONCEPTOS
                If wCONCEPTO.TipoConcepto.Trim = "P" And wCONCEPTO.Total <> 0 Then
                    wEXENTO += wCONCEPTO.Exento
                End If
            Next
            mCONCEPTOS.Item("EXEN").Total = wEXENTO

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Splits EXEN, which must already be set, into a deductible part and the remainder, using
    ''' FactorSubcidio as a percentage. Example: EXEN 1000 with a factor of 47 gives EXDED 470 and
    ''' EXNDE 530. A factor of 0 leaves both totals unchanged.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim Porcent As Double = gPARAMS02.FactorSubcidio / 100
                    Dim Deducible As Double = .Item("EXEN").Total * Porcent
                    Dim EXNODED As Double = .Item("EXEN").Total - Deducible
                    .Item("EXDED").Total = Deducible
                    .Item("EXNDE").Total = EXNODED
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Delegates the whole taxable-income step to the shared module routine and only adds this
    ''' class's error report.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds the 2% base and amount and the BIETU base in one pass, resetting all three first
    ''' because they accumulate.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim wCONCEPTO As CLS_CONCEPTO
        Dim wCADENA As String

        Try

            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0
            For Each wCONCEPTO In mCONCEPTOS
                wCADENA = wCONCEPTO.Clave.Trim & ","
                ' The commas around the clave keep 5 from matching 50 or 15. Every clave in
                ' Conceptos2pSn must be followed by a comma, the last one included.
                ' _2PorcientoSobreNomina is applied as a fraction and is not divided by 100.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & wCADENA) > 0 And wCONCEPTO.TipoConcepto.Trim = "P" And wCONCEPTO.Total <> 0 And wCONCEPTO.Totaliza Then
                    ' Example: if _2PorcientoSobreNomina holds 0.03, a listed concept of 10000
                    ' adds 300 to 2%SN and 10000 to B2%N.
                    mCONCEPTOS.Item("2%SN").Total += wCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS.Item("B2%N").Total += wCONCEPTO.Total
                End If

                ' Here the clave is matched as a whole entry of the comma-separated list, with no
                ' type, amount or Totaliza filter.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & wCONCEPTO.Clave.Trim & ",") > 0 Then
                    mCONCEPTOS.Item("BIETU").Total += wCONCEPTO.Total
                End If

            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies the worker's incapacity, vacation and absence days into their counters and zeroes the
    ''' payout total for the pay type. Any type other than TARJETA or CHEQUE, unknown ones included,
    ''' clears TOTA.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                Dim NumeroDiasPeriodo As Integer = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                Dim PorcentajePeriodo As Double
            End With

            With mCONCEPTOS
                Dim dHONORARIOS As Double = .Item("50").Total
                Dim MONTOPERIODO As Double


                ' With no capture on 01A the routine returns at once, and 61 and 50 are left as
                ' they were.
                If .Item("01A").Cap1 = 0 And .Item("01A").Cap2 = 0 And .Item("01A").Cap3 = 0 Then
                    Exit Function
                End If

                ' Cap1 is treated as a foreign amount and converted with TipoCambio. Cap3 is taken
                ' as already converted. Half of the result is the period amount. If only Cap2 is
                ' set, 01A keeps its Total and MONTOPERIODO stays 0.
                If .Item("01A").Cap1 <> 0 Then
                    .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                    MONTOPERIODO = .Item("01A").Total / 2
                Else
                    If .Item("01A").Cap3 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap3
                        MONTOPERIODO = .Item("01A").Total / 2
                    End If
                End If

                ' The first nonzero capture of 61 wins. Only when none is set is 61 derived and
                ' then saved back as a capture, so later runs take the Cap1 branch. Example: Cap1
                ' 1000 at a rate of 20 gives 01A 20000, a period amount of 10000, and with 65A at
                ' 1500, 61 becomes 8500.
                If .Item("61").Cap1 <> 0 Then
                    .Item("61").Total = .Item("61").Cap1

                ElseIf .Item("61").Cap2 <> 0 Then
                    .Item("61").Total = .Item("61").Cap2

                ElseIf .Item("61").Cap3 <> 0 Then
                    .Item("61").Total = .Item("61").Cap3

                Else
                    .Item("61").Total = MONTOPERIODO - .Item("65A").Total

                    .Item("61").Cap1 = .Item("61").Total
                    .Item("61").Capturado = True
                    .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                End If

                ' CHEQ is read as it stands at call time. Cap1 of 50 is overwritten with the
                ' reduced amount and recorded as an incidence for the worker.
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Cap1 = .Item("50").Cap1 - .Item("CHEQ").Total ' QUITAR LO DEL CHEQUE DE LA TARJETA
                    .Item("50").Total = .Item("50").Cap1
                    .Item("50").Capturado = True
                    .Item("50").InsertIncidencia(mTRABAJADOR.Clave)

                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2

                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3

                Else

                    ' Without a capture, 50 takes 61 less CHEQ. Example: 8500 - 3000 = 5500, then
                    ' it is stored as a capture like 61.
                    .Item("50").Cap1 = .Item("61").Total - .Item("CHEQ").Total
                    .Item("50").Total = .Item("50").Cap1
                    .Item("50").Capturado = True
                    .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim wCONCEPTO As CLS_CONCEPTO
        Dim wCADENA As String

        Try
            For Each wCONCEPTO In mCONCEPTOS

                If InStr(gPARAMS02.ConceptosIETU, wCONCEPTO.Clave.Trim()) Then
                    wCADENA = wCONCEPTO.Clave.Trim
                Else
                    wCADENA = ""
                End If

            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills only P concepts whose Total is still 0, so totals set by earlier formulas are kept. A
    ''' captured concept takes its first nonzero capture in order Cap1, Cap2, Cap3.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Dim wCONCEPTO As CLS_CONCEPTO
        Try
            For Each wCONCEPTO In mCONCEPTOS
                If wCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And wCONCEPTO.Total = 0 Then
                    If wCONCEPTO.Capturado Then
                        If wCONCEPTO.Cap1 <> 0 Then
                            wCONCEPTO.Total = wCONCEPTO.Cap1
                        ElseIf wCONCEPTO.Cap2 <> 0 Then
                            wCONCEPTO.Total = wCONCEPTO.Cap2
                        ElseIf wCONCEPTO.Cap3 <> 0 Then
                            wCONCEPTO.Total = wCONCEPTO.Cap3
                        Else
                            wCONCEPTO.Total = 0
                        End If
                    End If

                    ' Every P concept reached here has Exento cleared. Gravado equals Total only
                    ' when ClaseCon is exactly NORMAL, compared without trimming or case folding;
                    ' any other class gets 0.
                    wCONCEPTO.Exento = 0
                    wCONCEPTO.Gravado = IIf(wCONCEPTO.ClaseCon = "NORMAL", wCONCEPTO.Total, 0)
                End If

            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the taxable part, Total less Exento, to PGR1, PGR2 or PGR3 according to Reglamento 80,
    ''' 86 or 79. Other values add nothing. Example: Total 1000 and Exento 300 add 700. The caller
    ''' must reset the targets, since this only accumulates.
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
    ''' Unlike the percepciones routine, this reaches every D concept whatever its current Total. A
    ''' captured deduction is overwritten by its first nonzero capture.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Dim wCONCEPTO As CLS_CONCEPTO
        Try
            For Each wCONCEPTO In mCONCEPTOS

                If wCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    If wCONCEPTO.Capturado Then
                        If wCONCEPTO.Cap1 <> 0 Then
                            wCONCEPTO.Total = wCONCEPTO.Cap1
                        ElseIf wCONCEPTO.Cap2 <> 0 Then
                            wCONCEPTO.Total = wCONCEPTO.Cap2
                        ElseIf wCONCEPTO.Cap3 <> 0 Then
                            wCONCEPTO.Total = wCONCEPTO.Cap3
                        Else
                            wCONCEPTO.Total = 0
                        End If
                    Else
                        ' Balance handling applies only to uncaptured deductions, and only when
                        ' the caller asks for it and the concept keeps a balance. Operacion is
                        ' passed through unchanged.
                        If AplicaSaldos Then
                            If wCONCEPTO.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(wCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If

                    ' Deductions are never split into exempt and taxable parts, so both are
                    ' cleared for every D concept.
                    wCONCEPTO.Exento = 0
                    wCONCEPTO.Gravado = 0
                End If

            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the latest anniversary of the hire date: this year's if DateDiff counts days from it
    ''' to now, else last year's. Example: hired 15 March; on 10 June it returns this year's 15
    ''' March, on 1 February last year's.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim AnivTrabajador As String
        Dim wAniver As Date
        ' dia receives the month number and mes the day, so each string below is built day first.
        Dim dia As Integer = FechaIngreso.Month
        Dim mes As Integer = FechaIngreso.Day

        ' A 29 February hire date falls on 28 February in a year that is not a leap year, because
        ' that date could not be parsed.
        If dia = 2 And mes = 29 Then
            If System.DateTime.IsLeapYear(Date.Now.Year) = False Then
                AnivTrabajador = mes - 1 & "/" & dia & "/" & Date.Now.Year.ToString
            Else
                AnivTrabajador = mes & "/" & dia & "/" & Date.Now.Year.ToString
            End If
        Else
            AnivTrabajador = mes & "/" & dia & "/" & Date.Now.Year.ToString
        End If
        ' The string is parsed as day/month/year whatever the current culture.
        wAniver = Date.ParseExact(AnivTrabajador, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        If DateDiff(DateInterval.Day, wAniver, Date.Now) > 0 Then
            fnUltimoAniversario = wAniver
        Else
            ' The same leap-year adjustment is repeated for the previous year, checked against
            ' that year rather than the current one.
            If dia = 2 And mes = 29 Then
                If System.DateTime.IsLeapYear(Date.Now.Year - 1) = False Then
                    AnivTrabajador = mes - 1 & "/" & dia & "/" & (Date.Now.Year - 1)
                Else
                    AnivTrabajador = mes & "/" & dia & "/" & (Date.Now.Year - 1)
                End If
            Else
                AnivTrabajador = mes & "/" & dia & "/" & (Date.Now.Year - 1)
            End If
            wAniver = Date.ParseExact(AnivTrabajador, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
            fnUltimoAniversario = wAniver
        End If
    End Function
End Class
