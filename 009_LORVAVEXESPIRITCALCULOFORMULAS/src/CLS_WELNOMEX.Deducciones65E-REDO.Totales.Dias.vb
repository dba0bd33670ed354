' Fills in the Total of single payroll concepts for one worker and period by writing into the
' shared mCONCEPTOS collection, one method per concept key. Most deduction methods copy a captured
' amount, checking Cap1, then Cap2, then Cap3. Other methods derive day counts from the worker
' record or from absence tables filtered by date, round the net pay, or cap the sum of the
' social-welfare concepts at a minimum-wage limit. Several methods read totals that other methods
' write, so call order matters: c_DVIG needs DVAC and DPXP, c_49 needs DVIG, DVAC and DPEND,
' c_DINCAP adjusts DVIG, and d_REDO needs the final TOTA or CHEQ and DEDU. Every method catches
' its own exceptions and shows a message box, so a failure leaves any writes made before it in
' place and does not stop the caller.
Imports LORVAVEX.ESPIRIT.DATA
Imports LORVAVEX.ESPIRIT.DATA.CONCEPTOS
Imports Con = LORVAVEX.ESPIRIT.DATA.CONCEPTOS.CONSTANTES
Imports C = LORVAVEX.ESPIRIT.CALCULO.LEYENDAS_CONCEPTOS
Imports LORVAVEX.ESPIRIT.CALCULO.CONSTANTES
Imports LORVAVEX.ESPIRIT.PARAMETROS01
Imports LORVAVEX.ESPIRIT.PARAMETROS02
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Data.OleDb
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.DATA.COMMON

