' Calculates payroll deductions and absence-day counts for one worker in one period, writing each
' result into the Total (and sometimes Cap1) of an entry in the concept collection, keyed by code
' strings such as "58A" or "DIASF". When an entry is marked Capturado, its captured Cap values
' usually take priority over any computation. Several methods read totals that other methods must
' already have produced (PERC, DVIG, DPEND, SEPD, DAUS, 56, TOTA, DEDU), so the caller's order of
' calls matters. Shared inputs come from the globals gPARAMS02, gdtDATOsEXTRAS, gdtFALTAS and
' gdtINCAPACIDADES. Each method catches its own exceptions and shows them in a message box, so a
' failure leaves that entry as it stood and the run goes on.
Imports System.Windows.Forms
Partial Public Class CLS_VALMEVEL
    Implements I_FORMULARIO

    ''' <summary>
    ''' Results go into the collection entries rather than being returned; no return value is ever
    ''' assigned, so each of these functions returns Nothing.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' When captured, a nonzero Cap1 becomes the Total and a zero Cap1 gives 0, so a
                ' captured entry always ends with a defined Total.
                If .Item("58A").Capturado Then
                    If .Item("58A").Cap1 <> 0 Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        .Item("58A").Total = 0
                    End If
                Else
                    ' Without a capture, Total is set only for category "S" with an annual PERC
                    ' accumulation of exactly zero. In every other case Total keeps whatever value
                    ' it held before this call. VB's And evaluates both sides, so the annual PERC
                    ' entry is looked up even when the category is not "S".
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And mANUALES.Item("PERC").AcumuladoAnual = 0 Then
                        .Item("58A").Total = gPARAMS02.InscripcionSindical
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

    Public Function d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Resetting to 0 first means an uncaptured entry ends at 0 rather than keeping a
                ' value from an earlier calculation.
                .Item("58B").Total = 0
                If .Item("58B").Capturado Then
                    If .Item("58B").Cap1 <> 0 Then
                        .Item("58B").Total = .Item("58B").Cap1
                    Else
                        .Item("58B").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_59_COMEDOREMPLEADOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lALIMENTO As Double = gPARAMS02.SalarioMinimoDf

            With mCONCEPTOS
                If .Item("59").Capturado Then
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    Else
                        .Item("59").Total = 0
                    End If
                Else
                    Dim lNUM_DIAS As Double
                    Dim lUSO As String = ""

                    ' Looks up the worker's extra-data row by key. The key is concatenated into
                    ' the filter text between single quotes.
                    Dim FILAS As DataRow() = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "'")

                    If FILAS.Length > 0 Then
                        ' With no row or a DBNull value, the flag stays "", and the check below
                        ' treats it as allowing the charge.
                        lUSO = IIf(Not IsDBNull(FILAS(0).Item("uso_comedor")), FILAS(0).Item("uso_comedor"), "")
                    End If

                    ' Requires three things: the comedor switch in gPARAMS02 is on, PERC for this
                    ' run is positive, and the first letter of the flag is not "N". Values like
                    ' "NO" or "n" block the charge, while "", "S" or any other text allow it. And
                    ' is not short-circuiting, so the PERC entry must exist even when the switch
                    ' is off.
                    If gPARAMS02.DescuentoComedor And .Item("PERC").Total > 0 And Mid(lUSO.Trim.ToUpper(), 1, 1) <> "N" Then
                        ' Counts the days to charge as DVIG + DPEND + SEPD minus DAUS, so those
                        ' four entries must already hold this run's totals.
                        lNUM_DIAS = .Item("DVIG").Total + .Item("DPEND").Total + .Item("SEPD").Total
                        lNUM_DIAS = lNUM_DIAS - .Item("DAUS").Total
                        ' Clamping happens before the payroll-type reductions, so the count can go
                        ' negative again below. The > 0 test at the end is what keeps the Total
                        ' from going negative.
                        lNUM_DIAS = IIf(lNUM_DIAS < 0, 0, lNUM_DIAS)

                        ' Payroll type 1 subtracts one day and type 2 subtracts two. For example,
                        ' 15 + 0 + 0 − 2 = 13 becomes 11 for type 2, giving Total = Alimentos ×
                        ' 11. A type 1 run with 1 day drops to 0 and charges nothing.
                        If mPERIODO.TipoNomina = 1 Then
                            lNUM_DIAS = lNUM_DIAS - 1
                        End If

                        If mPERIODO.TipoNomina = 2 Then
                            lNUM_DIAS = lNUM_DIAS - 2

                        End If

                        ' If the conditions above are not met, Total is left untouched.
                        .Item("59").Total = IIf(lNUM_DIAS > 0, gPARAMS02.Alimentos * lNUM_DIAS, 0)
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

    Public Function d_60A_SEGVIDAMONT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same reset-then-capture pattern as 58B: an uncaptured entry always ends at 0.
                .Item("60A").Total = 0
                If .Item("60A").Capturado Then
                    If .Item("60A").Cap1 <> 0 Then
                        .Item("60A").Total = .Item("60A").Cap1
                    Else
                        .Item("60A").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGVIDAMONT_() : " & ex.Message)
        End Try
    End Function

    Public Function d_61_ANTICIPO_SUELDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Cap1 is multiplied by the daily salary and Cap2 is added as a fixed amount.
                    ' For example, a salary of 300 with Cap1 = 2 and Cap2 = 50 gives 650. This is
                    ' always recomputed, whether or not the entry is captured.
                    .Item("61").Total = mTRABAJADOR.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    Public Function d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Takes the first nonzero of Cap1, Cap2, Cap3 in that order. If all three are
                ' zero, Total keeps its previous value.
                If .Item("65").Cap1 <> 0 Then
                    .Item("65").Total = .Item("65").Cap1
                ElseIf .Item("65").Cap2 <> 0 Then
                    .Item("65").Total = .Item("65").Cap2
                ElseIf .Item("65").Cap3 <> 0 Then
                    .Item("65").Total = .Item("65").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    Public Function d_65A_Descuento_Tintoreria_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS

                ' Only a captured entry changes Total; otherwise the previous value stays.
                If .Item("65A").Capturado Then
                    If .Item("65A").Cap1 <> 0 Then
                        .Item("65A").Total = .Item("65A").Cap1
                    Else
                        .Item("65A").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_Descuento_Tintoreria_ :  : " & ex.Message)
        End Try
    End Function

    Public Function d_65B_Retroactivo_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same shape as 61: Cap1 times the daily salary plus Cap2. For example, 3 × 200 +
                ' 10 = 610.
                .Item("65B").Total = .Item("65B").Cap1 * mTRABAJADOR.SueldoDiario + .Item("65B").Cap2
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try
    End Function

    Public Function d_65C_DescuentoLlamadas_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Total is copied straight from Cap1 on every call, so a zero Cap1 clears any
                ' earlier value.
                .Item("65C").Total = .Item("65C").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function

    Public Function d_65E_ReposicionTarjeta_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Copies Cap1 into Total unconditionally, as in 65C.
                .Item("65E").Total = .Item("65E").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65E_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function

    Public Function d_66_SEGURO_VIVIENDA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    With mANUALES
                        ' Everything depends on entry 56 already having a nonzero Total for this
                        ' run. When it is zero, this deduction is forced to 0.
                        If mCONCEPTOS.Item("56").Total <> 0 Then
                            ' Captured values use the first nonzero of Cap1, Cap2, Cap3. When all
                            ' are zero, the final branch assigns Cap1, which gives 0.
                            If mCONCEPTOS.Item("66").Capturado Then
                                If mCONCEPTOS.Item("66").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                ElseIf mCONCEPTOS.Item("66").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap2
                                ElseIf mCONCEPTOS.Item("66").Cap3 <> 0 Then
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap3
                                Else
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                End If
                            Else
                                ' Inside the nested With blocks, the bare .Item refers to
                                ' mANUALES, so the bimonthly accumulation is read from the annual
                                ' collection and not from this run's concepts.
                                If (.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit) Then
                                    ' Below the policy amount, the end of a bimester charges the
                                    ' remainder and the start charges the full amount, ignoring
                                    ' what has accumulated. Any other period also charges the
                                    ' remainder. For example, a policy of 15 with 10 accumulated
                                    ' charges 5, or 15 at the start of a bimester. At or above the
                                    ' policy amount, it charges 0.
                                    If mPERIODO.IsBimestreFin Then
                                        mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - .Item("66").AcumuladoBimestral
                                    ElseIf mPERIODO.IsBimestreInicio Then
                                        mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit
                                    Else
                                        mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - .Item("66").AcumuladoBimestral
                                    End If
                                Else
                                    mCONCEPTOS.Item("66").Total = 0
                                End If
                            End If
                        Else
                            mCONCEPTOS.Item("66").Total = 0
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_69_NotasConsumo_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("69").Total = .Item("69").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function

    Public Function d_73_CuotaEMME_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("73").Total = .Item("73").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

    Public Function d_85_ReposicionTarjetaVales_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("85").Total = .Item("85").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    Public Function d_86_ReposicionTarjetaNomina_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("86").Total = .Item("86").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    Public Function d_99_SobreGiro_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' Cap1 is overwritten with the value from CLS_CONCEPTO.GetSobreGiro for
                        ' this worker, current sequence and period key, so any captured Cap1 is
                        ' replaced. Total then mirrors it.
                        mCONCEPTOS.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim(), mPERIODO.SecuenciaActual, mPERIODO.Clave)
                        mCONCEPTOS.Item("99").Total = mCONCEPTOS.Item("99").Cap1
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

    Public Function d_REDO_REDONDEO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Rounding applies only when the trimmed payment type equals "EFECTIVO", compared
                ' without regard to case. Other payment types leave TOTA, REDO and DEDU unchanged.
                If UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                    Dim TOTA As Double
                    Dim REDO As Double

                    ' Math.Round to zero decimals uses banker's rounding by default, so 1234.5
                    ' becomes 1234 while 1235.5 becomes 1236.
                    TOTA = Math.Round(.Item("TOTA").Total, 0)
                    ' REDO is the original total minus the rounded one. For 1234.56, rounding
                    ' gives 1235 and REDO = −0.44; for 1234.40 it gives 1234 and REDO = 0.40.
                    REDO = .Item("TOTA").Total - TOTA
                    REDO = Math.Round(REDO, 2)

                    .Item("REDO").Total = REDO
                    ' TOTA and DEDU must already hold their final values before this runs. TOTA is
                    ' overwritten with the whole amount, and DEDU is adjusted by REDO, so a
                    ' rounding up lowers DEDU. Running this twice would add a second adjustment to
                    ' DEDU.
                    .Item("TOTA").Total = TOTA
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overridable, so a derived class can replace this count. The four methods below follow the
    ''' same structure.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim num_dias As Integer = 0

                        ' A captured entry uses Cap1 as the day count directly, and no table
                        ' lookup happens.
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            ' Days are counted only when PagoVigencia is "NO". In any other case
                            ' Total keeps its prior value.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim lFECHA As DateTime
                                Dim lFECHA_FIN As DateTime
                                Dim lCADENA_FALTAS As String
                                ' The absence cut setting chooses the window. "A" uses the
                                ' period's cut dates, and any other value uses the period's start
                                ' and end dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    lFECHA = mPERIODO.FechaCorteInicial
                                    lFECHA_FIN = mPERIODO.FechaCorteFinal
                                Else
                                    lFECHA = mPERIODO.FechaInicial
                                    lFECHA_FIN = mPERIODO.FechaFinal
                                End If

                                ' If the worker's last movement date falls inside the window,
                                ' counting starts from that date instead. Absences before that
                                ' movement are therefore excluded.
                                If mTRABAJADOR.FechaUltimoMov >= lFECHA And mTRABAJADOR.FechaUltimoMov <= lFECHA_FIN Then
                                    lFECHA = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' The filter matches this worker's key, fha194 within the window
                                ' (both ends inclusive) and tipo 'F'. Dates are written into the
                                ' filter text as dd/MM/yyyy.
                                lCADENA_FALTAS = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(lFECHA, "dd/MM/yyyy") & "'" _
                                                                     & " and fha194<='" & Format(lFECHA_FIN, "dd/MM/yyyy") & "') and (tipo ='F')"
                                ' Each matching row counts as one day, so duplicate rows for the
                                ' same date are counted twice.
                                num_dias = gdtFALTAS.Select(lCADENA_FALTAS).Length

                                ' For payroll type "1", the count is capped at 6. For example, 8
                                ' matching rows give 6.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And num_dias > 6 Then num_dias = 6
                                ' The count is stored in both Cap1 and Total, so later steps can
                                ' read either field.
                                mCONCEPTOS.Item("DIASF").Cap1 = num_dias

                                mCONCEPTOS.Item("DIASF").Total = num_dias
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DINCAP_DiasIncapacidadEG(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim num_dias As Integer = 0

                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim lFECHA As DateTime
                                Dim lFECHA_FIN As DateTime
                                Dim lCADENA_INCAPACIDADES As String
                                ' Incapacity windows follow the separate incapacity cut setting,
                                ' not the absence one.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    lFECHA = mPERIODO.FechaCorteInicial
                                    lFECHA_FIN = mPERIODO.FechaCorteFinal
                                Else
                                    lFECHA = mPERIODO.FechaInicial
                                    lFECHA_FIN = mPERIODO.FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= lFECHA And mTRABAJADOR.FechaUltimoMov <= lFECHA_FIN Then
                                    lFECHA = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' Uses the incapacity table with its CLAVE_TRABAJADOR and FECHA
                                ' columns, restricted to tipo 'I'.
                                lCADENA_INCAPACIDADES = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(lFECHA, "dd/MM/yyyy") & "'" _
                                                        & " and FECHA<='" & Format(lFECHA_FIN, "dd/MM/yyyy") & "') and (tipo ='I')"

                                num_dias = gdtINCAPACIDADES.Select(lCADENA_INCAPACIDADES).Length

                                ' For payroll type "1", any count of 6 or more becomes 7, while
                                ' the sibling counts cap at 6. So 6 gives 7 and 9 gives 7, while 5
                                ' stays 5.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And num_dias >= 6 Then num_dias = 7

                                mCONCEPTOS.Item("DINCAP").Cap1 = num_dias
                                mCONCEPTOS.Item("DINCAP").Total = num_dias
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim num_dias As Integer = 0

                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim lFECHA As DateTime
                                Dim lFECHA_FIN As DateTime
                                Dim lCADENA_INCAPACIDADES As String
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    lFECHA = mPERIODO.FechaCorteInicial
                                    lFECHA_FIN = mPERIODO.FechaCorteFinal
                                Else
                                    lFECHA = mPERIODO.FechaInicial
                                    lFECHA_FIN = mPERIODO.FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= lFECHA And mTRABAJADOR.FechaUltimoMov <= lFECHA_FIN Then
                                    lFECHA = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' Same incapacity table and window as DINCAP, but only rows with
                                ' tipo 'M' are counted.
                                lCADENA_INCAPACIDADES = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(lFECHA, "dd/MM/yyyy") & "'" _
                                                        & " and FECHA<='" & Format(lFECHA_FIN, "dd/MM/yyyy") & "') and (tipo ='M')"

                                num_dias = gdtINCAPACIDADES.Select(lCADENA_INCAPACIDADES).Length

                                ' Payroll type "1" caps this count at 6.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And num_dias > 6 Then num_dias = 6
                                mCONCEPTOS.Item("DIASM").Cap1 = num_dias
                                mCONCEPTOS.Item("DIASM").Total = num_dias
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DIAST_DiasIncapacidadRT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim num_dias As Integer = 0

                        If mCONCEPTOS.Item("DIAST").Capturado Then
                            mCONCEPTOS.Item("DIAST").Total = mCONCEPTOS.Item("DIAST").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim lFECHA As DateTime
                                Dim lFECHA_FIN As DateTime
                                Dim lCADENA_INCAPACIDADES As String
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    lFECHA = mPERIODO.FechaCorteInicial
                                    lFECHA_FIN = mPERIODO.FechaCorteFinal
                                Else
                                    lFECHA = mPERIODO.FechaInicial
                                    lFECHA_FIN = mPERIODO.FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= lFECHA And mTRABAJADOR.FechaUltimoMov <= lFECHA_FIN Then
                                    lFECHA = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' Counts incapacity rows with tipo 'T' over the same window rules
                                ' as DINCAP.
                                lCADENA_INCAPACIDADES = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(lFECHA, "dd/MM/yyyy") & "'" _
                                                        & " and FECHA<='" & Format(lFECHA_FIN, "dd/MM/yyyy") & "') and (tipo ='T')"


                                num_dias = gdtINCAPACIDADES.Select(lCADENA_INCAPACIDADES).Length

                                ' Payroll type "1" caps this count at 6, like DIASF.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And num_dias > 6 Then num_dias = 6

                                mCONCEPTOS.Item("DIAST").Cap1 = num_dias
                                mCONCEPTOS.Item("DIAST").Total = num_dias
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DIASO_DiasPermisoSolidario(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim num_dias As Integer = 0

                        If mCONCEPTOS.Item("DIASO").Capturado Then
                            mCONCEPTOS.Item("DIASO").Total = mCONCEPTOS.Item("DIASO").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim lFECHA As DateTime
                                Dim lFECHA_FIN As DateTime
                                Dim lCADENA_FALTAS As String
                                ' Uses the absence table and absence cut setting like DIASF, but
                                ' counts tipo 'O' rows instead of 'F'.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    lFECHA = mPERIODO.FechaCorteInicial
                                    lFECHA_FIN = mPERIODO.FechaCorteFinal
                                Else
                                    lFECHA = mPERIODO.FechaInicial
                                    lFECHA_FIN = mPERIODO.FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= lFECHA And mTRABAJADOR.FechaUltimoMov <= lFECHA_FIN Then
                                    lFECHA = mTRABAJADOR.FechaUltimoMov
                                End If

                                lCADENA_FALTAS = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(lFECHA, "dd/MM/yyyy") & "'" _
                                                                     & " and fha194<='" & Format(lFECHA_FIN, "dd/MM/yyyy") & "') and (tipo ='O')"
                                num_dias = gdtFALTAS.Select(lCADENA_FALTAS).Length

                                ' Payroll type "1" caps the count at 6; the result is stored in
                                ' both Cap1 and Total.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And num_dias > 6 Then num_dias = 6
                                mCONCEPTOS.Item("DIASO").Cap1 = num_dias
                                mCONCEPTOS.Item("DIASO").Total = num_dias
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function
End Class
