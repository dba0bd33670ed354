' Computes payroll deduction and day-count concepts for one worker in one period by writing Total,
' and sometimes Cap1, on entries of the concept collection, looked up by concept code. Most
' routines copy the captured amount Cap1 into Total when the entry is flagged Capturado, and
' otherwise leave Total as it was. A few routines derive the value from the worker's daily salary,
' type and company, or count matching rows in the global faltas, ausentismos and incapacidades
' tables over a date window chosen by gPARAMS02 settings. The rounding routine reads TOTA and DEDU
' and the union-dues routine reads DNOM, so those entries must already hold their values when
' these routines run. No routine assigns a return value; results reach the caller only through the
' collection, and each routine shows any exception in a message box prefixed with a routine name
' instead of rethrowing it.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_CRYSTAL_LORRITOR_505
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets the union dues for concept "77". A captured Cap1 always wins. Otherwise only workers
    ''' whose type starts with "SM" are charged. Companies "001" and "002" pay 5% of the daily
    ''' salary for each day in DNOM: a daily salary of 400 with DNOM at 15 gives 400 × 0.05 × 15 =
    ''' 300. Company "004" pays a flat 284. Any other company, or any other worker type, leaves
    ''' Total unchanged.
    ''' </summary>
    Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim TRA As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("77").Capturado Then
                    .Item("77").Total = .Item("77").Cap1
                Else
                    ' Mid takes at most the first two characters, so a type shorter than two
                    ' characters returns what exists and does not match "SM".
                    If Mid(TRA.TipoTrabajador.Trim, 1, 2) = "SM" Then
                        If TRA.ClaveCompania.Trim = "001" Or TRA.ClaveCompania.Trim = "002" Then
                            ' Reads DNOM's Total as it stands, so DNOM must be computed earlier in
                            ' the run for this to be the period's day count.
                            .Item("77").Total = (TRA.SueldoDiario * 0.05) * .Item("DNOM").Total
                        End If
                        If TRA.ClaveCompania.Trim = "004" Then
                            .Item("77").Total = 284
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The pass-through pattern repeated through the file: when the concept is captured, the
    ''' entered amount Cap1 becomes the Total. When it is not captured, no rule applies and Total
    ''' keeps whatever value the collection already held.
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
    ''' <summary>
    ''' Same captured-amount pass-through as the routines around it, applied to concept "78A".
    ''' </summary>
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
    ''' <summary>
    ''' Captured-only concept "81"; nothing is computed when the entry is not flagged Capturado.
    ''' </summary>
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
    ''' <summary>
    ''' Captured-only concept "84A", following the same copy of Cap1 into Total.
    ''' </summary>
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
    ''' Also writes concept "77", the same entry as the union-dues routine above, so if both run,
    ''' whichever runs later decides the Total.
    ''' </summary>
    Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim TRA As CLS_TRABAJADORc = mTRABAJADOR

                ' Total is cleared first, so an uncaptured concept, or a captured one with both
                ' Cap1 and Cap2 at zero, ends at 0 rather than keeping an earlier value.
                .Item("77").Total = 0
                If .Item("77").Capturado Then
                    ' Cap1 is a number of hours priced at the daily salary divided by 8. With a
                    ' daily salary of 480 and Cap1 = 3, the result is 60 × 3 = 180.
                    If .Item("77").Cap1 <> 0 Then .Item("77").Total = (TRA.SueldoDiario / 8) * .Item("77").Cap1      ' HORAS NORMALES
                    ' A non-zero Cap2 is taken as a direct amount and overrides the hours
                    ' calculation, because it is assigned after it. With Cap1 = 3 and Cap2 = 250,
                    ' Total is 250.
                    If .Item("77").Cap2 <> 0 Then .Item("77").Total = .Item("77").Cap2

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured-only concept "85", copying Cap1 into Total.
    ''' </summary>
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
    ''' <summary>
    ''' Captured-only concept "90"; the following routine applies the same pattern to concept "91".
    ''' </summary>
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
    Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim TRA As CLS_TRABAJADORc = mTRABAJADOR
                Dim PER As CLS_PERIODO = mPERIODO
                ' Runs whether or not the concept is captured. Cap1 is overwritten with the amount
                ' CLS_CONCEPTO.GetSobreGiro returns for the trimmed worker key, the period's
                ' current sequence and the period key, so any hand-entered Cap1 is replaced.
                .Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(TRA.Clave.Trim(), PER.SecuenciaActual, PER.Clave)
                .Item("99").Total = .Item("99").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies only to workers whose trimmed payment type equals "EFECTIVO", ignoring case. The net
    ''' total is rounded to a whole amount, and the removed fraction is booked as the REDO
    ''' deduction.
    ''' </summary>
    Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with 0 digits uses .NET's default round-half-to-even. So 1234.5
                    ' becomes 1234 and 1233.5 becomes 1234, and a remainder of exactly .5 can be
                    ' positive or negative.
                    Dim E As Double = Math.Round(.Item("TOTA").Total, 0)    ' entero
                    ' Worked example: a TOTA of 1234.56 rounds to E = 1235, so D = 1234.56 − 1235
                    ' ≈ −0.44. REDO becomes −0.44, TOTA becomes 1235, and DEDU falls by 0.44.
                    Dim D As Double = .Item("TOTA").Total - E
                    ' Rounding the difference to cents removes binary floating-point residue such
                    ' as −0.4399999 left by the subtraction.
                    D = Math.Round(D, 2)
                    .Item("REDO").Total = D
                    .Item("TOTA").Total = E
                    ' TOTA is already set to E here and is not recomputed from DEDU. On a second
                    ' call TOTA is whole, D is 0, and REDO is set to 0 with DEDU left unchanged.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    ' ****************************************************************
    ' CONCEPTOS DE DIAS
    ' ****************************************************************
    Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Captured-only day concept "DAGU": Cap1 is copied into Total when the entry is flagged
        ' Capturado, and is otherwise left as is.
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
    ''' Same captured-only handling for the day concept "DPTU".
    ''' </summary>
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
    ''' Counts unjustified absence days. A captured Cap1 is used as is. Otherwise the count is taken
    ''' from gdtFALTAS, but only when gPARAMS02.PagoVigencia is "NO". With any other setting,
    ''' neither Cap1 nor Total is written and both keep their previous values.
    ''' </summary>
    Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRA As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                Dim PER As CLS_PERIODO = mPERIODO
                Dim DIASF As Integer = 0
                If .Item("DIASF").Capturado Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim SELECT_CVE As String
                        Dim FI44, FF44 As Date
                        ' Setting "A" counts absences over the period's cut-off dates. Any other
                        ' value uses the period's own start and end dates.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            FI44 = PER.FechaCorteInicial
                            FF44 = PER.FechaCorteFinal
                        Else
                            FI44 = PER.FechaInicial
                            FF44 = PER.FechaFinal
                        End If
                        ' If the worker's last movement falls inside the window, counting starts
                        ' on that date. With a window of the 1st to the 15th and a last movement
                        ' on the 10th, only rows dated the 10th to the 15th are counted.
                        If TRA.FechaUltimoMov >= FI44 And TRA.FechaUltimoMov <= FF44 Then FI44 = TRA.FechaUltimoMov
                        ' DataTable.Select filter on the worker key, the inclusive date range and
                        ' tipo 'F'. Single quotes in the key are doubled so they stay inside the
                        ' string literal, and the dates are written as day/month/year text.
                        SELECT_CVE = "(cve146='" & TRA.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(FI44, "dd/MM/yyyy") & "' and fha194<='" & Format(FF44, "dd/MM/yyyy") & "') and (tipo ='F')"
                        ' Each matching row adds one to the count, so the result is the number of
                        ' rows found.
                        DIASF = gdtFALTAS.Select(SELECT_CVE).Length
                        'SI ES 15 AL MES NO DEBE TENER MAS DE 6 FALTAS AL MES
                        If TRA.ClaveTipoNomina.Trim = "1" And DIASF > 6 Then DIASF = 6

                        ' The count is stored in both Cap1 and Total, after being capped at 6 when
                        ' ClaveTipoNomina is "1"; for example, 8 rows become 6.
                        .Item("DIASF").Cap1 = DIASF
                        .Item("DIASF").Total = DIASF
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts paternity-leave days as rows with tipo 'PP' in gdtAUSENTISMOSc. Unlike the absence
    ''' and incapacity routines beside it, this count does not depend on PagoVigencia and has no
    ''' cap. It uses the same absence cut-off setting and the same last-movement start adjustment.
    ''' </summary>
    Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRA As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                Dim PER As CLS_PERIODO = mPERIODO
                Dim DPXP As Integer = 0
                If .Item("DPXP").Capturado Then
                    .Item("DPXP").Total = .Item("DPXP").Cap1
                Else
                    Dim SELECT_CVE As String
                    Dim FI44, FF44 As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FI44 = PER.FechaCorteInicial
                        FF44 = PER.FechaCorteFinal
                    Else
                        FI44 = PER.FechaInicial
                        FF44 = PER.FechaFinal
                    End If
                    ' Moves the window start to the last movement date when that date lies inside
                    ' the window, so earlier rows are excluded.
                    If TRA.FechaUltimoMov >= FI44 And TRA.FechaUltimoMov <= FF44 Then FI44 = TRA.FechaUltimoMov
                    SELECT_CVE = "(cve146='" & TRA.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(FI44, "dd/MM/yyyy") & "' and fha194<='" & Format(FF44, "dd/MM/yyyy") & "') and (tipo ='PP')"
                    DPXP = gdtAUSENTISMOSc.Select(SELECT_CVE).Length
                    .Item("DPXP").Cap1 = DPXP
                    .Item("DPXP").Total = DPXP
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts general-illness incapacity days: rows in gdtINCAPACIDADES with tipo 'I' and
    ''' clasificacion 'E'. The count is taken only when PagoVigencia is "NO". The window follows
    ''' TipoCorteIncapacidades rather than the absence cut-off setting.
    ''' </summary>
    Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRA As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                Dim PER As CLS_PERIODO = mPERIODO
                Dim DINCAP As Integer = 0
                If .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim SELECT_CVE As String
                        Dim FI44, FF44 As Date
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            FI44 = PER.FechaCorteInicial
                            FF44 = PER.FechaCorteFinal
                        Else
                            FI44 = PER.FechaInicial
                            FF44 = PER.FechaFinal
                        End If
                        If TRA.FechaUltimoMov >= FI44 And TRA.FechaUltimoMov <= FF44 Then FI44 = TRA.FechaUltimoMov
                        ' This table's filter uses the columns CLAVE_TRABAJADOR and FECHA instead
                        ' of the cve146 and fha194 used by the absence tables.
                        SELECT_CVE = "(CLAVE_TRABAJADOR='" & TRA.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(FI44, "dd/MM/yyyy") & "' and FECHA<='" & Format(FF44, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                        DINCAP = gdtINCAPACIDADES.Select(SELECT_CVE).Length

                        '................ 1ASM y 2ASM
                        If Mid(PER.Categoria, 1, 1) = "S" And DINCAP > 6 Then DINCAP = 6
                        '................ 1ASC y 2ASC
                        If Mid(PER.Categoria, 1, 1) = "Q" And TRA.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And DINCAP > 15 Then DINCAP = 15

                        ' Before storing, the count is capped at 6 for a period category starting
                        ' with "S". It is capped at 15 for a category starting with "Q" when the
                        ' worker's CategoriaFactor is "C" and PagoConfianza is set. For example, 9
                        ' rows with category "S…" become 6, while 18 rows under the "Q" condition
                        ' become 15.
                        .Item("DINCAP").Cap1 = DINCAP
                        .Item("DINCAP").Total = DINCAP
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Maternity incapacity days, computed exactly like the general-illness count except that the
    ''' filter uses clasificacion 'M'. The same 6 and 15 caps apply.
    ''' </summary>
    Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRA As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                Dim PER As CLS_PERIODO = mPERIODO
                Dim DIASM As Integer = 0
                If .Item("DIASM").Capturado Then
                    .Item("DIASM").Total = .Item("DIASM").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim SELECT_CVE As String
                        Dim FI44, FF44 As Date
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            FI44 = PER.FechaCorteInicial
                            FF44 = PER.FechaCorteFinal
                        Else
                            FI44 = PER.FechaInicial
                            FF44 = PER.FechaFinal
                        End If
                        If TRA.FechaUltimoMov >= FI44 And TRA.FechaUltimoMov <= FF44 Then FI44 = TRA.FechaUltimoMov
                        SELECT_CVE = "(CLAVE_TRABAJADOR='" & TRA.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(FI44, "dd/MM/yyyy") & "' and FECHA<='" & Format(FF44, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                        DIASM = gdtINCAPACIDADES.Select(SELECT_CVE).Length
                        '................ 1ASM y 2ASM
                        If Mid(PER.Categoria, 1, 1) = "S" And DIASM > 6 Then DIASM = 6
                        '................ 1ASC y 2ASC
                        If Mid(PER.Categoria, 1, 1) = "Q" And TRA.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And DIASM > 15 Then DIASM = 15

                        ' The capped maternity count goes into both Cap1 and Total. When
                        ' PagoVigencia is not "NO", this block is skipped and both keep their
                        ' previous values.
                        .Item("DIASM").Cap1 = DIASM
                        .Item("DIASM").Total = DIASM
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

End Class
