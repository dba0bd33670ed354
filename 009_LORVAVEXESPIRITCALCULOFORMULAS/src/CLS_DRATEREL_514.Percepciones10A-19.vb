' Calculates payroll concepts for one worker and period. Each concept is an item in a
' CLS_COLLECTION_CONCEPTOS keyed by a code string, and its Total, Exento and Gravado are written
' in place. Several methods copy Cap1 into Total when the item is Capturado, add Cap2, add the
' result to the PGR1 item and leave Exento at zero. The methods for 10C, 17, 18 and 19 build Total
' from SueldoDiario and cap Exento at multiples of a daily base, which is gPARAMS02.UMA_Diario or
' SalarioMinimoDf. They post that Exento into EX-prefixed items. p_10C reads the Exento already
' stored on items 10, 17 and 18, so its result depends on whether those were computed earlier in
' the same run. Each method catches its own errors and shows them in a MessageBox, so any items it
' had already written keep their new values.
Imports System.Windows.Forms
Imports MINETRA.CORE.API
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.ADMIN
Partial Public Class CLS_DRATEREL_514 : Implements I_FORMULARIO

    ''' <summary>
    ''' Returns five values and writes nothing to the collection. Index 0 is 2 × SueldoDiario ×
    ''' Dias. Index 1 is the exempt share of this call. Index 2 is the remainder. Index 3 is the
    ''' running exempt total after adding AcumEx. Index 4 stays 0. When Dias is zero or less, all
    ''' values are 0. After an exception the function returns Nothing once the message is shown.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal Dias As Double, _
                                    ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim rTOTAL(4) As Double
            Dim Exento As Double
            If Dias > 0 Then
                ' The cap grows with nExentos, e.g. base 100 and nExentos 2 give 100 × 5 × 2 =
                ' 1000.
                Exento = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * nExentos
                rTOTAL(0) = mTRAB.SueldoDiario * 2 * Dias
                ' This test uses SalarioMinimoDf even when ExentoUMA selected UMA_Diario. The
                ' whole amount counts as exempt here, and index 2 stays 0.
                If mTRAB.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    rTOTAL(1) = rTOTAL(0)
                    rTOTAL(3) = rTOTAL(0)
                ElseIf rTOTAL(0) / 2 <= Exento Then
                    rTOTAL(1) = rTOTAL(0) / 2
                    rTOTAL(2) = rTOTAL(0) / 2
                    rTOTAL(3) = rTOTAL(0) / 2
                Else
                    rTOTAL(1) = Exento
                    rTOTAL(2) = rTOTAL(0) - Exento
                    rTOTAL(3) = Exento
                End If
                ' Applies the cap across calls through AcumEx. For example, with a cap of 1000,
                ' AcumEx 700 and 400 from this call, the total 1100 exceeds the cap. Index 1
                ' shrinks to 300 and index 3 is pinned at 1000. When AcumEx alone exceeds the cap,
                ' index 1 is floored at 0.
                If AcumEx + rTOTAL(3) > Exento Then
                    rTOTAL(1) = Exento - AcumEx
                    If rTOTAL(1) < 0 Then
                        rTOTAL(1) = 0
                    End If
                    rTOTAL(3) = Exento
                Else
                    rTOTAL(3) = AcumEx + rTOTAL(3)
                End If
            End If
            Return rTOTAL
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works the same way as SUB_DESCANSO_, except that the nExentos argument is ignored and
    ''' recomputed from Dias.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal Dias As Double, _
                                    ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim rTOTAL(4) As Double
            Dim Exento As Double
            If Dias > 0 Then
                Dim UMA As Double = (IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                ' Rounds Dias up to a whole number. For example, 2.5 has a fractional part greater
                ' than 0, so it becomes 3, and 3 stays 3. The cap then becomes base × 5 × 3.
                nExentos = IIf(Dias - Fix(CDec(Dias)) > 0, Fix(CDec(Dias)) + 1, Fix(CDec(Dias)))
                Exento = UMA * 5 * nExentos
                rTOTAL(0) = mTRAB.SueldoDiario * 2 * Dias
                If mTRAB.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    rTOTAL(1) = rTOTAL(0)
                    rTOTAL(3) = rTOTAL(0)
                ElseIf rTOTAL(0) / 2 <= Exento Then
                    rTOTAL(1) = rTOTAL(0) / 2
                    rTOTAL(2) = rTOTAL(0) / 2
                    rTOTAL(3) = rTOTAL(0) / 2
                Else
                    rTOTAL(1) = Exento
                    rTOTAL(2) = rTOTAL(0) - Exento
                    rTOTAL(3) = Exento
                End If
                If AcumEx + rTOTAL(3) > Exento Then
                    rTOTAL(1) = Exento - AcumEx
                    If rTOTAL(1) < 0 Then
                        rTOTAL(1) = 0
                    End If
                    rTOTAL(3) = Exento
                Else
                    rTOTAL(3) = AcumEx + rTOTAL(3)
                End If
            End If
            Return rTOTAL
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' When Capturado is false, Total keeps whatever it already held and is still added to PGR1.
    ''' Each call adds to PGR1 again. Gravado always equals Total.
    ''' </summary>
    Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
            MessageBox.Show("p_10A_HorasDobles : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is Cap1 × (SueldoDiario / 7) × 2, e.g. Cap1 3 with SueldoDiario 700 gives 600. Nothing
    ''' is written unless the item is Capturado, and this concept does not feed PGR1.
    ''' </summary>
    Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("10C").Capturado Then
                    .Item("10C").Total = .Item("10C").Cap1 * (mTRAB.SueldoDiario / 7) * 2
                    .Item("10C").Exento = 0
                    .Item("10C").Gravado = 0
                    ' The base is chosen by the AplicaUma text "SI". The cap is a flat five times
                    ' the base, whatever the value of Cap1.
                    Dim Uma As Double = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim Exento As Double = Uma * 5
                    If .Item("10C").Total <> 0 Then
                        ' Unlike the helper functions, this test compares against the selected
                        ' base. At or below it, the whole Total is exempt.
                        If mTRAB.SueldoDiario <= Uma Then
                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0
                        Else
                            ' With base 100 the cap is 500. A Total of 600 splits 300/300. A Total
                            ' of 1400 has half 700, which exceeds 500, so it splits 500 exempt and
                            ' 900 Gravado.
                            If .Item("10C").Total / 2 <= Exento Then
                                .Item("10C").Exento = .Item("10C").Total / 2
                                .Item("10C").Gravado = .Item("10C").Total / 2
                            Else
                                .Item("10C").Exento = Exento
                                .Item("10C").Gravado = .Item("10C").Total - Exento
                            End If
                            Dim GrabadoAnterior As Double
                            ' Adds the Exento values already stored on items 10, 17 and 18. The
                            ' adjustment applies only when that sum alone exceeds the cap. In that
                            ' case, cap minus sum is negative, is floored to 0, and the whole
                            ' Total becomes Gravado.
                            GrabadoAnterior = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                            If GrabadoAnterior > Exento Then
                                .Item("10C").Exento = Exento - GrabadoAnterior
                                If .Item("10C").Exento < 0 Then .Item("10C").Exento = 0
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                            End If
                        End If
                        ' EX10 and EXEN are added to with +=, so they sum across every concept
                        ' that posts into them.
                        .Item("EX10").Total += .Item("10C").Exento
                        .Item("EXEN").Total += .Item("10C").Exento
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same pattern as p_10A_HorasDobles. An uncaptured item keeps its prior Total,
    ''' which is still added to PGR1.
    ''' </summary>
    Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Acts only when ClaveCompania, trimmed, is one of the five listed codes. For any other
    ''' worker, Total is zeroed and Exento and Gravado are left unchanged. A nonzero captured Cap1
    ''' is used as given. A captured Cap1 of zero means 0, unless Cap3 is 1. An uncaptured item, or
    ''' Cap3 = 1, triggers the calculation. The result never feeds PGR1.
    ''' </summary>
    Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim Vacaciones As Double = 0
        Dim mDiasVac As Double = 0
        Dim BCalcular As Boolean = False
        Try
            With mPERIODO
                Dim mTRABAJ As CLS_TRABAJADORc = mTRABAJADOR
                With mCONCEPTOS
                    Dim UMA As Double = IIf(.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim PrimaVac As Double
                    Dim nVac As Double
                    Dim mDiasF As Double = mPERIODO.Dias
                    Dim nTotal As Double
                    Dim DiasP As Double
                    nTotal = 0
                    ' Zeroing Total first means that every early Exit Function below leaves this
                    ' concept at 0.
                    .Item("13").Total = nTotal
                    'Solo para estas companias
                    If mTRABAJADOR.ClaveCompania.Trim = "001" Or
                    mTRABAJADOR.ClaveCompania.Trim = "002" Or
                    mTRABAJADOR.ClaveCompania.Trim = "003" Or
                    mTRABAJADOR.ClaveCompania.Trim = "004" Or
                    mTRABAJADOR.ClaveCompania.Trim = "005" Then

                        If mCONCEPTOS.Item("13").Capturado Then
                            If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                                mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                                nTotal = mCONCEPTOS.Item("13").Total
                            Else
                                If mCONCEPTOS.Item("13").Cap3 = 1 Then
                                    BCalcular = True
                                Else
                                    nTotal = 0
                                    mCONCEPTOS.Item("13").Total = nTotal
                                End If

                            End If
                        Else
                            BCalcular = True
                        End If

                        If BCalcular Then
                            Dim mRows() As DataRow
                            ' Doubling apostrophes keeps a key that contains a quote from breaking
                            ' the filter expression. Only the first matching row is read, and a
                            ' DBNull flag counts as False.
                            mRows = MOD_TABLAS.gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                            Dim bCompEjecutiva As Boolean = False
                            If mRows.Length > 0 Then
                                bCompEjecutiva = IIf(Not IsDBNull(mRows(0)("COMP_EJECUTIVA")), mRows(0)("COMP_EJECUTIVA"), False)
                            End If

                            If bCompEjecutiva Then
                                'Los departamentos indicadas en GRPPAGOS no paga el Fondo de Ahorro.
                                If mTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                                    Exit Function
                                End If
                                'Los Puestos indicadas en GRPPAGOS no paga el Fondo de Ahorro.
                                If mTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function

                                DiasP = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total
                                mDiasVac = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPEND").Total
                                mDiasF = .Item("DAUS").Total
                                ' The effective days are DVIG + DVAC + DIASC + DPEND − DAUS +
                                ' DIASO, floored at 0 below. For example, 15 + 0 + 0 + 0 − 2 + 1 =
                                ' 14.
                                DiasP = ((.Item("DVIG").Total + mDiasVac) - mDiasF)
                                DiasP = DiasP + .Item("DIASO").Total
                                If DiasP <= 0 Then DiasP = 0
                                ' Reduces to base × 1.3 × DiasP. For example, base 100 and 15 days
                                ' give a limit of 1950. A SueldoDiario of 1200 gives 156 × 15 =
                                ' 2340, which is cut to 1950. A SueldoDiario of 800 gives 1560,
                                ' which is kept.
                                nVac = (((UMA * 10 * 30) * 0.13) / 30) * DiasP
                                nTotal = (mTRABAJ.SueldoDiario * 0.13) * DiasP 'Factor * Ingresos
                                If nTotal > nVac Then nTotal = nVac
                                ' The calculated amount is stored in Cap2 as well as in Total.
                                .Item("13").Cap2 = nTotal
                                .Item("13").Total = nTotal
                            End If
                        End If
                        ' These are reached on every path for the listed companies, except the
                        ' early exits. The whole amount is Gravado.
                        .Item("13").Exento = 0
                        .Item("13").Gravado = nTotal
                    End If

                End With
            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same pattern as p_10A_HorasDobles for item 13A.
    ''' </summary>
    Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 replaces Total only when it is nonzero, whatever Capturado says. Otherwise the prior
    ''' Total is kept and added to PGR1.
    ''' </summary>
    Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured item with Cap1 0 gets Total 0. Otherwise Total is Cap1 days at double
    ''' SueldoDiario, with Cap2 added as a fixed amount. For example, 1.5 × 600 + 100 = 1000.
    ''' </summary>
    Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2) Else .Item("15").Total = 0
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                .Item("15").Total += .Item("15").Cap2
                .Item("PGR1").Total += .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 days × SueldoDiario take priority over the fixed amount in Cap2. The whole Total is
    ''' Exento, and it is not added to PGR1.
    ''' </summary>
    Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTR As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("16").Capturado Then
                    If .Item("16").Cap1 <> 0 Then
                        .Item("16").Total = .Item("16").Cap1 * mTR.SueldoDiario
                    Else
                        .Item("16").Total = .Item("16").Cap2
                    End If
                End If
                .Item("16").Exento = .Item("16").Total
                .Item("16").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap2 is added on top of whatever Total holds, whether or not the item was captured.
    ''' </summary>
    Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same steps as 16A. The captured Cap1 plus Cap2 goes entirely to Gravado and
    ''' PGR1.
    ''' </summary>
    Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same steps as 16A for item 17B. No Exento is allowed.
    ''' </summary>
    Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is always recomputed as Cap1 days at double SueldoDiario plus Cap2, with no Capturado
    ''' check. Half is exempt, capped at five times the base below 2 days and at ten times from 2
    ''' days. For example, with base 100 and SueldoDiario 400, one day gives 800 and Exento 400.
    ''' Three days give 2400, where half (1200) exceeds 1000, so Exento is 1000.
    ''' </summary>
    Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
                Dim UMA As Double = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                .Item("17").Total = (.Item("17").Cap1 * mTRAB.SueldoDiario * 2) + .Item("17").Cap2
                .Item("PGR1").Total += .Item("17").Total
                .Item("17").Exento = 0
                If .Item("17").Cap1 < 2 Then
                    If .Item("17").Total / 2 > (UMA * 5) Then
                        .Item("17").Exento = UMA * 5
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
                    End If
                Else
                    If .Item("17").Total / 2 > (UMA * 10) Then
                        .Item("17").Exento = UMA * 10
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
                    End If
                End If
                ' EX17 is overwritten rather than accumulated, so it holds only this concept's
                ' Exento.
                .Item("EX17").Total = .Item("17").Exento
                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Mirrors p_17_FESTIVOTRABAJADO_ for item 18, and overwrites EX18 the same way.
    ''' </summary>
    Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
                Dim UMA As Double = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                .Item("18").Total = (.Item("18").Cap1 * mTRAB.SueldoDiario * 2) + .Item("18").Cap2
                .Item("PGR1").Total += .Item("18").Total
                .Item("18").Exento = 0
                If .Item("18").Cap1 < 2 Then
                    If .Item("18").Total / 2 > (UMA * 5) Then
                        .Item("18").Exento = UMA * 5
                    Else
                        .Item("18").Exento = .Item("18").Total / 2
                    End If
                Else
                    If .Item("18").Total / 2 > (UMA * 10) Then
                        .Item("18").Exento = UMA * 10
                    Else
                        .Item("18").Exento = .Item("18").Total / 2
                    End If
                End If
                .Item("EX18").Total = .Item("18").Exento
                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap2 days take priority and skip every exclusion check. Exento is capped at one base per
    ''' day, with the base chosen by the Exento_UMA flag. A captured item with both Cap1 and Cap2 at
    ''' 0 changes nothing. This concept does not feed PGR1.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado = True Then
                    Dim UMA As Double
                    ' Prima Dominical Capturada desde Incidencias por dias
                    If .Item("19").Cap2 <> 0 Then
                        ' For example, if PrimaDominical is 0.25, then SueldoDiario 600 and 2 days
                        ' give 300. Against base 100 × 2 = 200, this yields Exento 200 and Gravado
                        ' 100. With SueldoDiario 400 the Total is 200 and all of it is exempt.
                        .Item("19").Total = .Item("19").Cap2 * mTRAB.SueldoDiario * gPARAMS02.PrimaDominical
                        UMA = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If .Item("19").Total > (UMA * .Item("19").Cap2) Then
                            .Item("EX19").Total = UMA * .Item("19").Cap2
                            .Item("19").Exento = UMA * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If

                    ElseIf .Item("19").Cap1 <> 0 Then
                        ' These lists are searched without stripping spaces. An entry matches only
                        ' when commas surround it in the parameter text. Each exclusion clears
                        ' Capturado and exits, leaving Total, Exento and EX19 as they were.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRAB.TipoTrabajador.Trim & ",") <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRAB.ClaveDepartamento.Trim & ",") <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRAB.ClavePuesto.Trim & ",") <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        ' A worker whose Descanso1 or Descanso2 is DOMINGO is excluded in the same
                        ' way.
                        If mTRAB.Descanso1.Trim = "DOMINGO" Or mTRAB.Descanso2.Trim = "DOMINGO" Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        .Item("19").Total = .Item("19").Cap1 * mTRAB.SueldoDiario * gPARAMS02.PrimaDominical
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
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " + ex.Message)
        End Try

    End Function
End Class
