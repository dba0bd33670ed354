' Computes per-worker payroll concepts for this formula class: deductions copied from captured
' amounts, hours not worked priced from the daily wage, an overdraft lookup, rounding for cash
' payments, day counts for bonus and profit sharing, three provisions handed to MOD_FUNCIONES, and
' absence and disability day counts taken from in-memory tables. Each method receives the worker,
' the period and the concept collection, and writes its result into Total (sometimes also Cap1) of
' the item keyed by its concept code instead of assigning a return value. The rounding step reads
' TOTA and adjusts DEDU, so it depends on those totals already being filled. The day counters read
' the global parameters gPARAMS02 and the preloaded tables gdtFALTAS, gdtAUSENTISMOSc and
' gdtINCAPACIDADES. Apart from the three provision wrappers, each method catches its own
' exceptions and shows them in a message box, so the run continues with whatever values were
' already set.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MODULARIDAD
Imports DordeRel.MinetraLogic
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_CRYSTAL_CUN_034
    Implements I_FORMULARIO

    ''' <summary>
    ''' A captured entry copies its first captured value Cap1 into Total, so Cap1 = 350 gives Total
    ''' = 350. An entry that is not captured keeps its previous Total rather than being reset to
    ''' zero. The worker and period arguments are not used, and the same shape repeats for the plain
    ''' deductions that follow.
    ''' </summary>
    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                If .Item("78A").Capturado = True Then
                    .Item("78A").Total = .Item("78A").Cap1
                End If
            End With

        Catch ex As Exception
            ' The error is shown with the method name as a prefix and then swallowed, so the
            ' caller sees no exception and the concept keeps whatever Total it had.
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try
    End Function

    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Key 84A is a separate concept from 84; each one copies only its own Cap1.
    ''' </summary>
    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Hours not worked are priced per hour at one eighth of the daily wage, unless a direct amount
    ''' is captured, which takes the place of that price.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                ' Resetting first means that an uncaptured concept, or one captured with both
                ' fields at zero, ends at 0 instead of keeping a value from an earlier call.
                .Item("77").Total = 0
                If .Item("77").Capturado = True Then
                    If Not .Item("77").Cap1 = 0 Then
                        ' Cap1 holds hours. With SueldoDiario = 400 and Cap1 = 3, the hourly rate
                        ' is 50 and Total = 150.
                        .Item("77").Total = (mTRABAJADOR.SueldoDiario / 8) * .Item("77").Cap1
                    End If
                    ' Because this check comes after the hours, a non-zero Cap2 overrides the
                    ' hour-based amount. With Cap1 = 3 and Cap2 = 120, Total ends at 120.
                    If Not .Item("77").Cap2 = 0 Then
                        .Item("77").Total = .Item("77").Cap2
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function

    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' This method writes key 91, not 90, even though its name matches the previous method; both
    ''' copy Cap1 only when captured.
    ''' </summary>
    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                If .Item("91").Capturado = True Then
                    .Item("91").Total = .Item("91").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_91_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try

    End Function

    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS

                ' The overdraft amount is looked up by the trimmed worker key, the period's
                ' current sequence and the period key, and is written to Cap1 on every call.
                ' Capturado is never consulted, so any captured Cap1 is overwritten.
                .Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                .Item("99").Total = .Item("99").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For workers paid in cash only, this splits the net total TOTA into a whole amount and a
    ''' cents remainder. The whole amount stays in TOTA, and the remainder is booked as REDO and
    ''' added into DEDU. It reads TOTA and DEDU as they stand, so it has an effect only when run
    ''' after those totals are computed.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS

                ' The comparison ignores case and surrounding spaces. Any other payment type
                ' leaves TOTA, DEDU and REDO untouched.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then

                    ' Math.Round without a mode rounds halves to the even number, so 1234.50
                    ' becomes 1234 and 1235.50 becomes 1236.
                    Dim entero As Double = Math.Round(.Item("TOTA").Total, 0)
                    Dim redondeo As Double = .Item("TOTA").Total - entero
                    ' Rounding to two decimals removes floating-point noise from the subtraction.
                    ' TOTA 1234.56 gives entero 1235 and redondeo -0.44, while TOTA 1234.40 gives
                    ' entero 1234 and redondeo 0.40.
                    redondeo = Math.Round(redondeo, 2)
                    .Item("REDO").Total = redondeo
                    .Item("TOTA").Total = entero
                    ' Adding the signed remainder keeps TOTA plus DEDU at its pre-rounding sum, up
                    ' to the two-decimal rounding. For 1234.56, TOTA rises by 0.44 while DEDU
                    ' drops by 0.44.
                    .Item("DEDU").Total += .Item("REDO").Total

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Aguinaldo and PTU day counts come only from capture. When the concept is not captured,
    ''' nothing is computed and Total keeps its earlier value.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' The three provisions are passed unchanged to MOD_FUNCIONES along with the annual concept
    ''' collection mANUALES. No handler wraps these calls, so any exception that MOD_FUNCIONES lets
    ''' escape reaches the caller.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_G_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        MOD_FUNCIONES.c_PIMSP_PROVISION_IMSS_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
    End Function

    Public Function c_PINFP_PROVISION_INFONAVIT_G_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        MOD_FUNCIONES.c_PINFP_PROVISION_INFONAVIT_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
    End Function

    Public Function c_SAR_PROVISION_SAR_G_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        MOD_FUNCIONES.c_SAR_PROVISION_SAR_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
    End Function

    ''' <summary>
    ''' Counts unjustified absence days. A captured value wins; otherwise, and only when
    ''' gPARAMS02.PagoVigencia is "NO", it counts the worker's rows of type F within a date window.
    ''' With any other PagoVigencia value and no capture, Cap1 and Total both keep their earlier
    ''' values. Because the method is Overridable, a derived formula class can replace this count.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    Dim dias As Integer = 0
                    Dim Wherexml As String
                    If .Item("DIASF").Capturado = True Then
                        .Item("DIASF").Total = .Item("DIASF").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim fecha_inicial As Date
                            Dim fecha_final As Date
                            ' The setting "A" selects the period's cut-off dates; any other value
                            ' selects the period's own start and end dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                fecha_inicial = mPERIODO.FechaCorteInicial
                                fecha_final = mPERIODO.FechaCorteFinal
                            Else
                                fecha_inicial = mPERIODO.FechaInicial
                                fecha_final = mPERIODO.FechaFinal
                            End If

                            ' When the last movement falls inside the window, the window's start
                            ' moves to that date, so earlier days are not counted. For a window
                            ' from the 1st to the 15th and a movement on the 10th, only rows from
                            ' the 10th to the 15th count.
                            If mTRABAJADOR.FechaUltimoMov >= fecha_inicial And mTRABAJADOR.FechaUltimoMov <= fecha_final Then
                                fecha_inicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Doubling single quotes stops a key that contains an apostrophe from
                            ' ending the literal early in the DataTable filter. Both date bounds
                            ' are inclusive.
                            Wherexml = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(fecha_inicial, "dd/MM/yyyy") & "' and fha194<='" & Format(fecha_final, "dd/MM/yyyy") & "') and (tipo ='F')" 'incluye los RETARDOS COMO FALTAS INJUSTIFICADAS

                            ' Each matching row counts as one day, so two rows with the same date
                            ' count twice.
                            dias = gdtFALTAS.Select(Wherexml).Length
                            ' Payroll type "1" caps the count at 6, so 9 matching rows give 6.
                            ' Other payroll types keep the raw count.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And dias > 6 Then dias = 6
                            ' Cap1 is filled along with Total, so code that reads either field
                            ' later sees the computed count.
                            .Item("DIASF").Cap1 = dias
                            .Item("DIASF").Total = dias
                        End If
                    End If


                End With

            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Paternity leave days follow the same window and filter pattern over gdtAUSENTISMOSc with
    ''' type PP. Unlike the absence count, there is no PagoVigencia condition and no cap, so an
    ''' uncaptured concept is recounted on every call.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    Dim dias As Integer = 0
                    Dim Wherexml As String
                    If .Item("DPXP").Capturado = True Then
                        .Item("DPXP").Total = .Item("DPXP").Cap1
                    Else

                        Dim fecha_inicial As Date
                        Dim fecha_final As Date
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            fecha_inicial = mPERIODO.FechaCorteInicial
                            fecha_final = mPERIODO.FechaCorteFinal
                        Else
                            fecha_inicial = mPERIODO.FechaInicial
                            fecha_final = mPERIODO.FechaFinal
                        End If

                        If mTRABAJADOR.FechaUltimoMov >= fecha_inicial And mTRABAJADOR.FechaUltimoMov <= fecha_final Then
                            fecha_inicial = mTRABAJADOR.FechaUltimoMov
                        End If
                        Wherexml = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(fecha_inicial, "dd/MM/yyyy") & "' and fha194<='" & Format(fecha_final, "dd/MM/yyyy") & "') and (tipo ='PP')"

                        dias = gdtAUSENTISMOSc.Select(Wherexml).Length
                        .Item("DPXP").Cap1 = dias
                        .Item("DPXP").Total = dias

                    End If


                End With

            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim Wherexml As String
                    Dim Dias As Integer = 0
                    If .Item("DINCAP").Capturado = True Then
                        .Item("DINCAP").Total = .Item("DINCAP").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim fecha_inicial As Date
                            Dim fecha_final As Date
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                fecha_inicial = mPERIODO.FechaCorteInicial
                                fecha_final = mPERIODO.FechaCorteFinal
                            Else
                                fecha_inicial = mPERIODO.FechaInicial
                                fecha_final = mPERIODO.FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= fecha_inicial And mTRABAJADOR.FechaUltimoMov <= fecha_final Then
                                fecha_inicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            Wherexml = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(fecha_inicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(fecha_final, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                            Dias = gdtINCAPACIDADES.Select(Wherexml).Length
                            ' The category's first character decides the cap. S limits the count
                            ' to 6 regardless of the worker's factor.
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And Dias > 6 Then Dias = 6 'solo para sindicato no aplica para confianza
                            ' Category Q limits the count to 15 only when the worker's
                            ' CategoriaFactor is C and PagoConfianza is on. With 20 matching rows
                            ' the result is 15, but with PagoConfianza off the same 20 rows stay
                            ' 20.
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True And Dias > 15 Then Dias = 15
                            .Item("DINCAP").Cap1 = Dias
                            .Item("DINCAP").Total = Dias
                        End If
                    End If

                End With

            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the same way as the method above, but for classification M, with the same window
    ''' rules and the same caps of 6 and 15.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim Wherexml As String
                    Dim Dias As Integer = 0
                    If .Item("DIASM").Capturado = True Then
                        .Item("DIASM").Total = .Item("DIASM").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim fecha_inicial As Date
                            Dim fecha_final As Date
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                fecha_inicial = mPERIODO.FechaCorteInicial
                                fecha_final = mPERIODO.FechaCorteFinal
                            Else
                                fecha_inicial = mPERIODO.FechaInicial
                                fecha_final = mPERIODO.FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= fecha_inicial And mTRABAJADOR.FechaUltimoMov <= fecha_final Then
                                fecha_inicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            Wherexml = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(fecha_inicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(fecha_final, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                            Dias = gdtINCAPACIDADES.Select(Wherexml).Length
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And Dias > 6 Then Dias = 6 'solo para sindicato no aplica para confianza
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True And Dias > 15 Then Dias = 15
                            .Item("DIASM").Cap1 = Dias
                            .Item("DIASM").Total = Dias
                        End If
                    End If

                End With

            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

End Class
