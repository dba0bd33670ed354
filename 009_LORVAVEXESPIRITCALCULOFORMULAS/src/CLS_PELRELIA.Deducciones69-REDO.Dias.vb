' Computes payroll deduction amounts and day counts for one worker in one period, with each method
' reading and writing entries of the concept collection keyed by concept code. Results travel only
' through those collection entries, and no method assigns its Object return value. Most deductions
' copy the captured Cap1 into Total when the concept is marked captured, and otherwise leave Total
' as it was. A few methods derive amounts from the worker's daily salary and company, or from the
' overdraft lookup on CLS_CONCEPTO. The day methods count rows in global DataTables that fall
' inside the period's cut window, optionally start from the worker's last movement date, and cap
' the count by payroll type or period category. Each method traps its own exceptions and shows
' them in a message box, so any values written before the failure stay in place.
#Region "Importaciones"

Imports System.Math
Imports System.Windows.Forms

Imports LORVAVEX.ESPIRIT.CLS_CONCEPTO
Imports LORVAVEX.ESPIRIT.CLS_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.CLS_COMPANIA
Imports LORVAVEX.ESPIRIT.CLS_PERFIL
Imports LORVAVEX.ESPIRIT.CLS_PERIODO
Imports LORVAVEX.ESPIRIT.CLS_TRABAJADOR

#End Region

Partial Public Class CLS_PELRELIA

    Implements I_FORMULARIO

