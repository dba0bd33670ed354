' Fills in payroll concept amounts and day counts for one worker in one period; every function
' takes the worker, the period and the concept collection and writes into entries of that
' collection looked up by key. Most functions copy the captured value Cap1 into Total when the
' entry is marked Capturado. The others compute a value: a union fee from company and daily wage,
' unworked hours from the daily wage, an overdraft fetched through CLS_CONCEPTO.GetSobreGiro, a
' cash rounding that moves cents out of TOTA into REDO and DEDU, and absence or incapacity day
' counts taken from the global tables gdtFALTAS, gdtAUSENTISMOSc and gdtINCAPACIDADES over a date
' range picked through gPARAMS02. Because functions read totals that others write (DNOM, TOTA,
' DEDU), the caller must run those producers first, and any function whose result feeds another
' must run before its reader.
Imports MinetraLogic.CLS_PROCESO
Imports MinetraLogic.CLS_CONCEPTO
Imports System
Imports System.Windows.Forms
Imports MinetraCore.CLS_REPORTE


Partial Public Class CLS_CRYSTAL_MOS
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes concept "77" as a union fee: a captured amount wins, otherwise workers whose
    ''' trimmed TipoTrabajador starts with "SM" get a fee chosen by company key. Inside the inner
    ''' With, the dotted members (TipoTrabajador, ClaveCompania, SueldoDiario) belong to
    ''' mTRABAJADOR. d_77_HrsNoLaboradas_ also writes concept "77", so whichever of the two runs
    ''' last leaves its value in Total.
    ''' </summary>
    Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' A captured entry skips the whole company logic, so a manual figure always
                    ' overrides the computed fee.
                    If mCONCEPTOS.Item("77").Capturado Then
                        mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1

                    ElseIf Mid(.TipoTrabajador.Trim, 1, 2) = "SM" Then


                        ' Companies "001" and "002" pay 5% of the daily wage for each day held in
                        ' the DNOM total, so DNOM must already be calculated when this runs.
                        If .ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Then

                            ' Example: SueldoDiario 400 and DNOM total 15 give 400 * 0.05 * 15 =
                            ' 300.
                            mCONCEPTOS.Item("77").Total = (.SueldoDiario * 0.05) * mCONCEPTOS.Item("DNOM").Total
                        End If


                        ' Company "004" gets a flat 284 no matter the wage or days; any other
                        ' company leaves Total as it was before the call.
                        If .ClaveCompania.Trim = "004" Then
                            mCONCEPTOS.Item("77").Total = 284
                        End If




                    End If
                End With

            End With
        Catch ex As Exception
            ' Like every function here, a failure only shows a message box and returns normally,
            ' so entries already written before the exception stay changed and the run carries on.
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as most functions below: a captured entry copies Cap1 into Total, and an entry
    ''' that is not captured keeps whatever Total it already had. Worker and period arguments are
    ''' not used; they keep the common signature.
    ''' </summary>
    Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("78").Capturado Then
                    .Item("78").Total = .Item("78").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try
    End Function
    Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("78A").Capturado Then
                    .Item("78A").Total = .Item("78A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try
    End Function
    Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("79").Capturado Then
                    .Item("79").Total = .Item("79").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try
    End Function

    Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("80").Capturado Then
                    .Item("80").Total = .Item("80").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try
    End Function
    Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("81").Capturado Then
                    .Item("81").Total = .Item("81").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("82").Capturado Then
                    .Item("82").Total = .Item("82").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try
    End Function
    Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("83").Capturado Then
                    .Item("83").Total = .Item("83").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try
    End Function
    Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84").Capturado Then
                    .Item("84").Total = .Item("84").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function
    Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84A").Capturado Then
                    .Item("84A").Total = .Item("84A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try
    End Function
    Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Capturado Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function
    Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("73").Capturado Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Charges concept "77" for unworked hours from values captured for that entry: Cap1 is a
    ''' number of hours priced at one eighth of the daily wage, and a nonzero Cap2 is a ready amount
    ''' that replaces the hour-based result.
    ''' </summary>
    Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Resetting first means an entry that is not captured, or has both Cap1 and
                    ' Cap2 at zero, ends with Total 0 rather than a value left from an earlier
                    ' call.
                    mCONCEPTOS.Item("77").Total = 0
                    If mCONCEPTOS.Item("77").Capturado Then
                        If mCONCEPTOS.Item("77").Cap1 <> 0 Then
                            ' Example: SueldoDiario 400 and Cap1 3 hours give (400 / 8) * 3 = 150.
                            mCONCEPTOS.Item("77").Total = (.SueldoDiario / 8) * mCONCEPTOS.Item("77").Cap1
                        End If
                        ' Checked after Cap1, so when both are set, Cap2 is the value that
                        ' remains; with Cap1 3 and Cap2 200 the Total is 200.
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
    Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("85").Capturado Then
                    .Item("85").Total = .Item("85").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function
    Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("86").Capturado Then
                    .Item("86").Total = .Item("86").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function
    Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("87").Capturado Then
                    .Item("87").Total = .Item("87").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try
    End Function

    Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("90").Capturado Then
                    .Item("90").Total = .Item("90").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function
    Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("91").Capturado Then
                    .Item("91").Total = .Item("91").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept "99" from the stored overdraft for this worker and period, ignoring Capturado,
    ''' so any captured Cap1 is replaced on every call.
    ''' </summary>
    Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' The lookup key is the trimmed worker key plus the period's
                        ' SecuenciaActual and Clave; Total then mirrors the fetched Cap1.
                        mCONCEPTOS.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)

                        mCONCEPTOS.Item("99").Total = mCONCEPTOS.Item("99").Cap1
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For cash payments only, rounds the net total TOTA to whole units and books the cut-off
    ''' fraction as concept REDO, which is also added to the deductions total DEDU. TOTA and DEDU
    ''' must be final before this runs.
    ''' </summary>
    Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The payment type is trimmed and upper-cased, so "efectivo " also matches; any
                ' other payment type leaves all three totals untouched.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with no mode uses round-half-to-even, so 1234.50 becomes 1234 and
                    ' 1235.50 becomes 1236.
                    Dim _TRUNCADO As Double = Math.Round(.Item("TOTA").Total, 0)
                    ' The remainder can be negative: TOTA 1234.56 rounds to 1235, leaving 1234.56
                    ' - 1235 = -0.44, which is then rounded to two places to drop floating-point
                    ' noise.
                    Dim _RESTO As Double = .Item("TOTA").Total - _TRUNCADO
                    _RESTO = Math.Round(_RESTO, 2)
                    .Item("REDO").Total = _RESTO
                    .Item("TOTA").Total = _TRUNCADO
                    ' Adding REDO to DEDU keeps the deductions in step with the new TOTA; with the
                    ' example above DEDU drops by 0.44 while TOTA rises by 0.44.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Aguinaldo days come only from capture here; with no capture the entry keeps its earlier
    ''' Total.
    ''' </summary>
    Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DAGU").Capturado Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DPTU").Capturado Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts unjustified absence days (concept DIASF) for the worker. A captured value wins.
    ''' Otherwise the count is computed only when gPARAMS02.PagoVigencia is "NO"; for any other
    ''' setting the entry is left as it was.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' mPERIODO is the innermost With, so the dotted date members below
                    ' (FechaCorteInicial, FechaInicial and so on) are read from the period, not
                    ' from the worker.
                    With mPERIODO
                        Dim _total As Integer = 0
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim _condicion As String
                                Dim _FechaIni As Date
                                Dim _FechaFin As Date
                                'obtencion de la fecha de corte
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    _FechaIni = .FechaCorteInicial
                                    _FechaFin = .FechaCorteFinal
                                Else
                                    _FechaIni = .FechaInicial
                                    _FechaFin = .FechaFinal
                                End If

                                'si hubo cambio en medio del periodo, se toma el ausentismo a partir del cambio
                                If mTRABAJADOR.FechaUltimoMov >= _FechaIni And mTRABAJADOR.FechaUltimoMov <= _FechaFin Then
                                    _FechaIni = mTRABAJADOR.FechaUltimoMov
                                End If

                                'obtenemso la cindicion para sacar los faltas automaticas (FECHA 194 EN EL RANGO)

                                _condicion = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " &
                                "(fha194>='" & Format(_FechaIni, "dd/MM/yyyy") & "' and " &
                                "fha194<='" & Format(_FechaFin, "dd/MM/yyyy") & "') and " &
                                "(tipo ='F')"
                                ' The filter matches this worker's rows of type 'F' whose fha194
                                ' date lies in the range; the dates are written into the filter
                                ' text as dd/MM/yyyy.
                                Dim _dr As DataRow() = gdtFALTAS.Select(_condicion)
                                ' Each matching row counts as one day, so two rows on the same
                                ' date count twice.
                                _total = _dr.Length
                                'Para el caso de Operadores no se restan mas de 6 dias por que se toman un solo dia seguido por cada falta
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And _total > 6 Then
                                    _total = 6
                                End If

                                ' Writing the count into Cap1 as well as Total keeps both fields
                                ' equal for code that reads Cap1, although Capturado stays unset,
                                ' so the next call recomputes it.
                                mCONCEPTOS.Item("DIASF").Cap1 = _total
                                mCONCEPTOS.Item("DIASF").Total = _total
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
    ''' Counts paternity leave days (concept DPXP) the same way as absences, but from
    ''' gdtAUSENTISMOSc with type 'PP'. Unlike the absence and incapacity counts, it does not depend
    ''' on PagoVigencia and has no cap.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim _total As Integer = 0
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            Dim _condicion As String
                            Dim _FechaIni As Date
                            Dim _FechaFin As Date
                            'obtencion de la fecha de corte
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                _FechaIni = .FechaCorteInicial
                                _FechaFin = .FechaCorteFinal
                            Else
                                _FechaIni = .FechaInicial
                                _FechaFin = .FechaFinal
                            End If

                            'si hubo cambio en medio del periodo, se toma el ausentismo a partir del cambio
                            If mTRABAJADOR.FechaUltimoMov >= _FechaIni And mTRABAJADOR.FechaUltimoMov <= _FechaFin Then
                                _FechaIni = mTRABAJADOR.FechaUltimoMov
                            End If

                            'obtenemso la cindicion para sacar los faltas automaticas (FECHA 194 EN EL RANGO)

                            _condicion = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " &
                            "(fha194>='" & Format(_FechaIni, "dd/MM/yyyy") & "' and " &
                            "fha194<='" & Format(_FechaFin, "dd/MM/yyyy") & "') and " &
                            "(tipo ='PP')"
                            ' Every row of type 'PP' for the worker inside the range adds one day;
                            ' no rows gives 0, which still overwrites Cap1 and Total.
                            Dim _dr As DataRow() = gdtAUSENTISMOSc.Select(_condicion)
                            _total = _dr.Length
                            mCONCEPTOS.Item("DPXP").Cap1 = _total
                            mCONCEPTOS.Item("DPXP").Total = _total
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts general-illness incapacity days (concept DINCAP) from gdtINCAPACIDADES rows of type
    ''' 'I' and classification 'E', with the same capture rule, PagoVigencia condition and
    ''' last-movement start as the absence count.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim _total As Integer = 0
                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim _condicion As String
                                Dim _FechaIni As Date
                                Dim _FechaFin As Date
                                'obtencion de la fecha de corte
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    _FechaIni = .FechaCorteInicial
                                    _FechaFin = .FechaCorteFinal
                                Else
                                    _FechaIni = .FechaInicial
                                    _FechaFin = .FechaFinal
                                End If

                                'si hubo cambio en medio del periodo, se toma el ausentismo a partir del cambio
                                If mTRABAJADOR.FechaUltimoMov >= _FechaIni And mTRABAJADOR.FechaUltimoMov <= _FechaFin Then
                                    _FechaIni = mTRABAJADOR.FechaUltimoMov
                                End If

                                'obtenemso la cindicion para sacar las incapacidades automaticas de enfermedad general (FECHA 201 EN EL RANGO)

                                _condicion = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and " &
                                "(FECHA>='" & Format(_FechaIni, "dd/MM/yyyy") & "' and " &
                                "FECHA<='" & Format(_FechaFin, "dd/MM/yyyy") & "') and " &
                                "(tipo ='I') and (clasificacion = 'E')"
                                ' This table is filtered on CLAVE_TRABAJADOR and FECHA, not on the
                                ' column names used for absences.
                                Dim _dr As DataRow() = gdtINCAPACIDADES.Select(_condicion)
                                _total = _dr.Length
                                'Si el trabajador no es "quincenal staff" la cifra maxima no debe pasar de 6 dias
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And _total > 6 Then
                                    _total = 6
                                End If
                                'Si el trabajador es "quincenal confianza" la cifra mxima no puede pasar de 15 dias
                                If Mid(.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                                    If _total > 15 Then
                                        _total = 15
                                    End If
                                End If

                                ' As with the absence count, the final day count goes into both
                                ' Cap1 and Total without marking the entry as captured.
                                mCONCEPTOS.Item("DINCAP").Cap1 = _total
                                mCONCEPTOS.Item("DINCAP").Total = _total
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
    ''' Counts maternity incapacity days (concept DIASM) with the same steps, date range and caps as
    ''' the general-illness count; the only difference is the classification 'M' in the filter.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim _total As Integer = 0
                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim _condicion As String
                                Dim _FechaIni As Date
                                Dim _FechaFin As Date
                                'obtencion de la fecha de corte
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    _FechaIni = .FechaCorteInicial
                                    _FechaFin = .FechaCorteFinal
                                Else
                                    _FechaIni = .FechaInicial
                                    _FechaFin = .FechaFinal
                                End If

                                'si hubo cambio en medio del periodo, se toma el ausentismo a partir del cambio
                                If mTRABAJADOR.FechaUltimoMov >= _FechaIni And mTRABAJADOR.FechaUltimoMov <= _FechaFin Then
                                    _FechaIni = mTRABAJADOR.FechaUltimoMov
                                End If

                                'obtenemso la cindicion para sacar las incapacidades automaticas de maternidad (FECHA 201 EN EL RANGO)

                                _condicion = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and " &
                                "(FECHA>='" & Format(_FechaIni, "dd/MM/yyyy") & "' and " &
                                "FECHA<='" & Format(_FechaFin, "dd/MM/yyyy") & "') and " &
                                "(tipo ='I') and (clasificacion = 'M')"
                                ' Maternity rows come from the same gdtINCAPACIDADES table, so one
                                ' table supplies both DINCAP and DIASM, split only by
                                ' classification.
                                Dim _dr As DataRow() = gdtINCAPACIDADES.Select(_condicion)
                                _total = _dr.Length
                                'Si el trabajador no es "quincenal staff" la cifra maxima no debe pasar de 6 dias
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And _total > 6 Then
                                    _total = 6
                                End If
                                'Si el trabajador es "quincenal confianza" la cifra mxima no puede pasar de 15 dias
                                If Mid(.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                                    If _total > 15 Then
                                        _total = 15
                                    End If
                                End If

                                ' With the caps above, 20 maternity rows give 6 for an "S" period,
                                ' 15 for a "Q" period with factor "C" and PagoConfianza on, and 20
                                ' otherwise.
                                mCONCEPTOS.Item("DIASM").Cap1 = _total
                                mCONCEPTOS.Item("DIASM").Total = _total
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
