' Calculates payroll deduction and day-count concepts for one worker in one period. Each method
' writes the Cap1 and Total of entries in the concepts collection, which are looked up by concept
' code. Most methods only copy a manually captured amount (Cap1) into Total when Capturado is set,
' and otherwise leave Total as it was. The others derive values from the worker's salary, from
' other concepts (DNOM, TOTA, DEDU), from the gPARAMS02 settings, and from row counts in the
' global absence and disability tables within a date window. Call order matters: the union-dues
' formula reads DNOM, and rounding reads TOTA and DEDU. Every method catches its own exception and
' shows it in a message box tagged with a name, then returns normally, so the calculation run
' continues.
Option Explicit On

Imports CONSOFT
Imports System
Imports System.Math
Imports System.Data.OleDb
Imports LORVAVEX.MOD_TABLAS
Imports LORVAVEX.MOD_GLOBAL

Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.CONTROLES.DATOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBALES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_RENBERO_CV
    Implements I_FORMULARIO


    ''' <summary>
    ''' Union dues for musicians. These functions declare no return type and assign none, so callers
    ''' get Nothing; the result lives only in concept 77 of mCONCEPTOS.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' A captured amount overrides the formula, and Exit Try skips the rest.
                    ' Concept 77 is also written by d_77_HrsNoLaboradas_, so whichever of the two
                    ' runs last decides its Total.
                    If mCONCEPTOS.Item("77").Capturado = True Then
                        mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1
                        Exit Try
                    End If
                    ' Only worker types whose trimmed value starts with "SM" are affected. For any
                    ' other type, or for an SM worker in a company not listed below, Total keeps
                    ' whatever it held before.
                    If Mid(.TipoTrabajador.Trim, 1, 2) = "SM" Then
                        If .ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Then
                            ' Five percent of daily salary times the DNOM total, which must
                            ' already be computed. For example, SueldoDiario 300 and DNOM 15 give
                            ' 300 × 0.05 × 15 = 225.
                            mCONCEPTOS.Item("77").Total = .SueldoDiario * 0.05 * mCONCEPTOS.Item("DNOM").Total
                        End If
                        ' For this company the amount is a fixed 284, whatever the salary or day
                        ' count.
                        If .ClaveCompania.Trim = "004" Then
                            mCONCEPTOS.Item("77").Total = 284
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function

    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Pass-through pattern: when the concept was captured, its Total becomes the
                ' captured Cap1. When it was not, Total is left untouched, so any value set
                ' earlier survives.
                If .Item("78").Capturado = True Then
                    .Item("78").Total = .Item("78").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try
    End Function
    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same captured-amount pass-through for 78A; nothing is derived from the worker or
                ' period.
                If .Item("78A").Capturado = True Then
                    .Item("78A").Total = .Item("78A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try
    End Function

    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured-only deduction, the same as 78.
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
                ' Captured-only deduction; an uncaptured concept keeps its prior Total.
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
                ' Captured-only deduction.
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
                ' Captured-only deduction.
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
                ' Captured-only deduction.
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
                ' Captured-only deduction.
                If .Item("84").Capturado = True Then
                    .Item("84").Total = .Item("84").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function
    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured-only deduction for 84A.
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
                ' A single-line If with a continuation; the assignment below runs only when
                ' Capturado is True.
                If .Item("69").Capturado = True Then _
                .Item("69").Total = .Item("69").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A single-line If with a continuation, the same pass-through as concept 69.
                If .Item("73").Capturado = True Then _
                .Item("73").Total = .Item("73").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Total is reset first, so an uncaptured concept 77 ends at 0 here, unlike the
                    ' pass-through methods that leave Total alone.
                    mCONCEPTOS.Item("77").Total = 0
                    If mCONCEPTOS.Item("77").Capturado Then
                        ' Cap1 is read as hours and is charged at one eighth of the daily salary
                        ' per hour. For example, SueldoDiario 400 and Cap1 3 give 400 / 8 × 3 =
                        ' 150.
                        If mCONCEPTOS.Item("77").Cap1 <> 0 Then _
                        mCONCEPTOS.Item("77").Total = (.SueldoDiario / 8) * mCONCEPTOS.Item("77").Cap1
                        ' A nonzero Cap2 is a direct amount and replaces the hour-based result
                        ' because it is assigned second. With Cap1 3 and Cap2 120, Total ends at
                        ' 120.
                        If mCONCEPTOS.Item("77").Cap2 <> 0 Then _
                        mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap2
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured-only deduction.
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
                ' Captured-only deduction.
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
                ' Captured-only deduction.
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
                ' Captured-only deduction.
                If .Item("90").Capturado = True Then
                    .Item("90").Total = .Item("90").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function
    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS


                ' Captured-only deduction for concept 91.
                If .Item("91").Capturado = True Then
                    .Item("91").Total = .Item("91").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' Cap1 is always overwritten with the value returned for this worker's
                        ' trimmed key, the period's current sequence and the period key. Any
                        ' captured Cap1 is discarded, and Capturado is not checked.
                        mCONCEPTOS.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                        ' Total mirrors the looked-up amount, so concept 99 is recomputed on every
                        ' call.
                        mCONCEPTOS.Item("99").Total = mCONCEPTOS.Item("99").Cap1
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rounds the net total to whole currency units for cash-paid workers and books the difference
    ''' as a deduction. It must run after TOTA and DEDU hold their final values.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The comparison ignores case and surrounding spaces. For any other payment type,
                ' REDO, TOTA and DEDU are not touched.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with zero digits uses round-half-to-even, so 1234.50 becomes 1234
                    ' and 1235.50 becomes 1236.
                    Dim efectivo As Double = Math.Round(.Item("TOTA").Total, 0)
                    ' The remainder is positive when the total was rounded down and negative when
                    ' it was rounded up. It is rounded to cents to drop binary floating-point
                    ' noise.
                    Dim redondeo As Double = .Item("TOTA").Total - efectivo
                    redondeo = Math.Round(redondeo, 2)

                    ' Example: TOTA 1234.56 becomes 1235, so REDO is -0.44 and DEDU drops by 0.44.
                    ' With TOTA 1234.40, TOTA becomes 1234, REDO is 0.40 and DEDU rises by 0.40.
                    .Item("REDO").Total = redondeo
                    .Item("TOTA").Total = efectivo
                    ' Adding REDO to DEDU keeps the deductions in step with the net total, which
                    ' moved by the same amount in the opposite direction.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

