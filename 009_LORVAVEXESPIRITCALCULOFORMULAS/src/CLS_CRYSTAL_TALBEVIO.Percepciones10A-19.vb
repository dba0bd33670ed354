' Computes payroll earning concepts held in the shared concept collection, keyed by codes such as
' "10C" or "19", splitting each amount into exempt and taxed parts. Each p_ method reads captured
' inputs (Capturado, Cap1, Cap2, Cap3) from its entry, sets Total, Exento and Gravado, and adds
' into accumulator entries such as PGR1, EXEN or EXnn, so state carries between calls. p_10C reads
' the Exento already on concepts 10, 17 and 18. Exempt caps are multiples of gPARAMS02.UMA_Diario
' or gPARAMS02.SalarioMinimoDf. Every method shows exceptions in a message box instead of raising
' them.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL.CONSTANTES
Imports LORVAVEX.ESPIRIT.CONSULTA.BD
Imports LORVAVEX.ESPIRIT.CALCULO.B
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_TALBEVIO
    Implements I_FORMULARIO


    ''' <summary>
    ''' Returns a five-element array: 0 is gross (double daily wage times Dias), 1 this call's
    ''' exempt part, 2 the taxed part, 3 the running exempt total including AcumEx; element 4 is
    ''' never written. Dias at zero or below leaves all elements 0. The cap is 5 times the chosen
    ''' base times nExentos. Example: wage 300, Dias 3, base and minimum 100, nExentos 1: cap 500,
    ''' gross 1800, half 900 exceeds 500, so exempt 500 and taxed 1300. On an exception the message
    ''' is shown and Nothing is returned.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

        Dim dTRABAJADOR As CLS_TRABAJADORc
        Dim dExento As Double, dValores(4) As Double
        Try
            dTRABAJADOR = mTRABAJADOR

            If Dias > 0 Then

                dExento = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * nExentos

                dValores(0) = dTRABAJADOR.SueldoDiario * 2 * Dias

                ' At or under the minimum wage the whole gross is exempt and element 2 stays 0;
                ' this compares against SalarioMinimoDf even when ExentoUMA picks the UMA base.
                If dTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then

                    dValores(1) = dValores(0)
                    dValores(3) = dValores(0)

                Else

                    ' Above the minimum, half the gross is exempt up to the cap and the rest is
                    ' taxed.
                    If dValores(0) / 2 <= dExento Then

                        dValores(1) = dValores(0) / 2
                        dValores(2) = dValores(0) / 2
                        dValores(3) = dValores(0) / 2

                    Else

                        dValores(1) = dExento
                        dValores(2) = dValores(0) - dExento
                        dValores(3) = dExento


                    End If

                End If


                ' Applies the cap across calls: AcumEx is exempt already granted, so this call
                ' gets only what is left, floored at 0. Continuing the example with AcumEx 200:
                ' 200 + 500 > 500, so element 1 becomes 300 and element 3 becomes 500. Otherwise
                ' element 3 adds this call's exempt to AcumEx.
                If AcumEx + dValores(3) > dExento Then
                    dValores(1) = dExento - AcumEx
                    If dValores(1) < 0 Then dValores(1) = 0
                    dValores(3) = dExento
                Else
                    dValores(3) = AcumEx + dValores(3)
                End If


            End If

            Return dValores

        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Same split and cross-call cap as SUB_DESCANSO_, except the passed nExentos is replaced by
    ''' Dias rounded up, so the cap grows with the days.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

        Dim dTRABAJADOR As CLS_TRABAJADORc
        Dim dExento As Double, dValores(4) As Double, AUMA As Double
        Try
            dTRABAJADOR = mTRABAJADOR

            If Dias > 0 Then

                AUMA = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' Rounds fractional days up: Dias 2.5 gives 2 plus 1, so 3 and a cap of 15 times
                ' the base; Dias 2 stays 2.
                nExentos = IIf(Dias - Fix(CDec(Dias)) > 0, Fix(CDec(Dias)) + 1, Fix(CDec(Dias)))

                dExento = AUMA * 5 * nExentos

                dValores(0) = dTRABAJADOR.SueldoDiario * 2 * Dias

                If dTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then

                    dValores(1) = dValores(0)
                    dValores(3) = dValores(0)

                Else

                    If dValores(0) / 2 <= dExento Then

                        dValores(1) = dValores(0) / 2
                        dValores(2) = dValores(0) / 2
                        dValores(3) = dValores(0) / 2

                    Else

                        dValores(1) = dExento
                        dValores(2) = dValores(0) - dExento
                        dValores(3) = dExento


                    End If

                End If


                If AcumEx + dValores(3) > dExento Then
                    dValores(1) = dExento - AcumEx
                    If dValores(1) < 0 Then dValores(1) = 0
                    dValores(3) = dExento
                Else
                    dValores(3) = AcumEx + dValores(3)
                End If


            End If

            Return dValores

        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' A captured Cap1 replaces the total; otherwise the Total already in the entry is kept. Either
    ''' way it goes into PGR1 and is fully taxed.
    ''' </summary>
    Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim dCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            dCONCEPTOS = mCONCEPTOS

            If dCONCEPTOS("10A").Capturado Then
                dCONCEPTOS("10A").Total = dCONCEPTOS("10A").Cap1
            End If

            ' PGR1 accumulates with +=, so each concept must be processed once per run or its
            ' amount is counted again.
            dCONCEPTOS("PGR1").Total += dCONCEPTOS("10A").Total

            dCONCEPTOS("10A").Exento = 0
            dCONCEPTOS("10A").Gravado = dCONCEPTOS("10A").Total - dCONCEPTOS("10A").Exento

        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Runs only when captured: Cap1 units are paid at twice one seventh of the daily wage, e.g.
    ''' Cap1 3 with wage 350 gives 3 × 50 × 2 = 300. Exempt is half the total capped at 5 times the
    ''' chosen base, zeroed when concepts 10, 17 and 18 already hold more exempt than that cap; the
    ''' result is added to EX10 and EXEN. Its total is not added to PGR1.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Dim dCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim dTRABAJADOR As CLS_TRABAJADORc, dExento As Double
        Try

            dCONCEPTOS = mCONCEPTOS
            dTRABAJADOR = mTRABAJADOR

            If dCONCEPTOS("10C").Capturado Then

                dCONCEPTOS("10C").Total = dCONCEPTOS("10C").Cap1 * (dTRABAJADOR.SueldoDiario / 7) * 2
                dCONCEPTOS("10C").Exento = 0
                dCONCEPTOS("10C").Gravado = 0

                Dim Aux As Double = 0, UMA As Double

                ' AplicaUma "SI" selects the UMA base; any other value selects the minimum wage.
                UMA = IIf(dCONCEPTOS("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                dExento = UMA * 5

                ' A zero total exits before the split, leaving Exento and Gravado at 0 and adding
                ' nothing to EX10 or EXEN.
                If dCONCEPTOS("10C").Total = 0 Then Exit Function

                ' The wage is compared against the chosen base here; at or below it the whole
                ' total is exempt and the check on other concepts is skipped.
                If dTRABAJADOR.SueldoDiario <= UMA Then
                    dCONCEPTOS("10C").Exento = dCONCEPTOS("10C").Total
                    dCONCEPTOS("10C").Gravado = 0

                Else

                    If dCONCEPTOS("10C").Total / 2 <= dExento Then

                        dCONCEPTOS("10C").Exento = dCONCEPTOS("10C").Total / 2
                        dCONCEPTOS("10C").Gravado = dCONCEPTOS("10C").Total / 2

                    Else

                        dCONCEPTOS("10C").Exento = dExento
                        dCONCEPTOS("10C").Gravado = dCONCEPTOS("10C").Total - dExento


                    End If

                    ' Reads whatever Exento concepts 10, 17 and 18 hold at call time, so they need
                    ' to be computed earlier in the run.
                    Aux = (dCONCEPTOS("10").Exento + dCONCEPTOS("17").Exento + dCONCEPTOS("18").Exento)

                    ' Only a sum strictly over the cap removes this concept's exemption; a sum
                    ' equal to the cap keeps it.
                    If Aux > dExento Then
                        dCONCEPTOS("10C").Exento = 0
                        dCONCEPTOS("10C").Gravado = dCONCEPTOS("10C").Total - dCONCEPTOS("10C").Exento
                    End If

                End If

                dCONCEPTOS("EX10").Total += dCONCEPTOS("10C").Exento
                dCONCEPTOS("EXEN").Total += dCONCEPTOS("10C").Exento


            End If

        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured Cap1 replaces the total; the amount goes into PGR1 and is fully taxed.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            dCONCEPTOS = mCONCEPTOS

            If dCONCEPTOS("12").Capturado Then
                dCONCEPTOS("12").Total = dCONCEPTOS("12").Cap1
            End If

            dCONCEPTOS("PGR1").Total += dCONCEPTOS("12").Total

            dCONCEPTOS("12").Exento = 0
            dCONCEPTOS("12").Gravado = dCONCEPTOS("12").Total - dCONCEPTOS("12").Exento

        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)

        End Try

    End Function
    ''' <summary>
    ''' Computes a 13 percent compensation only for company codes 001 to 005. Captured with nonzero
    ''' Cap1 uses that fixed amount; captured with Cap1 0 and Cap3 1, or not captured, computes it;
    ''' captured with Cap1 0 and any other Cap3 gives 0. The amount is fully taxed and not added to
    ''' PGR1.
    ''' </summary>
    Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                      ByVal mPERIODO As CLS_PERIODO,
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim dTRABAJADOR As CLS_TRABAJADORc
        Dim dCONCEPTOS As CLS_COLLECTION_CONCEPTOS, dNORMAL As Double
        Dim Aux As Double, AuxTope As Double, AuxVac As Double = 0, AuxAus As Double = 0
        Dim booCapturar As Boolean = False

        Try
            With mPERIODO
                dTRABAJADOR = mTRABAJADOR
                dCONCEPTOS = mCONCEPTOS

                'AHORA 1.07
                '13%
                dNORMAL = IIf(dCONCEPTOS("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Aux = .Dias

                Aux = 0

                ' Total starts at 0 for every worker, so other companies and early exits end with
                ' a zero total; for other companies Exento and Gravado are not touched.
                dCONCEPTOS("13").Total = Aux

                'realiza calculo
                If dTRABAJADOR.ClaveCompania.Trim = "001" Or dTRABAJADOR.ClaveCompania.Trim = "002" Or dTRABAJADOR.ClaveCompania.Trim = "003" _
                    Or dTRABAJADOR.ClaveCompania.Trim = "004" Or dTRABAJADOR.ClaveCompania.Trim = "005" Then

                    If mCONCEPTOS("13").Capturado Then

                        If mCONCEPTOS("13").Cap1 <> 0 Then
                            mCONCEPTOS("13").Total = mCONCEPTOS("13").Cap1
                            Aux = mCONCEPTOS("13").Total
                        Else
                            If mCONCEPTOS("13").Cap3 = 1 Then
                                booCapturar = True
                            Else
                                Aux = 0
                                mCONCEPTOS("13").Total = Aux
                            End If

                        End If

                    Else
                        booCapturar = True
                    End If

                    ' The computed path needs a true COMP_EJECUTIVA for this worker in
                    ' gdtDATOsEXTRAS; a missing row or DBNull counts as false and the amount stays
                    ' 0.
                    If booCapturar Then

                        'Compesacion para personal con puesto Totaliz Terminado 04/05/12
                        Dim rowsDATOS() As DataRow, hasCOMP_EJECUTIVA As Boolean = False

                        ' Single quotes in the key are doubled so the DataTable.Select filter
                        ' stays a valid string literal.
                        rowsDATOS = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & dTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                        If rowsDATOS.Length > 0 Then hasCOMP_EJECUTIVA = IIf(Not IsDBNull(rowsDATOS(0)("COMP_EJECUTIVA")), rowsDATOS(0)("COMP_EJECUTIVA"), False)

                        If hasCOMP_EJECUTIVA Then
                            'checar condiciones para no ser sujeto  CABECERAS CV
                            If dTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & dTRABAJADOR.ClaveDepartamento.Trim & ",") > 0 Then Exit Function
                            If dTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & dTRABAJADOR.ClavePuesto.Trim & ",") > 0 Then Exit Function

                            AuxVac = dCONCEPTOS("DVIG").Total + dCONCEPTOS("DVAC").Total + dCONCEPTOS("SEPD").Total

                            AuxVac = dCONCEPTOS("DVAC").Total + dCONCEPTOS("DIASC").Total + dCONCEPTOS("DPEND").Total

                            AuxAus = dCONCEPTOS("DAUS").Total

                            ' Payable days become DVIG plus DVAC, DIASC and DPEND, minus absences
                            ' in DAUS, plus DIASO; a negative result becomes 0.
                            AuxVac = (dCONCEPTOS("DVIG").Total + AuxVac) - AuxAus

                            AuxVac += dCONCEPTOS("DIASO").Total

                            If AuxVac <= 0 Then AuxVac = 0

                            ' The ×30 and /30 cancel, so the cap is 1.3 × base × days. Example:
                            ' base 100 and 15 days give a cap of 1950; wage 500 gives 500 × 0.13 ×
                            ' 15 = 975, under the cap; wage 1200 gives 2340, cut to 1950.
                            AuxTope = dNORMAL * 10 * 30 * 0.13 / 30 * AuxVac

                            Aux = dTRABAJADOR.SueldoDiario * 0.13 * AuxVac
                            If Aux > AuxTope Then Aux = AuxTope

                            ' The computed amount is kept in Cap2 as well as Total.
                            dCONCEPTOS("13").Cap2 = Aux
                            dCONCEPTOS("13").Total = Aux

                        End If

                    End If

                    ' Aux holds the captured, computed or zero amount, so Gravado equals Total on
                    ' every path that reaches here.
                    dCONCEPTOS("13").Exento = 0
                    dCONCEPTOS("13").Gravado = Aux

                End If


            End With

        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured Cap1 replaces the total; the amount goes into PGR1 and is fully taxed.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                      ByVal mPERIODO As CLS_PERIODO,
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            dCONCEPTOS = mCONCEPTOS

            If dCONCEPTOS("13A").Capturado Then
                dCONCEPTOS("13A").Total = dCONCEPTOS("13A").Cap1
            End If

            dCONCEPTOS("PGR1").Total += dCONCEPTOS("13A").Total

            dCONCEPTOS("13A").Exento = 0
            dCONCEPTOS("13A").Gravado = dCONCEPTOS("13A").Total - dCONCEPTOS("13A").Exento

        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Any nonzero Cap1 replaces the total whether or not Capturado is set; a zero Cap1 keeps the
    ''' existing Total. The amount goes into PGR1 and is fully taxed.
    ''' </summary>
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            dCONCEPTOS = mCONCEPTOS

            If dCONCEPTOS("14").Cap1 <> 0 Then
                dCONCEPTOS("14").Total = dCONCEPTOS("14").Cap1
            End If

            dCONCEPTOS("PGR1").Total += dCONCEPTOS("14").Total

            dCONCEPTOS("14").Exento = 0
            dCONCEPTOS("14").Gravado = dCONCEPTOS("14").Total - dCONCEPTOS("14").Exento

        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)

        End Try

    End Function
    ''' <summary>
    ''' Pays Cap1 shifts at double the daily wage plus Cap2 as an extra amount, e.g. Cap1 2, wage
    ''' 400 and Cap2 100 give 1700. Captured with Cap1 0 the shift part is 0 but Cap2 is still
    ''' added. The total goes into PGR1 and is fully taxed.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            dCONCEPTOS = mCONCEPTOS

            If dCONCEPTOS("15").Capturado Then
                If dCONCEPTOS("15").Cap1 <> 0 Then
                    dCONCEPTOS("15").Total = dCONCEPTOS("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                Else
                    dCONCEPTOS("15").Total = 0
                End If
            Else
                dCONCEPTOS("15").Total = dCONCEPTOS("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
            End If

            dCONCEPTOS("15").Total += dCONCEPTOS("15").Cap2

            dCONCEPTOS("PGR1").Total += dCONCEPTOS("15").Total

            dCONCEPTOS("15").Exento = 0
            dCONCEPTOS("15").Gravado = dCONCEPTOS("15").Total - dCONCEPTOS("15").Exento

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' When captured, Cap1 days times the daily wage, or Cap2 as an amount if Cap1 is 0; when not
    ''' captured the existing Total stays. Fully exempt and not added to PGR1.
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dTRABAJADOR As CLS_TRABAJADORc
        Dim dCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            dTRABAJADOR = mTRABAJADOR
            dCONCEPTOS = mCONCEPTOS

            If dCONCEPTOS("16").Capturado Then
                If dCONCEPTOS("16").Cap1 <> 0 Then
                    dCONCEPTOS("16").Total = dCONCEPTOS("16").Cap1 * dTRABAJADOR.SueldoDiario
                Else
                    dCONCEPTOS("16").Total = dCONCEPTOS("16").Cap2
                End If
            End If

            dCONCEPTOS("16").Exento = dCONCEPTOS("16").Total
            dCONCEPTOS("16").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' A captured Cap1 replaces the total and Cap2 is always added on top; the result goes into
    ''' PGR1 and is fully taxed.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                      ByVal mPERIODO As CLS_PERIODO,
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            dCONCEPTOS = mCONCEPTOS

            If dCONCEPTOS("16A").Capturado Then
                dCONCEPTOS("16A").Total = dCONCEPTOS("16A").Cap1
            End If

            dCONCEPTOS("16A").Total += dCONCEPTOS("16A").Cap2

            dCONCEPTOS("PGR1").Total += dCONCEPTOS("16A").Total

            dCONCEPTOS("16A").Exento = 0
            dCONCEPTOS("16A").Gravado = dCONCEPTOS("16A").Total - dCONCEPTOS("16A").Exento

        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Same rule as 16A: captured Cap1 replaces the total, Cap2 is added, then PGR1 and fully
    ''' taxed.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                      ByVal mPERIODO As CLS_PERIODO,
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            dCONCEPTOS = mCONCEPTOS

            If dCONCEPTOS("16B").Capturado Then
                dCONCEPTOS("16B").Total = dCONCEPTOS("16B").Cap1
            End If

            dCONCEPTOS("16B").Total += dCONCEPTOS("16B").Cap2

            dCONCEPTOS("PGR1").Total += dCONCEPTOS("16B").Total

            dCONCEPTOS("16B").Exento = 0
            dCONCEPTOS("16B").Gravado = dCONCEPTOS("16B").Total - dCONCEPTOS("16B").Exento

        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Same rule as 16A for concept 17B: captured Cap1, plus Cap2, into PGR1, fully taxed.
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                      ByVal mPERIODO As CLS_PERIODO,
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            dCONCEPTOS = mCONCEPTOS

            If dCONCEPTOS("17B").Capturado Then
                dCONCEPTOS("17B").Total = dCONCEPTOS("17B").Cap1
            End If

            dCONCEPTOS("17B").Total += dCONCEPTOS("17B").Cap2

            dCONCEPTOS("PGR1").Total += dCONCEPTOS("17B").Total

            dCONCEPTOS("17B").Exento = 0
            dCONCEPTOS("17B").Gravado = dCONCEPTOS("17B").Total - dCONCEPTOS("17B").Exento

        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Total is Cap1 days at double the daily wage plus Cap2, added to PGR1. Exempt is half the
    ''' total, capped at 5 times the base when Cap1 is under 2 and 10 times from 2 up. Example: Cap1
    ''' 1, wage 600, Cap2 0, base 100: total 1200, half 600 over 500, so exempt 500 and taxed 700.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dTRABAJADOR As CLS_TRABAJADORc
        Dim dCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            dTRABAJADOR = mTRABAJADOR
            dCONCEPTOS = mCONCEPTOS

            Dim dUMA As Double = IIf(dCONCEPTOS("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            dCONCEPTOS("17").Total = dCONCEPTOS("17").Cap1 * dTRABAJADOR.SueldoDiario * 2 + dCONCEPTOS("17").Cap2
            dCONCEPTOS("PGR1").Total += dCONCEPTOS("17").Total

            dCONCEPTOS("17").Exento = 0

            ' The threshold is on Cap1 itself, so Cap1 1.5 still uses the 5-times cap.
            If dCONCEPTOS("17").Cap1 < 2 Then
                If dCONCEPTOS("17").Total / 2 > dUMA * 5 Then
                    dCONCEPTOS("17").Exento = dUMA * 5
                Else
                    dCONCEPTOS("17").Exento = dCONCEPTOS("17").Total / 2
                End If
            Else
                If dCONCEPTOS("17").Total / 2 > dUMA * 10 Then
                    dCONCEPTOS("17").Exento = dUMA * 10
                Else
                    dCONCEPTOS("17").Exento = dCONCEPTOS("17").Total / 2
                End If
            End If

            ' EX17 is assigned rather than added, and p_10C later reads this concept's Exento.
            dCONCEPTOS("EX17").Total = dCONCEPTOS("17").Exento

            dCONCEPTOS("17").Gravado = dCONCEPTOS("17").Total - dCONCEPTOS("17").Exento

        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Same rule as concept 17, writing EX18. Example: Cap1 2, wage 600, Cap2 0, base 100: total
    ''' 2400, half 1200 over 1000, so exempt 1000 and taxed 1400.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dTRABAJADOR As CLS_TRABAJADORc
        Dim dCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            dTRABAJADOR = mTRABAJADOR
            dCONCEPTOS = mCONCEPTOS


            Dim dUMA As Double = IIf(dCONCEPTOS("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            dCONCEPTOS("18").Total = dCONCEPTOS("18").Cap1 * dTRABAJADOR.SueldoDiario * 2 + dCONCEPTOS("18").Cap2
            dCONCEPTOS("PGR1").Total += dCONCEPTOS("18").Total

            dCONCEPTOS("18").Exento = 0

            If dCONCEPTOS("18").Cap1 < 2 Then
                If dCONCEPTOS("18").Total / 2 > dUMA * 5 Then
                    dCONCEPTOS("18").Exento = dUMA * 5
                Else
                    dCONCEPTOS("18").Exento = dCONCEPTOS("18").Total / 2
                End If
            Else
                If dCONCEPTOS("18").Total / 2 > dUMA * 10 Then
                    dCONCEPTOS("18").Exento = dUMA * 10
                Else
                    dCONCEPTOS("18").Exento = dCONCEPTOS("18").Total / 2
                End If
            End If

            dCONCEPTOS("EX18").Total = dCONCEPTOS("18").Exento

            dCONCEPTOS("18").Gravado = dCONCEPTOS("18").Total - dCONCEPTOS("18").Exento

        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)


        End Try

    End Function

    ''' <summary>
    ''' Pays days × daily wage × PrimaDominical, running when Cap1 or Cap2 is nonzero or the concept
    ''' is captured. Cap2 days take priority and skip the exclusion checks; Cap1 days apply only
    ''' when the worker's type, department and position are not excluded and neither rest day is
    ''' DOMINGO. Not added to PGR1.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dTRABAJADOR As CLS_TRABAJADORc
        Dim dCONCEPTOS As CLS_COLLECTION_CONCEPTOS, Aux As Double
        Try

            dTRABAJADOR = mTRABAJADOR
            dCONCEPTOS = mCONCEPTOS


            If dCONCEPTOS("19").Cap1 <> 0 Or dCONCEPTOS("19").Cap2 <> 0 Or dCONCEPTOS("19").Capturado Then

                If dCONCEPTOS("19").Cap2 <> 0 Then
                    dCONCEPTOS("19").Total = dCONCEPTOS("19").Cap2 * dTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                    Aux = IIf(dCONCEPTOS("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' Exempt is limited to one base per day. Example: Cap2 2, wage 500,
                    ' PrimaDominical 0.25, base 100: total 250 exceeds 200, so exempt 200 and
                    ' taxed 50. EX19 is assigned, not added.
                    If dCONCEPTOS("19").Total > Aux * dCONCEPTOS("19").Cap2 Then
                        dCONCEPTOS("EX19").Total = Aux * dCONCEPTOS("19").Cap2
                        dCONCEPTOS("19").Exento = Aux * dCONCEPTOS("19").Cap2
                        dCONCEPTOS("19").Gravado = dCONCEPTOS("19").Total - dCONCEPTOS("19").Exento
                    Else
                        dCONCEPTOS("EX19").Total = dCONCEPTOS("19").Total
                        dCONCEPTOS("19").Exento = dCONCEPTOS("19").Total
                        dCONCEPTOS("19").Gravado = dCONCEPTOS("19").Total - dCONCEPTOS("19").Exento

                    End If
                ElseIf dCONCEPTOS("19").Cap1 <> 0 Then

                    ' InStr returns a position and any nonzero value counts as true. These lists
                    ' are not padded or stripped of spaces here, so a key matches only where the
                    ' list itself has a comma on both sides of it.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & dTRABAJADOR.TipoTrabajador.Trim & ",") Then
                        ' An excluded worker gets Capturado cleared and the method exits, leaving
                        ' Total, Exento and EX19 unchanged by this call.
                        dCONCEPTOS("19").Capturado = False
                        Exit Function
                    End If

                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & dTRABAJADOR.ClaveDepartamento.Trim & ",") Then
                        dCONCEPTOS("19").Capturado = False
                        Exit Function
                    End If

                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & dTRABAJADOR.ClavePuesto.Trim & ",") Then
                        dCONCEPTOS("19").Capturado = False
                        Exit Function
                    End If

                    ' A worker whose rest day is Sunday gets no premium on the Cap1 path.
                    If (dTRABAJADOR.Descanso1.Trim = "DOMINGO") Or (dTRABAJADOR.Descanso2.Trim = "DOMINGO") Then
                        dCONCEPTOS("19").Capturado = False
                        Exit Function
                    End If

                    'PARAMETRO DE PRIMA DOMINICAL AGREGADO EL 17/11/2015
                    dCONCEPTOS("19").Total = dCONCEPTOS("19").Cap1 * dTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                    Aux = IIf(dCONCEPTOS("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' Same per-day cap as the Cap2 path, using Cap1 as the day count.
                    If dCONCEPTOS("19").Total > Aux * dCONCEPTOS("19").Cap1 Then
                        dCONCEPTOS("EX19").Total = Aux * dCONCEPTOS("19").Cap1
                        dCONCEPTOS("19").Exento = Aux * dCONCEPTOS("19").Cap1
                        dCONCEPTOS("19").Gravado = dCONCEPTOS("19").Total - dCONCEPTOS("19").Exento
                    Else
                        dCONCEPTOS("EX19").Total = dCONCEPTOS("19").Total
                        dCONCEPTOS("19").Exento = dCONCEPTOS("19").Total
                        dCONCEPTOS("19").Gravado = dCONCEPTOS("19").Total - dCONCEPTOS("19").Exento

                    End If

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)

        End Try

    End Function

End Class
