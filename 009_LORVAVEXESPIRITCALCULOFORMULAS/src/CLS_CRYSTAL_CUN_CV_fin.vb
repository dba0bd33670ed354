' Computes each line item of a final settlement for one worker by reading and writing entries of a
' shared concept collection keyed by string codes. Most methods follow one pattern. When a concept
' is flagged Capturado, its Cap1, Cap2 or Cap3 supplies days or an amount. Otherwise the value is
' derived from SueldoDiario, the settlement dates, saved balances or annual accumulations, then
' split into Exento and Gravado against a cap built from the daily UMA or minimum wage in
' gPARAMS02. Concepts also write into others (PGR1, EX-prefixed exempt totals, DVAC, 21, 40B, 49,
' 53E), so ProcesarCalculoFiniquito runs them in a fixed order. Every method here catches its own
' exceptions and shows a message box instead of rethrowing.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Partial Public Class CLS_CRYSTAL_CUN_CV_fin
    Inherits LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_CRYSTAL_CUN_CV
    Dim OPERACION As String

#Region "section_10"

    ''' <summary>
    ''' Computes concepts 10, 11, 17 and 18 and splits each into exempt and taxable parts. Concept
    ''' 10 is Cap1 units at twice SueldoDiario/8, and 11 is at three times. Concepts 17 and 18 are
    ''' at twice SueldoDiario per unit. The exempt cap is shared: 17 subtracts what EX10 already
    ''' used, and 18 subtracts EX10 and EX17. The blocks must therefore run in this order. The
    ''' mPERIODO and mCONCEPTOSHrs arguments are not read.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTrab As CLS_TRABAJADOR
        Dim mCtos As CLS_COLLECTION_CONCEPTOS

        Try

            mCtos = mCONCEPTOS
            mTrab = mTRABAJADOR

            ' Only 10, 11 and EX10 are cleared here. Because 10 is cleared, its Total stays 0 when
            ' Cap1 and Cap2 are both non-zero or both zero, since neither assignment below then
            ' applies.
            mCtos.Item("10").Total = 0
            mCtos.Item("11").Total = 0

            mCtos.Item("EX10").Total = 0

            Dim mDefDivisorHoXt As Integer
            Dim mMontoExento As Double

            ' The multiplier depends only on concept 10's Cap1 and is reused for the 17 and 18
            ' caps. For example, Cap1 = 6 gives 1 and a cap of 5 daily bases, while Cap1 = 10
            ' gives 2 and a cap of 10 daily bases.
            mDefDivisorHoXt = IIf(mCtos.Item("10").Cap1 < 9, 1, 2)
            If mCtos.Item("10").Capturado Then
                If mCtos.Item("10").Cap1 <> 0 And mCtos.Item("10").Cap2 = 0 Then
                    ' Example: SueldoDiario 400 and Cap1 3 give 400 / 8 * 2 * 3 = 300. When only
                    ' Cap2 is given, it is taken as the amount itself.
                    mCtos.Item("10").Total = (mTrab.SueldoDiario / 8 * 2) * mCtos.Item("10").Cap1
                End If
                If mCtos.Item("10").Cap1 = 0 And mCtos.Item("10").Cap2 <> 0 Then
                    mCtos.Item("10").Total = mCtos.Item("10").Cap2
                End If

                ' The cap uses the daily UMA when the concept's Exento_UMA flag is set and the
                ' minimum wage otherwise. Example: base 100 with multiplier 1 gives a cap of 500.
                mMontoExento = (CDbl(IIf(mCtos.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5) * mDefDivisorHoXt

                ' A worker whose SueldoDiario is at or below the minimum wage gets the whole
                ' amount exempt. Gravado is then 0, and nothing is added to PGR1.
                If mTrab.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    mCtos.Item("EX10").Total = mCtos.Item("10").Total
                    mCtos.Item("10").Exento = mCtos.Item("10").Total
                    mCtos.Item("10").Gravado = mCtos.Item("10").Total - mCtos.Item("10").Exento
                Else
                    ' Otherwise half of the total is exempt, up to the cap, and PGR1 receives the
                    ' same amount that ends up in Gravado. Example with a cap of 500: Total 800
                    ' gives Exento 400 and Gravado 400, while Total 1200 gives 600 > 500, so
                    ' Exento is 500 and Gravado is 700.
                    If mCtos.Item("10").Total / 2 <= mMontoExento Then
                        mCtos.Item("EX10").Total = mCtos.Item("10").Total / 2
                        mCtos.Item("PGR1").Total += mCtos.Item("10").Total / 2
                        mCtos.Item("10").Exento = mCtos.Item("10").Total / 2
                        mCtos.Item("10").Gravado = mCtos.Item("10").Total - mCtos.Item("10").Exento
                    Else
                        mCtos.Item("EX10").Total = mMontoExento
                        mCtos.Item("PGR1").Total += mCtos.Item("10").Total - mMontoExento
                        mCtos.Item("10").Exento = mMontoExento
                        mCtos.Item("10").Gravado = mCtos.Item("10").Total - mCtos.Item("10").Exento
                    End If
                End If
            End If

            ' Concept 11 is always computed from Cap1, even when Cap2 is set. It is fully taxable:
            ' Exento is 0 and the whole amount goes to PGR1. Example: 400 / 8 * 3 * 2 = 300.
            If mCtos.Item("11").Capturado Then
                mCtos.Item("11").Total = (mTrab.SueldoDiario / 8 * 3) * mCtos.Item("11").Cap1
                mCtos.Item("PGR1").Total += mCtos.Item("11").Total

                mCtos.Item("11").Exento = 0
                mCtos.Item("11").Gravado = mCtos.Item("11").Total - mCtos.Item("11").Exento
            End If

            ' Concept 17 is not cleared at the top. When neither of its Cap1/Cap2 conditions
            ' holds, Total keeps whatever value it already had.
            If mCtos.Item("17").Capturado Then
                If mCtos.Item("17").Cap1 <> 0 And mCtos.Item("17").Cap2 = 0 Then
                    ' Example: SueldoDiario 400 and Cap1 1 give 400 * 2 * 1 = 800.
                    mCtos.Item("17").Total = (mTrab.SueldoDiario * 2) * mCtos.Item("17").Cap1
                End If
                If mCtos.Item("17").Cap1 = 0 And mCtos.Item("17").Cap2 <> 0 Then
                    mCtos.Item("17").Total = mCtos.Item("17").Cap2
                End If

                mMontoExento = (CDbl(IIf(mCtos.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5) * mDefDivisorHoXt

                If mTrab.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    mCtos.Item("EX17").Total = mCtos.Item("17").Total
                    mCtos.Item("17").Exento = mCtos.Item("17").Total
                    mCtos.Item("17").Gravado = mCtos.Item("17").Total - mCtos.Item("17").Exento
                Else
                    ' EX10 counts against the same cap. Example: cap 500, EX10 300 and a 17 Total
                    ' of 600 give 300 + 300 > 500. So EX17 = 500 - 300 = 200, Gravado = 400, and
                    ' PGR1 grows by 400.
                    If (mCtos.Item("17").Total / 2 + mCtos.Item("EX10").Total) <= mMontoExento Then
                        mCtos.Item("EX17").Total = mCtos.Item("17").Total / 2
                        mCtos.Item("PGR1").Total += mCtos.Item("17").Total / 2
                        mCtos.Item("17").Exento = mCtos.Item("17").Total / 2
                        mCtos.Item("17").Gravado = mCtos.Item("17").Total - mCtos.Item("17").Exento
                    Else
                        mCtos.Item("EX17").Total = mMontoExento - mCtos.Item("EX10").Total
                        mCtos.Item("PGR1").Total += mCtos.Item("17").Total - mCtos.Item("EX17").Total
                        mCtos.Item("17").Exento = mMontoExento - mCtos.Item("EX10").Total
                        mCtos.Item("17").Gravado = mCtos.Item("17").Total - mCtos.Item("17").Exento
                    End If
                End If
            End If


            If mCtos.Item("18").Capturado Then
                If mCtos.Item("18").Cap1 <> 0 And mCtos.Item("18").Cap2 = 0 Then
                    mCtos.Item("18").Total = (mTrab.SueldoDiario * 2) * mCtos.Item("18").Cap1
                End If
                If mCtos.Item("18").Cap1 = 0 And mCtos.Item("18").Cap2 <> 0 Then
                    mCtos.Item("18").Total = mCtos.Item("18").Cap2
                End If

                mMontoExento = (CDbl(IIf(mCtos.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5) * mDefDivisorHoXt

                If mTrab.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    mCtos.Item("EX18").Total = mCtos.Item("18").Total
                    mCtos.Item("18").Exento = mCtos.Item("18").Total
                    mCtos.Item("18").Gravado = mCtos.Item("18").Total - mCtos.Item("18").Exento
                Else
                    ' Both EX10 and EX17 are subtracted from this concept's cap. Example: cap 500,
                    ' EX10 200, EX17 100 and an 18 Total of 600 give 300 + 300 > 500. So EX18 =
                    ' 200 and Gravado = 400.
                    If (mCtos.Item("18").Total / 2 + mCtos.Item("EX10").Total + mCtos.Item("EX17").Total) <= mMontoExento Then
                        mCtos.Item("EX18").Total = mCtos.Item("18").Total / 2
                        mCtos.Item("PGR1").Total += mCtos.Item("18").Total / 2
                        mCtos.Item("18").Exento = mCtos.Item("18").Total / 2
                        mCtos.Item("18").Gravado = mCtos.Item("18").Total - mCtos.Item("18").Exento
                    Else
                        mCtos.Item("EX18").Total = mMontoExento - mCtos.Item("EX10").Total - mCtos.Item("EX17").Total
                        mCtos.Item("PGR1").Total += mCtos.Item("18").Total - mCtos.Item("EX18").Total
                        mCtos.Item("18").Exento = mMontoExento - mCtos.Item("EX10").Total - mCtos.Item("EX17").Total
                        mCtos.Item("18").Gravado = mCtos.Item("18").Total - mCtos.Item("18").Exento
                    End If
                End If
            End If


        Catch ex As Exception
            ' After an error the totals already written remain in the collection, and the function
            ' returns without a value.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try

    End Function



#End Region

#Region "section_19"

    ''' <summary>
    ''' Computes concept 19 as days * SueldoDiario * gPARAMS02.PrimaDominical. The exempt part is
    ''' capped at one daily UMA or minimum wage per day. Cap2 takes precedence over Cap1, and only
    ''' the Cap1 path checks the exclusion lists.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTrab As CLS_TRABAJADORc
        Dim mCtos As CLS_COLLECTION_CONCEPTOS


        Try

            mTrab = mTRABAJADOR
            mCtos = mCONCEPTOS

            ' The block is entered when either count is non-zero or the concept is flagged. With
            ' both counts zero, neither inner branch runs and the totals stay as they were.
            If mCtos.Item("19").Cap1 <> 0 Or mCtos.Item("19").Cap2 <> 0 Or mCtos.Item("19").Capturado Then
                '=============================================================
                'SE ESTA CAPTURANDO PRIMA DOMINICAL EXTRAORDINARIA
                '=============================================================
                If mCtos.Item("19").Cap2 <> 0 Then
                    ' Example: Cap2 2, SueldoDiario 400 and PrimaDominical 0.25 give 200, against
                    ' a cap of 2 * 120 = 240, so all of it is exempt. With SueldoDiario 600 the
                    ' Total is 300 > 240, so EX19 is 240, Gravado is 60 and PGR1 grows by 60.
                    mCtos.Item("19").Total = (mCtos.Item("19").Cap2 * mTrab.SueldoDiario) * gPARAMS02.PrimaDominical
                    Dim mExentoHoXDom As Double
                    mExentoHoXDom = IIf(mCtos.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If mCtos.Item("19").Total > mExentoHoXDom * mCtos.Item("19").Cap2 Then
                        mCtos.Item("EX19").Total = mExentoHoXDom * mCtos.Item("19").Cap2
                        mCtos.Item("PGR1").Total += (mCtos.Item("19").Total - (mExentoHoXDom * mCtos.Item("19").Cap2))
                        mCtos.Item("19").Exento = mExentoHoXDom * mCtos.Item("19").Cap2
                        mCtos.Item("19").Gravado = mCtos.Item("19").Total - mCtos.Item("19").Exento
                    Else
                        mCtos.Item("EX19").Total = mCtos.Item("19").Total
                        mCtos.Item("19").Exento = mCtos.Item("19").Total
                        mCtos.Item("19").Gravado = mCtos.Item("19").Total - mCtos.Item("19").Exento
                    End If
                    '=============================================================
                    'SE ESTA CAPTURANDO PRIMA DOMINICAL ORDINARIAS
                    '=============================================================
                ElseIf mCtos.Item("19").Cap1 <> 0 Then
                    ' A worker is excluded when the trimmed worker type, department key or
                    ' position key occurs anywhere inside the matching parameter string. A
                    ' non-zero InStr position counts as True, so this is a substring match. A
                    ' Sunday rest day also excludes the worker. On exclusion, Capturado is cleared
                    ' and control jumps to Salir with the totals untouched.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTrab.TipoTrabajador.Trim) Then
                        mCtos.Item("19").Capturado = False
                        GoTo Salir
                    ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTrab.ClaveDepartamento.Trim) Then
                        mCtos.Item("19").Capturado = False
                        GoTo Salir
                    ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTrab.ClavePuesto.Trim) Then
                        mCtos.Item("19").Capturado = False
                        GoTo Salir
                    ElseIf mTrab.Descanso1.Trim = "DOMINGO" Or mTrab.Descanso2.Trim = "DOMINGO" Then
                        mCtos.Item("19").Capturado = False
                        GoTo Salir
                    End If

                    mCtos.Item("19").Total = (mCtos.Item("19").Cap1 * mTrab.SueldoDiario) * gPARAMS02.PrimaDominical
                    Dim mExentoHoXDom As Double
                    mExentoHoXDom = IIf(mCtos.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If mCtos.Item("19").Total > mExentoHoXDom * mCtos.Item("19").Cap1 Then
                        mCtos.Item("EX19").Total = mExentoHoXDom * mCtos.Item("19").Cap1
                        mCtos.Item("PGR1").Total += (mCtos.Item("19").Total - (mExentoHoXDom * mCtos.Item("19").Cap1))
                        mCtos.Item("19").Exento = mExentoHoXDom * mCtos.Item("19").Cap1
                        mCtos.Item("19").Gravado = mCtos.Item("19").Total - mCtos.Item("19").Exento
                    Else
                        mCtos.Item("EX19").Total = mCtos.Item("19").Total
                        mCtos.Item("19").Exento = mCtos.Item("19").Total
                        mCtos.Item("19").Gravado = mCtos.Item("19").Total - mCtos.Item("19").Exento
                    End If
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try

' The label sits after End Try. A GoTo from the exclusion checks therefore leaves the Try block
' and skips every remaining statement.
Salir:
    End Function
#End Region

#Region "section_20"
    ''' <summary>
    ''' Computes concept 20A, the vacation days and amount owed at separation, and records the days
    ''' in DVAC. It can also pre-fill concept 21 so that p_21_PRIMA_VACACIONAL_FIN_ takes its
    ''' captured path. There are three cases: a captured value, a proportional count since the last
    ''' anniversary, or a table lookup by years of service for settlement key F09. mPERIODO is not
    ''' read.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Dim mTrab As CLS_TRABAJADORc
        Dim mCtos As CLS_COLLECTION_CONCEPTOS


        Try

            mTrab = mTRABAJADOR
            mCtos = mCONCEPTOS
            ' For a captured value, Cap1 counts days paid at SueldoDiario, and Cap2 is used as an
            ' amount when Cap1 is 0. The result is fully taxable and added to PGR1.
            If mCtos.Item("20A").Capturado Then
                If mCtos.Item("20A").Cap1 <> 0 Then
                    mCtos.Item("20A").Total = mCtos.Item("20A").Cap1 * mTrab.SueldoDiario
                Else
                    mCtos.Item("20A").Total = mCtos.Item("20A").Cap2
                End If
                mCtos.Item("PGR1").Total += mCtos.Item("20A").Total

                mCtos.Item("20A").Exento = 0
                mCtos.Item("20A").Gravado = mCtos.Item("20A").Total - mCtos.Item("20A").Exento
            Else
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    ' Concept 21's capture is cleared so that the block near the end can refill it
                    ' with this concept's day count.
                    mCONCEPTOS.Item("21").Cap1 = 0
                    mCONCEPTOS.Item("21").Capturado = False

                    Dim mVA_DIF As Double
                    mVA_DIF = 0

                    Dim mFechaAnive As Date
                    ' The window starts at the latest anniversary of the hire date. If the
                    ' separation date falls before that anniversary, the start moves back one
                    ' year, so the window never begins after the separation.
                    mFechaAnive = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                    If mFINIQUITO.FechaBaja < mFechaAnive Then
                        mFechaAnive = DateAdd(DateInterval.Year, -1, mFechaAnive)
                    End If

                    Dim mDiasProp As Integer
                    ' DateDiff plus one counts both ends. Example: 1 March to 31 May gives 91 + 1
                    ' = 92 days.
                    mDiasProp = DateDiff(DateInterval.Day, mFechaAnive, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                    Dim mFactor As Double
                    ' Example: PrestacionVacaciones 12 and 92 days give 12 / 365 * 92 = 3.0247
                    ' days. At SueldoDiario 400 that is 1209.86.
                    mFactor = mTrab.PrestacionVacaciones / 365

                    Dim mDiasPropIncVA_DIF As Double
                    mDiasPropIncVA_DIF = mVA_DIF

                    mDiasPropIncVA_DIF += mFactor * mDiasProp

                    Dim mMontoPropIncVA_DIF As Double
                    mMontoPropIncVA_DIF = mDiasPropIncVA_DIF * mTrab.SueldoDiario

                    Dim mMonto As Double

                    mMonto = mCtos.Item("20A").Total
                    Dim mPorcentaje As Double
                    mPorcentaje = mTrab.PrestacionPrimaVacacional / 100
                    ' Cap1 keeps the fractional day count unrounded. That value later becomes DVAC
                    ' and, through the block below, concept 21's Cap1.
                    mCtos.Item("20A").Cap1 = mDiasPropIncVA_DIF
                    mCtos.Item("20A").Total = mMontoPropIncVA_DIF

                    mCtos.Item("PGR1").Total += mMontoPropIncVA_DIF

                    mCtos.Item("20A").Exento = 0
                    mCtos.Item("20A").Gravado = mCtos.Item("20A").Total - mCtos.Item("20A").Exento
                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    mCONCEPTOS.Item("21").Cap1 = 0
                    mCONCEPTOS.Item("21").Capturado = False

                    Dim mDiasProp As Integer
                    ' Years of service are the inclusive day count integer-divided by 365, with a
                    ' floor of 1. For example, 200 days gives 0, raised to 1, and 800 days gives
                    ' 2.
                    mDiasProp = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1

                    mDiasProp = mDiasProp \ 365
                    mDiasProp = Decimal.Truncate(mDiasProp)
                    mDiasProp = IIf(mDiasProp <= 0, 1, mDiasProp)

                    Dim mVacacionesDif As Double
                    mVacacionesDif = 0

                    Dim dtVacacionesDif As Data.DataTable
                    Dim drVacacionesDif As Data.DataRow

                    ' The lookup reads VACACIONES_DIF from the first returned row, using 0 when
                    ' the field is DBNull or no table comes back. Unlike the proportional path,
                    ' this path adds nothing to PGR1.
                    dtVacacionesDif = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania,
                                                 "SAE",
                                                 "SA",
                                                 mDiasProp)
                    If Not dtVacacionesDif Is Nothing Then
                        drVacacionesDif = dtVacacionesDif.Rows(0)
                        mVacacionesDif = IIf(Not IsDBNull(drVacacionesDif.Item("VACACIONES_DIF")), _
                           drVacacionesDif.Item("VACACIONES_DIF"), _
                           0)
                    End If

                    mCtos.Item("20A").Cap1 = mVacacionesDif
                    mCtos.Item("20A").Total = mVacacionesDif * mTrab.SueldoDiario
                    mCtos.Item("20A").Exento = 0
                    mCtos.Item("20A").Gravado = mCtos.Item("20A").Total - mCtos.Item("20A").Exento


                End If
            End If

            ' DVAC is set from 20A.Cap1 on every path, including the captured one.
            ' p_45A_ComplementoVales_FIN_ adds DVAC into its day count later.
            mCONCEPTOS.Item("DVAC").Total = mCtos.Item("20A").Cap1

            ' Concept 21 is filled only when it has no Cap3, no capture flag and no Cap1. The
            ' non-captured paths above clear 21 first, so there it is always filled with 20A's
            ' days. In the captured path an existing 21 capture is kept.
            If mCONCEPTOS.Item("21").Cap3 = 0 And _
                    mCONCEPTOS.Item("21").Capturado = False Then
                If mCONCEPTOS.Item("21").Cap1 = 0 And _
                        mCONCEPTOS.Item("21").Capturado = False Then
                    mCONCEPTOS.Item("21").Cap1 = mCtos.Item("20A").Cap1
                    mCONCEPTOS.Item("21").Capturado = True
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept 20B from a remaining vacation balance in days times SueldoDiario. The
    ''' balance comes from the captured Cap1, or, when PagaVac is "SI", from the gdtVACACIONESSALDOS
    ''' row for the worker key. The amount is fully taxable and is not added to PGR1.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Dim mTrab As CLS_TRABAJADORc
        Dim mCtos As CLS_COLLECTION_CONCEPTOS
        Dim mFini As CLS_FINIQUITO

        Try

            mCtos = mCONCEPTOS
            mTrab = mTRABAJADOR

            mFini = mFINIQUITO

            Dim dtVacacionesSaldos() As Data.DataRow
            ' These locals are Integer. A fractional Cap1 or table value is therefore rounded on
            ' assignment, and VB rounds halves to the even number, so 2.5 becomes 2.
            Dim mVACACIONES_SALDOS As Integer = 0
            Dim mVACACIONES_PRESTACION As Integer = 0
            Dim mVACACIONES_DURACION As Integer = 0

            If mCtos.Item("20B").Capturado Then
                mVACACIONES_SALDOS = mCtos.Item("20B").Cap1
            Else
                If mFini.PagaVac = "SI" Then
                    ' Only the first matching row is used. With PagaVac other than "SI", or no
                    ' matching row, the balance stays 0 and the concept's Total becomes 0.
                    dtVacacionesSaldos = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & mFini.ClaveTrabajador & "'")
                    If dtVacacionesSaldos.Length > 0 Then
                        mVACACIONES_SALDOS = dtVacacionesSaldos(0).Item("SALDO")
                        mVACACIONES_PRESTACION = dtVacacionesSaldos(0).Item("PRESTACION")
                        mVACACIONES_DURACION = dtVacacionesSaldos(0).Item("DURACION")
                        mCtos.Item("20B").Cap1 = mVACACIONES_SALDOS
                        mCtos.Item("20B").Cap2 = mVACACIONES_PRESTACION
                        mCtos.Item("20B").Cap3 = mVACACIONES_DURACION
                    End If
                End If
            End If

            ' The locals are written back unconditionally. On the captured path this stores the
            ' rounded Cap1 and resets Cap2 and Cap3 to 0.
            mCtos.Item("20B").Cap1 = mVACACIONES_SALDOS
            mCtos.Item("20B").Cap2 = mVACACIONES_PRESTACION
            mCtos.Item("20B").Cap3 = mVACACIONES_DURACION

            ' Example: a balance of 5 days at SueldoDiario 400 gives 2000, with Exento 0.
            mCtos.Item("20B").Total = mVACACIONES_SALDOS * mTrab.SueldoDiario
            mCtos.Item("20B").Exento = 0
            mCtos.Item("20B").Gravado = mCtos.Item("20B").Total


        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try

    End Function

#End Region

#Region "section_21"
    ''' <summary>
    ''' Chooses between the captured and proportional calculations of concept 21. Because
    ''' p_20A_VacacionesProporcion normally marks 21 as captured with its day count, it has to run
    ''' before this method for that value to be used.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mTrab As CLS_TRABAJADORc
        Dim mCtos As CLS_COLLECTION_CONCEPTOS
        Dim mCtosAnuales As CLS_COLLECTION_CONCEPTOS
        Dim mPer As CLS_PERIODO

        Try

            mCtos = mCONCEPTOS
            mCtosAnuales = mCONCEPTOSANUALES
            mTrab = mTRABAJADOR
            mPer = mPERIODO

            '=============================================================
            ' SELECCIONAMOS EL TIPO DE PROCESO
            ' CAPTURA O PROPORCIONAL
            '=============================================================
            If mCtos.Item("21").Capturado Or mCtos.Item("21").Cap3 <> 0 Then
                p_21_PRIMA_VACACIONAL_CAPTURADA_(mTrab, mPer, mCtos, mCtosAnuales)
            Else
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTrab, mPer, mCtos, mCtosAnuales)
            End If


        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try

    End Function

#End Region
#Region "section_30"

    ''' <summary>
    ''' Computes concept 30 and splits it into exempt and taxable parts. The amount comes from a
    ''' capture, from a days-worked proportion of PrestacionAguinaldo in the separation year, or,
    ''' for settlement key F09, from a table lookup by years of service. The exempt cap is 30 daily
    ''' bases minus the EX30 already accumulated in the year, taken from mANUALES.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Dim mTrab As CLS_TRABAJADOR
        Dim mCtos As CLS_COLLECTION_CONCEPTOS
        Dim mExentoAguinaldo As Double

        Try

            mCtos = mCONCEPTOS
            mTrab = mTRABAJADOR

            ' Here Cap1 is taken as an amount, not a day count. Cap2 is used when Cap1 is 0, and
            ' the Total is 0 when both are 0.
            If mCtos.Item("30").Capturado Then
                If mCtos.Item("30").Cap1 <> 0 Then
                    mCtos.Item("30").Total = mCtos.Item("30").Cap1
                ElseIf mCtos.Item("30").Cap2 <> 0 Then
                    mCtos.Item("30").Total = mCtos.Item("30").Cap2
                Else
                    mCtos.Item("30").Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    'Aguinaldo proporcional

                    Dim mAñoActual As Date
                    ' Counting starts on 1 January of the separation date's year, or on the hire date
                    ' if that is later.
                    mAñoActual = "01/01/" & mFINIQUITO.FechaBaja.Year.ToString
                    ' The "01/01/" string above converts to 1 January whatever day/month order the
                    ' culture uses, because both parts are 01.
                    If mFINIQUITO.FechaIngreso >= mAñoActual Then
                        mAñoActual = mFINIQUITO.FechaIngreso
                    End If


                    Dim mDiasProp As Integer
                    Dim mDiasAus As Integer
                    Dim mFactor As Double
                    Dim mDias As Integer
                    Dim mMonto As Double
                    Dim sFiltro As String
                    Dim mAusentismos As Data.DataTable


                    mAusentismos = mTrab.GetAusentismos

                    If Not mAusentismos Is Nothing Then
                        ' Dates go inside # delimiters in month/day/year order because
                        ' DataTable.Select date literals are parsed in the invariant format. Only
                        ' absence types F, P, X and S reduce the count. With no absence table,
                        ' mDiasAus stays 0.
                        sFiltro = "(fecha_ausentismo>=#" & Format(mAñoActual, "MM/dd/yyyy") & "#) AND " & _
                                  "(fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " & _
                                  "(tipo_ausentismo IN ('F','P','X','S'))"

                        mDiasAus = mAusentismos.Select(sFiltro).Length
                    End If

                    ' Example: 1 January to 31 March in a non-leap year is 90 days. Two absences
                    ' leave 88, and with PrestacionAguinaldo 15 that gives 15 / 365 * 88 = 3.616
                    ' days, or 1446.58 at SueldoDiario 400.
                    mDiasProp = DateDiff(DateInterval.Day, mAñoActual, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                    mDiasProp = mDiasProp - mDiasAus
                    mFactor = mTrab.PrestacionAguinaldo / 365
                    mDias = mDiasProp
                    mMonto = (mFactor * mDias) * mTrab.SueldoDiario
                    ' After this, Cap3 holds the counted days, Cap1 the resulting days of pay, and
                    ' Total the amount.
                    mCtos.Item("30").Cap3 = mDiasProp


                    mCtos.Item("30").Cap1 = mFactor * mDias
                    mCtos.Item("30").Total = mMonto


                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    'Si el trbajador es eventual del campo se calculan los dias con la tabla de aguinaldos diferentes
                    Dim mDiasProp As Integer
                    ' Years use the same rule as in p_20A: inclusive days \ 365, at least 1.
                    ' mAguinaldo is Integer, so a fractional AGUINALDO_DIF is rounded before it is
                    ' multiplied by SueldoDiario.
                    mDiasProp = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1

                    mDiasProp = mDiasProp \ 365
                    mDiasProp = Decimal.Truncate(mDiasProp)
                    mDiasProp = IIf(mDiasProp <= 0, 1, mDiasProp)

                    Dim mAguinaldo As Integer
                    mAguinaldo = 0

                    Dim dtAguinaldos As Data.DataTable
                    Dim drAguinaldos As Data.DataRow

                    dtAguinaldos = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania,
                                                 "SAE",
                                                 "SA",
                                                 mDiasProp)

                    If Not dtAguinaldos Is Nothing Then
                        drAguinaldos = dtAguinaldos.Rows(0)
                        mAguinaldo = IIf(Not IsDBNull(drAguinaldos.Item("AGUINALDO_DIF")), _
                                   drAguinaldos.Item("AGUINALDO_DIF"), _
                                   0)
                    End If

                    mCtos.Item("30").Cap1 = mAguinaldo
                    mCtos.Item("30").Total = mAguinaldo * mTrab.SueldoDiario
                End If

            End If

            Dim mPGE As Double


            ' Example: a daily base of 100 gives 3000. With 1000 already accumulated in EX30 this
            ' year, 2000 remains exempt, and any negative remainder is raised to 0.
            mPGE = IIf(mCtos.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

            mExentoAguinaldo = mPGE
            mExentoAguinaldo -= mANUALES.Item("EX30").AcumuladoAnual

            mExentoAguinaldo = IIf(mExentoAguinaldo < 0, 0, mExentoAguinaldo)
            ' Continuing the example, a Total of 2500 gives Exento 2000 and Gravado 500, and a
            ' Total of 1500 is fully exempt. A remaining cap of 0 makes the whole amount taxable.
            ' Concept 30 adds nothing to PGR1.
            If mCtos.Item("30").Total > mExentoAguinaldo And mExentoAguinaldo > 0 Then
                mCtos.Item("EX30").Total = mExentoAguinaldo
                mCtos.Item("30").Exento = mExentoAguinaldo
                mCtos.Item("30").Gravado = mCtos.Item("30").Total - mCtos.Item("30").Exento
            ElseIf mCtos.Item("30").Total <= mExentoAguinaldo And mExentoAguinaldo > 0 Then
                mCtos.Item("EX30").Total = mCtos.Item("30").Total
                mCtos.Item("30").Exento = mCtos.Item("30").Total
                mCtos.Item("30").Gravado = mCtos.Item("30").Total - mCtos.Item("30").Exento
            ElseIf mExentoAguinaldo = 0 Then
                mCtos.Item("EX30").Total = 0
                mCtos.Item("30").Exento = 0
                mCtos.Item("30").Gravado = mCtos.Item("30").Total - mCtos.Item("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try

    End Function


#End Region

#Region "section 32"
    ''' <summary>
    ''' Sets Cap1 (days) and Total for concept 32. Settlement key F05 uses Cap3 as the daily rate in
    ''' place of SueldoDiario. The other keys use SueldoDiario or the captured values. mPERIODO is
    ''' not read.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Dim mCto32 As CLS_CONCEPTO


        Try

            mCto32 = mCONCEPTOS.Item("32")

            ' ClaveFiniquito is compared here without Trim, unlike in p_20A and p_30. A captured
            ' F05 settlement skips this branch and falls to the last one.
            If mCto32.Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                If mCto32.Cap1 <> 0 Then
                    mCto32.Total = mCto32.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCto32.Cap2 <> 0 Then
                    mCto32.Total = mCto32.Cap2
                ElseIf mCto32.Cap3 <> 0 Then
                    mCto32.Total = mCto32.Cap3
                Else
                    mCto32.Total = 0
                End If

            ElseIf mFINIQUITO.ClaveFiniquito <> "F05" Then
                ' The first non-zero source wins: AntiguedadMonto, then IndemnizacionMeses (30
                ' days each), then IndeminizacionDias, then AntiguedadDias. Example: 3 months at
                ' 400 gives 90 days and 36000. When all are zero, Cap1 and Total keep their
                ' earlier values.
                If mFINIQUITO.AntiguedadMonto <> 0 Then
                    mCto32.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                    mCto32.Total = mFINIQUITO.AntiguedadMonto
                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    mCto32.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    mCto32.Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                    'ojo si alguna vez se llega a usar antigüedad en meses, no valida el exento
                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                    mCto32.Cap1 = mFINIQUITO.IndeminizacionDias
                    mCto32.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                    mCto32.Cap1 = mFINIQUITO.AntiguedadDias
                    mCto32.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                End If
            Else
                ' Same precedence, but Cap3 must already hold the daily rate, since it divides the
                ' amount and multiplies the days. Example: Cap3 350 and AntiguedadDias 45 give
                ' 15750.
                If mFINIQUITO.AntiguedadMonto <> 0 Then
                    mCto32.Cap1 = mFINIQUITO.AntiguedadMonto / mCto32.Cap3
                    mCto32.Total = mFINIQUITO.AntiguedadMonto
                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    mCto32.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    mCto32.Total = mFINIQUITO.IndemnizacionMeses * 30 * mCto32.Cap3 'el objetivo de esta parte es pr si en un futuro se pone en algun finiquito antiguedad en meses
                    'sin validar exento
                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                    mCto32.Cap1 = mFINIQUITO.IndeminizacionDias
                    mCto32.Total = mFINIQUITO.IndeminizacionDias * mCto32.Cap3
                ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                    mCto32.Cap1 = mFINIQUITO.AntiguedadDias
                    mCto32.Total = mFINIQUITO.AntiguedadDias * mCto32.Cap3
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept 32A from a years factor and stores the result as fully taxable. The factor
    ''' comes from the captured Cap1, or from AntiguedadDias / 365 rounded up when its fraction is
    ''' at least 0.49. Settlement key F03, or a worker Antiguedad of 15 or more, triggers the
    ''' day-based recomputation. That recomputation overrides a captured Total.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO,
   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
   ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try

            Dim mTopeExento32A As Double
            mTopeExento32A = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim cfactorDeAños As Double

            ' A captured Cap2 is taken as Total. Cap1 holds the factor, which the block below may
            ' use to replace both values.
            If mCONCEPTOS.Item("32A").Capturado Then
                cfactorDeAños = mCONCEPTOS.Item("32A").Cap1
                mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
            Else
                cfactorDeAños = mFINIQUITO.AntiguedadDias
                cfactorDeAños = cfactorDeAños / 365
                ' Example: 2005 days gives 5.493, whose fraction 0.493 is at least 0.49, so the
                ' factor is 6. By contrast, 1900 days gives 5.205, whose fraction is below 0.49,
                ' so the factor stays 5.205 unrounded.
                If cfactorDeAños - Decimal.Truncate(cfactorDeAños) >= 0.49 Then
                    cfactorDeAños = Decimal.Truncate(cfactorDeAños) + 1
                Else
                    cfactorDeAños = mFINIQUITO.AntiguedadDias / 365
                End If
            End If
            ' When both conditions hold, the second block repeats the same assignment. Example:
            ' factor 6 and Antiguedad 2 give Cap1 = 6 * 2 * 365 = 4380, and Total = 4380 *
            ' SueldoDiario.
            If cfactorDeAños > 0 Then
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    mCONCEPTOS.Item("32A").Cap1 = cfactorDeAños * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
                If mTRABAJADOR.Antiguedad >= 15 Then
                    mCONCEPTOS.Item("32A").Cap1 = cfactorDeAños * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
            End If

            mCONCEPTOS.Item("32A").Exento = 0
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Concept 32B takes its captured Cap1 as Total. When not captured, Total is left as it was,
    ''' and no exempt split is made here.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCtos As CLS_COLLECTION_CONCEPTOS

        Try


            mCtos = mCONCEPTOS

            If mCtos.Item("32B").Capturado Then
                mCtos.Item("32B").Total = mCtos.Item("32B").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try

    End Function
#End Region


#Region "section_33"
    ''' <summary>
    ''' Computes concept 33 with a daily base limited to twice the UMA or minimum wage, chosen by
    ''' the AplicaUma flag. A captured Cap1 counts days at that base and a captured Cap2 is an
    ''' amount. Otherwise settlement key F03 or an Antiguedad of 15 or more uses PrimaAntiguedad
    ''' days per rounded year. No exempt split is done here.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Dim mTopeExentoPDT As Double

        Try


            mTopeExentoPDT = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            If mCONCEPTOS.Item("33").Capturado Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then

                    ' Example: a cap of 100 and SueldoDiario 600 make the base 200. Cap1 30 then
                    ' gives 6000.
                    If mTRABAJADOR.SueldoDiario > (mTopeExentoPDT * 2) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (mTopeExentoPDT * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If
            Else

                ' Years round up when the fraction is at least 0.49 and truncate otherwise: 7.5
                ' becomes 8, and 7.3 becomes 7. The F03 and Antiguedad blocks compute identical
                ' values, so when both apply the second overwrite changes nothing.
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    Dim mAños As Double

                    mAños = mFINIQUITO.Antiguedad
                    If mAños - Decimal.Truncate(mAños) >= 0.49 Then
                        mAños = Decimal.Truncate(mAños) + 1
                    Else
                        mAños = Decimal.Truncate(mAños)
                    End If

                    If mTRABAJADOR.SueldoDiario > (mTopeExentoPDT * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        ' Example: base 200, PrimaAntiguedad 12 and 8 years give 19200. Cap1
                        ' stores PrimaAntiguedad, not the total days.
                        mCONCEPTOS.Item("33").Total = (mTopeExentoPDT * 2) * mFINIQUITO.PrimaAntiguedad * mAños
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mAños
                    End If
                End If
                If mTRABAJADOR.Antiguedad >= 15 Then
                    Dim mAños As Double

                    mAños = mFINIQUITO.Antiguedad
                    If mAños - Decimal.Truncate(mAños) >= 0.49 Then
                        mAños = Decimal.Truncate(mAños) + 1
                    Else
                        mAños = Decimal.Truncate(mAños)
                    End If

                    If mTRABAJADOR.SueldoDiario > (mTopeExentoPDT * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (mTopeExentoPDT * 2) * mFINIQUITO.PrimaAntiguedad * mAños
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mAños
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try

    End Function
#End Region


#Region "section_40"


    ''' <summary>
    ''' Concept 40B takes Cap1 as Total when captured and is always fully taxable.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCtos As CLS_COLLECTION_CONCEPTOS


        Try


            mCtos = mCONCEPTOS

            If mCtos.Item("40B").Capturado Then
                mCtos.Item("40B").Total = mCtos.Item("40B").Cap1
            End If

            ' This addition runs whether or not the concept is captured. A Total left in 40B by an
            ' earlier step is therefore added to PGR1 too.
            mCtos.Item("PGR1").Total += mCtos.Item("40B").Total

            mCtos.Item("40B").Exento = 0
            mCtos.Item("40B").Gravado = mCtos.Item("40B").Total - mCtos.Item("40B").Exento

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try

    End Function


#End Region

#Region "section_41"
    ''' <summary>
    ''' For captured concept 41A, Cap2 takes precedence over Cap1 as the amount, and the result is
    ''' also copied into 53E. PGR1 always receives 41A's Total, and Exento is 0.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCtos As CLS_COLLECTION_CONCEPTOS

        Try

            mCtos = mCONCEPTOS

            If mCtos.Item("41A").Capturado Then
                If mCtos.Item("41A").Cap2 <> 0 Then
                    mCtos.Item("41A").Total = mCtos.Item("41A").Cap2
                Else
                    mCtos.Item("41A").Total = mCtos.Item("41A").Cap1
                End If
                mCtos.Item("53E").Total = mCtos.Item("41A").Total
            End If

            mCtos.Item("PGR1").Total += mCtos.Item("41A").Total

            mCtos.Item("41A").Exento = 0
            mCtos.Item("41A").Gravado = mCtos.Item("41A").Total - mCtos.Item("41A").Exento

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Computes concept 41C as Cap1 days times SueldoDiario and overwrites concept 40B with the
    ''' same amount. In ProcesarCalculoFiniquito, p_40B runs before this method, so the PGR1
    ''' addition made there used 40B's earlier value. The 41C Total is added to PGR1 separately
    ''' here.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCtos As CLS_COLLECTION_CONCEPTOS
        Dim mTrab As CLS_TRABAJADORc
        Try

            mCtos = mCONCEPTOS
            mTrab = mTRABAJADOR

            If mCtos.Item("41C").Capturado Then
                mCtos.Item("41C").Total = mCtos.Item("41C").Cap1 * mTrab.SueldoDiario
                mCtos.Item("40B").Total = mCtos.Item("41C").Total
                mCtos.Item("40B").Exento = 0
                mCtos.Item("40B").Gravado = mCtos.Item("40B").Total - mCtos.Item("40B").Exento
            End If

            mCtos.Item("PGR1").Total += mCtos.Item("41C").Total

            mCtos.Item("41C").Exento = 0
            mCtos.Item("41C").Gravado = mCtos.Item("41C").Total - mCtos.Item("41C").Exento

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try

    End Function


#End Region

#Region "section_44"
    ''' <summary>
    ''' Computes concept 44 as a fully exempt amount and sets EX44 to the same value. A captured
    ''' value uses the first non-zero of Cap1, Cap2 or Cap3. Otherwise the balance keyed "54" plus
    ''' concept 42's Total is used. p_44A adds to EX44, so this method has to run first.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mCto44 As CLS_CONCEPTO

        Try

            mCto44 = mCONCEPTOS.Item("44")

            If mCto44.Capturado Then
                If mCto44.Cap1 <> 0 Then
                    mCto44.Total = mCto44.Cap1

                ElseIf mCto44.Cap2 <> 0 Then
                    mCto44.Total = mCto44.Cap2
                ElseIf mCto44.Cap3 <> 0 Then
                    mCto44.Total = mCto44.Cap3
                Else
                    mCto44.Total = 0
                End If
                mCto44.Exento = mCto44.Total

                mCONCEPTOS.Item("EX44").Total = mCto44.Exento
            Else
                ' With no "54" balance, concept 42's Total is added on top of whatever Total and
                ' Exento already hold.
                If Not mSALDOS.Item("54") Is Nothing Then
                    mCto44.Total = mSALDOS.Item("54").Saldo
                    mCto44.Exento = mSALDOS.Item("54").Saldo
                End If
                mCto44.Total += mCONCEPTOS.Item("42").Total
                mCto44.Exento += mCONCEPTOS.Item("42").Total

                mCONCEPTOS.Item("EX44").Total = mCto44.Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Computes concept 44A the same way as p_44, using the "54A" balance. It adds to EX44 instead
    ''' of assigning it, so that EX44 ends up as the sum of both exempt amounts.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mCto44A As CLS_CONCEPTO

        Try

            mCto44A = mCONCEPTOS.Item("44A")

            If mCto44A.Capturado Then
                If mCto44A.Cap1 <> 0 Then
                    mCto44A.Total = mCto44A.Cap1

                ElseIf mCto44A.Cap2 <> 0 Then
                    mCto44A.Total = mCto44A.Cap2
                ElseIf mCto44A.Cap3 <> 0 Then
                    mCto44A.Total = mCto44A.Cap3
                Else
                    mCto44A.Total = 0
                End If
                mCto44A.Exento = mCto44A.Total

                mCONCEPTOS.Item("EX44").Total += mCto44A.Exento
            Else
                If Not mSALDOS.Item("54A") Is Nothing Then
                    mCto44A.Total = mSALDOS.Item("54A").Saldo
                    mCto44A.Exento = mSALDOS.Item("54A").Saldo
                End If
                mCto44A.Total += mCONCEPTOS.Item("42").Total
                mCto44A.Exento += mCONCEPTOS.Item("42").Total

                mCONCEPTOS.Item("EX44").Total += mCto44A.Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

#End Region

#Region "section 45"

    ''' <summary>
    ''' Computes concept 45 and mirrors it into 49 with an exempt part. The day count is DNOM, or
    ''' DVIG when DNOM is 0, plus SEPD and DPEND. When not captured, the amount is SueldoDiario *
    ''' days * a rate from gPARAMS02. The exempt cap is one daily UMA or minimum wage per counted
    ''' day.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mTrab As CLS_TRABAJADORc
        Dim mCtos As CLS_COLLECTION_CONCEPTOS
        Dim mPer As CLS_PERIODO
        Dim mExenta As Double
        Try

            mPer = mPERIODO
            mTrab = mTRABAJADOR

            mCtos = mCONCEPTOS

            Dim dtTrabajador As Double

            dtTrabajador = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTrab.Clave.Trim, _
                                                                           mPer.Ejercicio, _
                                                                           mPer.MesAcumula)
            dtTrabajador = CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTrab.Clave.Trim, _
                                                                         mPer.Ejercicio, _
                                                                         mPer.MesAcumula)
            Dim mDiasNominaVale As Integer


            ' When both DVIG and DNOM are set, DNOM is used. When both are 0, the count starts at
            ' 0. The count is an Integer, so fractional totals are rounded. Example: DNOM 14 plus
            ' SEPD 2 gives 16 days.
            If mCtos.Item("DVIG").Total <> 0 And mCtos.Item("DNOM").Total = 0 Then

                mDiasNominaVale = mCtos.Item("DVIG").Total

            ElseIf mCtos.Item("DVIG").Total = 0 And mCtos.Item("DNOM").Total <> 0 Then

                mDiasNominaVale = mCtos.Item("DNOM").Total

            ElseIf mCtos.Item("DVIG").Total <> 0 And mCtos.Item("DNOM").Total <> 0 Then
                mDiasNominaVale = mCtos.Item("DNOM").Total
            End If

            mDiasNominaVale += mCtos.Item("SEPD").Total + mCtos.Item("DPEND").Total


            ' Multiplying by 30 and then dividing by 30 leaves one daily base per day. Example:
            ' base 100 and 16 days give 1600.
            mExenta = CDbl(IIf(mCtos.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30
            mExenta = mExenta / 30 * mDiasNominaVale

            Dim mPrecioVale As Double
            ' mPrecioVale is never assigned, so this sets concept 45's Total to 0 before either
            ' branch assigns it.
            mCtos.Item("45").Total = mPrecioVale
            Dim mCostoPV As Double

            ' A captured Cap1 is the amount, and it is fully exempt in 49 with no cap applied.
            If mCtos.Item("45").Capturado = True Then
                mCostoPV = mCtos.Item("45").Cap1
                mCtos.Item("45").Total = mCostoPV
                mCtos.Item("49").Total = mCtos.Item("45").Total
                mCtos.Item("EX49").Total = mCostoPV
                mCtos.Item("49").Exento = mCostoPV
                mCtos.Item("49").Gravado = mCtos.Item("49").Total - mCtos.Item("49").Exento
            Else
                Dim mDespCP As Double

                ' Worker types starting with "S" use ValesDespensaSp, and all others use
                ' ValesDespensaCp.
                If Mid(mTrab.TipoTrabajador.Trim, 1, 1) = "S" Then
                    mDespCP = gPARAMS02.ValesDespensaSp
                Else
                    mDespCP = gPARAMS02.ValesDespensaCp
                End If

                ' Example: SueldoDiario 400, 16 days and a rate of 0.1 give 640.
                mCostoPV = mTrab.SueldoDiario * mDiasNominaVale * mDespCP

                mCtos.Item("45").Total = mCostoPV

                '==============================================================================
                'LA EXENCION DE LOS VALES ESTA VALIDA POR EL SALARIO MINIMO 
                'O POR EL VALOR DE LA UMA
                'MODIFICACION POR EL INC. C
                '==============================================================================

                Dim mExentoPV As Double
                ' The exempt part is the smaller of the amount and the cap. With 640 against a cap
                ' of 1600, all of it is exempt. Concept 49 mirrors 45.
                mExentoPV = IIf(mCtos.Item("45").Total <= mExenta, mCtos.Item("45").Total, mExenta)

                mCtos.Item("49").Total = mCtos.Item("45").Total
                mCtos.Item("EX49").Total = mExentoPV
                mCtos.Item("49").Exento = mExentoPV
                mCtos.Item("49").Gravado = mCtos.Item("49").Total - mCtos.Item("49").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTrab.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept 45A, which only a capture can make non-zero, and treats it as fully
    ''' taxable. Cap2 is a direct amount. Otherwise Cap1 is a monthly amount prorated by a day count
    ''' built from DVIG, DVAC, SEPD, DPEND, DAUS and DIASO, and then limited to a rounded cap of 30
    ''' daily bases.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTrab As CLS_TRABAJADORc
        Dim mCtos As CLS_COLLECTION_CONCEPTOS
        Dim mANU As CLS_COLLECTION_CONCEPTOS
        Dim mPer As CLS_PERIODO

        Try

            mCtos = mCONCEPTOS
            mTrab = mTRABAJADOR
            mANU = mANUALES
            mPer = mPERIODO


            ' Total is reset at the start, so without a capture the concept stays 0 and adds
            ' nothing to PGR1.
            mCtos.Item("45A").Total = 0

            '============================================================================
            '--como calculamos antes el aguinaldo, utilizamos un trab del juego virtual
            '--para que tome datos de sueldo diario de la nomina
            '--antes desventaja UMAS
            '============================================================================
            mTrab.LoadKardexBasico()
            '============================================================================

            Dim mDiasDelMesDeInicio As Double
            ' The number of days in the month of the period's start date is the prorating divisor
            ' for categories other than "C".
            mDiasDelMesDeInicio = System.DateTime.DaysInMonth(Year(mPer.FechaInicial), Month(mPer.FechaInicial))

            Dim mDiasNomina, mDiasNominaAnual As Double

            ' Example: DVIG 10 + DVAC 3 + SEPD 2 + DPEND 0 - DAUS 1 + DIASO 0 gives 14 days.
            mDiasNomina = mCtos.Item("DVIG").Total + mCtos.Item("DVAC").Total + mCtos.Item("SEPD").Total + mCtos.Item("DPEND").Total
            mDiasNomina -= mCtos.Item("DAUS").Total
            mDiasNomina += mCtos.Item("DIASO").Total


            mDiasNominaAnual = mANU.Item("DVIG").AcumuladoMensual + mANU.Item("DVAC").AcumuladoMensual + mANU.Item("SEPD").AcumuladoMensual + mANU.Item("DPEND").AcumuladoMensual
            mDiasNominaAnual -= mANU.Item("DAUS").AcumuladoMensual
            mDiasNominaAnual += mANU.Item("DIASO").AcumuladoMensual

            Dim mTopeExento As Double

            mTopeExento = CDbl(IIf(mCONCEPTOS.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30

            ' The cap is rounded to a whole amount before it is compared.
            mTopeExento = Math.Round(mTopeExento, 0)
            If mCtos.Item("45A").Capturado Then
                If mCtos.Item("45A").Cap2 <> 0 Then
                    ' A captured Cap2 is used as is, without the cap.
                    mCtos.Item("45A").Total = mCtos.Item("45A").Cap2
                Else
                    If mTrab.CategoriaFactor.Trim = "C" Then
                        ' Example: Cap1 900 and 14 days give 420 for category "C" (900 / 30 * 14).
                        ' In a 28-day month, other categories get 450 (900 / 28 * 14). Either
                        ' result is then cut to the cap if it is above it.
                        mCtos.Item("45A").Total = (mCtos.Item("45A").Cap1 / 30) * mDiasNomina
                    Else
                        mCtos.Item("45A").Total = (mCtos.Item("45A").Cap1 / mDiasDelMesDeInicio) * mDiasNomina
                    End If
                    If mCtos.Item("45A").Total > mTopeExento Then
                        mCtos.Item("45A").Total = mTopeExento
                    End If
                End If
            End If

            mCtos.Item("PGR1").Total += mCtos.Item("45A").Total

            mCtos.Item("45A").Exento = 0
            mCtos.Item("45A").Gravado = mCtos.Item("45A").Total - mCtos.Item("45A").Exento

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try

    End Function

#End Region

#Region "section_49"
    ''' <summary>
    ''' Concept 49Y takes the first non-zero of Cap1, Cap2 and Cap3 when captured, and 0 if all
    ''' three are zero.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mCto49Y As CLS_CONCEPTO

        Try

            mCto49Y = mCONCEPTOS.Item("49Y")

            If mCto49Y.Capturado Then
                If mCto49Y.Cap1 <> 0 Then
                    mCto49Y.Total = mCto49Y.Cap1

                ElseIf mCto49Y.Cap2 <> 0 Then
                    mCto49Y.Total = mCto49Y.Cap2
                ElseIf mCto49Y.Cap3 <> 0 Then
                    mCto49Y.Total = mCto49Y.Cap3
                Else
                    mCto49Y.Total = 0
                End If
            Else
                ' When not captured, Total is taken from the balance keyed "64" when it exists;
                ' otherwise it keeps its value.
                If Not mSALDOS.Item("64") Is Nothing Then
                    mCto49Y.Total = mSALDOS.Item("64").Saldo
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 49Z takes the first non-zero of Cap1, Cap2 and Cap3 when captured, and 0 if all
    ''' three are zero. When not captured, Total is left unchanged.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mCto49Z As CLS_CONCEPTO

        Try

            mCto49Z = mCONCEPTOS.Item("49Z")

            If mCto49Z.Capturado Then
                If mCto49Z.Cap1 <> 0 Then
                    mCto49Z.Total = mCto49Z.Cap1

                ElseIf mCto49Z.Cap2 <> 0 Then
                    mCto49Z.Total = mCto49Z.Cap2
                ElseIf mCto49Z.Cap3 <> 0 Then
                    mCto49Z.Total = mCto49Z.Cap3
                Else
                    mCto49Z.Total = 0
                End If
            Else
                'la proyeccion en una liquidacion no es posible

            End If

        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try

    End Function

#End Region

#Region "section_51"
    ''' <summary>
    ''' Hands the tax calculation to MOD_FUNCIONES.CalculaISRFiniquitoIncisoC, passing the flag that
    ''' ProcesarCalculoFiniquito reads from the settlement. It is Overridable, so a derived class
    ''' can replace the calculation.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, AplicaPagoSubs As Boolean)
        Try

            MOD_FUNCIONES.CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try

    End Function

#End Region

#Region "section_53"
    ''' <summary>
    ''' Concept 53 takes the captured Cap1, or else concept 45's Total, with a negative value raised
    ''' to 0. It must therefore run after p_45_ValesDespensa_FIN.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCtos As CLS_COLLECTION_CONCEPTOS

        Try

            mCtos = mCONCEPTOS

            If mCtos.Item("53").Capturado Then
                mCtos.Item("53").Total = mCtos.Item("53").Cap1
            ElseIf mCtos.Item("45").Total < 0 Then
                mCtos.Item("53").Total = 0
            Else
                mCtos.Item("53").Total = mCtos.Item("45").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function
#End Region


#Region "section_54"
    ''' <summary>
    ''' Computes concept 54B. When not captured, it uses the "54" balance plus the "54A" balance (0
    ''' if missing), plus twice concept 42's Total, minus the 54B amount already accumulated this
    ''' year. Example: 5000 + 5000 + 2 * 300 - 1000 = 9600. Without a "54" balance, Total is left
    ''' unchanged.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mCto54B As CLS_CONCEPTO
        Dim mCtos As CLS_COLLECTION_CONCEPTOS

        Try

            Dim mMontoAnualFOAHRO As Double
            mMontoAnualFOAHRO = mANUALES.Item("54B").AcumuladoAnual

            mCto54B = mCONCEPTOS.Item("54B")
            mCtos = mCONCEPTOS

            If mCto54B.Capturado Then
                If mCto54B.Cap1 <> 0 Then
                    mCto54B.Total = mCto54B.Cap1

                ElseIf mCto54B.Cap2 <> 0 Then
                    mCto54B.Total = mCto54B.Cap2
                ElseIf mCto54B.Cap3 <> 0 Then
                    mCto54B.Total = mCto54B.Cap3
                Else
                    mCto54B.Total = 0
                End If
            Else
                If Not mSALDOS.Item("54") Is Nothing Then
                    mCto54B.Total = mSALDOS.Item("54").Saldo + If(mSALDOS.Item("54A") IsNot Nothing, mSALDOS.Item("54A").Saldo, 0) + mCtos.Item("42").Total * 2 - mMontoAnualFOAHRO
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

#End Region

#Region "section_58"
    ''' <summary>
    ''' Computes concept 58 from the captured Cap1 or from rules based on company and branch keys.
    ''' The calculated path only runs when DVIG is non-zero. Otherwise the Total stays at the 0 set
    ''' first.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim mTrab As CLS_TRABAJADORc
        Dim mCtos As CLS_COLLECTION_CONCEPTOS
        Dim mANU As CLS_COLLECTION_CONCEPTOS

        Try

            mCtos = mCONCEPTOS
            mTrab = mTRABAJADOR
            mANU = mANUALES


            '============================================================================
            'LA CUOTA DE SINDICATO PRIVADO LA DETERMINA EL DE LA NOMINA
            'ESTO SE HACE PORQUE TODOS DEBEN APORTAR LA CUOTA DEL PRIVADO
            'INDEPENDIENTEMENTE DEL SINDICATO
            '============================================================================

            Dim mTopeExentoDeducSindic As Double
            mTopeExentoDeducSindic = IIf(mCtos.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            mCtos.Item("58").Total = 0

            If mCtos.Item("58").Capturado Then
                mCtos.Item("58").Total = mCtos.Item("58").Cap1
            Else
                If mCtos.Item("DVIG").Total <> 0 Then

                    ' In VB, And binds tighter than Or. The condition is therefore true when the
                    ' first group holds (category "S", a non-zero monthly amount, and a company
                    ' key outside the listed ones). It is also true for company "005" with a
                    ' branch other than "005", whatever the category or amount.
                    If mTrab.CategoriaFactor.Trim = "S" And _
                        gPARAMS02.CuotaSindicalMonto <> 0 And _
                         (mTrab.ClaveCompania.Trim <> "001" And
                          mTrab.ClaveCompania.Trim <> "002" And
                          mTrab.ClaveCompania.Trim <> "003" And
                          mTrab.ClaveCompania.Trim <> "004" And
                          mTrab.ClaveCompania.Trim <> "006" And
                          mTrab.ClaveCompania.Trim <> "012" And
                          mTrab.ClaveCompania.Trim <> "009") Or _
                         (mTrab.ClaveCompania.Trim = "005" And mTrab.ClaveSucursal.Trim <> "005") Then


                        mCtos.Item("58").Total = gPARAMS02.CuotaSindicalMonto

                    ElseIf mTrab.CategoriaFactor.Trim = "S" Then
                        If mTrab.ClaveCompania.Trim = "003" Then
                            ' Example: SueldoDiario 400 and DNOM 15 give 400 * 0.03 * 15 = 180.
                            mCtos.Item("58").Total = mTrab.SueldoDiario * 0.03 * mCtos.Item("DNOM").Total
                        End If

                        If mTrab.ClaveCompania.Trim = "009" And mCtos.Item("DNOM").Total > 0 Then
                            ' Example: CuotaSindicalMonto 50 and 30 already accumulated in 58A
                            ' this month give 100 - 30 = 70.
                            mCtos.Item("58").Total = gPARAMS02.CuotaSindicalMonto * 2 - mANU.Item("58A").AcumuladoMensual
                        End If


                    End If
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "section_58A"
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim mTrab As CLS_TRABAJADORc
        Dim mCtos As CLS_COLLECTION_CONCEPTOS
        Dim mANU As CLS_COLLECTION_CONCEPTOS

        Try

            mCtos = mCONCEPTOS
            mANU = mANUALES
            mTrab = mTRABAJADOR

            ' AndAlso skips the category and DNOM checks for other company keys. When not
            ' captured, the concept is topped up to 69 against this month's accumulated 58A. For
            ' example, 40 accumulated gives 29. At 69 or more, Total is left unchanged.
            If (mTrab.ClaveCompania.Trim = "009" Or mTrab.ClaveCompania.Trim = "012") AndAlso (mTrab.CategoriaFactor.Trim = "S" And mCtos.Item("DNOM").Total >= 1) Then
                If mCtos.Item("58A").Capturado Then
                    mCtos.Item("58A").Total = mCtos.Item("58A").Cap1
                ElseIf mANU.Item("58A").AcumuladoMensual < 69 Then
                    mCtos.Item("58A").Total = 69 - mANU.Item("58A").AcumuladoMensual
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try

    End Function
#End Region
#Region "section_58B"
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim mTrab As CLS_TRABAJADORc
        Dim mCtos As CLS_COLLECTION_CONCEPTOS
        Dim mANU As CLS_COLLECTION_CONCEPTOS

        Try

            mCtos = mCONCEPTOS
            mANU = mANUALES
            mTrab = mTRABAJADOR

            ' Same rule as d_58A, with a monthly limit of 5. Example: 2 already accumulated in 58B
            ' gives 3. At 5 or more, Total is left unchanged.
            If (mTrab.ClaveCompania.Trim = "009" Or mTrab.ClaveCompania.Trim = "012") AndAlso (mTrab.CategoriaFactor.Trim = "S" And mCtos.Item("DNOM").Total >= 1) Then
                If mCtos.Item("58B").Capturado Then
                    mCtos.Item("58B").Total = mCtos.Item("58B").Cap1
                ElseIf mANU.Item("58B").AcumuladoMensual < 5 Then
                    mCtos.Item("58B").Total = 5 - mANU.Item("58B").AcumuladoMensual
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try

    End Function
#End Region
#Region "section_66"

    ''' <summary>
    ''' Computes concept 66 only when concept 56 has a non-zero Total, and sets it to 0 otherwise.
    ''' ProcesarCalculoFiniquito calls both d_56_CreditoInfonavit and this method only when DVIG is
    ''' positive.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mCtos As CLS_COLLECTION_CONCEPTOS
        Dim mANU As CLS_COLLECTION_CONCEPTOS

        Try

            mCtos = mCONCEPTOS
            mANU = mANUALES

            If mCtos.Item("56").Total <> 0 Then
                If mCtos.Item("66").Capturado Then
                    If mCtos.Item("66").Cap1 <> 0 Then
                        mCtos.Item("66").Total = mCtos.Item("66").Cap1
                    ElseIf mCtos.Item("66").Cap2 <> 0 Then
                        mCtos.Item("66").Total = mCtos.Item("66").Cap2
                    ElseIf mCtos.Item("66").Cap3 <> 0 Then
                        mCtos.Item("66").Total = mCtos.Item("66").Cap3
                    Else
                        ' This branch is reached only when Cap1, Cap2 and Cap3 are all 0, so Total
                        ' becomes 0.
                        mCtos.Item("66").Total = mCtos.Item("66").Cap1
                    End If
                Else
                    ' The amount is topped up to gPARAMS02.PolizaSeguroInfonavit against the
                    ' bimonthly accumulated 66. Example: 15 with 10 accumulated gives 5.
                    If mANU.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        mCtos.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANU.Item("66").AcumuladoBimestral
                    Else
                        mCtos.Item("66").Total = 0
                    End If
                End If
            Else
                mCtos.Item("66").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try

    End Function


#End Region

#Region "section_99"
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCtos As CLS_COLLECTION_CONCEPTOS

        Try

            mCtos = mCONCEPTOS
            ' Concept 99 takes its captured Cap1 as Total. When not captured, Total is left
            ' unchanged.
            If mCtos.Item("99").Capturado Then
                mCtos.Item("99").Total = mCtos.Item("99").Cap1
            End If


        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try

    End Function


#End Region


#Region "section_CALCULADOS"

#Region "section_c_DINCAP"


    ''' <summary>
    ''' Counts type "I" absence rows for the worker into DINCAP, unless Cap1 is captured. The date
    ''' window is the period's cutoff dates when TipoCorteIncapacidades is "A" and the period dates
    ''' otherwise. It starts at FechaUltimoMov when that date falls inside the window.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mTrab As CLS_TRABAJADORc
            Dim mCtos As CLS_COLLECTION_CONCEPTOS
            Dim mPer As CLS_PERIODO
            mTrab = mTRABAJADOR
            mCtos = mCONCEPTOS
            mPer = mPERIODO
            Dim mFechaInicialAus As Date
            Dim mFechaFinAus As Date
            Dim mAusentismos As Data.DataTable
            Dim sFiltro As String

            Dim mDiasIncap As Integer = 0

            If mCtos.Item("DINCAP").Capturado Then
                mCtos.Item("DINCAP").Total = mCtos.Item("DINCAP").Cap1
            Else
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    mFechaInicialAus = mPer.FechaCorteInicial
                    mFechaFinAus = mPer.FechaCorteFinal
                Else
                    mFechaInicialAus = mPer.FechaInicial
                    mFechaFinAus = mPer.FechaFinal
                End If

                ' Moving the start to FechaUltimoMov excludes absences recorded before the
                ' worker's last movement inside the window.
                If mTrab.FechaUltimoMov >= mFechaInicialAus And mTrab.FechaUltimoMov <= mFechaFinAus Then
                    mFechaInicialAus = mTrab.FechaUltimoMov
                End If

                mAusentismos = mTrab.GetAusentismos

                If Not mAusentismos Is Nothing Then
                    ' Dates go in # delimiters in month/day/year order, which is what
                    ' DataTable.Select expects. With no absence table, the count stays 0.
                    sFiltro = "(fecha_ausentismo>=#" & Format(mFechaInicialAus, "MM/dd/yyyy") & "#) AND " & _
                              "(fecha_ausentismo<=#" & Format(mFechaFinAus, "MM/dd/yyyy") & "#) AND " & _
                              "(tipo_ausentismo IN ('I'))"

                    mDiasIncap = mAusentismos.Select(sFiltro).Length
                End If

                mCtos.Item("DINCAP").Total = mDiasIncap
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try

    End Function

#End Region

#Region "section_c_DIASF"

    ''' <summary>
    ''' Sets DIASF from the captured Cap1. Otherwise, only when PagoVigencia is "NO", it counts the
    ''' rows in gdtFALTAS whose cve146 equals the worker key. In any other case DIASF is left
    ''' unchanged.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTrab As CLS_TRABAJADORc
        Dim mCtos As CLS_COLLECTION_CONCEPTOS
        Dim mPer As CLS_PERIODO

        Dim sFiltro As String
        Dim mDiasFalta As Integer = 0
        Dim mFechaInicialFaltas As Date
        Dim mFechaFinFaltas As Date

        Try

            mTrab = mTRABAJADOR
            mCtos = mCONCEPTOS
            mPer = mPERIODO

            If mCtos.Item("DIASF").Capturado Then
                mCtos.Item("DIASF").Total = mCtos.Item("DIASF").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaInicialFaltas = mPer.FechaCorteInicial
                        mFechaFinFaltas = mPer.FechaCorteFinal
                    Else
                        mFechaInicialFaltas = mPer.FechaInicial
                        mFechaFinFaltas = mPer.FechaFinal
                    End If

                    If mTrab.FechaUltimoMov >= mFechaInicialFaltas And mTrab.FechaUltimoMov <= mFechaFinFaltas Then
                        mFechaInicialFaltas = mTrab.FechaUltimoMov
                    End If

                    sFiltro = "(cve146='" & mTrab.Clave.Trim & "')"
                    mDiasFalta = gdtFALTAS.Select(sFiltro).Length
                    ' Workers with ClaveTipoNomina "1" are limited to 6. For example, 8 rows give
                    ' 6, and both Cap1 and Total receive the result.
                    If mTrab.ClaveTipoNomina.Trim = "1" And mDiasFalta > 6 Then
                        mDiasFalta = 6
                    End If


                    mCtos.Item("DIASF").Cap1 = mDiasFalta
                    mCtos.Item("DIASF").Total = mDiasFalta
                End If

            End If


        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

#End Region

#Region "c_DVIG"

    ''' <summary>
    ''' Sets DVIG, the days worked, from Cap1 when it is non-zero or captured. Otherwise it uses
    ''' DiasTrabajados minus DVAC, so DVAC must be computed first. The result is never below 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTrab As CLS_TRABAJADORc
        Dim mCtos As CLS_COLLECTION_CONCEPTOS
        Dim mPer As CLS_PERIODO
        Try

            mTrab = mTRABAJADOR
            mPer = mPERIODO
            mCtos = mCONCEPTOS

            If mCtos.Item("DVIG").Cap1 <> 0 Or mCtos.Item("DVIG").Capturado Then
                mCtos.Item("DVIG").Total = mCtos.Item("DVIG").Cap1
            Else
                If gPARAMS02.PagoConfianza = True Then
                    ' Not binds tighter than And, so this reads as: type is not "SA" and the
                    ' period is a month end.
                    If Not mTrab.TipoTrabajador.Trim = "SA" And mPer.IsMesFin Then
                        ' On a month-end period of at least 15 days, at most 15 days are counted
                        ' before DVAC is subtracted. Example: DiasTrabajados 17 and DVAC 3 give 15
                        ' - 3 = 12. With DiasTrabajados 12, the result is 12 - 3 = 9.
                        If mPer.Dias >= 15 And mTrab.DiasTrabajados > 15 Then
                            mCtos.Item("DVIG").Total = 15 - mCtos.Item("DVAC").Total
                        Else
                            mCtos.Item("DVIG").Total = mTrab.DiasTrabajados - mCtos.Item("DVAC").Total
                        End If
                    Else
                        mCtos.Item("DVIG").Total = mTrab.DiasTrabajados - mCtos.Item("DVAC").Total
                    End If
                Else
                    mCtos.Item("DVIG").Total = mTrab.DiasTrabajados - mCtos.Item("DVAC").Total
                End If
            End If

            If mCtos.Item("DVIG").Total < 0 Then mCtos.Item("DVIG").Total = 0

        Catch ex As Exception

            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTrab.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

#End Region


#Region "c_DAUS"

    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mDaus As Integer
        Dim mCtos As CLS_COLLECTION_CONCEPTOS
        Dim mPER As CLS_PERIODO
        Dim mFiltro As String
        Dim mDATA As Data.DataTable


        Try


            Dim mTrab As CLS_TRABAJADORc

            mTrab = mTRABAJADOR
            mCtos = mCONCEPTOS
            mPER = mPERIODO


            Dim mCorteFinalMesAnterior As Date
            Dim mCorteFinalMes As Date
            Dim mMes As Integer
            Dim mAño As Integer

            mMes = CInt(mPER.FechaCorteFinal.Month.ToString) - 1
            mAño = mPER.FechaCorteFinal.Year.ToString
            If mMes <= 0 Then
                mMes = 12
                mAño = mAño - 1
            End If

            mCorteFinalMesAnterior = CDate("23" & "/" & mMes & "/" & mAño)
            mCorteFinalMes = CDate("22" & "/" & mPER.FechaCorteFinal.Month.ToString & "/" & mPER.FechaCorteFinal.Year.ToString)

            mDATA = mTrab.GetAusentismos
            If Not mDATA Is Nothing Then
                ' Absence types F, I, O, P, R, S and PE inside the period's cutoff window are
                ' counted. With no absence table, the count stays 0.
                mFiltro = "(fecha_ausentismo>=#" & Format(mPER.FechaCorteInicial, "MM/dd/yyyy") & "#) AND " & _
                          "(fecha_ausentismo<=#" & Format(mPER.FechaCorteFinal, "MM/dd/yyyy") & "#) AND " & _
                          "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                mDaus = mDATA.Select(mFiltro).Length
            End If

            mCtos.Item("DAUS").Total = 0
            mCtos.Item("DAUS").Total = mDaus

            ' DAUS is subtracted from DVIG, with a floor of 0. DVIG must be set before this call,
            ' and a second call would subtract the days again.
            mCtos.Item("DVIG").Total -= mCtos.Item("DAUS").Total

            If mCtos.Item("DVIG").Total < 0 Then mCtos.Item("DVIG").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try

    End Function

#End Region

#Region "section_c_tota"

    ''' <summary>
    ''' Sets TOTA to the whole-unit net amount and moves the cents removed by rounding into REDO and
    ''' DEDU. PERC and DEDU must be final before this call.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCtos As CLS_COLLECTION_CONCEPTOS

        Try


            mCtos = mCONCEPTOS

            mCtos.Item("TOTA").Total = mCtos.Item("PERC").Total - mCtos.Item("DEDU").Total

            Dim mTOTAredondeado As Double
            Dim mRedondeo As Double

            ' Math.Round rounds halves to the even number. Example: 8500.40 rounds to 8500, so
            ' REDO is 0.40 and DEDU grows by 0.40. For 8500.60 the result is 8501, so REDO is
            ' -0.40 and DEDU shrinks by 0.40.
            mTOTAredondeado = Math.Round(mCtos.Item("TOTA").Total, 0)

            mRedondeo = (mCtos.Item("TOTA").Total - mTOTAredondeado)
            mRedondeo = Math.Round(mRedondeo, 2)
            mCtos.Item("REDO").Total = mRedondeo

            mCtos.Item("TOTA").Total = mTOTAredondeado
            mCtos.Item("DEDU").Total += mCtos.Item("REDO").Total


        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try

    End Function

#End Region

#Region "c_EXENTOS_INDEMNIZACION"
    ''' <summary>
    ''' Hands the exempt split of the separation concepts to EXENTOS_INDEMNIZACION_G_. In
    ''' ProcesarCalculoFiniquito it runs after 32, 32A, 32B and 33 have their totals.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)

        End Try

    End Function

#End Region

#End Region


#Region "section_calculos_finiquitos"

    ''' <summary>
    ''' Runs the whole settlement calculation for one worker over the shared collections. First come
    ''' the day counts, then the perceptions and their totals. The deductions (tax, social security,
    ''' union and credit items) follow, then provisions, and finally the closing totals. Later steps
    ''' read what earlier ones wrote, so reordering calls changes the results.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO, _
                                        ByVal LiqPrestamos As Boolean)

        ' The methods in this file catch their own errors and return, so the sequence continues
        ' past a failing step. This outer Catch reports anything that escapes a called method.
        Try
            '========================================================
            '                PERCEPCIONES DEL FINIQUITO
            '========================================================
            Me.c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The day counts come before any perception, and DVAC is computed before DVIG because
            ' DVIG subtracts it.
            Me.c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Concept SEPD is computed only for weekly periods whose TipoNomina is not "6".
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                Me.c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            ' The "F" argument is passed to the shared calculation methods that take a mode
            ' argument.
            Me.p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            Me.p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Me.p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            Me.p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


            ' Concept 10 has to run before the other concepts that add to PGR1 in this sequence,
            ' because it is where EX10 and the shared overtime cap are set.
            Me.p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            Me.p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            Me.p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' p_20A sets DVAC and pre-fills concept 21, so it must come before p_21 here and
            ' before p_45A further down.
            Me.p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Me.p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            Me.p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Me.p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Aguinaldo reads the annual EX30 accumulation from mANUALES to reduce its exempt cap.
            Me.p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            Me.p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Me.p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Me.p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' The exempt split for the separation payments runs only after all of their totals are
            ' set.
            Me.c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' p_40B runs before p_41C, which later overwrites 40B's amount.
            Me.p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Me.p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Me.p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            Me.p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' p_45 must precede p_45A and d_53, which read concept 45 or the day counts that feed
            ' it.
            Me.p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            Me.p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            Me.p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Me.fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            Me.p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' PERC, EXEN and PGR1 are totalled here so that the tax step below works from the
            ' final perceptions.
            Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '========================================================
            '          DEDUCCIONES PARA EL FINIQUITO
            '========================================================
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            ' Whether the subsidy payment applies is taken from the settlement record, not from
            ' the worker.
            Me.d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)


            '=============================================================================
            ' CALCULAMOS IMSS TODAS ESTAS VAN A LA PROVISION DE IMSS, DEDUCCION PATRONAL
            '=============================================================================
            Me.d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")


            Me.d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            Me.d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The credit deduction and concept 66, which depends on it, are only computed when
            ' DVIG is positive.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                Me.d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If

            Me.d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Me.d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Me.d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Me.d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                Me.d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If

            Me.d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '=============================================================================
            ' CALCULOS DE LAS PROVISIONES
            '=============================================================================
            Me.c_PIMSP_PROVISION_IMSS_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Me.c_PINFP_PROVISION_INFONAVIT_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Me.c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_SAR_PROVISION_SAR_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Me.c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '=============================================================================
            '---calculo de TOTALES
            '=============================================================================
            Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' PERC is totalled a second time here, after the provisions. DEDU is then totalled
            ' before the cash total and the remaining closing concepts.
            Me.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            ' Only errors that escape the called methods arrive here. In that case the remaining
            ' steps are skipped.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try

    End Sub
#End Region

End Class
