' Fills in payroll concept totals for one worker and one period: captured deductions, day counts,
' the split of social welfare into exempt and taxed parts, cash rounding and net pay. Every method
' reads and writes entries of the shared concept collection by code string, so results pass
' between methods only through that collection and the call order matters: c_DVIG_DiasTrabajados
' reads DPXP and DIPE, c_49_PrevisionSocial reads DVIG, DVAC, DPEND and DICG, and
' c_NETO_NetoDeNomina reads PERC and DEDU after d_REDO_REDONDEO_ may have changed DEDU. Day counts
' come from filtering global DataTables by worker key, date range and type, with one row counted
' as one day. Each method catches any exception and shows it in a message box without rethrowing,
' so the collection can be left partly updated. The functions declare no return type and have no
' Return, so they return Nothing; Option Strict Off also lets Double totals be assigned to Integer
' variables without explicit conversion.
Option Strict Off

Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.ZALBENO.CALCULO.STRUCTS

Imports MinetraCalculos.MOD_DECLARACIONES


Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS

Partial Public Class CLS_GARDAZO : Implements I_FORMULARIO

    ''' <summary>
    ''' When 65I is captured its Total becomes Cap1; the inner branch gives the same result as a
    ''' plain copy, since a zero Cap1 also yields 0. When not captured, Total keeps whatever value
    ''' it already had.
    ''' </summary>
    Public Function d_65I_CxC_HERRAMIENTAS_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65I").Capturado = True Then
                    If .Item("65I").Cap1 <> 0 Then
                        .Item("65I").Total = .Item("65I").Cap1
                    Else
                        .Item("65I").Total = 0
                    End If
                End If
            End With
        Catch exp As System.Exception
            System.Windows.Forms.MessageBox.Show("d_65I_CxC_HERRAMIENTAS_TRAB_ : " & exp.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as 65I, applied to 65J: a captured entry takes Cap1 as its Total, including zero,
    ''' and an uncaptured entry is left alone.
    ''' </summary>
    Public Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65J").Capturado = True Then
                    If .Item("65J").Cap1 <> 0 Then
                        .Item("65J").Total = .Item("65J").Cap1
                    Else
                        .Item("65J").Total = 0
                    End If
                End If
            End With
        Catch exp As System.Exception
            System.Windows.Forms.MessageBox.Show("d_65J_CxC_TURIBONOS_ : " & exp.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-copy rule, applied to concept 66.
    ''' </summary>
    Public Function d_66_FUNCIONARIOS_Y_EMPLEADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("66").Capturado = True Then
                    If .Item("66").Cap1 <> 0 Then
                        .Item("66").Total = .Item("66").Cap1
                    Else
                        .Item("66").Total = 0
                    End If
                End If
            End With
        Catch exp As System.Exception
            System.Windows.Forms.MessageBox.Show("d_66_FUNCIONARIOS_Y_EMPLEADO_ : " & exp.Message)
        End Try
    End Function

    ''' <summary>
    ''' Ignores Capturado and takes the first nonzero of Cap1, Cap2 and Cap3. For example, Cap1 = 0,
    ''' Cap2 = 150 and Cap3 = 80 give Total = 150. If all three are zero, Total is not reset and
    ''' keeps its earlier value.
    ''' </summary>
    Public Function d_66A_CURSO_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
        Catch exp As System.Exception
            System.Windows.Forms.MessageBox.Show("d_66A_CURSO_INGLES_() : " & exp.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero rule over Cap1 to Cap3, applied to 66B.
    ''' </summary>
    Public Function d_66B_CURSO_FRANCES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
        Catch exp As System.Exception
            System.Windows.Forms.MessageBox.Show("d_66B_CURSO_FRANCES_() : " & exp.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero rule over Cap1 to Cap3, applied to 66C.
    ''' </summary>
    Public Function d_66C_DESC_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
        Catch exp As System.Exception
            System.Windows.Forms.MessageBox.Show("d_66C_DESC_CALZADO_() : " & exp.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero rule over Cap1 to Cap3, applied to 67.
    ''' </summary>
    Public Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
        Catch exp As System.Exception
            System.Windows.Forms.MessageBox.Show("d_67_AJUSTE_SUELDO_NETO_() : " & exp.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 68 takes Cap1 as its Total, even when Cap1 is zero. An uncaptured entry is
    ''' untouched.
    ''' </summary>
    Public Function d_68_ANTICIPO_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68").Capturado = True Then
                    .Item("68").Total = .Item("68").Cap1
                End If
            End With
        Catch exp As System.Exception
            System.Windows.Forms.MessageBox.Show("d_68_ANTICIPO_AGUINALDO_ : " & exp.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero rule over Cap1 to Cap3, applied to 69.
    ''' </summary>
    Public Function d_69_OTROS_DESCUENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
        Catch exp As System.Exception
            System.Windows.Forms.MessageBox.Show("d_69_OTROS_DESCUENTOS_() : " & exp.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cash-paid workers only: rounds TOTA to whole units and moves the cents into REDO and DEDU.
    ''' Because it changes DEDU, it has to run after TOTA is final and before NETO is computed from
    ''' DEDU.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The pay type is compared after trimming and upper-casing, so " efectivo "
                ' matches too. Any other pay type leaves TOTA, REDO and DEDU unchanged.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with no MidpointRounding argument rounds halves to even, so
                    ' 1234.5 becomes 1234 and 1235.5 becomes 1236.
                    Dim depurado As Double = Math.Round(.Item("TOTA").Total, 0)
                    ' The sign of the difference says which way TOTA moved. For example, 1234.56
                    ' rounds to 1235, so the difference is 1234.56 - 1235 = -0.44.
                    Dim redondeo As Double = .Item("TOTA").Total - depurado
                    ' Rounding to two decimals removes the binary floating-point residue left by
                    ' the subtraction.
                    redondeo = Math.Round(redondeo, 2)
                    .Item("REDO").Total = redondeo
                    .Item("TOTA").Total = depurado
                    ' The same signed amount is added to DEDU. A negative REDO such as -0.44
                    ' lowers deductions, and a positive one raises them.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch exp As System.Exception
            System.Windows.Forms.MessageBox.Show("d_REDO_REDONDEO_ : " & exp.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured DAGU takes Cap1 as its Total; an uncaptured one is left as it was.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DAGU").Capturado = True Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If
            End With
        Catch exp As System.Exception
            System.Windows.Forms.MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & exp.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured DPTU takes Cap1 as its Total; an uncaptured one is left as it was.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DPTU").Capturado = True Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With
        Catch exp As System.Exception
            System.Windows.Forms.MessageBox.Show("c_DPTU_DIAS_PTU_ : " & exp.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds up the social-welfare concepts into 49, caps the exempt part at a daily base times the
    ''' counted days, and sends the exempt and taxed parts to EXEN and PGR1. The day concepts it
    ''' reads must already be computed.
    ''' </summary>
    Public Function c_49_PrevisionSocial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Exento49 As Double
                Dim concepto As Object
                Dim SalarioMaximoSS As Double

                ' The four day totals are summed and implicitly converted to Integer, which rounds
                ' to even. For example, DVIG 14 + DVAC 1 + DPEND 0 + DICG 0 gives 15. Negative
                ' DVIG is impossible here only if c_DVIG_DiasTrabajados clamped it first.
                Dim DiasBase As Integer = (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DICG").Total)
                ' The daily base is the UMA when the concept's AplicaUma is "SI"; any other value
                ' selects the minimum wage. For example, a daily base of 100.81 times 15 days
                ' gives 1512.15.
                SalarioMaximoSS = CDbl(IIf(.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * DiasBase

                ' Truncation drops the cents instead of rounding, so 1512.15 becomes 1512 and
                ' 1512.99 would also become 1512.
                SalarioMaximoSS = Decimal.Truncate(CDec(SalarioMaximoSS))
                ' The sum is added onto whatever Total 49 already holds, so that starting value
                ' becomes part of the result. The list comes from
                ' gPARAMS02.ConceptosPrevisionSocial, and an empty list leaves the Total
                ' unchanged.
                For Each concepto In gPARAMS02.ConceptosPrevisionSocial
                    .Item("49").Total += .Item(concepto).Total
                Next

                ' The exempt part is the smaller of the Total and the cap. For example, a Total of
                ' 1800 with a cap of 1512 makes EX49 = 1512, while a Total of 900 is fully exempt.
                Exento49 = IIf(.Item("49").Total <= SalarioMaximoSS, .Item("49").Total, SalarioMaximoSS)
                .Item("EX49").Total = Exento49

                ' EXEN and PGR1 accumulate across callers. With the example above, EXEN gains 1512
                ' and PGR1 gains the taxed 288.
                .Item("EXEN").Total += .Item("EX49").Total
                .Item("PGR1").Total += (.Item("49").Total - .Item("EX49").Total)
                .Item("49").Exento = Exento49
                .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
            End With
        Catch exp As System.Exception
            System.Windows.Forms.MessageBox.Show("c_49_PrevisionSocial : " & exp.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured DVAC takes the first nonzero of Cap1 to Cap3, or 0 if all are zero. Otherwise the
    ''' days are counted from the vacation tables, and the counts are written back into Cap1 and
    ''' Cap2.
    ''' </summary>
    Public Function c_DVAC_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cnsVacaciones As String
            Dim cnsVacacionesAnti As String
            Dim fInicial As Date
            Dim fFinal As Date
            Dim dAUS As Integer
            Dim dVAC As Integer

            With mCONCEPTOS
                If .Item("DVAC").Capturado Then
                    'Por Captura.
                    If .Item("DVAC").Cap1 <> 0 Then
                        .Item("DVAC").Total = .Item("DVAC").Cap1
                    ElseIf .Item("DVAC").Cap2 <> 0 Then
                        .Item("DVAC").Total = .Item("DVAC").Cap2
                    ElseIf .Item("DVAC").Cap3 <> 0 Then
                        .Item("DVAC").Total = .Item("DVAC").Cap3
                    Else
                        .Item("DVAC").Total = 0
                    End If
                Else
                    ' In the nested With blocks the innermost, mPERIODO, decides what a leading
                    ' dot refers to, so .FechaCorteInicial and .FechaInicial are period dates.
                    With mTRABAJADOR
                        With mCONCEPTOS
                            With mPERIODO
                                dAUS = 0
                                dVAC = 0

                                ' A setting of "A" selects the period's cut-off dates; any other
                                ' value selects its ordinary start and end dates.
                                If gPARAMS02.TipoCorteVacaciones = "A" Then
                                    fInicial = .FechaCorteInicial
                                    fFinal = .FechaCorteFinal
                                Else
                                    fInicial = .FechaInicial
                                    fFinal = .FechaFinal
                                End If

                                ' When the worker's last movement falls inside the range, counting
                                ' starts from that date, so earlier vacation rows are excluded.
                                If mTRABAJADOR.FechaUltimoMov >= fInicial And mTRABAJADOR.FechaUltimoMov <= fFinal Then
                                    fInicial = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' The DataTable filter matches the trimmed worker key, a date
                                ' window written as dd/MM/yyyy text, and absence key 'V'. Each
                                ' matching row counts as one day.
                                cnsVacaciones = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "') and (fecha >= '" & Format(fInicial, "dd/MM/yyyy") & "' and fecha <='" & Format(fFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                                dAUS = gdtVACACIONES.Select(cnsVacaciones).Length

                                cnsVacacionesAnti = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "') and (CLAVE_AUSENTISMO ='V')"
                                ' The second table is filtered by worker and 'V' only, with no
                                ' date window, so all of its matching rows count.
                                dVAC = gdtVACACIONESANTI.Select(cnsVacacionesAnti).Length

                                ' Cap1 keeps the in-window count and Cap2 the count from the
                                ' second table, and Total is their sum. For example, 3 and 2 give
                                ' DVAC = 5.
                                mCONCEPTOS.Item("DVAC").Cap1 = dAUS
                                mCONCEPTOS.Item("DVAC").Cap2 = dVAC
                                mCONCEPTOS.Item("DVAC").Total = dAUS + dVAC
                            End With
                        End With

                    End With

                End If
            End With
        Catch exp As System.Exception
            System.Windows.Forms.MessageBox.Show("c_DVAC_DiasVacaciones : " & exp.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured DPXP takes Cap1 as its Total. Otherwise it counts paternity-leave rows of type
    ''' 'PP' in the absence table as a positive day count, which c_DVIG_DiasTrabajados later
    ''' subtracts.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim dAUS As Integer = 0
                        Dim fInicial As Date
                        Dim fFinal As Date
                        Dim cnsAUS As String

                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            ' The date window is chosen by TipoCorteAusentismo, with the same "A"
                            ' rule as the vacation cut-off, and is then moved to the last movement
                            ' date when that date lies inside it.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                fInicial = .FechaCorteInicial
                                fFinal = .FechaCorteFinal
                            Else
                                fInicial = .FechaInicial
                                fFinal = .FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= fInicial And mTRABAJADOR.FechaUltimoMov <= fFinal Then
                                fInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            cnsAUS = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(fFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            dAUS = gdtAUSENTISMOSc.Select(cnsAUS).Length

                            ' Cap1 records the counted days, so the computed value stays visible
                            ' next to the Total.
                            mCONCEPTOS.Item("DPXP").Cap1 = dAUS
                            mCONCEPTOS.Item("DPXP").Total = dAUS
                        End If
                    End With
                End With
            End With
        Catch exp As System.Exception
            System.Windows.Forms.MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & exp.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured DPEND takes the first nonzero of Cap1 to Cap3, or 0 if all are zero. When not
    ''' captured, its Total is left untouched.
    ''' </summary>
    Public Function c_DPEND_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("DPEND")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
            End With
        Catch exp As System.Exception
            System.Windows.Forms.MessageBox.Show("c_DPEND_DiasPendientes : " & exp.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured DVIG takes the first nonzero capture, or 0. Otherwise worked days are the
    ''' worker's days less vacation days, permission days, DPXP and DIPE, clamped at zero.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("DVIG")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    Dim dTRAB As Integer = mTRABAJADOR.DiasTrabajados
                    Dim DiasVacaciones As Integer = mTRABAJADOR.DiasVacaciones
                    Dim DiasPermiso As Integer = mTRABAJADOR.DiasPermiso

                    ' DIPE is stored negative by c_DIPE_DiasPermisoSinGoce, so subtracting it adds
                    ' those days. For example, 15 - 1 - 0 - 2 - (-1) = 13. The result is
                    ' implicitly converted to Integer.
                    dTRAB = dTRAB - DiasVacaciones - DiasPermiso - mCONCEPTOS.Item("DPXP").Total - mCONCEPTOS.Item("DIPE").Total
                    mCONCEPTOS.Item("DVIG").Total = dTRAB
                    ' Clamps a negative result, such as 1 - 4 = -3, to 0.
                    .Total = IIf(.Total > 0, .Total, 0)
                End If
            End With
        Catch exp As System.Exception
            System.Windows.Forms.MessageBox.Show("c_DVIG_DiasTrabajados : " & exp.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured DVIG takes Cap1 as its Total. Otherwise Total is overwritten with the worker's
    ''' DiasTrabajados only when CategoriaFactor is "S", with no deductions; other categories keep
    ''' the existing Total.
    ''' </summary>
    Public Overridable Function c_DVIG_DiasTrabajadosContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("DVIG")
                If .Capturado = True Then
                    .Total = .Cap1
                Else
                    If mTRABAJADOR.CategoriaFactor = "S" Then
                        Dim dTRAB As Double = mTRABAJADOR.DiasTrabajados
                        .Total = dTRAB
                    End If
                End If
            End With
        Catch exp As System.Exception
            System.Windows.Forms.MessageBox.Show("c_DVIG_DiasTrabajadosContingencia : " & exp.Message)
        End Try
    End Function

    ''' <summary>
    ''' When NETO is captured with a nonzero Cap1, that value wins; a captured zero leaves Total as
    ''' it was. When not captured, net pay is PERC minus DEDU. For example, 5000 - 1200.44 =
    ''' 3799.56.
    ''' </summary>
    Public Function c_NETO_NetoDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("NETO")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    End If
                Else
                    .Total = mCONCEPTOS.Item("PERC").Total - mCONCEPTOS.Item("DEDU").Total
                End If
            End With
        Catch exp As System.Exception
            System.Windows.Forms.MessageBox.Show("c_NETO_NetoDeNomina : " & exp.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type F, S and R rows in the absence table and stores the count as a negative number.
    ''' For example, 2 rows give DAUS = -2.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasAusentismo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim dAUS As Integer = 0
                        Dim fInicial As Date
                        Dim cnsAUS As String

                        ' This test uses the period's ordinary dates, but the fallback start and
                        ' the fixed end on the query use the cut-off dates, so the window runs
                        ' either from the last movement date or from FechaCorteInicial, up to
                        ' FechaCorteFinal.
                        If mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Then
                            fInicial = mTRABAJADOR.FechaUltimoMov
                        Else
                            fInicial = .FechaCorteInicial
                        End If

                        cnsAUS = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo in ('F','S','R'))"
                        dAUS = gdtFALTAS.Select(cnsAUS).Length

                        mCONCEPTOS.Item("DAUS").Total = dAUS * -1
                    End With
                End With
            End With
        Catch exp As System.Exception
            System.Windows.Forms.MessageBox.Show("c_DAUS_DiasAusentismo: " & exp.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same window rule as c_DAUS_DiasAusentismo, counts type 'O' rows, and stores the
    ''' count negated in DSOL.
    ''' </summary>
    Public Overridable Function c_DSOL_DiasSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim dAUS As Integer = 0
                        Dim fInicial As Date
                        Dim cnsAUS As String

                        If mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Then
                            fInicial = mTRABAJADOR.FechaUltimoMov
                        Else
                            fInicial = .FechaCorteInicial
                        End If

                        cnsAUS = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo ='O')"
                        dAUS = gdtFALTAS.Select(cnsAUS).Length

                        mCONCEPTOS.Item("DSOL").Total = dAUS * -1
                    End With
                End With
            End With
        Catch exp As System.Exception
            System.Windows.Forms.MessageBox.Show("c_DSOL_DiasSolidario : " & exp.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type 'P' rows in the absence table and stores the count negated in DIPE, which
    ''' c_DVIG_DiasTrabajados reads.
    ''' </summary>
    Public Overridable Function c_DIPE_DiasPermisoSinGoce(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim dAUS As Integer = 0
                        Dim fInicial As Date
                        Dim cnsAUS As String

                        If mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Then
                            fInicial = mTRABAJADOR.FechaUltimoMov
                        Else
                            fInicial = .FechaCorteInicial
                        End If

                        cnsAUS = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo ='P')"
                        dAUS = gdtFALTAS.Select(cnsAUS).Length

                        ' When PagoConfianza is on, the count is capped at the current DVIG Total.
                        ' For example, 5 rows with DVIG 3 give 3 and then DIPE = -3. The value
                        ' read depends on whether DVIG was computed before this call.
                        If gPARAMS02.PagoConfianza = True And dAUS > mCONCEPTOS.Item("DVIG").Total Then
                            dAUS = mCONCEPTOS.Item("DVIG").Total
                            ' A negative DVIG would otherwise become the cap, so it is floored at
                            ' 0, which gives DIPE = 0.
                            dAUS = IIf(dAUS < 0, 0, dAUS)
                        End If

                        mCONCEPTOS.Item("DIPE").Total = dAUS * -1
                    End With
                End With
            End With
        Catch exp As System.Exception
            System.Windows.Forms.MessageBox.Show("c_DIPE_DiasPermisoSinGoce: " & exp.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same window rule, counts type 'C' rows in the absence table rather than the absence
    ''' list used by the other counters, and stores the count as a positive number.
    ''' c_49_PrevisionSocial then adds it into its day base.
    ''' </summary>
    Public Overridable Function c_DICG_DiasPermisoConGoce(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim dAUS As Integer = 0
                        Dim fInicial As Date
                        Dim cnsAUS As String

                        If mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Then
                            fInicial = mTRABAJADOR.FechaUltimoMov
                        Else
                            fInicial = .FechaCorteInicial
                        End If

                        cnsAUS = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo ='C')"
                        dAUS = gdtAUSENTISMOSc.Select(cnsAUS).Length

                        mCONCEPTOS.Item("DICG").Total = dAUS
                    End With
                End With
            End With
        Catch exp As System.Exception
            System.Windows.Forms.MessageBox.Show("c_DICG_DiasPermisoConGoce: " & exp.Message)
        End Try
    End Function


End Class

End Namespace
