' Fills payroll concept entries for one worker and one period. Each method reads the worker
' (CLS_TRABAJADORc), the period (CLS_PERIODO) and the concept collection keyed by concept code,
' and writes its result into that concept's Total, and sometimes Cap1, instead of returning it.
' Most deductions copy a manually captured amount. The union dues, unworked hours, overdraft and
' cash rounding methods derive their amounts, and the day-count methods count matching rows of
' shared in-memory tables over a date window. Some steps need other concepts filled first: union
' dues read DNOM, and rounding reads and rewrites TOTA and adds to DEDU. Every method catches its
' own exception and shows it in a message box, so the run goes on with whatever totals were
' already set.
Imports System.Math
Imports LORVAVEX.ESPIRIT
Partial Public Class CLS_CRYSTAL_LORRITOR
    Implements I_FORMULARIO

#Region "  Revision Calculo Nomina Quincenal   "

#Region "   Sueldo      "

#Region "    Otras Percepciones      "

    ''' <summary>
    ''' Union dues (concept 77). A captured Cap1 wins; otherwise only workers whose type begins with
    ''' SM are charged. Companies 001 and 002 pay 5% of the daily wage per payroll day in DNOM, so
    ''' DNOM must already be computed: SueldoDiario 300 and DNOM 15 give 300 × 0.05 × 15 = 225.
    ''' Company 004 pays a flat 284. Any other company or worker type leaves Total as it was.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' The inner With binds the leading dot to the worker, which is why the concept
                ' collection is named in full inside this block.
                With mTRABAJADOR
                    If mCONCEPTOS.Item("77").Capturado Then
                        mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1
                    Else
                        ' Mid takes the first two characters of the trimmed type; a shorter type
                        ' just yields a shorter string that fails the test.
                        If Mid(.TipoTrabajador.Trim, 1, 2) = "SM" Then
                            If .ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Then
                                mCONCEPTOS.Item("77").Total = .SueldoDiario * 0.05 * mCONCEPTOS.Item("DNOM").Total
                            End If
                            ' Tested separately from the 001/002 branch; a single company code can
                            ' match only one of them, so at most one assignment happens.
                            If .ClaveCompania.Trim = "004" Then
                                mCONCEPTOS.Item("77").Total = 284
                            End If

                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Parking deduction (78). A captured Cap1 becomes the Total. When nothing is captured, the
    ''' Total is left untouched rather than reset to zero, so any earlier value survives. The worker
    ''' and period arguments are not used.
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
    ''' Same capture rule for concept 79; there is no formula behind the amount.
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
    ''' Concept 82 takes the captured amount only.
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
    ''' Concept 83 takes the captured amount only.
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
    ''' Unworked hours, written to the same concept key 77 as d_77_CUOTA_SINDICAL_MUSICOS_. If both
    ''' run, the one that runs later decides the Total.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' The reset to zero comes first, so without a capture this deduction ends at
                    ' zero rather than keeping an earlier value.
                    mCONCEPTOS.Item("77").Total = 0
                    If mCONCEPTOS.Item("77").Capturado Then
                        If mCONCEPTOS.Item("77").Cap1 <> 0 Then
                            ' Cap1 counts hours charged at an eighth of the daily wage:
                            ' SueldoDiario 400 and Cap1 3 give 400 / 8 × 3 = 150.
                            mCONCEPTOS.Item("77").Total = .SueldoDiario / 8 * mCONCEPTOS.Item("77").Cap1
                        End If
                        ' A nonzero Cap2 is a fixed amount that replaces the hourly figure, even
                        ' when Cap1 was also set: Cap1 3 and Cap2 200 give 200.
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
    ''' Concept 90: the captured amount only.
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
    ''' Writes concept 91, which is separate from concept 90 although the method name ends the same
    ''' way.
    ''' </summary>
    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("91").Capturado Then
                    .Item("91").Total = .Item("91").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_91_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overdraft (99) ignores the capture flag. On every run, Cap1 is overwritten with what
    ''' CLS_CONCEPTO.GetSobreGiro returns for the trimmed worker key, the period's current sequence
    ''' and the period key, and Total mirrors it. Anything typed into Cap1 beforehand is replaced.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

