' Computes deduction amounts and day-count concepts for one worker in one period. Every method
' reads and writes entries of a concept collection keyed by concept code. Most deductions only
' copy the captured amount (Cap1) into Total. A few derive Total from the daily wage, from a
' lookup in CLS_CONCEPTO, or by rounding the net total. The day-count methods count rows in global
' DataTables within a date window chosen by gPARAMS02, then store the count in both Cap1 and
' Total. Each function returns Nothing, so results flow only through the collection, and some
' methods depend on concepts computed earlier (DNOM, TOTA, DEDU).
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.CLS_PERSONAL
Partial Public Class CLS_CRYSTAL_TALBEVIO
    Implements I_FORMULARIO
#Region " METODO 69 A 99"
    ''' <summary>
    ''' Union dues for workers whose type starts with "SM". A captured amount always wins. Otherwise
    ''' companies "001" and "002" pay 5% of the daily wage times the DNOM total: wage 400 and DNOM
    ''' 15 give 400 × 0.05 × 15 = 300. Company "004" pays a fixed 284. Any other company leaves
    ''' Total as it was. DNOM must already be computed. d_77_HrsNoLaboradas_ also writes concept
    ''' "77", so whichever of the two runs last decides its Total.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("77").Capturado Then
                        mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1
                    ElseIf Mid(.TipoTrabajador.Trim, 1, 2) = "SM" Then
                        If .ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Then
                            mCONCEPTOS.Item("77").Total = .SueldoDiario * 0.05 * mCONCEPTOS.Item("DNOM").Total
                        End If
                        If .ClaveCompania.Trim = "004" Then
                            mCONCEPTOS.Item("77").Total = 284
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            ' Any error in the formula is shown to the user and swallowed. The run continues with
            ' this concept at whatever value it had reached.
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the captured-only pattern shared by most deductions below. When the concept is not
    ''' flagged as captured, Total is not touched and keeps its prior value.
    ''' </summary>
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Captured-only copy of Cap1 into Total for concept "78A".
    ''' </summary>
    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

    ''' <summary>
    ''' Captured-only copy of Cap1 into Total for concept "79".
    ''' </summary>
    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

    ''' <summary>
    ''' Captured-only copy of Cap1 into Total for concept "80".
    ''' </summary>
    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Captured-only copy of Cap1 into Total for concept "81".
    ''' </summary>
    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

    ''' <summary>
    ''' Captured-only copy of Cap1 into Total for concept "82".
    ''' </summary>
    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

    ''' <summary>
    ''' Captured-only copy of Cap1 into Total for concept "83".
    ''' </summary>
    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

    ''' <summary>
    ''' Captured-only copy of Cap1 into Total for concept "84".
    ''' </summary>
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Captured-only copy of Cap1 into Total for concept "84A".
    ''' </summary>
    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Captured-only copy of Cap1 into Total for concept "69".
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' <summary>
    ''' Captured-only copy of Cap1 into Total for concept "73".
    ''' </summary>
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Deduction for hours not worked. Unlike the captured-only methods, it first resets Total to
    ''' 0, so an uncaptured concept ends at zero instead of keeping an older value.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    mCONCEPTOS.Item("77").Total = 0
                    If mCONCEPTOS.Item("77").Capturado Then
                        ' Cap1 is read as hours. The daily wage over 8 gives an hourly rate: wage
                        ' 400 with Cap1 = 3 gives 400 / 8 × 3 = 150.
                        If mCONCEPTOS.Item("77").Cap1 <> 0 Then
                            mCONCEPTOS.Item("77").Total = mTRABAJADOR.SueldoDiario / 8 * mCONCEPTOS.Item("77").Cap1
                        End If
                        ' A nonzero Cap2 is taken as a direct amount and replaces the hours-based
                        ' figure, because it is checked second.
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

    ''' <summary>
    ''' Captured-only copy of Cap1 into Total for concept "85".
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

    ''' <summary>
    ''' Captured-only copy of Cap1 into Total for concept "86".
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

    ''' <summary>
    ''' Captured-only copy of Cap1 into Total for concept "87".
    ''' </summary>
    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Captured-only copy of Cap1 into Total for concept "90".
    ''' </summary>
    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' <summary>
    ''' Captured-only copy of Cap1 into Total for concept "91".
    ''' </summary>
    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' The amount is always fetched, whether or not it was captured. Both Cap1 and Total are
    ''' overwritten with the value that CLS_CONCEPTO.GetSobreGiro returns.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' The innermost With is mPERIODO, so .SecuenciaActual and .Clave come from
                        ' the period. The worker key is named explicitly and trimmed.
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
    ''' Rounds the net total to whole units for cash-paid workers and books the difference as
    ''' concept REDO. It must run after TOTA and DEDU hold their final values.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' UCase and Trim make the match ignore case and padding. Any other pay type leaves
                ' REDO, TOTA and DEDU unchanged.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with 0 digits rounds exact halves to the even number: 1234.5
                    ' becomes 1234 and 1235.5 becomes 1236.
                    Dim VAL As Double = System.Math.Round(.Item("TOTA").Total, 0)
                    Dim VAlRE As Double
                    ' The remainder is positive when TOTA was rounded down and negative when
                    ' rounded up. 1234.30 gives 0.30, while 1234.56 becomes 1235 and gives −0.44.
                    VAlRE = .Item("TOTA").Total - VAL
                    ' Rounding to 2 decimals removes floating-point residue from the subtraction,
                    ' so −0.4399999… is stored as −0.44.
                    VAlRE = System.Math.Round(VAlRE, 2)
                    .Item("REDO").Total = VAlRE
                    .Item("TOTA").Total = VAL
                    ' REDO is added to DEDU, so DEDU moves by the same amount that TOTA was
                    ' rounded down, or falls when TOTA was rounded up. In the 1234.30 example TOTA
                    ' drops by 0.30 and DEDU grows by 0.30.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region " METODO 100 A 199"

    ''' <summary>
    ''' Captured-only copy of the entered days into Total for DAGU.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Captured-only copy of the entered days into Total for DPTU.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Counts unjustified absence days for the period. Overridable, so a derived class may replace
    ''' the rule. A captured value wins. Otherwise days are counted only when gPARAMS02.PagoVigencia
    ''' is "NO". For any other setting nothing is computed and Total keeps its prior value.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim sFiltro As String
                        Dim vDays As Integer
                        Dim vdate1 As Date
                        Dim vdate2 As Date
                        vDays = 0
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            If (gPARAMS02.PagoVigencia = "NO") Then

                                ' The innermost With is mPERIODO. "A" selects the period's cut-off
                                ' dates as the window, and any other value selects the period's
                                ' start and end dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    vdate1 = .FechaCorteInicial
                                    vdate2 = .FechaCorteFinal
                                Else
                                    vdate1 = .FechaInicial
                                    vdate2 = .FechaFinal
                                End If
                                ' When the worker's last movement falls inside the window, the
                                ' window starts at that date, so earlier days are not counted.
                                ' Window 01/03–15/03 with a movement on 08/03 counts 08/03 through
                                ' 15/03.
                                If mTRABAJADOR.FechaUltimoMov >= vdate1 And mTRABAJADOR.FechaUltimoMov <= vdate2 Then
                                    vdate1 = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' Builds a DataTable.Select filter for this worker, for rows of
                                ' tipo 'F' whose fha194 lies within the window, inclusive at both
                                ' ends. Dates are written as dd/MM/yyyy inside quotes.
                                sFiltro = "(cve146='" + mTRABAJADOR.Clave.Trim + "') " & _
                                "and (fha194>='" & Format(vdate1, "dd/MM/yyyy") & _
                                "' and fha194<='" & Format(vdate2, "dd/MM/yyyy") & "') and (tipo ='F')"
                                ' Each matching row in the global gdtFALTAS table adds one to the
                                ' day count. Zero rows give zero days.
                                vDays = gdtFALTAS.Select(sFiltro).Length
                                ' Workers whose payroll type key is "1" are capped at 6 days, so 8
                                ' matching rows yield 6.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And vDays > 6 Then
                                    vDays = 6
                                End If
                                ' Writing Cap1 as well as Total lets later formulas that read Cap1
                                ' see the computed count.
                                mCONCEPTOS.Item("DIASF").Cap1 = vDays
                                mCONCEPTOS.Item("DIASF").Total = vDays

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
    ''' Counts paternity leave days with the same window logic as unjustified absences. Unlike that
    ''' method, it is not gated on PagoVigencia and applies no cap.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim sFiltro As String
                        Dim vDays As Integer
                        Dim vdate1 As Date
                        Dim vdate2 As Date
                        vDays = 0
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else

                            ' Uses the absence cut-off setting TipoCorteAusentismo rather than the
                            ' disability one. With "A" the window is the cut-off dates, otherwise
                            ' the period dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                vdate1 = .FechaCorteInicial
                                vdate2 = .FechaCorteFinal
                            Else
                                vdate1 = .FechaInicial
                                vdate2 = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= vdate1 And mTRABAJADOR.FechaUltimoMov <= vdate2 Then
                                vdate1 = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Rows of tipo 'PP' for this worker within the window are taken from
                            ' gdtAUSENTISMOSc. Each row counts as one day.
                            sFiltro = "(cve146='" + mTRABAJADOR.Clave.Trim + "') " & _
                            "and (fha194>='" & Format(vdate1, "dd/MM/yyyy") & _
                            "' and fha194<='" & Format(vdate2, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            vDays = gdtAUSENTISMOSc.Select(sFiltro).Length
                            mCONCEPTOS.Item("DPXP").Cap1 = vDays
                            mCONCEPTOS.Item("DPXP").Total = vDays

                        End If

                    End With

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts general-illness disability days (tipo 'I', clasificacion 'E') from gdtINCAPACIDADES.
    ''' A captured value wins. Otherwise days are counted only when PagoVigencia is "NO".
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim sFiltro As String
                        Dim vDays As Integer
                        Dim vdate1 As Date
                        Dim vdate2 As Date
                        vDays = 0
                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            If (gPARAMS02.PagoVigencia = "NO") Then

                                ' The window follows TipoCorteIncapacidades, not the absence
                                ' setting, so absences and disabilities can use different date
                                ' ranges.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    vdate1 = .FechaCorteInicial
                                    vdate2 = .FechaCorteFinal
                                Else
                                    vdate1 = .FechaInicial
                                    vdate2 = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= vdate1 And mTRABAJADOR.FechaUltimoMov <= vdate2 Then
                                    vdate1 = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' This table uses the columns CLAVE_TRABAJADOR and FECHA instead
                                ' of cve146 and fha194.
                                sFiltro = "(CLAVE_TRABAJADOR='" + mTRABAJADOR.Clave.Trim + "') " & _
                                "and (FECHA>='" & Format(vdate1, "dd/MM/yyyy") & "' and FECHA<='" & Format(vdate2, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                                vDays = gdtINCAPACIDADES.Select(sFiltro).Length

                                ' The innermost With is mPERIODO, so .Categoria is read from the
                                ' period object. A category starting with "S" is capped at 6 days.
                                If Mid(.Categoria, 1, 1) = "S" And vDays > 6 Then
                                    vDays = 6
                                End If
                                ' The 15-day cap applies only when all four conditions hold: the
                                ' category starts with "Q", the worker's CategoriaFactor is "C",
                                ' PagoConfianza is True, and there are more than 15 days. VB's And
                                ' evaluates every operand.
                                If Mid(.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And vDays > 15 Then
                                    vDays = 15
                                End If

                                ' The count goes into Cap1 and Total together, as in the other
                                ' day-count methods.
                                mCONCEPTOS.Item("DINCAP").Cap1 = vDays
                                mCONCEPTOS.Item("DINCAP").Total = vDays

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
    ''' Counts maternity disability days. The logic is the same as for general illness (window,
    ''' last-movement adjustment, 6- and 15-day caps), except the filter keeps rows with
    ''' clasificacion 'M'.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim sFiltro As String
                        Dim vDays As Integer
                        Dim vdate1 As Date
                        Dim vdate2 As Date
                        vDays = 0
                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else
                            ' Skipped entirely unless PagoVigencia is "NO". In that case DIASM
                            ' keeps its earlier Total.
                            If (gPARAMS02.PagoVigencia = "NO") Then
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    vdate1 = .FechaCorteInicial
                                    vdate2 = .FechaCorteFinal
                                Else
                                    vdate1 = .FechaInicial
                                    vdate2 = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= vdate1 And mTRABAJADOR.FechaUltimoMov <= vdate2 Then
                                    vdate1 = mTRABAJADOR.FechaUltimoMov
                                End If
                                sFiltro = "(CLAVE_TRABAJADOR='" + mTRABAJADOR.Clave.Trim + "') " & _
                                "and (FECHA>='" & Format(vdate1, "dd/MM/yyyy") & "' and FECHA<='" & Format(vdate2, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                                vDays = gdtINCAPACIDADES.Select(sFiltro).Length

                                ' .Categoria again binds to mPERIODO through the innermost With.
                                If Mid(.Categoria, 1, 1) = "S" And vDays > 6 Then
                                    vDays = 6
                                End If
                                ' The 15-day cap needs every condition true, including the
                                ' PagoConfianza flag.
                                If Mid(.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And vDays > 15 Then
                                    vDays = 15
                                End If

                                ' Stored in both Cap1 and Total.
                                mCONCEPTOS.Item("DIASM").Cap1 = vDays
                                mCONCEPTOS.Item("DIASM").Total = vDays

                            End If
                        End If

                    End With

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function


#End Region
End Class