Partial Public Class CLS_WELNOMEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Picks the first nonzero captured value in the order Cap1, Cap2, Cap3, so Cap1=0, Cap2=150,
    ''' Cap3=80 gives Total 150, and a negative value also counts as nonzero. When all three are
    ''' zero, Total is not touched and keeps whatever an earlier step put there.
    ''' </summary>
    Public Function d_65E_OTRAS_DEDUCCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65E").Cap1 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap1

                ElseIf .Item("65E").Cap2 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap2

                ElseIf .Item("65E").Cap3 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap3

                End If


            End With
        Catch ex As Exception
            ' The error only reaches the user as a dialog that names the method. The function then
            ' returns normally and the run goes on with this concept possibly unset.
            MessageBox.Show("d_65E_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same first-nonzero rule as 65E, applied to key 65F.
    ''' </summary>
    Public Function d_65F_TARJETA_SALUD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65F").Cap1 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap1

                ElseIf .Item("65F").Cap2 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap2

                ElseIf .Item("65F").Cap3 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap3

                End If


            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_TARJETA_SALUD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same first-nonzero rule, applied to key 65G.
    ''' </summary>
    Public Function d_65G_UNIFORMES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65G").Cap1 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap1

                ElseIf .Item("65G").Cap2 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap2

                ElseIf .Item("65G").Cap3 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap3

                End If


            End With
        Catch ex As Exception
            MessageBox.Show("d_65G_UNIFORMES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same first-nonzero rule, applied to key 65H.
    ''' </summary>
    Public Function d_65H_POBLADO_APOYO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65H").Cap1 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap1

                ElseIf .Item("65H").Cap2 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap2

                ElseIf .Item("65H").Cap3 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap3

                End If


            End With
        Catch ex As Exception
            MessageBox.Show("d_65H_POBLADO_APOYO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Acts only when the concept is marked Capturado, and reads only Cap1, so values in Cap2 or
    ''' Cap3 have no effect. An uncaptured concept keeps its prior Total.
    ''' </summary>
    Public Function d_65I_CxC_HERRAMIENTAS_TRAB_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65I").Capturado Then
                    If .Item("65I").Cap1 <> 0 Then
                        .Item("65I").Total = .Item("65I").Cap1
                    Else
                        ' Captured with a zero Cap1 clears any earlier Total instead of leaving
                        ' it, unlike the 65E–65H methods.
                        .Item("65I").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65I_CxC_HERRAMIENTAS_TRAB_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same captured/Cap1-only rule as 65I, applied to key 65J.
    ''' </summary>
    Public Function d_65J_CxC_TURIBONOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65J").Capturado Then
                    If .Item("65J").Cap1 <> 0 Then
                        .Item("65J").Total = .Item("65J").Cap1
                    Else
                        .Item("65J").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65J_CxC_TURIBONOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Depends on concept 56 already holding its Total for this run. If 56 is zero, 66 is forced to
    ''' zero whatever was captured.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56").Total <> 0 Then
                    If .Item("66").Capturado Then
                        If .Item("66").Cap1 <> 0 Then
                            .Item("66").Total = .Item("66").Cap1
                        ElseIf .Item("66").Cap2 <> 0 Then
                            .Item("66").Total = .Item("66").Cap2
                        ElseIf .Item("66").Cap3 <> 0 Then
                            .Item("66").Total = .Item("66").Cap3
                        Else
                            ' All three Cap values are zero on this path, so Total becomes zero.
                            .Item("66").Total = .Item("66").Cap1
                        End If
                    Else
                        ' When nothing was captured and 56 is nonzero, a fixed amount of 13 is
                        ' charged.
                        .Item("66").Total = 13
                    End If
                Else
                    .Item("66").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same first-nonzero Cap1/Cap2/Cap3 rule; the 66B, 66C, 67, 68 and 69 methods below
    ''' repeat it for their own keys and leave Total unchanged when all three are zero.
    ''' </summary>
    Public Function d_66A_CURSO_INGLES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("66A").Cap1 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap1
                ElseIf .Item("66A").Cap2 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap2
                ElseIf .Item("66A").Cap3 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66A_CURSO_INGLES_() : " & ex.Message)
        End Try
    End Function
    Public Function d_66B_CURSO_FRANCES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("66B").Cap1 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap1
                ElseIf .Item("66B").Cap2 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap2
                ElseIf .Item("66B").Cap3 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66B_CURSO_FRANCES_() : " & ex.Message)
        End Try
    End Function
    Public Function d_66C_DESC_CALZADO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("66C").Cap1 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap1
                ElseIf .Item("66C").Cap2 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap2
                ElseIf .Item("66C").Cap3 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66C_DESC_CALZADO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same rule as the surrounding methods. Because a negative Cap counts as nonzero,
    ''' a negative captured adjustment is copied as is.
    ''' </summary>
    Public Function d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("67").Cap1 <> 0 Then
                    .Item("67").Total = .Item("67").Cap1
                ElseIf .Item("67").Cap2 <> 0 Then
                    .Item("67").Total = .Item("67").Cap2
                ElseIf .Item("67").Cap3 <> 0 Then
                    .Item("67").Total = .Item("67").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_AJUSTE_SUELDO_NETO_() : " & ex.Message)
        End Try
    End Function
    Public Function d_68_DESC_VENTAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68").Cap1 <> 0 Then
                    .Item("68").Total = .Item("68").Cap1
                ElseIf .Item("68").Cap2 <> 0 Then
                    .Item("68").Total = .Item("68").Cap2
                ElseIf .Item("68").Cap3 <> 0 Then
                    .Item("68").Total = .Item("68").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_DESC_VENTAS_() : " & ex.Message)
        End Try
    End Function
    Public Function d_69_OTROS_DESCUENTOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Cap1 <> 0 Then
                    .Item("69").Total = .Item("69").Cap1
                ElseIf .Item("69").Cap2 <> 0 Then
                    .Item("69").Total = .Item("69").Cap2
                ElseIf .Item("69").Cap3 <> 0 Then
                    .Item("69").Total = .Item("69").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_OTROS_DESCUENTOS_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Cap1 is multiplied by one eighth of the worker's daily salary, so SueldoDiario 400 and Cap1
    ''' 3 give 50 × 3 = 150. Cap2 is taken as a ready amount and is used only when Cap1 is zero.
    ''' </summary>
    Public Function d_79_HorasNoLaboradas(mTRABAJADOR As CLS_TRABAJADORc, _
                           mPERIODO As CLS_PERIODO, _
                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           mSALDOS As CLS_SALDOS_COLLECTION, _
                           mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("79")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = (mTRABAJADOR.SueldoDiario / 8) * .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        ' Captured with both Cap values zero resets Total, but an uncaptured
                        ' concept keeps its prior Total.
                        .Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_79_HorasNoLaboradas() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Splits the net pay into a whole part and a cents remainder, keeps the whole part as the pay,
    ''' and books the remainder in REDO. The payment-type test trims and upper-cases the text, and
    ''' any value other than EFECTIVO, including an empty one, takes the CHEQ branch.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim N As Double
                Dim D As Double
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with no mode rounds halves to even, so 1234.50 becomes 1234 and
                    ' 1235.50 becomes 1236.
                    N = Round(.Item("TOTA").Total, 0)
                    D = .Item("TOTA").Total - N
                    ' The two-decimal rounding removes floating-point residue from the
                    ' subtraction. For example, 1234.37 − 1234 becomes 0.37 rather than something
                    ' like 0.3699999.
                    D = Round(D, 2)
                    .Item("REDO").Total = D
                    .Item("TOTA").Total = N
                    ' REDO can be negative: TOTA 1234.62 rounds to 1235, so REDO is −0.38 and DEDU
                    ' drops by 0.38. Calling this a second time finds a whole number, so REDO is
                    ' reset to 0 and DEDU does not change.
                    .Item("DEDU").Total += .Item("REDO").Total
                Else
                    N = Round(.Item("CHEQ").Total, 0)
                    D = .Item("CHEQ").Total - N
                    D = Round(D, 2)
                    .Item("REDO").Total = D
                    .Item("CHEQ").Total = N
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    '******************************************* PREVISION SOCIAL *****************************************************
    Public Function c_49_PREVISION_SOCIAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Holds the exempt part, which is the lower of the welfare sum and LIM.
        Dim EXE As Double
        ' The limit is the minimum wage times the paid days, with the cents dropped.
        Dim LIM As Double

        ' Each entry of the parameter list is used directly as a concept key.
        Dim CP As Object

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' Paid days are worked days plus vacation days plus DPEND, so those three
                        ' totals must already be final. Storing the sum in an Integer rounds it if
                        ' any total carries a fraction.
                        Dim ND As Integer = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total
                        LIM = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * ND
                        ' Truncation drops the cents: a minimum wage of 207.44 times 15 days gives
                        ' 3111.6, which becomes a limit of 3111.
                        LIM = Decimal.Truncate(LIM)
                        For Each CP In gPARAMS02.ConceptosPrevisionSocial
                            ' The sum is added onto the current Total of 49, so 49 must start at
                            ' zero, and a repeated call counts every listed concept twice.
                            .Item("49").Total += .Item(CP).Total
                        Next
                        ' For example, a welfare sum of 4000 against a limit of 3111 gives an
                        ' exempt part of 3111 and a taxable part of 889. A sum at or below the
                        ' limit is fully exempt.
                        EXE = IIf(.Item("49").Total <= LIM, .Item("49").Total, LIM)
                        .Item("EX49").Total = EXE
                        ' The exempt and taxable parts are added onto the running EXEN and PGR1
                        ' totals, so these also double if the method runs twice.
                        .Item("EXEN").Total += .Item("EX49").Total
                        .Item("PGR1").Total += .Item("49").Total - .Item("EX49").Total
                        .Item("49").Exento = EXE
                        .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation days come from Cap1 when the concept is captured with a nonzero value, and
    ''' otherwise from the worker's DiasVacaciones when that is positive. In every other case the
    ''' previous Total stays, so this must run before c_DVIG and c_49, which read it.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DVAC").Capturado Then
                        If .Item("DVAC").Cap1 <> 0 Then
                            .Item("DVAC").Total = .Item("DVAC").Cap1
                        End If
                    Else
                        Dim DV As Integer = mTRABAJADOR.DiasVacaciones
                        If DV > 0 Then
                            .Item("DVAC").Total = DV
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured concept copies Cap1 even when it is zero. Otherwise the method counts
    ''' paternity-leave rows in the global absence table, one row per day.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim DP As Integer = 0
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            Dim Q As String
                            Dim FI As DateTime
                            Dim FF As DateTime
                            ' A parameter value of "A" counts over the period's cut-off dates. Any
                            ' other value counts over the pay dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FI = mPERIODO.FechaCorteInicial
                                FF = mPERIODO.FechaCorteFinal
                            Else
                                FI = mPERIODO.FechaInicial
                                FF = mPERIODO.FechaFinal
                            End If
                            ' If the worker's last movement falls inside the window, counting
                            ' starts from that date, so absences logged before it are left out.
                            If mTRABAJADOR.FechaUltimoMov >= FI And mTRABAJADOR.FechaUltimoMov <= FF Then
                                FI = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Single quotes in the worker key are doubled to keep the filter
                            ' expression valid. Dates are written as dd/MM/yyyy text.
                            Q = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(FI, "dd/MM/yyyy") & "' and fha194<='" & Format(FF, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            DP = gdtAUSENTISMOSc.Select(Q).Length
                            ' The count is also written to Cap1, but Capturado is not set, so the
                            ' next run counts again instead of treating it as a capture.
                            mCONCEPTOS.Item("DPXP").Cap1 = DP
                            mCONCEPTOS.Item("DPXP").Total = DP

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A nonzero Cap1 or the Capturado flag makes Cap1 the worked days. Otherwise, in each branch,
    ''' worked days are DiasTrabajados minus vacation days minus paternity days, for example 15 − 3
    ''' − 2 = 10.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim Trabajador As CLS_TRABAJADORc
        Try
            Trabajador = mTRABAJADOR
            With mPERIODO
                With mCONCEPTOS
                    If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                        .Item("DVIG").Total = .Item("DVIG").Cap1
                    Else
                        If gPARAMS02.PagoConfianza Then

                            Dim DiasMesLaborando As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                            Dim DVig As Integer
                            If mTRABAJADOR.TipoTrabajador.Trim <> "SA" And mPERIODO.IsMesFin Then
                                DVig = mTRABAJADOR.DiasTrabajados
                                .Item("DVIG").Total = DVig - .Item("DVAC").Total - .Item("DPXP").Total
                            Else
                                .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total - .Item("DPXP").Total
                            End If
                        Else
                            .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total - .Item("DPXP").Total
                        End If
                    End If
                    ' The clamp covers both paths, so a negative captured Cap1 also ends up as
                    ' zero, and 2 − 5 − 0 = −3 becomes 0.
                    If .Item("DVIG").Total < 0 Then
                        .Item("DVIG").Total = 0
                    End If
                End With
            End With
        Catch ex As Exception
            ' The worker is copied before the Try so that the handler can add the worker key to
            ' the message.
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A nonzero Cap1 or the Capturado flag sets the absence days to Cap1, which is then zero when
    ''' only the flag is set. Otherwise the worker's DiasAusentismo is used.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DAUS").Cap1 <> 0 Or .Item("DAUS").Capturado Then
                        .Item("DAUS").Total = .Item("DAUS").Cap1
                    Else
                        .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts the worker's special-permission absence rows between the pay dates, one row per day.
    ''' There is no capture override: Total is always overwritten.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        ' Debug.WriteLine is compiled in only in debug builds, so these trace
                        ' lines have no effect in release.
                        System.Diagnostics.Debug.WriteLine("FechaInicial : " & .FechaInicial & "   FechaFinal : " & .FechaFinal)
                        Dim ds As DataTable
                        Dim fil As String
                        Dim cantidad As Integer

                        ds = mTRABAJADOR.GetAusentismos()
                        If (ds Is Nothing) = False Then
                            ' The dates are written as #MM/dd/yyyy# literals, which is the
                            ' DataTable filter syntax for dates.
                            fil = "(fecha_ausentismo>=#" & Format(.FechaInicial, "MM/dd/yyyy") & "#) AND " & _
                            "(fecha_ausentismo<=#" & Format(.FechaFinal, "MM/dd/yyyy") & "#) AND " & _
                            "(tipo_ausentismo IN ('PE'))"

                            ' When the worker has no absence table, cantidad keeps its default of
                            ' zero, so DPE is set to 0.
                            cantidad = ds.Select(fil).Length
                        End If

                        System.Diagnostics.Debug.WriteLine("FechaInicial : " & .FechaInicial & "   FechaFinal : " & .FechaFinal & "  total: " & cantidad)
                        mCONCEPTOS.Item("DPE").Total = cantidad
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies the worker's rest days with no capture check, so any captured value is ignored.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("DDESC").Total = mTRABAJADOR.DiasDescanso
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Disability days come from Cap1 when that is nonzero or when the concept is captured.
    ''' Otherwise they come from the worker's DiasIncapacidad.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                    ' Only the captured path lowers worked days, and it is not clamped here, so
                    ' DVIG 3 with Cap1 5 leaves −2. This must run after c_DVIG, or the deduction
                    ' is overwritten by c_DVIG's recalculation.
                    .Item("DVIG").Total -= .Item("DINCAP").Cap1
                Else
                    ' Days read from the worker record do not change DVIG.
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

End Class
