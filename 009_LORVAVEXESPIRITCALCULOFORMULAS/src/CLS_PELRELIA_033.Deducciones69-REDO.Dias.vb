' Computes payroll concepts, mostly deductions and day counts, for one worker and one period by
' reading and writing entries of the shared concept collection, keyed by concept code. Each
' function takes the worker, the period and the collection and returns Nothing, so its only output
' is the Total, and sometimes the Cap1, it stores on a concept. Most concepts pass a captured
' amount through. A few derive a value from the worker's daily salary, other concepts' Totals, the
' global parameters in gPARAMS02 or the global absence tables. Callers must run
' d_77_CUOTA_SINDICAL_MUSICOS_ after DNOM is filled and d_REDO_REDONDEO_ after TOTA and DEDU; both
' d_77 functions write concept 77, so whichever runs later sets its Total. Every function catches
' its own exceptions and shows them in a message box instead of passing them up.
Imports CARGA_INFORMACION
Imports LORVAVEX.ESPIRIT.CALCULO.MODELOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_PELRELIA_033 : Implements I_FORMULARIO


    ''' <summary>
    ''' Musicians' union dues under concept 77: a captured Cap1 wins. Otherwise only workers whose
    ''' type begins with SM are charged, at 5% of daily salary times the DNOM total, or a fixed
    ''' amount for company 004. Example: a daily salary of 400 and a DNOM of 7 give 400 * 0.05 * 7 =
    ''' 140. For other companies or worker types the Total is left as it already was, not reset to
    ''' zero.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim cc = mCONCEPTOS
            Dim t = mTRABAJADOR
            If cc("77").Capturado Then
                cc("77").Total = cc("77").Cap1
            Else
                ' Mid takes at most the first two characters, so a one-letter type simply fails
                ' the comparison rather than raising an error.
                If Mid(t.TipoTrabajador.Trim, 1, 2) = "SM" Then
                    ' Company keys are compared after Trim, so keys padded with spaces still
                    ' match.
                    If t.ClaveCompania.Trim = "001" Or
                    t.ClaveCompania.Trim = "002" Then
                        cc("77").Total = t.SueldoDiario * 0.05 * cc("DNOM").Total
                    End If
                    'INCLUSION DE REGLA PARA COMPAÑIA 004
                    If t.ClaveCompania.Trim = "004" Then
                        cc("77").Total = 284 'Numero fijo para compañía 004
                    End If

                End If

            End If


        Catch ex As Exception
            ' Any error, for example a null worker field, is only shown to the user, and no
            ' exception reaches the caller.
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 78 has no formula. A captured amount becomes the Total, and when nothing was
    ''' captured the Total keeps the value the collection already holds. The other pass-through
    ''' concepts below follow this same pattern, each under its own key.
    ''' </summary>
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim cc = mCONCEPTOS

            If cc("78").Capturado Then
                cc("78").Total = cc("78").Cap1
            End If


        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try
    End Function


    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim cc = mCONCEPTOS

            If cc("78A").Capturado Then
                cc("78A").Total = cc("78A").Cap1
            End If


        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try
    End Function
    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim cc = mCONCEPTOS

            If cc("79").Capturado Then
                cc("79").Total = cc("79").Cap1
            End If


        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try
    End Function
    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim cc = mCONCEPTOS

            If cc("80").Capturado Then
                cc("80").Total = cc("80").Cap1
            End If


        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try
    End Function
    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim cc = mCONCEPTOS

            If cc("81").Capturado Then
                cc("81").Total = cc("81").Cap1
            End If


        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim cc = mCONCEPTOS

            If cc("82").Capturado Then
                cc("82").Total = cc("82").Cap1
            End If


        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try
    End Function
    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim cc = mCONCEPTOS

            If cc("83").Capturado Then
                cc("83").Total = cc("83").Cap1
            End If


        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try
    End Function
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim cc = mCONCEPTOS

            If cc("84").Capturado Then
                cc("84").Total = cc("84").Cap1
            End If


        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Key 84A is a concept separate from 84, with its own captured amount and Total.
    ''' </summary>
    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim cc = mCONCEPTOS

            If cc("84A").Capturado Then
                cc("84A").Total = cc("84A").Cap1
            End If


        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try
    End Function
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim cc = mCONCEPTOS

            If cc("69").Capturado Then
                cc("69").Total = cc("69").Cap1
            End If


        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim cc = mCONCEPTOS

            If cc("73").Capturado Then
                cc("73").Total = cc("73").Cap1
            End If


        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unworked hours under concept 77. The Total is reset to 0 first, so an uncaptured concept
    ''' ends at zero here even if another formula had set it earlier.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim cc = mCONCEPTOS
            Dim t = mTRABAJADOR
            cc("77").Total = 0
            If cc("77").Capturado Then


                ' Cap1 is a number of hours priced at one eighth of the daily salary; for example,
                ' 400 daily and 3 hours give 400 / 8 * 3 = 150.
                If cc("77").Cap1 <> 0 Then
                    cc("77").Total = t.SueldoDiario / 8 * cc("77").Cap1
                End If

                ' A non-zero Cap2 is a direct amount and replaces the hour-based value, because it
                ' is applied second.
                If cc("77").Cap2 <> 0 Then
                    cc("77").Total = cc("77").Cap2
                End If


            End If


        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim cc = mCONCEPTOS

            If cc("85").Capturado Then
                cc("85").Total = cc("85").Cap1
            End If


        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim cc = mCONCEPTOS

            If cc("86").Capturado Then
                cc("86").Total = cc("86").Cap1
            End If


        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function
    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim cc = mCONCEPTOS

            If cc("87").Capturado Then
                cc("87").Total = cc("87").Cap1
            End If


        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try
    End Function
    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim cc = mCONCEPTOS

            If cc("90").Capturado Then
                cc("90").Total = cc("90").Cap1
            End If


        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 91 passes its captured amount through just like 90, under its own key.
    ''' </summary>
    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim cc = mCONCEPTOS

            If cc("91").Capturado Then
                cc("91").Total = cc("91").Cap1
            End If


        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Overdraft, concept 99, ignores the captured flag. Cap1 is refetched through
    ''' CLS_CONCEPTO.GetSobreGiro for the worker key, the period's current sequence and the period
    ''' key, then copied to Total.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim cc = mCONCEPTOS
            Dim t = mTRABAJADOR
            Dim p = mPERIODO

            cc("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(t.Clave.Trim, p.SecuenciaActual, p.Clave)
            cc("99").Total = cc("99").Cap1

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim cc = mCONCEPTOS
            ' Only workers paid in cash, compared without regard to case or surrounding spaces,
            ' are rounded; for all others TOTA, REDO and DEDU stay untouched.
            If UCase(mTRABAJADOR.TipoPago.Trim) <> "EFECTIVO" Then Exit Function
            ' Math.Round to 0 decimals uses banker's rounding, so a total ending exactly in .50
            ' goes to the even whole number: 1234.50 becomes 1234 and 1235.50 becomes 1236.
            Dim ProntoPagoSinRedondeo As Double = Math.Round(cc("TOTA").Total, 0)
            Dim REDONDEO As Double = cc("TOTA").Total - ProntoPagoSinRedondeo
            ' The difference is rounded to cents to drop floating-point residue from the
            ' subtraction. Example: a TOTA of 1234.56 rounds to 1235, giving a REDO of -0.44; a
            ' TOTA of 1234.40 gives 1234 and a REDO of 0.40.
            REDONDEO = Math.Round(REDONDEO, 2)

            cc("REDO").Total = REDONDEO
            cc("TOTA").Total = ProntoPagoSinRedondeo

            ' REDO is added to DEDU, so deductions grow by the cents rounded away, or shrink when
            ' TOTA was rounded up. DEDU must already hold its computed value before this call.
            cc("DEDU").Total += cc("REDO").Total

        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Aguinaldo days have no formula here; only a captured Cap1 sets the Total.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim cc = mCONCEPTOS

            If cc("DAGU").Capturado Then
                cc("DAGU").Total = cc("DAGU").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' PTU days follow the same captured-only rule, and an uncaptured concept keeps its prior
    ''' Total.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim cc = mCONCEPTOS

            If cc("DPTU").Capturado Then
                cc("DPTU").Total = cc("DPTU").Cap1
            End If


        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' AUSENTISMOS
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Unjustified absence days: a captured Cap1 wins. Otherwise, and only when
        ' gPARAMS02.PagoVigencia is NO, days are counted from the gdtFALTAS rows of type F inside
        ' a date window. With any other PagoVigencia value nothing is written. The method is
        ' Overridable, so a derived class can replace the counting.
        Try

            Dim t = mTRABAJADOR
            Dim cc = mCONCEPTOS
            Dim p = mPERIODO

            Dim dias As Integer = 0
            If cc("DIASF").Capturado Then
                cc("DIASF").Total = cc("DIASF").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim filtro As String
                    Dim _fecha_inicial As Date
                    Dim _fecha_final As Date

                    ' A TipoCorteAusentismo of A picks the period's cutoff dates; any other value
                    ' uses the period's own start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        _fecha_inicial = p.FechaCorteInicial
                        _fecha_final = p.FechaCorteFinal
                    Else
                        _fecha_inicial = p.FechaInicial
                        _fecha_final = p.FechaFinal
                    End If

                    ' If the worker's last movement date falls inside the window, both ends
                    ' inclusive, counting starts from that date, so absences recorded before it
                    ' are dropped. Example: a window from day 1 to day 15 with a last movement on
                    ' day 10 counts only days 10 to 15.
                    If t.FechaUltimoMov >= _fecha_inicial And t.FechaUltimoMov <= _fecha_final Then
                        _fecha_inicial = t.FechaUltimoMov
                    End If

                    ' The filter is a DataTable.Select expression. Single quotes in the worker key
                    ' are doubled so they stay inside the string literal, and dates are written as
                    ' dd/MM/yyyy text.
                    filtro = "(cve146='" & t.Clave.Trim.Replace("'", "''") & "') and " & _
                            "(fha194>='" & Format(_fecha_inicial, "dd/MM/yyyy") & "' and " & _
                            "fha194<='" & Format(_fecha_final, "dd/MM/yyyy") & "') and (tipo ='F')"

                    ' Each matching row counts as one day, so two rows for the same date count as
                    ' two days.
                    dias = gdtFALTAS.Select(filtro).Length
                    'REGLA 20250130 SE REVIERTE A COMPAÑIA UNICA
                    If t.ClaveTipoNomina.Trim = "1" And dias > 6 Then dias = 6
                    ' After the cap of 6 days for payroll type 1 (8 rows become 6, for example),
                    ' the count is stored in Cap1 as well as in Total.
                    cc("DIASF").Cap1 = dias
                    cc("DIASF").Total = dias


                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Paternity leave days. Unlike the absence and disability counts, this one runs whatever
    ''' PagoVigencia holds and applies no cap. It counts the rows of type PP in gdtAUSENTISMOSc
    ''' using the same window rules as c_DIASF_DiasFaltaInjustificada.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim t = mTRABAJADOR
            Dim cc = mCONCEPTOS
            Dim p = mPERIODO

            Dim dias As Integer = 0
            If cc("DPXP").Capturado Then
                cc("DPXP").Total = cc("DPXP").Cap1
            Else

                Dim filtro As String
                Dim _fecha_inicial As Date
                Dim _fecha_final As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    _fecha_inicial = p.FechaCorteInicial
                    _fecha_final = p.FechaCorteFinal
                Else
                    _fecha_inicial = p.FechaInicial
                    _fecha_final = p.FechaFinal
                End If

                If t.FechaUltimoMov >= _fecha_inicial And t.FechaUltimoMov <= _fecha_final Then
                    _fecha_inicial = t.FechaUltimoMov
                End If

                filtro = "(cve146='" & t.Clave.Trim.Replace("'", "''") & "') and " & _
                        "(fha194>='" & Format(_fecha_inicial, "dd/MM/yyyy") & "' and " & _
                        "fha194<='" & Format(_fecha_final, "dd/MM/yyyy") & "') and (tipo ='PP')"

                dias = gdtAUSENTISMOSc.Select(filtro).Length
                cc("DPXP").Cap1 = dias
                cc("DPXP").Total = dias

            End If


        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim t = mTRABAJADOR
            Dim cc = mCONCEPTOS
            Dim p = mPERIODO

            Dim dias As Integer = 0
            If cc("DINCAP").Capturado Then
                cc("DINCAP").Total = cc("DINCAP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim filtro As String
                    Dim _fecha_inicial As Date
                    Dim _fecha_final As Date

                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        _fecha_inicial = p.FechaCorteInicial
                        _fecha_final = p.FechaCorteFinal
                    Else
                        _fecha_inicial = p.FechaInicial
                        _fecha_final = p.FechaFinal
                    End If

                    If t.FechaUltimoMov >= _fecha_inicial And t.FechaUltimoMov <= _fecha_final Then
                        _fecha_inicial = t.FechaUltimoMov
                    End If

                    filtro = "(CLAVE_TRABAJADOR='" & t.Clave.Trim.Replace("'", "''") & "') and " & _
                            "(FECHA>='" & Format(_fecha_inicial, "dd/MM/yyyy") & "' and " & _
                            "FECHA<='" & Format(_fecha_final, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"

                    dias = gdtINCAPACIDADES.Select(filtro).Length
                    'REGLA 20250130 SE REVIERTE A COMPAÑIA UNICA
                    If Mid(p.Categoria, 1, 1) = "S" And dias > 6 Then dias = 6
                    ' Caps depend on the period category. A category starting with S limits the
                    ' count to 6. One starting with Q limits it to 15, but only when the worker's
                    ' CategoriaFactor is C and PagoConfianza is set. Example: 20 rows in a Q
                    ' period become 15 for a C worker, and stay 20 for any other factor.
                    If Mid(p.Categoria, 1, 1) = "Q" And t.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And dias > 15 Then dias = 15
                    cc("DINCAP").Cap1 = dias
                    cc("DINCAP").Total = dias


                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Maternity disability days: the same flow as c_DINCAP_DiasIncapacidadEG, but counting
    ''' classification M.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim t = mTRABAJADOR
            Dim cc = mCONCEPTOS
            Dim p = mPERIODO

            Dim dias As Integer = 0
            If cc("DIASM").Capturado Then
                cc("DIASM").Total = cc("DIASM").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim filtro As String
                    Dim _fecha_inicial As Date
                    Dim _fecha_final As Date

                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        _fecha_inicial = p.FechaCorteInicial
                        _fecha_final = p.FechaCorteFinal
                    Else
                        _fecha_inicial = p.FechaInicial
                        _fecha_final = p.FechaFinal
                    End If

                    If t.FechaUltimoMov >= _fecha_inicial And t.FechaUltimoMov <= _fecha_final Then
                        _fecha_inicial = t.FechaUltimoMov
                    End If

                    filtro = "(CLAVE_TRABAJADOR='" & t.Clave.Trim.Replace("'", "''") & "') and " & _
                            "(FECHA>='" & Format(_fecha_inicial, "dd/MM/yyyy") & "' and " & _
                            "FECHA<='" & Format(_fecha_final, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"

                    dias = gdtINCAPACIDADES.Select(filtro).Length
                    'REGLA 20250130 SE REVIERTE A COMPAÑIA UNICA
                    If Mid(p.Categoria, 1, 1) = "S" And dias > 6 Then dias = 6
                    ' Here the Q-category cap of 15 does not check CategoriaFactor, so it applies
                    ' to every worker once PagoConfianza is set.
                    If Mid(p.Categoria, 1, 1) = "Q" And gPARAMS02.PagoConfianza And dias > 15 Then dias = 15
                    cc("DIASM").Cap1 = dias
                    cc("DIASM").Total = dias


                End If
            End If

        Catch ex As Exception
            ' As elsewhere, an error skips the remaining steps, so Cap1 and Total keep whatever
            ' they held before the failure.
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function



End Class