#Region "CAPTURADOS"


    ''' <summary>
    ''' Captured-only day count for concept DAGU; uncaptured leaves Total as is.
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

    ''' <summary>
    ''' Captured-only day count for concept DPTU.
    ''' </summary>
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
    ''' Counts unjustified-absence days for the worker in the period's window, unless a value was
    ''' captured. It is Overridable, so a subclass can replace the rule.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim strFil As String
                        Dim fchi As Date
                        Dim fchf As Date
                        Dim Cap1 As Integer = 0
                        ' A captured day count wins, and Exit Try skips the table count.
                        If mCONCEPTOS.Item("DIASF").Capturado = True Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                            Exit Try
                        End If
                        'No haz calculo del incentivo si pertenece a la vigencia de beneficios
                        If gPARAMS02.PagoVigencia = "NO" Then
                            ' Setting "A" takes the cut-off window from the period. Any other
                            ' value uses the period's own start and end dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                fchi = .FechaCorteInicial
                                fchf = .FechaCorteFinal
                            Else
                                fchi = .FechaInicial   'Inicio de Quincena
                                fchf = .FechaFinal     'Final de quincena
                            End If
                            ' If the worker's last movement falls inside the window, counting
                            ' starts from that date, so days before it are not counted. For
                            ' example, a window of the 1st to the 15th with a movement on the 10th
                            ' counts from the 10th to the 15th.
                            If mTRABAJADOR.FechaUltimoMov >= fchi And mTRABAJADOR.FechaUltimoMov <= fchf Then fchi = mTRABAJADOR.FechaUltimoMov
                            ' Single quotes in the worker key are doubled so that the key stays
                            ' one literal inside the DataTable filter expression. Dates are
                            ' written as day/month/year text, and only rows of type F are matched.
                            strFil = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                              "(fha194>='" & Format(fchi, "dd/MM/yyyy") & "' and fha194<='" & Format(fchf, "dd/MM/yyyy") & "') " & _
                              "and (tipo ='F')"
                            ' The day count is the number of matching rows, and 0 when none match.
                            Cap1 = gdtFALTAS.Select(strFil).Length
                            ' For payroll type "1" the count is capped at 6. For example, 8
                            ' matching rows store 6; other payroll types keep the full count.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Cap1 > 6 Then Cap1 = 6
                            ' Cap1 and Total both receive the computed count.
                            mCONCEPTOS.Item("DIASF").Cap1 = Cap1
                            mCONCEPTOS.Item("DIASF").Total = Cap1
                        End If

                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts paternity-leave days (type PP) in the absence table. Unlike the other counts, it runs
    ''' regardless of PagoVigencia, and its result has no cap.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim strFil As String
                        Dim fchi As Date
                        Dim fchf As Date
                        Dim Cap1 As Integer = 0
                        ' A captured value short-circuits the count.
                        If mCONCEPTOS.Item("DPXP").Capturado = True Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                            Exit Try
                        End If

                        ' The window uses the absence cut-off setting, the same choice as DIASF.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            fchi = .FechaCorteInicial
                            fchf = .FechaCorteFinal
                        Else
                            fchi = .FechaInicial   'Inicio de Quincena
                            fchf = .FechaFinal     'Final de quincena
                        End If
                        ' The window start moves to the last movement date when that date lies
                        ' inside the window.
                        If mTRABAJADOR.FechaUltimoMov >= fchi And mTRABAJADOR.FechaUltimoMov <= fchf Then fchi = mTRABAJADOR.FechaUltimoMov
                        ' The filter has the same shape as DIASF, but it matches type PP and
                        ' queries a different global table.
                        strFil = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                          "(fha194>='" & Format(fchi, "dd/MM/yyyy") & "' and fha194<='" & Format(fchf, "dd/MM/yyyy") & "') " & _
                          "and (tipo ='PP')"
                        ' The stored result is the raw number of matching rows.
                        Cap1 = gdtAUSENTISMOSc.Select(strFil).Length
                        mCONCEPTOS.Item("DPXP").Cap1 = Cap1
                        mCONCEPTOS.Item("DPXP").Total = Cap1
                        Exit Try

                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts general-illness disability days (type I, classification E) for the period, unless a
    ''' value was captured or PagoVigencia is not "NO".
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim strFil As String
                        Dim fchi As Date
                        Dim fchf As Date
                        Dim Cap1 As Integer = 0
                        ' The captured value wins, and Exit Try skips the count.
                        If mCONCEPTOS.Item("DINCAP").Capturado = True Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                            Exit Try
                        End If

                        'No hagas calculo del incentivo si pertenece a la vigencia de beneficios
                        If gPARAMS02.PagoVigencia = "NO" Then
                            ' The disability window follows its own setting,
                            ' TipoCorteIncapacidades, not the absence setting.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                fchi = .FechaCorteInicial
                                fchf = .FechaCorteFinal
                            Else
                                fchi = .FechaInicial   'Inicio de Quincena
                                fchf = .FechaFinal     'Final de quincena
                            End If
                            ' The window starts at the last movement date when that date falls
                            ' inside the window.
                            If mTRABAJADOR.FechaUltimoMov >= fchi And mTRABAJADOR.FechaUltimoMov <= fchf Then fchi = mTRABAJADOR.FechaUltimoMov
                            ' This table uses the column names CLAVE_TRABAJADOR and FECHA, and it
                            ' filters on both type and classification.
                            strFil = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                              "(FECHA>='" & Format(fchi, "dd/MM/yyyy") & "' and FECHA<='" & Format(fchf, "dd/MM/yyyy") & "')" & _
                              " and (tipo ='I') and (clasificacion = 'E')"
                            Cap1 = gdtINCAPACIDADES.Select(strFil).Length

                            ' When the period category starts with "S", the count is capped at 6.
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And Cap1 > 6 Then Cap1 = 6
                            'Si son Confianza más de 15 Días
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" Then
                                If gPARAMS02.PagoConfianza Then
                                    If Cap1 > 15 Then Cap1 = 15
                                End If
                            End If
                            ' The capped count is stored in both Cap1 and Total.
                            mCONCEPTOS.Item("DINCAP").Cap1 = Cap1
                            mCONCEPTOS.Item("DINCAP").Total = Cap1

                        End If

                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts maternity disability days (type I, classification M) with the same window, the same
    ''' PagoVigencia gate and the same caps as DINCAP.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim strFil As String
                        Dim fchi As Date
                        Dim fchf As Date
                        Dim Cap1 As Integer = 0
                        ' A captured value short-circuits the count.
                        If mCONCEPTOS.Item("DIASM").Capturado = True Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                            Exit Try
                        End If

                        'No hagas calculo del incentivo si pertenece a la vigencia de beneficios
                        If gPARAMS02.PagoVigencia = "NO" Then
                            ' The window choice follows TipoCorteIncapacidades.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                fchi = .FechaCorteInicial
                                fchf = .FechaCorteFinal
                            Else
                                fchi = .FechaInicial   'Inicio de Quincena
                                fchf = .FechaFinal     'Final de quincena
                            End If
                            ' The window start moves to the last movement date when it falls
                            ' inside the window.
                            If mTRABAJADOR.FechaUltimoMov >= fchi And mTRABAJADOR.FechaUltimoMov <= fchf Then fchi = mTRABAJADOR.FechaUltimoMov
                            ' The only difference from DINCAP's filter is classification M.
                            strFil = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                              "(FECHA>='" & Format(fchi, "dd/MM/yyyy") & "' and FECHA<='" & Format(fchf, "dd/MM/yyyy") & "')" & _
                              " and (tipo ='I') and (clasificacion = 'M')"
                            ' The count is the number of matching rows, and 0 when none match.
                            Cap1 = gdtINCAPACIDADES.Select(strFil).Length

                            ' A period category starting with "S" caps the count at 6.
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And Cap1 > 6 Then Cap1 = 6
                            'Si son Confianza más de 15 Días
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" Then
                                ' The 15-day cap requires PagoConfianza, together with a category
                                ' starting with "Q" and CategoriaFactor "C".
                                If gPARAMS02.PagoConfianza Then
                                    If Cap1 > 15 Then Cap1 = 15
                                End If
                            End If
                            ' The capped count goes to both Cap1 and Total.
                            mCONCEPTOS.Item("DIASM").Cap1 = Cap1
                            mCONCEPTOS.Item("DIASM").Total = Cap1

                        End If

                    End With
                End With
            End With


        Catch ex As Exception
            ' Errors are shown with the method name, and the method returns without rethrowing.
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

#End Region
End Class
