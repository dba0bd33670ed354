' Perception concepts 10A through 19 are calculated for one worker by reading capture fields
' (Capturado, Cap1, Cap2, Cap3) from the keyed concepts collection and writing each concept's
' Total, Exento and Gravado back into it. Exempt limits come from gPARAMS02, using UMA_Diario or
' SalarioMinimoDf per concept, usually as multiples of that daily base. Several methods also
' update shared totals in the same collection: PGR1, EX10 and EXEN grow with +=, while EX17, EX18
' and EX19 are overwritten. p_10C reads the exempt amounts of concepts 10, 17 and 18, so it sees
' whatever those hold when it runs. Every method catches its own exceptions, shows them in a
' message box and returns normally.
#Region "Imports"

Imports System.Data.OleDb

Imports LORVAVEX.ESPIRIT.SERVICIOS

#End Region ' "Imports"

Partial Public Class CLS_CRYSTAL_LORRITOR
    Implements I_FORMULARIO


#Region "NOMINA"

#Region "SUB RUTINAS"

    ''' <summary>
    ''' Splits the pay for Dias worked rest days, paid at double the daily wage, into exempt and
    ''' taxed parts. The exemption is capped at five daily bases per exempt day and shared with
    ''' AcumEx, the exemption already used by other concepts. The result is a five-slot array: 0
    ''' total, 1 exempt, 2 taxed, 3 running exempt total for the caller. When Dias is zero or
    ''' negative every slot stays 0.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim Descanso As Double() = New Double(4) {}

            With mTRABAJADOR

                If Dias > 0 Then

                    ' IIf returns Object, so CDbl converts the chosen base. Example: base 100,
                    ' nExentos 2 gives a cap of 100 * 5 * 2 = 1000.
                    Dim TopeExento As Double = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * nExentos

                    Descanso(0) = .SueldoDiario * 2 * Dias

                    ' This test always uses SalarioMinimoDf, even when ExentoUMA selects
                    ' UMA_Diario for the cap. A worker at or below it has the whole amount exempt,
                    ' and slot 2 stays 0.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        Descanso(1) = Descanso(0)     'EXENTO    
                        Descanso(3) = Descanso(0)     'CALCULO
                    Else
                        ' Above the minimum, half the amount is exempt, limited by the cap.
                        ' Example: wage 300, Dias 2, cap 500 gives a total of 1200 and a half of
                        ' 600, which exceeds 500, so 500 is exempt and 700 taxed.
                        If Descanso(0) / 2 <= TopeExento Then
                            Descanso(1) = Descanso(0) / 2     'EXENTO    
                            Descanso(2) = Descanso(0) / 2     'GRAVADO    
                            Descanso(3) = Descanso(0) / 2     'CALCULO
                        Else
                            Descanso(1) = TopeExento
                            Descanso(2) = Descanso(0) - TopeExento
                            Descanso(3) = TopeExento
                        End If
                    End If

                    ' Holds combined exemption with earlier concepts to the cap. Example: AcumEx
                    ' 300 plus 500 is over 500, so exempt becomes 500 - 300 = 200 and slot 3
                    ' becomes 500. Exempt is floored at 0 when AcumEx already exceeds the cap.
                    If AcumEx + Descanso(3) > TopeExento Then
                        Descanso(1) = TopeExento - AcumEx
                        If Descanso(1) < 0 Then Descanso(1) = 0
                        Descanso(3) = TopeExento
                    Else
                        Descanso(3) = AcumEx + Descanso(3)
                    End If

                End If

            End With

            Return Descanso

        Catch ex As Exception
            ' After an error the array is never returned, so the caller receives Nothing.
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same exempt/taxed split as SUB_DESCANSO_, for worked holidays. The difference is that the
    ''' nExentos argument is ignored and recomputed from Dias.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim Descanso As Double() = New Double(4) {}

            With mTRABAJADOR

                If Dias > 0 Then

                    Dim SalMin As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' Rounds Dias up to whole days through Decimal.Truncate. For example, 2.5
                    ' gives 3 and 2 stays 2, so a part day earns a full day's cap.
                    nExentos = IIf(Dias - (System.Decimal.Truncate(Dias)) > 0, System.Decimal.Truncate(Dias) + 1, System.Decimal.Truncate(Dias))

                    Dim TopeExento As Double = SalMin * 5 * nExentos


                    Descanso(0) = .SueldoDiario * 2 * Dias

                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        Descanso(1) = Descanso(0)     'EXENTO    
                        Descanso(3) = Descanso(0)     'CALCULO
                    Else
                        If Descanso(0) / 2 <= TopeExento Then
                            Descanso(1) = Descanso(0) / 2     'EXENTO    
                            Descanso(2) = Descanso(0) / 2     'GRAVADO    
                            Descanso(3) = Descanso(0) / 2     'CALCULO
                        Else
                            Descanso(1) = TopeExento
                            Descanso(2) = Descanso(0) - TopeExento
                            Descanso(3) = TopeExento
                        End If
                    End If

                    If AcumEx + Descanso(3) > TopeExento Then
                        Descanso(1) = TopeExento - AcumEx
                        If Descanso(1) < 0 Then Descanso(1) = 0
                        Descanso(3) = TopeExento
                    Else
                        Descanso(3) = AcumEx + Descanso(3)
                    End If

                End If

            End With

            Return Descanso

        Catch ex As Exception
            ' As in SUB_DESCANSO_, a failure yields Nothing instead of an array.
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try

    End Function

#End Region 'SUB RUTINAS

    ''' <summary>
    ''' Fully taxed concept. The amount comes from Cap1 when captured; otherwise Total keeps
    ''' whatever value it already had.
    ''' </summary>
    Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS

                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If

                ' += means that running this twice for the same worker counts the amount twice in
                ' PGR1.
                .Item("PGR1").Total += .Item("10A").Total

                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only a captured 10C is calculated; otherwise all its fields stay untouched. It is the only
    ''' Overridable method here, and it does not add to PGR1.
    ''' </summary>
    Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mTRABAJADOR

                With mCONCEPTOS

                    If .Item("10C").Capturado Then
                        ' Cap1 is multiplied by a seventh of the daily wage, doubled. Example:
                        ' Cap1 3 with a daily wage of 700 gives 3 * 100 * 2 = 600.
                        .Item("10C").Total = .Item("10C").Cap1 * (mTRABAJADOR.SueldoDiario / 7) * 2
                        .Item("10C").Exento = 0
                        .Item("10C").Gravado = 0

                        Dim SalMin As Double = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' The cap here is a single five-base amount, not multiplied by a day count
                        ' as in the helpers.
                        Dim TopeExento As Double = SalMin * 5

                        If .Item("10C").Total <> 0 Then
                            ' Unlike the helpers, the full-exemption test compares against the
                            ' selected base (UMA or minimum). This branch also skips the
                            ' shared-cap check below.
                            If mTRABAJADOR.SueldoDiario <= SalMin Then
                                .Item("10C").Exento = .Item("10C").Total
                                .Item("10C").Gravado = 0
                            Else
                                If .Item("10C").Total / 2 <= TopeExento Then
                                    .Item("10C").Exento = .Item("10C").Total / 2
                                    .Item("10C").Gravado = .Item("10C").Total / 2
                                Else
                                    .Item("10C").Exento = TopeExento
                                    .Item("10C").Gravado = .Item("10C").Total - TopeExento
                                End If

                                ' Exemptions already written for 10, 17 and 18 share the same cap.
                                ' Example: cap 500, accumulated 400 and 10C exempt 250 give 650
                                ' over 500, so 10C's exempt drops to 100 and its taxed part
                                ' absorbs the rest.
                                Dim AcumExento As Double = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento

                                If AcumExento + .Item("10C").Exento > TopeExento Then
                                    .Item("10C").Exento = TopeExento - AcumExento
                                    If .Item("10C").Exento < 0 Then .Item("10C").Exento = 0
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                End If
                            End If

                            ' Both running exempt totals grow only when Total is nonzero. A zero
                            ' Total leaves Exento and Gravado at 0.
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

    ''' <summary>
    ''' Fully taxed, same pattern as 10A: Cap1 when captured, otherwise the existing Total; added to
    ''' PGR1.
    ''' </summary>
    Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Only company keys 001 to 005 are paid. A typed Cap1 is used as the amount as is; otherwise
    ''' the amount is computed from the period's day counters when the worker is flagged in
    ''' gdtDATOsEXTRAS. It does not add to PGR1.
    ''' </summary>
    Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim SalMin As Double = IIf(.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim NumDias As Double = mPERIODO.Dias
                        Dim DiasNoVigentes As Double
                        Dim vigentes As Double
                        Dim Deduccion As Double
                        Dim Dias As Double
                        Dim compensacion As Double = 0
                        Dim compefectiva As Double
                        Dim Falta As Double = 0
                        Dim valida As Boolean = False

                        Dias = 0
                        ' Total is zeroed before any branch, so other companies and early exits
                        ' end with 0. For those companies Exento and Gravado keep their earlier
                        ' values.
                        .Item("13").Total = Dias

                        If mTRABAJADOR.ClaveCompania.Trim = "001" Or
                            mTRABAJADOR.ClaveCompania.Trim = "002" Or
                            mTRABAJADOR.ClaveCompania.Trim = "003" Or
                            mTRABAJADOR.ClaveCompania.Trim = "004" Or
                            mTRABAJADOR.ClaveCompania.Trim = "005" Then

                            ' Captured with Cap1 0 computes only when Cap3 is 1. Not captured
                            ' always computes. Despite its name, Dias holds money, not a day
                            ' count.
                            If mCONCEPTOS.Item("13").Capturado Then
                                If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                                    Dias = mCONCEPTOS.Item("13").Total
                                Else
                                    If mCONCEPTOS.Item("13").Cap3 = 1 Then
                                        valida = True
                                    Else
                                        Dias = 0
                                        mCONCEPTOS.Item("13").Total = Dias
                                    End If
                                End If
                            Else
                                valida = True
                            End If


                            If valida Then
                                'REVISO SI TIENE LA BANDERA ACTIVA
                                Dim rowsPUES() As System.Data.DataRow
                                ' Doubling single quotes keeps a worker key containing ' valid
                                ' inside the DataTable.Select filter string.
                                rowsPUES = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")

                                Dim valor As Boolean = False

                                If rowsPUES.Length > 0 Then
                                    ' Only the first matching row is read, and a DBNull flag
                                    ' counts as False.
                                    valor = IIf(IsDBNull(rowsPUES(0).Item("COMP_EJECUTIVA")) = False, rowsPUES(0).Item("COMP_EJECUTIVA"), False)
                                End If

                                If valor Then

                                    Dim ValidaDeptoPuesto As String = mTRABAJADOR.ClaveDepartamento.Trim
                                    ' The key is matched as a whole entry of the comma-separated
                                    ' list, as in p_19_; an empty key matches none. An exit here
                                    ' leaves Total at the 0 set above and does not touch Exento or
                                    ' Gravado.
                                    If ValidaDeptoPuesto <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & ValidaDeptoPuesto & ",") <> 0 Then GoTo S_SALIR
                                    ValidaDeptoPuesto = mTRABAJADOR.ClavePuesto.Trim
                                    If ValidaDeptoPuesto <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & ValidaDeptoPuesto & ",") <> 0 Then GoTo S_SALIR

                                    compefectiva = (.Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total)
                                    ' Effective days are DVIG + DVAC + DIASC + DPEND - DAUS +
                                    ' DIASO, floored at zero. The compefectiva value assigned just
                                    ' above is overwritten.
                                    compensacion = +.Item("DVAC").Total + .Item("DIASC").Total + .Item("DPEND").Total
                                    Falta = .Item("DAUS").Total
                                    compefectiva = .Item("DVIG").Total + compensacion - Falta
                                    compefectiva = compefectiva + .Item("DIASO").Total

                                    If compefectiva <= 0 Then compefectiva = 0

                                    ' The cap reduces to SalMin * 1.3 per effective day. Example:
                                    ' SalMin 100, wage 2000, 15 days gives a cap of 1950 against
                                    ' 2000 * 0.13 * 15 = 3900, so 1950 is paid.
                                    Deduccion = SalMin * 10 * 30 * 0.13 / 30 * compefectiva
                                    Dias = mTRABAJADOR.SueldoDiario * 0.13 * compefectiva
                                    If Dias > Deduccion Then Dias = Deduccion

                                    ' The computed amount is also kept in Cap2, alongside Total.
                                    mCONCEPTOS.Item("13").Cap2 = Dias
                                    .Item("13").Total = Dias


                                End If
                            End If

                            ' For the listed companies, the whole amount, typed or computed, is
                            ' taxed.
                            .Item("13").Exento = 0

                            .Item("13").Gravado = Dias

                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
