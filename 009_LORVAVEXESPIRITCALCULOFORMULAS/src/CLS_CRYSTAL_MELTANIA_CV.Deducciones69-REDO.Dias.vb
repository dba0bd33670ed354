' Computes payroll deduction and day-count concepts for one worker in one period, with each method
' reading and writing entries of the shared concept collection by concept code. Most deduction
' methods copy a hand-entered amount (Cap1) into Total only when the concept is marked Capturado,
' and otherwise leave Total untouched. A few methods derive values instead: union dues from daily
' salary and the DNOM total, unworked hours from daily salary, an overdraft from a lookup, and
' cash rounding that adjusts TOTA, REDO and DEDU together. The day-count methods count matching
' rows in global absence and disability DataTables inside a date window, then cap the count by
' payroll type. Each method catches its own exceptions and shows them in a message box, so a
' failure keeps whatever was already assigned and the caller carries on.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_CRYSTAL_MELTANIA_CV
    Implements I_FORMULARIO

    ''' <summary>
    ''' Works out concept 77 from the worker's type and company when it was not entered by hand. It
    ''' reads the DNOM total, so DNOM must already be computed for this worker before this runs.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The inner With makes the dot refer to mTRABAJADOR, so .TipoTrabajador,
                ' .ClaveCompania and .SueldoDiario are worker fields. mCONCEPTOS is always written
                ' out in full.
                With mTRABAJADOR
                    ' A captured amount always wins. Cap1 is copied as is and none of the company
                    ' rules below are applied.
                    If mCONCEPTOS.Item("77").Capturado Then
                        mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1
                    Else
                        ' Only workers whose type begins with "SM" get a computed amount. For
                        ' anyone else, Total is neither set nor reset, so it keeps its prior
                        ' value.
                        If Mid(.TipoTrabajador.Trim(), 1, 2) = "SM" Then
                            If .ClaveCompania.Trim() = "001" Or _
                               .ClaveCompania.Trim() = "002" Then
                                ' For example, a SueldoDiario of 400 with a DNOM total of 7 gives
                                ' 400 * 0.05 * 7 = 140.
                                mCONCEPTOS.Item("77").Total = .SueldoDiario * 0.05 * mCONCEPTOS.Item("DNOM").Total
                            End If

                            ' Company 004 gets a fixed amount whatever the salary or days. For
                            ' companies other than 001, 002 and 004, nothing is written.
                            If .ClaveCompania.Trim() = "004" Then
                                mCONCEPTOS.Item("77").Total = 284
                            End If
                        Else
                            'dejar0
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pass-through deduction. Total takes Cap1 only when captured. An uncaptured concept keeps
    ''' whatever Total it already had, and is not zeroed.
    ''' </summary>
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("78").Capturado Then .Item("78").Total = .Item("78").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Same captured-only copy, applied to concept 78A.
    ''' </summary>
    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("78A").Capturado Then .Item("78A").Total = .Item("78A").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same captured-only copy, applied to concept 79.
    ''' </summary>
    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("79").Capturado Then .Item("79").Total = .Item("79").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same captured-only copy, applied to concept 80.
    ''' </summary>
    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("80").Capturado Then .Item("80").Total = .Item("80").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same captured-only copy, applied to concept 81.
    ''' </summary>
    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("81").Capturado Then .Item("81").Total = .Item("81").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Same captured-only copy, applied to concept 82.
    ''' </summary>
    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("82").Capturado Then .Item("82").Total = .Item("82").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Same captured-only copy, applied to concept 83.
    ''' </summary>
    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("83").Capturado Then .Item("83").Total = .Item("83").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same captured-only copy, applied to concept 84.
    ''' </summary>
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84").Capturado Then .Item("84").Total = .Item("84").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Same captured-only copy, applied to concept 84A.
    ''' </summary>
    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84A").Capturado Then .Item("84A").Total = .Item("84A").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Same captured-only copy, applied to concept 69.
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Capturado Then .Item("69").Total = .Item("69").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-only copy, applied to concept 73.
    ''' </summary>
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("73").Capturado Then .Item("73").Total = .Item("73").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Also writes concept "77", the same key used by d_77_CUOTA_SINDICAL_MUSICOS_. Whichever of
    ''' the two runs later decides its Total.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Zeroing first means an uncaptured concept, or one with both captures at
                    ' zero, ends at 0 rather than keeping an earlier Total.
                    mCONCEPTOS.Item("77").Total = 0.0R

                    If mCONCEPTOS.Item("77").Capturado Then
                        ' Cap1 is read as hours, valued at one eighth of the daily salary. For
                        ' example, a SueldoDiario of 320 with Cap1 = 3 gives 320 / 8 * 3 = 120.
                        If mCONCEPTOS.Item("77").Cap1 <> 0 Then mCONCEPTOS.Item("77").Total = .SueldoDiario / 8 * mCONCEPTOS.Item("77").Cap1
                        ' A nonzero Cap2 is taken as a direct amount and replaces the hours-based
                        ' result. With the figures above and Cap2 = 50, Total becomes 50.
                        If mCONCEPTOS.Item("77").Cap2 <> 0 Then mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap2
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-only copy, applied to concept 85.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("85").Capturado Then .Item("85").Total = .Item("85").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-only copy, applied to concept 86.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("86").Capturado Then .Item("86").Total = .Item("86").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-only copy, applied to concept 87.
    ''' </summary>
    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("87").Capturado Then .Item("87").Total = .Item("87").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-only copy, applied to concept 90.
    ''' </summary>
    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("90").Capturado Then .Item("90").Total = .Item("90").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same captured-only copy, applied to concept 91.
    ''' </summary>
    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("91").Capturado Then .Item("91").Total = .Item("91").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_91_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the pass-through deductions, this one ignores Capturado. Cap1 is recomputed on every
    ''' call, so any hand-entered value for concept 99 is overwritten.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' The lookup is keyed by the trimmed worker key plus the period's current
                    ' sequence and period key. Its result is stored in Cap1 as well as Total, so
                    ' later readers of Cap1 see the looked-up amount.
                    mCONCEPTOS.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(.Clave.Trim(), mPERIODO.SecuenciaActual, mPERIODO.Clave)
                    mCONCEPTOS.Item("99").Total = mCONCEPTOS.Item("99").Cap1
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds the net total to whole units for cash-paid workers only. It reads TOTA and DEDU, so
    ''' it must run after both are final.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The comparison is case-insensitive and ignores surrounding spaces, so " efectivo
                ' " also matches. Any other payment type leaves all three concepts untouched.
                If UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                    ' Math.Round with no mode rounds halves to the nearest even number. So 1234.5
                    ' becomes 1234 and 1235.5 becomes 1236.
                    Dim mActual As Double = Math.Round(.Item("TOTA").Total, 0)
                    ' The difference is the original total minus the rounded one. For example,
                    ' TOTA = 1234.56 rounds to 1235, giving -0.44; TOTA = 1234.40 rounds to 1234,
                    ' giving 0.40.
                    Dim mRedondea As Double = .Item("TOTA").Total - mActual
                    ' Rounding to two decimals removes floating-point residue left by the
                    ' subtraction.
                    mRedondea = Math.Round(mRedondea, 2)
                    ' REDO has to be set before the DEDU line reads it. After this, the new TOTA
                    ' plus REDO still equals the original TOTA.
                    .Item("REDO").Total = mRedondea
                    .Item("TOTA").Total = mActual
                    ' The difference is added to deductions. In the -0.44 example, DEDU drops by
                    ' 0.44 while TOTA rises by 0.44.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-only copy, applied to the DAGU day count.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DAGU").Capturado Then .Item("DAGU").Total = .Item("DAGU").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-only copy, applied to the DPTU day count.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DPTU").Capturado Then .Item("DPTU").Total = .Item("DPTU").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts unjustified-absence days, type 'F', from gdtFALTAS within the period's window. A
    ''' captured value takes priority. The nested Withs end on mPERIODO, so the dotted dates below
    ''' are period fields.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDIAS As Integer = 0

                        'Se Captura el valor desde la forma de Faltas
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            ' Exit Function skips the table count entirely, so a captured Cap1 is
                            ' the final day count.
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                            Exit Function
                        Else
                            ' When PagoVigencia is anything other than "NO", nothing is counted
                            ' and DIASF keeps its previous Cap1 and Total.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim mSELECCION As String
                                Dim mFechaIni As Date
                                Dim mFechaFin As Date
                                ' Setting "A" selects the period's cut-off dates. Any other value
                                ' selects the period's own start and end dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    mFechaIni = .FechaCorteInicial
                                    mFechaFin = .FechaCorteFinal
                                Else
                                    mFechaIni = .FechaInicial
                                    mFechaFin = .FechaFinal
                                End If

                                ' If the worker's last movement falls inside the window, counting
                                ' starts there, so absences before it are excluded. For example,
                                ' with a window from the 1st to the 7th and a last movement on the
                                ' 4th, only the 4th to the 7th is counted.
                                If mTRABAJADOR.FechaUltimoMov >= mFechaIni And mTRABAJADOR.FechaUltimoMov <= mFechaFin Then mFechaIni = mTRABAJADOR.FechaUltimoMov

                                ' Single quotes in the worker key are doubled so the filter
                                ' expression stays well formed. Dates are written as dd/MM/yyyy
                                ' literals in the filter.
                                mSELECCION = "(cve146='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & "') and (fha194>='" & Format(mFechaIni, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFin, "dd/MM/yyyy") & "') and (tipo ='F')"
                                ' Each matching row counts as one day, so two rows for the same
                                ' date count twice.
                                mDIAS = gdtFALTAS.Select(mSELECCION).Length

                                ' 24/10/2013 SE CONSIDERA PERIODOS DE MAS DE UNA SEMANA
                                If mTRABAJADOR.ClaveTipoNomina.Trim() = "1" And mDIAS > 6 Then mDIAS = 6

                                ' By this point the count has been capped at 6 for payroll type
                                ' "1". Storing it in Cap1 as well as Total makes the computed
                                ' value visible as if it had been captured.
                                mCONCEPTOS.Item("DIASF").Cap1 = mDIAS
                                mCONCEPTOS.Item("DIASF").Total = mDIAS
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
    ''' Counts paternity-leave days, type 'PP', from gdtAUSENTISMOSc. It follows the same window and
    ''' start-date rules as c_DIASF_DiasFaltaInjustificada, but has no PagoVigencia condition and no
    ''' cap.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDIAS As Integer = 0

                        'Se Captura el valor desde la forma de PermisoPaternidad
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                            Exit Function
                        Else
                            Dim mSELECCION As String
                            Dim mFechaIni As Date
                            Dim mFechaFin As Date
                            ' Uses the absence cut-off setting, the same one
                            ' c_DIASF_DiasFaltaInjustificada uses, rather than the disability
                            ' setting.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFechaIni = .FechaCorteInicial
                                mFechaFin = .FechaCorteFinal
                            Else
                                mFechaIni = .FechaInicial
                                mFechaFin = .FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= mFechaIni And mTRABAJADOR.FechaUltimoMov <= mFechaFin Then mFechaIni = mTRABAJADOR.FechaUltimoMov
                            ' The filter uses the same column names as the unjustified-absence
                            ' query but runs against a different table.
                            mSELECCION = "(cve146='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & "') and (fha194>='" & Format(mFechaIni, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFin, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            mDIAS = gdtAUSENTISMOSc.Select(mSELECCION).Length

                            ' The count is stored uncapped, so a longer window can yield more than
                            ' 6 or 15 days here.
                            mCONCEPTOS.Item("DPXP").Cap1 = mDIAS
                            mCONCEPTOS.Item("DPXP").Total = mDIAS
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts general-illness disability days, type 'I' with classification 'E', from
    ''' gdtINCAPACIDADES. A captured value takes priority, and counting is skipped unless
    ''' PagoVigencia is "NO".
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDIAS As Integer = 0

                        'Se Captura el valor desde la forma de Incapacidad
                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                            Exit Function
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim mSELECCION As String
                                Dim mFechaIni As Date
                                Dim mFechaFin As Date
                                ' The window follows the disability cut-off setting, which can
                                ' differ from the absence setting used above.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    mFechaIni = .FechaCorteInicial
                                    mFechaFin = .FechaCorteFinal
                                Else
                                    mFechaIni = .FechaInicial
                                    mFechaFin = .FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= mFechaIni And mTRABAJADOR.FechaUltimoMov <= mFechaFin Then mFechaIni = mTRABAJADOR.FechaUltimoMov

                                ' This table is filtered on CLAVE_TRABAJADOR and FECHA instead of
                                ' cve146 and fha194.
                                mSELECCION = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & "') and (FECHA>='" & Format(mFechaIni, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaFin, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                                mDIAS = gdtINCAPACIDADES.Select(mSELECCION).Length

                                ' 24/10/2013 SE CONSIDERA PERIODOS DE MAS DE UNA SEMANA
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And mDIAS > 6 Then mDIAS = 6
                                ' A weekly period, whose category starts with "S", has already
                                ' been capped at 6. A period whose category starts with "Q" is
                                ' capped at 15 only when the worker's CategoriaFactor is "C" and
                                ' PagoConfianza is set. For example, 17 matching rows become 15 in
                                ' that case and stay 17 otherwise.
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True Then
                                    If mDIAS > 15 Then mDIAS = 15
                                End If

                                ' Cap1 and Total both receive the capped count.
                                mCONCEPTOS.Item("DINCAP").Cap1 = mDIAS
                                mCONCEPTOS.Item("DINCAP").Total = mDIAS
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
    ''' Same flow as c_DINCAP_DiasIncapacidadEG, but counts maternity disability rows,
    ''' classification 'M', into DIASM, with the same window rules and the same 6 and 15 day caps.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDIAS As Integer = 0

                        'Se Captura el valor desde la forma de Incapacidad Maternidad
                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                            Exit Function
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim mSELECCION As String
                                Dim mFechaIni As Date
                                Dim mFechaFin As Date
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    mFechaIni = .FechaCorteInicial
                                    mFechaFin = .FechaCorteFinal
                                Else
                                    mFechaIni = .FechaInicial
                                    mFechaFin = .FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= mFechaIni And mTRABAJADOR.FechaUltimoMov <= mFechaFin Then mFechaIni = mTRABAJADOR.FechaUltimoMov

                                ' The only difference from the general-illness query is the
                                ' clasificacion value. A row is counted here or there, never in
                                ' both, depending on that column.
                                mSELECCION = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & "') and (FECHA>='" & Format(mFechaIni, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaFin, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                                mDIAS = gdtINCAPACIDADES.Select(mSELECCION).Length

                                ' 24/10/2013 SE CONSIDERA PERIODOS DE MAS DE UNA SEMANA
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And mDIAS > 6 Then mDIAS = 6
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True Then
                                    If mDIAS > 15 Then mDIAS = 15
                                End If

                                mCONCEPTOS.Item("DIASM").Cap1 = mDIAS
                                mCONCEPTOS.Item("DIASM").Total = mDIAS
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
