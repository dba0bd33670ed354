' Payroll formulas for deduction concepts and absence-day counts, written as members of the
' partial class CLS_LORVINOR. Each method gets the worker, the period and the collection of
' concepts keyed by code, and writes its result into that concept's Total (sometimes Cap1 too).
' Inputs come from the captured fields Cap1 to Cap3, the shared settings object gPARAMS02 and the
' global DataTables gdtDATOsEXTRAS, gdtFALTAS, gdtAUSENTISMOSc and gdtINCAPACIDADES. Some methods
' read other concepts' totals (59 reads PERC and the dependant concepts, 66 reads 56, REDO reads
' TOTA and adjusts DEDU), so the caller must run those concepts first. Each error is caught and
' shown in a message box, and the concepts keep whatever values were already set.
#Region "Imports"

Imports System.Math
Imports CLASES_NOMINA.CLASIFICACIONES
Imports MinetraCore

#End Region

Partial Public Class CLS_LORVINOR : Implements I_FORMULARIO

    ''' <summary>
    ''' The first nonzero of Cap1, Cap2 and Cap3 becomes the Total, and the Capturado flag is not
    ''' checked. For example, Cap1=0, Cap2=150 and Cap3=200 give 150. If all three are zero, Total
    ''' is not touched and keeps its earlier value.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS

                If .Item("56C").Cap1 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap1
                ElseIf .Item("56C").Cap2 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap2
                ElseIf .Item("56C").Cap3 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured value always wins, and a captured zero forces Total to 0. Without a capture, only
    ''' workers whose trimmed CategoriaFactor is "S" get the fixed CuotaSindicalMonto. For any other
    ''' worker Total is left as it was.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("58").Capturado Then
                    If .Item("58").Cap1 <> 0 Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        .Item("58").Total = 0
                    End If
                Else

                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like concept 58, but the automatic InscripcionSindical charge also needs the annual
    ''' PERC accumulation to be exactly zero. VB's And evaluates both sides, so mANUALES must hold a
    ''' "PERC" entry even for workers outside category "S", or the lookup may throw.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
               ByVal mPERIODO As CLS_PERIODO,
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("58A").Capturado Then
                    If .Item("58A").Cap1 <> 0 Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        .Item("58A").Total = 0
                    End If
                Else

                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And mANUALES.Item("PERC").AcumuladoAnual = 0 Then
                        .Item("58A").Total = gPARAMS02.InscripcionSindical
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

    Public Function d_58B_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                      ByVal mPERIODO As CLS_PERIODO,
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' Setting Total to zero first means a concept that was not captured ends at 0
                ' rather than keeping a stale value.
                .Item("58B").Total = 0
                If .Item("58B").Capturado Then
                    If .Item("58B").Cap1 <> 0 Then    'soporta captura manual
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
    ''' Canteen deduction, charged per counted dependant at the gPARAMS02.Alimentos rate unless a
    ''' manual capture overrides it.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vDEPENDIENTES As Double
            Dim vALIMRO = gPARAMS02.SalarioMinimoDf
            With mCONCEPTOS

                If .Item("59").Capturado Then
                    If .Item("59").Cap1 <> 0 Then    'soporta captura manual
                        .Item("59").Total = .Item("59").Cap1
                    Else
                        .Item("59").Total = 0
                    End If

                Else
                    Dim vUsoComedor As String, aFilas() As DataRow
                    vUsoComedor = ""
                    ' Quotes in the worker key are doubled so the DataTable.Select filter literal
                    ' stays well formed. Only the first matching row is read.
                    aFilas = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                    If aFilas.Length > 0 Then
                        ' IIf evaluates both branches. The DBNull check only chooses the result,
                        ' and a missing row or a null column leaves the flag empty.
                        vUsoComedor = IIf(Not IsDBNull(aFilas(0)("uso_comedor")), aFilas(0)("uso_comedor"), "")
                    End If

                    ' Mid of an empty string returns "", which is not "N". So a worker with no
                    ' extra-data row, or with a blank flag, is still charged. Only the first
                    ' letter is tested, so "NO" and "N" both opt out. The deduction also needs the
                    ' feature switch to be on and PERC to be positive.
                    If gPARAMS02.DescuentoComedor And .Item("PERC").Total > 0 And Mid(vUsoComedor.Trim.ToUpper, 1, 1) <> "N" Then
                        ' Dependants are DVIG + DPEND + SEPD minus DAUS, clamped at zero before
                        ' the payroll-type adjustment.
                        vDEPENDIENTES = .Item("DVIG").Total + .Item("DPEND").Total + .Item("SEPD").Total
                        vDEPENDIENTES = vDEPENDIENTES - .Item("DAUS").Total
                        vDEPENDIENTES = IIf(vDEPENDIENTES < 0, 0, vDEPENDIENTES)

                        ' The clamp comes before these subtractions, so the count can go negative
                        ' here. The test on the next step then turns any count of zero or less
                        ' into a 0 total.
                        If mPERIODO.TipoNomina = 1 Then
                            vDEPENDIENTES = vDEPENDIENTES - 1 ' se le resta uno, ya que en la definición dice INCLUYENDOSE. 
                        End If

                        If mPERIODO.TipoNomina = 2 Then
                            vDEPENDIENTES = vDEPENDIENTES - 2
                        End If

                        ' Worked example: DVIG 2, DPEND 1, SEPD 0 and DAUS 0 give 3. With
                        ' TipoNomina 1 that becomes 2, so Total = Alimentos × 2. With TipoNomina 2
                        ' it becomes 1, so Total = Alimentos × 1.
                        .Item("59").Total = IIf(vDEPENDIENTES > 0, gPARAMS02.Alimentos * vDEPENDIENTES, 0)
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-only pattern as 58B. With no capture, the reset below leaves the total at
    ''' zero.
    ''' </summary>
    Public Function d_60A_SEGVIDAMONT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                .Item("60A").Total = 0
                If .Item("60A").Capturado Then
                    If .Item("60A").Cap1 <> 0 Then    'soporta captura manual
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

    ''' <summary>
    ''' The advance is Cap1 days of daily salary plus a fixed amount in Cap2. For example,
    ''' SueldoDiario 300, Cap1 2 and Cap2 50 give 650. It is computed every time, whatever the
    ''' Capturado flag says.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                      ByVal mPERIODO As CLS_PERIODO,
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("61").Total = (mTRABAJADOR.SueldoDiario * .Item("61").Cap1) + .Item("61").Cap2
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero of Cap1 to Cap3, as concept 56C does. If all are zero, Total is not
    ''' touched.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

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

    ''' <summary>
    ''' Unlike 58B and 60A there is no reset to zero, so when the concept is not captured the Total
    ''' keeps its previous value.
    ''' </summary>
    Public Function d_65A_Descuento_Tintoreria_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65A").Capturado Then
                    If .Item("65A").Cap1 <> 0 Then    'soporta captura manual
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

    ''' <summary>
    ''' Same formula as concept 61: Cap1 days times the daily salary, plus the amount in Cap2. For
    ''' example, Cap1 1.5 with SueldoDiario 200 and Cap2 0 gives 300.
    ''' </summary>
    Public Function d_65B_Retroactivo_(ByVal mTrabajador As CLS_TRABAJADORc, ByVal mPeriodo As CLS_PERIODO, ByVal mConceptos As CLS_COLLECTION_CONCEPTOS)

        Try
            With mConceptos
                .Item("65B").Total = (.Item("65B").Cap1 * CType(mTrabajador.SueldoDiario, Double)) + (.Item("65B").Cap2)
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The captured amount is copied straight to Total with no condition.
    ''' </summary>
    Public Function d_65C_DescuentoLlamadas_(ByVal mTrabajador As CLS_TRABAJADORc, ByVal mPeriodo As CLS_PERIODO, ByVal mConceptos As CLS_COLLECTION_CONCEPTOS)
        Try
            With mConceptos
                .Item("65C").Total = .Item("65C").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies Cap1 to Total unconditionally, so an uncaptured concept ends with Cap1's current
    ''' value.
    ''' </summary>
    Public Function d_65E_ReposicionTarjeta_(ByVal mTrabajador As CLS_TRABAJADORc, ByVal mPeriodo As CLS_PERIODO, ByVal mConceptos As CLS_COLLECTION_CONCEPTOS)
        Try
            With mConceptos
                .Item("65E").Total = .Item("65E").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65E_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Housing-insurance deduction, applied only when concept 56 has a nonzero total in this run.
    ''' This method must therefore run after 56 is computed.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mPERIODO

                With mCONCEPTOS
                    If .Item("56").Total <> 0 Then
                        ' When captured, the first nonzero of Cap1 to Cap3 is used. The final Else
                        ' assigns Cap1, which is zero there, so all-zero captures give 0.
                        If .Item("66").Capturado Then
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

                            ' The bimonthly policy amount is collected across the bimester. Once
                            ' the accumulated deductions reach PolizaSeguroInfonavit, nothing more
                            ' is charged.
                            If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                ' Example with a policy of 15 and 10 already accumulated: the
                                ' closing period charges 5, the opening period charges the full
                                ' 15, and any middle period charges 5. With 15 or more accumulated
                                ' the Total is 0.
                                If mPERIODO.IsBimestreFin Then
                                    .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral

                                Else
                                    If mPERIODO.IsBimestreInicio Then
                                        .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit
                                    Else
                                        .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral

                                    End If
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

    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                ' The captured amount in Cap1 is copied straight to Total.
                .Item("69").Total = .Item("69").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function

    Public Function d_73_SeguroCroc_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                      ByVal mPERIODO As CLS_PERIODO,
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' Reset first, so workers outside category "S" end at 0. Category "S" gets the
                ' fixed amount written in the code.
                .Item("73").Total = 0
                If mTRABAJADOR.CategoriaFactor.Trim = "S" Then

                    .Item("73").Total = 33
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_73_SeguroCroc_ : " & ex.Message)
        End Try
    End Function

    Public Function d_77_ServiCroc_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' The same reset-then-assign pattern as concept 73, with a different fixed amount
                ' for category "S".
                .Item("77").Total = 0
                If mTRABAJADOR.CategoriaFactor.Trim = "S" Then

                    .Item("77").Total = 2.5
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_77_SeguroCroc_ : " & ex.Message)
        End Try
    End Function

    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Cap1 is copied to Total unconditionally.
                .Item("85").Total = .Item("85").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Cap1 is copied to Total unconditionally.
                .Item("86").Total = .Item("86").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    Public Function d_99_SobreGiro_(ByVal mTrabajador As CLS_TRABAJADORc, ByVal mPeriodo As CLS_PERIODO, ByVal mConceptos As CLS_COLLECTION_CONCEPTOS)
        Try

            With mConceptos
                ' Cap1 is overwritten on every run with the overdraft looked up by worker key,
                ' current period sequence and period key. Any manual capture is replaced, and
                ' Total mirrors the fetched value.
                .Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTrabajador.Clave.Trim, mPeriodo.SecuenciaActual, mPeriodo.Clave)
                .Item("99").Total = .Item("99").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

    '==========================================================================
    Public Function d_REDO_REDONDEO_(ByVal mTrabajador As CLS_TRABAJADORc, ByVal mPeriodo As CLS_PERIODO, ByVal mConceptos As CLS_COLLECTION_CONCEPTOS)
        Try
            With mConceptos
                If UCase(mTrabajador.TipoPago.Trim) = "EFECTIVO" Then
                    Dim vTOTA As Double
                    Dim vREDO As Double
                    ' Math.Round with no mode uses banker's rounding: 1234.5 becomes 1234 and
                    ' 1235.5 becomes 1236.
                    vTOTA = Math.Round(.Item("TOTA").Total, 0)
                    vREDO = .Item("TOTA").Total - vTOTA
                    ' Rounding the difference to two decimals strips floating-point residue. For
                    ' example, TOTA 1234.56 gives 1235 and REDO -0.44. TOTA 1234.40 gives 1234 and
                    ' REDO 0.40.
                    vREDO = Math.Round(vREDO, 2)
                    .Item("REDO").Total = vREDO

                    .Item("TOTA").Total = vTOTA
                    ' DEDU grows by the signed REDO amount, so a rounding-up (negative REDO)
                    ' lowers the deductions total.
                    mConceptos("DEDU").Total += .Item("REDO").Total
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts unjustified absence days for the worker in the period window, unless a manual capture
    ''' overrides it. Automatic counting runs only when PagoVigencia is "NO". Otherwise Total is
    ''' left unchanged.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(mTRABAJADOR As CLS_TRABAJADORc,
                    mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    Dim vTOTA As Integer = 0
                    Dim Sql As String
                    Dim vFECHA_INICIAL As Date
                    Dim vFECHA_FINAL As Date

                    'En caso de haber sido capturado el concepto manualmente
                    If .Item("DIASF").Capturado Then
                        .Item("DIASF").Total = .Item("DIASF").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            With mPERIODO
                                ' Setting "A" selects the period's cut-off dates instead of its
                                ' calendar dates as the counting window.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    vFECHA_INICIAL = .FechaCorteInicial
                                    vFECHA_FINAL = .FechaCorteFinal
                                Else
                                    vFECHA_INICIAL = .FechaInicial
                                    vFECHA_FINAL = .FechaFinal
                                End If
                                ' If the worker's last movement falls inside the window, counting
                                ' starts from that date, so absences before it are not charged.
                                If mTRABAJADOR.FechaUltimoMov >= vFECHA_INICIAL And mTRABAJADOR.FechaUltimoMov <= vFECHA_FINAL Then
                                    vFECHA_INICIAL = mTRABAJADOR.FechaUltimoMov
                                End If
                                Sql = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                                    "(fha194>='" & Format(vFECHA_INICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(vFECHA_FINAL, "dd/MM/yyyy") & "') and " &
                                    "(tipo ='F')"
                                ' Each matching row of type 'F' counts as one day, and duplicate
                                ' rows for one date would each be counted. Dates go into the
                                ' filter as dd/MM/yyyy text.
                                vTOTA = gdtFALTAS.Select(Sql).Length
                                ' For payroll type "1" the count is capped at 6, so 8 absence rows
                                ' yield 6.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And vTOTA > 6 Then
                                    vTOTA = 6
                                End If
                                ' Both Cap1 and Total receive the count, so Cap1 shows the
                                ' computed value even when it was not captured.
                                mCONCEPTOS.Item("DIASF").Cap1 = vTOTA
                                mCONCEPTOS.Item("DIASF").Total = vTOTA
                            End With
                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Paternity-leave days, counted like unjustified absences, with three differences. There is no
    ''' PagoVigencia check and no cap. Rows come from gdtAUSENTISMOSc with type 'PP'.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(mTRABAJADOR As CLS_TRABAJADORc,
                    mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    Dim vTOTA As Integer = 0
                    Dim Sql As String
                    Dim vFECHA_INICIAL As Date
                    Dim vFECHA_FINAL As Date

                    'En caso de haber sido capturado el concepto manualmente
                    If .Item("DPXP").Capturado Then
                        .Item("DPXP").Total = .Item("DPXP").Cap1
                    Else
                        With mPERIODO
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                vFECHA_INICIAL = .FechaCorteInicial
                                vFECHA_FINAL = .FechaCorteFinal
                            Else
                                vFECHA_INICIAL = .FechaInicial
                                vFECHA_FINAL = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= vFECHA_INICIAL And mTRABAJADOR.FechaUltimoMov <= vFECHA_FINAL Then
                                vFECHA_INICIAL = mTRABAJADOR.FechaUltimoMov
                            End If
                            Sql = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                                "(fha194>='" & Format(vFECHA_INICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(vFECHA_FINAL, "dd/MM/yyyy") & "') and " &
                                "(tipo ='PP')"
                            ' One row equals one day. The same window rules apply: cut-off dates
                            ' under setting "A", and a later start at the last movement date.
                            vTOTA = gdtAUSENTISMOSc.Select(Sql).Length
                            mCONCEPTOS.Item("DPXP").Cap1 = vTOTA
                            mCONCEPTOS.Item("DPXP").Total = vTOTA
                        End With
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sick-leave (incapacity) days. The window is chosen by TipoCorteIncapacidades rather than the
    ''' absence setting. Rows come from gdtINCAPACIDADES with columns CLAVE_TRABAJADOR and FECHA and
    ''' type 'I'.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(mTRABAJADOR As CLS_TRABAJADORc,
                    mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    Dim vTOTA As Integer = 0
                    Dim Sql As String
                    Dim vFECHA_INICIAL As Date
                    Dim vFECHA_FINAL As Date

                    'En caso de haber sido capturado el concepto manualmente
                    If .Item("DINCAP").Capturado Then
                        .Item("DINCAP").Total = .Item("DINCAP").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            With mPERIODO
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    vFECHA_INICIAL = .FechaCorteInicial
                                    vFECHA_FINAL = .FechaCorteFinal
                                Else
                                    vFECHA_INICIAL = .FechaInicial
                                    vFECHA_FINAL = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= vFECHA_INICIAL And mTRABAJADOR.FechaUltimoMov <= vFECHA_FINAL Then
                                    vFECHA_INICIAL = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' The worker key is quote-escaped for the Select filter, as in the
                                ' absence counts.
                                Sql = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                                    "(FECHA>='" & Format(vFECHA_INICIAL, "dd/MM/yyyy") & "' and FECHA<='" & Format(vFECHA_FINAL, "dd/MM/yyyy") & "') and " &
                                    "(tipo ='I')"
                                vTOTA = gdtINCAPACIDADES.Select(Sql).Length
                                ' For payroll type "1", any count of 6 or more becomes 7: a count
                                ' of 6 or 9 gives 7, while 5 stays 5.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And vTOTA >= 6 Then
                                    vTOTA = 7
                                End If
                                ' The count is stored in both Cap1 and Total, matching the other
                                ' day-count concepts.
                                mCONCEPTOS.Item("DINCAP").Cap1 = vTOTA
                                mCONCEPTOS.Item("DINCAP").Total = vTOTA
                            End With
                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function 'c_DINCAP_DiasIncapacidadEG()

End Class
