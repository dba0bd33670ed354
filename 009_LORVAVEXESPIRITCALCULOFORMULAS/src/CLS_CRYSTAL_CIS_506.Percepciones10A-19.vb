' Computes the earnings concepts for overtime, compensations, double shifts, refunds, worked
' holidays, worked rest days and Sunday premium, storing each result as Total, Exento and Gravado
' on items of the concept collection. Most public methods follow one pattern: take the captured
' amount (Cap1, sometimes plus Cap2) or derive it from the worker's SueldoDiario, add it to the
' shared PGR1 accumulator, then split it into exempt and taxable parts. The exempt limits come
' from gPARAMS02, using either the UMA daily value or the minimum wage, chosen per concept.
' Because several methods add into PGR1, EX10 and EXEN with +=, each should run once per
' calculation. Concept 10C also reads the Exento values of 10, 17 and 18, so it depends on those
' having been computed first.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Windows.Forms
Partial Public Class CLS_CRYSTAL_CIS_506 : Implements I_FORMULARIO

    ''' <summary>
    ''' Splits a worked-rest-day amount into slots: 0 is the total, 1 the exempt part, 2 the taxable
    ''' part and 3 the running exempt total including AcumEx; slot 4 is never set and stays 0. The
    ''' cap is five daily exempt units per nExentos. Example: ExentoDiario 100 and nExentos 1 give a
    ''' cap of 500. With SueldoDiario 300 and Dias 1, the total is 600 and half of it, 300, is
    ''' exempt. If AcumEx is 250, then 250 + 300 exceeds 500, so slot 1 drops to 250 and slot 3
    ''' becomes 500.
    ''' </summary>
    Private Function SUB_DESCANSO_(mTRABAJADOR As CLS_TRABAJADORc,
                                  mPERIODO As CLS_PERIODO, Dias As Double,
                                  MontoAnterior As Double, nExentos As Double,
                                  AcumEx As Double,
                                  ExentoUMA As Boolean) As Double()
        Try
            With mTRABAJADOR
                Dim ExentoDiario As Double
                Dim ExentoPeriodo As Double
                Dim OrdHrs(4) As Double
                ' With Dias zero or negative, the array comes back all zeros.
                If Dias > 0 Then
                    ExentoDiario = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ExentoPeriodo = ExentoDiario * 5 * nExentos

                    OrdHrs(0) = .SueldoDiario * 2 * Dias
                    ' Workers earning at or below the daily exempt value get the whole amount
                    ' exempt; slot 2 stays 0 in that branch.
                    If .SueldoDiario <= ExentoDiario Then
                        OrdHrs(1) = OrdHrs(0)
                        OrdHrs(3) = OrdHrs(0)
                    Else
                        If OrdHrs(0) / 2 <= ExentoPeriodo Then
                            OrdHrs(1) = OrdHrs(0) / 2
                            OrdHrs(2) = OrdHrs(0) / 2
                            OrdHrs(3) = OrdHrs(0) / 2
                        Else
                            OrdHrs(1) = ExentoPeriodo
                            OrdHrs(2) = OrdHrs(0) - ExentoPeriodo
                            OrdHrs(3) = ExentoPeriodo
                        End If
                    End If
                    ' This step trims the exempt part so that the previously accumulated exemption
                    ' plus this one never passes the period cap. Slot 2 keeps the value set above;
                    ' it is not recalculated when slot 1 is reduced.
                    If AcumEx + OrdHrs(3) > ExentoPeriodo Then
                        OrdHrs(1) = ExentoPeriodo - AcumEx
                        ' Once AcumEx already exceeds the cap, the difference is negative, so it
                        ' is floored to zero.
                        If OrdHrs(1) < 0 Then OrdHrs(1) = 0
                        OrdHrs(3) = ExentoPeriodo
                    Else
                        OrdHrs(3) = AcumEx + OrdHrs(3)
                    End If
                End If
                Return OrdHrs
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like SUB_DESCANSO_, except that the nExentos argument is ignored and replaced by Dias
    ''' rounded up to a whole day.
    ''' </summary>
    Private Function SUB_FESTIVO_(mTRABAJADOR As CLS_TRABAJADORc,
                                  mPERIODO As CLS_PERIODO, Dias As Double,
                                  MontoAnterior As Double, nExentos As Double,
                                  AcumEx As Double,
                                  ExentoUMA As Boolean) As Double()
        Try
            With mTRABAJADOR
                Dim ExentoDiario As Double
                Dim ExentoPeriodo As Double
                Dim OrdHrs(4) As Double
                If Dias > 0 Then
                    ExentoDiario = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Rounds fractional days up. For example, Dias 2.5 gives 3 and Dias 2 stays 2.
                    ' With ExentoDiario 100, a Dias value of 2.5 yields an ExentoPeriodo of 1500.
                    nExentos = IIf(Dias - Math.Truncate(CDec(Dias)) > 0, Math.Truncate(CDec(Dias)) + 1, Math.Truncate(CDec(Dias)))
                    ExentoPeriodo = ExentoDiario * 5 * nExentos

                    OrdHrs(0) = .SueldoDiario * 2 * Dias
                    If .SueldoDiario <= ExentoDiario Then
                        OrdHrs(1) = OrdHrs(0)
                        OrdHrs(3) = OrdHrs(0)
                    Else
                        If OrdHrs(0) / 2 <= ExentoPeriodo Then
                            OrdHrs(1) = OrdHrs(0) / 2
                            OrdHrs(2) = OrdHrs(0) / 2
                            OrdHrs(3) = OrdHrs(0) / 2
                        Else
                            OrdHrs(1) = ExentoPeriodo
                            OrdHrs(2) = OrdHrs(0) - ExentoPeriodo
                            OrdHrs(3) = ExentoPeriodo
                        End If
                    End If
                    If AcumEx + OrdHrs(3) > ExentoPeriodo Then
                        OrdHrs(1) = ExentoPeriodo - AcumEx
                        If OrdHrs(1) < 0 Then OrdHrs(1) = 0
                        OrdHrs(3) = ExentoPeriodo
                    Else
                        OrdHrs(3) = AcumEx + OrdHrs(3)
                    End If
                End If
                Return OrdHrs
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When the concept is captured, Total is overwritten with Cap1; otherwise the Total already on
    ''' the item is kept. The whole amount is taxable and is added to PGR1.
    ''' </summary>
    Public Function p_10A_HorasDobles(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      mSALDOS As CLS_SALDOS_COLLECTION,
                                      mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If
                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only runs when 10C is captured. Cap1 is taken as hours, valued at one-seventh of
    ''' SueldoDiario and doubled. For example, 7 hours at a SueldoDiario of 350 give 7 × 50 × 2 =
    ''' 700. Exento and Gravado are reset first, so a zero Total leaves both at 0. Unlike the other
    ''' concepts, this one is not added to PGR1.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                          mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("10C").Capturado Then
                        .Item("10C").Total = (.Item("10C").Cap1 * (mTRABAJADOR.SueldoDiario / 7) * 2)
                        .Item("10C").Exento = 0
                        .Item("10C").Gravado = 0
                        Dim ExentoDiario As Double = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' The period exempt cap here is a fixed five daily units, not scaled by
                        ' days.
                        Dim ExentoPeriodo As Double = ExentoDiario * 5
                        If .Item("10C").Total <> 0 Then
                            If mTRABAJADOR.SueldoDiario <= ExentoDiario Then
                                .Item("10C").Exento = .Item("10C").Total : .Item("10C").Gravado = 0
                            Else
                                If .Item("10C").Total / 2 <= ExentoPeriodo Then
                                    .Item("10C").Exento = .Item("10C").Total / 2
                                    .Item("10C").Gravado = .Item("10C").Total / 2
                                Else
                                    .Item("10C").Exento = ExentoPeriodo
                                    .Item("10C").Gravado = .Item("10C").Total - ExentoPeriodo
                                End If
                                ' Exemption already granted by concepts 10, 17 and 18 is checked
                                ' against the same five-unit cap. This reduction only happens in
                                ' the above-exempt-wage branch.
                                Dim ExentoExistente As Double = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                                ' The reduction applies only when those earlier exemptions alone
                                ' exceed the cap. The difference is then always negative, so the
                                ' clamp below makes 10C fully taxable.
                                If ExentoExistente > ExentoPeriodo Then
                                    .Item("10C").Exento = ExentoPeriodo - ExentoExistente
                                    If .Item("10C").Exento < 0 Then .Item("10C").Exento = 0
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                End If
                            End If
                            ' The exempt part feeds both the EX10 and EXEN accumulators. This only
                            ' happens when 10C is captured and its Total is nonzero.
                            .Item("EX10").Total += .Item("10C").Exento
                            .Item("EXEN").Total += .Item("10C").Exento
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function

    Public Function p_12_COMPENSACION_SALARIO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("12").Capturado Then
                    .Item("12").Total = .Item("12").Cap1
                End If
                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays a compensation of 13% of the daily wage per eligible day, limited to 13% of ten times
    ''' the daily exempt value per day, and all of it is taxable. Total is reset to 0 at the start.
    ''' For company codes other than 001 to 005, nothing more happens, and Exento and Gravado keep
    ''' their previous values.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR As CLS_TRABAJADORc,
                                                 mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
                                                 mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim ACU As Double = 0, AUS As Double = 0
        Dim IOfi As Boolean = False
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim ExentoDiario As Double = IIf(mCONCEPTOS.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim Dias As Double = mPERIODO.Dias
                        Dim ExentoPeriodo As Double, VIG As Double
                        Dim dias2 As Double = 0
                        .Item("13").Total = dias2
                        If mTRABAJADOR.CLAVECOMPANIA.Trim = "001" Or
                           mTRABAJADOR.CLAVECOMPANIA.Trim = "002" Or
                           mTRABAJADOR.CLAVECOMPANIA.Trim = "003" Or
                           mTRABAJADOR.CLAVECOMPANIA.Trim = "004" Or
                           mTRABAJADOR.CLAVECOMPANIA.Trim = "005" Then
                            ' A nonzero Cap1 is taken as a fixed amount. A zero Cap1 with Cap3
                            ' equal to 1, or an item that is not captured at all, switches to the
                            ' automatic calculation (IOfi). Any other captured case pays 0.
                            If mCONCEPTOS.Item("13").Capturado Then
                                If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                                    dias2 = mCONCEPTOS.Item("13").Total
                                Else
                                    If mCONCEPTOS.Item("13").Cap3 = 1 Then
                                        IOfi = True
                                    Else
                                        dias2 = 0
                                        mCONCEPTOS.Item("13").Total = dias2
                                    End If
                                End If
                            Else
                                IOfi = True
                            End If
                            If IOfi Then
                                ' Looks up the worker's extra-data row by key. Single quotes are
                                ' doubled so the key stays valid inside the DataTable.Select
                                ' filter. A missing row or a DBNull in COMP_EJECUTIVA means no
                                ' automatic payment.
                                Dim dr = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                                Dim gOfi As Boolean = False
                                If dr.Length > 0 Then
                                    gOfi = IIf(Not IsDBNull(dr(0)("COMP_EJECUTIVA")), dr(0)("COMP_EJECUTIVA"), False)
                                End If
                                If gOfi Then
                                    ' The exclusion lists have their spaces removed and are
                                    ' wrapped in commas, so only a whole department or position
                                    ' code matches. An excluded worker leaves the function with
                                    ' Total at 0 and Exento/Gravado untouched.
                                    If mTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                                    If mTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function
                                    VIG = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total
                                    ACU = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPEND").Total
                                    AUS = .Item("DAUS").Total
                                    ' The eligible days are DVIG + DVAC + DIASC + DPEND − DAUS +
                                    ' DIASO, floored at zero. The VIG value computed two lines
                                    ' earlier is replaced here.
                                    VIG = (.Item("DVIG").Total + ACU) - AUS
                                    VIG = VIG + .Item("DIASO").Total
                                    If VIG <= 0 Then VIG = 0
                                    ' This simplifies to ExentoDiario × 1.3 × VIG. For example,
                                    ' with ExentoDiario 100, SueldoDiario 1500 and VIG 15, the pay
                                    ' is 1500 × 0.13 × 15 = 2925. The limit is 100 × 1.3 × 15 =
                                    ' 1950, so 1950 is paid. The limit only bites when
                                    ' SueldoDiario is above ten times ExentoDiario.
                                    ExentoPeriodo = (ExentoDiario * 10 * 30) * 0.13 / 30 * VIG
                                    dias2 = (mTRABAJADOR.SueldoDiario * (0.13) * VIG)
                                    If dias2 > ExentoPeriodo Then dias2 = ExentoPeriodo
                                    ' Cap2 keeps the calculated amount next to Total.
                                    .Item("13").Cap2 = dias2
                                    .Item("13").Total = dias2
                                End If
                            End If
                            ' Gravado takes dias2, which is the captured Cap1, the calculated
                            ' amount, or 0. This concept is not added to PGR1.
                            .Item("13").Exento = 0
                            .Item("13").Gravado = dias2
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same captured-or-kept pattern as 10A: Cap1 replaces Total only when captured, and
    ''' the amount is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("13A").Capturado Then
                    .Item("13A").Total = .Item("13A").Cap1
                End If
                .Item("PGR1").Total += .Item("13A").Total
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function

    Public Function p_14_COMPENSACION_RENTA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The trigger here is a nonzero Cap1, not the Capturado flag. A Cap1 of zero keeps
                ' whatever Total the item already had.
                If .Item("14").Cap1 <> 0 Then .Item("14").Total = .Item("14").Cap1
                .Item("PGR1").Total += .Item("14").Total
                .Item("14").Exento = 0
                .Item("14").Gravado = .Item("14").Total - .Item("14").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Cap1 is the number of double shifts, each paid at twice SueldoDiario. Both branches compute
    ''' the same thing, except that a captured item with Cap1 zero is forced to 0. For example, Cap1
    ''' 1 and SueldoDiario 400 give 800, before Cap2 is added.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = (.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2))
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = (.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2))
                End If
                .Item("15").Total += .Item("15").Cap2                 'PAGO DE TURNO DOBLE CAPTURADO
                .Item("PGR1").Total += .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 counts days at SueldoDiario. Cap2 is a direct amount, used only when Cap1 is zero. When
    ''' the item is not captured, the existing Total stays.
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("16").Capturado Then
                        If .Item("16").Cap1 <> 0 Then
                            .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
                        Else
                            .Item("16").Total = .Item("16").Cap2
                        End If
                    End If
                    ' The whole refund is exempt. It is not added to PGR1.
                    .Item("16").Exento = .Item("16").Total 'CÓDIGO RESPETO NOMINA 8-ENERO-2021.- EXENTO'
                    .Item("16").Gravado = 0 'CÓDIGO RESPETO NOMINA 8-ENERO-2021.- GRAVADO'
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap1 replaces Total. Cap2 is then always added on top, so an uncaptured item
    ''' grows from its previous Total.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("16A").Capturado Then
                    .Item("16A").Total = .Item("16A").Cap1
                End If
                .Item("16A").Total += .Item("16A").Cap2
                .Item("PGR1").Total += .Item("16A").Total
                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same Cap1-replace, Cap2-add pattern as 16A, and the amount is fully taxable.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("16B").Capturado Then
                    .Item("16B").Total = .Item("16B").Cap1
                End If
                .Item("16B").Total += .Item("16B").Cap2
                .Item("PGR1").Total += .Item("16B").Total
                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same Cap1-replace, Cap2-add pattern as 16A, and the amount is fully taxable.
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("17B").Capturado Then
                    .Item("17B").Total = .Item("17B").Cap1
                End If
                .Item("17B").Total += .Item("17B").Cap2
                .Item("PGR1").Total += .Item("17B").Total
                .Item("17B").Exento = 0
                .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calculated whether captured or not: Cap1 days are paid at double SueldoDiario, plus the
    ''' amount in Cap2. Half of the Total can be exempt, limited to five daily units when Cap1 is
    ''' below 2 and to ten otherwise. With ExentoD 100 and SueldoDiario 400, Cap1 1 gives 800, and
    ''' its half, 400, is exempt because it is under 500. Cap1 3 gives 2400, and its half, 1200, is
    ''' cut to 1000.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim ExentoD As Double = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    .Item("17").Total = (.Item("17").Cap1 * mTRABAJADOR.SueldoDiario) * 2 + .Item("17").Cap2
                    .Item("PGR1").Total += .Item("17").Total
                    .Item("17").Exento = 0
                    If .Item("17").Cap1 < 2 Then
                        If (.Item("17").Total / 2) > (ExentoD * 5) Then
                            .Item("17").Exento = ExentoD * 5
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    Else
                        If (.Item("17").Total / 2) > (ExentoD * 10) Then
                            .Item("17").Exento = ExentoD * 10
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    End If
                    ' EX17 is assigned, not accumulated, so it only holds this concept's
                    ' exemption. Concept 10C later reads 17's Exento.
                    .Item("EX17").Total = .Item("17").Exento
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same calculation as concept 17: days at double wage plus Cap2, with half exempt up
    ''' to five or ten daily units depending on whether Cap1 is below 2. Concept 10C reads the
    ''' resulting Exento.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim ExentoD As Double = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    .Item("18").Total = (.Item("18").Cap1 * mTRABAJADOR.SueldoDiario) * 2 + .Item("18").Cap2
                    .Item("PGR1").Total += .Item("18").Total
                    .Item("18").Exento = 0
                    If .Item("18").Cap1 < 2 Then
                        If (.Item("18").Total / 2) > (ExentoD * 5) Then
                            .Item("18").Exento = ExentoD * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    Else
                        If (.Item("18").Total / 2) > (ExentoD * 10) Then
                            .Item("18").Exento = ExentoD * 10
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    End If
                    .Item("EX18").Total = .Item("18").Exento
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs when there is any captured value or flag. A nonzero Cap2 takes priority and skips every
    ''' exclusion check. Otherwise, Cap1 Sundays are used. In both paths, the exempt part is the
    ''' smaller of Total and one daily exempt unit per Sunday. For example, with a PrimaDominical
    ''' factor of 0.25, SueldoDiario 400 and ExentoD 100, one Sunday gives 100, and all of it is
    ''' exempt.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                        If .Item("19").Cap2 <> 0 Then
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            ' This concept picks the limit through the boolean Exento_UMA, whereas
                            ' the others compare AplicaUma with "SI".
                            Dim ExentoD As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > (ExentoD * .Item("19").Cap2) Then
                                .Item("EX19").Total = ExentoD * .Item("19").Cap2
                                .Item("19").Exento = ExentoD * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        Else
                            If .Item("19").Cap1 <> 0 Then
                                ' These lists are searched as stored, without being wrapped in
                                ' commas. A code therefore only matches when commas appear on both
                                ' sides of it inside the parameter string. A match clears
                                ' Capturado and exits, leaving Total and the exempt/taxable values
                                ' as they were.
                                If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then .Item("19").Capturado = False : Exit Function
                                If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then .Item("19").Capturado = False : Exit Function
                                If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then .Item("19").Capturado = False : Exit Function
                                ' Workers whose rest day is Sunday get no premium through the Cap1
                                ' path.
                                If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then .Item("19").Capturado = False : Exit Function
                                .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                Dim ExentoD As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                If .Item("19").Total > (ExentoD * .Item("19").Cap1) Then
                                    ' EX19 is assigned rather than accumulated, and Sunday premium
                                    ' is not added to PGR1.
                                    .Item("EX19").Total = ExentoD * .Item("19").Cap1
                                    .Item("19").Exento = ExentoD * .Item("19").Cap1
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

End Class
