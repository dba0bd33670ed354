' Computes payroll concept totals for one worker and period by writing into a shared concept
' collection keyed by codes such as "65C", "DVIG", "TOTA" and "49". Most deduction methods copy
' the first non-zero of Cap1, Cap2, Cap3 into Total, some scaled by the worker's SueldoDiario.
' Day-count methods either take a captured Cap1 or count rows of the global tables in MOD_TABLAS
' inside a date window chosen by gPARAMS02.TipoCorteAusentismo. Several methods read totals that
' others write: c_DVIG reads DVAC and DPXP, c_DAUS lowers DVIG, c_49 reads DVIG, DVAC and DPEND,
' and d_REDO rewrites TOTA and adds to DEDU, so the order of calls decides which values they see.
' Each method catches its own exceptions and shows a MessageBox with its name, so a failure leaves
' the collection partly updated and the run goes on.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_JALSARA
    Implements I_FORMULARIO


    ''' <summary>
    ''' Results are written into mCONCEPTOS rather than returned. Cap1 is treated as a count
    ''' multiplied by SueldoDiario, while Cap2 and Cap3 are taken as finished amounts; for example
    ''' Cap1 = 3 and SueldoDiario = 250 give Total = 750.
    ''' </summary>
    Public Function d_65C_DIAS_PAGADOS_EXE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim dc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim MT As CLS_TRABAJADORc = mTRABAJADOR


            With dc
                ' The first non-zero field wins, so a negative value also counts as captured; when
                ' all three are zero, Total keeps whatever it held before the call.
                If .Item("65C").Cap1 <> 0.0 Then
                    .Item("65C").Total = .Item("65C").Cap1 * MT.SueldoDiario
                ElseIf .Item("65C").Cap2 <> 0.0 Then
                    .Item("65C").Total = .Item("65C").Cap2
                ElseIf .Item("65C").Cap3 <> 0.0 Then
                    .Item("65C").Total = .Item("65C").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65C_DIAS_PAGADOS_EXE_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same priority rule as 65C, but Cap1 is used as an amount without the salary factor; Cap1 =
    ''' 0, Cap2 = 120, Cap3 = 50 gives Total = 120.
    ''' </summary>
    Public Function d_65D_CLASES_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim dc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With dc
                If .Item("65D").Cap1 <> 0.0 Then
                    .Item("65D").Total = .Item("65D").Cap1
                ElseIf .Item("65D").Cap2 <> 0.0 Then
                    .Item("65D").Total = .Item("65D").Cap2
                ElseIf .Item("65D").Cap3 <> 0.0 Then
                    .Item("65D").Total = .Item("65D").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65D_CLASES_INGLES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-non-zero copy for 65E; the worker and period arguments are not read.
    ''' </summary>
    Public Function d_65E_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim dc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With dc
                If .Item("65E").Cap1 <> 0.0 Then
                    .Item("65E").Total = .Item("65E").Cap1
                ElseIf .Item("65E").Cap2 <> 0.0 Then
                    .Item("65E").Total = .Item("65E").Cap2
                ElseIf .Item("65E").Cap3 <> 0.0 Then
                    .Item("65E").Total = .Item("65E").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65E_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-non-zero copy for 65F; an all-zero capture leaves the earlier Total in place.
    ''' </summary>
    Public Function d_65F_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim dc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With dc
                If .Item("65F").Cap1 <> 0.0 Then
                    .Item("65F").Total = .Item("65F").Cap1
                ElseIf .Item("65F").Cap2 <> 0.0 Then
                    .Item("65F").Total = .Item("65F").Cap2
                ElseIf .Item("65F").Cap3 <> 0.0 Then
                    .Item("65F").Total = .Item("65F").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65F_TARJETA_SALUD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-non-zero copy for 65G.
    ''' </summary>
    Public Function d_65G_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim dc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With dc
                If .Item("65G").Cap1 <> 0.0 Then
                    .Item("65G").Total = .Item("65G").Cap1
                ElseIf .Item("65G").Cap2 <> 0.0 Then
                    .Item("65G").Total = .Item("65G").Cap2
                ElseIf .Item("65G").Cap3 <> 0.0 Then
                    .Item("65G").Total = .Item("65G").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65G_UNIFORMES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-non-zero copy for 65H.
    ''' </summary>
    Public Function d_65H_POBLADO_APOYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim dc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With dc
                If .Item("65H").Cap1 <> 0.0 Then
                    .Item("65H").Total = .Item("65H").Cap1
                ElseIf .Item("65H").Cap2 <> 0.0 Then
                    .Item("65H").Total = .Item("65H").Cap2
                ElseIf .Item("65H").Cap3 <> 0.0 Then
                    .Item("65H").Total = .Item("65H").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65H_POBLADO_APOYO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Acts only when 65I is marked Capturado, and then only Cap1 counts; Cap2 and Cap3 are
    ''' ignored.
    ''' </summary>
    Public Function d_65I_CxC_HERRAMIENTAS_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try
            Dim dc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With dc
                If .Item("65I").Capturado Then
                    If .Item("65I").Cap1 <> 0.0 Then
                        .Item("65I").Total = .Item("65I").Cap1
                    Else
                        .Item("65I").Total = 0.0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65I_CxC_HERRAMIENTAS_TRAB_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same Capturado-gated rule as 65I, applied to 65J: Cap1 if non-zero, otherwise zero, and
    ''' nothing when not captured.
    ''' </summary>
    Public Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try
            Dim dc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With dc
                If .Item("65J").Capturado Then
                    If .Item("65J").Cap1 <> 0.0 Then
                        .Item("65J").Total = .Item("65J").Cap1
                    Else
                        .Item("65J").Total = 0.0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65J_CxC_TURIBONOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-non-zero copy for 66A.
    ''' </summary>
    Public Function d_66A_CURSO_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim dc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With dc
                If .Item("66A").Cap1 <> 0.0 Then
                    .Item("66A").Total = .Item("66A").Cap1
                ElseIf .Item("66A").Cap2 <> 0.0 Then
                    .Item("66A").Total = .Item("66A").Cap2
                ElseIf .Item("66A").Cap3 <> 0.0 Then
                    .Item("66A").Total = .Item("66A").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_66A_CURSO_INGLES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-non-zero copy for 66B.
    ''' </summary>
    Public Function d_66B_CURSO_FRANCES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim dc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With dc
                If .Item("66B").Cap1 <> 0.0 Then
                    .Item("66B").Total = .Item("66B").Cap1
                ElseIf .Item("66B").Cap2 <> 0.0 Then
                    .Item("66B").Total = .Item("66B").Cap2
                ElseIf .Item("66B").Cap3 <> 0.0 Then
                    .Item("66B").Total = .Item("66B").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_66B_CURSO_FRANCES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-non-zero copy for 66C.
    ''' </summary>
    Public Function d_66C_DESC_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim dc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With dc
                If .Item("66C").Cap1 <> 0.0 Then
                    .Item("66C").Total = .Item("66C").Cap1
                ElseIf .Item("66C").Cap2 <> 0.0 Then
                    .Item("66C").Total = .Item("66C").Cap2
                ElseIf .Item("66C").Cap3 <> 0.0 Then
                    .Item("66C").Total = .Item("66C").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_66C_DESC_CALZADO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The value is copied with its sign unchanged, so a negative Cap field gives a negative 67
    ''' Total.
    ''' </summary>
    Public Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try
            Dim dc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With dc
                If .Item("67").Cap1 <> 0.0 Then
                    .Item("67").Total = .Item("67").Cap1
                ElseIf .Item("67").Cap2 <> 0.0 Then
                    .Item("67").Total = .Item("67").Cap2
                ElseIf .Item("67").Cap3 <> 0.0 Then
                    .Item("67").Total = .Item("67").Cap3
                    'recordar que EL AJUSTE debe entrar con signos corregidos
                    'como en el montos de la listade conceptos
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_67_AJUSTE_SUELDO_NETO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-non-zero copy for 68.
    ''' </summary>
    Public Function d_68_DESC_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim dc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With dc
                If .Item("68").Cap1 <> 0.0 Then
                    .Item("68").Total = .Item("68").Cap1
                ElseIf .Item("68").Cap2 <> 0.0 Then
                    .Item("68").Total = .Item("68").Cap2
                ElseIf .Item("68").Cap3 <> 0.0 Then
                    .Item("68").Total = .Item("68").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_68_DESC_VENTAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-non-zero copy for 69.
    ''' </summary>
    Public Function d_69_OTROS_DESCUENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim dc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With dc
                If .Item("69").Cap1 <> 0.0 Then
                    .Item("69").Total = .Item("69").Cap1
                ElseIf .Item("69").Cap2 <> 0.0 Then
                    .Item("69").Total = .Item("69").Cap2
                ElseIf .Item("69").Cap3 <> 0.0 Then
                    .Item("69").Total = .Item("69").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_69_OTROS_DESCUENTOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works on concept 79 through the collection's default indexer. Only a captured 79 is changed:
    ''' Cap1 is multiplied by one eighth of SueldoDiario, for example SueldoDiario = 400 and Cap1 =
    ''' 2 give 50 * 2 = 100; otherwise Cap2 is taken as an amount. Cap3 is not consulted, and a
    ''' capture with both Cap1 and Cap2 zero resets Total to zero.
    ''' </summary>
    Public Function d_79_HorasNoLaboradas(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("79")
                If .Capturado Then
                    If .Cap1 <> 0.0 Then
                        .Total = (mTRABAJADOR.SueldoDiario / 8) * .Cap1
                    ElseIf .Cap2 <> 0.0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0.0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_79_HorasNoLaboradas() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rounds the TOTA total to a whole number for workers whose TipoPago, trimmed and upper-cased,
    ''' is "EFECTIVO"; other payment types leave TOTA, REDO and DEDU unchanged. TOTA therefore has
    ''' to be final before this runs.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim dc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                Dim ldblREDONDEO As Double
                ldblREDONDEO = dc("TOTA").Total
                ' Math.Round with zero digits rounds a midpoint to the even neighbour, so 1234.50
                ' becomes 1234 and 1235.50 becomes 1236.
                ldblREDONDEO = Math.Round(ldblREDONDEO, 0)

                Dim lRed As Double
                ' The difference is taken from TOTA before TOTA is overwritten below; reversing
                ' those steps would always give zero. Example: TOTA = 1234.56 rounds to 1235, so
                ' REDO = -0.44, TOTA becomes 1235 and DEDU grows by -0.44.
                lRed = (dc("TOTA").Total - ldblREDONDEO)
                lRed = Math.Round(lRed, 2)

                dc("REDO").Total = lRed

                'ACTUALIZAR TOTAL PERCEPCION A UN NUMERO ENTERO
                dc("TOTA").Total = ldblREDONDEO

                'acumular para ver si cuadre con la retencion de impuesto
                dc("DEDU").Total += dc("REDO").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the worker's rows of type 'F' in MOD_TABLAS.gdtFALTAS for the period, unless DIASF
    ''' was captured, in which case Cap1 is taken as given. Being Overridable, a derived class can
    ''' replace the count.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim MT As CLS_TRABAJADORc = mTRABAJADOR
            Dim dc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim N As Integer = 0
            Dim sSQL As String
            Dim d1 As DateTime
            Dim d2 As DateTime

            If dc("DIASF").Capturado Then
                dc("DIASF").Total = dc("DIASF").Cap1
            Else
                ' With TipoCorteAusentismo "A" the window is the period's cut-off dates; any other
                ' value uses the period's own start and end dates.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    d1 = mPER.FechaCorteInicial
                    d2 = mPER.FechaCorteFinal
                Else
                    d1 = mPER.FechaInicial
                    d2 = mPER.FechaFinal
                End If

                ' When the worker's last movement falls inside the window, counting starts at that
                ' date; with a window of the 1st to the 15th and FechaUltimoMov on the 10th, only
                ' rows from the 10th to the 15th count. A date outside the window leaves the start
                ' as it was.
                If MT.FechaUltimoMov >= d1 And MT.FechaUltimoMov <= d2 Then
                    d1 = MT.FechaUltimoMov
                End If

                ' Single quotes in Clave are doubled so the key stays one literal inside the
                ' DataTable filter expression; both date bounds are inclusive and formatted as
                ' dd/MM/yyyy.
                sSQL = "(cve146='" & MT.Clave.Trim.Replace("'", "''") & "')" &
                            " and (fha194>='" & Format(d1, "dd/MM/yyyy") & "'" &
                            " and fha194<='" & Format(d2, "dd/MM/yyyy") & "')" &
                            " and (tipo ='F')"

                ' N is the number of matching rows, not a sum of any column, so each matching row
                ' adds one.
                N = MOD_TABLAS.gdtFALTAS.Select(sSQL).Length

                ' For ClaveTipoNomina "1" the count is capped at 6, so 8 matching rows give 6;
                ' other payroll types keep the full count.
                If MT.ClaveTipoNomina.Trim = "1" And N > 6 Then
                    N = 6
                End If

                ' Cap1 is set to the count as well as Total, so after the run both fields hold the
                ' same value.
                dc("DIASF").Cap1 = N
                dc("DIASF").Total = N
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same window and filter as DIASF but counts type 'PP' rows in MOD_TABLAS.gdtAUSENTISMOSc,
    ''' with no cap. c_DVIG subtracts the DPXP total, so this has to run first for DVIG to see the
    ''' current count.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim MT As CLS_TRABAJADORc = mTRABAJADOR
            Dim dc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim N As Integer = 0
            Dim sSQL As String
            Dim d1 As DateTime
            Dim d2 As DateTime

            If dc("DPXP").Capturado Then
                dc("DPXP").Total = dc("DPXP").Cap1
            Else
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    d1 = mPER.FechaCorteInicial
                    d2 = mPER.FechaCorteFinal
                Else
                    d1 = mPER.FechaInicial
                    d2 = mPER.FechaFinal
                End If

                If MT.FechaUltimoMov >= d1 And MT.FechaUltimoMov <= d2 Then
                    d1 = MT.FechaUltimoMov
                End If

                sSQL = "(cve146='" & MT.Clave.Trim.Replace("'", "''") & "')" &
                            " and (fha194>='" & Format(d1, "dd/MM/yyyy") & "'" &
                            " and fha194<='" & Format(d2, "dd/MM/yyyy") & "')" &
                            " and (tipo ='PP')"

                N = MOD_TABLAS.gdtAUSENTISMOSc.Select(sSQL).Length

                dc("DPXP").Cap1 = N
                dc("DPXP").Total = N
            End If
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same window and filter again, counting type 'R' rows in MOD_TABLAS.gdtAUSENTISMOSc into
    ''' RETA, with no cap and no effect on DVIG.
    ''' </summary>
    Public Overridable Function c_RETA_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim MT As CLS_TRABAJADORc = mTRABAJADOR
            Dim dc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim N As Integer = 0
            Dim sSQL As String
            Dim d1 As DateTime
            Dim d2 As DateTime

            If dc("RETA").Capturado Then
                dc("RETA").Total = dc("RETA").Cap1
            Else
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    d1 = mPER.FechaCorteInicial
                    d2 = mPER.FechaCorteFinal
                Else
                    d1 = mPER.FechaInicial
                    d2 = mPER.FechaFinal
                End If

                If MT.FechaUltimoMov >= d1 And MT.FechaUltimoMov <= d2 Then
                    d1 = MT.FechaUltimoMov
                End If

                sSQL = "(cve146='" & MT.Clave.Trim.Replace("'", "''") & "')" &
                            " and (fha194>='" & Format(d1, "dd/MM/yyyy") & "'" &
                            " and fha194<='" & Format(d2, "dd/MM/yyyy") & "')" &
                            " and (tipo ='R')"

                N = MOD_TABLAS.gdtAUSENTISMOSc.Select(sSQL).Length

                dc("RETA").Cap1 = N
                dc("RETA").Total = N
            End If
        Catch ex As Exception
            MessageBox.Show("c_RETA_Retardos : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Splits concept 49 into exempt and taxed parts, limited by GetSalarioMinimo_ times the day
    ''' count, and adds the parts onto EXEN and PGR1. DVIG, DVAC and DPEND have to hold their final
    ''' totals before this runs.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim MT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPer As CLS_PERIODO = mPERIODO
            Dim dc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim Dias As Integer
            ' Dias is an Integer, so the Double sum is rounded on assignment with ties to even;
            ' 14.5 days become 14.
            Dias = dc("DVIG").Total + dc("DVAC").Total + dc("DPEND").Total

            Dim LimiteExento As Double
            ' The limit is truncated, not rounded: a daily minimum of 207.44 times 15 days is
            ' 3111.6, which becomes 3111.
            LimiteExento = CDbl(GetSalarioMinimo_(MT, mPer)) * Dias
            LimiteExento = Decimal.Truncate(LimiteExento)

            Dim mDato As Object
            Dim lExentoPS As Double
            ' Each code listed in gPARAMS02.ConceptosPrevisionSocial is looked up in the same
            ' collection and its Total added onto 49; the Total already in 49 before the call is
            ' part of the sum, and those concepts need their totals filled first.
            For Each mDato In gPARAMS02.ConceptosPrevisionSocial
                dc("49").Total += dc.Item(mDato).Total
            Next
            ' The exempt part is the smaller of the 49 total and the limit; with 49 = 4000 and a
            ' limit of 3111, EX49 = 3111 and 889 goes to PGR1.
            lExentoPS = IIf(dc("49").Total <= LimiteExento, dc("49").Total, LimiteExento)

            dc("EX49").Total = lExentoPS

            ' EXEN and PGR1 are added to rather than set, so they keep contributions from other
            ' concepts computed earlier.
            dc("EXEN").Total += dc("EX49").Total
            dc("PGR1").Total += (dc("49").Total - dc("EX49").Total)

            ' The same split is also stored on concept 49 itself, so Exento plus Gravado always
            ' equals its Total.
            dc("49").Exento = lExentoPS
            dc("49").Gravado = dc("49").Total - dc("49").Exento
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured DVAC uses Cap1 only when it is non-zero; a captured zero leaves Total as it was.
    ''' Otherwise the worker's DiasVacaciones is used when positive, and zero or negative values
    ''' leave Total untouched.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim MT As CLS_TRABAJADORc = mTRABAJADOR
            Dim dc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim N As Integer

            If dc("DVAC").Capturado Then
                If dc("DVAC").Cap1 <> 0.0 Then
                    dc("DVAC").Total = dc("DVAC").Cap1
                End If
            Else
                N = MT.DiasVacaciones
                If N > 0 Then
                    dc("DVAC").Total = N
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Decides DVIG in priority order: a non-zero or captured Cap1 is used as is, even when zero; a
    ''' captured concept "50" sets a fixed 15; every remaining path sets DiasTrabajados less the
    ''' DVAC and DPXP totals, for example 15 - 3 - 2 = 10.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' MT is declared outside the Try so the error message in the Catch can include the
        ' worker's Clave.
        Dim MT As CLS_TRABAJADORc
        Try
            MT = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim dc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            If dc("DVIG").Cap1 <> 0.0 Or dc("DVIG").Capturado Then
                dc("DVIG").Total = dc("DVIG").Cap1
            ElseIf dc("50").Capturado Then
                dc("DVIG").Total = 15
            ElseIf gPARAMS02.PagoConfianza Then
                If (MT.TipoTrabajador.Trim = "CA" Or MT.TipoTrabajador.Trim = "CAA") And mPER.IsMesFin Then
                    If mPER.Dias >= 15 And MT.DiasTrabajados > 15 Then
                        dc("DVIG").Total = MT.DiasTrabajados - dc("DVAC").Total - dc("DPXP").Total
                    Else
                        dc("DVIG").Total = MT.DiasTrabajados - dc("DVAC").Total - dc("DPXP").Total
                    End If
                Else
                    dc("DVIG").Total = MT.DiasTrabajados - dc("DVAC").Total - dc("DPXP").Total
                End If
            Else
                dc("DVIG").Total = MT.DiasTrabajados - dc("DVAC").Total - dc("DPXP").Total
            End If

            ' Any negative result, including a negative captured Cap1, is raised to zero; 5 worked
            ' days with 7 vacation days give 0 instead of -2.
            If dc("DVIG").Total < 0.0 Then
                dc("DVIG").Total = 0.0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & MT.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A non-zero or captured DAUS adds Cap1 to the worker's DiasAusentismo and takes Cap1 off
    ''' DVIG; for example Cap1 = 2, DiasAusentismo = 1 and DVIG = 15 give DAUS = 3 and DVIG = 13. If
    ''' c_DVIG runs afterwards, it overwrites this reduction.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim MT As CLS_TRABAJADORc = mTRABAJADOR
            Dim dc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If dc("DAUS").Cap1 <> 0.0 Or dc("DAUS").Capturado Then
                dc("DAUS").Total = dc("DAUS").Cap1 + MT.DiasAusentismo
                dc("DVIG").Total -= dc("DAUS").Cap1
            Else
                ' Without a capture only the worker's DiasAusentismo is used and DVIG is not
                ' changed.
                dc("DAUS").Total = MT.DiasAusentismo
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function
End Class
