' Computes the payroll perception concepts 41A through 44Z for one worker and period by reading
' and writing items of the shared concept collection `mCONCEPTOS`, keyed by concept code. Each
' function lets a captured value (`Capturado`, with `Cap1`/`Cap2`/`Cap3`) take the place of the
' computed amount, then sets `Total`, `Exento` and `Gravado`, and usually adds the result to an
' accumulator such as `PGR1` or `PSGR`. Some functions read or overwrite other concepts: 41B reads
' 40B, 41C writes 40B, 41A writes 53E, and 44Z consumes 44, 44A and 28. So the caller's order
' matters: p_44 and p_44A must run before p_44Z. Errors are shown in a message box and swallowed,
' and no function returns a value.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_INS
    Implements I_FORMULARIO

#Region "Metodos Privados"
#End Region

#Region "Metodos Publicos"
    ''' <summary>
    ''' When 41A is captured, a nonzero `Cap2` wins over `Cap1`. Without a capture, `Total` keeps
    ''' whatever it already held, and any month-end bonus below is added on top of it.
    ''' </summary>
    Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '''''Premio de Asistencia Puntualidad
        Try
            With mCONCEPTOS
                If .Item("41A").Capturado = True Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If
                ' `Mid` is 1-based, so this checks characters 5 to 7 of the trimmed position key.
                ' For example, "ABCD605X" gives "605" and adds 100. The three groups don't share
                ' codes, so at most one bonus applies.
                If mTRABAJADOR.ClaveCompania.Trim = "012" And mPERIODO.IsMesFin = True Then
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "605" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "615" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "623" Then
                        .Item("41A").Total += 100
                    End If
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "610" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "628" Then
                        .Item("41A").Total += 150
                    End If
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "612" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "613" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "616" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "601" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "607" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "608" Then
                        .Item("41A").Total += 80
                    End If
                End If
                ' 53E is overwritten, not accumulated, so it always mirrors the final 41A amount.
                ' 41A is then added to the `PGR1` total and treated as fully taxable.
                .Item("53E").Total = .Item("41A").Total
                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch EX As Exception
            ' The exception is only displayed. The concepts keep whatever values were written
            ' before the failure, and the payroll run goes on.
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & EX.Message)
        End Try

    End Function
    ''' <summary>
    ''' A capture uses `Cap1` only. Otherwise, company "005" with branch "005" copies the captured
    ''' `Cap1` of 40B. Every other worker keeps the incoming `Total`, which is still added to
    ''' `PGR1`.
    ''' </summary>
    Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41B").Capturado Then
                    .Item("41B").Total = .Item("41B").Cap1
                ElseIf mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                    .Item("41B").Total = .Item("40B").Cap1
                End If
                .Item("PGR1").Total += .Item("41B").Total
                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & EX.Message)
        End Try

    End Function
    ''' <summary>
    ''' A captured `Cap1` is a count of days paid at the daily salary. For example, 2 × 300 = 600.
    ''' The result is mirrored into 40B as fully taxable.
    ''' </summary>
    Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                'Concepto Capturado
                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                ElseIf mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.CategoriaFactor = "S" And (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") And (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then
                    .Item("41C").Total = mTRABAJADOR.SueldoDiario
                    If .Item("DAUS").Total - .Item("DIASO").Total <> 0 Or .Item("DIASR").Total <> 0 Then
                        .Item("41C").Total = 0
                    End If
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If

                ' This addition runs in every branch, so an uncaptured, non-matching worker adds
                ' the prior 41C `Total` to `PGR1`.
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured `Cap1` sets the total. The amount, captured or prior, is added to `PGR1` and is
    ''' fully taxable.
    ''' </summary>
    Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41D").Capturado = True Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If
                .Item("PGR1").Total += .Item("41D").Total
                .Item("41D").Exento = 0.0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as 41D: captured `Cap1` or the prior total goes to `PGR1`, fully taxable.
    ''' </summary>
    Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41E").Capturado = True Then
                    .Item("41E").Total = .Item("41E").Cap1
                End If
                .Item("PGR1").Total += .Item("41E").Total
                .Item("41E").Exento = 0.0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' `MOD_CALCULO` = "F" marks a settlement run. In that mode vacation days are ignored, and
    ''' concept 42 is zeroed unless its `IsFiniquito` flag is nonzero.
    ''' </summary>
    Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                                                      ByVal MOD_CALCULO As String)
        Dim ImporteFondoEmpresa As Double = 0
        Dim importebase As Double
        Dim ExentoBase As Double
        Dim Tope As Double
        Dim Dias As Double
        Dim PorcentajeFondo As Double
        Dim DVAC As Double
        Dim DiasVigenciaA As Double = 0.0
        Dim DiasClasificacionA As Double = 0.0
        Dim DiasClasificacionD As Double = 0.0


        Try

            With mCONCEPTOS

                importebase = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim importeExento As Double = IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                DVAC = .Item("DVAC").Total
                If MOD_CALCULO = "F" Then DVAC = 0

                ' 30 × 10 × 0.13 = 39 monthly base units. The next line prorates this by days, so
                ' `Tope` = base × 1.3 × days. With base 100 and 15 days: 3900 / 30 × 15 = 1950.
                Tope = importebase * 30 * 10 * 0.13 '' aquí se le puso 10 hasta que amplié porcentajes de fondo
                Tope = Tope / 30 * (.Item("DNOM").Total + DVAC + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)

                ' The exempt ceiling uses the same 39-unit month but no day proration. The amount
                ' already exempted this month (`EX42` monthly accumulation) is subtracted and the
                ' result floored at 0, so repeated runs in one month share a single ceiling.
                ExentoBase = importeExento * 30 * 10 * 0.13 '' aquí se le puso 10 hasta que amplié porcentajes de fondo
                ExentoBase -= mANUALES.Item("EX42").AcumuladoMensual

                ExentoBase = IIf(ExentoBase <= 0, 0, ExentoBase)

                PorcentajeFondo = 0.13
                Dias = (mPERIODO.Dias)
                ' A captured amount bypasses both `Tope` and `ExentoBase`. The whole captured
                ' amount becomes exempt.
                If mCONCEPTOS.Item("42").Capturado Then

                    If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                        mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                        ImporteFondoEmpresa = mCONCEPTOS.Item("42").Total
                    Else
                        ImporteFondoEmpresa = 0
                        mCONCEPTOS.Item("42").Total = ImporteFondoEmpresa
                    End If
                    If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = 0 Then
                        ImporteFondoEmpresa = 0
                        mCONCEPTOS.Item("42").Cap1 = ImporteFondoEmpresa
                        mCONCEPTOS.Item("42").Cap2 = ImporteFondoEmpresa
                        mCONCEPTOS.Item("42").Cap3 = ImporteFondoEmpresa
                        mCONCEPTOS.Item("42").Total = ImporteFondoEmpresa
                        mCONCEPTOS.Item("42").Capturado = False
                    End If

                    .Item("42").Exento = ImporteFondoEmpresa

                Else


                    ' Both lists are searched for the key wrapped in commas, so "12" does not
                    ' match "120". The parameter strings must therefore start and end with a
                    ' comma. On a match the function exits before touching 42, `EX42` or `PSGR`.
                    If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                    If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function
                    DiasVigenciaA = .Item("DVIG").Total + DVAC + .Item("SEPD").Total + .Item("DPEND").Total
                    DiasClasificacionA = DVAC + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total
                    DiasClasificacionD = .Item("DAUS").Total - .Item("DIASO").Total
                    ' The days are `DVIG` plus added days (`DVAC` + `DIASC` + `DPEND` + `SEPD`)
                    ' minus absences net of `DIASO` (`DAUS` − `DIASO`). The result replaces the
                    ' value computed just above and is floored at 0.
                    DiasVigenciaA = .Item("DVIG").Total + DiasClasificacionA - DiasClasificacionD

                    If DiasVigenciaA <= 0 Then DiasVigenciaA = 0

                    ' The first character "S" of the worker type selects the `FondoAhorroSp` rate.
                    ' Any other value uses `FondoAhorroCp`.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        PorcentajeFondo = gPARAMS02.FondoAhorroSp
                    Else
                        PorcentajeFondo = gPARAMS02.FondoAhorroCp
                    End If


                    ' Example: daily salary 500 × 15 days × 0.13 = 975. `Cap1` then records the 15
                    ' days used, not an amount.
                    ImporteFondoEmpresa = mTRABAJADOR.SueldoDiario * DiasVigenciaA * PorcentajeFondo

                    .Item("42").Cap1 = DiasVigenciaA
                    mCONCEPTOS.Item("42").Total = ImporteFondoEmpresa
                    'agregado dic 22 se emplea para queel movimiento cuando es tipo Fondo de ahorro
                    If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = 0 Then
                        ImporteFondoEmpresa = 0
                        mCONCEPTOS.Item("42").Cap1 = ImporteFondoEmpresa
                        mCONCEPTOS.Item("42").Cap2 = ImporteFondoEmpresa
                        mCONCEPTOS.Item("42").Cap3 = ImporteFondoEmpresa
                        mCONCEPTOS.Item("42").Total = ImporteFondoEmpresa
                        mCONCEPTOS.Item("42").Capturado = False

                    End If
                    ' The order matters: the amount is first capped at the prorated `Tope`, and
                    ' then the exempt part is the lesser of that capped amount and the remaining
                    ' `ExentoBase`. For example, 975 against `ExentoBase` 600 gives `Exento` 600.
                    If ImporteFondoEmpresa > Tope Then ImporteFondoEmpresa = Tope
                    If ImporteFondoEmpresa > ExentoBase Then
                        .Item("42").Exento = ExentoBase
                    Else
                        .Item("42").Exento = ImporteFondoEmpresa
                    End If

                End If

                ' `EX42` carries the exempt part forward, so the taxable difference below can be
                ' computed and accumulated.
                .Item("42").Total = ImporteFondoEmpresa
                .Item("EX42").Total = .Item("42").Exento

                ' This runs before the TipoNomina 6 reset below, so payroll type 6 adds nothing to
                ' PSGR.
                If mPERIODO.TipoNomina <> 6 Then .Item("PSGR").Total += .Item("42").Total - .Item("EX42").Total

                ' Payroll type 6 pays no savings-fund contribution at all. This is the only place
                ' in this function that writes 42's `Gravado`.
                If mPERIODO.TipoNomina = 6 Then
                    .Item("42").Total = 0
                    .Item("EX42").Total = 0
                    .Item("42").Exento = 0
                    .Item("42").Gravado = 0

                End If

                If mTRABAJADOR.ClaveCompania.Trim = "001" Then


                    ' Single quotes are doubled so the worker key is a valid literal inside the
                    ' `DataTable.Select` filter. Only the first matching row is used.
                    Dim ROWS() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & Replace(mTRABAJADOR.Clave.Trim, "'", "''") & "'")
                    Dim COMP_EJECUTIVA As Boolean = False
                    If ROWS.Length > 0 Then
                        ' A `DBNull` flag counts as `False`.
                        COMP_EJECUTIVA = IIf(IsDBNull(ROWS(0).Item("COMP_EJECUTIVA")) = False, ROWS(0).Item("COMP_EJECUTIVA"), False)

                    End If

                    ' For flagged workers, a positive concept 13 is reduced by the contribution
                    ' and made fully taxable. For example, 5000 − 975 = 4025.
                    If COMP_EJECUTIVA = True Then
                        If .Item("13").Total > 0 Then
                            .Item("13").Total -= .Item("42").Total
                            .Item("13").Exento = 0
                            .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                        End If
                    End If


                End If


            End With
        Catch EX As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' A capture takes the first nonzero of `Cap1`, `Cap2` and `Cap3`, or 0 if all are zero.
    ''' Without a capture, `Total` is left as is. Both `Exento` and `Gravado` are zeroed, and
    ''' nothing is added to `PGR1`.
    ''' </summary>
    Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("42A")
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
                .Exento = 0.0
                .Gravado = 0.0
            End With
        Catch EX As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & EX.Message)
        End Try
    End Function
    Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("43").Capturado = True Then
                    .Item("43").Total = .Item("43").Cap1
                End If
                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Without a capture, the refund is the balance of saldo "54" when that balance exists.
    ''' Otherwise the prior `Total` stays. The refund is fully exempt and mirrored into `EX44`.
    ''' </summary>
    Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("44")
                If .Capturado Then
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
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS("54").Saldo
                    End If

                End If

                mCONCEPTOS("EX44").Total = .Total
                .Exento = .Total
                .Gravado = 0
            End With
        Catch EX As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rule as p_44, but it draws on saldo "54A" and mirrors into `EX44A`.
    ''' </summary>
    Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("44A")
                If .Capturado Then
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
                    If mSALDOS.Item("54A") IsNot Nothing Then
                        .Total = mSALDOS("54A").Saldo
                    End If

                End If

                mCONCEPTOS("EX44A").Total = .Total
                .Exento = .Total
                .Gravado = 0
            End With
        Catch EX As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' This writes concept "43", the same item p_43_ValesGasolina_ uses. Without a capture, the
    ''' total is the annual accumulation of 54 minus half of 71's total. For example, 12000 − 800 /
    ''' 2 = 11600. `Exento` and `Gravado` are not touched.
    ''' </summary>
    Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("43")
                If .Capturado Then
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
                    .Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)

                End If

            End With

        Catch EX As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Without a capture, this uses the same formula as p_43_LiquidacionFondoAhorroTrabajador, the
    ''' annual accumulation of concept 54 minus half of 71, and stores it in 43A. `Exento` and
    ''' `Gravado` are not touched.
    ''' </summary>
    Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("43A")
                If .Capturado Then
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
                    .Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)

                End If

            End With

        Catch EX As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unlike the other capture handlers, when all three `Cap` fields are zero the prior 44Z
    ''' `Total` is kept rather than set to 0.
    ''' </summary>
    Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("44Z").Capturado() Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' Without a capture, 44Z sums the employee refund (44), the employer refund
                    ' (44A) and concept 28. This reads their final totals, so p_44 and p_44A must
                    ' already have run.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                ' The source totals are cleared so the combined amount appears only under 44Z. The
                ' clearing happens even when 44Z was captured. `EX44` and `EX44A` keep their
                ' values.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With
        Catch EX As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & EX.Message)
        End Try
    End Function

#End Region

#Region "Propiedades"
#End Region


End Class
