Imports Core
Imports System.Windows.Forms
Partial Public Class CLS_RESIDENCIAL
    Implements I_FORMULARIO

#Region "Conceptos Deducciones"
    ''' <summary>
    ''' Clears the 58B total before anything else, so an uncaptured concept ends at zero instead of
    ''' keeping a value from an earlier calculation; when the concept is captured, a nonzero Cap1
    ''' becomes the total.
    ''' </summary>
    Public Function d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS
                .Item("58B").Total = 0
                If .Item("58B").Capturado = True Then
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
    ''' Computes the 59 total either from a captured amount or from a net count of other concepts'
    ''' totals multiplied by the Alimentos parameter, gated by a global switch and the worker's
    ''' uso_comedor value.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim mvarPERCEPCIONES, mvarDEDUCCIONES As Double
            Dim DESC_COMEDOR As String = ""
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim mvarPorcentaje As Double = MOD_GLOBAL.gPARAMS02.SalarioMinimoDf
                        ' A captured 59 takes Cap1 as its total, or zero when Cap1 is zero; only
                        ' an uncaptured concept goes through the derived calculation below.
                        If mCONCEPTOS.Item("59").Capturado = True Then
                            If mCONCEPTOS.Item("59").Cap1 <> 0 Then
                                mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap1
                            Else
                                mCONCEPTOS.Item("59").Total = 0
                            End If
                        Else
                            ' Looks up the worker in gdtDATOsEXTRAS; the key is trimmed and its
                            ' single quotes doubled so the filter expression keeps a valid string
                            ' literal. Only the first matching row is used.
                            Dim Elementos() As Data.DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                            If Elementos.Length > 0 Then
                                ' A DBNull uso_comedor, or no matching row at all, leaves an empty
                                ' string, which passes the later check against "N", so such a
                                ' worker is still charged.
                                DESC_COMEDOR = IIf(IsDBNull(Elementos(0).Item("uso_comedor")) = False,
                                                Elementos(0).Item("uso_comedor"), "")

                            End If

                            ' Charges only when DescuentoComedor is on, the PERC total is positive
                            ' and uso_comedor, trimmed and upper-cased, does not start with N. If
                            ' any condition fails, Total is not written and keeps whatever value
                            ' it already had.
                            If MOD_GLOBAL.gPARAMS02.DescuentoComedor = True And mCONCEPTOS.Item("PERC").Total > 0 And Mid(DESC_COMEDOR.Trim.ToUpper, 1, 1) <> "N" Then
                                ' The base is the sum of the DVIG, DPEND and SEPD totals minus the
                                ' DAUS total, floored at zero. Example: 7 + 0 + 0 - 2 gives 5.
                                mvarPERCEPCIONES = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
                                mvarDEDUCCIONES = mCONCEPTOS.Item("DAUS").Total
                                mvarPERCEPCIONES = mvarPERCEPCIONES - mvarDEDUCCIONES
                                mvarPERCEPCIONES = IIf(mvarPERCEPCIONES < 0, 0, mvarPERCEPCIONES)
                                ' TipoNomina 1 subtracts one unit and TipoNomina 2 subtracts two;
                                ' any other type subtracts nothing. With a base of 5 and
                                ' TipoNomina 1 the multiplier becomes 4.
                                If mPERIODO.TipoNomina = 1 Then
                                    mvarPERCEPCIONES = mvarPERCEPCIONES - 1
                                End If
                                If mPERIODO.TipoNomina = 2 Then
                                    mvarPERCEPCIONES = mvarPERCEPCIONES - 2
                                End If
                                ' Multiplies the remaining count by Alimentos; a count of zero or
                                ' less, such as a base of 1 with TipoNomina 2 giving -1, yields
                                ' zero. Example: 4 times an Alimentos of 30 gives 120.
                                mCONCEPTOS.Item("59").Total = IIf(mvarPERCEPCIONES > 0, MOD_GLOBAL.gPARAMS02.Alimentos * mvarPERCEPCIONES, 0)
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as 58B: the 60A total is reset to zero, then a captured nonzero Cap1 becomes
    ''' the total.
    ''' </summary>
    Public Function d_60A_SEGVIDAMONT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS
                .Item("60A").Total = 0
                If .Item("60A").Capturado = True Then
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

    ''' <summary>
    ''' The 61 total is SueldoDiario times Cap1 plus Cap2, computed whether or not the concept is
    ''' captured; with both captures at zero the result is zero. Example: SueldoDiario 200, Cap1 3,
    ''' Cap2 50 gives 650.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    mCONCEPTOS.Item("61").Total = (.SueldoDiario * mCONCEPTOS.Item("61").Cap1) + mCONCEPTOS.Item("61").Cap2
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero value of Cap1, Cap2 and Cap3 in that order, so Cap1 wins when
    ''' several are set. Capturado is not consulted, and when all three are zero Total is not
    ''' written and keeps its previous value.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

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
    ''' The 65A total is not reset first: when the concept is not captured, Total keeps its prior
    ''' value; when captured, it becomes Cap1, or zero if Cap1 is zero.
    ''' </summary>
    Public Function d_65A_Descuento_Tintoreria_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION) As Object

        Try
            With mCONCEPTOS
                If .Item("65A").Capturado = True Then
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
    ''' <summary>
    ''' Same formula shape as 61: Cap1 multiplied by the worker's SueldoDiario, plus the flat amount
    ''' in Cap2. Example: Cap1 2, SueldoDiario 150, Cap2 0 gives 300.
    ''' </summary>
    Public Function d_65B_Retroactivo_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS
                .Item("65B").Total = (.Item("65B").Cap1 * mTRABAJADOR.SueldoDiario) + .Item("65B").Cap2
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies Cap1 straight into Total with no Capturado check, so a zero Cap1 clears the concept
    ''' on every run.
    ''' </summary>
    Public Function d_65C_DescuentoLlamadas_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS

                .Item("65C").Total = .Item("65C").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same direct copy of Cap1 into Total as 65C.
    ''' </summary>
    Public Function d_65E_ReposicionTarjeta_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS

                .Item("65E").Total = .Item("65E").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_65E_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the 66 total from a captured amount, or from the gap between the
    ''' PolizaSeguroInfonavit parameter and what has already accumulated in the bimester, and only
    ''' when concept 56 is nonzero.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mPERIODO
                With mCONCEPTOS
                    With mANUALES
                        ' The 56 concept must be computed before this call; a zero 56 total forces
                        ' 66 to zero whatever was captured.
                        If mCONCEPTOS.Item("56").Total <> 0 Then
                            ' A captured 66 uses the first nonzero of Cap1, Cap2 and Cap3; when
                            ' all three are zero the final branch assigns Cap1, which is then
                            ' zero.
                            If mCONCEPTOS.Item("66").Capturado = True Then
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
                                ' Inside the innermost With block the leading dot refers to
                                ' mANUALES, so AcumuladoBimestral is read from the annual
                                ' collection, not from mCONCEPTOS. Once that accumulation reaches
                                ' the parameter, nothing more is charged.
                                If .Item("66").AcumuladoBimestral < MOD_GLOBAL.gPARAMS02.PolizaSeguroInfonavit Then
                                    ' At bimester end and in middle periods the charge is the
                                    ' remaining difference; at bimester start the full parameter
                                    ' is charged without subtracting the accumulation. Example:
                                    ' parameter 30 with 12 accumulated gives 18 in the middle or
                                    ' at the end, but 30 at the start.
                                    If mPERIODO.IsBimestreFin Then
                                        mCONCEPTOS.Item("66").Total = (MOD_GLOBAL.gPARAMS02.PolizaSeguroInfonavit - (.Item("66").AcumuladoBimestral))
                                    ElseIf mPERIODO.IsBimestreInicio Then
                                        mCONCEPTOS.Item("66").Total = MOD_GLOBAL.gPARAMS02.PolizaSeguroInfonavit
                                    Else
                                        mCONCEPTOS.Item("66").Total = (MOD_GLOBAL.gPARAMS02.PolizaSeguroInfonavit - (.Item("66").AcumuladoBimestral))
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
    ''' <summary>
    ''' Direct copy of Cap1 into Total, with no Capturado check.
    ''' </summary>
    Public Function d_69_NotasConsumo_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS

                .Item("69").Total = .Item("69").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Direct copy of Cap1 into Total, with no Capturado check.
    ''' </summary>
    Public Function d_73_CuotaEMME_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS

                .Item("73").Total = .Item("73").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Direct copy of Cap1 into Total, with no Capturado check.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS

                .Item("85").Total = .Item("85").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Direct copy of Cap1 into Total, with no Capturado check.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS

                .Item("86").Total = .Item("86").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    Public Function d_99_SobreGiro_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO

                        ' Cap1 is overwritten with the value CLS_CONCEPTO.GetSobreGiro returns for
                        ' the trimmed worker key, the current sequence and the period key, so any
                        ' captured amount is replaced; Total then mirrors it.
                        mCONCEPTOS.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                        mCONCEPTOS.Item("99").Total = mCONCEPTOS.Item("99").Cap1

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

    Public Function d_REDO_REDONDEO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS
                ' Applies only when TipoPago, trimmed and upper-cased, is EFECTIVO; every other
                ' pay type leaves TOTA, REDO and DEDU unchanged. TOTA must already be final when
                ' this runs.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    Dim VReal As Double
                    Dim VRed As Double
                    ' TOTA is rounded to whole units and the difference, rounded to two decimals,
                    ' becomes REDO. Math.Round without a mode rounds halves to even, so 100.50
                    ' goes to 100 and 101.50 to 102.
                    VReal = System.Math.Round(.Item("TOTA").Total, 0)
                    VRed = .Item("TOTA").Total - VReal
                    VRed = System.Math.Round(VRed, 2)
                    ' Example: TOTA 1234.56 rounds to 1235, REDO becomes -0.44 and TOTA becomes
                    ' 1235; with TOTA 1234.40, REDO is 0.40 and TOTA is 1234.
                    .Item("REDO").Total = VRed
                    .Item("TOTA").Total = VReal
                    ' DEDU is adjusted by the same signed REDO, so cents dropped from TOTA raise
                    ' deductions by that amount and a round-up lowers them.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Conceptos Automaticos"

    ''' <summary>
    ''' Keeps a captured DIASF Cap1 as the total; otherwise the count is built only when
    ''' PagoVigencia is "NO", and in any other case Total is left unchanged.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mvarTotal As Integer
                        mvarTotal = 0

                        If mCONCEPTOS.Item("DIASF").Capturado = True Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            If MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then

                                Dim mvarCondicion As String
                                Dim mvarFIni As Date
                                Dim mvarFFin As Date

                                ' TipoCorteAusentismo "A" selects the period's cut-off dates as
                                ' the window; any other value uses the period's start and end
                                ' dates.
                                If MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                                    mvarFIni = .FechaCorteInicial
                                    mvarFFin = .FechaCorteFinal
                                Else
                                    mvarFIni = .FechaInicial
                                    mvarFFin = .FechaFinal
                                End If
                                ' If the worker's last movement falls inside the window, counting
                                ' starts at that date, so earlier absences are skipped. Example:
                                ' window from the 1st to the 15th with a last movement on the 10th
                                ' counts the 10th to the 15th.
                                If mTRABAJADOR.FechaUltimoMov >= mvarFIni And mTRABAJADOR.FechaUltimoMov <= mvarFFin Then
                                    mvarFIni = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' Builds the filter from the worker key, with single quotes
                                ' doubled, the two window dates formatted as dd/MM/yyyy, and type
                                ' F.
                                mvarCondicion = "(cve146='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & "') and (fha194>='" & Format(mvarFIni, "dd/MM/yyyy") &
                                                    "' and fha194<='" & Format(mvarFFin, "dd/MM/yyyy") & "') and (tipo ='F')"

                                ' The day count is the number of matching rows, so each row counts
                                ' as one day, including two rows with the same date.
                                mvarTotal = gdtFALTAS.Select(mvarCondicion).Length
                                ' For ClaveTipoNomina 1 the count is capped at 6; for example, 8
                                ' rows give 6. Other payroll types are not capped.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mvarTotal > 6 Then
                                    mvarTotal = 6
                                End If
                                ' The count is written to both Cap1 and Total.
                                mCONCEPTOS.Item("DIASF").Cap1 = mvarTotal
                                mCONCEPTOS.Item("DIASF").Total = mvarTotal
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
    ''' Follows the DIASF scheme but counts PP rows in gdtAUSENTISMOSc, with no PagoVigencia
    ''' condition; the window still depends on TipoCorteAusentismo and the last-movement date.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mvarTotal As Integer
                        mvarTotal = 0

                        If mCONCEPTOS.Item("DPXP").Capturado = True Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else

                            Dim mvarCondicion As String
                            Dim mvarFIni As Date
                            Dim mvarFFin As Date

                            If MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                                mvarFIni = .FechaCorteInicial
                                mvarFFin = .FechaCorteFinal
                            Else
                                mvarFIni = .FechaInicial
                                mvarFFin = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= mvarFIni And mTRABAJADOR.FechaUltimoMov <= mvarFFin Then
                                mvarFIni = mTRABAJADOR.FechaUltimoMov
                            End If

                            mvarCondicion = "(cve146='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & "') and (fha194>='" & Format(mvarFIni, "dd/MM/yyyy") &
                                                "' and fha194<='" & Format(mvarFFin, "dd/MM/yyyy") & "') and (tipo ='PP')"

                            ' No upper limit is applied here for any payroll type.
                            mvarTotal = gdtAUSENTISMOSc.Select(mvarCondicion).Length
                            mCONCEPTOS.Item("DPXP").Cap1 = mvarTotal
                            mCONCEPTOS.Item("DPXP").Total = mvarTotal
                        End If
                    End With
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try

    End Function

    Public Overridable Function c_DINCAP_DiasIncapacidadEG(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mvarTotal As Integer
                        mvarTotal = 0

                        If mCONCEPTOS.Item("DINCAP").Capturado = True Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        ElseIf MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then

                            Dim mvarCondicion As String
                            Dim mvarFIni As Date
                            Dim mvarFFin As Date

                            If MOD_GLOBAL.gPARAMS02.TipoCorteIncapacidades = "A" Then
                                mvarFIni = .FechaCorteInicial
                                mvarFFin = .FechaCorteFinal
                            Else
                                mvarFIni = .FechaInicial
                                mvarFFin = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= mvarFIni And mTRABAJADOR.FechaUltimoMov <= mvarFFin Then
                                mvarFIni = mTRABAJADOR.FechaUltimoMov
                            End If

                            mvarCondicion = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & "') and (FECHA>='" & Format(mvarFIni, "dd/MM/yyyy") &
                                                "' and FECHA<='" & Format(mvarFFin, "dd/MM/yyyy") & "') and (tipo ='I')"

                            mvarTotal = gdtINCAPACIDADES.Select(mvarCondicion).Length
                            ' For ClaveTipoNomina 1 a count of 6 or more becomes 7, so 6 rows and
                            ' 9 rows both yield 7, while 5 rows stay 5.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mvarTotal >= 6 Then
                                mvarTotal = 7
                            End If
                            mCONCEPTOS.Item("DINCAP").Cap1 = mvarTotal
                            mCONCEPTOS.Item("DINCAP").Total = mvarTotal
                        End If
                    End With
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same as DINCAP for type M rows, except that for ClaveTipoNomina 1 counts above 6 are capped
    ''' at 6, as in DIASF.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mvarTotal As Integer
                        mvarTotal = 0

                        If mCONCEPTOS.Item("DIASM").Capturado = True Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        ElseIf MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then

                            Dim mvarCondicion As String
                            Dim mvarFIni As Date
                            Dim mvarFFin As Date

                            If MOD_GLOBAL.gPARAMS02.TipoCorteIncapacidades = "A" Then
                                mvarFIni = .FechaCorteInicial
                                mvarFFin = .FechaCorteFinal
                            Else
                                mvarFIni = .FechaInicial
                                mvarFFin = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= mvarFIni And mTRABAJADOR.FechaUltimoMov <= mvarFFin Then
                                mvarFIni = mTRABAJADOR.FechaUltimoMov
                            End If

                            mvarCondicion = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & "') and (FECHA>='" & Format(mvarFIni, "dd/MM/yyyy") &
                                                "' and FECHA<='" & Format(mvarFFin, "dd/MM/yyyy") & "') and (tipo ='M')"

                            mvarTotal = gdtINCAPACIDADES.Select(mvarCondicion).Length
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mvarTotal > 6 Then
                                mvarTotal = 6
                            End If
                            mCONCEPTOS.Item("DIASM").Cap1 = mvarTotal
                            mCONCEPTOS.Item("DIASM").Total = mvarTotal
                        End If
                    End With
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same as DINCAP for type T rows, except that for ClaveTipoNomina 1 counts above 6 are capped
    ''' at 6, as in DIASF.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mvarTotal As Integer
                        mvarTotal = 0

                        If mCONCEPTOS.Item("DIAST").Capturado = True Then
                            mCONCEPTOS.Item("DIAST").Total = mCONCEPTOS.Item("DIAST").Cap1
                        ElseIf MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then

                            Dim mvarCondicion As String
                            Dim mvarFIni As Date
                            Dim mvarFFin As Date

                            If MOD_GLOBAL.gPARAMS02.TipoCorteIncapacidades = "A" Then
                                mvarFIni = .FechaCorteInicial
                                mvarFFin = .FechaCorteFinal
                            Else
                                mvarFIni = .FechaInicial
                                mvarFFin = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= mvarFIni And mTRABAJADOR.FechaUltimoMov <= mvarFFin Then
                                mvarFIni = mTRABAJADOR.FechaUltimoMov
                            End If

                            mvarCondicion = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & "') and (FECHA>='" & Format(mvarFIni, "dd/MM/yyyy") &
                                                "' and FECHA<='" & Format(mvarFFin, "dd/MM/yyyy") & "') and (tipo ='T')"

                            mvarTotal = gdtINCAPACIDADES.Select(mvarCondicion).Length
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mvarTotal > 6 Then
                                mvarTotal = 6
                            End If
                            mCONCEPTOS.Item("DIAST").Cap1 = mvarTotal
                            mCONCEPTOS.Item("DIAST").Total = mvarTotal
                        End If
                    End With
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try

    End Function

#End Region

End Class
