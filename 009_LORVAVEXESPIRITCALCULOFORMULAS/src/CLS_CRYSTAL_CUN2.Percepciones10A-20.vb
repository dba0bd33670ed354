' Computes payroll concept amounts for one worker. Each public p_ method looks up its concept by
' key in the concepts collection, sets Total from the captured inputs (Cap1, Cap2, Cap3) or from
' the worker's daily wage, and splits Total into Exento and Gravado. Many of them also add into or
' overwrite shared summary concepts such as PGR1, EX10, EXEN, EX17, EX18, EX19 and DVAC, so each
' should run once per calculation and in a fixed order: p_10C reads the Exento of 10, 17 and 18,
' and p_13 and p_20 read day totals that other code fills. Any exception is shown in a message box
' and the method returns without a value.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_CUN2
    Implements I_FORMULARIO

    ''' <summary>
    ''' Returns a five-slot array: [0] the gross amount (double daily wage times Dias), [1] the
    ''' exempt part for this call, [2] the taxed part, [3] the exempt amount accumulated so far
    ''' including this call. Slot [4] is never written. With Dias &lt;= 0 every slot stays 0. On an
    ''' exception the function ends without Return, so callers get Nothing.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim Trabajador As CLS_TRABAJADORc
        Dim llExentos As Double
        Dim salidas As Double() = New Double(4) {}
        Try
            Trabajador = mTRABAJADOR
            If Dias > 0 Then
                ' The exemption ceiling is the chosen reference times 5 times nExentos, e.g. a
                ' reference of 100 with nExentos 2 gives 1000.
                llExentos = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * nExentos
                salidas(0) = Trabajador.SueldoDiario * 2 * Dias
                ' A worker at or below the minimum wage has the whole gross exempt and slot [2]
                ' stays 0. This test always uses SalarioMinimoDf, even when ExentoUMA picked the
                ' other reference for the ceiling.
                If Trabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    salidas(1) = salidas(0)
                    salidas(3) = salidas(0)
                Else
                    ' Half the gross is exempt up to the ceiling. With a wage of 500 and 1 day the
                    ' gross is 1000: a ceiling of 1000 gives 500 exempt and 500 taxed, while a
                    ' ceiling of 400 gives 400 exempt and 600 taxed.
                    If salidas(0) / 2 <= llExentos Then
                        salidas(1) = salidas(0) / 2
                        salidas(2) = salidas(0) / 2
                        salidas(3) = salidas(0) / 2
                    Else
                        salidas(1) = llExentos
                        salidas(2) = salidas(0) - llExentos
                        salidas(3) = llExentos
                    End If
                End If
                ' Applies the ceiling again against what earlier concepts already exempted
                ' (AcumEx). With AcumEx 300, this call's exempt 400 and a ceiling of 500, slot [1]
                ' drops to 200 and slot [3] becomes 500. Only slots [1] and [3] change here.
                If AcumEx + salidas(3) > llExentos Then
                    salidas(1) = llExentos - AcumEx
                    ' When AcumEx alone already exceeds the ceiling, the difference is negative,
                    ' so it is clamped to 0.
                    If salidas(1) < 0 Then salidas(1) = 0
                    salidas(3) = llExentos
                Else
                    ' Under the ceiling, slot [3] carries the new running total forward for the
                    ' next caller.
                    salidas(3) = AcumEx + salidas(3)
                End If
            End If
            Return salidas
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same split as SUB_DESCANSO_, except that the nExentos argument is ignored and replaced by
    ''' Dias rounded up to a whole number before the ceiling is built.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim Trabajador As CLS_TRABAJADORc
        Dim llExentos As Double

        Dim salidas As Double() = New Double(4) {}
        Try
            Trabajador = mTRABAJADOR
            If Dias > 0 Then
                Dim mExList As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Rounds partial days up: Dias 1.5 truncates to 1, leaves 0.5, so 2 is used; Dias
                ' 2 stays 2. The Double is converted to Decimal for Truncate.
                nExentos = IIf(Dias - Convert.ToDouble(Decimal.Truncate(Dias)) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                llExentos = mExList * 5 * nExentos

                salidas(0) = Trabajador.SueldoDiario * 2 * Dias
                If Trabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    salidas(1) = salidas(0)
                    salidas(3) = salidas(0)
                Else
                    If salidas(0) / 2 <= llExentos Then
                        salidas(1) = salidas(0) / 2
                        salidas(2) = salidas(0) / 2
                        salidas(3) = salidas(0) / 2
                    Else
                        salidas(1) = llExentos
                        salidas(2) = salidas(0) - llExentos
                        salidas(3) = llExentos
                    End If
                End If
                If AcumEx + salidas(3) > llExentos Then
                    salidas(1) = llExentos - AcumEx
                    If salidas(1) < 0 Then salidas(1) = 0
                    salidas(3) = llExentos
                Else
                    salidas(3) = AcumEx + salidas(3)
                End If
            End If
            Return salidas
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured Cap1 replaces Total. Otherwise Total keeps whatever value it already had. The
    ''' amount is added to the PGR1 running sum, so a second call in the same run adds it twice. The
    ''' concept is fully taxed.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If
                !PGR1.Total += .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs only when 10C is captured: otherwise Total, Exento, Gravado and the EX10/EXEN sums are
    ''' left as they were. Total is Cap1 times one seventh of the daily wage, doubled; for example
    ''' Cap1 3 with a wage of 700 gives 3 × 100 × 2 = 600.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mTrab As CLS_TRABAJADORc
            With mCONCEPTOS
                mTrab = mTRABAJADOR
                If .Item("10C").Capturado Then
                    .Item("10C").Total = (.Item("10C").Cap1 * (mTrab.SueldoDiario / 7)) * 2
                    .Item("10C").Exento = 0
                    .Item("10C").Gravado = 0
                    ' AplicaUma must be exactly "SI" to use UMA_Diario. Any other value falls back
                    ' to SalarioMinimoDf.
                    Dim ExGral As Double = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim llExentos As Double = ExGral * 5
                    ' A zero Total keeps Exento and Gravado at 0 and adds nothing to EX10 or EXEN.
                    If .Item("10C").Total <> 0 Then
                        Dim AcumEx As Double
                        ' Here the low-wage test compares against the chosen reference rather than
                        ' always against the minimum wage. In this branch the shared-ceiling check
                        ' below is skipped.
                        If mTrab.SueldoDiario <= ExGral Then
                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0
                        Else
                            ' With Total 600 and a reference of 100 the ceiling is 500. Half is
                            ' 300, which fits, so the split is 300 exempt and 300 taxed.
                            If .Item("10C").Total / 2 <= llExentos Then
                                .Item("10C").Exento = .Item("10C").Total / 2
                                .Item("10C").Gravado = .Item("10C").Total / 2
                            Else
                                .Item("10C").Exento = llExentos
                                .Item("10C").Gravado = .Item("10C").Total - llExentos
                            End If
                            ' Concepts 10, 17 and 18 share the same ceiling. Their Exento values
                            ' must already be computed for this period, so p_17 and p_18 have to
                            ' run before this method.
                            AcumEx = (.Item("10").Exento + .Item("17").Exento + .Item("18").Exento)
                            ' Continuing the example, if the other concepts already exempt 400,
                            ' then 400 + 300 exceeds 500. Exento becomes 100 and Gravado becomes
                            ' 500. A negative remainder is clamped to 0.
                            If AcumEx + .Item("10C").Exento > llExentos Then
                                .Item("10C").Exento = llExentos - AcumEx
                                If .Item("10C").Exento < 0 Then .Item("10C").Exento = 0
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                            End If
                        End If

                        !EX10.Total += .Item("10C").Exento
                        !EXEN.Total += .Item("10C").Exento
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 replaces Total; otherwise the existing Total stays. The amount is added to
    ''' PGR1 and fully taxed.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("12").Capturado Then
                    .Item("12").Total = .Item("12").Cap1
                End If
                !PGR1.Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is reset to 0 first. Then the path depends on the inputs. If the concept is captured
    ''' and Cap1 is nonzero, Cap1 is used. If it is captured, Cap1 is 0 and Cap3 is 1, or if it is
    ''' not captured at all, the amount is computed from day totals. Any other captured case yields
    ''' 0. The result is always fully taxed.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim Trabajador As CLS_TRABAJADORc
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim Exentos, Dias, SueldoBase, ExentoReferencia, Monto As Double
        Dim VACAS As Double = 0
        Dim SEPD As Double = 0
        Dim DiasO As Boolean = False
        Try
            With mPERIODO
                Trabajador = mTRABAJADOR
                Conceptos = mCONCEPTOS
                ExentoReferencia = IIf(Conceptos("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dias = .Dias
                Monto = 0
                Conceptos("13").Total = Monto
                If mCONCEPTOS("13").Capturado Then
                    If mCONCEPTOS("13").Cap1 <> 0 Then
                        mCONCEPTOS("13").Total = mCONCEPTOS("13").Cap1
                        Monto = mCONCEPTOS("13").Total
                    Else
                        ' The colon puts both statements inside the Else part, so only when Cap3
                        ' is not 1 are Monto and Total zeroed.
                        If mCONCEPTOS("13").Cap3 = 1 Then DiasO = True Else Monto = 0 : mCONCEPTOS("13").Total = Monto
                    End If
                Else
                    DiasO = True
                End If
                If DiasO = True Then
                    'OBTENEMOS SI PAGA O NO LA COMPENSACION EJECUTIVA
                    Dim DatosExtra() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & Trabajador.Clave.Trim.Replace("'", "''") & "'")
                    Dim PagaCompensacion As Boolean = False
                    If DatosExtra.Length > 0 Then
                        ' A DBNull flag counts as False, and so does a worker with no matching
                        ' row.
                        PagaCompensacion = IIf(Not IsDBNull(DatosExtra(0)("COMP_EJECUTIVA")), DatosExtra(0)("COMP_EJECUTIVA"), False)
                    End If
                    If PagaCompensacion = True Then
                        'VERIFICAMOS SI PAGA EN EL DEPARTAMENTO Y PUESTO
                        If InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & Trabajador.ClaveDepartamento.Trim & ",") Then Exit Function
                        If InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & Trabajador.ClavePuesto.Trim & ",") Then Exit Function
                        SueldoBase = Conceptos!DVIG.Total + Conceptos!DVAC.Total + Conceptos!SEPD.Total
                        ' The day base is DVIG + (DVAC + DIASC + DPEND) − DAUS + DIASO. It
                        ' replaces the sum computed just above and is floored at 0.
                        VACAS = Conceptos!DVAC.Total + Conceptos!DIASC.Total + Conceptos!DPEND.Total
                        SEPD = Conceptos!DAUS.Total
                        SueldoBase = Conceptos!DVIG.Total + VACAS - SEPD
                        SueldoBase += Conceptos!DIASO.Total
                        If SueldoBase <= 0 Then SueldoBase = 0
                        ' This reduces to reference × 1.3 × base. It is used as a ceiling, not as
                        ' an exempt amount.
                        Exentos = ExentoReferencia * 10 * 30 * 0.13 / 30 * SueldoBase
                        ' With a wage of 1200, a reference of 100 and a base of 15, Monto is 1200
                        ' × 0.13 × 15 = 2340. The ceiling is 100 × 1.3 × 15 = 1950, so Monto is
                        ' capped to 1950.
                        Monto = Trabajador.SueldoDiario * (13 / 100) * SueldoBase
                        If Monto > Exentos Then Monto = Exentos
                        ' Cap2 keeps the computed amount alongside Total.
                        Conceptos("13").Cap2 = Monto
                        Conceptos("13").Total = Monto
                    End If
                End If
                ' Exento is forced to 0 on every path that reaches here, including when Cap1 was
                ' captured directly.
                Conceptos("13").Exento = 0
                Conceptos("13").Gravado = Monto
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as concept 12: a captured Cap1 replaces Total, the amount is added to PGR1, and
    ''' it is fully taxed.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("13A").Capturado Then
                    .Item("13A").Total = .Item("13A").Cap1
                End If
                !PGR1.Total += .Item("13A").Total
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Keyed on a nonzero Cap1 rather than on Capturado. With Cap1 0 the prior Total is kept and
    ''' still added to PGR1.
    ''' </summary>
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("14").Cap1 <> 0 Then
                    .Item("14").Total = .Item("14").Cap1
                End If
                !PGR1.Total += .Item("14").Total
                .Item("14").Exento = 0
                .Item("14").Gravado = .Item("14").Total - .Item("14").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is Cap1 times double the daily wage, plus Cap2; e.g. Cap1 1.5 with a wage of 400 gives
    ''' 1200 plus Cap2. The captured-with-zero branch gives the same 0 the formula would. Unlike
    ''' most concepts here, nothing is added to PGR1.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                .Item("15").Total += .Item("15").Cap2
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, a nonzero Cap1 counts days times the daily wage; otherwise Cap2 is taken as a
    ''' flat amount. When not captured, Total keeps its prior value. The whole Total is exempt and
    ''' it is not added to PGR1.
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc
            Trabajador = mTRABAJADOR
            With mCONCEPTOS
                If .Item("16").Capturado Then
                    If .Item("16").Cap1 <> 0 Then
                        .Item("16").Total = .Item("16").Cap1 * Trabajador.SueldoDiario
                    Else
                        .Item("16").Total = .Item("16").Cap2
                    End If
                End If
                .Item("16").Exento = .Item("16").Total
                .Item("16").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap2 is added to whatever Total holds at that point, whether Cap1 replaced it or not. The
    ''' amount is then added to PGR1 and fully taxed.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("16A").Capturado Then
                    .Item("16A").Total = .Item("16A").Cap1
                End If
                .Item("16A").Total += .Item("16A").Cap2
                !PGR1.Total += .Item("16A").Total
                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same flow as 16A: a captured Cap1, plus Cap2, added to PGR1 and fully taxed.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("16B").Capturado Then
                    .Item("16B").Total = .Item("16B").Cap1
                End If
                .Item("16B").Total += .Item("16B").Cap2
                !PGR1.Total += .Item("16B").Total
                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same flow as 16A for concept 17B.
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("17B").Capturado Then
                    .Item("17B").Total = .Item("17B").Cap1
                End If
                .Item("17B").Total += .Item("17B").Cap2
                !PGR1.Total += .Item("17B").Total
                .Item("17B").Exento = 0
                .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is always recomputed as Cap1 days at double wage plus Cap2. Half of Total is exempt,
    ''' capped at 5 times the reference when Cap1 is under 2 and at 10 times otherwise. With a
    ''' reference of 100 and a wage of 300: Cap1 1 gives 600 and 300 exempt, Cap1 3 gives 1800 and
    ''' 900 exempt, Cap1 4 gives 2400 and a capped 1000.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc
            Dim ExentoReferencia As Double
            Trabajador = mTRABAJADOR
            With mCONCEPTOS
                ExentoReferencia = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                .Item("17").Total = .Item("17").Cap1 * Trabajador.SueldoDiario * 2 + .Item("17").Cap2
                !PGR1.Total += .Item("17").Total
                .Item("17").Exento = 0
                If .Item("17").Cap1 < 2 Then
                    If .Item("17").Total / 2 > (ExentoReferencia * 5) Then
                        .Item("17").Exento = ExentoReferencia * 5
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
                    End If
                Else
                    If .Item("17").Total / 2 > (ExentoReferencia * 10) Then
                        .Item("17").Exento = ExentoReferencia * 10
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
                    End If
                End If
                !EX17.Total = .Item("17").Exento
                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rule as p_17 for concept 18. EX18 is overwritten rather than accumulated, and p_10C
    ''' reads this Exento afterwards.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc
            Dim ExentoReferencia As Double
            Trabajador = mTRABAJADOR
            With mCONCEPTOS
                ExentoReferencia = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                .Item("18").Total = .Item("18").Cap1 * Trabajador.SueldoDiario * 2 + .Item("18").Cap2
                !PGR1.Total += .Item("18").Total
                .Item("18").Exento = 0
                If .Item("18").Cap1 < 2 Then
                    If .Item("18").Total / 2 > (ExentoReferencia * 5) Then
                        .Item("18").Exento = ExentoReferencia * 5
                    Else
                        .Item("18").Exento = .Item("18").Total / 2
                    End If
                Else
                    If .Item("18").Total / 2 > (ExentoReferencia * 10) Then
                        .Item("18").Exento = ExentoReferencia * 10
                    Else
                        .Item("18").Exento = .Item("18").Total / 2
                    End If
                End If
                !EX18.Total = .Item("18").Exento
                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap2 days take precedence over Cap1 days. A captured concept with both at 0 changes nothing.
    ''' Total is days × wage × PrimaDominical, and the exempt part is capped at the reference times
    ''' the days. For example, with 2 days, a wage of 500 and a PrimaDominical of 0.25, Total is
    ''' 250; a reference of 100 caps the exempt part at 200, leaving 50 taxed.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc
            Trabajador = mTRABAJADOR
            With mCONCEPTOS
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                    If .Item("19").Cap2 <> 0 Then
                        .Item("19").Total = .Item("19").Cap2 * Trabajador.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim ExList As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If .Item("19").Total > ExList * .Item("19").Cap2 Then
                            !EX19.Total = ExList * .Item("19").Cap2
                            .Item("19").Exento = ExList * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            !EX19.Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ' The exclusion checks apply only to the Cap1 path. Each one clears Capturado
                    ' and exits, leaving Total, Exento and Gravado as they were. These lists are
                    ' neither comma-wrapped nor space-stripped here, so an entry matches only if
                    ' the stored list already has a comma on both sides of it, including the first
                    ' and last entries.
                    ElseIf .Item("19").Cap1 <> 0 Then
                        'VERIFICAMOS QUE BUSQUE SI SE ENCUENTRA EN LA LISTA DE TRABAJADORES QUE NO PAGAN PRIMA DOMINICAL
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & Trabajador.TipoTrabajador.Trim & ",") Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        'VERIFICAMOS QUE BUSQUE SI SE ENCUENTRA EN LA LISTA DE DEPARTAMENTOS QUE NO PAGAN PRIMA DOMINICAL
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & Trabajador.ClaveDepartamento.Trim & ",") Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        'VERIFICAMOS QUE BUSQUE SI SE ENCUENTRA EN LA LISTA DE PUESTOS QUE NO PAGAN PRIMA DOMINICAL
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & Trabajador.ClavePuesto.Trim & ",") Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        'VERIFICAMOS QUE NO PAGUE EN TRABAJADORES QUE TENGAN DE DESCANSO EL DOMINGO
                        If Trabajador.Descanso1.Trim = "DOMINGO" Or Trabajador.Descanso2.Trim = "DOMINGO" Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        .Item("19").Total = .Item("19").Cap1 * Trabajador.SueldoDiario * gPARAMS02.PrimaDominical
                        ' This concept picks its reference from the Boolean Exento_UMA, unlike the
                        ' others, which test the AplicaUma text.
                        Dim ExList As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If .Item("19").Total > ExList * .Item("19").Cap1 Then
                            !EX19.Total = ExList * .Item("19").Cap1
                            .Item("19").Exento = ExList * .Item("19").Cap1
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            !EX19.Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, a nonzero Cap1 counts days at the daily wage and copies those days into
    ''' DVAC.Cap1; otherwise Cap2 is taken as the amount. When not captured, a positive DVAC.Total
    ''' supplies the days and is written back to Cap1, and if it is not positive the prior Total is
    ''' kept. The result is added to PGR1 and fully taxed.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc
            Trabajador = mTRABAJADOR
            With mCONCEPTOS
                If .Item("20").Capturado Then
                    If .Item("20").Cap1 <> 0 Then
                        .Item("20").Total = .Item("20").Cap1 * Trabajador.SueldoDiario
                        !DVAC.Cap1 = .Item("20").Cap1
                    Else
                        .Item("20").Total = .Item("20").Cap2
                    End If
                Else
                    If !DVAC.Total > 0 Then
                        .Item("20").Total = Trabajador.SueldoDiario * !DVAC.Total
                        .Item("20").Cap1 = !DVAC.Total
                    End If
                End If
                !PGR1.Total += .Item("20").Total
                .Item("20").Exento = 0
                .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function
End Class
