' Computes payroll concept values for one worker and one period, and writes each result into the
' shared concept collection under its concept code. Most methods copy the captured amount Cap1
' into Total when the concept is flagged Capturado and otherwise leave Total as it was. A few
' derive the value instead: union dues from the daily salary and the DNOM total, unworked hours
' from the daily salary, the overdraft from CLS_CONCEPTO.GetSobreGiro, cash rounding that rewrites
' TOTA and DEDU, and day counts that count matching rows in global absence and incapacity tables
' within a date window. Methods that read other concepts (DNOM, TOTA, DEDU) need those concepts
' computed before them. Every method catches its own exceptions and shows them in a message box,
' so the payroll run continues with whatever Total already held.
Imports System.Windows.Forms

Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.TABLAS

Partial Public Class CLS_CRYSTAL_MELTANIA
    Implements I_FORMULARIO

#Region "SECCION 3.- NOMINA"


#Region "GRUPO 8.- INGRESOS - DEDUCCIONES SINDICALES"

#Region "77 CUOTA_SINDICAL_MUSICOS"

    ''' <summary>
    ''' Writes concept 77 for this worker. A captured value wins outright. Otherwise only workers
    ''' whose trimmed TipoTrabajador starts with "SM" get a computed amount, and it depends on the
    ''' company key. For any other worker or company, Total is not assigned here, so it keeps its
    ''' prior value. d_77_HrsNoLaboradas_ further down also writes concept 77, so whichever of the
    ''' two runs later sets the final value.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("77").Capturado Then
                        mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1
                    Else
                        ' Mid returns a shorter string when the type has fewer than two
                        ' characters, so a one-character type never matches and no exception is
                        ' raised.
                        If Mid(.TipoTrabajador.Trim, 1, 2) = "SM" Then
                            If .ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Then
                                ' The amount is 5% of the daily salary times the DNOM total, so
                                ' DNOM must already be computed. Example: a salary of 400 and a
                                ' DNOM of 7 give 400 * 0.05 * 7 = 140.
                                mCONCEPTOS.Item("77").Total = .SueldoDiario * 0.05 * mCONCEPTOS.Item("DNOM").Total
                            End If

                            If .ClaveCompania.Trim = "004" Then
                                ' The company "004" amount is fixed and ignores the salary, the
                                ' period and DNOM.
                                mCONCEPTOS.Item("77").Total = 284 '284 por mes
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "78 ESTACIONAMIENTO"

    ''' <summary>
    ''' Captured concepts take Cap1 as their total. When the concept is not captured, nothing is
    ''' assigned, so a Total set earlier in the run, or left from a previous run, stays. The same
    ''' pattern repeats in most of the methods below.
    ''' </summary>
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

#End Region

#Region "78A PAGO BOLETOS AVION"

    ''' <summary>
    ''' Pass-through for concept 78A: Cap1 becomes Total only when the value is captured.
    ''' </summary>
    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

#End Region

#Region "79 AGUINALDO SINDICATO"

    ''' <summary>
    ''' Pass-through for concept 79: there is no calculation, only the captured amount.
    ''' </summary>
    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

#End Region

#Region "80 AYUDA PROGRANA FAMILIAR"

    ''' <summary>
    ''' Pass-through for concept 80: a value that is not captured leaves Total untouched.
    ''' </summary>
    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

#End Region

#Region "81 MULTA SINDICAL"

    ''' <summary>
    ''' Pass-through for concept 81: Total copies Cap1 when Capturado is set.
    ''' </summary>
    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

#End Region

#Region "82 GASTOS MEDICOS MENORES"

    ''' <summary>
    ''' Pass-through for concept 82, with the same capture-only rule.
    ''' </summary>
    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

#End Region

#Region "83 GASTOS MEDICOS MAYORES"

    ''' <summary>
    ''' Pass-through for concept 83, with the same capture-only rule.
    ''' </summary>
    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

#End Region

#Region "84 DUPLICADO GAFETE"

    ''' <summary>
    ''' Pass-through for concept 84: only a captured Cap1 is carried into Total.
    ''' </summary>
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

#End Region

