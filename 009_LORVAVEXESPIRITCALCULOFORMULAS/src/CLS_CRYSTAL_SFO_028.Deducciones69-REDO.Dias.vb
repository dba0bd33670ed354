' Computes payroll concept values for one worker and one period, writing results into entries of a
' concept collection looked up by code such as "77", "TOTA" or "DINCAP". Most methods only copy a
' captured value (Cap1) into Total when the entry is flagged Capturado. The others derive Total
' from worker data, from an external lookup, or from counts of rows in global DataTables filtered
' by worker and date window. The functions declare no return type and never return a value, so
' callers must read results from the collection entries. Several methods read totals that other
' concepts must already hold, so calling order matters.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_CRYSTAL_SFO_028
    Implements I_FORMULARIO


    ''' <summary>
    ''' A captured value always wins. Otherwise only workers whose trimmed TipoTrabajador begins
    ''' with "SM" get a value, and the amount depends on ClaveCompania. Companies "001" and "002"
    ''' get SueldoDiario times 0.05 times the DNOM total, so 400 daily with DNOM 15 gives
    ''' 400*0.05*15 = 300. Company "004" gets a flat 284. Any other company, or a non-SM worker,
    ''' leaves Total as it was. DNOM must therefore already be computed.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(mTRABAJADOR As CLS_TRABAJADORc,
        mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Dotted members below resolve to the innermost With, the worker, which is why
                ' concept entries are named through mCONCEPTOS explicitly.
                With mTRABAJADOR
                    If mCONCEPTOS.Item("77").Capturado Then
                        mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1
                    Else
                        If Mid(.TipoTrabajador.Trim, 1, 2) = "SM" Then
                            If .ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Then
                                mCONCEPTOS.Item("77").Total = .SueldoDiario * 0.05 * mCONCEPTOS("DNOM").Total
                            End If
                            If .ClaveCompania.Trim = "004" Then
                                mCONCEPTOS.Item("77").Total = 284
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            ' Any exception is reported with the method name and swallowed, so the caller returns
            ' normally and the entry keeps whatever was assigned before the failure.
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only rule: Total becomes Cap1 when Capturado is set; otherwise Total is not touched
    ''' at all, so an earlier value stays in place.
    ''' </summary>
    Public Function d_78_ESTACIONAMIENTO_(mTRABAJADOR As CLS_TRABAJADORc,
        mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    ''' <summary>
    ''' Same capture-only rule for "78A"; there is no computed fallback.
    ''' </summary>
    Public Function d_78A_PAGO_BOLETOS_AVION_(mTRABAJADOR As CLS_TRABAJADORc,
        mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_79_AGUINALDO_SINDICATO_(mTRABAJADOR As CLS_TRABAJADORc,
        mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_80_AYUDA_PRO_FAMILIAR_(mTRABAJADOR As CLS_TRABAJADORc,
        mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' <summary>
    ''' Capture-only; an uncaptured entry keeps its prior Total rather than being reset to zero.
    ''' </summary>
    Public Function d_81_MULTA_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc,
        mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    Public Function d_82_GASTOS_MEDICOS_MENORES_(mTRABAJADOR As CLS_TRABAJADORc,
       mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_83_GASTOS_MEDICOS_MAYORES_(mTRABAJADOR As CLS_TRABAJADORc,
        mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_84_DUPLICADO_GAFETE_(mTRABAJADOR As CLS_TRABAJADORc,
        mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_84A_LITE_SUPPORT_(mTRABAJADOR As CLS_TRABAJADORc,
        mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    ''' <summary>
    ''' Capture-only for "69", same shape as the surrounding deduction methods.
    ''' </summary>
    Public Function d_69_NotasConsumo_(mTRABAJADOR As CLS_TRABAJADORc,
        mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    Public Function d_73_CuotaEMME_(mTRABAJADOR As CLS_TRABAJADORc,
        mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Writes the same "77" entry as d_77_CUOTA_SINDICAL_MUSICOS_, so whichever of the two runs
    ''' later decides its Total. Total is reset to 0 first, so an uncaptured entry ends at 0 here.
    ''' Cap1 is charged at one eighth of SueldoDiario per unit: 400 daily with Cap1 3 gives 400/8*3
    ''' = 150. A nonzero Cap2 is assigned afterwards and replaces that result, so Cap1 3 with Cap2
    ''' 200 yields 200.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(mTRABAJADOR As CLS_TRABAJADORc,
        mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    mCONCEPTOS.Item("77").Total = 0
                    If mCONCEPTOS.Item("77").Capturado Then
                        If mCONCEPTOS.Item("77").Cap1 <> 0 Then
                            mCONCEPTOS.Item("77").Total = .SueldoDiario / 8 * mCONCEPTOS.Item("77").Cap1
                        End If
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
    Public Function d_85_ReposicionTarjetaVales_(mTRABAJADOR As CLS_TRABAJADORc,
        mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    Public Function d_86_ReposicionTarjetaNomina_(mTRABAJADOR As CLS_TRABAJADORc,
        mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_87_FONDO_FIJO_(mTRABAJADOR As CLS_TRABAJADORc,
       mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    ''' <summary>
    ''' Capture-only for "90"; d_91 below follows the same pattern on its own key.
    ''' </summary>
    Public Function d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR As CLS_TRABAJADORc,
      mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_91_DESC_ANTICIPO_NOMINA_(mTRABAJADOR As CLS_TRABAJADORc,
      mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Ignores Capturado: Cap1 is always overwritten from CLS_CONCEPTO.GetSobreGiro, keyed by the
    ''' trimmed worker key and the period's SecuenciaActual and Clave. Cap1 then becomes Total, so
    ''' any manually captured amount is lost.
    ''' </summary>
    Public Function d_99_SobreGiro_(mTRABAJADOR As CLS_TRABAJADORc,
      mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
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
    ''' Applies only to workers whose trimmed TipoPago, compared case-insensitively, is "EFECTIVO";
    ''' for others REDO keeps its prior Total. TOTA and DEDU must be final before this runs, because
    ''' it rewrites TOTA and adds the rounding difference to DEDU.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(mTRABAJADOR As CLS_TRABAJADORc,
        mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'VERIFICAMOS QUE SEA TIPO DE PAGO EFECTIVO
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with zero digits uses .NET's default banker's rounding, so 1234.5
                    ' becomes 1234 while 1235.5 becomes 1236.
                    Dim dblENTERO As Double = Math.Round(.Item("TOTA").Total, 0)
                    ' The difference can be negative. For 1234.56 the whole part is 1235 and the
                    ' difference is -0.44, so REDO is -0.44 and DEDU drops by 0.44. For 1234.40
                    ' REDO is 0.40 and DEDU rises by 0.40.
                    Dim dblDecimales As Double = .Item("TOTA").Total - dblENTERO
                    ' Rounding to two places strips the floating-point residue that the
                    ' subtraction leaves behind.
                    dblDecimales = Math.Round(dblDecimales, 2)
                    .Item("REDO").Total = dblDecimales
                    .Item("TOTA").Total = dblENTERO
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only; the DAGU day count is never derived here.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    ''' <summary>
    ''' Capture-only for DPTU, like DAGU above.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' A captured value wins. Otherwise a count is computed only when gPARAMS02.PagoVigencia is
    ''' "NO"; with any other setting nothing is written. The count is the number of "F" rows in
    ''' gdtFALTAS for this worker inside the period window. It is written to both Cap1 and Total, so
    ''' later readers of Cap1 see it.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mREGISTROS As Integer = 0
                        Dim mSTRING As String
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim mFE01 As Date
                                Dim mFE02 As Date

                                ' TipoCorteAusentismo "A" selects the period's cut-off dates; any
                                ' other value uses the period's own start and end dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    mFE01 = mPERIODO.FechaCorteInicial
                                    mFE02 = mPERIODO.FechaCorteFinal
                                Else
                                    mFE01 = mPERIODO.FechaInicial
                                    mFE02 = mPERIODO.FechaFinal
                                End If

                                ' When the worker's last movement falls inside the window,
                                ' counting starts at that date. With a window of 01/03 to 15/03
                                ' and a movement on 05/03, only rows dated 05/03 through 15/03
                                ' count. Both bounds are inclusive.
                                If mTRABAJADOR.FechaUltimoMov >= mFE01 And mTRABAJADOR.FechaUltimoMov <= mFE02 Then
                                    mFE01 = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' This builds a DataTable.Select filter expression. Doubling
                                ' single quotes keeps a key that contains an apostrophe inside its
                                ' quoted literal. Dates are written as dd/MM/yyyy text.
                                mSTRING = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mFE01, "dd/MM/yyyy") & "' and fha194<='" & Format(mFE02, "dd/MM/yyyy") & "') and (tipo ='F')"
                                ' Each matching row adds one to the count, so duplicate rows for
                                ' the same date are counted twice.
                                mREGISTROS = gdtFALTAS.Select(mSTRING).Length
                                'validacion para q no pague mas de 6 incapacidades cuando es semana reducida
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mREGISTROS > 6 Then mREGISTROS = 6

                                ' Because of the cap just above, a worker with ClaveTipoNomina "1"
                                ' and 8 matching rows is stored as 6.
                                mCONCEPTOS.Item("DIASF").Cap1 = mREGISTROS
                                mCONCEPTOS.Item("DIASF").Total = mREGISTROS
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
    ''' Unlike DIASF, this count is not gated by PagoVigencia; it runs whenever DPXP is not
    ''' captured. It uses the absence cut-off setting and counts "PP" rows in gdtAUSENTISMOSc with
    ''' no upper limit.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mREGISTROS As Integer = 0
                        Dim mSTRING As String
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else

                            Dim mFE01 As Date
                            Dim mFE02 As Date

                            ' Shares the TipoCorteAusentismo choice with DIASF, so both counts use
                            ' the same window for a given period.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFE01 = mPERIODO.FechaCorteInicial
                                mFE02 = mPERIODO.FechaCorteFinal
                            Else
                                mFE01 = mPERIODO.FechaInicial
                                mFE02 = mPERIODO.FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= mFE01 And mTRABAJADOR.FechaUltimoMov <= mFE02 Then
                                mFE01 = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Same column names and inclusive date bounds as the DIASF filter, but
                            ' applied to a different table and type code.
                            mSTRING = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mFE01, "dd/MM/yyyy") & "' and fha194<='" & Format(mFE02, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            mREGISTROS = gdtAUSENTISMOSc.Select(mSTRING).Length

                            mCONCEPTOS.Item("DPXP").Cap1 = mREGISTROS
                            mCONCEPTOS.Item("DPXP").Total = mREGISTROS

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows in gdtINCAPACIDADES of type "I" and classification "E" for the worker within the
    ''' window. It runs only when DINCAP is not captured and PagoVigencia is "NO". The window comes
    ''' from TipoCorteIncapacidades, not from the absence setting.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mREGISTROS As Integer = 0
                        Dim mSTRING As String
                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim mFE01 As Date
                                Dim mFE02 As Date

                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    mFE01 = mPERIODO.FechaCorteInicial
                                    mFE02 = mPERIODO.FechaCorteFinal
                                Else
                                    mFE01 = mPERIODO.FechaInicial
                                    mFE02 = mPERIODO.FechaFinal
                                End If


                                If mTRABAJADOR.FechaUltimoMov >= mFE01 And mTRABAJADOR.FechaUltimoMov <= mFE02 Then
                                    mFE01 = mTRABAJADOR.FechaUltimoMov
                                End If


                                ' This table uses CLAVE_TRABAJADOR and FECHA instead of the cve146
                                ' and fha194 columns used by the absence tables.
                                mSTRING = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(mFE01, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFE02, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"

                                ' The row count is taken before any cap is applied.
                                mREGISTROS = gdtINCAPACIDADES.Select(mSTRING).Length

                                'validacion para q no pague mas de 6 incapacidades cuando es semana reducida
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And mREGISTROS > 6 Then mREGISTROS = 6

                                ' Caps depend only on the first letter of the period Categoria.
                                ' "S" limits the count to 6. "Q" limits it to 15, but only when
                                ' the worker's CategoriaFactor is "C" and gPARAMS02.PagoConfianza
                                ' is true. For 18 rows this gives 6 or 15, and 18 for any other
                                ' category.
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                                    If mREGISTROS > 15 Then mREGISTROS = 15
                                End If

                                ' Cap1 is written alongside Total, which overwrites any earlier
                                ' Cap1 on this entry.
                                mCONCEPTOS.Item("DINCAP").Cap1 = mREGISTROS
                                mCONCEPTOS.Item("DINCAP").Total = mREGISTROS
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
    ''' Same flow, window and caps as DINCAP, but it counts classification "M" rows into DIASM, so
    ''' the two counts never overlap on a single row.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mREGISTROS As Integer = 0
                        Dim mSTRING As String
                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim mFE01 As Date
                                Dim mFE02 As Date

                                ' Uses the disability cut-off setting, like DINCAP, rather than
                                ' the absence setting used by DIASF and DPXP.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    mFE01 = mPERIODO.FechaCorteInicial
                                    mFE02 = mPERIODO.FechaCorteFinal
                                Else
                                    mFE01 = mPERIODO.FechaInicial
                                    mFE02 = mPERIODO.FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= mFE01 And mTRABAJADOR.FechaUltimoMov <= mFE02 Then
                                    mFE01 = mTRABAJADOR.FechaUltimoMov
                                End If

                                mSTRING = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(mFE01, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFE02, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                                mREGISTROS = gdtINCAPACIDADES.Select(mSTRING).Length

                                'validacion para q no pague mas de 6 incapacidades cuando es semana reducida
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And mREGISTROS > 6 Then mREGISTROS = 6

                                'incapacidades(c)
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                                    ' With 20 matching rows, a "Q" period for a "C" worker with
                                    ' PagoConfianza on stores 15. An "S" period would already have
                                    ' stored 6 through the line above.
                                    If mREGISTROS > 15 Then mREGISTROS = 15
                                End If

                                mCONCEPTOS.Item("DIASM").Cap1 = mREGISTROS
                                mCONCEPTOS.Item("DIASM").Total = mREGISTROS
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
