' Computes the payroll summary concepts for one worker and period by reading and writing the Total
' fields of named entries in the shared concept collection. Each calculation method takes the
' worker, the period and the collection, keeps its result in the collection rather than returning
' it, and shows any exception in a message box instead of passing it on, so a failure stops only
' that calculation. The methods depend on order: the net pay splits read PERC and DEDU, so
' c_PERC_PERCEPCIONES_ and c_DEDU_DEDUCCIONES_ must run first, and c_01A_DIVISAS_EXTRANJERAS_
' reads the CHEQ total set by a split. The global gPARAMS02 supplies the exchange rate, the 2%
' rate and the concept lists, and a helper gives the latest hire anniversary for vacation work.
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.ModConceptos
Imports Minetra.Persistence
Imports LORVAVEX.ESPIRIT.ModCreditos
Imports MINETRA.CALCULO_ERROR_TIPOS
Imports LORVAVEX.ESPIRIT.ModFuncionesSistema
Imports Minetra.DAC
Imports LORVAVEX.DATOS
Imports System.Math

Partial Public Class CLS_LORVINOR
    Implements I_FORMULARIO

    ''' <summary>
    ''' Rebuilds PERC as the sum of the Total of each concept whose trimmed type is P and whose
    ''' Totaliza flag is set. The reset to zero keeps a repeated run from adding on top of the last
    ''' result, and with no such concepts PERC ends at 0.
    ''' </summary>
    Function c_PERC_PERCEPCIONES_(mTRABAJADOR As CLS_TRABAJADORc, _
                                  mPERIODO As CLS_PERIODO, _
                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                  )
        Try
            mCONCEPTOS.Item("PERC").Total = 0
            For Each CPTO As CLS_CONCEPTO In mCONCEPTOS
                If CPTO.TipoConcepto.Trim = "P" And CPTO.Totaliza Then
                    mCONCEPTOS.Item("PERC").Total += CPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same pattern as c_PERC_PERCEPCIONES_ for deductions: DEDU is reset and then collects the
    ''' Total of each totalling concept of type D. Both totals must be current before any of the net
    ''' pay methods below run.
    ''' </summary>
    Function c_DEDU_DEDUCCIONES_(mTRABAJADOR As CLS_TRABAJADORc, _
                                   mPERIODO As CLS_PERIODO, _
                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                   )
        Try
            mCONCEPTOS.Item("DEDU").Total = 0
            For Each CPTO As CLS_CONCEPTO In mCONCEPTOS
                If CPTO.TipoConcepto.Trim = "D" And CPTO.Totaliza Then
                    mCONCEPTOS.Item("DEDU").Total += CPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits net pay, PERC minus DEDU, by the worker's payment type, compared trimmed and
    ''' upper-cased. Card or cheque puts it in CHEQ and clears TOTA; cash puts it in TOTA and clears
    ''' CHEQ. For example PERC 10000 and DEDU 2500 give 7500. Any other payment type leaves both
    ''' CHEQ and TOTA as they were.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR As CLS_TRABAJADORc, _
                                        mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        )
        Dim Total As Double
        Try

            With mCONCEPTOS

                Total = .Item("PERC").Total - .Item("DEDU").Total
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or _
                   UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = Total
                    .Item("TOTA").Total = 0
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = Total
                    .Item("CHEQ").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like c_CHEQ_NOMINA_ELECTRONICA_ and also records an overdraft when the worker has
    ''' deductions.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR As CLS_TRABAJADORc, _
                                        mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        )
        Dim mTOTAL As Double
        Dim mSTotal As Double

        Try

            With mCONCEPTOS

                mTOTAL = .Item("PERC").Total - .Item("DEDU").Total


                ' The overdraft step runs only when DEDU is nonzero; with no deductions SGIRO
                ' keeps its previous value. CreaSobreGiro gets the signed net, and SGIRO holds its
                ' magnitude only when the net is negative: PERC 3000 and DEDU 4000 give a net of
                ' -1000 and SGIRO 1000, otherwise SGIRO is 0.
                If .Item("DEDU").Total <> 0 Then
                    CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mTOTAL, mPERIODO.Clave.Trim)
                    If mTOTAL < 0 Then
                        mSTotal = mTOTAL * -1
                        .Item("SGIRO").Total = mSTotal
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If

                ' The split passes the net unchanged, so a negative net lands in CHEQ or TOTA as a
                ' negative amount.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or _
                   UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = mTOTAL
                    .Item("TOTA").Total = 0
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = mTOTAL
                    .Item("CHEQ").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' For card or cheque payment only, CHEQ1 is PERC less concepts 51, 59, 65 and REDO rather than
    ''' less all of DEDU; cash workers keep their CHEQ1 as it was.
    ''' </summary>
    Function c_CHEQ1_MONEDA_EXTRANJERA_(mTRABAJADOR As CLS_TRABAJADORc, _
                                        mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        )
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or _
               UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets TOTA to PERC minus DEDU for cash workers only; for other payment types TOTA is left as
    ''' it was, so this does not clear a value set for another type.
    ''' </summary>
    Function c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR As CLS_TRABAJADORc, _
                                       mPERIODO As CLS_PERIODO, _
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                       )
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums the Exento field of every concept in the collection into EXEN, with no filter on type
    ''' or Totaliza; deductions add nothing once fnAplicaSaldoSyDeducciones has zeroed their Exento.
    ''' </summary>
    Function c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR As CLS_TRABAJADORc, _
                                     mPERIODO As CLS_PERIODO, _
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                     )
        Dim mELEMENTO As CLS_CONCEPTO
        Dim mExento As Double
        Try
            mExento = 0
            For Each mELEMENTO In mCONCEPTOS
                mExento += mELEMENTO.Exento
            Next
            mCONCEPTOS.Item("EXEN").Total = mExento
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Groups the Gravado amounts by the concept's Reglamento: 80 goes to PGR1, 86 to PGR2 and 79
    ''' to PGR3, and any other value is ignored. The three totals are overwritten, not added to, so
    ''' a group with no concepts ends at 0.
    ''' </summary>
    Function c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR As CLS_TRABAJADORc, _
                                     mPERIODO As CLS_PERIODO, _
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                     )
        Dim mELEMENTO As CLS_CONCEPTO
        Dim mGravadoREG80 As Double
        Dim mGravadoREG86 As Double
        Dim mGravadoREG79 As Double

        Try

            mGravadoREG80 = 0
            mGravadoREG86 = 0
            mGravadoREG79 = 0
            For Each mELEMENTO In mCONCEPTOS
                Select Case mELEMENTO.Reglamento
                    Case 80
                        mGravadoREG80 += mELEMENTO.Gravado
                    Case 86
                        mGravadoREG86 += mELEMENTO.Gravado
                    Case 79
                        mGravadoREG79 += mELEMENTO.Gravado
                End Select
            Next
            mCONCEPTOS.Item("PGR1").Total = mGravadoREG80
            mCONCEPTOS.Item("PGR2").Total = mGravadoREG86
            mCONCEPTOS.Item("PGR3").Total = mGravadoREG79
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills three bases in one pass: the 2% payroll amount 2%SN and its base B2%N from the
    ''' concepts listed in Conceptos2pSn, and the IETU base BIETU from those listed in
    ''' ConceptosIETU. All three are reset first because the loop only adds.
    ''' </summary>
    Function c_DOS_POR_CIENTO_SN_(mTRABAJADOR As CLS_TRABAJADORc, _
                                  mPERIODO As CLS_PERIODO, _
                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                  )
        Dim mELEMENTO As CLS_CONCEPTO
        Dim Conceptos As String

        Try
            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0
            For Each mELEMENTO In mCONCEPTOS
                Conceptos = "," + mELEMENTO.Clave.Trim + ","
                ' The key is searched whole, between commas, in the Conceptos2pSn list. InStr
                ' returns a position, and And with the Boolean tests keeps it nonzero only when
                ' every test is True.
                If (InStr("," + Replace(gPARAMS02.Conceptos2pSn, " ", ""), Conceptos) And _
                    (mELEMENTO.TipoConcepto.Trim = "P") And _
                    (mELEMENTO.Total <> 0) And _
                     (mELEMENTO.Totaliza)) <> 0 Then
                    ' The rate multiplies each concept's Total, so a 5000 concept at a rate of
                    ' 0.02 adds 100 to 2%SN and 5000 to B2%N.
                    mCONCEPTOS.Item("2%SN").Total += mELEMENTO.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS.Item("B2%N").Total += mELEMENTO.Total
                End If

                ' The IETU base matches the key between commas and takes any concept type,
                ' whether or not it totals.
                If InStr("," + Replace(gPARAMS02.ConceptosIETU, " ", "") + ",", "," + mELEMENTO.Clave.Trim + ",") <> 0 Then
                    mCONCEPTOS.Item("BIETU").Total += mELEMENTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For a worker who is not calculated, copies the incapacity, vacation and absence day counts
    ''' into DINCAP, DVAC and DAUS and zeroes the pay. Card or cheque zeroes CHEQ; every other
    ''' payment type, including ones the split methods ignore, zeroes TOTA.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR As CLS_TRABAJADORc, _
                                    mPERIODO As CLS_PERIODO, _
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                    )
        Try
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or _
               UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Descripcion: Pasar de divisa a moneda doméstica de pesos mexicanos
    ''' </summary>
    Function c_01A_DIVISAS_EXTRANJERAS_(mTRABAJADOR As CLS_TRABAJADORc, _
                                          mPERIODO As CLS_PERIODO, _
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                          )
        Try
            Dim mDiasDelMes As Integer
            Dim mDivisa As Double
            Dim mTotal50 As Double

            With mPERIODO
                mDiasDelMes = Date.DaysInMonth(DateAndTime.Year(.FechaInicial), DateAndTime.Month(.FechaInicial))
            End With

            With mCONCEPTOS

                mTotal50 = .Item("50").Total

                ' Nothing is done unless at least one captured amount of 01A is nonzero. Cap1 is a
                ' foreign currency amount converted at TipoCambio, while Cap3 is taken as already
                ' in pesos; when only Cap2 is set, 01A keeps its Total and mDivisa stays 0.
                If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                    If .Item("01A").Cap1 <> 0 Then
                        ' Example: Cap1 100 at a TipoCambio of 20 gives an 01A Total of 2000 and a
                        ' fortnight share of 1000.
                        .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                        mDivisa = (.Item("01A").Total / 2)                                                      'Se divide entre 2 por la quincena
                    ElseIf .Item("01A").Cap3 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap3
                        mDivisa = (.Item("01A").Total / 2)                                                      'Se divide entre 2 por la quincena
                    End If

                    ' Concept 61 uses the first nonzero captured value in the order Cap1, Cap2,
                    ' Cap3; only when none is set is it derived as the fortnight share less 65A,
                    ' e.g. 1000 - 150 = 850.
                    If .Item("61").Cap1 <> 0 Then
                        .Item("61").Total = .Item("61").Cap1
                    ElseIf .Item("61").Cap2 <> 0 Then
                        .Item("61").Total = .Item("61").Cap2
                    ElseIf .Item("61").Cap3 <> 0 Then
                        .Item("61").Total = .Item("61").Cap3
                    Else
                        .Item("61").Total = (mDivisa - .Item("65A").Total)
                        ' The derived amount is written back to Cap1 and marked as captured, and
                        ' InsertIncidencia is called with the worker key, so the value is kept as
                        ' an incidence of that worker.
                        .Item("61").Cap1 = .Item("61").Total

                        .Item("61").Capturado = True
                        .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                    End If

                    ' Concept 50 takes what remains after the CHEQ payment, so CHEQ must already
                    ' hold this run's net pay. A captured Cap1 is reduced by CHEQ and the reduced
                    ' value replaces Cap1 before it is stored as an incidence; Cap2 or Cap3 are
                    ' used as they are.
                    If .Item("50").Cap1 <> 0 Then
                        .Item("50").Cap1 = (.Item("50").Cap1 - .Item("CHEQ").Total)
                        .Item("50").Total = .Item("50").Cap1
                        .Item("50").Capturado = True
                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    ElseIf .Item("50").Cap2 <> 0 Then
                        .Item("50").Total = .Item("50").Cap2
                    ElseIf .Item("50").Cap3 <> 0 Then
                        .Item("50").Total = .Item("50").Cap3
                    Else
                        ' With nothing captured, 50 is 61 less CHEQ, e.g. 850 - 600 = 250, and it
                        ' is stored in the same way as a captured value.
                        .Item("50").Cap1 = (.Item("61").Total - .Item("CHEQ").Total)
                        .Item("50").Total = .Item("50").Cap1

                        .Item("50").Capturado = True
                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " + ex.Message)
        End Try
    End Function

    Function c_IETU(mTRABAJADOR As CLS_TRABAJADORc, _
                     mPERIODO As CLS_PERIODO, _
                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                     )
        Try
            Dim EsIETU As Boolean
            For Each mELEMENTO As CLS_CONCEPTO In mCONCEPTOS
                ' The key is searched as a plain substring of the list, without the comma
                ' boundaries used for BIETU, and the flag is reassigned on every pass.
                EsIETU = InStr(gPARAMS02.ConceptosIETU, mELEMENTO.Clave.Trim) <> 0
            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the taxable part of one concept, Total less Exento, to the PGR group of its Reglamento
    ''' (80 to PGR1, 86 to PGR2, 79 to PGR3); Total 1000 with 300 exempt adds 700. It only
    ''' accumulates, so the caller has to reset the PGR totals first.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                )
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
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " + ex.Message)
        End Try
    End Sub

#Region "IMPUESTOS"
    ''' <summary>
    ''' Prepares each deduction, with type compared trimmed and upper-cased. Captured deductions
    ''' take their first nonzero Cap value in the order Cap1, Cap2, Cap3, or 0 when all are zero.
    ''' Uncaptured ones that keep a balance are settled by fnCALCULaSALDoCONCEPTo with the given
    ''' Operacion, and only when AplicaSaldos is set; others keep their Total.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                    ByVal AplicaSaldos As Boolean, _
                                    ByVal Operacion As String)

        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            For Each mCONCEPTO In mCONCEPTOS
                'DEDUCCIONES sobre diferencias, al querer deducirse se deben aplicar tambien diferencias
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    Else
                        If AplicaSaldos Then
                            If mCONCEPTO.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Every deduction, captured or not, ends with no exempt or taxable part, so
                    ' deductions never reach EXEN or the PGR groups.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " + ex.Message)
        End Try
    End Sub