#Region "84A LITE SUPPORT"

    ''' <summary>
    ''' Pass-through for concept 84A, with the same capture-only rule.
    ''' </summary>
    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

#End Region

#Region "69 NotasConsumo"

    ''' <summary>
    ''' Pass-through for concept 69: the captured Cap1 becomes Total.
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

#End Region

#Region "73 CuotaEMME"

    ''' <summary>
    ''' Pass-through for concept 73: the captured Cap1 becomes Total.
    ''' </summary>
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

#End Region

#End Region

#Region "GRUPO 10.- REPOSICIONES"

#Region "77 HrsNoLaboradas"

    ''' <summary>
    ''' Computes the value for unworked hours into concept 77. Unlike the pass-through methods, it
    ''' first clears Total, so an uncaptured or empty capture yields 0 rather than a stale value.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Resetting here means a capture with both Cap1 and Cap2 equal to zero also
                    ' ends at 0.
                    mCONCEPTOS.Item("77").Total = 0
                    If mCONCEPTOS.Item("77").Capturado Then

                        If mCONCEPTOS.Item("77").Cap1 <> 0 Then
                            ' Cap1 is treated as hours, priced at one eighth of the daily salary.
                            ' Example: a salary of 400 and Cap1 of 3 give 400 / 8 * 3 = 150.
                            mCONCEPTOS.Item("77").Total = mTRABAJADOR.SueldoDiario / 8 * mCONCEPTOS.Item("77").Cap1
                        End If

                        ' Cap2 is an explicit amount that overrides the hourly result, so when
                        ' both are non-zero, Cap2 is what remains.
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

#End Region

#Region "85 ReposicionTarjetaVales"

    ''' <summary>
    ''' Pass-through for concept 85, with the captured amount only.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

#End Region

#Region "86 ReposicionTarjetaNomina"

    ''' <summary>
    ''' Pass-through for concept 86, with the captured amount only.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

#End Region

#Region "87 FONDO FIJO"

    ''' <summary>
    ''' Pass-through for concept 87, with the captured amount only.
    ''' </summary>
    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

#End Region

#End Region

#Region "GRUPO 11.- DEVOLUCIONES"

#Region "90 DESC_ANTICIPO_NOMINA"

    ''' <summary>
    ''' Pass-through for concept 90: Total copies the captured Cap1.
    ''' </summary>
    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

#End Region

#Region "91 DESC_ANTICIPO_NOMINA"

    ''' <summary>
    ''' Pass-through for concept 91: Total copies the captured Cap1.
    ''' </summary>
    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

#End Region

#End Region


#Region "GRUPO 12.- FONACOT"

#Region "99 SobreGiro"

    ''' <summary>
    ''' Concept 99 ignores the capture flag. On each call it replaces Cap1 with the value returned
    ''' by CLS_CONCEPTO.GetSobreGiro for the trimmed worker key, the period's current sequence and
    ''' the period key. It then mirrors that value into Total, so any manual capture is overwritten.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

#End Region

#Region "84 REDONDEO"

    ''' <summary>
    ''' Rounds the net pay of cash-paid workers to a whole unit and records the difference as
    ''' concept REDO. It reads TOTA and adds to DEDU, so both must already be final when this runs.
    ''' For other payment types, none of the three concepts is touched.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim _NetoAntesDeRedondear As Double = 0
                Dim _NetoDespuesDeRedondear As Double = 0
                Dim _Redondeo As Double = 0

                ' The comparison is case-insensitive after trimming, so " efectivo " also matches.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    _NetoAntesDeRedondear = .Item("TOTA").Total
                    ' Math.Round with no mode rounds halves to the even integer. 1234.50 becomes
                    ' 1234 and 1235.50 becomes 1236, while 1234.56 becomes 1235.
                    _NetoDespuesDeRedondear = System.Math.Round(_NetoAntesDeRedondear, 0)
                    _Redondeo = _NetoAntesDeRedondear - _NetoDespuesDeRedondear
                    ' The difference is rounded to cents to drop floating-point noise. Example:
                    ' 1234.56 - 1235 gives -0.44, and 1234.40 - 1234 gives 0.40.
                    _Redondeo = System.Math.Round(_Redondeo, 2)

                    .Item("REDO").Total = _Redondeo
                    .Item("TOTA").Total = _NetoDespuesDeRedondear

                    ' REDO is positive when net pay is rounded down and negative when it is
                    ' rounded up, so adding it to DEDU raises or lowers deductions by the amount
                    ' removed from or added to TOTA. A second call finds TOTA already whole, so it
                    ' adds 0 to DEDU.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try


    End Function
