' Computes payroll perception concepts 10A through 19 on a shared concept collection, where each
' method reads its item's capture fields (Capturado, Cap1, Cap2, Cap3) and writes Total, Exento
' and Gravado. Several methods also add into shared accumulator items such as PGR1, EX10 and EXEN
' with +=, or overwrite EX17, EX18 and EX19. Exempt caps are multiples of a daily parameter chosen
' between gPARAMS02.UMA_Diario and gPARAMS02.SalarioMinimoDf. Call order matters:
' p_10C_HORAS_EXTRAS_FIJAS_ reads the Exento of items 10, 17 and 18, and += accumulators count a
' concept again if its method runs twice in one pass. SUB_DESCANSO_ and SUB_FESTIVO_ return
' five-slot arrays instead of writing to the collection, and every method catches errors into a
' message box, leaving items partly updated.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_SFO_028
    Implements I_FORMULARIO

    ''' <summary>
    ''' Returns {total, slot 1, slot 2, running accumulated amount, 0}, where total is SueldoDiario
    ''' × 2 × Dias and the limit is parameter × 5 × nExentos. Example: parameter 100 and nExentos 1
    ''' give a limit of 500. SueldoDiario 300 and Dias 1 give a total of 600, whose half 300 fits,
    ''' so slots 1, 2 and 3 are each 300. With AcumEx 250, the sum 550 exceeds 500, so slot 1
    ''' becomes 250 and slot 3 becomes 500.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          mPERIODO As CLS_PERIODO,
                          Dias As Double,
                          MontoAnterior As Double,
                          nExentos As Double,
                          AcumEx As Double,
                          ExentoUMA As Boolean) As Double()

        ' All five slots start at zero, so Dias of zero or less returns an all-zero array.
        Dim SUB_DESCANSO = New Double() {0, 0, 0, 0, 0}
        Dim lLIMITE As Double

        Try
            With mTRABAJADOR

                If Dias > 0 Then
                    ' IIf returns Object, so CDbl converts the chosen daily parameter before it is
                    ' multiplied into the cap.
                    lLIMITE = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * nExentos

                    SUB_DESCANSO(0) = .SueldoDiario * 2 * Dias

                    ' This test compares against SalarioMinimoDf whatever ExentoUMA says. At or
                    ' below it, the whole total goes to slots 1 and 3, and slot 2 stays zero.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        SUB_DESCANSO(1) = SUB_DESCANSO(0) ' grav
                        SUB_DESCANSO(3) = SUB_DESCANSO(0) '*** exe acumulado
                    Else
                        ' Half of the total is compared with the limit. If it fits, the total is
                        ' split evenly between slots 1 and 2.
                        If SUB_DESCANSO(0) / 2 <= lLIMITE Then
                            SUB_DESCANSO(1) = SUB_DESCANSO(0) / 2 ' grav
                            SUB_DESCANSO(2) = SUB_DESCANSO(0) / 2 '*** exento
                            SUB_DESCANSO(3) = SUB_DESCANSO(0) / 2
                        Else
                            ' Over the limit, slot 1 takes exactly the limit and slot 2 takes the
                            ' rest. For example, total 1200 with limit 500 gives 500 and 700.
                            SUB_DESCANSO(1) = lLIMITE ' grav
                            SUB_DESCANSO(2) = SUB_DESCANSO(0) - lLIMITE '*** exento
                            SUB_DESCANSO(3) = lLIMITE '*** exe acumulado
                        End If
                    End If


                    ' AcumEx carries what earlier calls already accumulated, and the running sum
                    ' in slot 3 never exceeds the limit. When it would, slot 1 shrinks to the room
                    ' left, floored at zero, while slot 2 keeps its value.
                    If AcumEx + SUB_DESCANSO(3) > lLIMITE Then
                        SUB_DESCANSO(1) = lLIMITE - AcumEx
                        If SUB_DESCANSO(1) < 0 Then SUB_DESCANSO(1) = 0
                        SUB_DESCANSO(3) = lLIMITE
                    Else
                        SUB_DESCANSO(3) = AcumEx + SUB_DESCANSO(3)
                    End If

                End If


            End With
            ' On an exception the Catch shows a message and the function ends without a Return, so
            ' the caller receives Nothing instead of an array.
            Return SUB_DESCANSO

        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Same calculation as SUB_DESCANSO_, except the nExentos argument is ignored and replaced by
    ''' Dias rounded up to a whole number before the limit is computed.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          mPERIODO As CLS_PERIODO,
                          Dias As Double,
                          MontoAnterior As Double,
                          nExentos As Double,
                          AcumEx As Double,
                          ExentoUMA As Boolean) As Double()

        Dim SUB_FESTIVO = New Double() {0, 0, 0, 0, 0}
        Dim lLIMITE As Double, auxExentos As Double

        Try
            With mTRABAJADOR

                If Dias > 0 Then

                    auxExentos = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Any fractional part rounds up. Dias 2.5 becomes 3, so the limit is parameter
                    ' × 15, while Dias 3 stays 3.
                    nExentos = IIf(Dias - Math.Truncate(CDec(Dias)) > 0, Math.Truncate(CDec(Dias)) + 1, Math.Truncate(CDec(Dias)))

                    lLIMITE = auxExentos * 5 * nExentos

                    SUB_FESTIVO(0) = .SueldoDiario * 2 * Dias

                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        SUB_FESTIVO(1) = SUB_FESTIVO(0) ' grav
                        SUB_FESTIVO(3) = SUB_FESTIVO(0) '*** exe acumulado
                    Else
                        If SUB_FESTIVO(0) / 2 <= lLIMITE Then
                            SUB_FESTIVO(1) = SUB_FESTIVO(0) / 2 ' grav
                            SUB_FESTIVO(2) = SUB_FESTIVO(0) / 2 '*** exento
                            SUB_FESTIVO(3) = SUB_FESTIVO(0) / 2
                        Else
                            SUB_FESTIVO(1) = lLIMITE ' grav
                            SUB_FESTIVO(2) = SUB_FESTIVO(0) - lLIMITE '*** exento
                            SUB_FESTIVO(3) = lLIMITE '*** exe acumulado
                        End If
                    End If


                    ' Caps the running accumulated amount at the limit in the same way as
                    ' SUB_DESCANSO_, flooring slot 1 at zero.
                    If AcumEx + SUB_FESTIVO(3) > lLIMITE Then
                        SUB_FESTIVO(1) = lLIMITE - AcumEx
                        If SUB_FESTIVO(1) < 0 Then SUB_FESTIVO(1) = 0
                        SUB_FESTIVO(3) = lLIMITE
                    Else
                        SUB_FESTIVO(3) = AcumEx + SUB_FESTIVO(3)
                    End If

                End If


            End With
            Return SUB_FESTIVO

        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' A captured Cap1 replaces Total, otherwise Total keeps whatever it already held. The amount
    ''' is then added to PGR1 and treated as fully taxable.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      mPERIODO As CLS_PERIODO,
                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      mSALDOS As CLS_SALDOS_COLLECTION,
                                      mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With mCONCEPTOS

                If .Item("10A").Capturado = True Then ' Captura Monto
                    .Item("10A").Total = .Item("10A").Cap1
                End If


                ' PGR1 grows with +=, so calling this method more than once in a pass adds the
                ' same amount again.
                .Item("PGR1").Total += .Item("10A").Total


                .Item("10A").Exento = 0

                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento

            End With



        Catch ex As Exception

            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Runs only when 10C is captured: Total = Cap1 × (SueldoDiario / 7) × 2. Example: SueldoDiario
    ''' 700 and Cap1 3 give 3 × 100 × 2 = 600. With a parameter of 100 the limit is 500, so half of
    ''' the total (300) is exempt and 300 is taxable. The final exempt amount is also added to EX10
    ''' and EXEN.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                        mPERIODO As CLS_PERIODO,
                                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                        mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mTRABAJADOR

                With mCONCEPTOS


                    ' When 10C is not captured, the item and the EX10 and EXEN accumulators are
                    ' left untouched.
                    If .Item("10C").Capturado = True Then
                        .Item("10C").Total = .Item("10C").Cap1 * (mTRABAJADOR.SueldoDiario / 7) * 2

                        .Item("10C").Exento = 0
                        .Item("10C").Gravado = 0

                        Dim exe As Double
                        exe = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)



                        Dim LiMITE As Double = exe * 5

                        ' A zero total skips the split and adds nothing to the accumulators.
                        If .Item("10C").Total <> 0 Then
                            ' Unlike the helpers, this threshold uses the same UMA-or-minimum
                            ' value that the limit is built from.
                            If mTRABAJADOR.SueldoDiario <= exe Then
                                .Item("10C").Exento = .Item("10C").Total
                                .Item("10C").Gravado = 0
                            Else
                                If .Item("10C").Total / 2 <= LiMITE Then
                                    .Item("10C").Exento = .Item("10C").Total / 2
                                    .Item("10C").Gravado = .Item("10C").Total / 2
                                Else
                                    .Item("10C").Exento = LiMITE
                                    .Item("10C").Gravado = .Item("10C").Total - LiMITE
                                End If

                                ' Combines the exempt amounts already stored on items 10, 17 and
                                ' 18, so those items must hold this pass's values before this runs
                                ' to affect the result.
                                Dim TOTALDESCANSOS As Double = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                                If TOTALDESCANSOS > LiMITE Then
                                    ' This branch runs only when the combined amount exceeds the
                                    ' limit, so Max always gives zero here and the whole 10C total
                                    ' becomes taxable.
                                    .Item("10C").Exento = Math.Max(0, LiMITE - TOTALDESCANSOS)
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                End If

                            End If

                            ' Both accumulators use +=, adding this concept's exempt share on top
                            ' of earlier contributions.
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
    ''' Captured Cap1 replaces Total, the amount is added to PGR1, and all of it is taxable.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                mPERIODO As CLS_PERIODO,
                                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS


                If .Item("12").Capturado = True Then ' Captura total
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
    ''' Acts only for the listed ClaveCompania codes, although Total of 13 is zeroed first for every
    ''' worker. A nonzero Cap1 is used as a manual amount. Otherwise the amount is calculated when
    ''' the item is not captured, or when it is captured with Cap3 = 1. The calculation needs a
    ''' gdtDATOsEXTRAS row for the worker with COMP_EJECUTIVA true. The result is fully taxable and
    ''' is not added to PGR1.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                mPERIODO As CLS_PERIODO,
                                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                mSALDOS As CLS_SALDOS_COLLECTION,
                                                mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mPERIODO

                With mTRABAJADOR


                    Dim auxSueldoDiario As Double
                    Dim tot_CREDITOS As Double, tot_AUSENCIAS As Double

                    Dim BASE As Double, COMPENSACION_EJECUTIVA As Double
                    COMPENSACION_EJECUTIVA = 0
                    Dim auxTOTAL13 As Double = 0
                    Dim Tiene_Pago As Boolean = False

                    auxSueldoDiario = IIf(mCONCEPTOS.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    Dim AUXdeveng As Double = mPERIODO.Dias

                    ' COMPENSACION_EJECUTIVA is still zero here, so Total is reset before any
                    ' branch decides the amount.
                    mCONCEPTOS.Item("13").Total() = COMPENSACION_EJECUTIVA

                    If .ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Or .ClaveCompania.Trim = "003" Or .ClaveCompania.Trim = "004" Or .ClaveCompania.Trim = "005" Then

                        If mCONCEPTOS.Item("13").Capturado = True Then
                            If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                                mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                                COMPENSACION_EJECUTIVA = mCONCEPTOS.Item("13").Total
                            ElseIf mCONCEPTOS.Item("13").Cap3 = 1 Then
                                Tiene_Pago = True
                            Else
                                COMPENSACION_EJECUTIVA = 0
                                mCONCEPTOS.Item("13").Total = COMPENSACION_EJECUTIVA
                            End If
                        Else
                            Tiene_Pago = True
                        End If

                        If Tiene_Pago = True Then
                            ' Single quotes in the key are doubled so the DataTable.Select filter
                            ' expression stays well formed.
                            Dim pPAgoDistrinto() As DataRow = MOD_TABLAS.gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                            Dim pP As Boolean = False

                            If pPAgoDistrinto.Length > 0 Then
                                ' Only the first matching row is read, and a DBNull COMP_EJECUTIVA
                                ' counts as False.
                                pP = IIf(IsDBNull(pPAgoDistrinto(0).Item("COMP_EJECUTIVA")) = False, pPAgoDistrinto(0).Item("COMP_EJECUTIVA"), False)
                            End If

                            If pP = True Then

                                ' A nonzero InStr means the trimmed key appears anywhere in the
                                ' parameter string. Exit Try then skips the Exento and Gravado
                                ' assignments below, so they keep their earlier values.
                                If InStr(gPARAMS02.NoPagaFondoDepto, mTRABAJADOR.ClaveDepartamento.Trim) <> 0 Then Exit Try
                                If InStr(gPARAMS02.NoPagaFondoPuesto, mTRABAJADOR.ClavePuesto.Trim) <> 0 Then Exit Try
                                With mCONCEPTOS

                                    BASE = .Item("DVIG").Total() +
                                           .Item("DVAC").Total() +
                                           .Item("SEPD").Total()


                                    tot_CREDITOS = .Item("DVAC").Total() +
                                                   .Item("DIASC").Total() +
                                                   .Item("DPEND").Total()

                                    tot_AUSENCIAS = .Item("DAUS").Total


                                    ' Day base = DVIG + DVAC + DIASC + DPEND − DAUS + DIASO,
                                    ' floored at zero so heavy absences cannot produce a negative
                                    ' amount.
                                    BASE = .Item("DVIG").Total() +
                                           tot_CREDITOS -
                                           tot_AUSENCIAS
                                    BASE += .Item("DIASO").Total()

                                    If BASE <= 0 Then BASE = 0


                                    ' The per-day cap simplifies to parameter × 1.3. With a
                                    ' parameter of 100 and BASE 15 the cap is 1950. SueldoDiario
                                    ' 1200 would give 1200 × 0.13 × 15 = 2340, so 1950 is paid.
                                    auxTOTAL13 = ((auxSueldoDiario * 10 * 30 * 0.13) / 30) * BASE

                                    COMPENSACION_EJECUTIVA = mTRABAJADOR.SueldoDiario * 0.13 * BASE

                                    If COMPENSACION_EJECUTIVA > auxTOTAL13 Then COMPENSACION_EJECUTIVA = auxTOTAL13

                                    ' The calculated amount is stored in Cap2 as well as Total.
                                    .Item("13").Cap2 = COMPENSACION_EJECUTIVA
                                    .Item("13").Total = COMPENSACION_EJECUTIVA

                                End With


                            End If


                        End If


                        ' Runs for every listed company that completes the branch, so when no
                        ' payment is calculated Gravado becomes zero.
                        mCONCEPTOS.Item("13").Exento = 0
                        mCONCEPTOS.Item("13").Gravado = COMPENSACION_EJECUTIVA

                    End If

                End With

            End With


        Catch ex As Exception

            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)

        End Try


    End Function
    ''' <summary>
    ''' Captured Cap1 replaces Total, the amount is added to PGR1, and all of it is taxable.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  mPERIODO As CLS_PERIODO,
                                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS


                If .Item("13A").Capturado = True Then ' Captura Monto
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
    ''' A nonzero Cap1 sets Total whether or not the item is flagged as captured. A zero Cap1 keeps
    ''' the earlier Total, which is still added to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                mPERIODO As CLS_PERIODO,
                                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Both branches give Cap1 × SueldoDiario × 2, which is zero when Cap1 is zero. Cap2 is then
    ''' added as a flat amount. Example: Cap1 1.5 and SueldoDiario 400 give 1200. The total goes to
    ''' PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("15").Capturado = True Then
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
    ''' When captured, Cap1 days × SueldoDiario is used, or Cap2 as an amount when Cap1 is zero.
    ''' Uncaptured items keep their Total. The whole amount is exempt, and it is added to neither
    ''' PGR1 nor EXEN.
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                mPERIODO As CLS_PERIODO,
                                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try

            With mTRABAJADOR

                With mCONCEPTOS

                    If .Item("16").Capturado = True Then

                        If .Item("16").Cap1 <> 0 Then
                            .Item("16").Total = .Item("16").Cap1 * (mTRABAJADOR.SueldoDiario)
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
    ''' Total becomes captured Cap1 plus Cap2 and is fully taxable. This concept is not added to
    ''' PGR1.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                      mPERIODO As CLS_PERIODO,
                                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS


                If .Item("16A").Capturado = True Then ' Captura Monto
                    .Item("16A").Total = .Item("16A").Cap1
                End If


                ' Cap2 is added with += onto Total, so when the item is not captured it stacks on
                ' whatever Total already held.
                .Item("16A").Total += .Item("16A").Cap2

                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento


            End With


        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Total becomes captured Cap1 plus Cap2, which is added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 mPERIODO As CLS_PERIODO,
                                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS


                If .Item("16B").Capturado = True Then ' Captura Monto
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
    ''' Same as 16B: captured Cap1 plus Cap2 goes to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("17B").Capturado = True Then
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
    ''' Total = Cap1 × SueldoDiario × 2 + Cap2 is recomputed on every call regardless of Capturado.
    ''' Half of the total is exempt, capped at parameter × 5 when Cap1 is under 2 and at parameter ×
    ''' 10 otherwise. Example: parameter 100, Cap1 3 and SueldoDiario 300 give 1800, and half of it
    ''' (900) stays under 1000, so 900 is exempt.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR

                With mCONCEPTOS

                    Dim exe As Double
                    exe = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    .Item("17").Total = (.Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("17").Cap2
                    .Item("PGR1").Total += .Item("17").Total

                    .Item("17").Exento = 0
                    If .Item("17").Cap1 < 2 Then
                        If .Item("17").Total / 2 > exe * 5 Then
                            .Item("17").Exento = exe * 5
                        Else
                            .Item("17").Exento = .Item("17").Total / 2

                        End If

                    Else
                        If .Item("17").Total / 2 > exe * 10 Then
                            .Item("17").Exento = exe * 10
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If

                    End If

                    ' EX17 is overwritten rather than accumulated, and p_10C_HORAS_EXTRAS_FIJAS_
                    ' later reads Exento of 17.
                    .Item("EX17").Total = .Item("17").Exento
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Same rule as p_17_FESTIVOTRABAJADO_ for item 18. For example, Cap1 1, SueldoDiario 1200 and
    ''' a parameter of 100 give a total of 2400, whose half of 1200 is capped to 500 exempt, leaving
    ''' 1900 taxable.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR

                With mCONCEPTOS

                    Dim exe As Double
                    exe = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    .Item("18").Total = (.Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("18").Cap2
                    .Item("PGR1").Total += .Item("18").Total

                    .Item("18").Exento = 0
                    If .Item("18").Cap1 < 2 Then
                        If .Item("18").Total / 2 > exe * 5 Then
                            .Item("18").Exento = exe * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    Else
                        If .Item("18").Total / 2 > exe * 10 Then
                            .Item("18").Exento = exe * 10
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    End If

                    ' EX18 is overwritten, and p_10C_HORAS_EXTRAS_FIJAS_ reads Exento of 18.
                    .Item("EX18").Total = .Item("18").Exento

                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento


                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Cap2 days take precedence over Cap1 days. Total = days × SueldoDiario × PrimaDominical, and
    ''' the exempt amount is capped at parameter × days, with Exento_UMA choosing the parameter.
    ''' Example: SueldoDiario 400, PrimaDominical 0.25 and 2 days give 200. With a parameter of 100
    ''' the cap is 200, so all of it is exempt. The amount is not added to PGR1.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR

                With mCONCEPTOS

                    Dim exe As Double

                    ' If the item is captured but both counts are zero, neither branch below runs
                    ' and nothing changes.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                        If .Item("19").Cap2 <> 0 Then

                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                            exe = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > exe * .Item("19").Cap2 Then
                                .Item("EX19").Total = exe * .Item("19").Cap2
                                .Item("19").Exento = exe * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If

                        ElseIf .Item("19").Cap1 <> 0 Then

                            ' These lists match only when the trimmed key sits between commas in
                            ' the parameter string. A match clears Capturado and exits, leaving
                            ' Total, Exento and EX19 as they were.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then .Item("19").Capturado = False : Exit Try
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then .Item("19").Capturado = False : Exit Try
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then .Item("19").Capturado = False : Exit Try

                            ' Workers with Sunday as either rest day get no premium on the Cap1
                            ' path, and Capturado is cleared the same way.
                            If (mTRABAJADOR.Descanso1.Trim = "DOMINGO") Or (mTRABAJADOR.Descanso2.Trim = "DOMINGO") Then .Item("19").Capturado = False : Exit Try

                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                            exe = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > exe * .Item("19").Cap1 Then
                                .Item("EX19").Total = exe * .Item("19").Cap1
                                .Item("19").Exento = exe * .Item("19").Cap1
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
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