S_SALIR:
    End Function

    ''' <summary>
    ''' Fully taxed, Cap1 when captured, and added to PGR1. It is the same pattern as 10A and 12.
    ''' </summary>
    Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                ' Unlike its siblings, this ignores Capturado: any nonzero Cap1 replaces Total,
                ' and zero keeps the previous Total.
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
    ''' Cap1 counts double shifts, each paid at twice the daily wage. Example: Cap1 2, wage 300
    ''' gives 1200. Both branches apply this same formula.
    ''' </summary>
    Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    'CALCULO DE OBJETO
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If

                ' Cap2 is added as a direct amount on top of the shift pay before PGR1 and the
                ' taxed part take the sum.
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
    ''' Captured Cap1 is a day count at the daily wage; with Cap1 0 the amount is Cap2. Nothing is
    ''' added to PGR1.
    ''' </summary>
    Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

                    ' The whole amount is exempt, with no cap.
                    .Item("16").Exento = .Item("16").Total
                    .Item("16").Gravado = 0

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Cap1 when captured plus Cap2 always, fully taxed, and added to PGR1.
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

            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Same pattern as 16A: captured Cap1 plus Cap2, fully taxed, added to PGR1.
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
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Same pattern as 16A: captured Cap1 plus Cap2, fully taxed, added to PGR1.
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
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Runs whether or not 17 is captured, so Total is rebuilt each call from Cap1 days at double
    ''' wage plus the Cap2 amount.
    ''' </summary>
    Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    Dim SalMin As Double = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2
                    .Item("PGR1").Total += .Item("17").Total

                    .Item("17").Exento = 0
                    ' Half the total is exempt, capped at five bases below two days and ten bases
                    ' from two days up. Example: base 100, wage 600, Cap1 1 gives a total of 1200
                    ' and a half of 600, capped to 500.
                    If .Item("17").Cap1 < 2 Then
                        If .Item("17").Total / 2 > SalMin * 5 Then
                            .Item("17").Exento = SalMin * 5
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    Else
                        If .Item("17").Total / 2 > SalMin * 10 Then
                            .Item("17").Exento = SalMin * 10
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    End If

                    ' EX17 is overwritten rather than accumulated, so it reflects only this call.
                    .Item("EX17").Total = .Item("17").Exento
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same calculation as p_17_FESTIVOTRABAJADO_ for concept 18: double wage per day plus Cap2,
    ''' half exempt under a five or ten base cap.
    ''' </summary>
    Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    Dim SalMin As Double = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("18").Cap2

                    .Item("PGR1").Total += .Item("18").Total
                    .Item("18").Exento = 0
                    If .Item("18").Cap1 < 2 Then
                        If .Item("18").Total / 2 > SalMin * 5 Then
                            .Item("18").Exento = SalMin * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    Else
                        If .Item("18").Total / 2 > SalMin * 10 Then
                            .Item("18").Exento = SalMin * 10
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    End If

                    ' EX18 is overwritten, not accumulated.
                    .Item("EX18").Total = .Item("18").Exento
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sunday premium. Cap2 takes priority and skips every exclusion check. Cap1 applies only when
    ''' the worker is not excluded and Sunday is not a rest day. No amount is added to PGR1.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' With nothing captured or typed, the concept is left exactly as it was.
                    If .Item("19").Cap1 = 0 And .Item("19").Cap2 = 0 And Not (.Item("19").Capturado) Then
                        Exit Function
                    End If

                    If .Item("19").Cap2 <> 0 Then

                        .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                        Dim SalMin As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        ' Exemption is one base per Sunday. Example: Cap2 2, base 100, total 250
                        ' gives 200 exempt and 50 taxed. A total equal to the cap is fully exempt.
                        If .Item("19").Total > SalMin * .Item("19").Cap2 Then
                            .Item("EX19").Total = SalMin * .Item("19").Cap2
                            .Item("19").Exento = SalMin * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ElseIf .Item("19").Cap1 <> 0 Then

                        ' InStr returns a position used as a Boolean, so any match is true. The
                        ' key must appear in the stored list with a comma on both sides. Exclusion
                        ' clears Capturado and leaves Total untouched.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then .Item("19").Capturado = False : GoTo S_SALIR

                        Dim ValidaDeptoPuesto As String = mTRABAJADOR.ClaveDepartamento.Trim
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & ValidaDeptoPuesto & ",") Then .Item("19").Capturado = False : GoTo S_SALIR

                        ValidaDeptoPuesto = mTRABAJADOR.ClavePuesto.Trim
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & ValidaDeptoPuesto & ",") Then .Item("19").Capturado = False : GoTo S_SALIR

                        ' A worker whose rest day is Sunday earns no premium through Cap1, and
                        ' Capturado is cleared as with the lists.
                        If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                            .Item("19").Capturado = False
                            GoTo S_SALIR
                        End If
                        ' Example: Cap1 2, wage 400, premium factor 0.25 gives 200. With a base of
                        ' 100 the cap is 200, so all of it is exempt.
                        .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                        Dim SalMin As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        If .Item("19").Total > SalMin * .Item("19").Cap1 Then
                            .Item("EX19").Total = SalMin * .Item("19").Cap1
                            .Item("19").Exento = SalMin * .Item("19").Cap1
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If


                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try

S_SALIR:
    End Function
#End Region


End Class
