' Payroll deduction and day-counter formulas for one worker in one period, all with one signature:
' the worker, the period and the collection of concepts keyed by code, whose Total (and sometimes
' Cap1) they write in place. Most deductions only copy a captured amount from Cap1 into Total when
' the concept is flagged Capturado, while a few derive an amount from the daily salary, an
' overdraft lookup or rounding. The day counters count rows in global in-memory tables of absences
' and disabilities over a date window picked by global parameters, then cap the count by payroll
' type or category. The rounding formula reads TOTA and DEDU, so it relies on earlier formulas
' having filled them. Every method catches its own exceptions, shows the message in a message box
' and returns Nothing, so a failure leaves the concept at its prior values and the run goes on.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_GLOBALES_PROCNASA
Imports LORVAVEX.ESPIRIT.MOD_GLOBALES_MINETRA

Partial Public Class CLS_CRYSTAL_MELTANIA_507
    Implements I_FORMULARIO


    ''' <summary>
    ''' Union dues: a captured Cap1 wins; otherwise only workers whose type starts with "SM" get an
    ''' amount, set by company key, and any other worker's Total is left as it was.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Nested With: inside this block a leading dot refers to the worker, so the
                ' concepts collection is always named in full.
                With mTRABAJADOR
                    If mCONCEPTOS.Item("77").Capturado Then
                        mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1
                    Else
                        ' Mid on the trimmed type takes at most the first two characters, so a
                        ' shorter or empty type fails the comparison without raising.
                        If Mid(.TipoTrabajador.Trim, 1, 2) = "SM" Then
                            If .ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Then
                                ' Five percent of the daily salary times the days held in DNOM,
                                ' which must already carry its Total; e.g. SueldoDiario 400 and
                                ' DNOM 7 give 400 × 0.05 × 7 = 140.
                                mCONCEPTOS.Item("77").Total = .SueldoDiario * 0.05 * mCONCEPTOS.Item("DNOM").Total
                            End If

                            If .ClaveCompania.Trim = "004" Then
                                ' Company 004 gets a flat amount whatever the salary or days; a
                                ' company key other than these three leaves Total untouched.
                                mCONCEPTOS.Item("77").Total = 284
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As System.Exception
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copy-only deduction: when the concept is Capturado its Total becomes Cap1; otherwise the
    ''' empty Else leaves Total at whatever it held before. The worker and period arguments are
    ''' accepted for the common signature but not read, and the other single-concept copy methods
    ''' below and the DAGU and DPTU counters share this shape.
    ''' </summary>
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("78").Capturado Then
                    .Item("78").Total = .Item("78").Cap1
                Else
                End If
            End With
        Catch ex As System.Exception
            ' MessageBox.Show is modal, so an error halts the run until the box is dismissed,
            ' after which the exception is swallowed and the caller gets no signal.
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("78A").Capturado Then
                    .Item("78A").Total = .Item("78A").Cap1
                Else
                End If
            End With
        Catch ex As System.Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The captured amount is copied unchanged, with no cap or sign check, so a negative capture
    ''' flows into Total as it is.
    ''' </summary>
    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("79").Capturado Then
                    .Item("79").Total = .Item("79").Cap1
                Else
                End If
            End With
        Catch ex As System.Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try
    End Function
    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("80").Capturado Then
                    .Item("80").Total = .Item("80").Cap1
                Else
                End If
            End With
        Catch ex As System.Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try
    End Function

    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("81").Capturado Then
                    .Item("81").Total = .Item("81").Cap1
                Else
                End If
            End With
        Catch ex As System.Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("82").Capturado Then
                    .Item("82").Total = .Item("82").Cap1
                Else
                End If
            End With
        Catch ex As System.Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Major and minor medical expenses are separate codes, 82 and 83, filled the same way, each
    ''' from its own Cap1.
    ''' </summary>
    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("83").Capturado Then
                    .Item("83").Total = .Item("83").Cap1
                Else
                End If
            End With
        Catch ex As System.Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("84").Capturado Then
                    .Item("84").Total = .Item("84").Cap1
                Else
                End If
            End With
        Catch ex As System.Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The letter suffix is part of the lookup key, so 84A and 84 carry separate captured amounts.
    ''' </summary>
    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("84A").Capturado Then
                    .Item("84A").Total = .Item("84A").Cap1
                Else
                End If
            End With
        Catch ex As System.Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try
    End Function

    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("69").Capturado Then
                    .Item("69").Total = .Item("69").Cap1
                Else
                End If
            End With
        Catch ex As System.Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("73").Capturado Then
                    .Item("73").Total = .Item("73").Cap1
                Else
                End If
            End With
        Catch ex As System.Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unpaid-hours deduction writes concept 77, the same key the union dues method writes, so
    ''' whichever of the two runs later for a worker decides the final Total.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Total is reset first so an uncaptured 77 ends at zero, unlike the copy-only
                    ' methods, which leave Total untouched.
                    mCONCEPTOS.Item("77").Total = 0
                    If mCONCEPTOS.Item("77").Capturado Then
                        If mCONCEPTOS.Item("77").Cap1 <> 0 Then
                            ' Cap1 is hours: daily salary over an 8-hour day times the hours; e.g.
                            ' SueldoDiario 480 and Cap1 3 give 60 × 3 = 180.
                            mCONCEPTOS.Item("77").Total = (.SueldoDiario / 8) * mCONCEPTOS.Item("77").Cap1
                        End If
                        ' A nonzero Cap2 is a fixed amount that overrides the hour-based figure
                        ' because it is assigned last; with Cap1 3 and Cap2 250 the Total is 250.
                        If mCONCEPTOS.Item("77").Cap2 <> 0 Then
                            mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap2
                        End If
                    End If
                End With
            End With
        Catch ex As System.Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function

    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("85").Capturado Then
                    .Item("85").Total = .Item("85").Cap1
                Else
                End If
            End With
        Catch ex As System.Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("86").Capturado Then
                    .Item("86").Total = .Item("86").Cap1
                Else
                End If
            End With
        Catch ex As System.Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("87").Capturado Then
                    .Item("87").Total = .Item("87").Cap1
                Else
                End If
            End With
        Catch ex As System.Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concepts 90 and 91 are separate keys filled the same way, each from its own capture.
    ''' </summary>
    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("90").Capturado Then
                    .Item("90").Total = .Item("90").Cap1
                Else
                End If
            End With
        Catch ex As System.Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Da de alta concepto 91
    ''' </summary>
    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("91").Capturado Then
                    .Item("91").Total = .Item("91").Cap1
                Else
                End If
            End With
        Catch ex As System.Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overdraft deduction ignores Capturado: Cap1 is always overwritten with what
    ''' CLS_CONCEPTO.GetSobreGiro returns, and Total copies it, so a hand capture for 99 does not
    ''' survive.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' Inside With mPERIODO the dotted SecuenciaActual and Clave belong to the
                        ' period, while the worker key is spelled out through mTRABAJADOR.
                        mCONCEPTOS.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, .SecuenciaActual, .Clave)
                        mCONCEPTOS.Item("99").Total = mCONCEPTOS.Item("99").Cap1
                    End With
                End With
            End With
        Catch ex As System.Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cash-payment rounding: TOTA is rounded to whole units, the removed fraction is stored in
    ''' REDO and the same fraction is added to DEDU; this must run after TOTA and DEDU hold their
    ''' final values.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim VL_REDO As Double

        Try
            With mCONCEPTOS
                ' UCase makes the match case-insensitive; any other payment type leaves TOTA, REDO
                ' and DEDU unchanged.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    '"TOTA"
                    VL_REDO = Round(.Item("TOTA").Total, 0)
                    ' Math.Round with no mode rounds halves to even, so 1234.50 becomes 1234 and
                    ' 1235.50 becomes 1236. The difference is signed: TOTA 1234.56 rounds to 1235
                    ' and gives −0.44, while TOTA 1234.40 gives +0.40.
                    VL_REDO = .Item("TOTA").Total - VL_REDO
                    ' Rounding the difference to cents strips floating-point residue left by the
                    ' subtraction, e.g. 0.39999999 becomes 0.40.
                    VL_REDO = Round(VL_REDO, 2)
                    .Item("REDO").Total = VL_REDO
                    ' TOTA is rounded again here because VL_REDO no longer holds the rounded
                    ' total, having been overwritten by the difference.
                    .Item("TOTA").Total = Round(.Item("TOTA").Total, 0)

                    ' DEDU moves by the signed REDO: a round-up to 1235 lowers it by 0.44, a
                    ' round-down to 1234 raises it by 0.40. A second call finds TOTA whole, so
                    ' REDO becomes 0 and DEDU does not change again.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As System.Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function
#Region "CONTADORES"

    ''' <summary>
    ''' Days counters: DAGU and DPTU take only a captured Cap1, and nothing is computed for them
    ''' when they are not captured.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DAGU").Capturado Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                Else
                End If
            End With

        Catch ex As System.Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DPTU").Capturado Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                Else
                End If
            End With
        Catch ex As System.Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unexcused absence days: unless captured, counts this worker's type F rows in gdtFALTAS
    ''' within the period window, caps weekly payroll at 6, and stores the count in both Cap1 and
    ''' Total. Overridable, so a derived formula class can replace it.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim wCAD As String
        Dim wFECHA_INICIAL As Date
        Dim wFECHA_FINAL As Date
        Dim VL_NUM_FALTAS As Integer = 0

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            ' When PagoVigencia is anything but "NO", nothing is computed and
                            ' DIASF keeps its prior Cap1 and Total.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                ' Type "A" counts over the period's cut-off dates; any other value
                                ' uses the period's own start and end.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    wFECHA_INICIAL = .FechaCorteInicial
                                    wFECHA_FINAL = .FechaCorteFinal
                                Else
                                    wFECHA_INICIAL = .FechaInicial
                                    wFECHA_FINAL = .FechaFinal
                                End If

                                ' If the worker's last movement falls inside the window, counting
                                ' starts there, so earlier absences are dropped; e.g. a window of
                                ' days 1 to 15 with a last movement on day 10 counts only days 10
                                ' to 15. Both bounds are inclusive.
                                If mTRABAJADOR.FechaUltimoMov >= wFECHA_INICIAL And mTRABAJADOR.FechaUltimoMov <= wFECHA_FINAL Then
                                    wFECHA_INICIAL = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' The filter is a DataTable.Select expression with the bounds
                                ' written as day/month/year text, and the worker key is trimmed
                                ' before being quoted into it.
                                wCAD = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " &
                                       "(fha194>='" & Format(wFECHA_INICIAL, "dd/MM/yyyy") & "' and " _
                                     & "fha194<='" & Format(wFECHA_FINAL, "dd/MM/yyyy") & "') and " _
                                     & "(tipo ='F')"
                                ' Each matching row counts as one day; the rows are not inspected
                                ' for duration.
                                VL_NUM_FALTAS = gdtFALTAS.Select(wCAD).Length
                                ' Only ClaveTipoNomina "1" is capped: e.g. 8 matching rows give 6,
                                ' while another payroll type keeps 8.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And VL_NUM_FALTAS > 6 Then
                                    'SEMANAL NO PUEDE EXCEDER DE 6 FALTAS
                                    VL_NUM_FALTAS = 6
                                End If
                                ' Cap1 gets the count as well as Total, so the two agree
                                ' afterwards as they do for a captured value.
                                mCONCEPTOS.Item("DIASF").Cap1 = VL_NUM_FALTAS
                                mCONCEPTOS.Item("DIASF").Total = VL_NUM_FALTAS
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As System.Exception
            ' A failure such as an invalid filter expression raises before Cap1 and Total are
            ' written, so DIASF keeps its earlier values.
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Paternity leave days: same window logic as DIASF but without the PagoVigencia gate, counted
    ''' over gdtAUSENTISMOSc rows of type PP, with no cap.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim wCAD As String
        Dim wFECHA_INICIAL As Date
        Dim wFECHA_FINAL As Date
        Dim VL_NUM_PERMISOS As Integer = 0

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            ' Uses the absence cut-off setting, not the disability one, to choose
                            ' between cut-off dates and period dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                wFECHA_INICIAL = .FechaCorteInicial
                                wFECHA_FINAL = .FechaCorteFinal
                            Else
                                wFECHA_INICIAL = .FechaInicial
                                wFECHA_FINAL = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= wFECHA_INICIAL And mTRABAJADOR.FechaUltimoMov <= wFECHA_FINAL Then
                                wFECHA_INICIAL = mTRABAJADOR.FechaUltimoMov
                            End If
                            wCAD = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " &
                                   "(fha194>='" & Format(wFECHA_INICIAL, "dd/MM/yyyy") & "' and " _
                                 & "fha194<='" & Format(wFECHA_FINAL, "dd/MM/yyyy") & "') and " _
                                 & "(tipo ='PP')"
                            ' Row count is the day count; with 5 PP rows in the window, Cap1 and
                            ' Total become 5 whatever the payroll type.
                            VL_NUM_PERMISOS = gdtAUSENTISMOSc.Select(wCAD).Length
                            mCONCEPTOS.Item("DPXP").Cap1 = VL_NUM_PERMISOS
                            mCONCEPTOS.Item("DPXP").Total = VL_NUM_PERMISOS
                        End If
                    End With
                End With
            End With
        Catch ex As System.Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim wCAD As String
        Dim wFECHA_INICIAL As Date
        Dim wFECHA_FINAL As Date
        Dim VL_NUM_INCAPACIDAD As Integer = 0

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            ' As in DIASF, nothing is computed unless PagoVigencia is "NO".
                            If gPARAMS02.PagoVigencia = "NO" Then
                                ' TipoCorteIncapacidades, not the absence setting, picks cut-off
                                ' or period dates here.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    wFECHA_INICIAL = .FechaCorteInicial
                                    wFECHA_FINAL = .FechaCorteFinal
                                Else
                                    wFECHA_INICIAL = .FechaInicial
                                    wFECHA_FINAL = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= wFECHA_INICIAL And mTRABAJADOR.FechaUltimoMov <= wFECHA_FINAL Then
                                    wFECHA_INICIAL = mTRABAJADOR.FechaUltimoMov
                                End If
                                wCAD = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(wFECHA_INICIAL, "dd/MM/yyyy") & "' and FECHA<='" & Format(wFECHA_FINAL, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                                VL_NUM_INCAPACIDAD = gdtINCAPACIDADES.Select(wCAD).Length
                                ' The cap goes by the first letter of Categoria, not by
                                ' ClaveTipoNomina as in DIASF: "S" limits the count to 6.
                                If Mid(.Categoria, 1, 1) = "S" And VL_NUM_INCAPACIDAD > 6 Then
                                    'SEMANAL NO PUEDE EXCEDER DE 6 FALTAS
                                    VL_NUM_INCAPACIDAD = 6
                                End If
                                ' The 15-day limit applies only when all three hold: category
                                ' starting with "Q", CategoriaFactor "C" and PagoConfianza set;
                                ' e.g. 18 rows give 15, but with PagoConfianza off they stay 18.
                                If Mid(.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And VL_NUM_INCAPACIDAD > 15 Then
                                    'CONFIANZA NO PUEDE EXCEDER DE 15 FALTAS
                                    VL_NUM_INCAPACIDAD = 15
                                End If
                                mCONCEPTOS.Item("DINCAP").Cap1 = VL_NUM_INCAPACIDAD
                                mCONCEPTOS.Item("DINCAP").Total = VL_NUM_INCAPACIDAD
                            End If

                        End If
                    End With
                End With
            End With
        Catch ex As System.Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Maternity disability days: the same as DINCAP except rows must have clasificacion M, so no
    ''' row counts toward both maternity and general illness.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim wCAD As String
        Dim wFECHA_INICIAL As Date
        Dim wFECHA_FINAL As Date
        Dim VL_NUM_INCAPACIDAD As Integer = 0

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    wFECHA_INICIAL = .FechaCorteInicial
                                    wFECHA_FINAL = .FechaCorteFinal
                                Else
                                    wFECHA_INICIAL = .FechaInicial
                                    wFECHA_FINAL = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= wFECHA_INICIAL And mTRABAJADOR.FechaUltimoMov <= wFECHA_FINAL Then
                                    wFECHA_INICIAL = mTRABAJADOR.FechaUltimoMov
                                End If
                                wCAD = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(wFECHA_INICIAL, "dd/MM/yyyy") & "' and FECHA<='" & Format(wFECHA_FINAL, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                                VL_NUM_INCAPACIDAD = gdtINCAPACIDADES.Select(wCAD).Length
                                ' Same caps as DINCAP; the 6-day and 15-day limits never both
                                ' apply because they need different first letters.
                                If Mid(.Categoria, 1, 1) = "S" And VL_NUM_INCAPACIDAD > 6 Then
                                    'SEMANAL NO PUEDE EXCEDER DE 6 FALTAS
                                    VL_NUM_INCAPACIDAD = 6
                                End If
                                If Mid(.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And VL_NUM_INCAPACIDAD > 15 Then
                                    'CONFIANZA NO PUEDE EXCEDER DE 15 FALTAS
                                    VL_NUM_INCAPACIDAD = 15
                                End If
                                ' Cap1 and Total receive the count after capping, so a capped
                                ' maternity count never shows the raw row total.
                                mCONCEPTOS.Item("DIASM").Cap1 = VL_NUM_INCAPACIDAD
                                mCONCEPTOS.Item("DIASM").Total = VL_NUM_INCAPACIDAD
                            End If

                        End If
                    End With
                End With
            End With
        Catch ex As System.Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function


#End Region
End Class
