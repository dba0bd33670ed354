' Computes payroll concept amounts for one worker and splits each into exempt (Exento) and taxable
' (Gravado) parts. Each public p_ method reads the captured inputs of its concept in mCONCEPTOS
' (Capturado, Cap1, Cap2, Cap3), sets Total, and usually adds Total into "PGR1" and exempt amounts
' into "EX"-prefixed or "EXEN" totals. The caps come from the global gPARAMS02 parameters, and one
' method also reads the global gdtDATOsEXTRAS table. p_10C reads the exempt amounts of "10", "17"
' and "18", so those must be calculated first, and the += accumulations assume one call per
' calculation. Every method catches exceptions and only shows them in a MessageBox.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.ZALBENO.PROCNASA
Imports LORVAVEX.ZALBENO.Moduloweb
Imports LORVAVEX.ZALBENO.Modulo.com


Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS


Partial Public Class CLS_CRYSTAL_B2B_513
    Implements I_FORMULARIO

    ''' <summary>
    ''' Returns an array indexed 0 = gross double-pay amount, 1 = exempt part, 2 = taxable part, 3 =
    ''' exempt accumulated after this payment; index 4 stays 0. MontoAnterior and mPERIODO are not
    ''' read, and nExentos is taken as given for the cap.
    ''' </summary>
    Private Function SUB_DESCANSO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Dias As Double, MontoAnterior As Double, nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim tmpTrabajador As CLS_TRABAJADORc
            tmpTrabajador = mTRABAJADOR
            Dim TOTEX As Double
            Dim Montos(4) As Double
            ' With Dias zero or negative, the array is returned with all five slots at 0.
            If Dias > 0 Then
                ' The exempt ceiling is five times the daily base (UMA_Diario or SalarioMinimoDf,
                ' chosen by ExentoUMA) for each of the nExentos units.
                TOTEX = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * nExentos
                Montos(0) = tmpTrabajador.SueldoDiario * 2 * Dias
                ' A worker at or below SalarioMinimoDf gets the whole amount as exempt here, but
                ' the accumulated-cap step below can still cut it back to TOTEX.
                If tmpTrabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Montos(1) = Montos(0)
                    Montos(3) = Montos(1)
                Else
                    ' Above the minimum, half the gross amount is exempt, limited to TOTEX, and
                    ' the other half or the excess is taxable.
                    If Montos(0) / 2 <= TOTEX Then
                        Montos(1) = Montos(0) / 2
                        Montos(2) = Montos(0) / 2
                        Montos(3) = Montos(0) / 2
                    Else
                        Montos(1) = TOTEX
                        Montos(2) = Montos(0) - TOTEX
                        Montos(3) = TOTEX
                    End If
                End If
                ' Applies the ceiling across payments. Example: TOTEX 500, AcumEx 200, exempt so
                ' far 500, giving 700 > 500, so exempt becomes 300, taxable is gross minus 300,
                ' and index 3 is set to the full 500.
                If AcumEx + Montos(3) > TOTEX Then
                    Montos(1) = TOTEX - AcumEx
                    If Montos(1) < 0 Then Montos(1) = 0
                    Montos(2) = Montos(0) - Montos(1)
                    Montos(3) = TOTEX
                Else
                    ' Under the ceiling, index 3 carries the running exempt total so the caller
                    ' can pass it back as AcumEx next time.
                    Montos(3) = AcumEx + Montos(3)
                End If
            End If
            Return Montos
        Catch EX As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same split and accumulation as SUB_DESCANSO_, except that the incoming nExentos is replaced
    ''' by a count derived from Dias.
    ''' </summary>
    Private Function SUB_FESTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Dias As Double, MontoAnterior As Double, nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim tmpTrabajador As CLS_TRABAJADORc
            tmpTrabajador = mTRABAJADOR
            Dim TOTEX As Double
            Dim Montos(4) As Double
            If Dias > 0 Then
                Dim UMA As Double
                UMA = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Rounds Dias up to whole days for the ceiling: 2.5 truncates to 2 and has a
                ' fraction, giving 3, while 2.0 stays 2.
                nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                TOTEX = UMA * 5 * nExentos
                Montos(0) = tmpTrabajador.SueldoDiario * 2 * Dias
                If tmpTrabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Montos(1) = Montos(0)
                    Montos(3) = Montos(1)
                Else
                    If Montos(0) / 2 <= TOTEX Then
                        Montos(1) = Montos(0) / 2
                        Montos(2) = Montos(0) / 2
                        Montos(3) = Montos(0) / 2
                    Else
                        Montos(1) = TOTEX
                        Montos(2) = Montos(0) - TOTEX
                        Montos(3) = TOTEX
                    End If
                End If
                If AcumEx + Montos(3) > TOTEX Then
                    Montos(1) = TOTEX - AcumEx
                    If Montos(1) < 0 Then Montos(1) = 0
                    Montos(2) = Montos(0) - Montos(1)
                    Montos(3) = TOTEX
                Else
                    Montos(3) = AcumEx + Montos(3)
                End If
            End If
            Return Montos
        Catch EX As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fully taxable concept. When not captured, the Total already on the item is kept and still
    ''' added into "PGR1".
    ''' </summary>
    Public Function p_10A_HorasDobles(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("10A").Capturado Then .Item("10A").Total = .Item("10A").Cap1
                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_10A_HorasDobles : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays overtime from captured hours and caps its exempt part, also counting the exemptions
    ''' already granted to "10", "17" and "18". Nothing changes when "10C" is not captured.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim EXENTO As Double
            Dim EXENTOS As Double
            Dim HEXENTA As Double
            Dim TOTAL As Double
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc
                TRABAJADOR = mTRABAJADOR
                If .Item("10C").Capturado Then
                    ' Hourly rate is SueldoDiario / 7, paid double. Example: Cap1 3, SueldoDiario
                    ' 700 gives 3 * 100 * 2 = 600.
                    .Item("10C").Total = .Item("10C").Cap1 * (TRABAJADOR.SueldoDiario / 7) * 2
                    .Item("10C").Exento = 0
                    .Item("10C").Gravado = 0
                    Dim UMA As Double
                    ' Base is UMA_Diario only when AplicaUma is the string "SI", otherwise
                    ' SalarioMinimoDf. HEXENTA is five times that base.
                    UMA = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    HEXENTA = UMA * 5
                    ' Total is tested as a Boolean, so any nonzero amount enters and zero skips
                    ' both the split and the "EX10"/"EXEN" additions.
                    If .Item("10C").Total Then
                        ' The low-wage test here compares against the chosen base, not against
                        ' SalarioMinimoDf as the private helpers do.
                        If TRABAJADOR.SueldoDiario <= UMA Then
                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0
                        Else
                            If .Item("10C").Total / 2 <= HEXENTA Then
                                .Item("10C").Exento = .Item("10C").Total / 2
                                .Item("10C").Gravado = .Item("10C").Total / 2
                            Else
                                .Item("10C").Exento = HEXENTA
                                .Item("10C").Gravado = .Item("10C").Total - HEXENTA
                            End If
                            ' Reads exemptions set by other concept methods, so their values must
                            ' already be calculated for this call.
                            EXENTOS = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                            If EXENTOS > HEXENTA Then
                                ' EXENTOS exceeds HEXENTA in this branch, so the difference is
                                ' negative, the clamp sets Exento to 0, and all of Total becomes
                                ' taxable.
                                .Item("10C").Exento = HEXENTA - EXENTOS
                                If .Item("10C").Exento < 0 Then .Item("10C").Exento = 0
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                            End If
                        End If
                        ' The exempt part is accumulated into both totals rather than assigned.
                        .Item("EX10").Total += .Item("10C").Exento
                        .Item("EXEN").Total += .Item("10C").Exento
                    End If
                End If
            End With
        Catch EX As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & EX.Message)
        End Try
    End Function

    Public Function p_12_COMPENSACION_SALARIO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("12").Capturado Then .Item("12").Total = .Item("12").Cap1
                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes a capped percentage of daily salary over worked days, only for company keys "001"
    ''' to "005". The amount is either captured or derived when the extras table marks the worker.
    ''' The result is fully taxable and is not added to "PGR1".
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TOTAL As Double
            Const FAC = 0.13
            Dim TDIAS As Double
            With mPERIODO
                Dim TRABAJADOR As CLS_TRABAJADORc
                TRABAJADOR = mTRABAJADOR
                With mCONCEPTOS
                    Dim UMA As Double
                    UMA = IIf(.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim Exento As Double
                    Exento = UMA * 5
                    TDIAS = mPERIODO.DIAS
                    TOTAL = 0
                    ' Total is reset first, so any early exit or non-listed company leaves it at
                    ' 0.
                    .Item("13").Total = TOTAL
                    ' Other company keys skip everything below, so Exento and Gravado keep
                    ' whatever values they had before.
                    If TRABAJADOR.ClaveCompania.Trim = "001" Or _
                       TRABAJADOR.ClaveCompania.Trim = "002" Or _
                       TRABAJADOR.ClaveCompania.Trim = "003" Or _
                       TRABAJADOR.ClaveCompania.Trim = "004" Or _
                       TRABAJADOR.ClaveCompania.Trim = "005" Then
                        Dim Calculo As Boolean
                        Dim TOTEX As Double
                        Dim PRECALC As Double
                        Dim ImporteGlosa As Double
                        ' A captured nonzero Cap1 is used directly. Captured zero with Cap3 = 1,
                        ' or no capture at all, triggers the lookup, and any other captured zero
                        ' gives 0.
                        If mCONCEPTOS.Item("13").Capturado Then
                            If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                                mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                                TOTAL = mCONCEPTOS.Item("13").Total
                            Else
                                If mCONCEPTOS.Item("13").Cap3 = 1 Then 'PARA INDICAR QUE SE BUSQUE EL DATO EN EXTRAS
                                    Calculo = True 'AQUI HAY QUE BUSCAR EL MONTO 13 EN EXTRAS
                                Else
                                    TOTAL = 0
                                    mCONCEPTOS.Item("13").Total = TOTAL
                                End If
                            End If
                        Else
                            Calculo = True 'AQUI HAY QUE BUSCAR EL MONTO 13 EN EXTRAS
                        End If
                        If Calculo Then
                            Dim rExtras() As System.Data.DataRow
                            Dim EJECUTIVA As Boolean
                            ' Looks up the worker's row by trimmed key, and only the first
                            ' matching row is used.
                            rExtras = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & TRABAJADOR.Clave.Trim & "'")
                            EJECUTIVA = False
                            If rExtras.Length > 0 Then
                                ' A DBNull or missing row counts as not executive, leaving TOTAL
                                ' at 0.
                                EJECUTIVA = IIf(Not IsDBNull(rExtras(0).Item("COMP_EJECUTIVA")), rExtras(0).Item("COMP_EJECUTIVA"), False)
                            End If
                            If EJECUTIVA Then
                                ' InStr gives the position of the key inside the parameter string,
                                ' so any substring match ends the function with Total still 0 and
                                ' Exento and Gravado unchanged.
                                If InStr(gPARAMS02.NoPagaFondoDepto, TRABAJADOR.ClaveDepartamento.Trim) Then Exit Function
                                If InStr(gPARAMS02.NoPagaFondoPuesto, TRABAJADOR.ClavePuesto.Trim) Then Exit Function

                                Dim DiasOrdinario As Double
                                Dim DiasVacTodo As Double
                                Dim diasFALTAS As Double
                                Dim DiasExtras As Double
                                DiasOrdinario = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total
                                DiasVacTodo = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPEND").Total
                                diasFALTAS = .Item("DAUS").Total
                                ' Replaces the value computed just above: vigentes days plus all
                                ' vacation-type days ("DVAC", "DIASC", "DPEND") minus absences
                                ' ("DAUS"), after which "DIASO" days are added.
                                DiasOrdinario = .Item("DVIG").Total + DiasVacTodo - diasFALTAS
                                PRECALC = DiasOrdinario
                                TDIAS = DiasOrdinario
                                DiasExtras = .Item("DIASO").Total
                                PRECALC += DiasExtras
                                TDIAS = PRECALC
                                ' Negative day counts are floored to 0, so the amount can never go
                                ' below zero.
                                If PRECALC <= 0 Then PRECALC = 0
                                ' Simplifies to UMA * 1.3 * PRECALC. Example: UMA 100, PRECALC 15,
                                ' SueldoDiario 1500 gives TOTEX 1950 against TOTAL 2925, so 1950
                                ' is paid. The cap applies whenever SueldoDiario exceeds ten times
                                ' UMA.
                                TOTEX = ((UMA * 10) * 30 * 0.13) / 30 * PRECALC
                                TOTAL = TRABAJADOR.SueldoDiario * 0.13 * PRECALC

                                'validacion faltas
                                If TOTAL > TOTEX Then
                                    TOTAL = TOTEX
                                End If


                                .Item("13").Cap2 = TOTAL
                                .Item("13").Total = TOTAL
                            End If
                        End If
                        ' Only in the listed-company path. TOTAL is either the captured Cap1, the
                        ' derived amount, or 0.
                        .Item("13").Exento = 0
                        .Item("13").Gravado = TOTAL
                    End If
                End With
            End With
        Catch EX As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fully taxable. An uncaptured item keeps its existing Total, which is still added into
    ''' "PGR1".
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("13A").Capturado Then .Item("13A").Total = .Item("13A").Cap1
                .Item("PGR1").Total += .Item("13A").Total
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the similar methods, Capturado is ignored and a nonzero Cap1 alone replaces Total. A
    ''' zero Cap1 keeps the prior Total.
    ''' </summary>
    Public Function p_14_COMPENSACION_RENTA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("14").Cap1 <> 0 Then .Item("14").Total = .Item("14").Cap1
                .Item("PGR1").Total += .Item("14").Total
                .Item("14").Exento = 0
                .Item("14").Gravado = .Item("14").Total - .Item("14").Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays Cap1 days at double daily salary plus a fixed Cap2 amount, fully taxable.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    ' Both branches give Cap1 * SueldoDiario * 2, since a zero Cap1 yields 0 here
                    ' too. Example: Cap1 1, SueldoDiario 400 gives 800.
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                ' Cap2 is added on top in every case, so 800 with Cap2 50 gives 850.
                .Item("15").Total += .Item("15").Cap2
                .Item("PGR1").Total += .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap1 is a day count paid at SueldoDiario, otherwise Cap2 is taken as the
    ''' amount. An uncaptured item keeps its prior Total.
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mT As CLS_TRABAJADORc
            Dim mC As CLS_COLLECTION_CONCEPTOS
            mT = mTRABAJADOR
            mC = mCONCEPTOS
            With mC
                If .Item("16").Capturado Then
                    If .Item("16").Cap1 <> 0 Then
                        .Item("16").Total = .Item("16").Cap1 * mT.SueldoDiario
                    Else
                        .Item("16").Total = .Item("16").Cap2
                    End If
                End If
            End With
            ' The whole amount is exempt and, unlike most concepts here, is not added into "PGR1".
            mC.Item("16").Exento = mC.Item("16").Total
            mC.Item("16").Gravado = 0
        Catch EX As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' When not captured, Cap2 is added to whatever Total already holds, so the result depends on
    ''' the item's prior state.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("16A").Capturado Then .Item("16A").Total = .Item("16A").Cap1
                .Item("16A").Total += .Item("16A").Cap2
                .Item("PGR1").Total += .Item("16A").Total
                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as p_16A_COMPENSACION_GRATIFICACION_: optional captured Cap1 plus Cap2, fully
    ''' taxable, added into "PGR1".
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("16B").Capturado Then .Item("16B").Total = .Item("16B").Cap1
                .Item("16B").Total += .Item("16B").Cap2
                .Item("PGR1").Total += .Item("16B").Total
                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as p_16A_COMPENSACION_GRATIFICACION_, applied to "17B".
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("17B").Capturado Then .Item("17B").Total = .Item("17B").Cap1
                .Item("17B").Total += .Item("17B").Cap2
                .Item("PGR1").Total += .Item("17B").Total
                .Item("17B").Exento = 0
                .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is always recomputed from Cap1 days at double salary plus Cap2, whatever Capturado
    ''' holds. Its exempt part is read later by p_10C_HORAS_EXTRAS_FIJAS_.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mT As CLS_TRABAJADORc
            Dim mC As CLS_COLLECTION_CONCEPTOS
            mT = mTRABAJADOR
            mC = mCONCEPTOS
            With mC
                Dim UMA As Double
                UMA = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                .Item("17").Total = (.Item("17").Cap1 * mT.SueldoDiario * 2) + .Item("17").Cap2
                .Item("PGR1").Total += mC.Item("17").Total
                .Item("17").Exento = 0
                ' Half the total is exempt, capped at five base days for fewer than 2 days,
                ' otherwise ten. Example: base 100, SueldoDiario 600, Cap1 1 gives Total 1200,
                ' half 600 > 500, so exempt 500 and taxable 700.
                If (.Item("17").Cap1 < 2) Then
                    If (.Item("17").Total / 2) > (UMA * 5) Then
                        .Item("17").Exento = UMA * 5
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
                    End If
                Else
                    If (.Item("17").Total / 2) > (UMA * 10) Then
                        .Item("17").Exento = UMA * 10
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
                    End If
                End If
                ' "EX17" is assigned, not accumulated, so it reflects only this concept's
                ' exemption.
                mC.Item("EX17").Total = mC.Item("17").Exento
                mC.Item("17").Gravado = mC.Item("17").Total - mC.Item("17").Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Identical rule to p_17_FESTIVOTRABAJADO_ applied to "18", writing its exemption into "EX18".
    ''' It is also read by p_10C_HORAS_EXTRAS_FIJAS_.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mT As CLS_TRABAJADORc
            Dim mC As CLS_COLLECTION_CONCEPTOS
            mT = mTRABAJADOR
            mC = mCONCEPTOS
            With mC
                Dim UMA As Double
                UMA = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                .Item("18").Total = (.Item("18").Cap1 * mT.SueldoDiario * 2) + .Item("18").Cap2
                .Item("PGR1").Total += mC.Item("18").Total
                .Item("18").Exento = 0
                If (.Item("18").Cap1 < 2) Then
                    If (.Item("18").Total / 2) > (UMA * 5) Then
                        .Item("18").Exento = UMA * 5
                    Else
                        .Item("18").Exento = .Item("18").Total / 2
                    End If
                Else
                    If (.Item("18").Total / 2) > (UMA * 10) Then
                        .Item("18").Exento = UMA * 10
                    Else
                        .Item("18").Exento = .Item("18").Total / 2
                    End If
                End If
                mC.Item("EX18").Total = mC.Item("18").Exento
                mC.Item("18").Gravado = mC.Item("18").Total - mC.Item("18").Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays Cap2 or Cap1 Sundays at SueldoDiario times the PrimaDominical factor. The exempt part
    ''' is capped at one base day per Sunday.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mT As CLS_TRABAJADORc
            Dim mC As CLS_COLLECTION_CONCEPTOS
            mT = mTRABAJADOR
            mC = mCONCEPTOS
            With mC
                ' A captured item with both counts at 0 passes this test, but neither branch below
                ' runs, so nothing changes.
                If .Item("19").Cap1 = 0 And .Item("19").Cap2 = 0 And Not .Item("19").Capturado Then Exit Function
                ' A nonzero Cap2 takes precedence over Cap1, and the exclusion checks below do not
                ' apply to it.
                If .Item("19").Cap2 Then
                    ' PAGO ANUAL
                    .Item("19").Total = .Item("19").Cap2 * mT.SueldoDiario * gPARAMS02.PrimaDominical
                    Dim UMA As Double
                    ' Here the base is chosen by the Exento_UMA flag, not by the AplicaUma string
                    ' used by the other concepts.
                    UMA = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Example: Cap2 2, SueldoDiario 500, factor 0.25 gives 250. The cap is base
                    ' 100 * 2 = 200, so exempt 200 and taxable 50.
                    If .Item("19").Total > (UMA * .Item("19").Cap2) Then
                        .Item("EX19").Total = UMA * .Item("19").Cap2
                        .Item("19").Exento = UMA * .Item("19").Cap2
                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                    Else
                        .Item("EX19").Total = .Item("19").Total
                        .Item("19").Exento = .Item("19").Total
                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                    End If
                Else
                    If .Item("19").Cap1 Then
                        ' The key is wrapped in commas, so a list matches only keys written with a
                        ' comma on each side, including at both ends.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," + mT.TipoTrabajador.Trim + ",") Then
                            'validar tipo trabajador sin sueldo
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," + mT.ClaveDepartamento.Trim + ",") Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," + mT.ClavePuesto.Trim + ",") Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        ' A worker with Sunday as either rest day gets no premium. Excluded cases
                        ' clear Capturado and leave Total, Exento and Gravado untouched.
                        If mT.Descanso1.Trim = "DOMINGO" Or mT.Descanso2.Trim = "DOMINGO" Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        ' Same formula and per-Sunday cap as the Cap2 branch, using Cap1 as the
                        ' count, and "EX19" is again assigned rather than accumulated.
                        .Item("19").Total = .Item("19").Cap1 * mT.SueldoDiario * gPARAMS02.PrimaDominical
                        ' PAGO QUINCENAL
                        Dim UMA As Double
                        UMA = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If .Item("19").Total > (UMA * .Item("19").Cap1) Then
                            .Item("EX19").Total = UMA * .Item("19").Cap1
                            .Item("19").Exento = UMA * .Item("19").Cap1
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    End If
                End If
            End With
        Catch EX As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & EX.Message)
        End Try
    End Function

End Class
End Namespace
