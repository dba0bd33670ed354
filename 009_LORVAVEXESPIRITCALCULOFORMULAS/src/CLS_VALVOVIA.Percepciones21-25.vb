' Computes pay concepts 21 through 25 for one worker and one period by reading and writing entries
' of a concept collection looked up by key. Each concept has a plain-key function and an "R"-key
' function. The R functions write only their own R entry. The plain ones also add into the shared
' PGR1 entry, and the concept 21 ones also set EX21 and add into EXEN. Concept 21 has three
' variants: proportional to concepts 20 and 20A, paid on the hire anniversary, or taken from
' captured values. Each variant caps Exento at 15 times MOD_FUNCIONES.GetSalarioMinimo_, less what
' EX21 has already accumulated in the year when an annual collection is passed. No function
' returns a value, and each catches its own exceptions and reports them in a MessageBox, so writes
' made before a failure stay in the collection.
Imports MinetraLogic.v5._2._5._2
Imports System.Windows.Forms

Partial Public Class CLS_VALVOVIA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Entry point for 21R. If 21R is marked Capturado, Total is Cap1 days × SueldoDiario × f_pvaca
    ''' percent, for example 6 × 300 × 25/100 = 450, and no Exento/Gravado split is made here.
    ''' Otherwise the R calculator named by gPARAMS02.TipoPrimaVacacional does the whole job,
    ''' including the split.
    ''' </summary>
    Function p_21_R_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
        , ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES

                            If mCONCEPTOS("21R").Capturado Then

                                mCONCEPTOS("21R").Total = mCONCEPTOS("21R").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)


                            Else

                                ' "P" selects the proportional calculator, "A" the anniversary one
                                ' and "C" the captured one. Any other value leaves 21R exactly as
                                ' it was.
                                If gPARAMS02.TipoPrimaVacacional = "P" Then

                                    p_21_R_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                                ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then

                                    p_21_R_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)


                                ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then


                                    p_21_R_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                                End If
                            End If
                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            ' Each R calculator catches and reports its own exceptions, so this handler mainly
            ' sees failures raised by this method's own lines.
            MessageBox.Show("p_21_R_PRIMA_VACACIONAL_: " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Plain-key proportional calculator for concept 21. It first sets 21.Total, then splits it
    ''' into Exento and Gravado under the yearly cap. It records the exempt part in EX21, adds any
    ''' taxable excess into PGR1 and finally adds EX21 into EXEN. Concepts 20 and 20A must already
    ''' hold their totals for the current period.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
           , ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES


                            ' The cap is 15 times the value returned for this worker and period.
                            ' For example, a value of 200 gives a cap of 3000.
                            Dim mEX15vsm As Double = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                            Dim mEXEN As Double
                            Dim mCT As CLS_CONCEPTO

                            ' For captured entries, the first non-zero input wins. Cap1 is a
                            ' number of days, Cap2 a fixed amount and Cap3 a percentage of
                            ' concepts 20 + 20A. If all three are zero, Total is 0.
                            If mCONCEPTOS("21").Capturado Then

                                If mCONCEPTOS("21").Cap1 <> 0 Then

                                    mCONCEPTOS("21").Total = mCONCEPTOS("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)

                                ElseIf mCONCEPTOS("21").Cap2 <> 0 Then

                                    mCONCEPTOS("21").Total = mCONCEPTOS("21").Cap2

                                ElseIf mCONCEPTOS("21").Cap3 <> 0 Then

                                    ' Example: if 20 totals 3000, 20A totals 1000 and Cap3 is 30,
                                    ' then Total = 4000 × 0.30 = 1200.
                                    mCONCEPTOS("21").Total = (mCONCEPTOS("20").Total + mCONCEPTOS("20A").Total) * (mCONCEPTOS("21").Cap3 / 100)
                                Else
                                    mCONCEPTOS("21").Total = 0
                                End If

                            Else

                                ' Without capture, the amount is the worker's f_pvaca percent of
                                ' concepts 20 + 20A. For example, (3000 + 1000) × 25/100 = 1000.
                                ' The result is only as current as those two totals when this
                                ' runs.
                                mCONCEPTOS("21").Total = (mCONCEPTOS("20").Total + mCONCEPTOS("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                                ' Cap1 is overwritten with the combined Cap1 of 20 and 20A, so the
                                ' entry keeps the base days used.
                                mCONCEPTOS("21").Cap1 = mCONCEPTOS("20").Cap1 + mCONCEPTOS("20A").Cap1

                            End If

                            ' With an annual collection, the cap still available is the full cap
                            ' minus what EX21 has accumulated in the year. Without one, the full
                            ' cap applies to this period alone.
                            If Not mCONCEPTOSANUALES Is Nothing Then

                                mCT = mCONCEPTOSANUALES("EX21")

                                ' In the year's starting period, the whole cap is available and
                                ' the accumulated amount is not read.
                                If mPERIODO.IsAnioInicio Then
                                    mEXEN = mEX15vsm
                                Else
                                    ' When the cap and the accumulated amount print as the same
                                    ' text, the available exemption is set to 0 directly. This
                                    ' gives the same result the subtraction would give for equal
                                    ' values.
                                    If (mEX15vsm.ToString = mCT.AcumuladoAnual.ToString) Then
                                        mEXEN = 0
                                    Else
                                        mEXEN = mEX15vsm - mCT.AcumuladoAnual
                                    End If

                                End If

                                ' Accumulations above the cap would make the remainder negative,
                                ' so it is floored at 0.
                                If mEXEN < 0 Then mEXEN = 0

                                ' If the remaining cap exceeds Total, the whole payment is exempt,
                                ' Gravado becomes 0 and PGR1 is not touched.
                                If mEXEN > mCONCEPTOS("21").Total Then
                                    mCONCEPTOS("EX21").Total = mCONCEPTOS("21").Total
                                    mCONCEPTOS("21").Exento = mCONCEPTOS("21").Total
                                    mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                                ElseIf mEXEN > 0 Then
                                    ' Example: cap 3000, accumulated 2500, Total 1000. mEXEN is
                                    ' 500, so EX21 and Exento are 500, PGR1 grows by 500 and
                                    ' Gravado is 500.
                                    mCONCEPTOS("EX21").Total = mEXEN
                                    mCONCEPTOS("PGR1").Total += mCONCEPTOS("21").Total - mEXEN
                                    mCONCEPTOS("21").Exento = mEXEN
                                    mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                                Else
                                    ' When no cap remains, EX21 and Exento are set to 0.01 while
                                    ' Gravado keeps the full Total, and PGR1 is not increased in
                                    ' this branch.
                                    mCONCEPTOS("EX21").Total = 0.01
                                    mCONCEPTOS("21").Exento = 0.01
                                    mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total
                                End If

                            Else

                                ' With no annual data, only an amount above the full cap is
                                ' taxable. For example, cap 3000 and Total 4000 give Exento 3000,
                                ' Gravado 1000 and add 1000 to PGR1. A zero or negative Total
                                ' falls to the else branch and is treated as fully exempt.
                                If mEX15vsm < mCONCEPTOS("21").Total And mCONCEPTOS("21").Total > 0 Then
                                    mCONCEPTOS("EX21").Total = mEX15vsm
                                    mCONCEPTOS("PGR1").Total += mCONCEPTOS("21").Total - mEX15vsm
                                    mCONCEPTOS("21").Exento = mEX15vsm
                                    mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                                Else
                                    mCONCEPTOS("EX21").Total = mCONCEPTOS("21").Total
                                    mCONCEPTOS("21").Exento = mCONCEPTOS("21").Total
                                    mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                                End If
                            End If

                            ' This is an accumulation, so a second call for the same calculation
                            ' adds EX21 into EXEN a second time.
                            mCONCEPTOS("EXEN").Total += mCONCEPTOS("EX21").Total

                        End With
                    End With
                End With
            End With

          Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' R-key proportional calculator. It fills 21R the same way the plain version fills 21, using
    ''' 20R and 20AR as the base. It only sets 21R's Total, Cap1, Exento and Gravado and leaves
    ''' EX21, PGR1 and EXEN alone. The remaining cap is still read from the annual EX21 entry.
    ''' </summary>
    Function p_21_R_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
          , ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES


                            Dim mEX15vsm As Double = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                            Dim mEXEN As Double
                            Dim mCT As CLS_CONCEPTO

                            ' The captured inputs have the same priority as in the plain version:
                            ' Cap1 days, then the fixed amount in Cap2, then the Cap3 percent of
                            ' 20R + 20AR, otherwise 0.
                            If mCONCEPTOS("21R").Capturado Then

                                If mCONCEPTOS("21R").Cap1 <> 0 Then

                                    mCONCEPTOS("21R").Total = mCONCEPTOS("21R").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)

                                ElseIf mCONCEPTOS("21R").Cap2 <> 0 Then

                                    mCONCEPTOS("21R").Total = mCONCEPTOS("21R").Cap2

                                ElseIf mCONCEPTOS("21R").Cap3 <> 0 Then

                                    mCONCEPTOS("21R").Total = (mCONCEPTOS("20R").Total + mCONCEPTOS("20AR").Total) * (mCONCEPTOS("21R").Cap3 / 100)
                                Else
                                    mCONCEPTOS("21R").Total = 0
                                End If

                            Else

                                ' Example: 20R = 2000 and 20AR = 400 with f_pvaca 25 give Total =
                                ' 600. Cap1 then records the summed days of 20R and 20AR.
                                mCONCEPTOS("21R").Total = (mCONCEPTOS("20R").Total + mCONCEPTOS("20AR").Total) * (mTRABAJADOR.f_pvaca / 100)
                                mCONCEPTOS("21R").Cap1 = mCONCEPTOS("20R").Cap1 + mCONCEPTOS("20AR").Cap1


                            End If

                            ' The remaining cap is computed as in the plain version, but without
                            ' the text-equality shortcut. The floor at 0 still keeps it from going
                            ' negative.
                            If Not mCONCEPTOSANUALES Is Nothing Then

                                mCT = mCONCEPTOSANUALES("EX21")

                                If mPERIODO.IsAnioInicio Then
                                    mEXEN = mEX15vsm
                                Else
                                    mEXEN = mEX15vsm - mCT.AcumuladoAnual
                                End If

                                If mEXEN < 0 Then mEXEN = 0

                                ' If the remaining cap covers Total, everything is exempt.
                                ' Otherwise Exento is the remaining cap, which may be 0, leaving
                                ' Gravado equal to Total.
                                If mEXEN > mCONCEPTOS("21R").Total Then
                                    mCONCEPTOS("21R").Exento = mCONCEPTOS("21R").Total
                                    mCONCEPTOS("21R").Gravado = mCONCEPTOS("21R").Total - mCONCEPTOS("21R").Exento
                                Else
                                    ' Example: remaining cap 500 and Total 600 give Exento 500 and
                                    ' Gravado 100.
                                    mCONCEPTOS("21R").Exento = mEXEN
                                    mCONCEPTOS("21R").Gravado = mCONCEPTOS("21R").Total - mCONCEPTOS("21R").Exento
                                End If
                            Else 'GENERAMOS UNO DE ACUERDO A LO DEL PERIODO SERIA 15VSM DEL NUMERO HACIA EL ACTUAL PERIODO

                                ' Without annual data, Total is compared with the full cap.
                                ' Example: cap 3000 and Total 3500 give Exento 3000 and Gravado
                                ' 500.
                                If mEX15vsm < mCONCEPTOS("21R").Total And mCONCEPTOS("21R").Total > 0 Then
                                    mCONCEPTOS("21R").Exento = mEX15vsm
                                    mCONCEPTOS("21R").Gravado = mCONCEPTOS("21R").Total - mCONCEPTOS("21R").Exento
                                Else
                                    mCONCEPTOS("21R").Exento = mCONCEPTOS("21R").Total
                                    mCONCEPTOS("21R").Gravado = mCONCEPTOS("21R").Total - mCONCEPTOS("21R").Exento
                                End If
                            End If

                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_R_PRIMA_VACACIONAL_PROPORCIONAL_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Plain-key anniversary calculator for concept 21. It pays f_vaca days at the daily wage and
    ''' the f_pvaca percent, but only in a period that contains the anniversary of the start date.
    ''' In any other period, 21 and EX21 are not written. Even then, the closing step still adds
    ''' whatever EX21 already holds into EXEN.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
       , ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mFR As Date 'FECHA DE INICIO
        Dim mDV As Integer = 0 'DIAS DE VACACIONES
        Dim mPV As Integer = 0 'PORCENTAJE DE PRIMA
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES

                            Dim mEX15vsm As Double = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                            Dim mEXEN As Double

                            ' A FechaIngreso equal to the default Date value (midnight, year 1)
                            ' counts as empty, so FechaAlta is used as the start date instead.
                            mFR = IIf(mTRABAJADOR.FechaIngreso = #12:00:00 AM#, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                            mDV = mTRABAJADOR.f_vaca
                            mPV = mTRABAJADOR.f_pvaca


                            ' The anniversary date is the start date moved into the period's year
                            ' with AddYears. A 29 February start date falls on 28 February in a
                            ' non-leap year. The start date must
                            ' fall strictly before the period, so a hire inside the period never
                            ' qualifies here.
                            If mFR < mPERIODO.FechaInicial And mPERIODO.FechaInicial <= mFR.Date.AddYears(CInt(mPERIODO.Ejercicio.ToString.Trim) - mFR.Year) _
                                And mPERIODO.FechaFinal >= mFR.Date.AddYears(CInt(mPERIODO.Ejercicio.ToString.Trim) - mFR.Year) Then
                                ' This counts whole 365-day years from the start date to two
                                ' months before the period starts, with the fraction dropped. For
                                ' example, 800 days gives 2.19, which becomes 2.
                                Dim AniosAcumulados As Double = DateDiff(DateInterval.Day, mFR, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                                AniosAcumulados = System.Convert.ToDouble(System.Decimal.Truncate(AniosAcumulados))

                                ' Example: 12 days × daily wage 400 × 25/100 = 1200.
                                mCONCEPTOS("21").Total = mDV * mTRABAJADOR.SueldoDiario * (mPV / 100)
                                ' Cap1 records the vacation days used, matching what the
                                ' proportional and captured paths store there.
                                mCONCEPTOS("21").Cap1 = mDV

                                If Not mCONCEPTOSANUALES Is Nothing Then

                                    Dim mCT As CLS_CONCEPTO = mCONCEPTOSANUALES("EX21")

                                    If mPERIODO.IsAnioInicio Then
                                        mEXEN = mEX15vsm
                                    Else
                                        ' The remaining cap uses the same rule as the proportional
                                        ' version: the full cap in the year's first period,
                                        ' otherwise the cap minus the annual EX21 accumulation.
                                        ' Text-equal values go straight to 0.
                                        If (mEX15vsm.ToString.Trim = mCT.AcumuladoAnual.ToString.Trim) Then
                                            mEXEN = 0
                                        Else
                                            mEXEN = mEX15vsm - mCT.AcumuladoAnual
                                        End If

                                    End If

                                    If mEXEN < 0 Then mEXEN = 0

                                    ' The three branches split Total just as in the proportional
                                    ' version: fully exempt, partly exempt, or 0.01 exempt.
                                    If mEXEN > mCONCEPTOS("21").Total Then
                                        mCONCEPTOS("EX21").Total = mCONCEPTOS("21").Total
                                        mCONCEPTOS("21").Exento = mCONCEPTOS("21").Total
                                        mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                                    ElseIf mEXEN > 0 Then
                                        ' In this partly exempt branch, the taxable excess is not
                                        ' added to PGR1, whereas the branch without annual data
                                        ' below does add it.
                                        mCONCEPTOS("EX21").Total = mEXEN
                                        mCONCEPTOS("21").Exento = mEXEN
                                        mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                                    ElseIf mEXEN = 0 Then
                                        ' With no cap left, Exento is 0.01 and Gravado is Total -
                                        ' 0.01.
                                        mCONCEPTOS("EX21").Total = 0.01
                                        mCONCEPTOS("21").Exento = 0.01
                                        mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                                    End If

                                Else 'GENERAMOS UNO DE ACUERDO A LO DEL PERIODO SERIA 15VSM DEL NUMERO HACIA EL ACTUAL PERIODO

                                    ' Example: cap 3000 and Total 3600 give EX21 and Exento 3000,
                                    ' Gravado 600, and add 600 to PGR1.
                                    If mEX15vsm < mCONCEPTOS("21").Total And mCONCEPTOS("21").Total > 0 Then
                                        mCONCEPTOS("EX21").Total = mEX15vsm
                                        mCONCEPTOS("PGR1").Total += mCONCEPTOS("21").Total - mEX15vsm
                                        mCONCEPTOS("21").Exento = mEX15vsm
                                        mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                                    Else
                                        mCONCEPTOS("EX21").Total = mCONCEPTOS("21").Total
                                        mCONCEPTOS("21").Exento = mCONCEPTOS("21").Total
                                        mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                                    End If
                                End If
                            End If

                            ' This runs even when the anniversary test failed. In that case, EX21
                            ' still holds its earlier Total, which is what gets added here.
                            mCONCEPTOS("EXEN").Total += mCONCEPTOS("EX21").Total

                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' R-key anniversary calculator. It uses the same start-date fallback, anniversary window and
    ''' days × wage × percent as the plain version, but writes only to 21R. EX21 is read for the
    ''' annual accumulation and never written.
    ''' </summary>
    Function p_21_R_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
       , ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mFR As Date 'FECHA DE INICIO
        Dim mDV As Integer = 0 'DIAS DE VACACIONES
        Dim mPV As Integer = 0 'PORCENTAJE DE PRIMA
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES

                            Dim mEX15vsm As Double = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                            Dim mEXEN As Double

                            mFR = IIf(mTRABAJADOR.FechaIngreso = #12:00:00 AM#, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                            mDV = mTRABAJADOR.f_vaca
                            mPV = mTRABAJADOR.f_pvaca

                            ' This version builds the anniversary date with mPERIODO.Ejercicio,
                            ' so the result depends on the period, not on the date the payroll
                            ' is run.
                            If mFR < mPERIODO.FechaInicial And mPERIODO.FechaInicial <= mFR.Date.AddYears(CInt(mPERIODO.Ejercicio.ToString.Trim) - mFR.Year) _
                                And mPERIODO.FechaFinal >= mFR.Date.AddYears(CInt(mPERIODO.Ejercicio.ToString.Trim) - mFR.Year) Then
                                ' As in the plain version, this whole-year count is truncated. For
                                ' example, 1100 days / 365 = 3.01 gives 3.
                                Dim AniosAcumulados As Double = DateDiff(DateInterval.Day, mFR, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                                AniosAcumulados = System.Convert.ToDouble(System.Decimal.Truncate(AniosAcumulados))

                                ' The amount depends only on the worker's f_vaca, SueldoDiario and
                                ' f_pvaca. It is recomputed on every call inside the anniversary
                                ' window, replacing any earlier 21R.Total.
                                mCONCEPTOS("21R").Total = mDV * mTRABAJADOR.SueldoDiario * (mPV / 100)
                                mCONCEPTOS("21R").Cap1 = mDV
                                If Not mCONCEPTOSANUALES Is Nothing Then

                                    Dim mCT As CLS_CONCEPTO = mCONCEPTOSANUALES("EX21")

                                    If mPERIODO.IsAnioInicio Then
                                        mEXEN = mEX15vsm
                                    Else
                                        ' There is no text-equality shortcut here. The floor at 0
                                        ' below covers an accumulation above the cap.
                                        mEXEN = mEX15vsm - mCT.AcumuladoAnual
                                    End If

                                    If mEXEN < 0 Then mEXEN = 0

                                    ' If the remaining cap is at least the whole Total, Gravado is
                                    ' 0. Otherwise Exento is the remaining cap. Example: remaining
                                    ' 800 and Total 1200 give Exento 800 and Gravado 400.
                                    If mEXEN > mCONCEPTOS("21R").Total Then
                                        mCONCEPTOS("21R").Exento = mCONCEPTOS("21R").Total
                                        mCONCEPTOS("21R").Gravado = mCONCEPTOS("21R").Total - mCONCEPTOS("21R").Exento
                                    Else
                                        mCONCEPTOS("21R").Exento = mEXEN
                                        mCONCEPTOS("21R").Gravado = mCONCEPTOS("21R").Total - mCONCEPTOS("21R").Exento
                                    End If
                                Else 'GENERAMOS UNO DE ACUERDO A LO DEL PERIODO SERIA 15VSM DEL NUMERO HACIA EL ACTUAL PERIODO

                                    ' Without annual data, only the amount above the full cap is
                                    ' Gravado. A Total of 0 or less is fully exempt.
                                    If mEX15vsm < mCONCEPTOS("21R").Total And mCONCEPTOS("21R").Total > 0 Then
                                        mCONCEPTOS("21R").Exento = mEX15vsm
                                        mCONCEPTOS("21R").Gravado = mCONCEPTOS("21R").Total - mCONCEPTOS("21R").Exento
                                    Else
                                        mCONCEPTOS("21R").Exento = mCONCEPTOS("21R").Total
                                        mCONCEPTOS("21R").Gravado = mCONCEPTOS("21R").Total - mCONCEPTOS("21R").Exento
                                    End If
                                End If
                            End If
                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_R_PRIMA_VACACIONAL_ANIVERSARIO_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Plain-key calculator for a captured concept 21. When 21 is marked Capturado, it recomputes
    ''' Total from the inputs. In every case it splits Total under the cap, sets EX21, may add to
    ''' PGR1 and adds EX21 into EXEN.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
      , ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES

                            Dim mEX15vsm As Double = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                            Dim mEXEN As Double
                            Dim mCT As CLS_CONCEPTO

                            If mCONCEPTOS("21").Capturado Then
                                ' Cap1 days and the Cap2 percent must both be non-zero to use the
                                ' formula. Example: 10 × 200 × 25/100 = 500. Otherwise a non-zero
                                ' Cap3 is taken as the amount. If all are zero, or 21 is not
                                ' captured, Total keeps whatever it already held.
                                If mCONCEPTOS("21").Cap1 <> 0 AndAlso mCONCEPTOS("21").Cap2 <> 0 Then
                                    mCONCEPTOS("21").Total = mCONCEPTOS("21").Cap1 * mTRABAJADOR.SueldoDiario * (mCONCEPTOS("21").Cap2 / 100)
                                ElseIf mCONCEPTOS("21").Cap3 <> 0 Then
                                    mCONCEPTOS("21").Total = mCONCEPTOS("21").Cap3
                                End If
                            End If


                            If Not mCONCEPTOSANUALES Is Nothing Then

                                mCT = mCONCEPTOSANUALES("EX21")

                                ' In the year's first period, the whole cap is available. Later
                                ' periods subtract the annual EX21 accumulation, with no
                                ' text-equality shortcut.
                                If mPERIODO.IsAnioInicio Then
                                    mEXEN = mEX15vsm
                                Else
                                    mEXEN = mEX15vsm - mCT.AcumuladoAnual
                                End If

                                If mEXEN < 0 Then mEXEN = 0

                                ' There are only two branches here. A remaining cap of 0 goes to
                                ' the else branch, giving EX21 0, Exento 0 and the whole Total
                                ' added to PGR1.
                                If mEXEN > mCONCEPTOS("21").Total Then
                                    mCONCEPTOS("EX21").Total = mCONCEPTOS("21").Total
                                    mCONCEPTOS("21").Exento = mCONCEPTOS("21").Total
                                    mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                                Else
                                    ' Example: remaining cap 300 and Total 500 give EX21 300, add
                                    ' 200 to PGR1, and set Exento 300 and Gravado 200.
                                    mCONCEPTOS("EX21").Total = mEXEN
                                    mCONCEPTOS("PGR1").Total += mCONCEPTOS("21").Total - mEXEN
                                    mCONCEPTOS("21").Exento = mEXEN
                                    mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                                End If

                            Else

                                ' Without annual data, the full cap is compared with Total.
                                ' Example: cap 3000 and Total 3200 give EX21 3000 and add 200 to
                                ' PGR1.
                                If mEX15vsm < mCONCEPTOS("21").Total And mCONCEPTOS("21").Total > 0 Then

                                    mCONCEPTOS("EX21").Total = mEX15vsm
                                    mCONCEPTOS("PGR1").Total += mCONCEPTOS("21").Total - mEX15vsm
                                    mCONCEPTOS("21").Exento = mEX15vsm
                                    mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                                Else

                                    mCONCEPTOS("EX21").Total = mCONCEPTOS("21").Total
                                    mCONCEPTOS("21").Exento = mCONCEPTOS("21").Total
                                    mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento

                                End If

                            End If

                            ' EX21 is always set by one of the branches above before this
                            ' accumulation runs.
                            mCONCEPTOS("EXEN").Total += mCONCEPTOS("EX21").Total

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' R-key captured calculator. It fills 21R from Cap1/Cap2 or Cap3 in the same way as the plain
    ''' version and splits it into Exento and Gravado. It does not write EX21, PGR1 or EXEN.
    ''' </summary>
    Function p_21_R_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
     , ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES

                            Dim mEX15vsm As Double = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                            Dim mEXEN As Double
                            Dim mCT As CLS_CONCEPTO

                            ' If 21R is not captured, or all the inputs are zero, Total keeps its
                            ' earlier value. That value is still split below.
                            If mCONCEPTOS("21R").Capturado Then
                                If mCONCEPTOS("21R").Cap1 <> 0 AndAlso mCONCEPTOS("21R").Cap2 <> 0 Then
                                    mCONCEPTOS("21R").Total = mCONCEPTOS("21R").Cap1 * mTRABAJADOR.SueldoDiario * (mCONCEPTOS("21R").Cap2 / 100)
                                ElseIf mCONCEPTOS("21R").Cap3 <> 0 Then
                                    mCONCEPTOS("21R").Total = mCONCEPTOS("21R").Cap3
                                End If
                            End If

                            If Not mCONCEPTOSANUALES Is Nothing Then

                                mCT = mCONCEPTOSANUALES("EX21")

                                If mPERIODO.IsAnioInicio Then
                                    mEXEN = mEX15vsm
                                Else
                                    mEXEN = mEX15vsm - mCT.AcumuladoAnual
                                End If

                                If mEXEN < 0 Then mEXEN = 0

                                ' If the remaining cap exceeds Total, everything is exempt.
                                ' Otherwise Exento is the remaining cap. Example: remaining 0 and
                                ' Total 700 give Exento 0 and Gravado 700.
                                If mEXEN > mCONCEPTOS("21R").Total Then
                                    mCONCEPTOS("21R").Exento = mCONCEPTOS("21R").Total
                                    mCONCEPTOS("21R").Gravado = mCONCEPTOS("21R").Total - mCONCEPTOS("21R").Exento
                                Else
                                    mCONCEPTOS("21R").Exento = mEXEN
                                    mCONCEPTOS("21R").Gravado = mCONCEPTOS("21R").Total - mCONCEPTOS("21R").Exento

                                End If

                            Else

                                ' Without annual data, only the amount above the full cap becomes
                                ' Gravado.
                                If mEX15vsm < mCONCEPTOS("21R").Total And mCONCEPTOS("21R").Total > 0 Then

                                    mCONCEPTOS("21R").Exento = mEX15vsm
                                    mCONCEPTOS("21R").Gravado = mCONCEPTOS("21R").Total - mCONCEPTOS("21R").Exento
                                Else

                                    mCONCEPTOS("21R").Exento = mCONCEPTOS("21R").Total
                                    mCONCEPTOS("21R").Gravado = mCONCEPTOS("21R").Total - mCONCEPTOS("21R").Exento
                                End If

                            End If

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_R_PRIMA_VACACIONAL_CAPTURADA_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 22 takes the first non-zero of Cap1, Cap2 and Cap3 as its amount. If all are zero,
    ''' Total keeps its earlier value. The amount is always fully taxable and is added into PGR1.
    ''' </summary>
    Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If mCONCEPTOS("22").Cap1 <> 0 Then
                    mCONCEPTOS("22").Total = mCONCEPTOS("22").Cap1
                ElseIf mCONCEPTOS("22").Cap2 <> 0 Then
                    mCONCEPTOS("22").Total = mCONCEPTOS("22").Cap2
                ElseIf mCONCEPTOS("22").Cap3 <> 0 Then
                    mCONCEPTOS("22").Total = mCONCEPTOS("22").Cap3
                End If

                ' This adds to PGR1, so running it twice in one calculation counts concept 22
                ' twice.
                mCONCEPTOS("PGR1").Total += mCONCEPTOS("22").Total
                mCONCEPTOS("22").Exento = 0
                mCONCEPTOS("22").Gravado = mCONCEPTOS("22").Total - mCONCEPTOS("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' R-key version of concept 22. It uses the same first-non-zero rule and is fully taxable, but
    ''' does not touch PGR1.
    ''' </summary>
    Function p_22_R_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If mCONCEPTOS("22R").Cap1 <> 0 Then
                    mCONCEPTOS("22R").Total = mCONCEPTOS("22R").Cap1
                ElseIf mCONCEPTOS("22R").Cap2 <> 0 Then
                    mCONCEPTOS("22R").Total = mCONCEPTOS("22R").Cap2
                ElseIf mCONCEPTOS("22R").Cap3 <> 0 Then
                    mCONCEPTOS("22R").Total = mCONCEPTOS("22R").Cap3
                End If
                mCONCEPTOS("22R").Exento = 0
                mCONCEPTOS("22R").Gravado = mCONCEPTOS("22R").Total - mCONCEPTOS("22R").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_R_PREMIOxPRODUCTIVIDAD_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 23 is either the fixed Cap1 or the Cap2 amount spread over 30 days and scaled by
    ''' DNOM's Total. If both are zero, Total keeps its earlier value. It is fully taxable and added
    ''' into PGR1.
    ''' </summary>
    Function p_23_COMPENSACION_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If mCONCEPTOS("23").Cap1 <> 0 Then
                    mCONCEPTOS("23").Total = mCONCEPTOS("23").Cap1
                ElseIf mCONCEPTOS("23").Cap2 <> 0 Then
                    ' Example: Cap2 9000 with DNOM.Total 15 gives 9000 / 30 × 15 = 4500. DNOM must
                    ' already hold this period's value.
                    mCONCEPTOS("23").Total = mCONCEPTOS("23").Cap2 / 30 * mCONCEPTOS("DNOM").Total
                End If

                mCONCEPTOS("PGR1").Total += mCONCEPTOS("23").Total
                mCONCEPTOS("23").Exento = 0
                mCONCEPTOS("23").Gravado = mCONCEPTOS("23").Total - mCONCEPTOS("23").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_COMPENSACION_F_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' R-key version of concept 23. It scales Cap2 by DNOMR instead of DNOM and does not add into
    ''' PGR1.
    ''' </summary>
    Function p_23_R_COMPENSACION_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If mCONCEPTOS("23R").Cap1 <> 0 Then
                    mCONCEPTOS("23R").Total = mCONCEPTOS("23R").Cap1
                ElseIf mCONCEPTOS("23R").Cap2 <> 0 Then
                    mCONCEPTOS("23R").Total = mCONCEPTOS("23R").Cap2 / 30 * mCONCEPTOS("DNOMR").Total
                End If
                mCONCEPTOS("23R").Exento = 0
                mCONCEPTOS("23R").Gravado = mCONCEPTOS("23R").Total - mCONCEPTOS("23R").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_R_COMPENSACION_F_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 24 takes the first non-zero of Cap1, Cap2 and Cap3. It is fully taxable and added
    ''' into PGR1. With all three at zero, the earlier Total is kept and still added.
    ''' </summary>
    Function p_24_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If mCONCEPTOS("24").Cap1 <> 0 Then
                    mCONCEPTOS("24").Total = mCONCEPTOS("24").Cap1
                ElseIf mCONCEPTOS("24").Cap2 <> 0 Then
                    mCONCEPTOS("24").Total = mCONCEPTOS("24").Cap2
                ElseIf mCONCEPTOS("24").Cap3 <> 0 Then
                    mCONCEPTOS("24").Total = mCONCEPTOS("24").Cap3
                End If

                mCONCEPTOS("PGR1").Total += mCONCEPTOS("24").Total
                mCONCEPTOS("24").Exento = 0
                mCONCEPTOS("24").Gravado = mCONCEPTOS("24").Total - mCONCEPTOS("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_FONDO_FIJO_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' R-key version of concept 24. It uses the same selection and full taxation, and writes only
    ''' to 24R.
    ''' </summary>
    Function p_24_R_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If mCONCEPTOS("24R").Cap1 <> 0 Then
                    mCONCEPTOS("24R").Total = mCONCEPTOS("24R").Cap1
                ElseIf mCONCEPTOS("24R").Cap2 <> 0 Then
                    mCONCEPTOS("24R").Total = mCONCEPTOS("24R").Cap2
                ElseIf mCONCEPTOS("24R").Cap3 <> 0 Then
                    mCONCEPTOS("24R").Total = mCONCEPTOS("24R").Cap3
                End If
                mCONCEPTOS("24R").Exento = 0
                mCONCEPTOS("24R").Gravado = mCONCEPTOS("24R").Total - mCONCEPTOS("24R").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_R_FONDO_FIJO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 25 follows the same pattern as 24. It takes the first non-zero capture, keeps the
    ''' earlier Total when all are zero, sets Exento 0 and Gravado equal to Total, and adds Total
    ''' into PGR1.
    ''' </summary>
    Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If mCONCEPTOS("25").Cap1 <> 0 Then
                    mCONCEPTOS("25").Total = mCONCEPTOS("25").Cap1
                ElseIf mCONCEPTOS("25").Cap2 <> 0 Then
                    mCONCEPTOS("25").Total = mCONCEPTOS("25").Cap2
                ElseIf mCONCEPTOS("25").Cap3 <> 0 Then
                    mCONCEPTOS("25").Total = mCONCEPTOS("25").Cap3
                End If

                mCONCEPTOS("PGR1").Total += mCONCEPTOS("25").Total
                mCONCEPTOS("25").Exento = 0
                mCONCEPTOS("25").Gravado = mCONCEPTOS("25").Total - mCONCEPTOS("25").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " + ex.Message)
        End Try
    End Function

End Class
