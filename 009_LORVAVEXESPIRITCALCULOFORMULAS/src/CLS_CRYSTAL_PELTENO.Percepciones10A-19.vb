' Computes the payroll earnings concepts 10A through 19. Each method reads the captured inputs
' (Capturado, Cap1, Cap2, Cap3) of one named entry in the concept collection and writes back that
' entry's Total, Exento and Gravado. Most methods also add their total into the shared PGR1 entry,
' and some post exempt amounts into EX10, EX17, EX18, EX19 and EXEN, so the collection is state
' shared between calls. Exemption caps come from a daily base in gPARAMS02, either the UMA daily
' value or the minimum wage, multiplied by a day or event count. p_10C_HORAS_EXTRAS_FIJAS_ reads
' the exempt amounts of concepts 10, 17 and 18, so those must be computed before it. Each method
' catches its own exceptions and shows them in a message box instead of raising them.
Imports Procesos.LORVAVEX.ESPIRIT
Imports Procesos.LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Data.SqlClient
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_PELTENO

    Implements I_FORMULARIO


    ''' <summary>
    ''' Splits a double-paid rest-day amount into an array: slot 0 is the total, slot 1 the exempt
    ''' part, slot 2 the taxed part and slot 3 the running exempt amount after adding AcumEx. The
    ''' slots stay zero when Dias is not positive. The function returns Nothing if an exception is
    ''' caught.
    ''' </summary>
    Private Function SUB_DESCANSO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Dias As Double, MontoAnterior As Double, nExentos As Double, AcumEx As Double, ExentoUMA As Boolean) As Double()
        Dim regTRABAJADOR As CLS_TRABAJADORc

        Dim aDescanso As Double() = New Double(4) {}
        Dim dblMontoExento As Double
        Try
            regTRABAJADOR = mTRABAJADOR
            If Dias > 0 Then
                ' IIf returns Object, hence the CDbl. The cap is base × 5 × nExentos; for example,
                ' a base of 100 with nExentos 2 gives 1000.
                dblMontoExento = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * nExentos

                ' Pay is doubled per day. With SueldoDiario 500 and Dias 1, the total is 1000.
                aDescanso(0) = regTRABAJADOR.SueldoDiario * 2 * Dias
                ' This test always uses the minimum wage, even when ExentoUMA picked the UMA base
                ' for the cap. At or below it, the whole amount is exempt and slot 2 stays 0.
                If regTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    aDescanso(1) = aDescanso(0)
                    aDescanso(3) = aDescanso(0)
                Else
                    ' Otherwise half the total is exempt, up to the cap. With a total of 1000 and
                    ' a cap of 500, 500 is exempt and 500 taxed. With a cap of 300, 300 is exempt
                    ' and 700 taxed.
                    If aDescanso(0) / 2 <= dblMontoExento Then
                        aDescanso(1) = aDescanso(0) / 2
                        aDescanso(2) = aDescanso(0) / 2
                        aDescanso(3) = aDescanso(0) / 2
                    Else
                        aDescanso(1) = dblMontoExento
                        aDescanso(2) = aDescanso(0) - dblMontoExento
                        aDescanso(3) = dblMontoExento
                    End If
                End If

                ' Applies the cap across calls, since AcumEx is the amount already exempted. With
                ' a cap of 500, AcumEx 200 and 500 exempt now, slot 1 drops to 300 and slot 3 is
                ' pinned at 500. If AcumEx already reaches the cap, slot 1 floors at 0.
                If AcumEx + aDescanso(3) > dblMontoExento Then
                    aDescanso(1) = dblMontoExento - AcumEx
                    If aDescanso(1) < 0 Then aDescanso(1) = 0
                    aDescanso(3) = dblMontoExento
                Else
                    ' Under the cap, the running amount simply grows (200 + 100 = 300). The caller
                    ' can feed this value back as AcumEx.
                    aDescanso(3) = AcumEx + aDescanso(3)
                End If
            End If
            Return aDescanso
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same split as SUB_DESCANSO_, applied to holidays. The only difference is that the exemption
    ''' count is derived from Dias, which replaces the nExentos value passed in.
    ''' </summary>
    Private Function SUB_FESTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Dias As Double, MontoAnterior As Double, nExentos As Double, AcumEx As Double, ExentoUMA As Boolean) As Double()
        Dim regTRABAJADOR As CLS_TRABAJADORc

        Dim aFestivo As Double() = New Double(4) {}
        Dim dblMontoExento As Double
        Try

            regTRABAJADOR = mTRABAJADOR
            If Dias > 0 Then
                Dim dblExentoDia As Double
                dblExentoDia = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Rounds Dias up to whole events: 2.5 becomes 3 and 2 stays 2. With a base of 100
                ' and 2.5 days, the cap is 100 × 5 × 3 = 1500.
                nExentos = IIf(Dias - Math.Truncate(CDec(Dias)) > 0, Math.Truncate(CDec(Dias)) + 1, Math.Truncate(CDec(Dias)))

                dblMontoExento = dblExentoDia * 5 * nExentos

                aFestivo(0) = regTRABAJADOR.SueldoDiario * 2 * Dias


                If regTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    aFestivo(1) = aFestivo(0)
                    aFestivo(3) = aFestivo(0)
                Else
                    If aFestivo(0) / 2 <= dblMontoExento Then
                        aFestivo(1) = aFestivo(0) / 2
                        aFestivo(2) = aFestivo(0) / 2
                        aFestivo(3) = aFestivo(0) / 2
                    Else
                        aFestivo(1) = dblMontoExento
                        aFestivo(2) = aFestivo(0) - dblMontoExento
                        aFestivo(3) = dblMontoExento
                    End If
                End If

                If AcumEx + aFestivo(3) > dblMontoExento Then
                    aFestivo(1) = dblMontoExento - AcumEx
                    If aFestivo(1) < 0 Then aFestivo(1) = 0
                    aFestivo(3) = dblMontoExento
                Else
                    aFestivo(3) = AcumEx + aFestivo(3)
                End If
            End If
            Return aFestivo
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When the concept is captured, Cap1 becomes the total. Otherwise Total keeps whatever value
    ''' the item already held.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If
                ' PGR1 is accumulated with +=, so each method that feeds it must run once per
                ' calculation or the total is counted twice.
                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Does nothing unless concept 10C is captured. Cap1 is the number of hours.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim regTRABAJADOR As CLS_TRABAJADORc
            With mCONCEPTOS
                regTRABAJADOR = mTRABAJADOR
                If .Item("10C").Capturado Then
                    ' Hours are paid at a seventh of the daily wage, doubled. With Cap1 3 and
                    ' SueldoDiario 700, the total is 3 × 100 × 2 = 600.
                    .Item("10C").Total = .Item("10C").Cap1 * (regTRABAJADOR.SueldoDiario / 7) * 2
                    .Item("10C").Exento = 0
                    .Item("10C").Gravado = 0
                    ' The base is chosen by AplicaUma = "SI". Unlike the private helpers, the
                    ' low-wage test below compares against this same base, not always against the
                    ' minimum wage.
                    Dim dblUmaDiaria As Double = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim dblExento As Double = dblUmaDiaria * 5

                    If .Item("10C").Total <> 0 Then

                        If regTRABAJADOR.SueldoDiario <= dblUmaDiaria Then
                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0
                        Else

                            ' Half the total is exempt, up to five times the base. With a base of
                            ' 100 the cap is 500. A total of 600 gives 300 exempt and 300 taxed. A
                            ' total of 1400 gives 500 exempt and 900 taxed.
                            If .Item("10C").Total / 2 <= dblExento Then
                                .Item("10C").Exento = .Item("10C").Total / 2
                                .Item("10C").Gravado = .Item("10C").Total / 2
                            Else
                                .Item("10C").Exento = dblExento
                                .Item("10C").Gravado = .Item("10C").Total - dblExento
                            End If

                            Dim dExt As Double = 0
                            ' Concepts 10, 17 and 18 must already hold their Exento values. When
                            ' together they exceed the cap, cap − dExt is negative and floors to
                            ' 0, so the whole total becomes taxed. For example, a cap of 500 with
                            ' dExt 600 and a total of 600 gives 0 exempt and 600 taxed.
                            dExt = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                            If dExt > dblExento Then
                                .Item("10C").Exento = dblExento - dExt
                                If .Item("10C").Exento < 0 Then .Item("10C").Exento = 0
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                            End If

                        End If

                        ' Exempt amounts reach EX10 and EXEN only when the total is nonzero. The
                        ' 10C total is not added to PGR1 here.
                        .Item("EX10").Total += .Item("10C").Exento
                        .Item("EXEN").Total += .Item("10C").Exento
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as p_10A_HorasDobles: a captured Cap1 becomes the total, which is added to PGR1
    ''' and fully taxed.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    Public Function p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim regTRABAJADOR As CLS_TRABAJADORc
        Dim regCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim dblMontoExento As Double, dblTotalDiasC As Double, dblFondoAhorro As Double, dblDIASPAGAR As Double
        Dim dblDIASC As Double = 0, dDiasAusentismos As Double = 0
        Dim MarcaError As Boolean = False
        Try
            With mPERIODO
                regTRABAJADOR = mTRABAJADOR
                regCONCEPTOS = mCONCEPTOS
                ' The daily base, chosen by AplicaUma, that the savings-fund cap below is built
                ' from.
                dblMontoExento = IIf(regCONCEPTOS.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                If .Dias = 0 Then

                End If
                dblTotalDiasC = 0

                ' Resetting Total to 0 first means ineligible companies, and paths that end
                ' without a calculation, leave a zero total.
                regCONCEPTOS.Item("13").Total = dblTotalDiasC

                ' Only workers of company keys 001 to 005 are processed. For other workers Exento
                ' and Gravado keep their previous values.
                If regTRABAJADOR.ClaveCompania.Trim = "001" Or regTRABAJADOR.ClaveCompania.Trim = "002" Or
                    regTRABAJADOR.ClaveCompania.Trim = "003" Or regTRABAJADOR.ClaveCompania.Trim = "004" Or regTRABAJADOR.ClaveCompania.Trim = "005" Then

                    ' A captured nonzero Cap1 is used directly. Captured with a zero Cap1 and Cap3
                    ' = 1, or not captured at all, falls through to the calculation from extra
                    ' data. Captured with a zero Cap1 and any other Cap3 gives 0.
                    If mCONCEPTOS.Item("13").Capturado Then
                        If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                            mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                            dblTotalDiasC = mCONCEPTOS.Item("13").Total
                        Else
                            If mCONCEPTOS.Item("13").Cap3 = 1 Then
                                MarcaError = True
                            Else
                                dblTotalDiasC = 0
                                mCONCEPTOS.Item("13").Total = dblTotalDiasC
                            End If
                        End If
                    Else
                        MarcaError = True
                    End If
                    If MarcaError Then
                        Dim dr() As DataRow
                        ' Single quotes are doubled so the worker key is valid inside the
                        ' DataTable.Select filter literal. Only the first matching row is read.
                        ' With no row or a DBNull flag, no amount is calculated.
                        dr = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & regTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                        Dim desCargo As Boolean = False
                        If dr.Length > 0 Then
                            desCargo = IIf(Not IsDBNull(dr(0).Item("COMP_EJECUTIVA")), dr(0).Item("COMP_EJECUTIVA"), False)
                        End If
                        If desCargo Then


                            ' Leaves the function when the department or position key appears in
                            ' these lists. Total stays 0 and the Exento/Gravado assignments below
                            ' are skipped.
                            If InStr(gPARAMS02.NoPagaFondoDepto, regTRABAJADOR.ClaveDepartamento.Trim) Then Exit Function
                            If InStr(gPARAMS02.NoPagaFondoPuesto, regTRABAJADOR.ClavePuesto.Trim) Then Exit Function

                            dblDIASPAGAR = regCONCEPTOS.Item("DVIG").Total + regCONCEPTOS.Item("DVAC").Total + regCONCEPTOS.Item("SEPD").Total
                            dblDIASC = regCONCEPTOS.Item("DVAC").Total + regCONCEPTOS.Item("DIASC").Total + regCONCEPTOS.Item("DPEND").Total
                            dDiasAusentismos = regCONCEPTOS.Item("DAUS").Total
                            ' Days to pay are DVIG + DVAC + DIASC + DPEND − DAUS + DIASO, floored
                            ' at 0. This replaces the value assigned two lines up.
                            dblDIASPAGAR = regCONCEPTOS.Item("DVIG").Total + dblDIASC - dDiasAusentismos
                            dblDIASPAGAR += regCONCEPTOS.Item("DIASO").Total
                            If dblDIASPAGAR <= 0 Then dblDIASPAGAR = 0

                            ' The cap reduces to base × 1.3 per day; a base of 100 over 15 days
                            ' gives 1950.
                            dblFondoAhorro = dblMontoExento * 10 * 30 * 0.13 / 30 * dblDIASPAGAR
                            ' The amount is 13% of the daily wage per day. With SueldoDiario 1200
                            ' over 15 days it is 2340, which the cap cuts to 1950. The result is
                            ' kept in both Cap2 and Total.
                            dblTotalDiasC = regTRABAJADOR.SueldoDiario * 0.13 * dblDIASPAGAR

                            If dblTotalDiasC > dblFondoAhorro Then
                                dblTotalDiasC = dblFondoAhorro
                            End If
                            regCONCEPTOS.Item("13").Cap2 = dblTotalDiasC
                            regCONCEPTOS.Item("13").Total = dblTotalDiasC
                        End If
                    End If

                    ' The whole amount is taxed. Unlike 13A, this total is not added to PGR1.
                    regCONCEPTOS.Item("13").Exento = 0
                    regCONCEPTOS.Item("13").Gravado = dblTotalDiasC

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same captured-Cap1 pattern as p_10A_HorasDobles.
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
    ''' <summary>
    ''' Driven by a nonzero Cap1 rather than Capturado. A zero Cap1 leaves the previous Total in
    ''' place, and that value still feeds PGR1.
    ''' </summary>
    Public Function p_14_COMPENSACION_RENTA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("14").Cap1 <> 0 Then
                    .Item("14").Total = .Item("14").Cap1
                End If
                .Item("PGR1").Total += .Item("14").Total
                .Item("14").Exento = 0
                .Item("14").Gravado = .Item("14").Total - .Item("14").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 counts double shifts paid at twice the daily wage. With Cap1 2 and SueldoDiario 300 the
    ''' total is 1200. Both branches give the same product, so a zero Cap1 yields 0 either way.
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
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If

                ' Cap2 is added as a fixed amount on top, whether or not the concept was captured.
                .Item("15").Total += .Item("15").Cap2
                .Item("PGR1").Total += .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, the total is Cap1 days × daily wage, or the Cap2 amount when Cap1 is zero.
    ''' The whole total is exempt and is not added to PGR1.
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim regTRABAJADOR As CLS_TRABAJADORc
            regTRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                If .Item("16").Capturado Then
                    If .Item("16").Cap1 <> 0 Then
                        .Item("16").Total = .Item("16").Cap1 * regTRABAJADOR.SueldoDiario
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
    ''' The total is Cap1 plus Cap2, and Cap2 is added even when not captured, on top of any Total
    ''' already held. The result feeds PGR1 and is fully taxed.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Same Cap1-plus-Cap2 pattern as concept 16A.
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
    ''' Same Cap1-plus-Cap2 pattern as concept 16A.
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
    ''' The total is recomputed on every call regardless of Capturado: Cap1 days at double wage plus
    ''' the Cap2 amount.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim regTRABAJADOR As CLS_TRABAJADORc
            regTRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                Dim dblMontoExento As Double = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                .Item("17").Total = .Item("17").Cap1 * regTRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2
                .Item("PGR1").Total += .Item("17").Total
                .Item("17").Exento = 0
                ' Fewer than two days caps the exemption at 5 × base; two or more caps it at 10 ×
                ' base. With Cap1 1, SueldoDiario 400 and a base of 100, the total is 800 and half
                ' of it, 400, is exempt. With Cap1 3 the total is 2400, half is 1200, so 1000 is
                ' exempt and 1400 taxed.
                If .Item("17").Cap1 < 2 Then
                    If .Item("17").Total / 2 > dblMontoExento * 5 Then
                        .Item("17").Exento = dblMontoExento * 5
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
                    End If
                Else
                    If .Item("17").Total / 2 > dblMontoExento * 10 Then
                        .Item("17").Exento = dblMontoExento * 10
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
                    End If
                End If
                ' EX17 is overwritten, not accumulated. p_10C_HORAS_EXTRAS_FIJAS_ later reads this
                ' concept's Exento.
                .Item("EX17").Total = .Item("17").Exento
                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Mirrors p_17_FESTIVOTRABAJADO_ for concept 18 and posts its exempt amount to EX18, which
    ''' p_10C_HORAS_EXTRAS_FIJAS_ also reads.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim regTRABAJADOR As CLS_TRABAJADORc
            regTRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                Dim dblMontoExento As Double = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                .Item("18").Total = .Item("18").Cap1 * regTRABAJADOR.SueldoDiario * 2 + .Item("18").Cap2
                .Item("PGR1").Total += .Item("18").Total
                .Item("18").Exento = 0
                If .Item("18").Cap1 < 2 Then
                    If .Item("18").Total / 2 > dblMontoExento * 5 Then
                        .Item("18").Exento = dblMontoExento * 5
                    Else
                        .Item("18").Exento = .Item("18").Total / 2
                    End If
                Else
                    If .Item("18").Total / 2 > dblMontoExento * 10 Then
                        .Item("18").Exento = dblMontoExento * 10
                    Else
                        .Item("18").Exento = .Item("18").Total / 2
                    End If
                End If
                .Item("EX18").Total = .Item("18").Exento
                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function
    Public Function p_19_PRIMA_DOMINICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim regTRABAJADOR As CLS_TRABAJADORc
            regTRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                ' Runs when either count is nonzero or the concept is captured. Cap2 takes
                ' priority over Cap1.
                If (.Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0) Or .Item("19").Capturado Then
                    If .Item("19").Cap2 <> 0 Then
                        ' The Cap2 path applies none of the exclusion checks used on the Cap1
                        ' path.
                        .Item("19").Total = .Item("19").Cap2 * regTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim xMontoExento As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' The exemption is the base per counted Sunday. With SueldoDiario 400, a
                        ' factor of 0.25 and Cap2 2, the total is 200; against a base of 100 the
                        ' cap is 200, so all of it is exempt. With SueldoDiario 1000 the total is
                        ' 500, so 200 is exempt and 300 taxed.
                        If .Item("19").Total > xMontoExento * .Item("19").Cap2 Then
                            .Item("EX19").Total = xMontoExento * .Item("19").Cap2
                            .Item("19").Exento = xMontoExento * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    Else ' SUELDO DIARIO * PRIMA DOMINICAL
                        If .Item("19").Cap1 <> 0 Then
                            ' Each exclusion list must contain the key wrapped in commas, so keys
                            ' at either end of a list need a leading or trailing comma. An
                            ' excluded worker has Capturado cleared and Total, Exento and Gravado
                            ' left untouched.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & regTRABAJADOR.TipoTrabajador.Trim & ",") Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & regTRABAJADOR.ClaveDepartamento.Trim & ",") Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & regTRABAJADOR.ClavePuesto.Trim & ",") Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            ' Workers with Sunday as either rest day get no Sunday premium.
                            If regTRABAJADOR.Descanso1.Trim = "DOMINGO" Or regTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' Like the Cap2 path, this total is not added to PGR1; only EX19 and
                            ' the concept's own fields are set.
                            .Item("19").Total = .Item("19").Cap1 * regTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Dim xMontoExento As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > xMontoExento * .Item("19").Cap1 Then
                                .Item("EX19").Total = xMontoExento * .Item("19").Cap1
                                .Item("19").Exento = xMontoExento * .Item("19").Cap1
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


        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function
End Class
