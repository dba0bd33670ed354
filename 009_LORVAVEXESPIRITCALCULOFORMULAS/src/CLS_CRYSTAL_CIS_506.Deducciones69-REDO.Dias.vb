' Computes deduction amounts and day counts for one worker's payroll period by writing into a
' shared concept collection keyed by string codes such as "77", "TOTA" or "DIASF". Each method
' takes the worker, the period and the collection, reads a concept's Capturado, Cap1 and Cap2, and
' sets its Total; a captured value usually takes precedence over any calculation. Some methods
' read totals other concepts hold (DNOM, TOTA, DEDU), so they rely on those being filled first.
' Day counts come from filtering the global tables gdtFALTAS, gdtAUSENTISMOSc and gdtINCAPACIDADES
' by worker key, date window and type.
Imports LORVAVEX.ESPIRIT.MOD_VARIABLES_INCIDENCIAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_VARIABLES
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.FUNCIONES

Imports System.Data.SqlClient


Imports LORVAVEX.DATOS

Partial Public Class CLS_CRYSTAL_CIS_506

    Implements I_FORMULARIO

#Region "Percepciones"

#End Region


#Region "Deducion Conceptos del Trabajador"


    ''' <summary>
    ''' Union dues: a captured Cap1 is used as is. Otherwise only workers whose TipoTrabajador
    ''' starts with "SM" get a value: for companies "001" and "002" it is 5% of SueldoDiario times
    ''' the DNOM total (e.g. 400 × 0.05 × 7 = 140), and for company "004" it is a flat 284. Any
    ''' other worker keeps whatever Total concept "77" already had. The Function declares no return
    ''' type and returns nothing; its effect is the change to mCONCEPTOS.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    ' Inside the nested With blocks the dot prefix binds to mTRABAJADOR, so
                    ' concept items are reached through mCONCEPTOS by name.
                    If mCONCEPTOS.Item("77").Capturado = True Then
                        mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1
                    Else
                        ' Mid takes at most the first two characters, so a type shorter than two
                        ' characters simply fails the comparison instead of throwing.
                        If Mid(.TipoTrabajador.Trim, 1, 2) = "SM" Then
                            If .ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Then
                                mCONCEPTOS.Item("77").Total = .SueldoDiario * 0.05 * mCONCEPTOS.Item("DNOM").Total
                            End If
                            If .ClaveCompania.Trim = "004" Then
                                mCONCEPTOS.Item("77").Total = 284
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            ' Any exception raised above is reported with the method name and swallowed, so the
            ' caller goes on without this concept's result.
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pass-through deduction: the amount captured in Cap1 becomes Total. When nothing is captured,
    ''' Total is left untouched rather than reset. The other methods whose body is a single
    ''' Capturado check follow the same pattern for their own code.
    ''' </summary>
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("78").Capturado = True Then
                    .Item("78").Total = .Item("78").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Keys are strings, so "78A" is a concept separate from "78", with its own capture.
    ''' </summary>
    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("78A").Capturado = True Then
                    .Item("78A").Total = .Item("78A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try
    End Function

    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("79").Capturado = True Then
                    .Item("79").Total = .Item("79").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("80").Capturado = True Then
                    .Item("80").Total = .Item("80").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try
    End Function

    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("81").Capturado = True Then
                    .Item("81").Total = .Item("81").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function


    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("82").Capturado = True Then
                    .Item("82").Total = .Item("82").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("83").Capturado = True Then
                    .Item("83").Total = .Item("83").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("84").Capturado = True Then
                    .Item("84").Total = .Item("84").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same captured-only rule under the string key "84A".
    ''' </summary>
    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("84A").Capturado = True Then
                    .Item("84A").Total = .Item("84A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' No amount is calculated here, so concept "69" only gets a new Total when one is captured.
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("69").Capturado = True Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function

    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("73").Capturado = True Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unworked hours: Total is first reset to 0. If the concept is captured, Cap1 is read as hours
    ''' and priced at one eighth of the daily wage per hour, and a nonzero Cap2 replaces that with a
    ''' direct amount. Example: SueldoDiario 480 and Cap1 3 give 480 / 8 × 3 = 180; adding Cap2 250
    ''' makes Total 250. This method writes the same "77" code as d_77_CUOTA_SINDICAL_MUSICOS_, so
    ''' whichever of the two runs last sets the value.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Unlike the pass-through deductions, this reset makes an uncaptured concept
                    ' end at 0 instead of keeping an earlier Total.
                    mCONCEPTOS.Item("77").Total = 0
                    If mCONCEPTOS.Item("77").Capturado = True Then
                        If mCONCEPTOS.Item("77").Cap1 <> 0 Then
                            mCONCEPTOS.Item("77").Total = .SueldoDiario / 8 * mCONCEPTOS.Item("77").Cap1
                        End If
                        ' Checked after Cap1, so a direct amount wins when both captures are
                        ' filled.
                        If mCONCEPTOS.Item("77").Cap2 <> 0 Then
                            mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap2
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function

    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("85").Capturado = True Then
                    .Item("85").Total = .Item("85").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("86").Capturado = True Then
                    .Item("86").Total = .Item("86").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only pass-through for "87"; an uncaptured concept keeps its prior Total.
    ''' </summary>
    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("87").Capturado = True Then
                    .Item("87").Total = .Item("87").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("90").Capturado = True Then
                    .Item("90").Total = .Item("90").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pass-through shape, applied to key "91".
    ''' </summary>
    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("91").Capturado = True Then
                    .Item("91").Total = .Item("91").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The overdraft is always recomputed and Capturado is ignored. Cap1 is overwritten with
    ''' CLS_CONCEPTO.GetSobreGiro for the worker key and the period's SecuenciaActual and Clave, and
    ''' Total mirrors it.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' The innermost With is mPERIODO, so .SecuenciaActual and .Clave are
                        ' period fields. The worker key is qualified with mTRABAJADOR so it does
                        ' not pick up the period's Clave.
                        mCONCEPTOS.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, .SecuenciaActual, .Clave)
                        mCONCEPTOS.Item("99").Total = mCONCEPTOS.Item("99").Cap1
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cash rounding applies only to workers whose TipoPago, trimmed and upper-cased, is
    ''' "EFECTIVO". TOTA is rounded to a whole amount, the rounding difference to two decimals goes
    ''' to REDO, and REDO is added to DEDU, so TOTA and DEDU must already hold their values when
    ''' this runs. Example: TOTA 1234.56 rounds to 1235, with REDO −0.44; TOTA 1234.40 rounds to
    ''' 1234, with REDO 0.40.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                     ByVal mPERIODO As CLS_PERIODO,
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Difference between the original and the rounded TOTA; it is negative when the total was
        ' rounded up.
        Dim ValorCalculoD As Double = 0
        ' TOTA rounded to zero decimals.
        Dim ValorCalculoR As Double = 0
        Try
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    'Truncado
                    ValorCalculoR = System.Math.Round(.Item("TOTA").Total, 0)
                    ' Math.Round with no mode rounds halves to even, so 1234.50 becomes 1234 and
                    ' 1235.50 becomes 1236, and the difference is then +0.50 or −0.50.
                    ValorCalculoD = .Item("TOTA").Total - ValorCalculoR
                    ' Rounding to cents removes the floating-point residue of the subtraction; for
                    ' example, 1234.56 − 1235 is about −0.44000000000005 before this step.
                    ValorCalculoD = System.Math.Round(ValorCalculoD, 2)
                    .Item("REDO").Total = ValorCalculoD 'Redondeo
                    .Item("TOTA").Total = ValorCalculoR 'Truncado
                    ' The signed difference is added, so rounding TOTA up lowers DEDU by the same
                    ' amount and rounding down raises it.
                    .Item("DEDU").Total += .Item("REDO").Total 'Actualiza deducciones  
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Bonus days come only from capture; no count is calculated here, and an uncaptured concept
    ''' keeps its Total.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DAGU").Capturado = True Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Profit-sharing days follow the same captured-only rule as DAGU.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DPTU").Capturado = True Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unexcused absence days: a captured Cap1 wins. Otherwise, only when gPARAMS02.PagoVigencia is
    ''' exactly "NO", rows of type 'F' for this worker inside a date window are counted in
    ''' gdtFALTAS. With any other PagoVigencia value, Total is left untouched. Being Overridable, a
    ''' derived class can replace this rule.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim vSql As String
        Dim tbTABLA As DataRow()
        Dim Cont As Integer = 0
        Dim xFechaInicial As Date
        Dim xFechaFinal As Date

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("DIASF").Capturado = True Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                ' "A" selects the period's cut-off dates for the window; any other
                                ' value uses its ordinary start and end dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    xFechaInicial = mPERIODO.FechaCorteInicial
                                    xFechaFinal = mPERIODO.FechaCorteFinal
                                Else
                                    xFechaInicial = mPERIODO.FechaInicial
                                    xFechaFinal = mPERIODO.FechaFinal
                                End If

                                ' If the last movement date falls inside the window (both bounds
                                ' inclusive), the start moves up to it, so absences before that
                                ' movement are not counted. A date outside the window leaves it as
                                ' is.
                                If mTRABAJADOR.FechaUltimoMov >= xFechaInicial And mTRABAJADOR.FechaUltimoMov <= xFechaFinal Then xFechaInicial = mTRABAJADOR.FechaUltimoMov

                                ' Filter expression for DataTable.Select: single quotes in the key
                                ' are doubled so the key stays one string literal, and the window
                                ' dates are written as dd/MM/yyyy.
                                vSql = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                "(fha194>='" & Format(xFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(xFechaFinal, "dd/MM/yyyy") & "') and " & _
                                "(tipo ='F')"

                                tbTABLA = gdtFALTAS.Select(vSql)
                                ' Each matching row counts as one day; no rows gives 0.
                                Cont = tbTABLA.Length

                                ' Payroll type "1" is capped at 6 days, so 8 matching rows give 6.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Cont > 6 Then Cont = 6

                                ' Cap1 receives the count as well, so it holds the computed value
                                ' alongside Total.
                                mCONCEPTOS.Item("DIASF").Cap1 = Cont
                                mCONCEPTOS.Item("DIASF").Total = Cont
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Paternity leave days use the same window logic as c_DIASF_DiasFaltaInjustificada, but
    ''' without the PagoVigencia check, so an uncaptured concept is always recounted. It uses the
    ''' TipoCorteAusentismo setting, counts rows of type 'PP' in gdtAUSENTISMOSc and applies no cap.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vSql As String
        Dim tbTABLA As DataRow()
        Dim Cont As Integer = 0
        Dim xFechaInicial As Date
        Dim xFechaFinal As Date

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("DPXP").Capturado = True Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                xFechaInicial = mPERIODO.FechaCorteInicial
                                xFechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                xFechaInicial = mPERIODO.FechaInicial
                                xFechaFinal = mPERIODO.FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= xFechaInicial And mTRABAJADOR.FechaUltimoMov <= xFechaFinal Then xFechaInicial = mTRABAJADOR.FechaUltimoMov

                            ' The columns cve146 and fha194 match those in the unexcused-absence
                            ' filter; only the table and the tipo literal differ.
                            vSql = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                            "(fha194>='" & Format(xFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(xFechaFinal, "dd/MM/yyyy") & "') and " & _
                            "(tipo ='PP')"

                            tbTABLA = gdtAUSENTISMOSc.Select(vSql)
                            Cont = tbTABLA.Length

                            mCONCEPTOS.Item("DPXP").Cap1 = Cont
                            mCONCEPTOS.Item("DPXP").Total = Cont
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sickness incapacity days: a captured Cap1 wins. Otherwise, only when PagoVigencia is "NO",
    ''' it counts rows of tipo 'I' and clasificacion 'E' in gdtINCAPACIDADES for the worker. The
    ''' window is chosen by TipoCorteIncapacidades, and this table is keyed by the CLAVE_TRABAJADOR
    ''' and FECHA columns.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vSql As String
        Dim tbTABLA As DataRow()
        Dim Cont As Integer = 0
        Dim xFechaInicial As Date
        Dim xFechaFinal As Date

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("DINCAP").Capturado = True Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    xFechaInicial = mPERIODO.FechaCorteInicial
                                    xFechaFinal = mPERIODO.FechaCorteFinal
                                Else
                                    xFechaInicial = mPERIODO.FechaInicial
                                    xFechaFinal = mPERIODO.FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= xFechaInicial And mTRABAJADOR.FechaUltimoMov <= xFechaFinal Then xFechaInicial = mTRABAJADOR.FechaUltimoMov


                                vSql = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                "(FECHA>='" & Format(xFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(xFechaFinal, "dd/MM/yyyy") & "') and " & _
                                "(tipo ='I') and (clasificacion = 'E')"

                                tbTABLA = gdtINCAPACIDADES.Select(vSql)
                                Cont = tbTABLA.Length

                                ' A period category starting with "S" caps the count at 6. A
                                ' category starting with "Q" caps it at 15, but only for
                                ' CategoriaFactor "C" when PagoConfianza is True. Example: a "Q"
                                ' period with 18 rows gives 15 for such a worker and 18 for anyone
                                ' else.
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And Cont > 6 Then Cont = 6
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True Then
                                    If Cont > 15 Then Cont = 15
                                End If

                                ' Both Cap1 and Total get the capped count, as in the other day
                                ' counters.
                                mCONCEPTOS.Item("DINCAP").Cap1 = Cont
                                mCONCEPTOS.Item("DINCAP").Total = Cont
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            ' DataTable.Select throws on an expression it cannot evaluate; that exception is shown
            ' here and the concept keeps its previous Total.
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Maternity incapacity days work the same way as c_DINCAP_DiasIncapacidadEG, with the same
    ''' window and the same 6- and 15-day caps, but select clasificacion 'M'.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vSql As String
        Dim tbTABLA As DataRow()
        Dim Cont As Integer = 0
        Dim xFechaInicial As Date
        Dim xFechaFinal As Date

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("DIASM").Capturado = True Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    xFechaInicial = mPERIODO.FechaCorteInicial
                                    xFechaFinal = mPERIODO.FechaCorteFinal
                                Else
                                    xFechaInicial = mPERIODO.FechaInicial
                                    xFechaFinal = mPERIODO.FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= xFechaInicial And mTRABAJADOR.FechaUltimoMov <= xFechaFinal Then xFechaInicial = mTRABAJADOR.FechaUltimoMov


                                ' Only the clasificacion literal differs from the filter in
                                ' c_DINCAP_DiasIncapacidadEG.
                                vSql = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                "(FECHA>='" & Format(xFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(xFechaFinal, "dd/MM/yyyy") & "') and " & _
                                "(tipo ='I') and (clasificacion = 'M')"

                                tbTABLA = gdtINCAPACIDADES.Select(vSql)
                                Cont = tbTABLA.Length

                                ' The same category caps apply here: 6 days for an "S" period and
                                ' 15 for a qualifying "Q" worker.
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And Cont > 6 Then Cont = 6
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True Then
                                    If Cont > 15 Then Cont = 15
                                End If

                                mCONCEPTOS.Item("DIASM").Cap1 = Cont
                                mCONCEPTOS.Item("DIASM").Total = Cont
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            ' Any failure is shown with this method's name and swallowed, leaving DIASM as it was
            ' before the failing step.
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

#End Region

End Class
