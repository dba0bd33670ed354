' Works out one worker's payroll concept values for one period. Each method takes the worker, the
' period and the concept collection, looks up concepts by key and writes the results back into
' those concepts in place. Most methods copy the captured amount Cap1 into Total when the concept
' is flagged Capturado. Hours not worked, overdraft and rounding derive their totals from other
' values, and the day-count methods count dated rows in shared global tables over a window picked
' from global parameters. The rounding method reads and rewrites TOTA and DEDU, so those totals
' must already be computed before it runs. Errors are caught and shown in a message box instead of
' being rethrown, so the calculation carries on with whatever partial values were written.
Imports System.Data.OleDb
Imports ConsoftLogic
Imports ConsoftCore


Partial Public Class CLS_CRYSTAL
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO

#Region "Implementación de Conceptos "

#Region "Sección de Percepciones "

#Region "Sección de Percepciones"
    ''' <summary>
    ''' Copies the captured value Cap1 into Total for concept 78A, but only when Capturado is True.
    ''' When the concept is not captured, Total keeps whatever it already held, because nothing
    ''' resets it here. If Item returns Nothing, reading Capturado raises a NullReferenceException,
    ''' which the Catch below reports.
    ''' </summary>
    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try

            With mCONCEPTOS

                mCONCEPTO = .Item("78A")
                If mCONCEPTO.Capturado = True Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                End If


            End With

        Catch ex As Exception
            ' The message starts with the method name so the user can tell which concept failed.
            ' No value is returned, and the run continues.
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same capture-copy rule as 78A, applied to key "79"; Total is left unchanged when the concept
    ''' is not captured.
    ''' </summary>
    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try

            With mCONCEPTOS

                mCONCEPTO = .Item("79")
                If mCONCEPTO.Capturado = True Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Capture-copy for key "80": Total becomes Cap1 only when the concept is captured.
    ''' </summary>
    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try

            With mCONCEPTOS

                mCONCEPTO = .Item("80")
                If mCONCEPTO.Capturado = True Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Capture-copy for key "81"; the worker and period arguments are not read.
    ''' </summary>
    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try

            With mCONCEPTOS

                mCONCEPTO = .Item("81")
                If mCONCEPTO.Capturado = True Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Capture-copy for key "82".
    ''' </summary>
    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try

            With mCONCEPTOS

                mCONCEPTO = .Item("82")
                If mCONCEPTO.Capturado = True Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Capture-copy for key "83".
    ''' </summary>
    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try

            With mCONCEPTOS

                mCONCEPTO = .Item("83")
                If mCONCEPTO.Capturado = True Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Capture-copy for key "84".
    ''' </summary>
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try

            With mCONCEPTOS

                mCONCEPTO = .Item("84")
                If mCONCEPTO.Capturado = True Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Capture-copy for key "84A", which is a separate entry in the collection from "84".
    ''' </summary>
    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try

            With mCONCEPTOS

                mCONCEPTO = .Item("84A")
                If mCONCEPTO.Capturado = True Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try
    End Function

#End Region
#End Region

