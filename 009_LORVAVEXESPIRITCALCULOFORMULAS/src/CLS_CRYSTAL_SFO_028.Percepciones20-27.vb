' Computes the vacation, vacation premium and several other perception and deduction concepts of a
' payroll run by reading and writing entries of a shared concept collection keyed by codes such as
' "20", "21", "EX21", "PGR1" and "EXEN". Each method takes the worker, the period and the
' collection, sets a concept's Total, Exento and Gravado, and most of them also add to the running
' PGR1 total. Order matters: p_20A marks "21" as captured with a daily fraction in Cap1, and
' p_21_PRIMA_VACACIONAL_ and the proportional variant read "20" and "20A" totals, so the vacation
' methods must run before the premium ones. p_21_PRIMA_VACACIONAL_ dispatches to proportional,
' anniversary or captured variants, which cap the exempt part at 15 daily UMA or minimum wages,
' reduced by the year's accumulated "EX21" when an annual collection is passed. Every method
' catches exceptions and only shows a message box, so a failure leaves whatever fields were
' already written.
Partial Public Class CLS_CRYSTAL_SFO_028 : Implements I_FORMULARIO


#Region "OTRAS PERCEPCIONES"

    Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' A captured entry drives the amount; otherwise the vacation days come from DVAC, and
            ' with neither the Total keeps whatever value it already had.
            If mCONC("20").Capturado Then

                ' Cap1 holds days: 6 days at a daily wage of 300 give 1800, and the days are
                ' copied into DVAC.Cap1 so both concepts agree. With Cap1 at zero, Cap2 is taken
                ' as a ready amount.
                If mCONC("20").Cap1() <> 0.00 Then
                    mCONC("20").Total = mCONC("20").Cap1() * mTRAB.SueldoDiario
                    mCONC("DVAC").Cap1() = mCONC("20").Cap1()
                Else
                    mCONC("20").Total = mCONC("20").Cap2()
                End If


            Else
                ' DVAC.Total is read as a day count here and copied back into 20.Cap1, mirroring
                ' the captured branch.
                If mCONC("DVAC").Total > 0.00 Then
                    mCONC("20").Total = mTRAB.SueldoDiario * mCONC("DVAC").Total
                    mCONC("20").Cap1() = mCONC("DVAC").Total
                End If
            End If

            ' Added to PGR1 after either branch, so an unchanged prior Total is counted too.
            mCONC("PGR1").Total += mCONC("20").Total

            ' Vacation pay is treated as fully taxable: Exento is zero and Gravado equals Total.
            mCONC("20").Exento = 0
            mCONC("20").Gravado = mCONC("20").Total - mCONC("20").Exento

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function
#End Region

    Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO

            Dim mDias_Mes As Integer
            ' Days in the month containing the period start; only a 31-day month can grant the
            ' extra day below.
            mDias_Mes = System.DateTime.DaysInMonth(Year(mPER.FechaInicial()), Month(mPER.FechaInicial()))

            Dim mIsBonoDomingo As Integer
            mIsBonoDomingo = 0

            ' One extra day is paid only when all five hold: a 31-day month, a period category
            ' starting with "Q", the month-end period, a worker type starting with "C", and the
            ' PagoConfianza parameter.
            If mDias_Mes = 31 And Mid(mPER.Categoria, 1, 1) = "Q" And mPER.IsMesFin() And Mid(mTRAB.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                mIsBonoDomingo = 1
            End If

            Dim mANTIG As Integer
            ' Completed years of service, plus one. A hire in December with a period ending the
            ' next January gives 0 + 1 = 1.
            mANTIG = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' Looks up the row for the worker type and years of service; quotes in the type are
            ' doubled so the filter expression stays valid, and antiguedad is compared as a quoted
            ' value.
            Dim mTIP() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim().Replace("'", "''") & "' AND antiguedad = '" & mANTIG & "'")


            Dim mDiasVaca As Double = 0
            Dim mDiasRegl As Integer
            Dim mPorcPV As Double

            ' With no matching row mDiasVaca stays 0, so both "21".Cap1 and the "20A" Total end up
            ' 0.
            If mTIP.Length > 0 Then
                With mTIP(0)
                    mDiasRegl = .Item("dias_vacaciones")
                    mPorcPV = .Item("porcentaje_prima")
                    ' Vacation days per calendar day: 12 regulated days give 12 / 365 ≈ 0.032877.
                    mDiasVaca = mDiasRegl / 365
                End With
            End If


            ' Marking "21" as captured with this fraction in Cap1 makes a later
            ' p_21_PRIMA_VACACIONAL_ take its captured branch, computing Cap1 × daily wage ×
            ' f_pvaca / 100.
            mCONC("21").Cap1() = mDiasVaca
            mCONC("21").Capturado() = True

            mCONC("20A").Cap1() = mDiasVaca
            ' The fraction is scaled by paid days: 0.032877 × (15 payroll days + 0 pending + 0
            ' bonus) × 300 ≈ 147.95.
            mCONC("20A").Total = mDiasVaca * (mCONC("DNOM").Total + mCONC("DPEND").Total + mIsBonoDomingo) * mTRAB.SueldoDiario
            mCONC("20A").Exento = 0
            mCONC("20A").Gravado = mCONC("20A").Total

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function

    Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mCONCA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            ' The exemption cap is 15 daily UMA or, when Exento_UMA is off, 15 daily minimum
            ' wages; with a daily UMA of 100 the cap is 1500.
            Dim mEXENTO_21 As Double = IIf(mCONC("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            ' A captured premium is settled here against the full cap without the annual
            ' accumulation; otherwise one of the variant methods computes it.
            If mCONC("21").Capturado Then
                If mCONC("21").Cap1() <> 0.00 Then
                    ' Cap1 is days, Cap2 a fixed amount: 6 days × 300 × 25 / 100 = 450.
                    mCONC("21").Total = mCONC("21").Cap1() * mTRAB.SueldoDiario * (mTRAB.f_pvaca / 100)

                ElseIf mCONC("21").Cap2() <> 0.00 Then
                    mCONC("21").Total = mCONC("21").Cap2()
                Else
                    mCONC("21").Total = 0.00
                End If

                mCONC("EX21").Total = 0.0

                If mCONC("21").Total > 0.0 AndAlso mCONC("21").Total <> 0.0 Then
                    ' When the cap exceeds the total the whole premium is exempt and PGR1 is
                    ' changed by Total minus cap; otherwise exactly the cap is exempt and the rest
                    ' is taxable.
                    If mEXENTO_21 > mCONC("21").Total Then
                        mCONC("EX21").Total = mCONC("21").Total
                        mCONC("PGR1").Total += mCONC("21").Total - mEXENTO_21
                        mCONC("21").Exento = mCONC("21").Total
                        mCONC("21").Gravado = mCONC("21").Total - mCONC("21").Exento
                    Else
                        mCONC("EX21").Total = mEXENTO_21
                        mCONC("21").Exento = mEXENTO_21
                        mCONC("21").Gravado = mCONC("21").Total - mCONC("21").Exento
                    End If
                End If
            Else '21capturado
                ' For company key 003 only factor category "C" gets the anniversary variant; any
                ' other 003 worker gets no computation here.
                If mTRAB.ClaveCompania.Trim() = "003" And mTRAB.CategoriaFactor.Trim() = "C" Then
                    Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRAB, mPER, mCONC, mCONCA)
                End If
                If mTRAB.ClaveCompania.Trim() <> "003" Then

                    ' For all other companies the TipoPrimaVacacional parameter picks the variant;
                    ' a value other than "P", "A" or "C" computes nothing.
                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRAB, mPER, mCONC, mCONCA)

                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRAB, mPER, mCONC, mCONCA)

                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                        Call p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRAB, mPER, mCONC, mCONCA)

                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function


    Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mCONCA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES


            ' Same 15-day cap as in the dispatcher.
            Dim mEXENTO_21 As Double = IIf(mCONC("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            If mCONC("21").Capturado Then

                ' Captured options are tried in order Cap1 (days), Cap2 (amount), Cap3
                ' (percentage); the first non-zero wins.
                If mCONC("21").Cap1() <> 0.00 Then '************************INTEGRADO
                    mCONC("21").Total = mCONC("21").Cap1() * mTRAB.SueldoDiario * (mTRAB.f_pvaca / 100)

                ElseIf mCONC("21").Cap2() <> 0.00 Then
                    mCONC("21").Total = mCONC("21").Cap2()

                ElseIf mCONC("21").Cap3() <> 0.00 Then
                    ' Cap3 is a percentage of the vacation amounts: (1800 + 147.95) × 25 / 100 ≈
                    ' 486.99.
                    mCONC("21").Total = (mCONC("20").Total + mCONC("20A").Total) * (mCONC("21").Cap3() / 100)

                Else
                    mCONC("21").Total = 0.00

                End If
            Else
                ' Without capture the premium is f_pvaca percent of the "20" and "20A" totals, so
                ' both must already be computed, and the day count is the sum of their Cap1
                ' values.
                mCONC("21").Total = (mCONC("20").Total + mCONC("20A").Total) * (mTRAB.f_pvaca / 100)
                mCONC("21").Cap1() = mCONC("20").Cap1() + mCONC("20A").Cap1()
            End If

            Dim mACUM_21 As Double
            Dim mEXENTO As CLS_CONCEPTO
            ' With an annual collection the cap is reduced by the exemption already taken this
            ' year: cap 1500 with 1200 accumulated leaves 300.
            If mCONCA IsNot Nothing Then
                mEXENTO = mCONCA("EX21")

                ' In the first period of the year the full cap is available, whatever was
                ' accumulated.
                If mPER.IsAnioInicio Then
                    mACUM_21 = mEXENTO_21
                Else
                    ' The cap and accumulation are compared by their text forms; when they match
                    ' the remaining exemption is 0.
                    If mEXENTO_21.ToString() = mEXENTO.AcumuladoAnual.ToString() Then
                        mACUM_21 = 0.0
                    Else
                        mACUM_21 = mEXENTO_21 - mEXENTO.AcumuladoAnual
                    End If
                End If

                ' An accumulation above the cap would give a negative remainder, which is clamped
                ' to 0 so the premium becomes fully taxable.
                If mACUM_21 < 0 Then mACUM_21 = 0


                ' A remainder of 300 against a premium of 450 gives EX21 = 300 and Gravado = 150;
                ' a remainder larger than the premium exempts it whole.
                If mACUM_21 > mCONC("21").Total Then
                    mCONC("EX21").Total = mCONC("21").Total
                    mCONC("21").Exento = mCONC("21").Total
                    mCONC("21").Gravado = mCONC("21").Total - mCONC("21").Exento
                ElseIf mACUM_21 > 0.0 Then
                    mCONC("EX21").Total = mACUM_21
                    mCONC("21").Exento = mACUM_21
                    mCONC("21").Gravado = mCONC("21").Total - mCONC("21").Exento
                Else
                    mCONC("EX21").Total = 0.0
                    mCONC("21").Exento = 0.0
                    mCONC("21").Gravado = mCONC("21").Total - mCONC("21").Exento
                End If
            Else
                ' Without an annual collection the full cap applies, as in the dispatcher's
                ' captured branch.
                If mEXENTO_21 > mCONC("21").Total Then
                    mCONC("EX21").Total = mCONC("21").Total
                    mCONC("PGR1").Total += mCONC("21").Total - mEXENTO_21
                    mCONC("21").Exento = mCONC("21").Total
                    mCONC("21").Gravado = mCONC("21").Total - mCONC("21").Exento
                Else
                    mCONC("EX21").Total = mEXENTO_21
                    mCONC("21").Exento = mEXENTO_21
                    mCONC("21").Gravado = mCONC("21").Total - mCONC("21").Exento
                End If
            End If

            ' EXEN accumulates the exemption of this call so later totals see it.
            mCONC("EXEN").Total += mCONC("EX21").Total()

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mCONCA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim mVacaciones As Integer = 0
            Dim mPorcVacaciones As Integer = 0
            Dim mACUM_21 As Double
            Dim mANIV As String
            Dim mFEC_INI_BONO As Date = Nothing
            Dim mFEC_FIN_BONO As Date = Nothing
            Dim mIsAplicaBono As Boolean = False

            ' Company key 003 with factor category "S" uses the proportional method instead, and
            ' that method adds to EXEN itself.
            If mTRAB.ClaveCompania.Trim() = "003" And mTRAB.CategoriaFactor() = "S" Then
                Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRAB, mPER, mCONC, mCONCA)
            Else

                Dim mEXENTO_21 As Double = IIf(mCONC("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                ' An unset hire date (the default Date value) falls back to FechaAlta.
                Dim mFechaIngreso As Date = IIf(mTRAB.FechaIngreso = #12:00:00 AM#, mTRAB.FechaAlta, mTRAB.FechaIngreso)

                ' A 29 February hire is moved to 28 February in non-leap periods so the
                ' anniversary string below is a valid date.
                If Not mPER.IsBisiesto And mFechaIngreso.Day.ToString = "29" And mFechaIngreso.Month.ToString = "2" Then
                    mFechaIngreso = mFechaIngreso.AddDays(-1)
                End If

                ' The anniversary in the fiscal year is built as day/month/year text, so parsing
                ' it with CDate relies on a day-first date culture.
                mANIV = mFechaIngreso.Day.ToString() & "/" & mFechaIngreso.Month.ToString() & "/" & mPER.Ejercicio.ToString().Trim()


                ' With "PA" the test window is the period itself and the premium is considered in
                ' every period.
                If gPARAMS02.Frecuencia_PrimaVac.Trim() = "PA" Then
                    mFEC_INI_BONO = mPER.FechaInicial()
                    mFEC_FIN_BONO = mPER.FechaFinal()
                    mIsAplicaBono = True
                End If

                ' With "IM" or "FM" the window is the whole accumulation month, but the premium
                ' applies only in its first ("IM") or last ("FM") period; any other frequency
                ' leaves mIsAplicaBono False.
                If gPARAMS02.Frecuencia_PrimaVac.Trim() = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim() = "FM" Then
                    mFEC_INI_BONO = CDate("1" & "/" & mPER.MesAcumula & "/" & mPER.Ejercicio)
                    mFEC_FIN_BONO = CDate(mPER.Dias_Mes & "/" & mPER.MesAcumula & "/" & mPER.Ejercicio)

                    If mPER.IsMesInicio() And gPARAMS02.Frecuencia_PrimaVac.Trim() = "IM" Then
                        mIsAplicaBono = True
                    End If

                    If mPER.IsMesFin() And gPARAMS02.Frecuencia_PrimaVac.Trim() = "FM" Then
                        mIsAplicaBono = True
                    End If

                End If

                ' Days and percentage come from the worker's factors; the percentage is held as an
                ' Integer.
                mVacaciones = mTRAB.f_vaca
                mPorcVacaciones = mTRAB.f_pvaca

                ' The premium is paid only when the hire predates the window and the anniversary
                ' falls inside it: a hire on 10/3 with a window from 1/3 to 15/3 qualifies.
                If mIsAplicaBono And mFechaIngreso < mFEC_INI_BONO And mFEC_INI_BONO <= CDate(mANIV) And mFEC_FIN_BONO >= CDate(mANIV) Then
                    Dim mANOS_TRABAJADOS As Double = Decimal.Truncate(DateDiff(DateInterval.Day, mFechaIngreso, mPER.FechaInicial().AddMonths(-2), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) / 365)
                    mCONC("21").Total = mVacaciones * mTRAB.SueldoDiario * (mPorcVacaciones / 100)
                    mCONC("21").Cap1() = mVacaciones

                    ' For company key 009 the annual premium is spread per day (Cap3 = Total /
                    ' 365) and multiplied by a day count up to this calendar year's anniversary,
                    ' which the trailing factor zeroes when the period ends before that
                    ' anniversary.
                    If mTRAB.ClaveCompania.Trim() = "009" Then
                        mCONC("21").Cap3() = mCONC("21").Total / 365
                        Dim mDIAS_ANT As Integer = DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(mFechaIngreso.Day.ToString() & "/" & mFechaIngreso.Month.ToString() & "/" & Date.Now.Year)) * (If(mPER.FechaFinal >= CDate(mFechaIngreso.Day.ToString() & "/" & mFechaIngreso.Month.ToString() & "/" & Date.Now.Year), 1, 0))
                        mCONC("21").Total = mCONC("21").Cap3() * mDIAS_ANT


                    End If

                    ' Same exemption split as in the proportional method: the remainder of the cap
                    ' after the year's accumulation, clamped at 0.
                    If mCONCA IsNot Nothing Then
                        Dim mEXENTO As CLS_CONCEPTO
                        mEXENTO = mCONCA("EX21")

                        If mPER.IsAnioInicio Then
                            mACUM_21 = mEXENTO_21
                        Else
                            If mEXENTO_21.ToString().Trim() = mEXENTO.AcumuladoAnual.ToString().Trim() Then
                                mACUM_21 = 0.0
                            Else
                                mACUM_21 = mEXENTO_21 - mEXENTO.AcumuladoAnual
                            End If
                        End If

                        If mACUM_21 < 0 Then mACUM_21 = 0

                        If mACUM_21 > mCONC("21").Total Then
                            mCONC("EX21").Total = mCONC("21").Total
                            mCONC("21").Exento = mCONC("21").Total
                            mCONC("21").Gravado = mCONC("21").Total - mCONC("21").Exento
                        ElseIf mACUM_21 > 0.0 Then
                            mCONC("EX21").Total = mACUM_21
                            mCONC("21").Exento = mACUM_21
                            mCONC("21").Gravado = mCONC("21").Total - mCONC("21").Exento
                        ElseIf mACUM_21 = 0.0 Then
                            mCONC("EX21").Total = 0.0
                            mCONC("21").Exento = 0.0
                            mCONC("21").Gravado = mCONC("21").Total - mCONC("21").Exento
                        End If

                    Else

                        ' Without an annual collection the full cap applies, and PGR1 is changed
                        ' by Total minus cap when the cap covers the whole premium.
                        If mEXENTO_21 > mCONC("21").Total Then
                            mCONC("EX21").Total = mCONC("21").Total
                            mCONC("PGR1").Total += mCONC("21").Total - mEXENTO_21
                            mCONC("21").Exento = mCONC("21").Total
                            mCONC("21").Gravado = mCONC("21").Total - mCONC("21").Exento
                        Else
                            mCONC("EX21").Total = mEXENTO_21
                            mCONC("21").Exento = mEXENTO_21
                            mCONC("21").Gravado = mCONC("21").Total - mCONC("21").Exento
                        End If
                    End If
                End If
                ' Runs even when the anniversary test failed, adding whatever EX21.Total already
                ' held.
                mCONC("EXEN").Total += mCONC("EX21").Total()
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mCONCA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            Dim mEXENTO_21 As Double = IIf(mCONC("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            ' When "21" is not captured its Total is left as is and only the exemption split below
            ' runs.
            If mCONC("21").Capturado Then

                If mCONC("21").Cap1() <> 0.00 Then
                    ' Cap2 is overwritten with the worker's premium percentage before use, so a
                    ' captured Cap2 has no effect in this branch.
                    mCONC("21").Cap2() = mTRAB.f_pvaca

                    mCONC("21").Total = mCONC("21").Cap1() * mTRAB.SueldoDiario * (mCONC("21").Cap2() / 100)
                Else
                    ' Without captured days Cap3 is taken as the premium amount.
                    mCONC("21").Total = mCONC("21").Cap3()
                End If
            End If

            Dim mACUM_21 As Double
            If mCONCA IsNot Nothing Then
                Dim mEXENTO = mCONCA("EX21")

                If mPER.IsAnioInicio Then
                    mACUM_21 = mEXENTO_21
                Else
                    ' Unlike the other variants there is no equality test on text; an exact match
                    ' simply gives 0.
                    mACUM_21 = mEXENTO_21 - mEXENTO.AcumuladoAnual
                End If

                ' A negative remainder becomes 0, which sends the premium to the fully taxable
                ' branch.
                If mACUM_21 < 0 Then mACUM_21 = 0

                If mACUM_21 > mCONC("21").Total Then
                    mCONC("EX21").Total = mCONC("21").Total
                    mCONC("21").Exento = mCONC("21").Total
                    mCONC("21").Gravado = mCONC("21").Total - mCONC("21").Exento
                ElseIf mACUM_21 > 0.0 Then
                    mCONC("EX21").Total = mACUM_21
                    mCONC("21").Exento = mACUM_21
                    mCONC("21").Gravado = mCONC("21").Total - mCONC("21").Exento
                Else
                    mCONC("EX21").Total = 0.0
                    mCONC("21").Exento = 0.0
                    mCONC("21").Gravado = mCONC("21").Total - mCONC("21").Exento
                End If
            Else
                ' With no annual collection the full cap is compared with the premium.
                If mEXENTO_21 > mCONC("21").Total Then
                    mCONC("EX21").Total = mCONC("21").Total
                    mCONC("PGR1").Total += mCONC("21").Total - mEXENTO_21
                    mCONC("21").Exento = mCONC("21").Total
                    mCONC("21").Gravado = mCONC("21").Total - mCONC("21").Exento
                Else
                    mCONC("EX21").Total = mEXENTO_21
                    mCONC("21").Exento = mEXENTO_21
                    mCONC("21").Gravado = mCONC("21").Total - mCONC("21").Exento
                End If
            End If
            ' EXEN accumulates this call's exemption.
            mCONC("EXEN").Total += mCONC("EX21").Total()
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function


#Region "OTRAS PERCEPCIONES"

    Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' A captured Cap1 is the amount; otherwise the existing Total is kept and still added
            ' to PGR1.
            If mCONC("21A").Capturado Then
                mCONC("21A").Total = mCONC("21A").Cap1()
            End If
            mCONC("PGR1").Total += mCONC("21A").Total

            ' Fully taxable.
            mCONC("21A").Exento = 0
            mCONC("21A").Gravado = mCONC("21A").Total - mCONC("21A").Exento


        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function
    Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' No Capturado check: the first non-zero of Cap1, Cap2 or Cap3 becomes the amount, and
            ' with all three zero the existing Total is kept.
            If mCONC("22").Cap1() <> 0.00 Then
                mCONC("22").Total = mCONC("22").Cap1()
            ElseIf mCONC("22").Cap2() <> 0.00 Then
                mCONC("22").Total = mCONC("22").Cap2()
            ElseIf mCONC("22").Cap3() <> 0.00 Then
                mCONC("22").Total = mCONC("22").Cap3()
            End If


            ' Fully taxable and added to PGR1.
            mCONC("PGR1").Total += mCONC("22").Total

            mCONC("22").Exento = 0
            mCONC("22").Gravado = mCONC("22").Total - mCONC("22").Exento

        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function
    Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
               ByVal mPERIODO As CLS_PERIODO,
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' A captured Cap1 replaces the Total; the result is fully taxable and added to PGR1.
            If mCONC("23").Capturado Then
                mCONC("23").Total = mCONC("23").Cap1()
            End If
            mCONC("PGR1").Total += mCONC("23").Total

            mCONC("23").Exento = 0
            mCONC("23").Gravado = mCONC("23").Total - mCONC("23").Exento

        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "DEDUCCIONES"
    Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONC("24").Capturado Then
                ' Cap1 is stored negated, so 500 captured gives a Total and Gravado of -500.
                mCONC("24").Total = mCONC("24").Cap1() * -1
            End If

            ' Unlike the perceptions, this deduction is not added to PGR1.
            mCONC("24").Exento = 0
            mCONC("24").Gravado = mCONC("24").Total - mCONC("24").Exento

        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function
#End Region

    Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONC("25").Cap1() <> 0.00 Then ' esto para que se calcule en el modulo NOMINAS->INCENTIVOS
                mCONC("25").Total = mCONC("25").Cap1()

            ElseIf mCONC("25").Cap2() <> 0.00 Then
                mCONC("25").Total = mCONC("25").Cap2()

            ElseIf mCONC("25").Cap3() <> 0.00 Then
                mCONC("25").Total = mCONC("25").Cap3() 'CANTIDAD TOTAL POR CAPTURAR X TRABAJADOR
            End If


            ' Whatever Total results is added to PGR1 and treated as fully taxable.
            mCONC("PGR1").Total += mCONC("25").Total

            mCONC("25").Exento = 0
            mCONC("25").Gravado = mCONC("25").Total - mCONC("25").Exento

        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function

#Region "INDEMNIZACION"
    Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR


            Dim mDias_Mes As Integer
            mDias_Mes = System.DateTime.DaysInMonth(Year(mPER.FechaInicial()), Month(mPER.FechaInicial()))


            ' Base days are the current, vacation, SEPD and pending days minus the DIASF, DIASP
            ' and DIASS days: 15 + 0 + 0 + 0 − 1 = 14.
            Dim mDiasBasePrimaV As Double = mCONC("DVIG").Total + mCONC("DVAC").Total + mCONC("SEPD").Total + mCONC("DPEND").Total
            mDiasBasePrimaV -= mCONC("DIASF").Total + mCONC("DIASP").Total + mCONC("DIASS").Total

            ' Without capture the Total keeps its prior value and is still added to PGR1.
            If mCONC("27").Capturado Then

                ' Cap1 is a monthly amount prorated by base days: for company key 008 it is over
                ' 30 days, so 3000 / 30 × 14 = 1400.
                If mTRAB.ClaveCompania.Trim() = "008" Then
                    mCONC("27").Total = mCONC("27").Cap1() / 30 * mDiasBasePrimaV
                Else
                    ' Factor category "C" prorates over 15 days (3000 / 15 × 14 = 2800); any other
                    ' category uses the actual days of the period's starting month.
                    If mTRAB.CategoriaFactor.Trim() = "C" Then
                        mCONC("27").Total = mCONC("27").Cap1() / 15 * mDiasBasePrimaV
                    Else
                        mCONC("27").Total = mCONC("27").Cap1() / mDias_Mes * mDiasBasePrimaV
                    End If
                End If

            End If
            mCONC("PGR1").Total += mCONC("27").Total

            mCONC("27").Exento = 0
            mCONC("27").Gravado = mCONC("27").Total - mCONC("27").Exento
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function
#End Region

End Class
