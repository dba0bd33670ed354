' These methods set payroll concept totals for one worker and one period, and each one reads and
' writes entries of the shared concept collection by their code string. Most of them copy the
' captured amount Cap1 into Total when the concept is flagged Capturado, and otherwise leave Total
' as it was. Others compute amounts from the worker's daily salary, from a lookup on CLS_CONCEPTO,
' or by counting rows of the global absence and incapacity tables inside a date window.
' d_REDO_REDONDEO_ reads TOTA and adds to DEDU, and the musicians' fee reads DNOM, so those
' concepts must already hold their totals when these run. Each method catches its own exceptions,
' shows them in a message box and returns normally with no value.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.MODELO

Partial Public Class CLS_CRYSTAL_CIS
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets concept 77 for worker types whose first two characters are "SM". A captured value wins
    ''' over any computed one. Workers of other types, and companies other than the three codes
    ''' tested, keep the Total they already had.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("77").Capturado Then
                        mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1
                    Else
                        ' Mid takes at most two characters, so a type shorter than two characters
                        ' cannot equal "SM" and is skipped.
                        If Mid(.TipoTrabajador.Trim(), 1, 2) = "SM" Then
                            If .ClaveCompania.Trim() = "001" Or .ClaveCompania.Trim() = "002" Then
                                ' Five percent of the daily salary times the DNOM total, e.g.
                                ' salary 500 and DNOM 7 give 500 * 0.05 * 7 = 175.
                                mCONCEPTOS.Item("77").Total = (.SueldoDiario * 0.05) * mCONCEPTOS.Item("DNOM").Total
                            End If
                            If .ClaveCompania.Trim() = "004" Then
                                ' Company "004" gets a flat amount no matter how many days DNOM
                                ' holds.
                                mCONCEPTOS.Item("77").Total = 284
                            End If
                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            ' The error is only shown to the user. Any totals already written before the failure
            ' stay in the collection.
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured concept is written. The worker and period arguments are not read, so the
    ''' shared signature is the only reason they appear here.
    ''' </summary>
    Public Function d_78_ESTACIONAMIENTO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("78").Capturado Then .Item("78").Total = .Item("78").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture-only rule for concept 78A. The entry is never cleared when it is not captured.
    ''' </summary>
    Public Function d_78A_PAGO_BOLETOS_AVION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("78A").Capturado Then .Item("78A").Total = .Item("78A").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies a captured Cap1 into Total for concept 79. Nothing is computed from the worker or the
    ''' period.
    ''' </summary>
    Public Function d_79_AGUINALDO_SINDICATO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("79").Capturado Then .Item("79").Total = .Item("79").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only rule for concept 80, with Cap1 taken as the final amount.
    ''' </summary>
    Public Function d_80_AYUDA_PRO_FAMILIAR_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("80").Capturado Then .Item("80").Total = .Item("80").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 81 takes its captured amount as is, with no limit or sign check.
    ''' </summary>
    Public Function d_81_MULTA_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("81").Capturado Then .Item("81").Total = .Item("81").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only rule for concept 82.
    ''' </summary>
    Public Function d_82_GASTOS_MEDICOS_MENORES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("82").Capturado Then .Item("82").Total = .Item("82").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only rule for concept 83.
    ''' </summary>
    Public Function d_83_GASTOS_MEDICOS_MAYORES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("83").Capturado Then .Item("83").Total = .Item("83").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only rule for concept 84.
    ''' </summary>
    Public Function d_84_DUPLICADO_GAFETE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("84").Capturado Then .Item("84").Total = .Item("84").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only rule for concept 84A, keyed by the exact string "84A".
    ''' </summary>
    Public Function d_84A_LITE_SUPPORT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("84A").Capturado Then .Item("84A").Total = .Item("84A").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only rule for concept 69.
    ''' </summary>
    Public Function d_69_NotasConsumo_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("69").Capturado Then .Item("69").Total = .Item("69").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Capture-only rule for concept 73.
    ''' </summary>
    Public Function d_73_CuotaEMME_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("73").Capturado Then .Item("73").Total = .Item("73").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Also writes concept "77", the same key as d_77_CUOTA_SINDICAL_MUSICOS_, so whichever of the
    ''' two runs later sets the final value.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mTRABAJADOR

                    ' Unlike the capture-only methods, Total is reset first, so a concept that is
                    ' not captured ends at zero here.
                    mCONCEPTOS.Item("77").Total = 0
                    If mCONCEPTOS.Item("77").Capturado Then
                        If mCONCEPTOS.Item("77").Cap1 <> 0 Then
                            ' Cap1 is taken as hours, priced at one eighth of the daily salary,
                            ' e.g. salary 400 and 3 hours give 400 / 8 * 3 = 150.
                            mCONCEPTOS.Item("77").Total = (.SueldoDiario / 8) * mCONCEPTOS.Item("77").Cap1
                        End If
                        If mCONCEPTOS.Item("77").Cap2 <> 0 Then
                            ' A nonzero Cap2 replaces the hourly result, so when both are filled
                            ' Cap2 is the amount used.
                            mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap2
                        End If

                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only rule for concept 85.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("85").Capturado Then .Item("85").Total = .Item("85").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only rule for concept 86.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("86").Capturado Then .Item("86").Total = .Item("86").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only rule for concept 87.
    ''' </summary>
    Public Function d_87_FONDO_FIJO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("87").Capturado Then .Item("87").Total = .Item("87").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only rule for concept 90.
    ''' </summary>
    Public Function d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("90").Capturado Then .Item("90").Total = .Item("90").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only rule for concept 91.
    ''' </summary>
    Public Function d_91_DESC_ANTICIPO_NOMINA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("91").Capturado Then .Item("91").Total = .Item("91").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs whether or not the concept was captured. Any manual Cap1 is overwritten by the lookup
    ''' result, which is then also used as Total.
    ''' </summary>
    Public Function d_99_SobreGiro_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' Inside the innermost With, .SecuenciaActual and .Clave belong to the
                        ' period, which is why the worker key is qualified explicitly.
                        mCONCEPTOS.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim(), .SecuenciaActual, .Clave)
                        mCONCEPTOS.Item("99").Total = mCONCEPTOS.Item("99").Cap1
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies only when the trimmed payment type, compared without regard to case, is "EFECTIVO".
    ''' Other workers keep TOTA unchanged and REDO untouched.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                    Dim Vdeducciones As Double

                    Dim vRedondeo As Double

                    ' Math.Round with no mode uses round-half-to-even, so 1234.5 becomes 1234 and
                    ' 1235.5 becomes 1236.
                    Vdeducciones = Math.Round(.Item("TOTA").Total, 0)
                    ' The remainder is taken from the unrounded TOTA, which is why TOTA is
                    ' overwritten only afterwards. For example, 1234.56 gives 1235 and -0.44, and
                    ' 1234.40 gives 1234 and 0.40.
                    vRedondeo = .Item("TOTA").Total - Vdeducciones
                    ' Rounding to two decimals removes the floating-point residue the subtraction
                    ' can leave, such as -0.4399999.
                    vRedondeo = Math.Round(vRedondeo, 2)

                    .Item("REDO").Total = vRedondeo
                    .Item("TOTA").Total = Vdeducciones

                    ' The remainder is added to DEDU, e.g. DEDU rises by 0.40 or falls by 0.44 in
                    ' the examples above. A second run finds TOTA already whole, sets REDO to 0
                    ' and adds nothing.
                    .Item("DEDU").Total += .Item("REDO").Total

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Capture-only rule for DAGU. The value is a day count, not an amount.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("DAGU").Capturado Then .Item("DAGU").Total = .Item("DAGU").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only rule for the day count DPTU.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("DPTU").Capturado Then .Item("DPTU").Total = .Item("DPTU").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts unjustified absence days for the worker inside the chosen window. Each matching row
    ''' in gdtFALTAS counts as one day.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim WhereSelect As String

                        Dim FechaAusentismosIni As DateTime
                        Dim FechaAusentismosFin As DateTime


                        Dim Row As DataRow()
                        Dim vDias As Integer = 0

                        ' A captured count takes precedence, and the tables are not queried at
                        ' all.
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else

                            ' When PagoVigencia is anything other than "NO", neither Cap1 nor
                            ' Total is written, so DIASF keeps its prior values.
                            If gPARAMS02.PagoVigencia = "NO" Then

                                ' "A" selects the cut-off dates as the window. Any other setting
                                ' uses the period's start and end dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FechaAusentismosIni = .FechaCorteInicial
                                    FechaAusentismosFin = .FechaCorteFinal
                                Else
                                    FechaAusentismosIni = .FechaInicial
                                    FechaAusentismosFin = .FechaFinal
                                End If

                                ' A last movement date inside the window moves the start up to it,
                                ' so absences before that movement are not counted. A date outside
                                ' the window leaves it unchanged.
                                If mTRABAJADOR.FechaUltimoMov >= FechaAusentismosIni And mTRABAJADOR.FechaUltimoMov <= FechaAusentismosFin Then
                                    FechaAusentismosIni = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' Builds a DataTable.Select filter. Doubling any apostrophe in the
                                ' worker key keeps the quoted literal intact. Both ends of the
                                ' date range are inclusive.
                                WhereSelect = "(cve146='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & "')" _
                                     & " and (fha194>='" & Format(FechaAusentismosIni, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaAusentismosFin, "dd/MM/yyyy") & "')" _
                                     & " and (tipo ='F')"

                                Row = gdtFALTAS.Select(WhereSelect)
                                vDias = Row.Length

                                ' For payroll type "1" the count is capped at six, e.g. nine rows
                                ' give 6.
                                If mTRABAJADOR.ClaveTipoNomina.Trim() = "1" And vDias > 6 Then vDias = 6
                                ' The count is stored in Cap1 as well as Total, so later code that
                                ' reads Cap1 sees the computed value.
                                mCONCEPTOS.Item("DIASF").Cap1 = vDias
                                mCONCEPTOS.Item("DIASF").Total = vDias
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
    ''' Counts paternity leave days the same way as DIASF, but with no PagoVigencia check and no
    ''' cap. It reads the absence table gdtAUSENTISMOSc with type 'PP'.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim WhereSelect As String
                        Dim FechaAusentismosIni As DateTime
                        Dim FechaAusentismosFin As DateTime
                        Dim Row As DataRow()
                        Dim vDias As Integer = 0

                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else

                            ' Uses the same absence cut-off setting as DIASF, not the incapacity
                            ' setting.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FechaAusentismosIni = .FechaCorteInicial
                                FechaAusentismosFin = .FechaCorteFinal
                            Else
                                FechaAusentismosIni = .FechaInicial
                                FechaAusentismosFin = .FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= FechaAusentismosIni And mTRABAJADOR.FechaUltimoMov <= FechaAusentismosFin Then
                                FechaAusentismosIni = mTRABAJADOR.FechaUltimoMov
                            End If

                            WhereSelect = "(cve146='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & "')" _
                                 & " and (fha194>='" & Format(FechaAusentismosIni, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaAusentismosFin, "dd/MM/yyyy") & "')" _
                                 & " and (tipo ='PP')"

                            Row = gdtAUSENTISMOSc.Select(WhereSelect)
                            vDias = Row.Length

                            ' Every matching row is one day, so duplicate rows for one date are
                            ' each counted.
                            mCONCEPTOS.Item("DPXP").Cap1 = vDias
                            mCONCEPTOS.Item("DPXP").Total = vDias
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts general-illness incapacity days from gdtINCAPACIDADES, which uses its own column
    ''' names CLAVE_TRABAJADOR and FECHA, and matches type 'I' with classification 'E'.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim WhereSelect As String

                        Dim FechaIncapacidadesIni As DateTime
                        Dim FechaIncapacidadesFin As DateTime

                        Dim Row As DataRow()
                        Dim vDias As Integer = 0

                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else

                            If gPARAMS02.PagoVigencia = "NO" Then

                                ' Incapacities have their own cut-off setting, separate from the
                                ' absence setting.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    FechaIncapacidadesIni = .FechaCorteInicial
                                    FechaIncapacidadesFin = .FechaCorteFinal
                                Else
                                    FechaIncapacidadesIni = .FechaInicial
                                    FechaIncapacidadesFin = .FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= FechaIncapacidadesIni And mTRABAJADOR.FechaUltimoMov <= FechaIncapacidadesFin Then
                                    FechaIncapacidadesIni = mTRABAJADOR.FechaUltimoMov
                                End If

                                WhereSelect = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & "')" _
                                     & " and (FECHA>='" & Format(FechaIncapacidadesIni, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaIncapacidadesFin, "dd/MM/yyyy") & "')" _
                                     & " and (tipo ='I') and (clasificacion = 'E')"

                                Row = gdtINCAPACIDADES.Select(WhereSelect)
                                vDias = Row.Length

                                ' Categories starting with "S" are capped at six days.
                                If Mid(.Categoria, 1, 1) = "S" And vDias > 6 Then vDias = 6
                                ' Categories starting with "Q" are capped at fifteen days, but
                                ' only for factor "C" with PagoConfianza on, e.g. twenty rows give
                                ' 15. Otherwise the full row count stays.
                                If Mid(.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True And vDias > 15 Then vDias = 15
                                mCONCEPTOS.Item("DINCAP").Cap1 = vDias
                                mCONCEPTOS.Item("DINCAP").Total = vDias
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same window, filter and caps as DINCAP, but it matches classification 'M' and writes DIASM.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim WhereSelect As String

                        Dim FechaIncapacidadesIni As DateTime
                        Dim FechaIncapacidadesFin As DateTime

                        Dim Row As DataRow()
                        Dim vDias As Integer = 0

                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else

                            ' As in DINCAP, nothing is written unless PagoVigencia is "NO".
                            If gPARAMS02.PagoVigencia = "NO" Then

                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    FechaIncapacidadesIni = .FechaCorteInicial
                                    FechaIncapacidadesFin = .FechaCorteFinal
                                Else
                                    FechaIncapacidadesIni = .FechaInicial
                                    FechaIncapacidadesFin = .FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= FechaIncapacidadesIni And mTRABAJADOR.FechaUltimoMov <= FechaIncapacidadesFin Then
                                    FechaIncapacidadesIni = mTRABAJADOR.FechaUltimoMov
                                End If

                                WhereSelect = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & "')" _
                                     & " and (FECHA>='" & Format(FechaIncapacidadesIni, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaIncapacidadesFin, "dd/MM/yyyy") & "')" _
                                     & " and (tipo ='I') and (clasificacion = 'M')"

                                Row = gdtINCAPACIDADES.Select(WhereSelect)
                                vDias = Row.Length

                                ' The same six-day cap for "S" categories applies to this
                                ' classification.
                                If Mid(.Categoria, 1, 1) = "S" And vDias > 6 Then vDias = 6
                                ' The same fifteen-day cap applies under the same three conditions
                                ' as in DINCAP.
                                If Mid(.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True And vDias > 15 Then vDias = 15
                                mCONCEPTOS.Item("DIASM").Cap1 = vDias
                                mCONCEPTOS.Item("DIASM").Total = vDias
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function
End Class