#End Region

#Region "VACACIONES"
    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso that is past or today. Dia holds the
    ''' month and Mes the day, so every date string below is built as day/month/year.
    ''' </summary>
    Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim mFECHA As Date
        Dim mStrFecha As String
        Dim Dia As Integer = FechaIngreso.Month
        Dim Mes As Integer = FechaIngreso.Day

        ' Dia 2 with Mes 29 is a 29 February hire date; in a year without that day the anniversary
        ' falls on the 28th, so the string always parses.
        If Dia = 2 And Mes = 29 Then
            If Not Date.IsLeapYear(Date.Now.Year) Then
                mStrFecha = (Mes - 1) & "/" & Dia & "/" & Date.Now.Year.ToString
            Else
                mStrFecha = Mes & "/" & Dia & "/" & Date.Now.Year.ToString
            End If
        Else
            mStrFecha = Mes & "/" & Dia & "/" & Date.Now.Year.ToString
        End If

        ' The string is read day first, whatever the current culture.
        mFECHA = DateTime.ParseExact(mStrFecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        ' This year's date counts if it is today or behind; otherwise the anniversary is
        ' taken from the previous year, again with the 29 February adjustment.
        If CInt(DateDiff(DateInterval.Day, mFECHA, Date.Now)) >= 0 Then
            Return mFECHA
        Else
            If Dia = 2 And Mes = 29 Then
                If Not Date.IsLeapYear(Date.Now.Year - 1) Then
                    mStrFecha = (Mes - 1) & "/" & Dia & "/" & (Date.Now.Year - 1)
                Else
                    mStrFecha = Mes & "/" & Dia & "/" & (Date.Now.Year - 1)
                End If
            Else
                mStrFecha = Mes & "/" & Dia & "/" & (Date.Now.Year - 1)
            End If
            Return DateTime.ParseExact(mStrFecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If
    End Function
#End Region
End Class
