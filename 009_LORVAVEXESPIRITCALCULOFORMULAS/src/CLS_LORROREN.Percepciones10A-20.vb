' Computes payroll concept amounts for one worker, for concept keys in the 10A–20 range plus two
' shared helpers. Each public p_ method reads the captured inputs of its concept (Capturado, Cap1,
' Cap2, Cap3) from the concept collection passed in. It sets that concept's Total and, in most
' cases, splits it into Exento and Gravado, often adding Total to the "PGR1" accumulator and
' exempt amounts to EX-prefixed entries. All state is shared through that collection, the global
' gPARAMS02 parameters and the gdtDATOsEXTRAS table. Order therefore matters: p_10C reads the
' Exento of 10, 17 and 18, p_13 reads day-count totals, and p_20 reads DVAC. Exceptions are caught
' and shown in a message box, so a failing method can leave its concept partly updated.
Imports System.Math
Imports System.Convert
Imports nLOGICA

Imports LORVAVEX.CORE
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_LORROREN
    Implements I_FORMULARIO


#Region "FUNCIONES"


    ''' <summary>
    ''' Splits a doubled day-rate payment for Dias days into exempt and taxable parts, limited by a
    ''' per-call exemption ceiling and by exemption already accumulated in AcumEx. Returns a
    ''' five-slot array: D(0) total, D(1) exempt, D(2) taxable, D(3) running accumulated exemption;
    ''' D(4) is never assigned and stays zero.
    ''' </summary>
    Private Function SUB_DESCANSO_(
                                                         ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                         ByVal mPERIODO As CLS_PERIODO,
                                                         ByVal Dias As Double,
                                                         ByVal MontoAnterior As Double,
                                                         ByVal nExentos As Double,
                                                         ByVal AcumEx As Double,
                                                         ByVal ExentoUMA As Boolean
                                                      ) As Double()
        Dim DatoExento As Double
        Dim elTRABAJADOR As CLS_TRABAJADORc
        Dim SalarioEx As Double
        Dim TotalExento As Double
        Dim Conta1 As Integer
        Dim D() As Double
        ' ReDim gives indexes 0 to 4, all zero, so when Dias is not positive the caller gets an
        ' all-zero array.
        ReDim D(4)



        Try
            elTRABAJADOR = mTRABAJADOR

            If Dias > 0 Then
                ' ExentoUMA chooses gPARAMS02.UMA_Diario or gPARAMS02.SalarioMinimoDf as the daily
                ' base, and the ceiling is five times that base per exemption unit.
                SalarioEx = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                TotalExento = SalarioEx * 5 * nExentos

                ' The payment is twice the worker's daily salary per day. Example: SueldoDiario
                ' 300 and Dias 1 give D(0) = 600.
                D(0) = elTRABAJADOR.SueldoDiario * 2 * Dias

                ' Three cases. A salary at or below the base makes the whole payment exempt,
                ' leaving D(2) at zero. Otherwise half is exempt if that half fits under the
                ' ceiling, else exactly the ceiling is exempt and the rest taxable. Example: base
                ' 200, nExentos 1 gives a ceiling of 1000; D(0) 600 halves to 300, which fits, so
                ' D(1) = D(2) = 300.
                If elTRABAJADOR.SueldoDiario <= SalarioEx Then
                    D(1) = D(0)
                    D(3) = D(0)

                ElseIf D(0) / 2 <= TotalExento Then
                    D(1) = D(0) / 2
                    D(2) = D(0) / 2
                    D(3) = D(0) / 2

                Else
                    D(1) = TotalExento
                    D(2) = D(0) - TotalExento
                    D(3) = TotalExento

                End If

                ' Caps the exemption so that AcumEx plus this call never exceeds the ceiling.
                ' Example: AcumEx 800 plus 300 is 1100, over 1000, so D(1) becomes 200 and D(3)
                ' becomes 1000. Only D(1) and D(3) change here; D(2) keeps the value set above.
                If AcumEx + D(3) > TotalExento Then
                    D(1) = TotalExento - AcumEx
                    If D(1) < 0 Then D(1) = 0
                    D(3) = TotalExento
                Else
                    D(3) = AcumEx + D(3)
                End If
            End If

            ' The result is assigned only at the end of the Try block, so an exception before this
            ' point makes the function return Nothing.
            SUB_DESCANSO_ = D

        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same split as SUB_DESCANSO_, except that the exemption unit count is derived from Dias
    ''' instead of taken from the nExentos argument.
    ''' </summary>
    Private Function SUB_FESTIVO_(
                                                         ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                         ByVal mPERIODO As CLS_PERIODO,
                                                         ByVal Dias As Double,
                                                         ByVal MontoAnterior As Double,
                                                         ByVal nExentos As Double,
                                                         ByVal AcumEx As Double,
                                                         ByVal ExentoUMA As Boolean
                                                      ) As Double()
        Dim DatoExento As Double
        Dim elTRABAJADOR As CLS_TRABAJADORc
        Dim SalarioEx As Double
        Dim TotalExento As Double
        Dim Conta1 As Integer
        Dim D() As Double
        ReDim D(4)

        Try
            elTRABAJADOR = mTRABAJADOR

            If Dias > 0 Then
                SalarioEx = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Rounds Dias up to a whole number, overriding the passed nExentos. Example: Dias
                ' 2.5 truncates to 2, the fraction 0.5 is positive, so nExentos = 3; Dias 2 stays
                ' 2. Decimal.Truncate relies on an implicit Double-to-Decimal conversion.
                nExentos = IIf(Dias - ToDouble(Decimal.Truncate(Dias)) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                TotalExento = SalarioEx * 5 * nExentos

                ' With nExentos 3 and base 200 the ceiling is 3000. The branches and the
                ' accumulation cap below work exactly as in SUB_DESCANSO_.
                D(0) = elTRABAJADOR.SueldoDiario * 2 * Dias

                If elTRABAJADOR.SueldoDiario <= SalarioEx Then
                    D(1) = D(0)
                    D(3) = D(0)

                ElseIf D(0) / 2 <= TotalExento Then
                    D(1) = D(0) / 2
                    D(2) = D(0) / 2
                    D(3) = D(0) / 2

                Else
                    D(1) = TotalExento
                    D(2) = D(0) - TotalExento
                    D(3) = TotalExento

                End If

                If AcumEx + D(3) > TotalExento Then
                    D(1) = TotalExento - AcumEx
                    If D(1) < 0 Then D(1) = 0
                    D(3) = TotalExento
                Else
                    D(3) = AcumEx + D(3)
                End If
            End If

            SUB_FESTIVO_ = D

        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "ALGORITMOS"
    ''' <summary>
    ''' Concept 10A is fully taxable. Its Total comes from Cap1 only when captured; otherwise the
    ''' Total already in the collection is kept.
    ''' </summary>
    Public Function p_10A_HorasDobles(
                                                    ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                                ) As Object
        Try
            With mCONCEPTOS
                If .Item("10A").Capturado Then .Item("10A").Total = .Item("10A").Cap1

                ' PGR1 is accumulated with +=, so running this method twice for the same
                ' collection counts 10A twice.
                .Item("PGR1").Total += .Item("10A").Total

                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 10C is computed only when captured; otherwise nothing in the collection changes. It
    ''' adds to EX10 and EXEN but not to PGR1.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(
                                                    ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION
                                                ) As Object
        Try
            With mCONCEPTOS
                If .Item("10C").Capturado Then

                    ' Cap1 units are paid at double a seventh of the daily salary. Example: Cap1 3
                    ' and SueldoDiario 700 give 3 × 100 × 2 = 600.
                    .Item("10C").Total = .Item("10C").Cap1 * (mTRABAJADOR.SueldoDiario / 7) * 2

                    .Item("10C").Exento = 0
                    .Item("10C").Gravado = 0

                    Dim SalarioEx As Double

                    ' AplicaUma "SI" selects the UMA daily base, and any other value the
                    ' SalarioMinimoDf base; the cap is five times the base, e.g. 200 × 5 = 1000.
                    SalarioEx = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim TotalEx As Double = SalarioEx * 5

                    If .Item("10C").Total <> 0 Then
                        ' A salary at or below the base makes the whole amount exempt. Otherwise
                        ' half is exempt up to the cap. Example: 600 halves to 300, which is
                        ' within 1000, so 300 is exempt and 300 taxable.
                        If mTRABAJADOR.SueldoDiario <= SalarioEx Then
                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0
                        Else
                            If .Item("10C").Total / 2 <= TotalEx Then
                                .Item("10C").Exento = .Item("10C").Total / 2
                                .Item("10C").Gravado = .Item("10C").Total / 2
                            Else
                                .Item("10C").Exento = TotalEx
                                .Item("10C").Gravado = .Item("10C").Total - TotalEx
                            End If
                            ' Exemptions already set on concepts 10, 17 and 18 share the same cap,
                            ' so those must be computed first. Example: they sum to 800, and 800 +
                            ' 300 > 1000, so 10C's exemption drops to 200, never below zero, and
                            ' Gravado is rebuilt as 400.
                            Dim sumaHorasExtras As Double = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                            If sumaHorasExtras + .Item("10C").Exento > TotalEx Then
                                .Item("10C").Exento = TotalEx - sumaHorasExtras
                                If .Item("10C").Exento < 0 Then .Item("10C").Exento = 0
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                            End If
                        End If

                        ' Both accumulators grow with +=, so a repeated call adds the exemption
                        ' again. A zero Total adds zero.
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
    ''' Concept 12 is fully taxable: Cap1 replaces Total only when captured, and Total is added to
    ''' PGR1.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(
                                                    ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                                ) As Object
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
    ''' Fills concept 13 either directly from Cap1 or by a computed top-up. The computation runs
    ''' when the concept is not captured, or when it is captured with Cap1 zero and Cap3 equal to 1.
    ''' Only Total and Cap2 are set; Exento, Gravado and PGR1 are not touched here.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(
                                                    ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                                ) As Object
        Dim nComp As Double
        Dim nFaltas As Double
        Dim nDias As Double
        Dim nBase As Double
        Dim nTope As Double
        Dim elTRABAJADOR As CLS_TRABAJADORc
        Dim eCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim Funciona As Boolean = False
        Dim tResta As Double = 0
        Dim tFaltas As Double = 0

        Try
            elTRABAJADOR = mTRABAJADOR
            eCONCEPTOS = mCONCEPTOS
            If mCONCEPTOS.Item("13").Capturado Then
                If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                    ' A nonzero Cap1 takes precedence over the Cap3 flag. Captured with Cap1 zero
                    ' and Cap3 not 1 forces Total to zero.
                    mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                    nComp = mCONCEPTOS.Item("13").Total
                ElseIf mCONCEPTOS.Item("13").Cap3 = 1 Then
                    Funciona = True
                Else
                    nComp = 0
                    mCONCEPTOS.Item("13").Total = nComp
                End If
            Else
                Funciona = True
            End If

            If Funciona Then
                Dim ifila() As DataRow
                ' Looks up the worker's extra-data row by trimmed key, doubling single quotes so
                ' the key is valid inside the DataTable.Select filter literal.
                ifila = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & elTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                Dim CompEjec As Boolean = False
                If ifila.Length > 0 Then
                    ' Only the first matching row is read, and a DBNull flag counts as False. When
                    ' the flag is False, Total keeps whatever value it had.
                    CompEjec = IIf(IsDBNull(ifila(0).Item("COMP_EJECUTIVA")) = False, ifila(0).Item("COMP_EJECUTIVA"), False)
                End If

                If CompEjec = True Then
                    ' Exit Function leaves concept 13 untouched. InStr checks whether the trimmed
                    ' key appears as a whole comma-separated entry of the parameter string, spaces
                    ' ignored; an empty key never matches.
                    If elTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & elTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                    If elTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & elTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function

                    ' A worker type starting with "S" uses the FondoAhorroSp rate, and any other
                    ' type the FondoAhorroCp rate.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        nFaltas = gPARAMS02.FondoAhorroSp
                    Else
                        nFaltas = gPARAMS02.FondoAhorroCp
                    End If

                    nDias = eCONCEPTOS.Item("DVIG").Total + eCONCEPTOS.Item("DVAC").Total + eCONCEPTOS.Item("SEPD").Total

                    tResta = eCONCEPTOS.Item("DVAC").Total + eCONCEPTOS.Item("DIASC").Total + eCONCEPTOS.Item("DPEND").Total

                    tFaltas = eCONCEPTOS.Item("DAUS").Total

                    ' The final day count is DVIG + DVAC + DIASC + DPEND − DAUS, plus DIASO on the
                    ' next line, floored at zero.
                    nDias = eCONCEPTOS.Item("DVIG").Total + tResta - tFaltas

                    nDias += eCONCEPTOS.Item("DIASO").Total

                    If nDias <= 0 Then nDias = 0

                    nBase = IIf(mCONCEPTOS.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The ceiling simplifies to base × 1.3 × days (10 × 30 × 0.13 / 30). Example:
                    ' base 200 and 15 days give 3900.
                    nTope = nBase * 10 * 30 * 0.13 / 30 * nDias

                    ' The worker's own amount is daily salary × rate × days. Example: 300 × 0.05 ×
                    ' 15 = 225.
                    nComp = elTRABAJADOR.SueldoDiario * nFaltas * nDias

                    ' Only a shortfall is paid: 3900 − 225 = 3675 goes to both Cap2 and Total.
                    ' When the worker's amount reaches the ceiling, Total is left as it was.
                    If nComp < nTope Then

                        nComp = nTope - nComp
                        eCONCEPTOS.Item("13").Cap2 = nComp
                        eCONCEPTOS.Item("13").Total = nComp

                    End If

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 13A is fully taxable and, unlike 13, not added to PGR1. Cap1 replaces Total only
    ''' when captured.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(
                                                    ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                                ) As Object
        Try
            With mCONCEPTOS
                If .Item("13A").Capturado Then .Item("13A").Total = .Item("13A").Cap1

                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function
    Public Function p_14_COMPENSACION_RENTA_(
                                                    ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                                ) As Object
        Try
            With mCONCEPTOS
                ' Concept 14 ignores Capturado: any nonzero Cap1 overrides Total, and a zero Cap1
                ' keeps the existing Total.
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
    ''' Concept 15 pays double the daily salary per Cap1 unit, then adds Cap2 as a fixed amount.
    ''' Example: Cap1 2, salary 300 and Cap2 50 give 1250. It is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(
                                                    ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                                ) As Object
        Try
            With mCONCEPTOS
                ' Both branches give the same result, because a zero Cap1 also makes the product
                ' zero.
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

                .Item("PGR1").Total += .Item("15").Total

                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 16 is entirely exempt and not added to PGR1. When captured, Cap1 days times the
    ''' daily salary are paid, or Cap2 as a fixed amount if Cap1 is zero. When not captured, the
    ''' existing Total is kept.
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(
                                                    ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                                ) As Object
        Try
            Dim elTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim eCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With eCONCEPTOS
                If .Item("16").Capturado Then
                    If .Item("16").Cap1 <> 0 Then
                        .Item("16").Total = .Item("16").Cap1 * elTRABAJADOR.SueldoDiario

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
    ''' Concept 16A: Cap1 replaces Total when captured, then Cap2 is always added.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(
                                                    ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                                ) As Object
        Try
            With mCONCEPTOS
                If .Item("16A").Capturado Then
                    .Item("16A").Total = .Item("16A").Cap1
                End If

                ' Because Cap2 is added with +=, an uncaptured concept gains Cap2 on top of its
                ' existing Total on every call.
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
    ''' Concept 16B follows the same pattern as 16A: captured Cap1 replaces Total, Cap2 is added,
    ''' and the sum goes to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(
                                                    ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                                ) As Object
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
    ''' Concept 17B uses the same Cap1/Cap2 pattern but is neither added to PGR1 nor given any
    ''' exemption.
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(
                                                    ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                                ) As Object
        Try
            With mCONCEPTOS

                If .Item("17B").Capturado Then .Item("17B").Total = .Item("17B").Cap1

                .Item("17B").Total += .Item("17B").Cap2

                .Item("17B").Exento = 0
                .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 17 is always recomputed, captured or not, as double daily pay per Cap1 day plus
    ''' Cap2. Half of it is exempt, up to a cap that depends on the day count.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(
                                                    ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                                ) As Object
        Try
            With mCONCEPTOS
                Dim SalarioEx As Double
                SalarioEx = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                .Item("17").Total = (.Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("17").Cap2
                .Item("PGR1").Total += .Item("17").Total

                .Item("17").Exento = 0

                ' Fewer than 2 days caps the exemption at 5× the base, and 2 or more days at 10×.
                ' Example: salary 400, 1 day, base 200 gives Total 800, half 400, under 1000, so
                ' 400 is exempt. With salary 1000 and 3 days, Total is 6000, half 3000, over 2000,
                ' so 2000 is exempt.
                If .Item("17").Cap1 < 2 Then
                    If .Item("17").Total / 2 > SalarioEx * 5 Then
                        .Item("17").Exento = SalarioEx * 5
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
                    End If
                Else
                    If .Item("17").Total / 2 > SalarioEx * 10 Then
                        .Item("17").Exento = SalarioEx * 10
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
                    End If
                End If

                ' EX17 is overwritten, not accumulated, so it always holds only this concept's
                ' exemption.
                .Item("EX17").Total = .Item("17").Exento

                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 18 mirrors concept 17's calculation exactly, writing its exemption to EX18.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(
                                                    ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                                ) As Object
        Try
            With mCONCEPTOS
                Dim SalarioEx As Double
                SalarioEx = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                .Item("18").Total = (.Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("18").Cap2
                .Item("PGR1").Total += .Item("18").Total

                .Item("18").Exento = 0
                ' The same 5× / 10× base caps as concept 17 apply, switching at Cap1 = 2 days.
                If .Item("18").Cap1 < 2 Then
                    If .Item("18").Total / 2 > SalarioEx * 5 Then
                        .Item("18").Exento = SalarioEx * 5
                    Else
                        .Item("18").Exento = .Item("18").Total / 2
                    End If
                Else
                    If .Item("18").Total / 2 > SalarioEx * 10 Then
                        .Item("18").Exento = SalarioEx * 10
                    Else
                        .Item("18").Exento = .Item("18").Total / 2
                    End If
                End If

                ' EX18 is assigned rather than added. Its value is among those p_10C reads back
                ' through concept 18's Exento.
                .Item("EX18").Total = .Item("18").Exento

                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 19 is computed when Cap1 or Cap2 is nonzero or the concept is captured. Captured
    ''' with both zero changes nothing. It is not added to PGR1.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(
                                                    ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                                ) As Object
        Dim SalarioZona As Double

        Try
            With mCONCEPTOS

                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado = True Then

                    ' Cap2 takes precedence over Cap1 and skips the exclusion checks below. Pay is
                    ' days × salary × the PrimaDominical factor. Exemption is limited to one
                    ' Exento_UMA-selected base per day. Example: 2 days, salary 500, factor 0.25
                    ' gives 250, under 2 × 200, so all 250 is exempt.
                    If .Item("19").Cap2 <> 0 Then

                        .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                        SalarioZona = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        If .Item("19").Total > SalarioZona * .Item("19").Cap2 Then
                            .Item("EX19").Total = SalarioZona * .Item("19").Cap2

                            .Item("19").Exento = SalarioZona * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ElseIf .Item("19").Cap1 <> 0 Then
                        ' Excluded workers get Capturado reset to False and an early exit, leaving
                        ' Total and EX19 as they were. The parameter strings are searched as
                        ' stored, so an entry matches only if the list itself has a comma on each
                        ' side of it.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then .Item("19").Capturado = False : Exit Function
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then .Item("19").Capturado = False : Exit Function
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then .Item("19").Capturado = False : Exit Function
                        ' A worker whose first or second rest day is "DOMINGO" is excluded the
                        ' same way.
                        If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then .Item("19").Capturado = False : Exit Function

                        ' The Cap1 path uses the same pay formula and the same per-day exemption
                        ' limit as the Cap2 path.
                        .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                        SalarioZona = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        If .Item("19").Total > SalarioZona * .Item("19").Cap1 Then
                            .Item("EX19").Total = SalarioZona * .Item("19").Cap1

                            .Item("19").Exento = SalarioZona * .Item("19").Cap1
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
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 20 pays vacation days at the daily salary and keeps the day count in step with DVAC.
    ''' It is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_20_VACACIONES_(
                                                    ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                                ) As Object
        Try
            Dim elTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim eCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With eCONCEPTOS
                If .Item("20").Capturado Then
                    ' When captured, Cap1 days are paid and copied into DVAC.Cap1; with Cap1 zero,
                    ' Cap2 is taken as a fixed amount.
                    If .Item("20").Cap1 <> 0 Then
                        .Item("20").Total = .Item("20").Cap1 * elTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20").Cap1
                    Else
                        .Item("20").Total = .Item("20").Cap2
                    End If
                Else
                    ' When not captured, the days come from DVAC.Total and are written back to
                    ' Cap1. If DVAC.Total is zero or negative, the existing Total is kept and
                    ' still added to PGR1 below.
                    If .Item("DVAC").Total > 0 Then
                        .Item("20").Total = elTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                        .Item("20").Cap1 = .Item("DVAC").Total
                    End If
                End If

                .Item("PGR1").Total += .Item("20").Total

                .Item("20").Exento = 0
                .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function
#End Region

End Class