#End Region

    ''' <summary>
    ''' Cash rounding, applied only when the payment type is EFECTIVO in any letter case. It must
    ''' run after TOTA and DEDU hold their final amounts, because it rewrites both. TOTA is rounded
    ''' to a whole unit, with halves going away from zero. The leftover becomes REDO and is added to
    ''' DEDU. For example, TOTA 1234.56 becomes 1235, REDO is -0.44 and DEDU falls by 0.44; TOTA
    ''' 1234.40 becomes 1234, REDO is 0.40 and DEDU rises by 0.40. Other payment types leave all
    ''' three as they were.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS

                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    Dim REDO As Double = Round(.Item("TOTA").Total, 0, MidpointRounding.AwayFromZero)
                    ' The difference keeps its sign: positive when TOTA was rounded down, negative
                    ' when it was rounded up. The next step rounds it to two decimals, so
                    ' floating-point noise from the subtraction does not reach REDO.
                    Dim redonde As Double = .Item("TOTA").Total - REDO
                    'Mayor a 0.49 redondea a la alza
                    'Menor a 0.50 redondea a la baja
                    redonde = Round((redonde), 2)

                    .Item("REDO").Total = redonde
                    .Item("TOTA").Total = REDO

                    ' DEDU is increased rather than set, so it moves by exactly the adjustment and
                    ' stays consistent with the rounded TOTA.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Aguinaldo days come only from capture; with nothing captured, DAGU keeps its prior Total.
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
    ''' PTU days follow the same capture-only rule.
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
    ''' Unjustified absence days (DIASF). A capture is copied. Otherwise the method counts absence
    ''' records in gdtFALTAS for the worker within a date window.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim TOTAL As Integer = 0

                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else

                            ' Counting happens only when PagoVigencia is exactly NO. With any
                            ' other setting and no capture, DIASF keeps its prior Total.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim sFiltro As String
                                Dim dFec1 As DateTime
                                Dim dFec2 As DateTime

                                ' A TipoCorteAusentismo of A takes the window from the period's
                                ' cutoff dates; any other value uses the period's own start and
                                ' end dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    dFec1 = mPERIODO.FechaCorteInicial
                                    dFec2 = mPERIODO.FechaCorteFinal
                                Else
                                    dFec1 = mPERIODO.FechaInicial
                                    dFec2 = mPERIODO.FechaFinal
                                End If

                                ' If the worker's last movement falls inside the window, counting
                                ' starts from that day instead. For example, with a window from
                                ' the 1st to the 15th and a last movement on the 10th, only
                                ' records from the 10th to the 15th count.
                                If mTRABAJADOR.FechaUltimoMov >= dFec1 And mTRABAJADOR.FechaUltimoMov <= dFec2 Then
                                    dFec1 = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' Single quotes in the worker key are doubled so the key stays one
                                ' DataTable.Select literal. Both date bounds are inclusive and go
                                ' in as dd/MM/yyyy text, and only rows of type F match.
                                sFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(dFec1, "dd/MM/yyyy") & "' and fha194<='" & Format(dFec2, "dd/MM/yyyy") & "') and (tipo ='F')"
                                ' Each matching row counts as one day, so two rows on the same
                                ' date count twice, and no rows give zero.
                                TOTAL = MOD_TABLAS.gdtFALTAS.Select(sFiltro).Length

                                ' Payroll type 1 caps the count at 6, so 8 matching rows yield 6.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And TOTAL > 6 Then
                                    TOTAL = 6
                                End If

                                ' The count goes to Cap1 as well as Total, so code reading either
                                ' field sees the same figure.
                                mCONCEPTOS.Item("DIASF").Cap1 = TOTAL
                                mCONCEPTOS.Item("DIASF").Total = TOTAL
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
    ''' Paternity leave days (DPXP), counted from rows of type PP in gdtAUSENTISMOSc, with the same
    ''' window and last-movement rule as DIASF. Unlike DIASF, it counts regardless of PagoVigencia
    ''' and applies no cap.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            'nuevo Concepto, DPXP - DIAS DE PERMISO POR PATERNIDAD
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim TOTAL As Integer = 0

                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            Dim sFiltro As String
                            Dim dFec1 As DateTime
                            Dim dFec2 As DateTime

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                dFec1 = mPERIODO.FechaCorteInicial
                                dFec2 = mPERIODO.FechaCorteFinal
                            Else
                                dFec1 = mPERIODO.FechaInicial
                                dFec2 = mPERIODO.FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= dFec1 And mTRABAJADOR.FechaUltimoMov <= dFec2 Then
                                dFec1 = mTRABAJADOR.FechaUltimoMov
                            End If

                            sFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(dFec1, "dd/MM/yyyy") & "' and fha194<='" & Format(dFec2, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            TOTAL = MOD_TABLAS.gdtAUSENTISMOSc.Select(sFiltro).Length
                            mCONCEPTOS.Item("DPXP").Cap1 = TOTAL
                            mCONCEPTOS.Item("DPXP").Total = TOTAL


                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim TOTAL As Integer = 0
                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else

                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim sFiltro As String
                                Dim dFec1 As DateTime
                                Dim dFec2 As DateTime

                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    dFec1 = mPERIODO.FechaCorteInicial
                                    dFec2 = mPERIODO.FechaCorteFinal
                                Else
                                    dFec1 = mPERIODO.FechaInicial
                                    dFec2 = mPERIODO.FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= dFec1 And mTRABAJADOR.FechaUltimoMov <= dFec2 Then
                                    dFec1 = mTRABAJADOR.FechaUltimoMov
                                End If

                                sFiltro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(dFec1, "dd/MM/yyyy") & "' and FECHA<='" & Format(dFec2, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                                TOTAL = MOD_TABLAS.gdtINCAPACIDADES.Select(sFiltro).Length

                                ' Periods whose category starts with S cap the count at 6, so 9
                                ' records give 6.
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And TOTAL > 6 Then
                                    TOTAL = 6
                                End If
                                ' Periods starting with Q cap at 15 only for workers with
                                ' CategoriaFactor C while PagoConfianza is on. Other workers in
                                ' such periods keep the full count, such as 17.
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And TOTAL > 15 Then '15 días para trabajadores de Confianza
                                    TOTAL = 15
                                End If

                                mCONCEPTOS.Item("DINCAP").Cap1 = TOTAL
                                mCONCEPTOS.Item("DINCAP").Total = TOTAL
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
    ''' Maternity incapacity days (DIASM). It matches DINCAP step by step, including the
    ''' PagoVigencia condition and the S and Q caps, but counts only rows with classification M.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim TOTAL As Integer = 0
                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim sFiltro As String
                                Dim dFec1 As DateTime
                                Dim dFec2 As DateTime

                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    dFec1 = mPERIODO.FechaCorteInicial
                                    dFec2 = mPERIODO.FechaCorteFinal
                                Else
                                    dFec1 = mPERIODO.FechaInicial
                                    dFec2 = mPERIODO.FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= dFec1 And mTRABAJADOR.FechaUltimoMov <= dFec2 Then
                                    dFec1 = mTRABAJADOR.FechaUltimoMov
                                End If

                                sFiltro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(dFec1, "dd/MM/yyyy") & "' and FECHA<='" & Format(dFec2, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                                TOTAL = MOD_TABLAS.gdtINCAPACIDADES.Select(sFiltro).Length

                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And TOTAL > 6 Then
                                    TOTAL = 6
                                End If
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And TOTAL > 15 Then '15 días para trabajadores de Confianza
                                    TOTAL = 15
                                End If

                                mCONCEPTOS.Item("DIASM").Cap1 = TOTAL
                                mCONCEPTOS.Item("DIASM").Total = TOTAL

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

#End Region
End Class