#Region "Sección de Deducciones"
    ''' <summary>
    ''' Capture-copy for deduction key "69": a captured Cap1 becomes Total, and otherwise Total is
    ''' untouched.
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try

            With mCONCEPTOS

                mCONCEPTO = .Item("69")
                If mCONCEPTO.Capturado = True Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-copy for key "73".
    ''' </summary>
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try

            With mCONCEPTOS

                mCONCEPTO = .Item("73")
                If mCONCEPTO.Capturado = True Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Unlike the capture-copy methods, this one clears Total before deciding anything. A concept
    ''' that is not captured, or that has both captures at zero, therefore ends with Total = 0
    ''' rather than a stale value.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            ' Despite its name, mCONCEPTO here is the whole collection, not a single concept.
            Dim mCONCEPTO = mCONCEPTOS
            Dim mTRA = mTRABAJADOR
            With mCONCEPTO
                .Item("77").Total = 0
                If .Item("77").Capturado = True Then
                    If .Item("77").Cap1 <> 0 Then
                        ' Hours are charged at one eighth of the daily salary per hour. For
                        ' example, SueldoDiario 400 and Cap1 3 give 400 / 8 × 3 = 150.
                        .Item("77").Total = mTRA.SueldoDiario / 8 * .Item("77").Cap1
                    End If
                    ' A non-zero Cap2 is taken as a direct amount and overrides the hours
                    ' calculation. For example, Cap1 3 and Cap2 120 give Total 120, not 150.
                    If .Item("77").Cap2 <> 0 Then
                        .Item("77").Total = .Item("77").Cap2
                    End If

                End If
            End With


        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Capture-copy for key "85".
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try

            With mCONCEPTOS

                mCONCEPTO = .Item("85")
                If mCONCEPTO.Capturado = True Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-copy for key "86".
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try

            With mCONCEPTOS

                mCONCEPTO = .Item("86")
                If mCONCEPTO.Capturado = True Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-copy for key "87".
    ''' </summary>
    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try

            With mCONCEPTOS

                mCONCEPTO = .Item("87")
                If mCONCEPTO.Capturado = True Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-copy for key "90".
    ''' </summary>
    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try

            With mCONCEPTOS

                mCONCEPTO = .Item("90")
                If mCONCEPTO.Capturado = True Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-copy for key "91". It is a distinct concept from "90" even though both methods carry
    ''' the same descriptive suffix.
    ''' </summary>
    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try

            With mCONCEPTOS

                mCONCEPTO = .Item("91")
                If mCONCEPTO.Capturado = True Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_91_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Sección de Obligaciones"
    ''' <summary>
    ''' Runs whether or not the concept is captured: any Cap1 typed by the user is overwritten by
    ''' the value GetSobreGiro returns.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try

            With mCONCEPTOS
                mCONCEPTO = .Item("99")
                ' The lookup uses the trimmed worker key plus the period's current sequence and
                ' key. The result is kept in Cap1 as well as Total, so it stays visible as the
                ' concept's input amount.
                mCONCEPTO.Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                mCONCEPTO.Total = mCONCEPTO.Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Sección de Redondeo"

    ''' <summary>
    ''' Rounds the net total to a whole amount for workers paid in cash and books the difference
    ''' under REDO. For any other payment type nothing is touched, including REDO.Total, which keeps
    ''' its previous value.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mRedondeoActual As Double
        Dim mTotalEntero As Double
        Try

            With mCONCEPTOS

                ' The comparison ignores case and surrounding spaces, so "efectivo " also
                ' qualifies.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with zero digits uses .NET's default to-even rule at exact
                    ' halves. For example, 1234.5 rounds to 1234, while 1235.5 rounds to 1236.
                    mTotalEntero = Math.Round(.Item("TOTA").Total, 0)
                    mRedondeoActual = .Item("TOTA").Total - mTotalEntero
                    ' Rounding to two decimals removes binary floating-point noise left by the
                    ' subtraction. For example, 1234.40 − 1234 comes out as 0.40 exactly rather
                    ' than a long fraction.
                    mRedondeoActual = Math.Round(mRedondeoActual, 2)
                    .Item("REDO").Total = mRedondeoActual
                    .Item("TOTA").Total = mTotalEntero
                    ' The difference is added to DEDU. For example, TOTA 1234.56 becomes 1235,
                    ' REDO is −0.44 and DEDU drops by 0.44; TOTA 1234.40 becomes 1234, REDO is
                    ' 0.40 and DEDU rises by 0.40. Running the method a second time gives REDO 0
                    ' and leaves DEDU as it is, because TOTA is already whole by then.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function
#End Region

#End Region

#Region "Implementación de Conceptos "

#Region "Sección de Percepciones"

    ''' <summary>
    ''' Counts unjustified-absence days for the worker, unless a captured Cap1 is present, in which
    ''' case that value is used. The count is only computed when PagoVigencia is exactly "NO" (the
    ''' comparison is case-sensitive); for any other value, Cap1 and Total are left as they were.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO, mCadena As String
        Try

            Dim mTRA = mTRABAJADOR
            Dim mCPTOS = mCONCEPTOS
            Dim mPER = mPERIODO
            Dim mCantidadFaltas As Integer = 0
            Dim mFechaInicial As Date, mFechaFinal As Date
            With mCPTOS
                mCONCEPTO = .Item("DIASF")
                If mCONCEPTO.Capturado = True Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' TipoCorteAusentismo "A" selects the period's cut-off dates as the
                        ' counting window; any other value uses the period's own start and end
                        ' dates.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFechaInicial = mPER.FechaCorteInicial
                            mFechaFinal = mPER.FechaCorteFinal
                        Else
                            mFechaInicial = mPER.FechaInicial
                            mFechaFinal = mPER.FechaFinal
                        End If
                        ' If the worker's FechaUltimoMov falls inside the window, counting starts
                        ' from that date instead. For example, with a window of the 1st to the
                        ' 15th and a FechaUltimoMov of the 10th, only rows from the 10th to the
                        ' 15th are counted.
                        If mTRA.FechaUltimoMov >= mFechaInicial And mTRA.FechaUltimoMov <= mFechaFinal Then
                            mFechaInicial = mTRA.FechaUltimoMov
                        End If
                        ' Doubling single quotes keeps a worker key that contains an apostrophe
                        ' from breaking the DataTable filter expression.
                        mCadena = "(cve146='" & mTRA.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format$(mFechaInicial, "dd/MM/yyyy") & "' " & _
                                  "and fha194<='" & Format$(mFechaFinal, "dd/MM/yyyy") & "') " & _
                                  "and (tipo ='F')"                                  'Filtros Default
                        ' Counts matching rows in the shared absence table, one per row, so two
                        ' rows on the same date count as two days.
                        mCantidadFaltas = MOD_TABLAS.gdtFALTAS.Select(mCadena).Length
                        ' For payroll type "1" the count is capped at 6. For example, 8 matching
                        ' rows yield 6; 4 rows stay 4.
                        If CStr(mTRA.ClaveTipoNomina).Trim = "1" And mCantidadFaltas > 6 Then
                            mCantidadFaltas = 6
                        End If
                        ' The computed count is stored in Cap1 as well as Total. Capturado is not
                        ' changed here, so the next run recomputes the count rather than treating
                        ' it as captured.
                        mCONCEPTO.Cap1 = mCantidadFaltas
                        mCONCEPTO.Total = mCantidadFaltas
                    End If
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same window and start-date logic as the absence count, with two differences: there is no
    ''' PagoVigencia gate, so it recomputes whenever the concept is not captured, and there is no
    ''' payroll-type cap.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO, mCadena As String
        Try

            Dim mTRA = mTRABAJADOR
            Dim mCPTOS = mCONCEPTOS
            Dim mPER = mPERIODO
            Dim mCantidadFaltas As Integer = 0
            Dim mFechaInicial As Date, mFechaFinal As Date
            With mCPTOS
                mCONCEPTO = .Item("DPXP")
                If mCONCEPTO.Capturado = True Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                Else

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaInicial = mPER.FechaCorteInicial
                        mFechaFinal = mPER.FechaCorteFinal
                    Else
                        mFechaInicial = mPER.FechaInicial
                        mFechaFinal = mPER.FechaFinal
                    End If
                    If mTRA.FechaUltimoMov >= mFechaInicial And mTRA.FechaUltimoMov <= mFechaFinal Then
                        mFechaInicial = mTRA.FechaUltimoMov
                    End If
                    mCadena = "(cve146='" & mTRA.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format$(mFechaInicial, "dd/MM/yyyy") & "' " & _
                              "and fha194<='" & Format$(mFechaFinal, "dd/MM/yyyy") & "') " & _
                              "and (tipo ='PP')"                                  'Filtros Default
                    ' Reads the absenteeism table rather than the absence table, matching only
                    ' rows of type 'PP'.
                    mCantidadFaltas = MOD_TABLAS.gdtAUSENTISMOSc.Select(mCadena).Length

                    mCONCEPTO.Cap1 = mCantidadFaltas
                    mCONCEPTO.Total = mCantidadFaltas

                End If


            End With

        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Sección de Deducciones"

    ''' <summary>
    ''' Counts general-illness incapacity days from the incapacity table, whose columns are
    ''' CLAVE_TRABAJADOR and FECHA. The window comes from TipoCorteIncapacidades rather than the
    ''' absenteeism setting.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO, mCadena As String
        Try

            Dim mTRA = mTRABAJADOR
            Dim mCPTOS = mCONCEPTOS
            Dim mPER = mPERIODO
            Dim mCantidadFaltas As Integer = 0
            Dim mFechaInicial As Date, mFechaFinal As Date
            With mCPTOS
                mCONCEPTO = .Item("DINCAP")
                If mCONCEPTO.Capturado = True Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            mFechaInicial = mPER.FechaCorteInicial
                            mFechaFinal = mPER.FechaCorteFinal
                        Else
                            mFechaInicial = mPER.FechaInicial
                            mFechaFinal = mPER.FechaFinal
                        End If
                        ' Same rule as elsewhere: a FechaUltimoMov inside the window moves the
                        ' start of the window up to that date.
                        If mTRA.FechaUltimoMov >= mFechaInicial And mTRA.FechaUltimoMov <= mFechaFinal Then
                            mFechaInicial = mTRA.FechaUltimoMov
                        End If

                        mCadena = "(CLAVE_TRABAJADOR='" & mTRA.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format$(mFechaInicial, "dd/MM/yyyy") & "' " & _
                                  "and FECHA<='" & Format$(mFechaFinal, "dd/MM/yyyy") & "') " & _
                                  "and (tipo ='I')"
                        mCantidadFaltas = MOD_TABLAS.gdtINCAPACIDADES.Select(mCadena).Length
                        ' This cap differs from the other day counts: for payroll type "1", any
                        ' count of 6 or more becomes 7. For example, 5 rows stay 5, 6 rows give 7
                        ' and 9 rows give 7.
                        If CStr(mTRA.ClaveTipoNomina).Trim = "1" And mCantidadFaltas >= 6 Then
                            mCantidadFaltas = 7
                        End If
                        mCONCEPTO.Cap1 = mCantidadFaltas
                        mCONCEPTO.Total = mCantidadFaltas
                    End If
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Maternity incapacity days: rows of type 'M' in the incapacity table, counted over the
    ''' incapacity window.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO, mCadena As String
        Try

            Dim mTRA = mTRABAJADOR
            Dim mCPTOS = mCONCEPTOS
            Dim mPER = mPERIODO
            Dim mCantidadFaltas As Integer = 0
            Dim mFechaInicial As Date, mFechaFinal As Date
            With mCPTOS
                mCONCEPTO = .Item("DIASM")
                If mCONCEPTO.Capturado = True Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            mFechaInicial = mPER.FechaCorteInicial
                            mFechaFinal = mPER.FechaCorteFinal
                        Else
                            mFechaInicial = mPER.FechaInicial
                            mFechaFinal = mPER.FechaFinal
                        End If
                        If mTRA.FechaUltimoMov >= mFechaInicial And mTRA.FechaUltimoMov <= mFechaFinal Then
                            mFechaInicial = mTRA.FechaUltimoMov
                        End If

                        mCadena = "(CLAVE_TRABAJADOR='" & mTRA.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format$(mFechaInicial, "dd/MM/yyyy") & "' " & _
                                  "and FECHA<='" & Format$(mFechaFinal, "dd/MM/yyyy") & "') " & _
                                  "and (tipo ='M')"
                        mCantidadFaltas = MOD_TABLAS.gdtINCAPACIDADES.Select(mCadena).Length
                        ' For payroll type "1" the count is capped at 6, as in the absence count,
                        ' not 7 as in the general-illness count.
                        If CStr(mTRA.ClaveTipoNomina).Trim = "1" And mCantidadFaltas > 6 Then
                            mCantidadFaltas = 6
                        End If
                        mCONCEPTO.Cap1 = mCantidadFaltas
                        mCONCEPTO.Total = mCantidadFaltas
                    End If
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Work-risk incapacity days: rows of type 'T' in the incapacity table, using the same window,
    ''' start-date adjustment and cap of 6.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO, mCadena As String
        Try

            Dim mTRA = mTRABAJADOR
            Dim mCPTOS = mCONCEPTOS
            Dim mPER = mPERIODO
            Dim mCantidadFaltas As Integer = 0
            Dim mFechaInicial As Date, mFechaFinal As Date
            With mCPTOS
                mCONCEPTO = .Item("DIAST")
                If mCONCEPTO.Capturado = True Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            mFechaInicial = mPER.FechaCorteInicial
                            mFechaFinal = mPER.FechaCorteFinal
                        Else
                            mFechaInicial = mPER.FechaInicial
                            mFechaFinal = mPER.FechaFinal
                        End If
                        If mTRA.FechaUltimoMov >= mFechaInicial And mTRA.FechaUltimoMov <= mFechaFinal Then
                            mFechaInicial = mTRA.FechaUltimoMov
                        End If

                        ' The filter differs from the maternity count only in the type letter.
                        ' Keep the two in step if the column names change.
                        mCadena = "(CLAVE_TRABAJADOR='" & mTRA.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format$(mFechaInicial, "dd/MM/yyyy") & "' " & _
                                  "and FECHA<='" & Format$(mFechaFinal, "dd/MM/yyyy") & "') " & _
                                  "and (tipo ='T')"
                        mCantidadFaltas = MOD_TABLAS.gdtINCAPACIDADES.Select(mCadena).Length
                        If CStr(mTRA.ClaveTipoNomina).Trim = "1" And mCantidadFaltas > 6 Then
                            mCantidadFaltas = 6
                        End If
                        mCONCEPTO.Cap1 = mCantidadFaltas
                        mCONCEPTO.Total = mCantidadFaltas
                    End If
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Solidarity-leave days: rows of type 'O' in the absence table, using the absenteeism cut-off
    ''' setting and the PagoVigencia gate.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO, mCadena As String
        Try

            Dim mTRA = mTRABAJADOR
            Dim mCPTOS = mCONCEPTOS
            Dim mPER = mPERIODO
            Dim mCantidadFaltas As Integer = 0
            Dim mFechaInicial As Date, mFechaFinal As Date
            With mCPTOS
                mCONCEPTO = .Item("DIASO")
                If mCONCEPTO.Capturado = True Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFechaInicial = mPER.FechaCorteInicial
                            mFechaFinal = mPER.FechaCorteFinal
                        Else
                            mFechaInicial = mPER.FechaInicial
                            mFechaFinal = mPER.FechaFinal
                        End If
                        If mTRA.FechaUltimoMov >= mFechaInicial And mTRA.FechaUltimoMov <= mFechaFinal Then
                            mFechaInicial = mTRA.FechaUltimoMov
                        End If
                        mCadena = "(cve146='" & mTRA.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format$(mFechaInicial, "dd/MM/yyyy") & "' " & _
                                  "and fha194<='" & Format$(mFechaFinal, "dd/MM/yyyy") & "') " & _
                                  "and (tipo ='O')"
                        ' This draws on the same table as the unjustified-absence count, so each
                        ' absence row is counted by at most one of the two methods, depending on
                        ' whether its type is 'F' or 'O'.
                        mCantidadFaltas = MOD_TABLAS.gdtFALTAS.Select(mCadena).Length
                        ' For payroll type "1" the count is capped at 6. For example, 7 rows
                        ' become 6.
                        If CStr(mTRA.ClaveTipoNomina).Trim = "1" And mCantidadFaltas > 6 Then
                            mCantidadFaltas = 6
                        End If
                        mCONCEPTO.Cap1 = mCantidadFaltas
                        mCONCEPTO.Total = mCantidadFaltas
                    End If
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

#End Region

#End Region


End Class
