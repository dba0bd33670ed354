' Calculates one worker's settlement run concept by concept, writing Total, Cap, Exento and
' Gravado values into a collection keyed by strings such as "19", "EX19" or "PGR1". Each method
' reads the worker, the period, mFINIQUITO, the gPARAMS02 parameters and shared DataTables. It
' either takes the values captured on a concept or derives them from wages, dates and day counts.
' ProcesarCalculoFiniquito calls the methods in a fixed order, because later methods read totals
' that earlier ones wrote. Several methods add to shared totals such as PGR1, EXEN or EX44 with
' +=, so a step run twice adds twice. Each calculation method traps its own exceptions and shows
' them in a message box, leaving partial writes in place; ProcesarCalculoFiniquito also rethrows.
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports Procnasa.minetra
Imports MinetraCore
Imports System.Windows.Forms


''' <summary>
''' Adds settlement calculations to what it inherits from CLS_SELTERA and runs them, with other
''' calculation methods, from ProcesarCalculoFiniquito. The Functions here declare no return type
''' and have no Return, so they yield Nothing; callers use them only for their effect on the
''' collections.
''' </summary>
Public Class CLS_SELTERA_fin
    Inherits CLS_SELTERA
    Sub New()
        MyBase.New()
    End Sub
#Region "Modificado: 2010-08-09"
    ''' <summary>
    ''' Computes concept 19 from a count of Sundays and splits it into an exempt part and a taxable
    ''' part. The exempt part is capped at one daily base value per Sunday. Cap2 takes priority over
    ''' Cap1. Only the Cap1 path first applies the exclusions by worker type, department, position
    ''' and rest day; the Cap2 path skips them.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim mSMG As Double
            ' A captured concept with both Cap1 and Cap2 at 0 enters this block but matches
            ' neither branch, so its totals stay unchanged.
            If oCONCEPTOS("19").Cap1 <> 0 _
            Or oCONCEPTOS("19").Cap2 <> 0 _
            Or oCONCEPTOS("19").Capturado _
            Then
                If oCONCEPTOS("19").Cap2 <> 0 Then 'Domingos Trabajados
                    ' Total = Sundays × SueldoDiario × PrimaDominical. For example 3 × 200 × 0.25
                    ' = 150.
                    oCONCEPTOS("19").Total = oCONCEPTOS("19").Cap2 * oTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    ' The per-Sunday exemption base is UMA_Diario when the concept's Exento_UMA
                    ' flag is set, and SalarioMinimoDf otherwise.
                    mSMG = IIf(oCONCEPTOS("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Worked case: a base of 100 and 3 Sundays give a cap of 300. A total of 150
                    ' stays fully exempt, while a total of 1500 splits into 300 exempt and 1200
                    ' taxable.
                    If oCONCEPTOS("19").Total > (mSMG * oCONCEPTOS("19").Cap2) Then
                        oCONCEPTOS("EX19").Total = mSMG * oCONCEPTOS("19").Cap2
                        ' Only the excess over the cap goes into PGR1, and it is added with +=
                        ' because PGR1 collects the taxable parts of several concepts.
                        oCONCEPTOS("PGR1").Total += oCONCEPTOS("19").Total - (mSMG * oCONCEPTOS("19").Cap2)
                        oCONCEPTOS("19").Exento = (mSMG * oCONCEPTOS("19").Cap2)
                        oCONCEPTOS("19").Gravado = oCONCEPTOS("19").Total - oCONCEPTOS("19").Exento
                    Else
                        ' Under the cap nothing is added to PGR1 and Gravado comes out as 0.
                        oCONCEPTOS("EX19").Total = oCONCEPTOS("19").Total
                        oCONCEPTOS("19").Exento = oCONCEPTOS("19").Total
                        oCONCEPTOS("19").Gravado = oCONCEPTOS("19").Total - oCONCEPTOS("19").Exento
                    End If
                ElseIf oCONCEPTOS("19").Cap1 <> 0 Then 'TOTAL Domingos
                    ' The code is matched whole, between commas, as in p_19_PRIMA_DOMINICAL_.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & oTRABAJADOR.TipoTrabajador.Trim & ",") Then
                        ' Clearing Capturado and leaving the function skips the amount entirely;
                        ' Total, EX19 and PGR1 keep whatever values they already had.
                        oCONCEPTOS("19").Capturado = False
                        Exit Function
                    End If
                    ' Same whole-code match, against the list of excluded department keys.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & oTRABAJADOR.ClaveDepartamento.Trim & ",") Then
                        oCONCEPTOS("19").Capturado = False
                        Exit Function
                    End If
                    ' Same whole-code match, against the list of excluded position keys.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & oTRABAJADOR.ClavePuesto.Trim & ",") Then
                        oCONCEPTOS("19").Capturado = False
                        Exit Function
                    End If
                    'SI SU DESCANSO ES EL DOMINGO NO LE PAGUES PRIMA DOMINICAL.
                    If oTRABAJADOR.Descanso1.Trim = "DOMINGO" Or oTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                        ' A worker whose first or second rest day is "DOMINGO" gets no amount on
                        ' the Cap1 path.
                        oCONCEPTOS("19").Capturado = False
                        Exit Function
                    End If
                    ' The Cap1 path repeats the Cap2 formula and split, using Cap1 as the Sunday
                    ' count.
                    oCONCEPTOS("19").Total = oCONCEPTOS("19").Cap1 * oTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    mSMG = IIf(oCONCEPTOS("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If oCONCEPTOS("19").Total > (mSMG * oCONCEPTOS("19").Cap1) Then
                        oCONCEPTOS("EX19").Total = mSMG * oCONCEPTOS("19").Cap1
                        oCONCEPTOS("PGR1").Total += oCONCEPTOS("19").Total - (mSMG * oCONCEPTOS("19").Cap1)
                        oCONCEPTOS("19").Exento = (mSMG * oCONCEPTOS("19").Cap1)
                        oCONCEPTOS("19").Gravado = oCONCEPTOS("19").Total - oCONCEPTOS("19").Exento
                    Else
                        oCONCEPTOS("EX19").Total = oCONCEPTOS("19").Total
                        oCONCEPTOS("19").Exento = oCONCEPTOS("19").Total
                        oCONCEPTOS("19").Gravado = oCONCEPTOS("19").Total - oCONCEPTOS("19").Exento
                    End If
                End If
            End If
        Catch ex As Exception
            ' The error is shown and swallowed, so the run goes on with whatever was written
            ' before the failure.
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes overtime concepts 10 and 11, from hours at twice and three times the hourly wage
    ''' SueldoDiario / 8, and concepts 17 and 18, from days at twice SueldoDiario. Concepts 10, 17
    ''' and 18 share one exemption cap, filled in that order: EX10 first, then EX17 from what is
    ''' left, then EX18. Concept 11 is fully taxable.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim faktor As Integer
            Dim mCONCEPTOSxTRABAJADOR As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOSxTRABAJADOR = mCONCEPTOS
            Dim dblSMG As Double
            Dim mTRAB As CLS_TRABAJADOR = mTRABAJADOR
            ' Concepts 10, 11 and EX10 are reset before recomputing. 17, 18, EX17 and EX18 are not
            ' reset, so they keep their prior values on any path that does not assign them.
            mCONCEPTOSxTRABAJADOR("10").Total = 0
            mCONCEPTOSxTRABAJADOR("11").Total = 0
            mCONCEPTOSxTRABAJADOR("EX10").Total = 0
            ' faktor doubles the cap when concept 10's Cap1 is 9 or more. It is taken from concept
            ' 10 even when the caps of 17 and 18 are computed.
            faktor = IIf(mCONCEPTOSxTRABAJADOR("10").Cap1 < 9, 1, 2)
            If mCONCEPTOSxTRABAJADOR("10").Capturado Then
                ' Cap1 alone means hours: (SueldoDiario / 8) × 2 × hours, e.g. (400 / 8) × 2 × 4 =
                ' 400. Cap2 alone is a ready amount. With both nonzero, neither branch runs and
                ' Total stays at the 0 set above.
                If mCONCEPTOSxTRABAJADOR("10").Cap1 <> 0 And mCONCEPTOSxTRABAJADOR("10").Cap2 = 0 Then
                    mCONCEPTOSxTRABAJADOR("10").Total = (mTRAB.SueldoDiario / 8) * 2 * mCONCEPTOSxTRABAJADOR("10").Cap1
                End If
                If mCONCEPTOSxTRABAJADOR("10").Cap1 = 0 And mCONCEPTOSxTRABAJADOR("10").Cap2 <> 0 Then
                    mCONCEPTOSxTRABAJADOR("10").Total = mCONCEPTOSxTRABAJADOR("10").Cap2
                End If
                'Calculo de Percepcion Gravada y Exenta
                dblSMG = IIf(mCONCEPTOSxTRABAJADOR("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * faktor
                ' The cap is daily base × 5 × faktor, e.g. 100 × 5 × 1 = 500. A worker whose
                ' SueldoDiario is at or below SalarioMinimoDf gets the whole amount exempt, and
                ' nothing is added to PGR1.
                If mTRAB.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    mCONCEPTOSxTRABAJADOR("EX10").Total = mCONCEPTOSxTRABAJADOR("10").Total
                    mCONCEPTOSxTRABAJADOR("10").Exento = mCONCEPTOSxTRABAJADOR("10").Total
                    mCONCEPTOSxTRABAJADOR("10").Gravado = mCONCEPTOSxTRABAJADOR("10").Total - mCONCEPTOSxTRABAJADOR("10").Exento
                Else
                    ' Otherwise half the total is exempt when that half fits the cap: a total of
                    ' 400 gives 200 exempt and 200 taxable. If the half exceeds the cap, as with a
                    ' total of 1400 and a cap of 500, then 500 is exempt and 900 is taxable.
                    If mCONCEPTOSxTRABAJADOR("10").Total / 2 <= dblSMG Then
                        mCONCEPTOSxTRABAJADOR("EX10").Total = mCONCEPTOSxTRABAJADOR("10").Total / 2
                        mCONCEPTOSxTRABAJADOR("PGR1").Total += mCONCEPTOSxTRABAJADOR("10").Total / 2
                        mCONCEPTOSxTRABAJADOR("10").Exento = mCONCEPTOSxTRABAJADOR("10").Total / 2
                        mCONCEPTOSxTRABAJADOR("10").Gravado = mCONCEPTOSxTRABAJADOR("10").Total - mCONCEPTOSxTRABAJADOR("10").Exento
                    Else
                        mCONCEPTOSxTRABAJADOR("EX10").Total = dblSMG
                        mCONCEPTOSxTRABAJADOR("PGR1").Total += mCONCEPTOSxTRABAJADOR("10").Total - dblSMG
                        mCONCEPTOSxTRABAJADOR("10").Exento = dblSMG
                        mCONCEPTOSxTRABAJADOR("10").Gravado = mCONCEPTOSxTRABAJADOR("10").Total - mCONCEPTOSxTRABAJADOR("10").Exento
                    End If
                End If
            End If
            ' Concept 11 is (SueldoDiario / 8) × 3 × Cap1 and all of it goes to PGR1, e.g. (400 /
            ' 8) × 3 × 2 = 300.
            If mCONCEPTOSxTRABAJADOR("11").Capturado Then
                mCONCEPTOSxTRABAJADOR("11").Total = (mTRAB.SueldoDiario / 8) * 3 * (mCONCEPTOSxTRABAJADOR("11").Cap1)
                mCONCEPTOSxTRABAJADOR("PGR1").Total += mCONCEPTOSxTRABAJADOR("11").Total
                mCONCEPTOSxTRABAJADOR("11").Exento = 0
                mCONCEPTOSxTRABAJADOR("11").Gravado = mCONCEPTOSxTRABAJADOR("11").Total - mCONCEPTOSxTRABAJADOR("11").Exento
            End If
            ' Concept 17 prices Cap1 as days at SueldoDiario × 2 rather than at an hourly rate, or
            ' takes Cap2 as a ready amount.
            If mCONCEPTOSxTRABAJADOR("17").Capturado Then
                If mCONCEPTOSxTRABAJADOR("17").Cap1 <> 0 And mCONCEPTOSxTRABAJADOR("17").Cap2 = 0 Then
                    mCONCEPTOSxTRABAJADOR("17").Total = mTRAB.SueldoDiario * 2 * mCONCEPTOSxTRABAJADOR("17").Cap1
                End If
                If mCONCEPTOSxTRABAJADOR("17").Cap1 = 0 And mCONCEPTOSxTRABAJADOR("17").Cap2 <> 0 Then
                    mCONCEPTOSxTRABAJADOR("17").Total = mCONCEPTOSxTRABAJADOR("17").Cap2
                End If
                dblSMG = IIf(mCONCEPTOSxTRABAJADOR("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * faktor
                If mTRAB.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    mCONCEPTOSxTRABAJADOR("EX17").Total = mCONCEPTOSxTRABAJADOR("17").Total
                    mCONCEPTOSxTRABAJADOR("17").Exento = mCONCEPTOSxTRABAJADOR("17").Total
                    mCONCEPTOSxTRABAJADOR("17").Gravado = mCONCEPTOSxTRABAJADOR("17").Total - mCONCEPTOSxTRABAJADOR("17").Exento
                Else
                    ' The cap is shared, so half of 17 must fit in what EX10 left. With a cap of
                    ' 500 and EX10 at 200, a 17 total of 800 gives EX17 300 and 500 taxable.
                    If mCONCEPTOSxTRABAJADOR("17").Total / 2 + mCONCEPTOSxTRABAJADOR("EX10").Total <= dblSMG Then
                        mCONCEPTOSxTRABAJADOR("EX17").Total = mCONCEPTOSxTRABAJADOR("17").Total / 2
                        mCONCEPTOSxTRABAJADOR("PGR1").Total += mCONCEPTOSxTRABAJADOR("17").Total / 2
                        mCONCEPTOSxTRABAJADOR("17").Exento = mCONCEPTOSxTRABAJADOR("17").Total / 2
                        mCONCEPTOSxTRABAJADOR("17").Gravado = mCONCEPTOSxTRABAJADOR("17").Total - mCONCEPTOSxTRABAJADOR("17").Exento
                    Else
                        ' EX17 gets the remainder dblSMG − EX10, and only the amount above it is
                        ' added to PGR1.
                        mCONCEPTOSxTRABAJADOR("EX17").Total = dblSMG - mCONCEPTOSxTRABAJADOR("EX10").Total
                        mCONCEPTOSxTRABAJADOR("PGR1").Total += mCONCEPTOSxTRABAJADOR("17").Total - mCONCEPTOSxTRABAJADOR("EX17").Total
                        mCONCEPTOSxTRABAJADOR("17").Exento = dblSMG - mCONCEPTOSxTRABAJADOR("EX10").Total
                        mCONCEPTOSxTRABAJADOR("17").Gravado = mCONCEPTOSxTRABAJADOR("17").Total - mCONCEPTOSxTRABAJADOR("17").Exento
                    End If
                End If
            End If
            ' Concept 18 follows 17, with the shared cap reduced by both EX10 and EX17.
            If mCONCEPTOSxTRABAJADOR("18").Capturado Then
                If mCONCEPTOSxTRABAJADOR("18").Cap1 <> 0 And mCONCEPTOSxTRABAJADOR("18").Cap2 = 0 Then
                    mCONCEPTOSxTRABAJADOR("18").Total = mTRAB.SueldoDiario * 2 * mCONCEPTOSxTRABAJADOR("18").Cap1
                End If
                If mCONCEPTOSxTRABAJADOR("18").Cap1 = 0 And mCONCEPTOSxTRABAJADOR("18").Cap2 <> 0 Then
                    mCONCEPTOSxTRABAJADOR("18").Total = mCONCEPTOSxTRABAJADOR("18").Cap2
                End If
                dblSMG = IIf(mCONCEPTOSxTRABAJADOR("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * faktor
                If mTRAB.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    mCONCEPTOSxTRABAJADOR("EX18").Total = mCONCEPTOSxTRABAJADOR("18").Total
                    mCONCEPTOSxTRABAJADOR("18").Exento = mCONCEPTOSxTRABAJADOR("18").Total
                    mCONCEPTOSxTRABAJADOR("18").Gravado = mCONCEPTOSxTRABAJADOR("18").Total - mCONCEPTOSxTRABAJADOR("18").Exento
                Else
                    If mCONCEPTOSxTRABAJADOR("18").Total / 2 + mCONCEPTOSxTRABAJADOR("EX10").Total + mCONCEPTOSxTRABAJADOR("EX17").Total <= dblSMG Then
                        mCONCEPTOSxTRABAJADOR("EX18").Total = mCONCEPTOSxTRABAJADOR("18").Total / 2
                        mCONCEPTOSxTRABAJADOR("PGR1").Total += mCONCEPTOSxTRABAJADOR("18").Total / 2
                        mCONCEPTOSxTRABAJADOR("18").Exento = mCONCEPTOSxTRABAJADOR("18").Total / 2
                        mCONCEPTOSxTRABAJADOR("18").Gravado = mCONCEPTOSxTRABAJADOR("18").Total - mCONCEPTOSxTRABAJADOR("18").Exento
                    Else
                        mCONCEPTOSxTRABAJADOR("EX18").Total = dblSMG - mCONCEPTOSxTRABAJADOR("EX10").Total - mCONCEPTOSxTRABAJADOR("EX17").Total
                        mCONCEPTOSxTRABAJADOR("PGR1").Total += mCONCEPTOSxTRABAJADOR("18").Total - mCONCEPTOSxTRABAJADOR("EX18").Total
                        mCONCEPTOSxTRABAJADOR("18").Exento = dblSMG - mCONCEPTOSxTRABAJADOR("EX10").Total - mCONCEPTOSxTRABAJADOR("EX17").Total
                        mCONCEPTOSxTRABAJADOR("18").Gravado = mCONCEPTOSxTRABAJADOR("18").Total - mCONCEPTOSxTRABAJADOR("18").Exento
                    End If
                    ' Floors EX18 at 0 when EX10 and EX17 already exceed the cap. For example, a
                    ' cap of 500 with EX10 300 and EX17 250 gives −50, stored as 0.
                    If mCONCEPTOSxTRABAJADOR("EX18").Total <= 0 Then
                        mCONCEPTOSxTRABAJADOR("EX18").Total = 0
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 20A from vacation days owed up to the leave date. A captured concept prices
    ''' Cap1 days at SueldoDiario, else takes Cap2 as an amount, else uses 0. Otherwise the days are
    ''' prorated from the last work anniversary to FechaBaja. On both paths the whole amount is
    ''' taxable and is added to PGR1.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mFINIQUITO As CLS_FINIQUITO)

        Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Try
            If oCONCEPTOS("20A").Capturado = True Then
                If oCONCEPTOS("20A").Cap1 <> 0 Then
                    oCONCEPTOS("20A").Total = oCONCEPTOS("20A").Cap1 * oTRABAJADOR.SueldoDiario
                ElseIf oCONCEPTOS("20A").Cap2 <> 0 Then
                    oCONCEPTOS("20A").Total = oCONCEPTOS("20A").Cap2
                Else
                    oCONCEPTOS("20A").Total = 0
                End If
                oCONCEPTOS("PGR1").Total += oCONCEPTOS("20A").Total
                oCONCEPTOS("20A").Exento = 0
                oCONCEPTOS("20A").Gravado = oCONCEPTOS("20A").Total - oCONCEPTOS("20A").Exento
            Else
                Dim mFechaUltimoAniversario As Date
                Dim mDiasBaseLiquidacion As Integer

                'Calcular fecha base para liquidacion de vacaciones
                mFechaUltimoAniversario = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                ' If the leave date falls before the anniversary returned for FechaIngreso, the
                ' anniversary a year earlier is used, so the counted span does not start after
                ' FechaBaja.
                If mFINIQUITO.FechaBaja < mFechaUltimoAniversario Then
                    mFechaUltimoAniversario = DateAdd(DateInterval.Year, -1, mFechaUltimoAniversario)
                End If

                ' Both end days are counted: an anniversary and a leave date 99 days apart give
                ' 100 days.
                mDiasBaseLiquidacion = DateDiff(DateInterval.Day, mFechaUltimoAniversario, mFINIQUITO.FechaBaja) + 1
                'Obtener proporcion de dias que le corresponde de vacaciones.
                Dim mDiasVacaciones As Double
                Dim mMontoVacaciones As Double
                ' Prorates the yearly entitlement: 12 days a year over 100 days gives 12 / 365 ×
                ' 100 ≈ 3.29 days, worth about 986.30 at a SueldoDiario of 300.
                mDiasVacaciones = (oTRABAJADOR.PrestacionVacaciones / 365) * mDiasBaseLiquidacion
                mMontoVacaciones = mDiasVacaciones * oTRABAJADOR.SueldoDiario
                Dim mMontoPrimaVacacional As Double = oCONCEPTOS("20A").Total * (oTRABAJADOR.PrestacionPrimaVacacional / 100)
                ' Cap1 is overwritten with the computed days, so the concept keeps the figure
                ' behind its amount.
                oCONCEPTOS("20A").Cap1 = mDiasVacaciones
                oCONCEPTOS("20A").Total = mMontoVacaciones
                oCONCEPTOS("PGR1").Total += mMontoVacaciones
                oCONCEPTOS("20A").Exento = 0
                oCONCEPTOS("20A").Gravado = oCONCEPTOS("20A").Total - oCONCEPTOS("20A").Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept 20B from a balance of vacation days times SueldoDiario, all of it taxable.
    ''' The balance is Cap1 when the concept is captured. Otherwise, when PagaVac is "SI", it comes
    ''' from the worker's row in gdtVACACIONESSALDOS; without such a row it stays 0. Unlike 20A,
    ''' nothing is added to PGR1 here.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mFINIQUITO As CLS_FINIQUITO)

        Dim oTRABAJADOR As CLS_TRABAJADORc
        oTRABAJADOR = mTRABAJADOR
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim oFINIQUITO As CLS_FINIQUITO = mFINIQUITO

        ' These are Integers, so the balance and its two companion values are written back to the
        ' Cap fields as whole numbers.
        Dim mSaldo As Integer = 0
        Dim mPrestacion As Integer = 0
        Dim mDuracion As Integer = 0

        Try
            If oCONCEPTOS("20B").Capturado = True Then
                mSaldo = oCONCEPTOS("20B").Cap1
            Else
                If oFINIQUITO.PagaVac = "SI" Then
                    ' Only the first matching row is used when the table holds several for the
                    ' same worker.
                    Dim rowsSaldosVac() As DataRow = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & oFINIQUITO.ClaveTrabajador & "'")
                    If rowsSaldosVac.Length > 0 Then
                        mSaldo = rowsSaldosVac(0)("SALDO")
                        mPrestacion = rowsSaldosVac(0)("PRESTACION")
                        mDuracion = rowsSaldosVac(0)("DURACION")
                        oCONCEPTOS("20B").Cap1 = mSaldo
                        oCONCEPTOS("20B").Cap2 = mPrestacion
                        oCONCEPTOS("20B").Cap3 = mDuracion
                    End If
                End If
            End If

            'termina segun catalogo de saldos de vacaciones.
            oCONCEPTOS("20B").Cap1 = mSaldo
            ' The Cap fields are written on every path. On the captured path mPrestacion and
            ' mDuracion are still 0, so Cap2 and Cap3 become 0.
            oCONCEPTOS("20B").Cap2 = mPrestacion
            oCONCEPTOS("20B").Cap3 = mDuracion
            ' Example: a balance of 6 days at a SueldoDiario of 300 gives 1800.
            oCONCEPTOS("20B").Total = mSaldo * oTRABAJADOR.SueldoDiario
            oCONCEPTOS("20B").Exento = 0
            oCONCEPTOS("20B").Gravado = oCONCEPTOS("20B").Total

        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Looks up the premium percentage for the worker's type and seniority year, then delegates the
    ''' amount. Concept 21 goes to p_21_PRIMA_VACACIONAL_CAPTURADA_ when captured, and to
    ''' p_21_PRIMA_VACACIONAL_PROPORCIONAL_ otherwise. Only the captured path receives the
    ''' percentage, in Cap2.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOSxTRABAJADOR As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOSxTRABAJADOR = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim oCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            Dim mAntiguedad As Double
            ' The seniority year is counted from FechaIngreso to the period's FechaInicial. 800
            ' days gives 800 / 365 ≈ 2.19, truncated to 2, plus 1, so year 3.
            mAntiguedad = Convert.ToDouble(DateDiff(DateInterval.Day, oTRABAJADOR.FechaIngreso, oPERIODO.FechaInicial)) / 365
            mAntiguedad = Decimal.Truncate(mAntiguedad)
            mAntiguedad += 1

            '*** ENCONTRAR PORCENTAJE DE PRIMA VACACIONAL DEL TIPO DE TALONARIO ***
            Dim Registros() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & oTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mAntiguedad & "'")
            ' Stays 0 when no row matches the type and year, and the captured path then receives a
            ' 0 percentage.
            Dim dblPORCENTAJE As Double = 0

            If Registros.Length > 0 Then
                Dim oDIAS_VACACIONES As Integer = Registros(0)("dias_vacaciones")
                ' Stored as a fraction: a table value of 25 becomes 0.25.
                dblPORCENTAJE = Registros(0)("porcentaje_prima")
                dblPORCENTAJE = dblPORCENTAJE / 100
            End If

            If mCONCEPTOSxTRABAJADOR("21").Capturado Then
                mCONCEPTOSxTRABAJADOR("21").Cap2 = dblPORCENTAJE
                p_21_PRIMA_VACACIONAL_CAPTURADA_(oTRABAJADOR, oPERIODO, mCONCEPTOSxTRABAJADOR, oCONCEPTOSANUALES)
            Else
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(oTRABAJADOR, oPERIODO, mCONCEPTOSxTRABAJADOR, oCONCEPTOSANUALES)
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 30 as a prorated yearly amount and splits it into exempt and taxable parts.
    ''' The annual exemption is 30 daily base values, reduced by what EX30 has already accumulated
    ''' this year. A captured concept takes Cap1, or Cap2 when Cap1 is zero, directly as the amount.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim oTRABAJADOR As CLS_TRABAJADOR
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            oCONCEPTOS = mCONCEPTOS
            oTRABAJADOR = mTRABAJADOR
            If oCONCEPTOS("30").Capturado = True Then
                ' Cap1 is tested as a Boolean, which is true for any nonzero value; here it holds
                ' an amount, not a day count.
                If oCONCEPTOS("30").Cap1 Then
                    oCONCEPTOS("30").Total = oCONCEPTOS("30").Cap1
                ElseIf oCONCEPTOS("30").Cap2 Then
                    oCONCEPTOS("30").Total = oCONCEPTOS("30").Cap2
                Else
                    oCONCEPTOS("30").Total = 0
                End If
            Else

                ' The parsed text has 01 for both day and month, so it reads the same in day-first
                ' and month-first cultures. The year is the year of the leave date.
                Dim mFechaBaseLiquidacion As Date = "01/01/" & mFINIQUITO.FechaBaja.Year.ToString
                ' Counting starts on the first day of the leave year, or on FechaIngreso when the
                ' worker joined later in that year.
                If mFINIQUITO.FechaIngreso > mFechaBaseLiquidacion Then
                    mFechaBaseLiquidacion = mFINIQUITO.FechaIngreso
                End If

                'Obtener fechas de ausentismos del ejercicio actual.
                Dim mDiasAusentismos As Integer
                Dim mTablaAusentismos As DataTable = oTRABAJADOR.GetAusentismos
                Dim indexSelect As String
                If mTablaAusentismos IsNot Nothing Then
                    ' The #...# literals use the month-first form that DataTable expressions read
                    ' regardless of culture. Each matching row of type F, P, X or S removes one
                    ' day.
                    indexSelect = "(fecha_ausentismo>=#" & Format(mFechaBaseLiquidacion, "MM/dd/yyyy") & "#) " & _
                                    "AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) " & _
                                    "AND (tipo_ausentismo IN ('F','P','X','S'))" 'Se descuentan de aguinaldo.
                    mDiasAusentismos = mTablaAusentismos.Select(indexSelect).Length
                End If

                ' The inclusive day count minus absences: 200 days with 5 absences gives 195.
                Dim mDiasBaseLiquidacion As Integer = DateDiff(DateInterval.Day, mFechaBaseLiquidacion, mFINIQUITO.FechaBaja) + 1 - mDiasAusentismos
                'Obtener proporcion de dias que le corresponde de aguinaldos.
                Dim mDiasAguinaldo As Double = oTRABAJADOR.PrestacionAguinaldo / 365
                Dim mDiasDevengados As Integer = mDiasBaseLiquidacion
                ' Example: PrestacionAguinaldo 15, 195 days and a SueldoDiario of 300 give 15 /
                ' 365 × 195 ≈ 8.01 days and about 2404.11.
                Dim mMontoDevengado As Double = mDiasAguinaldo * mDiasDevengados * oTRABAJADOR.SueldoDiario
                oCONCEPTOS("30").Cap1 = mDiasAguinaldo * mDiasDevengados
                oCONCEPTOS("30").Cap3 = mDiasDevengados
                oCONCEPTOS("30").Total = mMontoDevengado
            End If

            'Calcular montos sobre los días que le corresponden.
            Dim mSMG As Double = IIf(oCONCEPTOS("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            ' The remaining annual exemption: a base of 100 gives 3000, and with 1000 already
            ' exempt this year 2000 is left. The next step floors it at 0.
            mSMG -= mANUALES("EX30").AcumuladoAnual
            mSMG = IIf(mSMG < 0, 0, mSMG)
            ' A total of 2404.11 against 2000 gives 2000 exempt and 404.11 taxable. A total at or
            ' under the remainder is fully exempt, and a used-up exemption makes all of it
            ' taxable. This method adds nothing to PGR1.
            If oCONCEPTOS("30").Total > mSMG And mSMG > 0 Then
                oCONCEPTOS("EX30").Total = mSMG
                oCONCEPTOS("30").Exento = mSMG
                oCONCEPTOS("30").Gravado = oCONCEPTOS("30").Total - oCONCEPTOS("30").Exento
            ElseIf oCONCEPTOS("30").Total <= mSMG And mSMG > 0 Then
                oCONCEPTOS("EX30").Total = oCONCEPTOS("30").Total
                oCONCEPTOS("30").Exento = oCONCEPTOS("30").Total
                oCONCEPTOS("30").Gravado = oCONCEPTOS("30").Total - oCONCEPTOS("30").Exento
            ElseIf mSMG = 0 Then
                oCONCEPTOS("EX30").Total = 0
                oCONCEPTOS("30").Exento = 0
                oCONCEPTOS("30").Gravado = oCONCEPTOS("30").Total - oCONCEPTOS("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try

    End Function

    'Indemnización Legal
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mFINIQUITO As CLS_FINIQUITO)
        ' Computes concept 32. A captured concept prices Cap1 days at SueldoDiario, else takes
        ' Cap2 or Cap3 as an amount. Otherwise the first nonzero of AntiguedadMonto,
        ' IndemnizacionMeses, IndeminizacionDias and AntiguedadDias sets the amount; with all four
        ' at 0 the Total keeps its prior value. No exempt split happens here;
        ' c_EXENTOS_INDEMNIZACION_ runs later in ProcesarCalculoFiniquito.
        Try
            Dim oCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("32")
            If oCONCEPTO.Capturado Then
                'CONCEPTO CAPTURADO
                If oCONCEPTO.Cap1 <> 0 Then
                    oCONCEPTO.Total = (oCONCEPTO.Cap1) * mTRABAJADOR.SueldoDiario
                ElseIf oCONCEPTO.Cap2 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap2
                ElseIf oCONCEPTO.Cap3 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap3
                Else
                    oCONCEPTO.Total = 0
                End If
            Else
                'DEFINIR SI EL SALARIO DE CALCULO DE INDEMNIZACIÓN ES EL DIARIO O INTEGRADO.
                Dim mSueldoIndemnizacion As Double = IIf(mFINIQUITO.ClaveFiniquito = "F05", mTRABAJADOR.SueldoIntegrado, mTRABAJADOR.SueldoDiario)

                ' SueldoIntegrado prices the days only when ClaveFiniquito is "F05"; any other key
                ' uses SueldoDiario.
                If mFINIQUITO.AntiguedadMonto <> 0 Then 'Indemnizacion
                    ' A fixed amount is stored as it is, and Cap1 becomes its day equivalent:
                    ' 12000 at a wage of 400 is 30 days.
                    oCONCEPTO.Cap1 = mFINIQUITO.AntiguedadMonto / mSueldoIndemnizacion
                    oCONCEPTO.Total = mFINIQUITO.AntiguedadMonto
                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then 'Indemnizacion
                    ' Months count as 30 days each: 3 months at 400 give Cap1 90 and a Total of
                    ' 36000.
                    oCONCEPTO.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    oCONCEPTO.Total = mFINIQUITO.IndemnizacionMeses * 30 * mSueldoIndemnizacion
                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                    oCONCEPTO.Cap1 = mFINIQUITO.IndeminizacionDias
                    oCONCEPTO.Total = mFINIQUITO.IndeminizacionDias * mSueldoIndemnizacion
                ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                    oCONCEPTO.Cap1 = mFINIQUITO.AntiguedadDias
                    oCONCEPTO.Total = mFINIQUITO.AntiguedadDias * mSueldoIndemnizacion
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try

    End Function

    'Indemnización Legal
    Public Function p_32A_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mFINIQUITO As CLS_FINIQUITO)
        ' Computes concept 32A. The captured path matches p_32_Indemnizacion. The calculated path
        ' multiplies AntiguedadDias by the worker's Antiguedad and prices the resulting days at
        ' SueldoIntegrado for an "F05" settlement, or at SueldoDiario otherwise.
        Try
            Dim oCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("32A")

            Dim mSueldoExencion As Double = IIf(mCONCEPTOS("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            If oCONCEPTO.Capturado Then
                'CONCEPTO CAPTURADO
                If oCONCEPTO.Cap1 <> 0 Then
                    oCONCEPTO.Total = (oCONCEPTO.Cap1) * mTRABAJADOR.SueldoDiario
                ElseIf oCONCEPTO.Cap2 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap2
                ElseIf oCONCEPTO.Cap3 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap3
                Else
                    oCONCEPTO.Total = 0
                End If
            Else
                'CONCEPTO CALCULADO
                'DEFINIR SI EL SALARIO DE CALCULO DE INDEMNIZACIÓN ES EL DIARIO O INTEGRADO.
                Dim mSueldoIndemnizacion As Double = IIf(mFINIQUITO.ClaveFiniquito = "F05", mTRABAJADOR.SueldoIntegrado, mTRABAJADOR.SueldoDiario)

                ' AntiguedadDias / 365 × (Antiguedad × 365) reduces to AntiguedadDias ×
                ' Antiguedad. Twenty days a year for 5 years gives 100 days, which at 400 a day is
                ' a total of 40000.
                mCONCEPTOS("32A").Cap1 = (((mFINIQUITO.AntiguedadDias) / 365) * (mTRABAJADOR.Antiguedad * 365))
                mCONCEPTOS("32A").Total = mSueldoIndemnizacion * mCONCEPTOS("32A").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("p_32A_Indemnizacion : " & ex.Message)
        End Try

    End Function

    'Prima de Antigüedad
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mFINIQUITO As CLS_FINIQUITO)

        ' Computes concept 33 with the daily wage capped at twice a base value. The base is
        ' UMA_Diario when the concept's AplicaUma is "SI", and SalarioMinimoDf otherwise. The
        ' captured path prices Cap1 days at the capped wage, or takes Cap2 as an amount. The
        ' calculated path multiplies the capped wage by PrimaAntiguedad days per year and by
        ' Antiguedad.
        Try
            Dim mSueldoExencion As Double = IIf(mCONCEPTOS("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            If mCONCEPTOS("33").Capturado Then
                'CONCEPTO CAPTURADO
                If mCONCEPTOS("33").Cap1 <> 0 Then
                    ' With a base of 100 the cap is 200, so a SueldoDiario of 350 is priced at 200
                    ' and a SueldoDiario of 150 at 150.
                    If mTRABAJADOR.SueldoDiario > mSueldoExencion * 2 Then
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * (mSueldoExencion * 2)
                    Else
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS("33").Cap2 <> 0 Then
                    mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap2
                Else
                    mCONCEPTOS("33").Total = 0
                End If
            Else
                'CONCEPTO CALCULADO
                If mTRABAJADOR.SueldoDiario > mSueldoExencion * 2 Then
                    mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS("33").Cap3 = mTRABAJADOR.Antiguedad
                    ' Example: a capped wage of 200 × 12 days × 5 years = 12000. Cap1 keeps the 12
                    ' and Cap3 the 5.
                    mCONCEPTOS("33").Total = (mSueldoExencion * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                Else
                    mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS("33").Cap3 = mTRABAJADOR.Antiguedad
                    mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "Modificado: 2010-09-27"
    ''' <summary>
    ''' Computes concept 44 as a fully exempt amount and sets EX44 to it. A captured concept takes
    ''' the first nonzero Cap field. Otherwise it starts from the "54" balance, when one exists, and
    ''' adds concept 42's current Total. EX44 is assigned here with =, and
    ''' p_44A_LiquidacionFondoAhorroEmpresa then adds to it, so this method must run first.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                            ByVal mPERIODO As CLS_PERIODO, _
                                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            Dim oCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("44")
            If oCONCEPTO.Capturado = True Then  'VIENE POR LAYOUT
                If oCONCEPTO.Cap1 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap1
                ElseIf oCONCEPTO.Cap2 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap2
                ElseIf oCONCEPTO.Cap3 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap3
                Else
                    oCONCEPTO.Total = 0
                End If

                oCONCEPTO.Exento = oCONCEPTO.Total
                mCONCEPTOS("EX44").Total = oCONCEPTO.Exento
            Else
                ' With no "54" balance, Total and Exento are not reset, so concept 42's amount is
                ' added on top of whatever they already held.
                If mSALDOS("54") IsNot Nothing Then
                    oCONCEPTO.Total = mSALDOS("54").Saldo
                    oCONCEPTO.Exento = mSALDOS("54").Saldo
                End If
                ' Example: a balance of 5000 and concept 42 at 250 give a Total and Exento of
                ' 5250.
                oCONCEPTO.Total += mCONCEPTOS("42").Total
                oCONCEPTO.Exento += mCONCEPTOS("42").Total
                mCONCEPTOS("EX44").Total = oCONCEPTO.Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Works like p_44_LiquidacionFondoAhorroTrabajador, but for concept 44A and the "54A" balance.
    ''' It also adds concept 42's Total. It adds its exempt amount to EX44 with +=, so EX44 ends up
    ''' holding both exempt amounts.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                            ByVal mPERIODO As CLS_PERIODO, _
                                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            Dim oCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("44A")
            If oCONCEPTO.Capturado = True Then  'VIENE POR LAYOUT
                If oCONCEPTO.Cap1 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap1
                ElseIf oCONCEPTO.Cap2 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap2
                ElseIf oCONCEPTO.Cap3 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap3
                Else
                    oCONCEPTO.Total = 0
                End If

                oCONCEPTO.Exento = oCONCEPTO.Total
                mCONCEPTOS("EX44").Total += oCONCEPTO.Exento
            Else
                If mSALDOS("54A") IsNot Nothing Then
                    oCONCEPTO.Total = mSALDOS("54A").Saldo
                    oCONCEPTO.Exento = mSALDOS("54A").Saldo
                End If
                oCONCEPTO.Total += mCONCEPTOS("42").Total
                oCONCEPTO.Exento += mCONCEPTOS("42").Total
                ' Example: EX44 at 5250 from concept 44 plus a 44A exempt amount of 5250 leaves
                ' EX44 at 10500.
                mCONCEPTOS("EX44").Total += oCONCEPTO.Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept 45 for the month and mirrors it into concept 49 with its exempt and taxable
    ''' parts. Nothing runs unless DVIG is positive or 45 is captured. The amount is computed only
    ''' on a month-end period or when captured; on other periods it is 0, and it is still written.
    ''' The exemption is capped at a monthly value derived from the daily base.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Declared outside Try so that the Catch can put the worker's key in its message.
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Try


            Dim mCONCEPTOSxTRABAJADOR As CLS_COLLECTION_CONCEPTOS
            Dim oPERIODO As CLS_PERIODO
            mCONCEPTOSxTRABAJADOR = mCONCEPTOS
            oPERIODO = mPERIODO
            oTRABAJADOR = mTRABAJADOR

            If mCONCEPTOSxTRABAJADOR("DVIG").Total > 0 Or mCONCEPTOS("45").Capturado Then

                ' Days in this run plus days already accumulated this month, held as whole days in
                ' Integer variables.
                Dim NumeroWorkedDays As Integer = mCONCEPTOSxTRABAJADOR("DVIG").Total + mCONCEPTOSxTRABAJADOR("DVAC").Total
                Dim NumeroWorkedDaysSofar As Integer = mANUALES("DVIG").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual

                Dim mSueldoNominal As Double = mANUALES("01").AcumuladoMensual + _
                                            mANUALES("05").AcumuladoMensual + _
                                            mANUALES("20").AcumuladoMensual

                ' A worker hired inside this period has no earlier run this month, so the
                ' month-to-date days and wage sums are dropped.
                If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                    NumeroWorkedDaysSofar = 0
                    mSueldoNominal = 0
                End If


                Dim dblSMG, dblSUELDO_MENSUAL, _
                dblPORCENTAJE_VALES_DESPENSA, _
                dblVALES_DESPENSA_REAL, dblEXENTO_VALES_DESPENSA As Double
                dblSMG = IIf(mCONCEPTOSxTRABAJADOR("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' The monthly cap is daily base × 15.2, rounded to whole units: a base of 100
                ' gives 1520. Math.Round with no mode rounds a .5 to the even neighbour.
                dblSUELDO_MENSUAL = dblSMG * 15.2 ' Aqui se multiplica por un tope del exencion mensual 
                dblSUELDO_MENSUAL = Math.Round(dblSUELDO_MENSUAL, 0)

                dblVALES_DESPENSA_REAL = 0

                If mPERIODO.IsMesFin Or mCONCEPTOSxTRABAJADOR("45").Capturado Then

                    If mCONCEPTOSxTRABAJADOR("45").Capturado = True Then
                        If mCONCEPTOSxTRABAJADOR("45").Cap1 <> 0 Then
                            ' A captured amount is used as entered, without the cap or the
                            ' rounding below.
                            dblVALES_DESPENSA_REAL = mCONCEPTOSxTRABAJADOR("45").Cap1
                        Else
                            dblVALES_DESPENSA_REAL = 0
                        End If
                    Else
                        ' Types whose key starts with "S" get 8 daily base values per 30 days. A
                        ' base of 100 over 30 days gives 100 × 8 / 30 × 30 = 800.
                        If Mid(oTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                            dblPORCENTAJE_VALES_DESPENSA = gPARAMS02.ValesDespensaSp
                            dblVALES_DESPENSA_REAL = dblSMG * 8.0 / 30.0 * (NumeroWorkedDays + NumeroWorkedDaysSofar)
                        Else
                            dblPORCENTAJE_VALES_DESPENSA = gPARAMS02.ValesDespensaCp
                            ' Other types get a percentage of concepts 01, 05 and 20 in this run
                            ' plus their month-to-date sum. For example 10000 at a rate of 0.1
                            ' gives 1000, which stays under a 1520 cap.
                            dblVALES_DESPENSA_REAL = (mCONCEPTOSxTRABAJADOR("01").Total + mCONCEPTOSxTRABAJADOR("05").Total + mCONCEPTOSxTRABAJADOR("20").Total + mSueldoNominal) * dblPORCENTAJE_VALES_DESPENSA
                        End If
                        If dblVALES_DESPENSA_REAL > dblSUELDO_MENSUAL Then
                            dblVALES_DESPENSA_REAL = dblSUELDO_MENSUAL
                        End If
                        ' Rounds to a whole amount, going up only when the fraction exceeds 0.5:
                        ' 812.51 becomes 813, while 812.5 and 812.4 become 812.
                        If dblVALES_DESPENSA_REAL - Decimal.Truncate(dblVALES_DESPENSA_REAL) > 0.5 Then
                            dblVALES_DESPENSA_REAL = Decimal.Add(Decimal.Truncate(dblVALES_DESPENSA_REAL), 1)
                        Else
                            dblVALES_DESPENSA_REAL = Decimal.Truncate(dblVALES_DESPENSA_REAL)
                        End If
                    End If
                End If

                mCONCEPTOSxTRABAJADOR("45").Total = dblVALES_DESPENSA_REAL

                ' The exempt part is the amount up to the monthly cap. Computed amounts are
                ' already capped, so only a captured amount can leave a taxable part.
                dblEXENTO_VALES_DESPENSA = IIf(mCONCEPTOSxTRABAJADOR("45").Total <= dblSUELDO_MENSUAL, mCONCEPTOSxTRABAJADOR("45").Total, dblSUELDO_MENSUAL)

                mCONCEPTOSxTRABAJADOR("EX49").Total = dblEXENTO_VALES_DESPENSA
                ' EXEN and PGR1 both accumulate with +=, so this step must run only once per
                ' calculation.
                mCONCEPTOSxTRABAJADOR("EXEN").Total += mCONCEPTOSxTRABAJADOR("EX49").Total
                mCONCEPTOSxTRABAJADOR("PGR1").Total += mCONCEPTOSxTRABAJADOR("45").Total - mCONCEPTOSxTRABAJADOR("EX49").Total

                mCONCEPTOSxTRABAJADOR("49").Total = mCONCEPTOSxTRABAJADOR("45").Total
                mCONCEPTOSxTRABAJADOR("49").Exento = dblEXENTO_VALES_DESPENSA
                mCONCEPTOSxTRABAJADOR("49").Gravado = mCONCEPTOSxTRABAJADOR("49").Total - mCONCEPTOSxTRABAJADOR("49").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_ (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    'Liquidación de Caja de Ahorro
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Computes concept 49Y. A captured concept takes the first nonzero of Cap1, Cap2 and Cap3.
        ' Otherwise the "64" balance is used when present; without it, Total keeps its prior
        ' value. No exempt split is made.
        Try
            Dim oCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("49Y")
            If oCONCEPTO.Capturado Then
                'CONCEPTO CAPTURADO
                If oCONCEPTO.Cap1 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap1
                ElseIf oCONCEPTO.Cap2 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap2
                ElseIf oCONCEPTO.Cap3 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap3
                Else
                    oCONCEPTO.Total = 0
                End If
            Else
                If mSALDOS("64") IsNot Nothing Then
                    oCONCEPTO.Total = mSALDOS("64").Saldo
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try

    End Function

    'Liquidación de Intereses de Caja de Ahorro
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Computes concept 49Z only when captured, from the first nonzero Cap field; when it is
        ' not captured, its Total is not touched.
        Try
            Dim oCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("49Z")
            If oCONCEPTO.Capturado Then
                'CONCEPTO CAPTURADO
                If oCONCEPTO.Cap1 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap1
                ElseIf oCONCEPTO.Cap2 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap2
                ElseIf oCONCEPTO.Cap3 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap3
                Else
                    oCONCEPTO.Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try

    End Function
#End Region

#Region "Modificado: 2011-05-11"

    'determinar automaticamente pago de subsidio.
    '13/09/2010
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                            ByVal mPERIODO As CLS_PERIODO, _
                                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                            ByVal AplicaPagoSubs As Boolean)
        ' The tax step called by ProcesarCalculoFiniquito. It passes all its arguments, including
        ' the AplicaPagoSubs flag, to CalculaISRFiniquitoIncisoC and adds only the error message.
        ' Being Overridable, it can be replaced by a derived class.
        Try

            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes tax IMP1, credit CRED and their difference for this run. The taxable PGR1 is
    ''' projected to a month with DiasProyecta and the paid days, run through the tax and credit
    ''' tables, and scaled back to the paid days. With no paid days, month-to-date figures are used
    ''' instead, and amounts already charged this month are subtracted. A positive difference goes
    ''' to 51 and a negative one to 51A. Month-end periods then apply further rules for a negative
    ''' IMP1.
    ''' </summary>
    Public Overridable Function d_51_ISPT_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc
            oTRABAJADOR = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim oANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES


            Dim dblEMPLEADOS_ISPT As Double
            Dim dblLimiteInferior, dblCuotaFija, dblPorc, dblBaseGrav, MontoSubsidioMensual_ As Double
            Dim dblFactorMensualizacion As Double
            Dim dblTotalOtrosIngresosNomina As Double
            Dim dblTotalOtrosIngresosNominaPG As Double
            Dim dblTotalOtrosIngresosAcumuladosMensual As Double

            ' DiasProyecta converts per-day figures to a month and back, e.g. 30.4.
            dblFactorMensualizacion = gPARAMS02.DiasProyecta

            ' Paid days in this run are worked days, vacation days and DPEND days.
            dblTotalOtrosIngresosNomina = oCONCEPTOS("DVIG").Total + oCONCEPTOS("DVAC").Total + oCONCEPTOS("DPEND").Total
            dblTotalOtrosIngresosAcumuladosMensual = oANUALES("DVIG").AcumuladoMensual + _
                                            oANUALES("DVAC").AcumuladoMensual + _
                                            oANUALES("DPEND").AcumuladoMensual

            If dblTotalOtrosIngresosNomina > 0 Then
                ' Projection: PGR1 3000 over 15 days with DiasProyecta 30.4 gives a monthly base
                ' of 3000 / 15 × 30.4 = 6080.
                dblTotalOtrosIngresosNominaPG = (oCONCEPTOS("PGR1").Total / dblTotalOtrosIngresosNomina) * dblFactorMensualizacion
            Else
                ' Without paid days, the base is the month-to-date PGR1 plus this run's PGR1, with
                ' no scaling.
                dblTotalOtrosIngresosNominaPG = oANUALES("PGR1").AcumuladoMensual + _
                                                oCONCEPTOS("PGR1").Total
            End If

            ' The bracket from table 113 gives the tax values below, and the CuotaFija of the
            ' table 115 bracket gives the credit.
            Dim oTABLE_IMPUESTOS As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(dblTotalOtrosIngresosNominaPG)
            Dim oTABLE_SUBSIDIO_AL_EMPLEO As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(dblTotalOtrosIngresosNominaPG)
            Dim oTABLE_CREDITO_AL_SALARIO As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(dblTotalOtrosIngresosNominaPG)

            dblLimiteInferior = oTABLE_IMPUESTOS.LimiteInferior

            dblCuotaFija = oTABLE_IMPUESTOS.CuotaFija

            dblPorc = oTABLE_IMPUESTOS.Excedente / 100

            dblBaseGrav = (dblTotalOtrosIngresosNominaPG - dblLimiteInferior)

            ' Tax = (base − LimiteInferior) × Excedente% + CuotaFija. For example (6080 − 5000) ×
            ' 0.10 + 300 = 408.
            dblEMPLEADOS_ISPT = (dblBaseGrav * dblPorc) + dblCuotaFija

            'Calculo de ISPT

            If dblTotalOtrosIngresosNomina > 0 Then
                ' Scaled back to the paid days: 408 / 30.4 × 15 ≈ 201.32.
                oCONCEPTOS("IMP1").Total = (dblEMPLEADOS_ISPT / dblFactorMensualizacion) * dblTotalOtrosIngresosNomina
            Else
                ' Without paid days, the full monthly tax is reduced by the IMP1 already charged
                ' this month.
                oCONCEPTOS("IMP1").Total = dblEMPLEADOS_ISPT - oANUALES("IMP1").AcumuladoMensual
            End If
            'Subsidio.
            oCONCEPTOS("SUBS").Total = 0

            'Calculo de Credito al salario
            MontoSubsidioMensual_ = oTABLE_CREDITO_AL_SALARIO.CuotaFija
            If dblTotalOtrosIngresosNomina > 0 Then
                ' The credit is prorated the same way: a CuotaFija of 400 gives 400 / 30.4 × 15 ≈
                ' 197.37.
                oCONCEPTOS("CRED").Total = (MontoSubsidioMensual_ / dblFactorMensualizacion) * dblTotalOtrosIngresosNomina
            Else
                oCONCEPTOS("CRED").Total = MontoSubsidioMensual_ - oANUALES("CRED").AcumuladoMensual
            End If

            'Diferencia
            dblEMPLEADOS_ISPT = oCONCEPTOS("IMP1").Total - oCONCEPTOS("CRED").Total

            ' The net 201.32 − 197.37 = 3.95 goes to 51. A net of 0 or less goes to 51A as a
            ' negative value.
            If dblEMPLEADOS_ISPT > 0 Then 'limite es 0.01 recomendar 1 peso.
                oCONCEPTOS("51").Total = dblEMPLEADOS_ISPT
                oCONCEPTOS("51A").Total = 0
            Else
                oCONCEPTOS("51").Total = 0
                oCONCEPTOS("51A").Total = dblEMPLEADOS_ISPT
                ' With no paid days, a negative result is not kept: 51A is zeroed and CRED is
                ' lowered to equal IMP1.
                If dblTotalOtrosIngresosNomina <= 0 Then
                    oCONCEPTOS("51A").Total = 0
                    oCONCEPTOS("CRED").Total = oCONCEPTOS("IMP1").Total
                End If
            End If

            'validar si es el ultac nomina del mes para calcular con las proporciones acumuladas de ausentismos, deducciones y percepciones.
            If mPERIODO.IsMesFin = True Then

                ' The length of the month containing the period's FechaInicial; the credit is
                ' prorated per day of it.
                Dim DiasMesFiniquito As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim dblDiasPagoDevEIsptMesActual As Double = 0

                ' Net paid days for the month are worked, SEPD, pending and vacation days, minus
                ' absences and incapacity days, for this run and month-to-date. DINCAP is taken as
                ' an absolute value, so a negative entry still reduces the count.
                dblDiasPagoDevEIsptMesActual += oCONCEPTOS("DVIG").Total + oCONCEPTOS("SEPD").Total + oCONCEPTOS("DPEND").Total + oCONCEPTOS("DVAC").Total
                dblDiasPagoDevEIsptMesActual -= (oCONCEPTOS("DAUS").Total + IIf(oCONCEPTOS("DINCAP").Total < 0, oCONCEPTOS("DINCAP").Total * -1, oCONCEPTOS("DINCAP").Total))

                dblDiasPagoDevEIsptMesActual += oANUALES("DVIG").AcumuladoMensual + _
                                                oANUALES("SEPD").AcumuladoMensual + _
                                                oANUALES("DPEND").AcumuladoMensual + _
                                                oANUALES("DVAC").AcumuladoMensual
                dblDiasPagoDevEIsptMesActual -= (oANUALES("DAUS").AcumuladoMensual + IIf(oANUALES("DINCAP").AcumuladoMensual < 0, oANUALES("DINCAP").AcumuladoMensual * -1, oANUALES("DINCAP").AcumuladoMensual))

                ' When the worker allows a refund and IMP1 is negative, the refund goes to 800.
                ' 51A becomes the credit per day of the month times net paid days, negated: CRED
                ' 400, a 30-day month and 20 days give −266.67.
                If mTRABAJADOR.Aplica_Dev_ISR = True And oCONCEPTOS("IMP1").Total < 0 Then 'Reglamento art 88
                    oCONCEPTOS("800").Total = oCONCEPTOS("IMP1").Total * -1
                    oCONCEPTOS("51").Total = 0
                    oCONCEPTOS("51A").Total = (oCONCEPTOS("CRED").Total / DiasMesFiniquito) * dblDiasPagoDevEIsptMesActual * -1

                    ' If PERC holds no positive earnings, the tax, the credit and the refund are
                    ' all cleared.
                    If oCONCEPTOS("PERC").Total <= 0 Then
                        oCONCEPTOS("IMP1").Total = 0
                        oCONCEPTOS("CRED").Total = 0
                        oCONCEPTOS("800").Total = 0
                    End If
                ElseIf mTRABAJADOR.Aplica_Dev_ISR = False And oCONCEPTOS("IMP1").Total < 0 Then 'Reglamento art 113
                    ' Without the refund option, a negative IMP1 clears the tax, the credit and
                    ' both net concepts.
                    oCONCEPTOS("IMP1").Total = 0
                    oCONCEPTOS("CRED").Total = 0
                    oCONCEPTOS("51").Total = 0
                    oCONCEPTOS("51A").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_FIN_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

#End Region

#Region "Modificado: 2010-12-07"
    ''' <summary>
    ''' Sets concept 53 from concept 45. A captured nonzero Cap1 overrides both 53 and 45, and a
    ''' captured Cap1 of 0 changes nothing. Otherwise 53 copies 45's Total, so this step must run
    ''' after concept 45 is computed.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOSxTRABAJADOR As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOSxTRABAJADOR = mCONCEPTOS

            If mCONCEPTOSxTRABAJADOR("53").Capturado = True Then
                If mCONCEPTOSxTRABAJADOR("53").Cap1 <> 0 Then
                    mCONCEPTOSxTRABAJADOR("53").Total = mCONCEPTOSxTRABAJADOR("53").Cap1
                    mCONCEPTOSxTRABAJADOR("45").Total = mCONCEPTOSxTRABAJADOR("53").Cap1
                End If
            Else
                mCONCEPTOSxTRABAJADOR("53").Total = mCONCEPTOSxTRABAJADOR("45").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function

    'Devolucion de excedente del fondo de ahorro.
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Computes concept 54B only when captured, from the first nonzero Cap field; otherwise its
        ' Total is not touched.
        Try
            Dim dblAcumulado As Double = 0

            dblAcumulado = mANUALES("54B").AcumuladoAnual

            Dim oCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("54B")
            If oCONCEPTO.Capturado Then
                'CONCEPTO CAPTURADO
                If oCONCEPTO.Cap1 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap1
                ElseIf oCONCEPTO.Cap2 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap2
                ElseIf oCONCEPTO.Cap3 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap3
                Else
                    oCONCEPTO.Total = 0
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes DVIG, the days counted as worked. A nonzero Cap1 or a captured flag makes Cap1 the
    ''' value. Otherwise DVIG is DiasTrabajados minus DVAC plus DDESC, e.g. 15 − 3 + 2 = 14.
    ''' Negative results become 0, and DVAC and DDESC must already be set.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN2(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Declared outside Try so that the Catch can name the worker's key.
        Dim mTRAB As CLS_TRABAJADORc
        Try

            Dim mCONCEPTOSxTRABAJADOR As CLS_COLLECTION_CONCEPTOS
            mTRAB = mTRABAJADOR
            mCONCEPTOSxTRABAJADOR = mCONCEPTOS


            If mCONCEPTOSxTRABAJADOR("DVIG").Cap1 <> 0 Or mCONCEPTOSxTRABAJADOR("DVIG").Capturado = True Then
                mCONCEPTOSxTRABAJADOR("DVIG").Total = mCONCEPTOSxTRABAJADOR("DVIG").Cap1
            Else
                mCONCEPTOSxTRABAJADOR("DVIG").Total = mTRAB.DiasTrabajados - mCONCEPTOSxTRABAJADOR("DVAC").Total + mCONCEPTOSxTRABAJADOR("DDESC").Total

            End If

            If mCONCEPTOSxTRABAJADOR("DVIG").Total < 0 Then mCONCEPTOSxTRABAJADOR("DVIG").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRAB.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Same idea as c_DVIG_DiasTrabajados_FIN2, but without DDESC. It adds a 15-day ceiling on
    ''' month-end periods when PagoConfianza is on and the worker type is not "SA".
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTRAB As CLS_TRABAJADORc
        Try

            Dim mCONCEPTOSxTRABAJADOR As CLS_COLLECTION_CONCEPTOS
            Dim mPERIODOxTRABAJADOR As CLS_PERIODO
            mTRAB = mTRABAJADOR
            mPERIODOxTRABAJADOR = mPERIODO
            mCONCEPTOSxTRABAJADOR = mCONCEPTOS


            If mCONCEPTOSxTRABAJADOR("DVIG").Cap1 <> 0 Or mCONCEPTOSxTRABAJADOR("DVIG").Capturado = True Then
                mCONCEPTOSxTRABAJADOR("DVIG").Total = mCONCEPTOSxTRABAJADOR("DVIG").Cap1
            Else
                If gPARAMS02.PagoConfianza = True Then
                    If mTRAB.TipoTrabajador.Trim <> "SA" And mPERIODOxTRABAJADOR.IsMesFin Then 'Sa es de sindicalizados anterior.
                        ' The ceiling applies only when the period has at least 15 days and
                        ' DiasTrabajados exceeds 15: 16 worked days with 2 vacation days give 15 −
                        ' 2 = 13.
                        If mPERIODOxTRABAJADOR.Dias >= 15 And mTRAB.DiasTrabajados > 15 Then
                            mCONCEPTOSxTRABAJADOR("DVIG").Total = 15 - mCONCEPTOSxTRABAJADOR("DVAC").Total
                        Else
                            mCONCEPTOSxTRABAJADOR("DVIG").Total = mTRAB.DiasTrabajados - mCONCEPTOSxTRABAJADOR("DVAC").Total
                        End If
                    Else
                        mCONCEPTOSxTRABAJADOR("DVIG").Total = mTRAB.DiasTrabajados - mCONCEPTOSxTRABAJADOR("DVAC").Total
                    End If
                Else
                    mCONCEPTOSxTRABAJADOR("DVIG").Total = mTRAB.DiasTrabajados - mCONCEPTOSxTRABAJADOR("DVAC").Total

                End If
            End If

            If mCONCEPTOSxTRABAJADOR("DVIG").Total < 0 Then mCONCEPTOSxTRABAJADOR("DVIG").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRAB.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    'Modificado: 16/12/2010, se manejaron dos variables para obtener los ausentismos ya que se desincronizaba el primer o ultimo dia del periodo con el primer dia del corte este se mueve con la primer incidencia del periodo
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Counts absence rows of types F, I, O, P, R, S and PE dated within the period's cut-off
        ' range. The count goes to DAUS and is subtracted from DVIG, floored at 0. DVIG must
        ' already hold the worked days, and running this step twice would subtract twice.
        Dim mCONCEPTOSxTRABAJADOR As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODOxTRABAJADOR As CLS_PERIODO
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            mCONCEPTOSxTRABAJADOR = mCONCEPTOS
            mPERIODOxTRABAJADOR = mPERIODO

            'primer dia del corte.
            Dim dtFechaIni As Date

            ' The month before FechaCorteFinal. January yields 0, which the next check turns into
            ' December of the year before.
            Dim mes As Integer = CInt(mPERIODOxTRABAJADOR.FechaCorteFinal.Month.ToString) - 1
            Dim ayo As Integer = mPERIODOxTRABAJADOR.FechaCorteFinal.Year.ToString

            If mes <= 0 Then
                mes = 12
                ayo -= 1
            End If

            ' dtFechaIni is the 23rd of that previous month, and dtFechaFin the 22nd of
            ' FechaCorteFinal's month.
            dtFechaIni = New Date(ayo, mes, 23)

            'Ultimo dia del corte.
            Dim dtFechaFin As Date
            dtFechaFin = New Date(mPERIODOxTRABAJADOR.FechaCorteFinal.Year, mPERIODOxTRABAJADOR.FechaCorteFinal.Month, 22)

            'Obtener fechas de ausentismos del ejercicio actual.
            Dim mDiasAusentismos As Integer
            Dim mTablaAusentismos As DataTable
            mTablaAusentismos = oTRABAJADOR.GetAusentismos
            Dim indexSelect As String
            ' Without an absence table, the count stays 0 and DVIG changes only through the floor.
            If mTablaAusentismos IsNot Nothing Then
                ' Each matching row counts as one day: 3 rows in range give DAUS 3, so a DVIG of
                ' 14 becomes 11.
                indexSelect = "(fecha_ausentismo>=#" & Format(mPERIODOxTRABAJADOR.FechaCorteInicial, "MM/dd/yyyy") & "#) " & _
                                "AND (fecha_ausentismo<=#" & Format(mPERIODOxTRABAJADOR.FechaCorteFinal, "MM/dd/yyyy") & "#) " & _
                                "AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                mDiasAusentismos = mTablaAusentismos.Select(indexSelect).Length
            End If

            mCONCEPTOSxTRABAJADOR("DAUS").Total = 0
            mCONCEPTOSxTRABAJADOR("DAUS").Total = mDiasAusentismos
            mCONCEPTOSxTRABAJADOR("DVIG").Total -= mCONCEPTOSxTRABAJADOR("DAUS").Total

            If mCONCEPTOSxTRABAJADOR("DVIG").Total < 0 Then mCONCEPTOSxTRABAJADOR("DVIG").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes DINCAP, a count of incapacity days. A captured value comes from Cap1. Otherwise
    ''' counting happens only when PagoVigencia is "NO"; with any other value the Total keeps its
    ''' prior value.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oPERIODO As CLS_PERIODO
        Try
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO

            Dim Incapaccidades As Integer = 0

            If oCONCEPTOS("DINCAP").Capturado = True Then
                oCONCEPTOS("DINCAP").Total = oCONCEPTOS("DINCAP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim indexFA As String
                    Dim fechaINI, fechaFIN As Date

                    ' TipoCorteIncapacidades "A" counts over the cut-off dates; any other value
                    ' uses the period's own dates.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        fechaINI = oPERIODO.FechaCorteInicial
                        fechaFIN = oPERIODO.FechaCorteFinal
                    Else
                        fechaINI = oPERIODO.FechaInicial
                        fechaFIN = oPERIODO.FechaFinal
                    End If

                    ' A last movement inside the window moves the window's start forward to that
                    ' date, so earlier rows are not counted.
                    If oTRABAJADOR.FechaUltimoMov >= fechaINI And oTRABAJADOR.FechaUltimoMov <= fechaFIN Then
                        fechaINI = oTRABAJADOR.FechaUltimoMov
                    End If

                    ' Selects gdtFALTAS rows for this worker with tipo "I" whose date lies in the
                    ' window. The dates are written as dd/MM/yyyy text inside quotes.
                    indexFA = "(cve146='" & oTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fechaINI, "dd/MM/yyyy") & "' and fha194<='" & Format(fechaFIN, "dd/MM/yyyy") & "') and (tipo ='I')"

                    Incapaccidades = gdtFALTAS.Select(indexFA).Length

                    ' For a period category starting with "S", 6 or more days are raised to 7, so
                    ' a count of 6 becomes 7.
                    If Mid(oPERIODO.Categoria.Trim, 1, 1) = "S" And Incapaccidades >= 6 Then
                        Incapaccidades = 7
                    End If

                    oCONCEPTOS("DINCAP").Cap1 = Incapaccidades
                    oCONCEPTOS("DINCAP").Total = Incapaccidades
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Net amount TOTA = PERC − DEDU, e.g. 12000 − 2500 = 9500. Both sums must be final before this
    ''' runs.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        oCONCEPTOS = mCONCEPTOS

        Try
            oCONCEPTOS("TOTA").Total = oCONCEPTOS("PERC").Total - oCONCEPTOS("DEDU").Total

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Runs EXENTOS_INDEMNIZACION_G_ on the concept collection and reports any error.
    ''' ProcesarCalculoFiniquito calls it after concepts 32, 32A, 32B and 33.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try

    End Function

    'PROVISION DE IMSS (del patron) (2009-03-24).-
    Public Function c_PIMSP_PROVISION_IMSS_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Computes the employer provision PIMSP as the sum of eight parts. Each part applies a
        ' rate from the chosen dbPORCIMSS row to a daily wage times days, and PROIV and PROCV also
        ' hold two of the parts on their own. The cfp, cpp, pdp and crpp parts use paid days minus
        ' incapacity days; the risk, ivp, guard and cvp parts also subtract absences. DVIG, DVAC,
        ' DPEND, DAUS and DINCAP must be set first.
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        oCONCEPTOS = mCONCEPTOS

        Try
            'Modificado: 2011-05-23
            '---------------------------------------------------------------------------
            '   SE CALCULA EN BASE AL SALARIO MINIMO O UMA DE VIGENCIA.
            Dim dblSMG As Double
            ' The base value is UMA_Diario when PIMSP's AplicaUma is "SI", and SalarioMinimoDf
            ' otherwise.
            dblSMG = IIf(oCONCEPTOS("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            'ARRIBA DE 25 VSMG SE TOPA EL SALARIO DE COTIZACION.
            Dim dblSMG_T As Double
            ' A threshold of 25 base values: at or above it, the ivp and cvp parts use base × the
            ' ivst column value instead of SueldoIntegrado.
            dblSMG_T = dblSMG * 25

            'SBC > 3 SMG paga sobre el excedente.
            Dim dblSMG_I As Double
            ' A threshold of 3 base values: the cpp part charges only the SueldoIntegrado above
            ' it.
            dblSMG_I = dblSMG * 3

            'Aportaciones Fijas
            Dim mCUOTA_FIJA_PATRON As Double
            Dim mEXCEDENTE_PATRON As Double
            Dim mPENSIONADOS_BENEFICIARIOS_PATRON As Double
            Dim mCESANTIA_VEJEZ_PATRON As Double
            Dim mINVALIDEZ_VIDA_PATRON As Double
            Dim mGUARDERIAS_PRESTACIONES As Double

            Dim dblSMG_M As Double
            Dim mCESANTIA_VEJEZ_PATRON_VAR As Double
            Dim mRETIRO As Double
            Dim mPORCENTAJE_TRABAJADOR_V As Double

            ' Sorted newest first, so row 0 is the latest rate set dated no later than the
            ' period's final date. With no row every rate stays 0 and the provision is 0.
            Dim Registros() As DataRow = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
            If Registros.Length > 0 Then
                With Registros(0)
                    mCUOTA_FIJA_PATRON = .Item("cfp")
                    mEXCEDENTE_PATRON = .Item("cpp")
                    mPENSIONADOS_BENEFICIARIOS_PATRON = .Item("pdp")
                    mCESANTIA_VEJEZ_PATRON = .Item("crpp")
                    mINVALIDEZ_VIDA_PATRON = .Item("ivp")
                    mGUARDERIAS_PRESTACIONES = .Item("guard")
                    dblSMG_M = .Item("ivst")
                    ' retiro, cvp and APINF default to 0 when null; the other columns are read
                    ' without that check.
                    mRETIRO = IIf(IsDBNull(.Item("retiro")) = False, .Item("retiro"), 0)
                    mCESANTIA_VEJEZ_PATRON_VAR = IIf(IsDBNull(.Item("cvp")) = False, .Item("cvp"), 0)
                    mPORCENTAJE_TRABAJADOR_V = IIf(IsDBNull(.Item("APINF")) = False, .Item("APINF"), 0)
                End With
            End If

            Dim dblDIAS_TOTALES As Double = oCONCEPTOS("DVIG").Total + oCONCEPTOS("DVAC").Total + oCONCEPTOS("DPEND").Total
            ' Integer variables, so the absence and incapacity counts are rounded to whole days.
            Dim dbFA As Integer = oCONCEPTOS("DAUS").Total
            Dim dbINCAP As Integer = oCONCEPTOS("DINCAP").Total

            'SACAR EL RIESGO DE PUESTO o RIESGO PATRONAL
            Dim mPRIIMSS As Double

            ' The risk rate comes from the worker's first gdtREgPATRONALES row; with no row, the
            ' risk part is 0.
            Dim regPATRONAL() As DataRow = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If regPATRONAL.Length > 0 Then
                mPRIIMSS = regPATRONAL(0)("RIESGO_TRABAJO")
            Else
                mPRIIMSS = 0
            End If

            '-----------------------------------------------------------------------------------

            Dim mCUOTA_FIJA_PATRON_V As Double
            Dim mEXCEDENTE_PATRON_V As Double
            Dim mPENSIONADOS_BENEFICIARIOS_PATRON_V As Double
            Dim mCESANTIA_VEJEZ_PATRON_V As Double
            Dim mINVALIDEZ_VIDA_PATRON_V As Double
            Dim mGUARDERIAS_PRESTACIONES_V As Double
            Dim mCVeJE_PATRON_V As Double


            ' The fixed fee uses the base value, not the worker's wage: a base of 100, 15 days, no
            ' incapacity and a rate of 20 give 100 × 15 × 0.20 = 300.
            mCUOTA_FIJA_PATRON_V = (dblSMG * (dblDIAS_TOTALES - dbINCAP)) * (mCUOTA_FIJA_PATRON / 100)

            ' Example: SueldoIntegrado 400 with a threshold of 300, over 15 days at a rate of 1.1,
            ' gives 100 × 15 × 0.011 = 16.5. At or below the threshold the part is 0.
            If (mTRABAJADOR.SueldoIntegrado > dblSMG_I) Then
                mEXCEDENTE_PATRON_V = ((mTRABAJADOR.SueldoIntegrado - dblSMG_I) * (dblDIAS_TOTALES - dbINCAP)) * (mEXCEDENTE_PATRON / 100)
            Else
                mEXCEDENTE_PATRON_V = 0
            End If

            mPENSIONADOS_BENEFICIARIOS_PATRON_V = (mTRABAJADOR.SueldoIntegrado * (dblDIAS_TOTALES - dbINCAP)) * (mPENSIONADOS_BENEFICIARIOS_PATRON / 100)
            mCESANTIA_VEJEZ_PATRON_V = (mTRABAJADOR.SueldoIntegrado * (dblDIAS_TOTALES - dbINCAP)) * (mCESANTIA_VEJEZ_PATRON / 100)

            'RIESGO Y ENFERMEDAD POR TRABAJO (PATRON).-
            Dim mPRIMA_RIESGO As Double
            ' Risk part: SueldoIntegrado 400 over 15 days minus 1 absence, at a rate of 0.5, gives
            ' 400 × 14 × 0.005 = 28.
            mPRIMA_RIESGO = (mTRABAJADOR.SueldoIntegrado * (dblDIAS_TOTALES - (dbINCAP + dbFA))) * (mPRIIMSS / 100)

            '------------- CALCULO DE INVALIDEZ Y VIDA PATRONAL----------------
            If mTRABAJADOR.SueldoIntegrado >= dblSMG_T Then
                'SBC topado a 25 SMG
                mINVALIDEZ_VIDA_PATRON_V = (dblSMG * dblSMG_M) * (dblDIAS_TOTALES - (dbINCAP + dbFA)) * (mINVALIDEZ_VIDA_PATRON / 100)
            Else
                'SBC del trabajador
                mINVALIDEZ_VIDA_PATRON_V = mTRABAJADOR.SueldoIntegrado * (dblDIAS_TOTALES - (dbINCAP + dbFA)) * (mINVALIDEZ_VIDA_PATRON / 100)
            End If

            ' The guard rate uses the same day count as the risk part, with no wage cap.
            mGUARDERIAS_PRESTACIONES_V = (mTRABAJADOR.SueldoIntegrado * (dblDIAS_TOTALES - (dbINCAP + dbFA))) * (mGUARDERIAS_PRESTACIONES / 100)

            '------------- CALCULO DE CESANTIA Y VEJEZ PATRONAL----------------
            If mTRABAJADOR.SueldoIntegrado >= dblSMG_T Then
                'SBC topado a 25 SMG
                mCVeJE_PATRON_V = (dblSMG * dblSMG_M) * (dblDIAS_TOTALES - (dbINCAP + dbFA)) * (mCESANTIA_VEJEZ_PATRON_VAR / 100)
            Else
                'SBC del trabajador
                mCVeJE_PATRON_V = mTRABAJADOR.SueldoIntegrado * (dblDIAS_TOTALES - (dbINCAP + dbFA)) * (mCESANTIA_VEJEZ_PATRON_VAR / 100)
            End If

            ' PROIV and PROCV hold these two parts, and both are also included in PIMSP.
            oCONCEPTOS("PROIV").Total = mINVALIDEZ_VIDA_PATRON_V
            oCONCEPTOS("PROCV").Total = mCVeJE_PATRON_V
            'El total del PIMSP.
            oCONCEPTOS("PIMSP").Total = mCUOTA_FIJA_PATRON_V + mEXCEDENTE_PATRON_V + mPENSIONADOS_BENEFICIARIOS_PATRON_V + mCESANTIA_VEJEZ_PATRON_V + mPRIMA_RIESGO + mINVALIDEZ_VIDA_PATRON_V + mGUARDERIAS_PRESTACIONES_V + mCVeJE_PATRON_V

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_FIN_ : " & ex.Message)
        End Try

    End Function

    'PROVISION DE INFONAVIT (DEL PATRON) (2009-03-24).-
    Public Function c_PINFP_PROVISION_INFONAVIT_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        oTRABAJADOR = mTRABAJADOR
        oCONCEPTOS = mCONCEPTOS

        Try

            Dim dblDIAS_TOTALES As Double = oCONCEPTOS("DVIG").Total + oCONCEPTOS("DVAC").Total + oCONCEPTOS("DPEND").Total
            Dim dbFA As Integer = oCONCEPTOS("DAUS").Total

            ' PINFP is 5% of SueldoIntegrado over paid days minus absences: 400 × (15 − 1) × 0.05
            ' = 280. Incapacity days are not subtracted here.
            oCONCEPTOS("PINFP").Total = oTRABAJADOR.SueldoIntegrado * (dblDIAS_TOTALES - dbFA) * 0.05

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_FIN_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Computes SAR as 2% of SueldoIntegrado over paid days minus absences, using the same day
    ''' count as c_PINFP_PROVISION_INFONAVIT_FIN_: 400 × 14 × 0.02 = 112.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCONCEPTOSxTRABAJADOR As CLS_COLLECTION_CONCEPTOS
        Dim mSAR_PATRONAL As Double
        Dim dbFA As Integer

        mCONCEPTOSxTRABAJADOR = mCONCEPTOS

        Try

            Dim dblDIAS_TOTALES As Double = mCONCEPTOSxTRABAJADOR("DVIG").Total + mCONCEPTOSxTRABAJADOR("DVAC").Total + mCONCEPTOSxTRABAJADOR("DPEND").Total
            dbFA = mCONCEPTOSxTRABAJADOR("DAUS").Total
            mSAR_PATRONAL = mTRABAJADOR.SueldoIntegrado * (dblDIAS_TOTALES - dbFA) * 0.02

            mCONCEPTOSxTRABAJADOR("SAR").Total = mSAR_PATRONAL

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_FIN_ : " & ex.Message)
        End Try

    End Function
#End Region

    ''' <summary>
    ''' Runs the whole calculation for one worker on the shared concept collection. The order is
    ''' fixed, and each group reads what earlier groups wrote: day counts, earnings and their exempt
    ''' parts, earning sums, tax and deductions, employer provisions, final sums and the net total.
    ''' Unlike the other methods, it rethrows after showing the error. Errors that the methods of
    ''' this class trap themselves do not reach it.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)

        Try
            'DIAS
            c_DIAS_DiasVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' The day concepts come first because DVIG, DVAC, DAUS and DINCAP feed the overtime,
            ' tax and provision formulas.
            c_DAUS_DiasAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c_DDESC_DiasDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'Percepciones
            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' The exempt parts of the severance concepts are computed only after 32, 32A, 32B and
            ' 33 have their totals.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'REGALIAS
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Concept 42 runs before 44 and 44A, which add its Total. Concept 44 sets EX44 before
            ' 44A adds to it.
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            ' Concept 45 is computed here, before d_53_VALES_DESPENSA_FIN copies it into 53.
            p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)


            'AJUSTE DE SUELDOS
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'PERCEPCIONES
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            'SUMATORIAS PERCEPCIONES (2010-05-06)
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The earning sums and the taxable base PGR1 are complete before the tax step reads
            ' them.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'termina.

            'DEDUCCIONES
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            ' Tax runs with the AplicaPagoSubs flag, after the taxable base is final and before
            ' the deductions that follow.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)

            'Costo Social
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            'termina.
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' Copies or overrides concept 45 once it is final.
            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_60_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            'termina.

            d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'Deducciones Especiales
            d_79_HorasNoLaboradas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'PROVISIONES DEL PATRÓN
            c_PIMSP_PROVISION_IMSS_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' SAR, like PINFP and PIMSP in this class, uses DVIG, DVAC, DPEND and DAUS as set by
            ' the day steps.
            c_SAR_PROVISION_SAR_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'termina.

            'PERCEPCIONES Y DEDUCCIONES 
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' PERC and DEDU are summed again after all deductions and provisions, so TOTA below
            ' uses their latest values.
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'termina.

            c_TOTA_NOMINA_EN_EFECTIVO_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'Calculo del ISN 2% (2010-03-05)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
            ' Rethrows with the original stack trace after the message, so the caller sees the
            ' failure.
            Throw
        End Try

    End Sub

End Class
