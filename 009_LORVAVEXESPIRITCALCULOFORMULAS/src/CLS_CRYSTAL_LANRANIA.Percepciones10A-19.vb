' Computes payroll perception concepts 10A through 19 for one worker and period. Each routine
' reads the concept's captured inputs (Capturado, Cap1, Cap2, Cap3) from the shared concept
' collection and writes its Total, Exento and Gravado. Several routines also add into
' collection-level accumulators such as PGR1, EXEN and EX10, so running one twice in a calculation
' adds its amount twice. Exemption caps are multiples of the daily UMA or the minimum wage from
' gPARAMS02, chosen per concept. p_10C_HORAS_EXTRAS_FIJAS_ reads the Exento of concepts 10, 17 and
' 18, so those must already be computed, and errors are shown in a MessageBox rather than
' rethrown.
Imports LORVAVEX.ESPIRIT.MOD_TEXTOS
Imports LORVAVEX.ESPIRIT.MOD_ROUTINES_BD

Partial Public Class CLS_CRYSTAL_LANRANIA
    Implements I_FORMULARIO
#Region " Percepciones "

    ''' <summary>
    ''' Splits a double-paid amount (daily salary × 2 × Dias) into an array: slot 0 is the total, 1
    ''' exempt, 2 taxed, 3 the exempt accumulated including AcumEx, and slot 4 is never written. The
    ''' exemption ceiling is 5 × nExentos × (UMA or minimum wage, per ExentoUMA). When Dias is zero
    ''' or negative the array comes back all zeros.
    ''' </summary>
    Private Function SUB_DESCANSO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO _
                                   , ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim t As CLS_TRABAJADORc = mTRABAJADOR
            Dim MontoExento As Double
            ' Percepcion(4) declares indices 0 through 4, all starting at zero, so any slot a
            ' branch does not set reads as zero.
            Dim Percepcion(4) As Double
            If Dias > 0 Then
                ' Example: a base of 100 and nExentos 2 give a ceiling of 100 × 5 × 2 = 1000.
                MontoExento = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * nExentos
                Percepcion(0) = t.SueldoDiario * 2 * Dias
                ' At or below the minimum wage the whole amount is exempt and slot 2 stays zero;
                ' otherwise half is exempt up to the ceiling. Example: SueldoDiario 500, Dias 1
                ' and ceiling 500 give a total of 1000, half 500 ≤ 500, so 500 exempt and 500
                ' taxed; with ceiling 400 it is 400 exempt and 600 taxed.
                If t.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Percepcion(1) = Percepcion(0)
                    Percepcion(3) = Percepcion(0)
                ElseIf Percepcion(0) / 2 <= MontoExento Then
                    Percepcion(1) = Percepcion(0) / 2
                    Percepcion(2) = Percepcion(0) / 2
                    Percepcion(3) = Percepcion(0) / 2
                Else
                    Percepcion(1) = MontoExento
                    Percepcion(2) = Percepcion(0) - Percepcion(1)
                    Percepcion(3) = MontoExento
                End If
                ' Caps the running exempt sum at the ceiling. Example: ceiling 500, AcumEx 200 and
                ' this exempt 500 give 700 > 500, so slot 1 becomes 300 and slot 3 becomes 500; if
                ' AcumEx were already 600, slot 1 is clamped to 0.
                If AcumEx + Percepcion(3) > MontoExento Then
                    Percepcion(1) = MontoExento - AcumEx
                    If Percepcion(1) < 0 Then Percepcion(1) = 0
                    Percepcion(3) = MontoExento
                Else
                    Percepcion(3) = AcumEx + Percepcion(3)
                End If
            End If
            Return Percepcion
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same split as SUB_DESCANSO_, except that the count of exempt units is rederived from Dias,
    ''' so the nExentos argument passed in has no effect.
    ''' </summary>
    Private Function SUB_FESTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO _
                                   , ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim t As CLS_TRABAJADORc = mTRABAJADOR
            Dim MontoExento As Double
            Dim Percepcion(4) As Double
            If Dias > 0 Then
                Dim Excento As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Rounds Dias up to a whole number: 2.5 truncates to 2 with a remainder of 0.5,
                ' giving 3, while exactly 2 stays 2. The ceiling is then base × 5 × that count.
                nExentos = IIf(Dias - Convert.ToDouble(Decimal.Truncate(CDec(Dias))) > 0, Decimal.Truncate(CDec(Dias)) + 1, Decimal.Truncate(CDec(Dias)))
                MontoExento = Excento * 5 * nExentos
                Percepcion(0) = t.SueldoDiario * 2 * Dias
                If t.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Percepcion(1) = Percepcion(0)
                    Percepcion(3) = Percepcion(0)
                ElseIf Percepcion(0) / 2 <= MontoExento Then
                    Percepcion(1) = Percepcion(0) / 2
                    Percepcion(2) = Percepcion(0) / 2
                    Percepcion(3) = Percepcion(0) / 2
                Else
                    Percepcion(1) = MontoExento
                    Percepcion(2) = Percepcion(0) - Percepcion(1)
                    Percepcion(3) = MontoExento
                End If
                If AcumEx + Percepcion(3) > MontoExento Then
                    Percepcion(1) = MontoExento - AcumEx
                    If Percepcion(1) < 0 Then Percepcion(1) = 0
                    Percepcion(3) = MontoExento
                Else
                    Percepcion(3) = AcumEx + Percepcion(3)
                End If
            End If
            Return Percepcion
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 10A: a captured Cap1 replaces the total, otherwise the existing Total is kept; the
    ''' amount is added to PGR1 and treated as fully taxed.
    ''' </summary>
    Public Function p_10A_HorasDobles(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO _
              , mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
              , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("10A").Capturado Then .Item("10A").Total = .Item("10A").Cap1
                ' PGR1 accumulates, so this must run once per calculation; the add happens whether
                ' or not the concept was captured.
                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 10C is computed only when captured. Cap1 is a count of hours valued at double the
    ''' hourly rate, with the daily salary divided by 7. Example: Cap1 3 and SueldoDiario 700 give 3
    ''' × 100 × 2 = 600.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR : With mCONCEPTOS
                    If .Item("10C").Capturado Then
                        .Item("10C").Total = .Item("10C").Cap1 * (
                                                mTRABAJADOR.SueldoDiario / 7) * 2
                        .Item("10C").Exento = 0
                        .Item("10C").Gravado = 0
                        ' AplicaUma "SI" selects the daily UMA and anything else selects the
                        ' minimum wage; the exemption ceiling is five times that base.
                        Dim ExentoUMA As Double = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim MontoExento As Double = ExentoUMA * 5

                        If .Item("10C").Total <> 0 Then
                            ' At or below the base the whole amount is exempt; above it, half is
                            ' exempt up to the five-base ceiling. Example: Total 600 and base 100
                            ' give half 300 ≤ 500, so 300 exempt and 300 taxed.
                            If mTRABAJADOR.SueldoDiario <= ExentoUMA Then
                                .Item("10C").Exento = .Item("10C").Total
                                .Item("10C").Gravado = 0
                            Else
                                If .Item("10C").Total / 2 <= MontoExento Then
                                    .Item("10C").Exento = .Item("10C").Total / 2
                                    .Item("10C").Gravado = .Item("10C").Total / 2
                                Else
                                    .Item("10C").Exento = MontoExento
                                    .Item("10C").Gravado = .Item("10C").Total - MontoExento
                                End If

                                ' Sums the exemptions already given to concepts 10, 17 and 18 in
                                ' this calculation. When that sum exceeds the ceiling, 10C loses
                                ' its exemption entirely and Gravado is recomputed to the full
                                ' Total.
                                Dim pDias As Double = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                                If pDias > MontoExento Then .Item("10C").Exento = 0
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                            End If
                            ' Accumulated into EX10 and EXEN only; this concept does not add to
                            ' PGR1.
                            .Item("EX10").Total += .Item("10C").Exento
                            .Item("EXEN").Total += .Item("10C").Exento
                        End If
                    End If
                End With : End With
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 12 follows the same pattern as 10A: a captured Cap1 replaces Total, and the amount
    ''' goes into PGR1 fully taxed.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("12").Capturado Then .Item("12").Total = .Item("12").Cap1
                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 13 is computed only for company keys 001 to 005. For any other company the Total is
    ''' set to zero and Exento and Gravado are not written.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim IngresoAcumulable As Double
        Dim DiasFactor As Double
        '-- Acumulados del Concepto por Frecuencia de Pago
        Dim NetoAcumulado As Double = 0
        Dim DiasAusencias As Double = 0
        Dim SideTotal As Double
        Dim mOmitir As Boolean = False

        Try
            With mPERIODO : With mTRABAJADOR : With mCONCEPTOS
                        ' With three nested With blocks, .Item resolves against the innermost one,
                        ' mCONCEPTOS.
                        Dim ExentoUMA As Double = IIf(mCONCEPTOS.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim Dias As Double = mPERIODO.Dias

                        SideTotal = 0
                        ' Total is zeroed up front, so every early exit below leaves concept 13 at
                        ' zero rather than at a previous value.
                        .Item("13").Total = SideTotal

                        If mTRABAJADOR.ClaveCompania.Trim = "001" Or mTRABAJADOR.ClaveCompania.Trim = "002" Or
                        mTRABAJADOR.ClaveCompania.Trim = "003" Or mTRABAJADOR.ClaveCompania.Trim = "004" Or
                        mTRABAJADOR.ClaveCompania.Trim = "005" Then
                            ' A captured nonzero Cap1 is used as the amount. Captured with Cap1
                            ' zero, the amount is computed only when Cap3 is 1 and otherwise stays
                            ' zero; when not captured it is always computed.
                            If mCONCEPTOS.Item("13").Capturado Then
                                If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                                    SideTotal = mCONCEPTOS.Item("13").Total
                                Else
                                    If mCONCEPTOS.Item("13").Cap3 = 1 Then
                                        mOmitir = True
                                    Else
                                        SideTotal = 0
                                        mCONCEPTOS.Item("13").Total = SideTotal
                                    End If
                                End If
                            Else 'Calculado
                                mOmitir = True
                            End If

                            If mOmitir Then
                                ' Looks up the worker's extra-data row; single quotes in the key
                                ' are doubled so the DataTable filter expression stays a valid
                                ' string literal.
                                Dim fila() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                                Dim Aplica As Boolean = False
                                If fila.Length > 0 Then
                                    ' A missing row or a DBNull COMP_EJECUTIVA column both mean
                                    ' the compensation does not apply.
                                    Aplica = IIf(Not IsDBNull(fila(0)("COMP_EJECUTIVA")), fila(0)("COMP_EJECUTIVA"), False)
                                End If
                                If Aplica Then
                                    ' InStr returns the match position, and any nonzero position
                                    ' converts to True. A department or position key found
                                    ' anywhere inside the parameter string therefore ends the
                                    ' function with concept 13 at zero.
                                    If InStr(gPARAMS02.NoPagaFondoDepto, mTRABAJADOR.ClaveDepartamento.Trim) Then
                                        Exit Function
                                    End If
                                    If InStr(gPARAMS02.NoPagaFondoPuesto, mTRABAJADOR.ClavePuesto.Trim) Then
                                        Exit Function
                                    End If
                                    IngresoAcumulable = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total
                                    ' vacaciones por pagar e indemnizacion
                                    NetoAcumulado = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPEND").Total
                                    DiasAusencias = .Item("DAUS").Total

                                    ' The days basis is DVIG + DVAC + DIASC + DPEND − DAUS +
                                    ' DIASO, floored at zero just below.
                                    IngresoAcumulable = .Item("DVIG").Total + NetoAcumulado - DiasAusencias
                                    ' Nueva variable Se integraran bonos
                                    IngresoAcumulable = IngresoAcumulable + .Item("DIASO").Total
                                    If IngresoAcumulable <= 0 Then IngresoAcumulable = 0
                                    ' The ceiling simplifies to base × 1.3 × days. Example: a base
                                    ' of 100 and 15 days give 1950.
                                    DiasFactor = ExentoUMA * 10 * 30 * 0.13 / 30 * IngresoAcumulable

                                    ' The amount is 13% of the daily salary per day, capped by the
                                    ' ceiling, which only bites when SueldoDiario exceeds ten
                                    ' times the base. Example: SueldoDiario 1200 over 15 days
                                    ' gives 2340, cut to 1950.
                                    SideTotal = (mTRABAJADOR.SueldoDiario * 0.13 * IngresoAcumulable)

                                    If SideTotal > DiasFactor Then SideTotal = DiasFactor
                                    ' Cap2 keeps the computed value alongside Total.
                                    .Item("13").Cap2 = SideTotal
                                    .Item("13").Total = SideTotal
                                End If
                            End If
                            ' Concept 13 is fully taxed and is not added to PGR1.
                            .Item("13").Exento = 0
                            .Item("13").Gravado = SideTotal
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
ExitAPB:
    End Function

    ''' <summary>
    ''' Concept 13A uses the same pattern as 10A: a captured Cap1 replaces Total, and the amount is
    ''' added to PGR1 fully taxed.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("13A").Capturado Then .Item("13A").Total = .Item("13A").Cap1
                .Item("PGR1").Total += .Item("13A").Total
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function

    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Unlike the neighbouring concepts, this one keys on a nonzero Cap1 rather than
                ' the Capturado flag; a zero Cap1 keeps the existing Total.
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
    ''' Concept 15: Cap1 counts shifts paid at double the daily salary, and Cap2 is added as an
    ''' extra amount. Example: Cap1 1, SueldoDiario 400 and Cap2 50 give 850.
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
                ' Cap2 is added whether or not the concept was captured, before the total goes
                ' into PGR1.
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
    ''' Concept 16 is wholly exempt and is not added to PGR1 or EXEN. When captured, a nonzero Cap1
    ''' is a count of days at the daily salary, otherwise Cap2 is taken as the amount; when not
    ''' captured the existing Total is kept.
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
                    .Item("16").Exento = .Item("16").Total
                    .Item("16").Gravado = 0
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 16A: a captured Cap1 sets the base amount, Cap2 is always added on top, and the
    ''' result goes into PGR1 fully taxed. When not captured, Cap2 is added to whatever Total
    ''' already holds.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("16A").Capturado Then .Item("16A").Total = .Item("16A").Cap1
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
    ''' Concept 16B follows the same rule as 16A: a captured Cap1 plus Cap2, added to PGR1 and fully
    ''' taxed.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("16B").Capturado Then .Item("16B").Total = .Item("16B").Cap1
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
    ''' Concept 17B follows the same rule as 16A and 16B.
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("17B").Capturado Then .Item("17B").Total = .Item("17B").Cap1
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
    ''' Concept 17: Cap1 days at double salary plus Cap2. Half the total is exempt, capped at five
    ''' bases when Cap1 is below 2 and at ten bases otherwise. Example: Cap1 1, SueldoDiario 600 and
    ''' base 100 give Total 1200; half is 600, which exceeds 500, so 500 is exempt and 700 taxed.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim ExentoUMA As Double = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2
                    .Item("PGR1").Total += .Item("17").Total
                    ' Exento is reset before the branch so a previous run's value never survives.
                    .Item("17").Exento = 0
                    'AJUSTA A NUEVA LEY 
                    If .Item("17").Cap1 < 2 Then
                        If .Item("17").Total / 2 > ExentoUMA * 5 Then
                            .Item("17").Exento = ExentoUMA * 5
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    Else
                        If .Item("17").Total / 2 > ExentoUMA * 10 Then
                            .Item("17").Exento = ExentoUMA * 10
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    End If
                    ' EX17 is assigned, not accumulated, and this Exento is one of the three
                    ' values p_10C_HORAS_EXTRAS_FIJAS_ sums against its ceiling.
                    .Item("EX17").Total = .Item("17").Exento
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 18 applies the same rule as concept 17: a cap of five bases when Cap1 is below 2 and
    ''' ten bases otherwise.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim ExentoUMA As Double = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("18").Cap2
                    .Item("PGR1").Total += .Item("18").Total
                    .Item("18").Exento = 0
                    'AJUSTA A NUEVA LEY 
                    If .Item("18").Cap1 < 2 Then
                        If .Item("18").Total / 2 > ExentoUMA * 5 Then
                            .Item("18").Exento = ExentoUMA * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    Else
                        If .Item("18").Total / 2 > ExentoUMA * 10 Then
                            .Item("18").Exento = ExentoUMA * 10
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    End If

                    ' EX18 is overwritten, and this Exento also feeds the 10C check.
                    .Item("EX18").Total = .Item("18").Exento
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 19 values Sundays at SueldoDiario × PrimaDominical each. The exemption is one base
    ''' per Sunday, and Exento_UMA (not AplicaUma) chooses between UMA and minimum wage.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' When nothing is captured and both counts are zero, the concept is left
                    ' untouched.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                        Dim ExentoUMA As Double
                        ' A nonzero Cap2 takes precedence and is paid without the worker-type,
                        ' department, position or rest-day checks applied to Cap1.
                        If .Item("19").Cap2 <> 0 Then
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            ExentoUMA = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' Example: Cap2 2, SueldoDiario 500 and PrimaDominical 0.25 give Total
                            ' 250 against a cap of 200, so 200 is exempt and 50 taxed; a Total at
                            ' or below the cap is wholly exempt.
                            If .Item("19").Total > ExentoUMA * .Item("19").Cap2 Then
                                .Item("EX19").Total = ExentoUMA * .Item("19").Cap2
                                .Item("19").Exento = ExentoUMA * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        Else
                            ' The restriction lists are searched for the key wrapped in commas, so
                            ' a key matches only when it sits between commas in the parameter
                            ' string. A match, or a Sunday rest day, clears Capturado and jumps
                            ' past every assignment, leaving Total as it was.
                            If .Item("19").Cap1 <> 0 Then
                                'Primero detectamos restricciones de tipos de trabajador:
                                If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then
                                    .Item("19").Capturado = False
                                    GoTo ExitAPB
                                ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then
                                    .Item("19").Capturado = False
                                    GoTo ExitAPB
                                ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                                    .Item("19").Capturado = False
                                    GoTo ExitAPB
                                ElseIf mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                    .Item("19").Capturado = False
                                    GoTo ExitAPB
                                End If

                                ' Same valuation and per-Sunday cap as the Cap2 branch, with Cap1
                                ' as the count.
                                .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                ExentoUMA = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                If .Item("19").Total > ExentoUMA * .Item("19").Cap1 Then
                                    .Item("EX19").Total = ExentoUMA * .Item("19").Cap1
                                    .Item("19").Exento = ExentoUMA * .Item("19").Cap1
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
' This is the jump target for the restriction exits; control falls straight through to End
' Function, so nothing after the jump runs.
ExitAPB:
    End Function

#End Region


End Class