#Region "Conceptos"


    ''' <summary>
    ''' Dues for concept 77, applied to workers whose type code starts with SM. A captured amount
    ''' wins. Otherwise the amount depends on the company key, and companies other than 001, 002 and
    ''' 004 leave Total unchanged. d_77_HrsNoLaboradas_ also writes item 77, so whichever of the two
    ''' runs last decides its Total.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' mCONCEPTOS is named explicitly here because the inner With binds the leading
                    ' dot to the worker, not to the collection.
                    If mCONCEPTOS.Item("77").Capturado = True Then
                        mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1
                    Else
                        ' Mid takes the first two characters of the trimmed type. A shorter code
                        ' simply fails the comparison instead of throwing.
                        If (Mid(.TipoTrabajador.Trim, 1, 2) = "SM") Then
                            If (.ClaveCompania.Trim = "001") Or (.ClaveCompania.Trim = "002") Then
                                ' Five percent of the daily salary times the DNOM total, which
                                ' must already hold its value when this runs. Example:
                                ' SueldoDiario 400 and DNOM 7 give 400 × 0.05 × 7 = 140.
                                mCONCEPTOS.Item("77").Total = .SueldoDiario * 0.05 * mCONCEPTOS.Item("DNOM").Total
                            End If
                            If .ClaveCompania.Trim = "004" Then
                                ' Company 004 gets a fixed amount that does not depend on salary
                                ' or DNOM.
                                mCONCEPTOS.Item("77").Total = 284
                            End If
                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            ' A failure is only reported, and the concept keeps whatever Total it had before the
            ' exception.
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Concept 78 is capture-only. When it is not captured, Total is not reset and keeps its prior
    ''' value.
    ''' </summary>
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS
                If .Item("78").Capturado = True Then
                    .Item("78").Total = .Item("78").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 78A follows the same capture-only rule, with no computed fallback.
    ''' </summary>
    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS
                If .Item("78A").Capturado = True Then
                    .Item("78A").Total = .Item("78A").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Concept 79 takes its amount solely from Cap1 when captured.
    ''' </summary>
    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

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

    ''' <summary>
    ''' Concept 80 is capture-only, and an uncaptured concept keeps its previous Total.
    ''' </summary>
    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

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

    ''' <summary>
    ''' Concept 81 copies Cap1 to Total only when Capturado is True.
    ''' </summary>
    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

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
    ''' <summary>
    ''' Concept 82 uses the same capture-only copy.
    ''' </summary>
    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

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
    ''' <summary>
    ''' Concept 83 uses the same capture-only copy as 82.
    ''' </summary>
    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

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

    ''' <summary>
    ''' Concept 84 is filled only from captured input.
    ''' </summary>
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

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
    ''' Concept 84A is filled only from captured input, like 84.
    ''' </summary>
    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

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
    ''' <summary>
    ''' Concept 69 is capture-only, and nothing here derives a value for it.
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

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

    ''' <summary>
    ''' Concept 73 copies the captured Cap1 and otherwise is left alone.
    ''' </summary>
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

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
    ''' Concept 77 is computed from captured hours or a captured amount. Total is zeroed first, so
    ''' an uncaptured concept always ends at zero, unlike the capture-only methods that keep their
    ''' prior Total.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS

                With mTRABAJADOR

                    mCONCEPTOS.Item("77").Total = 0

                    If mCONCEPTOS.Item("77").Capturado Then

                        If mCONCEPTOS.Item("77").Cap1 <> 0D Then
                            ' Cap1 is read as hours priced at one eighth of the daily salary.
                            ' Example: SueldoDiario 400 and Cap1 3 give 50 × 3 = 150.
                            mCONCEPTOS.Item("77").Total = (.SueldoDiario / 8) * mCONCEPTOS.Item("77").Cap1
                        End If
                        ' A nonzero Cap2 is taken as a direct amount. Because it is checked
                        ' second, it overrides the hour-based figure.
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
    ''' Concept 85 is capture-only.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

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

    ''' <summary>
    ''' Concept 86 is capture-only, like 85.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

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

    ''' <summary>
    ''' Concept 87 copies the captured Cap1 and otherwise keeps its prior Total.
    ''' </summary>
    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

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


    ''' <summary>
    ''' Concept 90 is taken from the captured amount only.
    ''' </summary>
    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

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
    ''' Concept 91 repeats the concept 90 pattern for its own key.
    ''' </summary>
    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mCONCEPTOS

                If .Item("91").Capturado = True Then
                    .Item("91").Total = .Item("91").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try

    End Function



    ''' <summary>
    ''' Concept 99 is recomputed on every call from CLS_CONCEPTO.GetSobreGiro. Capturado is never
    ''' consulted, so any captured Cap1 is overwritten.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mCONCEPTOS

                With mTRABAJADOR
                    With mPERIODO

                        ' Inside the With mPERIODO block, .SecuenciaActual and .Clave resolve to
                        ' the period, which is why the worker key is qualified explicitly. Cap1
                        ' and Total end up equal.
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
    ''' Cash rounding for workers whose TipoPago, trimmed and upper-cased, equals EFECTIVO. It must
    ''' run after TOTA and DEDU hold their values, because it rewrites both. Other payment types
    ''' leave TOTA, DEDU and REDO untouched.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Round to zero decimals sends exact halves to the nearest even whole number,
                    ' so 1234.5 becomes 1234 and 1235.5 becomes 1236.
                    Dim lENT As Double = Round(.Item("TOTA").Total, 0)
                    ' The remainder is signed. A TOTA of 1234.67 rounds to 1235 and leaves -0.33,
                    ' while 1234.30 rounds to 1234 and leaves 0.30.
                    Dim lDEC As Double = .Item("TOTA").Total - lENT
                    ' Rounding the remainder to cents removes floating-point residue left by the
                    ' subtraction.
                    lDEC = Round(lDEC, 2)
                    .Item("REDO").Total = lDEC

                    ' TOTA becomes a whole amount. A second call would then find a zero remainder,
                    ' overwrite REDO with 0 and add nothing to DEDU.
                    .Item("TOTA").Total = lENT
                    ' This line must follow the REDO assignment, so that the current remainder is
                    ' added rather than an older REDO. Example: 1234.30 adds 0.30 to DEDU, and
                    ' 1234.67 subtracts 0.33.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Conceptos dias"

    ''' <summary>
    ''' DAGU days come only from capture, and nothing here computes them.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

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

    ''' <summary>
    ''' DPTU days are likewise capture-only.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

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
    ''' Counts DIASF days as rows with tipo F in gdtFALTAS for this worker inside the period's cut
    ''' window. A captured value wins. The count runs only when PagoVigencia is NO.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim cadenaSQL As String
                        Dim lNumDiasF As Integer = 0
                        Dim lFechaInicioCorte As Date
                        Dim lFechaFinCorte As Date

                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else

                            ' Any PagoVigencia other than NO skips the count entirely, leaving
                            ' DIASF's Cap1 and Total as they were.
                            If gPARAMS02.PagoVigencia = "NO" Then

                                ' TipoCorteAusentismo A selects the period's cut dates, and any
                                ' other value uses the period's start and end dates. Both bounds
                                ' come from mPERIODO through the innermost With.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    lFechaInicioCorte = .FechaCorteInicial
                                    lFechaFinCorte = .FechaCorteFinal
                                Else
                                    lFechaInicioCorte = .FechaInicial
                                    lFechaFinCorte = .FechaFinal
                                End If

                                ' When the worker's last movement date lies inside the window,
                                ' counting starts there, so earlier rows are ignored. Example: a
                                ' window from the 1st to the 15th with FechaUltimoMov on the 10th
                                ' counts only the 10th through the 15th.
                                If mTRABAJADOR.FechaUltimoMov >= lFechaInicioCorte And mTRABAJADOR.FechaUltimoMov <= lFechaFinCorte Then
                                    lFechaInicioCorte = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' Doubling single quotes keeps a key containing an apostrophe from
                                ' breaking the filter expression. Both date bounds are inclusive
                                ' and are written as day/month/year text.
                                cadenaSQL = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                            "(fha194>='" & Format(lFechaInicioCorte, "dd/MM/yyyy") & "' and " &
                            "fha194<='" & Format(lFechaFinCorte, "dd/MM/yyyy") & "') and " &
                            "(tipo ='F')"

                                ' Each matching row counts as one day, so two rows for the same
                                ' date count as two.
                                lNumDiasF = gdtFALTAS.Select(cadenaSQL).Length + 0

                                ' Payroll type 1 is capped at six days, and other payroll types
                                ' keep the full count. Example: 8 matching rows on type 1 yield 6.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And lNumDiasF > 6 Then
                                    lNumDiasF = 6
                                End If

                                ' Cap1 mirrors the computed count, so Cap1 and Total agree after a
                                ' non-captured run.
                                mCONCEPTOS.Item("DIASF").Cap1 = lNumDiasF
                                mCONCEPTOS.Item("DIASF").Total = lNumDiasF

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
    ''' Counts DPXP days as rows with tipo PP in gdtAUSENTISMOSc. Unlike DIASF, it runs whatever
    ''' PagoVigencia holds and applies no cap.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim cadenaSQL As String
                        Dim lNumDiasF As Integer = 0
                        Dim lFechainicioCorte As Date
                        Dim lFechafinCorte As Date

                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else

                            ' Uses the same absence cut setting as DIASF to choose between the cut
                            ' dates and the period dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                lFechainicioCorte = .FechaCorteInicial
                                lFechafinCorte = .FechaCorteFinal
                            Else
                                lFechainicioCorte = .FechaInicial
                                lFechafinCorte = .FechaFinal
                            End If

                            ' Shifts the window start to the worker's last movement date when that
                            ' date falls inside it, as DIASF does.
                            If mTRABAJADOR.FechaUltimoMov >= lFechainicioCorte And mTRABAJADOR.FechaUltimoMov <= lFechafinCorte Then
                                lFechainicioCorte = mTRABAJADOR.FechaUltimoMov
                            End If

                            cadenaSQL = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                                            "(fha194>='" & Format(lFechainicioCorte, "dd/MM/yyyy") & "' and " &
                                            "fha194<='" & Format(lFechafinCorte, "dd/MM/yyyy") & "') and " &
                                            "(tipo ='PP')"

                            ' No cap follows this count, unlike DIASF and the two disability
                            ' counts.
                            lNumDiasF = gdtAUSENTISMOSc.Select(cadenaSQL).Length + 0
                            mCONCEPTOS.Item("DPXP").Cap1 = lNumDiasF
                            mCONCEPTOS.Item("DPXP").Total = lNumDiasF

                        End If

                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try

    End Function

    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim cadenaSQL As String
                        Dim lNumDiasI As Integer = 0
                        Dim lFechaInicialIncap As Date
                        Dim lFechaFinalIncap As Date

                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then

                                ' The window follows TipoCorteIncapacidades, which is separate
                                ' from the absence cut setting used by DIASF and DPXP.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    lFechaInicialIncap = .FechaCorteInicial
                                    lFechaFinalIncap = .FechaCorteFinal
                                Else
                                    lFechaInicialIncap = .FechaInicial
                                    lFechaFinalIncap = .FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= lFechaInicialIncap And mTRABAJADOR.FechaUltimoMov <= lFechaFinalIncap Then
                                    lFechaInicialIncap = mTRABAJADOR.FechaUltimoMov
                                End If

                                cadenaSQL = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                                                "(FECHA>='" & Format(lFechaInicialIncap, "dd/MM/yyyy") & "' and " &
                                                "FECHA<='" & Format(lFechaFinalIncap, "dd/MM/yyyy") & "') and " &
                                                "(tipo ='I') and " &
                                                "(clasificacion = 'E')"

                                ' Bounds are inclusive, and each matching row adds one day.
                                lNumDiasI = gdtINCAPACIDADES.Select(cadenaSQL).Length

                                ' Period categories starting with S cap the count at six. For
                                ' example, 9 matching rows become 6.
                                If Microsoft.VisualBasic.Mid(mPERIODO.Categoria, 1, 1) = "S" And lNumDiasI > 6 Then
                                    lNumDiasI = 6
                                End If

                                ' Categories starting with Q cap at fifteen only when the worker's
                                ' CategoriaFactor is C and PagoConfianza is set. Other workers in
                                ' a Q period keep the full count.
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                                    If lNumDiasI > 15 Then lNumDiasI = 15
                                End If

                                mCONCEPTOS.Item("DINCAP").Cap1 = lNumDiasI
                                mCONCEPTOS.Item("DINCAP").Total = lNumDiasI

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
    ''' DIASM follows DINCAP step for step but selects clasificacion M, under the same PagoVigencia
    ''' and capture rules.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                      ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim cadenaSQL As String
                        Dim lNumDiasI As Integer = 0
                        Dim lFechaInicialIncap As Date
                        Dim lFechaFinalIncap As Date

                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then

                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    lFechaInicialIncap = .FechaCorteInicial
                                    lFechaFinalIncap = .FechaCorteFinal
                                Else
                                    lFechaInicialIncap = .FechaInicial
                                    lFechaFinalIncap = .FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= lFechaInicialIncap And mTRABAJADOR.FechaUltimoMov <= lFechaFinalIncap Then
                                    lFechaInicialIncap = mTRABAJADOR.FechaUltimoMov
                                End If

                                cadenaSQL = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                                                "(FECHA>='" & Format(lFechaInicialIncap, "dd/MM/yyyy") & "' and " &
                                                "FECHA<='" & Format(lFechaFinalIncap, "dd/MM/yyyy") & "') and " &
                                                "(tipo ='I') and " &
                                                "(clasificacion = 'M')"

                                lNumDiasI = gdtINCAPACIDADES.Select(cadenaSQL).Length


                                If Microsoft.VisualBasic.Mid(mPERIODO.Categoria, 1, 1) = "S" And lNumDiasI > 6 Then
                                    lNumDiasI = 6
                                End If

                                ' Unlike DINCAP, this Q cap does not check CategoriaFactor, so
                                ' every worker in a Q period is held to fifteen days when
                                ' PagoConfianza is set.
                                If Microsoft.VisualBasic.Mid(mPERIODO.Categoria, 1, 1) = "Q" And gPARAMS02.PagoConfianza Then
                                    If lNumDiasI > 15 Then lNumDiasI = 15
                                End If

                                ' Cap1 and Total both receive the capped count.
                                mCONCEPTOS.Item("DIASM").Cap1 = lNumDiasI
                                mCONCEPTOS.Item("DIASM").Total = lNumDiasI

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
