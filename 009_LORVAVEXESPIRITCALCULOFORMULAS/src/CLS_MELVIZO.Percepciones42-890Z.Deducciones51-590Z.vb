' Partial-class methods that work out payroll concepts by reading and writing entries of a concept
' collection keyed by code strings, taking rates and limits from gPARAMS02, and catching every
' exception into a MessageBox instead of rethrowing it. Results land in the entries' Total, Exento
' and Gravado fields, not in a return value. That shared collection fixes a call order: p_42 fills
' 42, 54 and 54A before p_44 and p_44A add 42's Total, p_44 assigns EX44 before p_44A adds to it,
' and p_42, p_45 and p_50 add into PSGR or PGR1, which d_51_ISPT_ then reads as its taxable base.
' d_51x_REGLAMENTO_86_PTU_ is a separate path that writes 51B from concepts 31, 31C and 04A.
Imports LORVAVEX.ESPIRIT
Partial Public Class CLS_MELVIZO
    Implements I_FORMULARIO

#Region "Funciones de Nomina"

    ''' <summary>
    ''' Works out concept 42 either from a captured amount or from SueldoDiario, a day total and a
    ''' worker-type percentage, splits it into an exempt part limited by what EX42 already holds in
    ''' mANUALES, mirrors the amount into 54 and 54A and adds the taxable remainder to PSGR.
    ''' </summary>
    Function p_42_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                Dim wTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim wCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim wANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

                ' The cap base and the exempt base are chosen by two different flags (the string
                ' AplicaUma = "SI" versus Exento_UMA), so one can use UMA_Diario while the other
                ' uses SalarioMinimoDf.
                Dim uFondoAhorro As Double = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim xFondoAhorro As Double = IIf(mCONCEPTOS("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim TopeFondoAhorro As Double
                Dim ExentoFondoAhorro As Double
                Dim FondoAhorroEmpresa As Double
                Dim dias As Double
                Dim TotalPercepciones As Double
                Dim FAhorro As Double


                ' Example: with a daily base of 100 this gives 100 * 30 * 10 * 0.13 = 3900, and
                ' the next line halves it to a cap of 1950 per run.
                TopeFondoAhorro = uFondoAhorro * 30 * 10 * 0.13

                TopeFondoAhorro = TopeFondoAhorro / 2


                ' The exempt limit is not halved: with a base of 100 it starts at 3900, and if
                ' EX42 has already accumulated 3000 this month, 900 remains; any negative result
                ' is clamped to 0 so Exento never goes below zero.
                ExentoFondoAhorro = xFondoAhorro * 30 * 10 * 0.13

                ExentoFondoAhorro = ExentoFondoAhorro - wANUALES("EX42").AcumuladoMensual

                ExentoFondoAhorro = IIf(ExentoFondoAhorro <= 0, 0, ExentoFondoAhorro)
                dias = .Dias

                ' Sum of the DVIG, DVAC and DPXP totals, used below as the multiplier of
                ' SueldoDiario in the formula branch.
                TotalPercepciones = wCONCEPTOS("DVIG").Total + wCONCEPTOS("DVAC").Total + wCONCEPTOS("DPXP").Total

                ' A captured Cap1 is taken as the full amount with no TopeFondoAhorro cap; only
                ' the exempt split still applies.
                If wCONCEPTOS("42").Capturado Then
                    wCONCEPTOS("42").Total = wCONCEPTOS("42").Cap1
                    FAhorro = wCONCEPTOS("42").Total

                    If FAhorro > ExentoFondoAhorro Then
                        wCONCEPTOS("42").Exento = ExentoFondoAhorro
                    Else
                        wCONCEPTOS("42").Exento = FAhorro
                    End If
                Else
                    Dim porcentajeFA As Double

                    ' Worker types "SA" and "SB" (after trimming) take FondoAhorroSp, every other
                    ' type takes FondoAhorroCp.
                    If wTRABAJADOR.TipoTrabajador.Trim = "SA" Or wTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                        porcentajeFA = gPARAMS02.FondoAhorroSp
                    Else
                        porcentajeFA = gPARAMS02.FondoAhorroCp
                    End If

                    ' Example: SueldoDiario 200, TotalPercepciones 15 and porcentajeFA 0.13 give
                    ' 390 before the 05 and 14 additions.
                    FAhorro = wTRABAJADOR.SueldoDiario * TotalPercepciones * porcentajeFA

                    '05 GRT
                    Dim grtFA As Double
                    ' Concept 05's Total is added at the same percentage whenever it is not
                    ' negative, and concept 14's whenever it is nonzero; a negative 14 therefore
                    ' lowers FAhorro.
                    If wCONCEPTOS("05").Total >= 0 Then
                        grtFA = wCONCEPTOS("05").Total * porcentajeFA
                    End If

                    '14 Prima Dominical
                    Dim pdFA As Double
                    If wCONCEPTOS("14").Total <> 0 Then
                        pdFA = wCONCEPTOS("14").Total * porcentajeFA
                    End If

                    FAhorro += grtFA
                    FAhorro += pdFA


                    ' Cap first, then exempt split. Example: FAhorro 2100 is cut to 1950; with 900
                    ' exempt left, Exento is 900 and 1050 becomes taxable.
                    If FAhorro > TopeFondoAhorro Then FAhorro = TopeFondoAhorro

                    If FAhorro > ExentoFondoAhorro Then
                        wCONCEPTOS("42").Exento = ExentoFondoAhorro
                    Else
                        wCONCEPTOS("42").Exento = FAhorro
                    End If
                End If

                ' The same amount is written to 42, 54A and 54; p_44 and p_44A later add 42's
                ' Total to the saldo they read, so this method has to run before them.
                wCONCEPTOS("42").Total = FAhorro
                wCONCEPTOS("54A").Total = FAhorro
                wCONCEPTOS("54").Total = FAhorro
                wCONCEPTOS("EX42").Total = wCONCEPTOS("42").Exento


                ' Uses += so PSGR collects taxable parts from several concepts; with the example
                ' above PSGR grows by 1950 - 900 = 1050. d_51_ISPT_ reads PSGR afterwards.
                wCONCEPTOS("PSGR").Total += wCONCEPTOS("42").Total - wCONCEPTOS("EX42").Total

            End With
        Catch ex As Exception
            ' Any exception ends the method here; totals already written above keep their new
            ' values.
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 replaces Total; otherwise the existing Total is kept. Either way the whole
    ''' amount is exempt, nothing is taxable, and EX42A receives the exempt figure.
    ''' </summary>
    Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("42A")
                If .Capturado Then .Total = .Cap1
                .Exento = .Total
                .Gravado = 0
                mCONCEPTOS("EX42A").Total = .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function



    ''' <summary>
    ''' Captured: the first nonzero of Cap1, Cap2, Cap3 becomes Total, or 0 when all are zero, and
    ''' all of it is exempt. Not captured: the amount is the saldo of 54 from mSALDOS plus this
    ''' run's concept 42 Total, also fully exempt.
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
                    .Exento = .Total
                    ' EX44 is assigned here but added to by p_44A, so p_44 must run first or 44A's
                    ' exempt amount would be overwritten.
                    mCONCEPTOS("EX44").Total = .Exento
                Else

                    ' When mSALDOS holds no 54 entry, Total and Exento keep whatever values they
                    ' already had before 42 is added. Example: saldo 5000 and 42 Total 390 give
                    ' Total and Exento of 5390.
                    If Not mSALDOS("54") Is Nothing Then
                        .Total = mSALDOS("54").Saldo
                        .Exento = mSALDOS("54").Saldo
                    End If
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total
                    mCONCEPTOS("EX44").Total = .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same rules as p_44 but for concept 44A and the 54A saldo; it also adds concept 42's Total
    ''' and adds its exempt amount onto EX44 instead of replacing it.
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
                    .Exento = .Total
                    ' Example: if p_44 left EX44 at 5390 and 44A's exempt is 2000, EX44 becomes
                    ' 7390.
                    mCONCEPTOS("EX44").Total += .Exento
                Else
                    'Tomamos el saldo casuado en el periodo
                    If Not mSALDOS("54A") Is Nothing Then
                        .Total = mSALDOS("54A").Saldo
                        .Exento = mSALDOS("54A").Saldo
                    End If

                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total
                    mCONCEPTOS("EX44").Total += .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Works out food-voucher concept 45 and its exempt mirror 49, limited both by a per-run cap
    ''' and by what EX49 has already accumulated this month, counting absences from the global
    ''' gdtFALTAS table.
    ''' </summary>
    Overridable Function p_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                Dim wTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim wCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim wANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim UMA As Double
                Dim SalarioMinimoDf As Double
                Dim ValeDespensa As Double
                Dim FechaIngreso, FechaUltimas As Date
                Dim NumeroFaltas As Integer
                NumeroFaltas = 0
                Dim DiasFaltas As String

                Dim NumeroComparacion As Double

                ' The absence window starts at the worker's last movement date when that date
                ' falls inside the period, otherwise at the period's FechaCorteInicial, and always
                ' ends at FechaCorteFinal.
                If wTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And wTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Then
                    FechaUltimas = wTRABAJADOR.FechaUltimoMov
                Else
                    FechaUltimas = .FechaCorteInicial
                End If

                Dim filtro As String
                ' Single quotes in the worker key are doubled so the filter expression stays well
                ' formed; dates are formatted as dd/MM/yyyy strings and only rows with tipo 'O'
                ' are counted.
                filtro = "(cve146='" & wTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                    "(fha194>='" & Format(FechaUltimas, "dd/MM/yyyy") & "' and fha194<='" & Format(.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='O')"
                ' The number of matching rows is the absence count used both as pay to add back
                ' and as extra days below.
                NumeroFaltas = gdtFALTAS.Select(filtro).Length

                Dim BaseComparacion As Double
                ' Daily pay for the counted absences, added back into the base of non-"S" workers
                ' so absences do not reduce their vouchers.
                BaseComparacion = wTRABAJADOR.SueldoDiario * NumeroFaltas

                Dim Total_Percepciones As Double
                ' Day-like totals of DVIG, DVAC, DPEND and DPXP plus the absence count; it
                ' multiplies the voucher rate for "S" workers and scales the 165 cap for others.
                Total_Percepciones = (wCONCEPTOS("DVIG").Total + wCONCEPTOS("DVAC").Total + wCONCEPTOS("DPEND").Total + wCONCEPTOS("DPXP").Total + NumeroFaltas)

                UMA = IIf(wCONCEPTOS("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim xVale As Double = IIf(mCONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim TopeExento, ValesExento As Double
                ' Example: a daily base of 100 gives a cap of 1520 after Redondea; non-"S" workers
                ' replace this cap below.
                TopeExento = UMA * 15.2
                TopeExento = Redondea(TopeExento)

                ' Monthly exempt room: base * 30 minus EX49 already accumulated, clamped at 0 and
                ' rounded. Example: 100 * 30 = 3000 minus 2500 leaves 500.
                NumeroComparacion = xVale * 30

                NumeroComparacion = NumeroComparacion - wANUALES("EX49").AcumuladoMensual
                NumeroComparacion = IIf(NumeroComparacion <= 0, 0, NumeroComparacion)

                NumeroComparacion = Redondea(NumeroComparacion)
                ValesExento = NumeroComparacion

                Dim ImporteVales As Double
                Dim Vales As Double

                ' A captured Cap1 is rounded and used in full, both as the total and as the exempt
                ' amount; neither TopeExento nor ValesExento limits it.
                If wCONCEPTOS("45").Capturado Then
                    ImporteVales = wCONCEPTOS("45").Cap1
                    ImporteVales = Redondea(ImporteVales)
                    Vales = ImporteVales
                Else
                    ' Only the first character of the trimmed worker type is checked, so any type
                    ' starting with "S" takes the ValesDespensaSc-per-day path.
                    If Mid(wTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then 'Si es salario minimo 
                        ValeDespensa = gPARAMS02.ValesDespensaSc
                        ImporteVales = ValeDespensa * Total_Percepciones
                        ImporteVales = Redondea(ImporteVales)
                    Else 'Si es Mayor a salario minimo 
                        ValeDespensa = gPARAMS02.ValesDespensaCp
                        ' Percentage of the 01, 05 and 20 totals plus the absence pay added back,
                        ' rounded.
                        ImporteVales = (wCONCEPTOS("01").Total + wCONCEPTOS("05").Total + wCONCEPTOS("20").Total + BaseComparacion) * ValeDespensa
                        ImporteVales = Redondea(ImporteVales)

                        ' Example: with .Dias 15 and Total_Percepciones 15 the cap is 165 / 15 *
                        ' 15 = 165.
                        TopeExento = 165 / .Dias * Total_Percepciones
                        TopeExento = Redondea(TopeExento)
                    End If

                    ' Cap the total first, then keep the exempt part at or below the remaining
                    ' monthly room in ValesExento.
                    If ImporteVales > TopeExento Then ImporteVales = TopeExento

                    If ImporteVales > ValesExento Then
                        Vales = ValesExento
                    Else
                        Vales = ImporteVales
                    End If

                End If


                ' Nothing is written when the amount is zero or negative, so 45, 49, EX49 and PSGR
                ' keep their earlier values. Example: 1520 with 500 exempt stores 45 = 1520 / 500
                ' exempt, 49 and EX49 = 500, and adds 1020 to PSGR.
                If ImporteVales > 0 Then

                    wCONCEPTOS("45").Total = ImporteVales
                    wCONCEPTOS("45").Exento = Vales
                    wCONCEPTOS("49").Total = Vales
                    wCONCEPTOS("49").Exento = Vales

                    wCONCEPTOS("EX49").Total = Vales


                    '  20-04-2015
                    wCONCEPTOS("PSGR").Total += (wCONCEPTOS("45").Total - wCONCEPTOS("45").Exento)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 46 is computed only when Subsidio_Incap is nonzero; the capture field used decides
    ''' the formula and the parameter decides whether the result is fully taxable (1) or fully
    ''' exempt (2).
    ''' </summary>
    Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'p_46_SUBSIDIO_POR_INCAP_
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Leaving here with Subsidio_Incap = 0 writes nothing, so concept 46 keeps its
                    ' previous values.
                    If gPARAMS02.Subsidio_Incap = 0 Then Exit Function
                    If mCONCEPTOS("46").Cap1 <> 0 Then
                        ' por el 60% que se descuenta del IMSS SOLO PARA 1 Y 3 DIAS DE INCAPACIDAD
                        mCONCEPTOS("46").Total = (.SueldoDiario * 0.4) * mCONCEPTOS("46").Cap1
                    ElseIf mCONCEPTOS("46").Cap2 <> 0 Then
                        ' por el 60% que se descuenta del IMSS MAYOR DE CUATRO DIAS DE INCAPACIDAD
                        mCONCEPTOS("46").Total = (.SueldoDiario) * mCONCEPTOS("46").Cap2
                    ElseIf mCONCEPTOS("46").Cap3 <> 0 Then
                        mCONCEPTOS("46").Total = mCONCEPTOS("46").Cap3
                    End If
                    ' Any Subsidio_Incap other than 1 or 2 leaves Exento and Gravado as they were,
                    ' even though Total may have changed.
                    If gPARAMS02.Subsidio_Incap = 1 Then
                        mCONCEPTOS("46").Exento = 0
                        mCONCEPTOS("46").Gravado = mCONCEPTOS("46").Total
                    End If
                    If gPARAMS02.Subsidio_Incap = 2 Then
                        mCONCEPTOS("46").Exento = mCONCEPTOS("46").Total
                        mCONCEPTOS("46").Gravado = 0
                    End If
                    '27/Abril/2015
                    '46 subsidio incapacidades
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first nonzero capture field sets Total, otherwise the existing Total is kept; the result
    ''' is added to PGR1, which d_51_ISPT_ reads, so this has to run before the tax calculation.
    ''' </summary>
    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'p_50_AJUSTE_SUELDOS_NETOS_
        Try
            With mCONCEPTOS
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If
                .Item("PGR1").Total += .Item("50").Total
                ' Exento is forced to 0, so Gravado always equals Total.
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento


            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Concept 890Z takes Cap1 as its Total only when captured; otherwise its Total is left
    ''' untouched.
    ''' </summary>
    Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("890Z").Capturado Then
                    .Item("890Z").Total = .Item("890Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule for concept 590Z: captured Cap1 replaces Total, uncaptured keeps it.
    ''' </summary>
    Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("590Z").Capturado Then
                    .Item("590Z").Total = .Item("590Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Writes 51B as the sum of three add-on taxes, one each for concepts 31, 31C and 04A when
    ''' their Reglamento is 86, each found by applying an effective rate to the whole amount.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Objeto de calculo del Impuesto
        Dim objISPT As New CLS_IMPUESTOS
        ' objISPT keeps the tax on the monthly salary alone; objISPT30 is reused for each of the
        ' three concepts, and its ISPT is read right after each recalculation.
        Dim objISPT30 As New CLS_IMPUESTOS
        Dim objSUELDOS As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS

                Dim DiasDelMes As Integer
                ' Monthly salary uses the real number of days in the month of FechaInicial.
                ' Example: SueldoDiario 300 in a 31-day month gives 9300.
                DiasDelMes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim SueldoMensualTrabajador, TopeGravadoSinSubsidio As Double
                SueldoMensualTrabajador = mTRABAJADOR.SueldoDiario * DiasDelMes
                '---------------------------------------------------
                Dim ISPT30 As Double
                '---------------------------------------------------

                TopeGravadoSinSubsidio = SueldoMensualTrabajador

                ' Base tax on the monthly salary alone; each difference below subtracts this
                ' objISPT.ISPT.
                objISPT.CalculoReglamento113SinSubsEmp_(TopeGravadoSinSubsidio)

                Dim TotalImpuesto_SobrePuesto As Double
                If .Item("31").Reglamento = 86 Then
                    Dim Tope, SobrePuestoAnual As Double
                    Dim Anual As Double
                    Dim ProyeccionMensual As Double
                    Dim TopeAcumuladoISPT As Double
                    Dim DiffTopeMensualAcumulado As Double
                    Dim TasaEfectiva As Double

                    ' For 31 only the taxable part (Total minus EX31) is used. Example: Tope 36500
                    ' gives Anual 36500 / 365 * 30.4 = 3040. If the tax on 9300 + 3040 exceeds the
                    ' tax on 9300 by 600, the rate is 600 / 3040 ≈ 0.1974 and the add-on is 36500
                    ' * 0.1974 ≈ 7204.
                    Tope = .Item("31").Total - .Item("EX31").Total
                    Anual = Tope / 365 * 30.4

                    TopeAcumuladoISPT = TopeGravadoSinSubsidio + Anual

                    objISPT30.CalculoReglamento113SinSubsEmp_(TopeAcumuladoISPT)

                    DiffTopeMensualAcumulado = objISPT30.ISPT - (objISPT.ISPT)

                    ' A zero Anual (Tope of 0) skips the division and yields no add-on tax.
                    If Anual <> 0 Then
                        TasaEfectiva = DiffTopeMensualAcumulado / Anual
                        TotalImpuesto_SobrePuesto = Tope * TasaEfectiva
                    Else
                        TotalImpuesto_SobrePuesto = 0
                    End If

                Else
                    TotalImpuesto_SobrePuesto = 0
                End If

                Dim ImpTiempoExtra31C As Double
                If .Item("31C").Reglamento = 86 Then
                    Dim Tope, SobrePuestoAnual As Double
                    Dim Anual As Double
                    Dim ProyeccionMensual As Double
                    Dim TopeAcumuladoISPT As Double
                    Dim DiffTopeMensualAcumulado As Double
                    Dim TasaEfectiva As Double

                    ' Unlike 31, concept 31C's whole Total is used with no exempt amount
                    ' subtracted.
                    Tope = .Item("31C").Total

                    Anual = Tope / 365 * 30.4

                    TopeAcumuladoISPT = TopeGravadoSinSubsidio + Anual

                    objISPT30.CalculoReglamento113SinSubsEmp_(TopeAcumuladoISPT)

                    DiffTopeMensualAcumulado = objISPT30.ISPT - (objISPT.ISPT)

                    If Anual <> 0 Then
                        TasaEfectiva = DiffTopeMensualAcumulado / Anual
                        ImpTiempoExtra31C = Tope * TasaEfectiva
                    Else
                        ImpTiempoExtra31C = 0
                    End If

                Else
                    ImpTiempoExtra31C = 0
                End If

                Dim Seguro As Double
                If .Item("04A").Reglamento = 86 Then
                    Dim Tope, SobrePuestoAnual As Double
                    Dim Anual As Double
                    Dim ProyeccionMensual As Double
                    Dim TopeAcumuladoISPT As Double
                    Dim DiffTopeMensualAcumulado As Double
                    Dim TasaEfectiva As Double

                    ' Concept 04A also uses its whole Total, with the same spread-and-rate method
                    ' as above.
                    Tope = .Item("04A").Total
                    Anual = Tope / 365 * 30.4

                    TopeAcumuladoISPT = TopeGravadoSinSubsidio + Anual

                    objISPT30.CalculoReglamento113SinSubsEmp_(TopeAcumuladoISPT)

                    DiffTopeMensualAcumulado = objISPT30.ISPT - (objISPT.ISPT)

                    If Anual <> 0 Then
                        TasaEfectiva = DiffTopeMensualAcumulado / Anual
                        Seguro = Tope * TasaEfectiva
                    Else
                        Seguro = 0
                    End If
                Else
                    Seguro = 0
                End If

                ' 51B is assigned rather than added to, so it holds only this run's sum of the
                ' three parts.
                .Item("51B").Total = TotalImpuesto_SobrePuesto + Seguro + ImpTiempoExtra31C

            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d__REGLAMENTO_86_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Hands the whole calculation to CalculaISRNominaSegunTabla with the same worker, period and
    ''' concepts; being Overridable, a derived class can replace it.
    ''' </summary>
    Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes tax IMP1 and credit CRED from the 113 and 115 tables on a monthly base, then nets
    ''' them into 51 (tax due) or 51A (negative balance), with month-end handling and captured
    ''' overrides.
    ''' </summary>
    Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim wTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim wCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim wPERIODOS As CLS_PERIODO = mPERIODO
                Dim wANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim Anual As Double
                Dim Tope As Double
                Dim DiasLaborados As Double
                Dim DiasLaborados2 As Double
                Dim TablaIsrTope As Double
                Dim ImporteMarginal1 As Double
                Dim CuotaFija As Double
                Dim Porcentaje As Double
                Dim CalculoImp As Double
                Dim DifImpuesto As Double
                Dim SubsidioAplicable As Double


                ' Days of this run used to scale to and from a monthly amount.
                DiasLaborados = wCONCEPTOS("DVIG").Total + wCONCEPTOS("DVAC").Total + wCONCEPTOS("DPEND").Total + wCONCEPTOS("DPXP").Total

                Dim diasAcum As Double
                diasAcum = wANUALES("DVIG").AcumuladoMensual + wANUALES("DPEND").AcumuladoMensual + wANUALES("DVAC").AcumuladoMensual + wANUALES("DPXP").AcumuladoMensual
                ' In the first run of a month this run's PGR1 + PSGR is scaled to a month.
                ' Example: 6000 over 15 days gives 6000 / 15 * 30.4166 ≈ 12166.64. Later runs
                ' instead add this run's amounts to the month's accumulated PGR1 and PSGR.
                If wPERIODOS.IsMesInicio Then

                    If DiasLaborados > 0 Then
                        Tope = (wCONCEPTOS("PGR1").Total + wCONCEPTOS("PSGR").Total) / (DiasLaborados) * 30.4166
                    Else
                        Tope = 0
                    End If
                Else
                    Tope = wCONCEPTOS("PGR1").Total + wANUALES("PGR1").AcumuladoMensual + wCONCEPTOS("PSGR").Total + wANUALES("PSGR").AcumuladoMensual
                End If

                ' A captured PGR1 replaces its Total and recomputes Tope with the per-day scaling
                ' even outside the first run, leaving PSGR out; with zero days Tope becomes 0.
                If wCONCEPTOS("PGR1").Cap1 <> 0 Then
                    wCONCEPTOS("PGR1").Total = wCONCEPTOS("PGR1").Cap1
                    Tope = IIf(DiasLaborados > 0, wCONCEPTOS("PGR1").Total / (DiasLaborados) * 30.4166, 0)
                ElseIf wCONCEPTOS("PGR1").Cap2 <> 0 Then
                    wCONCEPTOS("PGR1").Total = wCONCEPTOS("PGR1").Cap2
                    Tope = IIf(DiasLaborados > 0, wCONCEPTOS("PGR1").Total / (DiasLaborados) * 30.4166, 0)
                ElseIf wCONCEPTOS("PGR1").Cap3 <> 0 Then
                    wCONCEPTOS("PGR1").Total = wCONCEPTOS("PGR1").Cap3
                    Tope = IIf(DiasLaborados > 0, wCONCEPTOS("PGR1").Total / (DiasLaborados) * 30.4166, 0)
                End If

                ' Each lookup returns the table row for Tope: the 113 row gives LimiteInferior,
                ' CuotaFija and Excedente as a percentage, and the 115 row's CuotaFija is used as
                ' the credit.
                Dim TablaIsr = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Tope)
                Dim TablaIsr7 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Tope)


                Dim TablaSubsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Tope)
                TablaIsrTope = TablaIsr.LimiteInferior
                CuotaFija = TablaIsr.CuotaFija
                Porcentaje = TablaIsr.Excedente / 100
                ' Example: Tope 12166.64 with LimiteInferior 10000, Excedente 20 and CuotaFija
                ' 1000 gives 2166.64 * 0.20 + 1000 ≈ 1433.33.
                CalculoImp = (Tope - TablaIsrTope) * Porcentaje + CuotaFija

                If wPERIODOS.IsMesInicio Then

                    ' First run: the monthly tax is scaled back to this run's days (1433.33 /
                    ' 30.4166 * 15 ≈ 706.85). Later runs: monthly tax minus IMP1 already charged
                    ' this month.
                    wCONCEPTOS("IMP1").Total = (CalculoImp / 30.4166) * (DiasLaborados)
                Else
                    wCONCEPTOS("IMP1").Total = CalculoImp - wANUALES("IMP1").AcumuladoMensual
                End If

                SubsidioAplicable = TablaSubsidio.CuotaFija

                If wPERIODOS.IsMesInicio Then
                    ' The credit follows the same scaling or subtraction as IMP1, then the first
                    ' nonzero capture field replaces it.
                    wCONCEPTOS("CRED").Total = (SubsidioAplicable / 30.4166) * (DiasLaborados)
                Else
                    wCONCEPTOS("CRED").Total = (SubsidioAplicable) - wANUALES("CRED").AcumuladoMensual
                End If

                If wCONCEPTOS("CRED").Cap1 <> 0 Then
                    wCONCEPTOS("CRED").Total = wCONCEPTOS("CRED").Cap1
                ElseIf wCONCEPTOS("CRED").Cap2 <> 0 Then
                    wCONCEPTOS("CRED").Total = wCONCEPTOS("CRED").Cap2
                ElseIf wCONCEPTOS("CRED").Cap3 <> 0 Then
                    wCONCEPTOS("CRED").Total = wCONCEPTOS("CRED").Cap3
                End If

                ' Positive difference goes to 51; zero or negative goes to 51A as a negative
                ' value. Example: IMP1 700 and CRED 900 give 51 = 0 and 51A = -200.
                DifImpuesto = wCONCEPTOS("IMP1").Total - wCONCEPTOS("CRED").Total

                If DifImpuesto > 0 Then
                    wCONCEPTOS("51").Total = DifImpuesto
                    wCONCEPTOS("51A").Total = 0
                Else
                    wCONCEPTOS("51").Total = 0
                    wCONCEPTOS("51A").Total = DifImpuesto
                End If
                ' Only in the month's last run and with positive PERC are the days applied
                ' counted, over this run and the month's accumulation: DVIG + SEPD + DPEND + DVAC
                ' minus DAUS and the absolute DINCAP.
                If wPERIODOS.IsMesFin And wCONCEPTOS("PERC").Total > 0 Then
                    'Devolucion de ISR 
                    Dim DiasdeMes As Integer
                    DiasdeMes = System.DateTime.DaysInMonth(Year(wPERIODOS.FechaInicial), Month(wPERIODOS.FechaInicial))

                    Dim diasaplicados As Double
                    diasaplicados = 0

                    diasaplicados += wCONCEPTOS("DVIG").Total + wCONCEPTOS("SEPD").Total + wCONCEPTOS("DPEND").Total + wCONCEPTOS("DVAC").Total
                    diasaplicados = diasaplicados - (wCONCEPTOS("DAUS").Total + IIf(wCONCEPTOS("DINCAP").Total < 0, wCONCEPTOS("DINCAP").Total * -1, wCONCEPTOS("DINCAP").Total))


                    diasaplicados += wANUALES("DVIG").AcumuladoMensual + wANUALES("SEPD").AcumuladoMensual + wANUALES("DPEND").AcumuladoMensual + wANUALES("DVAC").AcumuladoMensual
                    diasaplicados = diasaplicados - (wANUALES("DAUS").AcumuladoMensual + IIf(wANUALES("DINCAP").AcumuladoMensual < 0, wANUALES("DINCAP").AcumuladoMensual * -1, wANUALES("DINCAP").AcumuladoMensual))

                    ' With Aplica_Dev_ISR and a negative IMP1, 800 gets IMP1 as a positive amount
                    ' and 51A becomes the credit prorated by days. Example: CRED 400, 30-day
                    ' month, 28 days applied gives 51A ≈ -373.33. Without the flag, a negative
                    ' IMP1 zeroes IMP1, CRED, 51 and 51A.
                    If wTRABAJADOR.Aplica_Dev_ISR And wCONCEPTOS("IMP1").Total < 0 Then
                        wCONCEPTOS("800").Total = wCONCEPTOS("IMP1").Total * -1
                        wCONCEPTOS("51").Total = 0
                        wCONCEPTOS("51A").Total = wCONCEPTOS("CRED").Total / DiasdeMes * diasaplicados * (-1)
                        If wCONCEPTOS("PERC").Total <= 0 Then
                            wCONCEPTOS("IMP1").Total = 0
                            wCONCEPTOS("CRED").Total = 0
                            wCONCEPTOS("800").Total = 0
                        End If
                    ElseIf wTRABAJADOR.Aplica_Dev_ISR = False And wCONCEPTOS("IMP1").Total < 0 Then
                        wCONCEPTOS("IMP1").Total = 0
                        wCONCEPTOS("CRED").Total = 0
                        wCONCEPTOS("51").Total = 0
                        wCONCEPTOS("51A").Total = 0
                    End If

                End If

                ' A captured 51 takes its first nonzero capture field; the last branch sets Total
                ' to 0 when all three are zero, so capturing 51 with zeros forces it to 0. 51A
                ' follows the same rule below.
                If wCONCEPTOS("51").Capturado Then
                    If wCONCEPTOS("51").Cap1 <> 0 Then
                        wCONCEPTOS("51").Total = wCONCEPTOS("51").Cap1
                    ElseIf wCONCEPTOS("51").Cap2 <> 0 Then
                        wCONCEPTOS("51").Total = wCONCEPTOS("51").Cap2
                    ElseIf wCONCEPTOS("51").Cap3 <> 0 Then
                        wCONCEPTOS("51").Total = wCONCEPTOS("51").Cap3
                    ElseIf wCONCEPTOS("51").Cap1 = 0 Then
                        wCONCEPTOS("51").Total = wCONCEPTOS("51").Cap1
                    End If
                End If
                If wCONCEPTOS("51A").Capturado Then
                    If wCONCEPTOS("51A").Cap1 <> 0 Then
                        wCONCEPTOS("51A").Total = wCONCEPTOS("51A").Cap1
                    ElseIf wCONCEPTOS("51A").Cap2 <> 0 Then
                        wCONCEPTOS("51A").Total = wCONCEPTOS("51A").Cap2
                    ElseIf wCONCEPTOS("51A").Cap3 <> 0 Then
                        wCONCEPTOS("51A").Total = wCONCEPTOS("51A").Cap3
                    ElseIf wCONCEPTOS("51A").Cap1 = 0 Then
                        wCONCEPTOS("51A").Total = wCONCEPTOS("51A").Cap1
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects this run's PGR1 over the remaining runs of the month, takes the monthly table tax
    ''' and credit minus what has already been charged, and spreads the rest evenly over those
    ''' remaining runs.
    ''' </summary>
    Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim wTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim wCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim wPERIODOS As CLS_PERIODO = mPERIODO
                Dim wANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim Anual As Double
                Dim Tope As Double
                Dim TablaIsrTope As Double
                Dim ImporteMarginal1 As Double
                Dim CuotaFija As Double
                Dim Porcentaje As Double
                Dim CalculoImp As Double
                Dim DifImpuesto As Double
                Dim SubsidioAplicable As Double

                Dim SecuenciasParaProyectar As Integer

                ' Remaining runs including this one, never below 1. Example: 4 runs in the month
                ' and current run 2 give 3.
                SecuenciasParaProyectar = (wPERIODOS.SecuenciasMes - wPERIODOS.SecuenciaActual) + 1

                If SecuenciasParaProyectar <= 0 Then SecuenciasParaProyectar = 1

                ' A captured Cap1 is taken as the whole monthly base, with no projection or
                ' accumulation. Otherwise, example: PGR1 3000 * 3 + 3000 accumulated = 12000.
                If wCONCEPTOS("PGR1").Capturado Then
                    wCONCEPTOS("PGR1").Total = wCONCEPTOS("PGR1").Cap1
                    Anual = wCONCEPTOS("PGR1").Total
                Else
                    Anual = (wCONCEPTOS("PGR1").Total * SecuenciasParaProyectar) + wANUALES("PGR1").AcumuladoMensual
                End If

                ' A PGR1 Total of zero or less zeroes IMP1, CRED and SUBS, so the difference below
                ' is 0.
                If wCONCEPTOS("PGR1").Total > 0 Then

                    Dim TablaIsr = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Anual)
                    Dim TablaIsr7 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Anual)

                    Dim TablaSubsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Anual)

                    ' A captured IMP1 Cap1 replaces the table tax; otherwise the tax on the
                    ' projected base minus IMP1 already charged this month is used.
                    If wCONCEPTOS("IMP1").Capturado Then
                        wCONCEPTOS("IMP1").Total = wCONCEPTOS("IMP1").Cap1
                    Else
                        TablaIsrTope = TablaIsr.LimiteInferior
                        CuotaFija = TablaIsr.CuotaFija
                        Porcentaje = TablaIsr.Excedente / 100
                        CalculoImp = (Anual - TablaIsrTope) * Porcentaje + CuotaFija
                        wCONCEPTOS("IMP1").Total = CalculoImp - wANUALES("IMP1").AcumuladoMensual
                    End If


                    If wCONCEPTOS("CRED").Capturado Then
                        wCONCEPTOS("CRED").Total = wCONCEPTOS("CRED").Cap1
                    Else
                        SubsidioAplicable = TablaSubsidio.CuotaFija
                        wCONCEPTOS("CRED").Total = (SubsidioAplicable) - wANUALES("CRED").AcumuladoMensual
                    End If

                    ' Captured and computed values alike are split across the remaining runs.
                    ' Example: monthly tax 1800 minus 300 charged, over 3 runs, gives 500 for this
                    ' run.
                    wCONCEPTOS("IMP1").Total = wCONCEPTOS("IMP1").Total / SecuenciasParaProyectar
                    wCONCEPTOS("CRED").Total = wCONCEPTOS("CRED").Total / SecuenciasParaProyectar

                Else
                    wCONCEPTOS("IMP1").Total = 0
                    wCONCEPTOS("CRED").Total = 0
                    wCONCEPTOS("SUBS").Total = 0
                End If

                DifImpuesto = wCONCEPTOS("IMP1").Total - wCONCEPTOS("CRED").Total

                ' A difference of exactly 0 leaves 51 and 51A unchanged, unlike d_51_ISPT_, which
                ' zeroes 51 in that case.
                If DifImpuesto > 0 Then
                    wCONCEPTOS("51").Total = DifImpuesto
                    wCONCEPTOS("51A").Total = 0
                ElseIf DifImpuesto < 0 Then
                    wCONCEPTOS("51").Total = 0
                    wCONCEPTOS("51A").Total = DifImpuesto
                End If

                ' A captured 51 or 51A takes Cap1 and zeroes the other; 51A is checked last, so it
                ' wins when both are captured.
                If wCONCEPTOS("51").Capturado Then
                    wCONCEPTOS("51").Total = wCONCEPTOS("51").Cap1
                    wCONCEPTOS("51A").Total = 0
                End If
                If wCONCEPTOS("51A").Capturado Then
                    wCONCEPTOS("51A").Total = wCONCEPTOS("51A").Cap1
                    wCONCEPTOS("51").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
End Class
