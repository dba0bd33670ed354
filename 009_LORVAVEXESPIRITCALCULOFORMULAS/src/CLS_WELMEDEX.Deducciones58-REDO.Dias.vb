' Computes a run of deductions and day counts for one worker in one period by writing the Total
' (and sometimes Cap1) of entries in the mCONCEPTOS collection. Most deduction methods follow one
' pattern: when the entry's Capturado flag is set, its Cap1 value becomes the Total; otherwise a
' rule built from gPARAMS02 settings, worker fields or other concepts' Totals applies. Several
' methods read Totals written elsewhere ("PERC", "DVIG", "DAUS", "56", "TOTA", "DEDU"), so those
' must already be computed when these run. The day-count methods count matching rows in the global
' DataTables gdtFALTAS, gdtAUSENTISMOSc and gdtINCAPACIDADES over a date window. Every method
' catches its own exceptions, shows them in a message box and returns, keeping any Totals already
' written.
Imports LORVAVEX.ESPIRIT.CL_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_SISTEMAS
Imports MinetraLogic

Partial Public Class CLS_WELMEDEX
    Implements I_FORMULARIO


    '****************************************************************************
    '                       CONCEPTOS
    '****************************************************************************

    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Total becomes Cap1 when "58" is flagged Capturado, since the zero branch also yields
        ' Cap1's value. An uncaptured worker whose CategoriaFactor is not "S" keeps whatever Total
        ' "58" already held.
        Try
            With mCONCEPTOS
                If .Item("58").Capturado Then  'si fue editado
                    If .Item("58").Cap1 <> 0 Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        .Item("58").Total = 0
                    End If
                Else
                    ' CategoriaFactor is trimmed first, so " S " also matches; the comparison is
                    ' case-sensitive, so "s" does not.
                    If Trim(mTRABAJADOR.CategoriaFactor) = "S" Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same Capturado rule as "58". The uncaptured rule also depends on the annual accumulation in
    ''' mANUALES, which must be loaded before this runs.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("58A").Capturado Then  'si fue editado
                    If .Item("58A").Cap1 <> 0 Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        .Item("58A").Total = 0
                    End If
                Else
                    ' VB's And evaluates both sides, so the "PERC" lookup in mANUALES always runs.
                    ' The fee applies only while "PERC" has accumulated 0 for the year; once the
                    ' accumulation is nonzero, the uncaptured Total is left unchanged.
                    If Trim(mTRABAJADOR.CategoriaFactor) = "S" And mANUALES.Item("PERC").AcumuladoAnual = 0 Then
                        .Item("58A").Total = gPARAMS02.InscripcionSindical
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

    Public Function d_58B_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The reset makes an uncaptured "58B" end at 0 instead of keeping an earlier
                ' value, unlike "58" and "58A".
                .Item("58B").Total = 0
                If .Item("58B").Capturado Then  'si fue editado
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

    ''' <summary>
    ''' Captured values win as elsewhere. Otherwise the amount is gPARAMS02.Alimentos times a day
    ''' count built from "DVIG", "DPEND", "SEPD" and "DAUS". Those Totals, and "PERC", must already
    ''' be set for this period.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim SM As Double
                        SM = gPARAMS02.SalarioMinimoDf
                        If mCONCEPTOS.Item("59").Capturado Then  'si fue editado
                            If mCONCEPTOS.Item("59").Cap1 <> 0 Then
                                mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap1
                            Else
                                mCONCEPTOS.Item("59").Total = 0
                            End If
                        Else
                            Dim dias As Double
                            Dim usoComedor As String = ""
                            ' Looks up the worker's extra-data row by trimmed Clave; only the
                            ' first match is read. With no match, usoComedor stays "".
                            Dim dr() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "'")
                            ' A DBNull column is treated like a missing row, giving "".
                            If dr.Length > 0 Then usoComedor = IIf(IsDBNull(dr(0)("uso_comedor")) = False, dr(0)("uso_comedor"), "")

                            ' All three must hold: DescuentoComedor enabled, a positive "PERC"
                            ' Total, and uso_comedor not starting with "N" (case-insensitive). An
                            ' empty or missing uso_comedor passes, so workers without extra data
                            ' are charged. When any condition fails, "59" keeps its prior Total.
                            If gPARAMS02.DescuentoComedor And mCONCEPTOS.Item("PERC").Total > 0 And Mid(usoComedor.Trim.ToUpper, 1, 1) <> "N" Then
                                ' Example: DVIG 15, DPEND 0, SEPD 0, DAUS 2 gives 13 days.
                                ' TipoNomina 1 then takes it to 12, and the Total is 12 ×
                                ' Alimentos.
                                dias = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
                                dias = dias - mCONCEPTOS.Item("DAUS").Total
                                dias = IIf(dias < 0, 0, dias)
                                If mPERIODO.TipoNomina = 1 Then 'quincenal
                                    dias = dias - 1
                                End If
                                If mPERIODO.TipoNomina = 2 Then 'semanal
                                    dias = dias - 2
                                End If
                                ' Any day count of 0 or below produces a Total of 0, never a
                                ' negative charge.
                                mCONCEPTOS.Item("59").Total = IIf(dias > 0, gPARAMS02.Alimentos * dias, 0)
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

    Function d_60A_SEGVIDAMONT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Reset first, so "60A" is nonzero only when captured with a nonzero Cap1.
                .Item("60A").Total = 0
                If .Item("60A").Capturado Then  'si fue editado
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

    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Cap1 is a number of days and Cap2 a flat amount. Example: SueldoDiario 300,
                    ' Cap1 2, Cap2 50 gives 300 × 2 + 50 = 650. No Capturado check applies; the
                    ' formula always runs.
                    .Item("61").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("61").Cap1 + mCONCEPTOS.Item("61").Cap2
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The first nonzero of Cap1, Cap2, Cap3 wins, in that order. Example: Cap1 0, Cap2
                ' 120, Cap3 80 gives 120. When all three are 0, the Total is left as it was.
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

    Function d_65A_Descuento_Tintoreria_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                ' Only a captured entry changes the Total. Uncaptured "65A" keeps its previous
                ' value, and mSALDOS is not read.
                If .Item("65A").Capturado Then  'si fue editado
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

    Public Function d_65B_Retroactivo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same days-times-SueldoDiario-plus-amount formula as "61". Example: Cap1 3,
                ' SueldoDiario 200, Cap2 10 gives 610.
                .Item("65B").Total = .Item("65B").Cap1 * mTRABAJADOR.SueldoDiario + .Item("65B").Cap2
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try
    End Function

    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Cap1 is copied straight to the Total with no Capturado check, so a zero Cap1
                ' clears it.
                .Item("65C").Total = .Item("65C").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function

    Public Function d_65E_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Direct copy of Cap1, as for "65C".
                .Item("65E").Total = .Item("65E").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65E_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function

    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    ' "66" is charged only when concept "56" has a nonzero Total for this period,
                    ' so "56" must be computed first. Otherwise "66" is forced to 0 even if
                    ' captured.
                    If .Item("56").Total <> 0 Then
                        If .Item("66").Capturado Then  'si fue editado
                            ' For a captured entry the first nonzero of Cap1, Cap2, Cap3 is used.
                            ' When all are zero the final branch assigns Cap1, which is 0.
                            If .Item("66").Cap1 <> 0 Then
                                .Item("66").Total = .Item("66").Cap1
                            ElseIf .Item("66").Cap2 <> 0 Then
                                .Item("66").Total = .Item("66").Cap2
                            ElseIf .Item("66").Cap3 <> 0 Then
                                .Item("66").Total = .Item("66").Cap3
                            Else
                                .Item("66").Total = .Item("66").Cap1
                            End If
                        Else
                            ' Charges only the shortfall between the PolizaSeguroInfonavit amount
                            ' and what "66" has accumulated in the current bimester. Once the
                            ' accumulation reaches or passes the amount, the Total is 0.
                            If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then   'falta abonar
                                ' IsBimestreFin is tested before IsBimestreInicio, so a period
                                ' flagged as both charges the remainder. Example: amount 15,
                                ' accumulated 10 gives 5 at the end or mid-bimester. At the start
                                ' it gives the full 15 whatever the accumulation.
                                If mPERIODO.IsBimestreFin Then
                                    .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                                ElseIf mPERIODO.IsBimestreInicio Then
                                    .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit
                                Else
                                    .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                                End If
                            Else
                                .Item("66").Total = 0
                            End If
                        End If
                    Else
                        .Item("66").Total = 0
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Direct copy of Cap1 with no Capturado check.
                .Item("69").Total = .Item("69").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)

        End Try
    End Function

    Function d_73_SeguroCroc_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Fixed amount of 33 for workers whose trimmed CategoriaFactor is "S"; every other
                ' worker gets 0. gPARAMS02 is not consulted.
                .Item("73").Total = 0
                If Trim(mTRABAJADOR.CategoriaFactor) = "S" Then
                    .Item("73").Total = 33
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_SeguroCroc_ : " & ex.Message)
        End Try
    End Function

    Function d_77_ServiCroc_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same pattern as "73" with a fixed 2.5.
                .Item("77").Total = 0
                If Trim(mTRABAJADOR.CategoriaFactor) = "S" Then
                    .Item("77").Total = 2.5
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_SeguroCroc_ : " & ex.Message)
        End Try
    End Function


    Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Direct copy of Cap1, as for "86" below.
                .Item("85").Total = .Item("85").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)

        End Try
    End Function

    Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Direct copy of Cap1 with no Capturado check.
                .Item("86").Total = .Item("86").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)

        End Try
    End Function

    Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' Inside the nested With blocks a leading dot binds to the innermost one,
                        ' mPERIODO. So .Clave here is the period's Clave, while the worker's key
                        ' is passed explicitly. The amount from GetSobreGiro is kept in Cap1 and
                        ' copied to the Total.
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
    ''' Only workers whose TipoPago is "EFECTIVO" (trimmed, case-insensitive) are rounded. This must
    ''' run after "TOTA" and "DEDU" hold their final values, because it rewrites both.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    Dim valF As Double
                    Dim valD As Double
                    ' Math.Round with no mode rounds halves to the even integer, so 1234.5 becomes
                    ' 1234 and 1235.5 becomes 1236. Example: TOTA 1234.56 gives valF 1235 and valD
                    ' -0.44, which is then rounded to cents.
                    valF = Math.Round(.Item("TOTA").Total, 0)
                    valD = .Item("TOTA").Total - valF
                    valD = Math.Round(valD, 2)
                    .Item("REDO").Total = valD
                    .Item("TOTA").Total = valF
                    ' Adding REDO to "DEDU" keeps the totals consistent. A negative REDO (net
                    ' rounded up) lowers deductions by the same cents that "TOTA" gained. A
                    ' positive REDO raises them by what "TOTA" lost.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    '****************************************************************************
    '*                     CONCEPTOS CONDICIONADOS
    '****************************************************************************

    Public Overridable Function c_DIASF_DiasFaltaInjustificada(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' A captured entry copies Cap1 to the Total. Otherwise the count is computed only when
        ' PagoVigencia is "NO"; with any other setting an uncaptured "DIASF" is left unchanged.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim nDiasFalta As Integer
                        nDiasFalta = 0
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim queryXD As String
                                Dim cFechaInicial As Date, cFechaFinal As Date
                                ' TipoCorteAusentismo "A" counts over the period's cut dates; any
                                ' other value counts over its own start and end dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then  'tipo corte ausentismos (anterior)
                                    cFechaInicial = mPERIODO.FechaCorteInicial
                                    cFechaFinal = mPERIODO.FechaCorteFinal
                                Else
                                    cFechaInicial = mPERIODO.FechaInicial
                                    cFechaFinal = mPERIODO.FechaFinal
                                End If
                                ' If the worker's last movement falls inside the window, counting
                                ' starts from that date. Earlier absences therefore do not count.
                                ' Example: a window of 1 to 15 with a movement on the 10th counts
                                ' from the 10th.
                                If mTRABAJADOR.FechaUltimoMov >= cFechaInicial And mTRABAJADOR.FechaUltimoMov <= cFechaFinal Then
                                    cFechaInicial = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' Both ends are inclusive and dates are written as dd/MM/yyyy text
                                ' in the filter. Each matching row of tipo 'F' for the trimmed
                                ' worker key counts as one day.
                                queryXD = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(cFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(cFechaFinal, "dd/MM/yyyy") & "') and (tipo ='F')"
                                nDiasFalta = gdtFALTAS.Select(queryXD).Length

                                ' For ClaveTipoNomina "1" the count is capped at 6. Example: 8
                                ' matching rows give 6.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And nDiasFalta > 6 Then  'quincenal
                                    nDiasFalta = 6
                                End If

                                ' The count goes into Cap1 as well as the Total, so both fields
                                ' hold the same figure after an automatic calculation.
                                mCONCEPTOS.Item("DIASF").Cap1 = nDiasFalta
                                mCONCEPTOS.Item("DIASF").Total = nDiasFalta
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DPXP_DiasPermisoPaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Unlike the other counts, paternity days are counted whether or not PagoVigencia is "NO".
        ' They are read from gdtAUSENTISMOSc rows of tipo 'PP' and are not capped for any payroll
        ' type.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim nPPaternidad As Integer
                        nPPaternidad = 0
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            Dim queryXD As String
                            Dim cFechaInicial As Date, cFechaFinal As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                cFechaInicial = mPERIODO.FechaCorteInicial
                                cFechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                cFechaInicial = mPERIODO.FechaInicial
                                cFechaFinal = mPERIODO.FechaFinal
                            End If
                            ' Same rule as absences: a last movement inside the window moves the
                            ' start date forward to it.
                            If mTRABAJADOR.FechaUltimoMov >= cFechaInicial And mTRABAJADOR.FechaUltimoMov <= cFechaFinal Then
                                cFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            queryXD = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(cFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(cFechaFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            nPPaternidad = gdtAUSENTISMOSc.Select(queryXD).Length
                            mCONCEPTOS.Item("DPXP").Cap1 = nPPaternidad
                            mCONCEPTOS.Item("DPXP").Total = nPPaternidad
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts tipo 'I' rows in gdtINCAPACIDADES for the worker, with the same Capturado and
    ''' PagoVigencia gates as "DIASF". The window follows TipoCorteIncapacidades, and the columns
    ''' used are CLAVE_TRABAJADOR and FECHA.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'incapacidades
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim nDiasIncapacidadEG As Integer
                        nDiasIncapacidadEG = 0
                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim queryXD As String
                                Dim cFechaInicial As Date, cFechaFinal As Date
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    cFechaInicial = mPERIODO.FechaCorteInicial
                                    cFechaFinal = mPERIODO.FechaCorteFinal
                                Else
                                    cFechaInicial = mPERIODO.FechaInicial
                                    cFechaFinal = mPERIODO.FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= cFechaInicial And mTRABAJADOR.FechaUltimoMov <= cFechaFinal Then
                                    cFechaInicial = mTRABAJADOR.FechaUltimoMov
                                End If
                                queryXD = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(cFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(cFechaFinal, "dd/MM/yyyy") & "') and (tipo ='I')"
                                nDiasIncapacidadEG = gdtINCAPACIDADES.Select(queryXD).Length

                                ' For ClaveTipoNomina "1", a count of 6 or more is set to 7.
                                ' Example: 6 rows give 7 and 9 rows give 7, while 5 rows stay 5.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And nDiasIncapacidadEG >= 6 Then  'quincenal
                                    nDiasIncapacidadEG = 7
                                End If


                                mCONCEPTOS.Item("DINCAP").Cap1 = nDiasIncapacidadEG
                                mCONCEPTOS.Item("DINCAP").Total = nDiasIncapacidadEG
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
    ''' Same flow as "DINCAP" but counts tipo 'M' rows, and caps differently for ClaveTipoNomina
    ''' "1".
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'incapacidades
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim nDiasIncapacidadM As Integer
                        nDiasIncapacidadM = 0
                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim queryXD As String
                                Dim cFechaInicial As Date, cFechaFinal As Date
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    cFechaInicial = mPERIODO.FechaCorteInicial
                                    cFechaFinal = mPERIODO.FechaCorteFinal
                                Else
                                    cFechaInicial = mPERIODO.FechaInicial
                                    cFechaFinal = mPERIODO.FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= cFechaInicial And mTRABAJADOR.FechaUltimoMov <= cFechaFinal Then
                                    cFechaInicial = mTRABAJADOR.FechaUltimoMov
                                End If
                                queryXD = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(cFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(cFechaFinal, "dd/MM/yyyy") & "') and (tipo ='M')"
                                nDiasIncapacidadM = gdtINCAPACIDADES.Select(queryXD).Length


                                ' For ClaveTipoNomina "1" the count is capped at 6, as for
                                ' "DIASF". Example: 10 maternity rows in the window give 6.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And nDiasIncapacidadM > 6 Then  'quincenal
                                    nDiasIncapacidadM = 6
                                End If

                                mCONCEPTOS.Item("DIASM").Cap1 = nDiasIncapacidadM
                                mCONCEPTOS.Item("DIASM").Total = nDiasIncapacidadM
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

End Class