#End Region


#Region "VARIABLES DE NOMINA"

#Region "DAGU DIAS AGUINALDO"    ''01-OK
    ''' <summary>
    ''' Pass-through for DAGU: the captured Cap1 becomes Total.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
#End Region
#Region "DPTU DIAS PARTICIPACION UTILIDADES"    ''02-OK

    ''' <summary>
    ''' Pass-through for DPTU: the captured Cap1 becomes Total.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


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

#End Region
#Region "DIASF DIAS FALTAS INJUSTIFICADAS"   ''03 (de tablas)
    ''' <summary>
    ''' Counts unjustified-absence days as the number of matching rows in gdtFALTAS for this worker
    ''' inside the period window. A captured value is used as is. The count is computed only when
    ''' gPARAMS02.PagoVigencia is "NO". Otherwise Total keeps its prior value. The method is
    ''' Overridable, so a subclass can replace the counting rule.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim _FechaBuscarInicio As Date
                        Dim _FechaBuscarFinal As Date
                        Dim _Expresion As String
                        Dim _Faltas As Integer = 0

                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                ' TipoCorteAusentismo "A" counts over the period's cutoff dates.
                                ' Any other value counts over the period's own start and end
                                ' dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    _FechaBuscarInicio = .FechaCorteInicial
                                    _FechaBuscarFinal = .FechaCorteFinal
                                Else
                                    _FechaBuscarInicio = .FechaInicial
                                    _FechaBuscarFinal = .FechaFinal
                                End If
                                ' When the worker's last movement date falls inside the window,
                                ' counting starts from that date. Example: a window from 01/03 to
                                ' 15/03 with a movement on 05/03 counts only 05/03 through 15/03.
                                ' A date outside the window leaves the window unchanged.
                                If mTRABAJADOR.FechaUltimoMov >= _FechaBuscarInicio And mTRABAJADOR.FechaUltimoMov <= _FechaBuscarFinal Then
                                    _FechaBuscarInicio = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' The filter selects this worker's rows of tipo F whose date lies
                                ' between the two dates, inclusive. The dates are written as
                                ' dd/MM/yyyy text inside the expression, and each matching row
                                ' counts as one day.
                                _Expresion = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(_FechaBuscarInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(_FechaBuscarFinal, "dd/MM/yyyy") & "') and (tipo ='F')"
                                _Faltas = gdtFALTAS.Select(_Expresion).Length

                                ' For ClaveTipoNomina "1", the count is capped at 6. For example,
                                ' 8 matching rows yield 6.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And _Faltas > 6 Then
                                    _Faltas = 6
                                End If

                                ' Cap1 is overwritten along with Total, so the computed count is
                                ' also what appears as the captured figure.
                                mCONCEPTOS.Item("DIASF").Cap1 = _Faltas
                                mCONCEPTOS.Item("DIASF").Total = _Faltas
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try

    End Function
#End Region
#Region "DPXP DIAS PERMISO PATERNIDAD"   ''05
    ''' <summary>
    ''' Counts paternity-leave days as the matching rows of tipo PP in gdtAUSENTISMOSc. It uses the
    ''' same window and last-movement rules as DIASF, but it does not check PagoVigencia and applies
    ''' no cap.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim _FechaBuscarInicio As Date
                        Dim _FechaBuscarFinal As Date
                        Dim _Expresion As String
                        Dim _DiasPP As Integer = 0

                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                _FechaBuscarInicio = .FechaCorteInicial
                                _FechaBuscarFinal = .FechaCorteFinal
                            Else
                                _FechaBuscarInicio = .FechaInicial
                                _FechaBuscarFinal = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= _FechaBuscarInicio And mTRABAJADOR.FechaUltimoMov <= _FechaBuscarFinal Then
                                _FechaBuscarInicio = mTRABAJADOR.FechaUltimoMov
                            End If

                            _Expresion = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(_FechaBuscarInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(_FechaBuscarFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            _DiasPP = gdtAUSENTISMOSc.Select(_Expresion).Length

                            mCONCEPTOS.Item("DPXP").Cap1 = _DiasPP
                            mCONCEPTOS.Item("DPXP").Total = _DiasPP
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function
#End Region
#Region "DINCAP DIAS INCAPACIDAD ENFERMEDAD GENERAL"   ''06
    ''' <summary>
    ''' Counts general-illness incapacity days (tipo I, clasificacion E) in gdtINCAPACIDADES. This
    ''' table uses the CLAVE_TRABAJADOR and FECHA columns, and the window is chosen by
    ''' TipoCorteIncapacidades rather than the absence setting. As with DIASF, nothing is computed
    ''' unless PagoVigencia is "NO".
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim _FechaBuscarInicio As Date
                        Dim _FechaBuscarFinal As Date
                        Dim _Expresion As String
                        Dim _Incapacidades As Integer = 0

                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else

                            If gPARAMS02.PagoVigencia = "NO" Then
                                '22-Abril-2015
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    _FechaBuscarInicio = .FechaCorteInicial
                                    _FechaBuscarFinal = .FechaCorteFinal
                                Else
                                    _FechaBuscarInicio = .FechaInicial
                                    _FechaBuscarFinal = .FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= _FechaBuscarInicio And mTRABAJADOR.FechaUltimoMov <= _FechaBuscarFinal Then
                                    _FechaBuscarInicio = mTRABAJADOR.FechaUltimoMov
                                End If

                                _Expresion = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(_FechaBuscarInicio, "dd/MM/yyyy") & "' and FECHA<='" & Format(_FechaBuscarFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                                _Incapacidades = gdtINCAPACIDADES.Select(_Expresion).Length

                                ' When the period category starts with "S", the count is capped at
                                ' 6.
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And _Incapacidades > 6 Then
                                    _Incapacidades = 6
                                End If
                                ' When the period category starts with "Q", the worker's
                                ' CategoriaFactor is "C" and PagoConfianza is set, the count is
                                ' capped at 15. Example: 18 rows become 15, but stay 18 when
                                ' PagoConfianza is off.
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And _Incapacidades > 15 Then
                                    _Incapacidades = 15
                                End If

                                mCONCEPTOS.Item("DINCAP").Cap1 = _Incapacidades
                                mCONCEPTOS.Item("DINCAP").Total = _Incapacidades
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function
#End Region
#Region "DIASM DIAS INCAPACIDAD MATERNIDAD"   ''07
    ''' <summary>
    ''' Counts maternity incapacity days with the same window, last-movement adjustment and caps as
    ''' DINCAP. Only the filter changes, to clasificacion M.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim _FechaBuscarInicio As Date
                        Dim _FechaBuscarFinal As Date
                        Dim _Expresion As String
                        Dim _Incapacidades As Integer = 0

                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else

                            If gPARAMS02.PagoVigencia = "NO" Then
                                '22-Abril-2015
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    _FechaBuscarInicio = .FechaCorteInicial
                                    _FechaBuscarFinal = .FechaCorteFinal
                                Else
                                    _FechaBuscarInicio = .FechaInicial
                                    _FechaBuscarFinal = .FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= _FechaBuscarInicio And mTRABAJADOR.FechaUltimoMov <= _FechaBuscarFinal Then
                                    _FechaBuscarInicio = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' This filter differs from the DINCAP filter only in clasificacion
                                ' = 'M'.
                                _Expresion = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(_FechaBuscarInicio, "dd/MM/yyyy") & "' and FECHA<='" & Format(_FechaBuscarFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                                _Incapacidades = gdtINCAPACIDADES.Select(_Expresion).Length

                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And _Incapacidades > 6 Then
                                    _Incapacidades = 6
                                End If
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And _Incapacidades > 15 Then
                                    _Incapacidades = 15
                                End If

                                mCONCEPTOS.Item("DIASM").Cap1 = _Incapacidades
                                mCONCEPTOS.Item("DIASM").Total = _Incapacidades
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

#End Region

End Class
