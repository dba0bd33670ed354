' Calculates payroll perception amounts for one worker, each method handling one concept code in
' the shared mCONCEPTOS collection. Most methods read the captured inputs of their concept
' (Capturado, Cap1 to Cap3), set its Total, add that Total to the running "PGR1" accumulator and
' mark the whole amount as taxable by setting Exento to 0 and Gravado to Total. Call order matters
' because the methods share state through the collection. p_05 resets DPEND before P_05B adds to
' it, and p_06 and p_07 read DPEND together with DVIG, DVAC and DIASC. p_10 first groups overtime
' records by week, then splits a weekly exemption budget across concepts 10, 17, 18 and 10C, and
' finally adds the exempt totals to EXEN. Errors are caught and shown in a message box rather than
' passed to the caller.
Imports LORVAVEX.ESPIRIT
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Partial Public Class CLS_TELVEDEX
    Implements I_FORMULARIO


    ''' <summary>
    ''' Total takes the first nonzero of Cap1, Cap2 and Cap3, checked in that order. For example,
    ''' Cap1=0, Cap2=500 and Cap3=300 gives 500. When all three are zero, Total keeps whatever value
    ''' it already held, and that value is still added to PGR1.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
    As Object
        Try


            With mCONCEPTOS

                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If

                ' PGR1 is only ever added to, so running this method twice in one calculation
                ' counts the same Total twice.
                .Item("PGR1").Total += .Item("03").Total

                ' With Exento forced to 0, Gravado always equals Total, so the whole commission is
                ' taxable.
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, Cap1 is a count multiplied by the gPARAMS02.CuartosExtras rate, and Cap2 is
    ''' added as a direct amount. For example, Cap1=3, rate 50 and Cap2=20 gives 3*50+20 = 170. When
    ''' not captured, Total is left untouched but still added to PGR1.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
 As Object
        Try


            With mCONCEPTOS

                If .Item("04").Capturado Then
                    ' Clearing Total first means that when Cap1 is 0 the result is only Cap2, not
                    ' a leftover earlier total plus Cap2.
                    .Item("04").Total = 0
                    If .Item("04").Cap1 <> 0 Then
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    End If

                    .Item("04").Total += .Item("04").Cap2
                End If


                .Item("PGR1").Total += .Item("04").Total
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, Cap1 is copied as the amount. Otherwise the existing Total is kept and added
    ''' to PGR1 as it stands.
    ''' </summary>
    Public Function p_04A_DESPENSA_CONTRATO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
 As Object
        Try


            With mCONCEPTOS

                If .Item("04A").Capturado Then
                    .Item("04A").Total = .Item("04A").Cap1
                End If


                .Item("PGR1").Total += .Item("04A").Total
                .Item("04A").Exento = 0
                .Item("04A").Gravado = .Item("04A").Total - .Item("04A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_04A_DESPENSA_CONTRATO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pending days come from one of two sources: the captured DPEND.Cap1, or days derived from a
    ''' hire or rehire that fell in the previous period. DPEND holds the day count, and concept 05
    ''' holds the count in Cap1 and the amount in Total.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
As Object
        Try

            With mCONCEPTOS
                Dim dias As Double
                ' Both totals are zeroed so that when neither branch applies the result is 0 days
                ' and 0 amount. This also makes the later P_05B increment of DPEND start from this
                ' run's value.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0
                If .Item("DPEND").Capturado Then
                    dias = .Item("DPEND").Cap1
                    .Item("DPEND").Total = dias
                    ' Copying the day count into 05.Cap1 lets the amount line carry its quantity
                    ' next to the money value.
                    .Item("05").Cap1 = dias
                    .Item("05").Total = dias * mTRABAJADOR.SueldoDiario
                ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And _
                        (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") AndAlso _
                        ((CDate(mTRABAJADOR.FechaUltimoMov) >= CDate(mTRABAJADOR.FechaInicialPeriodoAnt)) And _
                            (CDate(mTRABAJADOR.FechaUltimoMov) <= CDate(mTRABAJADOR.FechaFinalPeriodoAnt))) Then

                    ' This branch runs only when nothing was captured, PercPeriodoAnt is 0, the
                    ' last movement is "A" or "R", and its date lies within the previous period,
                    ' inclusive. Because the plain And operators evaluate every operand, all the
                    ' CDate conversions run even when an earlier test fails, and a bad date throws
                    ' into the Catch. DateDiff counts calendar days from the movement date to the
                    ' current period's start. For example, 5 days times a SueldoDiario of 300
                    ' gives 1500.
                    dias = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                    .Item("DPEND").Total = dias
                    .Item("05").Cap1 = dias
                    .Item("05").Total = dias * mTRABAJADOR.SueldoDiario
                End If
                ' The amount is added to PGR1 even when it is 0.
                .Item("PGR1").Total += .Item("05").Total

                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap1 is taken directly as the amount. Otherwise the previous Total is kept
    ''' and added to PGR1.
    ''' </summary>
    Public Function P_05A_DESC_FESTIVO_VAC(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
 As Object

        Try


            With mCONCEPTOS

                If .Item("05A").Capturado Then
                    .Item("05A").Total = .Item("05A").Cap1
                End If

                .Item("PGR1").Total += .Item("05A").Total
                .Item("05A").Exento = 0
                .Item("05A").Gravado = .Item("05A").Total - .Item("05A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("P_05A_DESC_FESTIVO_VAC : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 is a number of days priced at SueldoDiario, and the same days are added to DPEND.Total.
    ''' p_05 must run first, because it resets DPEND.Total to 0 and would erase this adjustment. For
    ''' example, Cap1=-2 and SueldoDiario 300 gives Total -600 and lowers DPEND by 2. That lowered
    ''' count then feeds the day totals used by p_06 and p_07.
    ''' </summary>
    Public Function P_05B_DEVOLUCION_DIAS(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
 As Object

        Try


            With mCONCEPTOS

                If .Item("05B").Capturado Then
                    If .Item("05B").Cap1 <> 0 Then
                        .Item("05B").Total = mTRABAJADOR.SueldoDiario * .Item("05B").Cap1 'NEGATIVO POR RECORDAR SI ES DEVOLUCION Y SUMAR AQUI PARA EVITAR DESFACE EN CHECADAS
                        .Item("DPEND").Total += .Item("05B").Cap1
                    Else
                        ' A captured zero clears any earlier Total, so nothing from before reaches
                        ' PGR1.
                        .Item("05B").Total = 0
                    End If
                End If


                .Item("PGR1").Total += .Item("05B").Total
                .Item("05B").Exento = 0
                .Item("05B").Gravado = .Item("05B").Total - .Item("05B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("P_05B_DEVOLUCION_DIAS : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' DiasTrab adds the DVIG, DVAC, DPEND and DIASC totals, so those concepts must already be
    ''' filled before this method runs. A captured Cap1 wins outright. Otherwise, for TipoFactor
    ''' "SA" with a job key in the list, the amount is 10% of SueldoDiario times DiasTrab. For
    ''' example, 400 * 7 = 2800, and 10% of that is 280. In every other case Total is left as it
    ''' was, and this method does not add it to PGR1.
    ''' </summary>
    Public Function p_06_Destajos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
As Object
        Try



            With mCONCEPTOS
                Dim pagoAdic As Double
                Dim DiasTrab As Double = mCONCEPTOS.Item("DVIG").Total + _
                                          mCONCEPTOS.Item("DVAC").Total + _
                                          mCONCEPTOS.Item("DPEND").Total + _
                                          mCONCEPTOS.Item("DIASC").Total
                ' Inside this nested With, leading-dot members refer to mTRABAJADOR. That is why
                ' the concepts collection is written out in full as mCONCEPTOS in this block.
                With mTRABAJADOR
                    If mCONCEPTOS.Item("06").Capturado Then
                        mCONCEPTOS.Item("06").Total = mCONCEPTOS.Item("06").Cap1
                    ElseIf .TipoFactor.Trim = "SA" Then

                        ' InStr gives the position of the trimmed job key, wrapped in commas, inside the list text.
                        ' Any nonzero position counts as True.
                        If InStr(",02302,02303,06301,06302,06303,14201,14202,14203,14801,14802,14803,20207,20203,20206,06002,06003,06004,03101,03102,04510,04511,04512,06641,", "," & .ClavePuesto.Trim & ",") Then
                            ' The first product holds the base pay for the days worked; the next
                            ' line keeps 10% of it.
                            pagoAdic = (.SueldoDiario * DiasTrab)
                            pagoAdic = pagoAdic * 0.1
                            mCONCEPTOS.Item("06").Total = pagoAdic
                        End If


                    End If
                End With
                ' The exempt and taxable split runs whichever branch was taken, including when
                ' Total was not changed.
                .Item("06").Exento = 0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_06_DESTAJOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured entry gives Cap1 days at SueldoDiario plus Cap2 as a direct amount. Otherwise,
    ''' for a job key in the list (with no TipoFactor check here), a fixed 133 is spread over the
    ''' period's days and multiplied by DiasTrab. For example, with a 7-day period, 7 days worked
    ''' gives 133 and 5 days gives 95. This method does not add its result to PGR1.
    ''' </summary>
    Public Function p_07_NivelacionPuesto(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
As Object
        Try

            Dim pagoAdic As Double
            ' The day count uses the same four concepts as p_06, so the same order of calls
            ' applies.
            Dim DiasTrab As Double = mCONCEPTOS.Item("DVIG").Total + _
                                    mCONCEPTOS.Item("DVAC").Total + _
                                    mCONCEPTOS.Item("DPEND").Total + _
                                    mCONCEPTOS.Item("DIASC").Total
            With mCONCEPTOS
                If .Item("07").Capturado Then
                    .Item("07").Total = (.Item("07").Cap1 * mTRABAJADOR.SueldoDiario) + .Item("07").Cap2
                ElseIf InStr(",02302,02303,06301,06302,06303,14201,14202,14203,14801,14802,14803,20207,20203,20206,06002,06003,06004,03101,03102,04510,04511,04512,06641,", "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                    pagoAdic = (((133 / mPERIODO.Dias)) * DiasTrab)
                    .Item("07").Total = pagoAdic
                End If
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_07_NivelacionPuesto_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, each unit in Cap1 is worth twice the SueldoDiario, and Cap2 is added as a
    ''' direct amount. For example, Cap1=1, SueldoDiario 300 and Cap2=0 gives 600.
    ''' </summary>
    Public Function p_08_DescDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
    As Object
        Try


            With mCONCEPTOS

                If .Item("08").Capturado Then

                    .Item("08").Total = (.Item("08").Cap1 * (mTRABAJADOR.SueldoDiario * 2)) + .Item("08").Cap2
                End If

                .Item("PGR1").Total += .Item("08").Total

                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_08_DescDespensa_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Hours are priced at SueldoDiario / 8 per hour and negated, so this concept lowers PGR1. For
    ''' example, SueldoDiario 400 and 3 hours gives -150.
    ''' </summary>
    Public Function p_09_HorasNoTrabajadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
As Object
        Try


            With mCONCEPTOS
                If .Item("09").Capturado Then
                    If .Item("09").Cap1 <> 0 Then
                        .Item("09").Total = (mTRABAJADOR.SueldoDiario / 8) * .Item("09").Cap1 * -1
                    Else
                        .Item("09").Total = 0
                    End If
                End If

                .Item("PGR1").Total += .Item("09").Total
                .Item("09").Exento = 0
                .Item("09").Gravado = .Item("09").Total - .Item("09").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_09_HorasNoTrabajadas : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When mCONCEPTOSHrs is Nothing, this method does nothing at all. Only the totals of 10, EX10
    ''' and 11 are reset here. The Cap1 fields and the totals of 17, 18, 10C, EX17 and EX18 are
    ''' added to, so they start from whatever the collection already holds.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object
        If Not (mCONCEPTOSHrs Is Nothing) Then
            Try

                With mCONCEPTOS
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0

                    Dim tmp_HRSdobles() As Double
                    Dim tmp_HRStrip() As Double
                    Dim tmp_FES() As Double
                    Dim tmp_DES() As Double
                    Dim tmp_HRSDOB_fijAS() As Double
                    Dim semana As Integer
                    Dim idx As Integer
                    Dim idxA As Double
                    Dim exento As Double

                    Dim cltHrs As CLS_TIEMPoEXTRA
                    Dim cltDESC As CLS_TIEMPoEXTRA
                    Dim collDescto As CLS_TIEMPoEXTRA_COLLECTION

                    idxA = 0
                    ' collDescto receives one summary per week, keyed by the week number as text,
                    ' built from the raw records.
                    collDescto = New CLS_TIEMPoEXTRA_COLLECTION
                    idx = 0
                    ' Grouping relies on the records of one week being adjacent. A week that
                    ' reappears after a different week makes a new summary with the same key.
                    ' Because semana starts at 0, a first record with Semana 0 takes the lookup
                    ' branch before any summary has been added.
                    For Each cltHrs In mCONCEPTOSHrs


                        ' idx ends up as the total number of raw records, and is used below as
                        ' exeSemana for every week.
                        idx = idx + 1
                        If cltHrs.Semana <> semana Then
                            cltDESC = New CLS_TIEMPoEXTRA
                            cltDESC.ClaveConcepto = cltHrs.Semana.ToString
                        Else
                            cltDESC = collDescto.Item(cltHrs.Semana.ToString)
                        End If


                        cltDESC.DescansoActuales += cltHrs.DescansoActuales
                        cltDESC.DescansoAnteriores += cltHrs.DescansoAnteriores
                        cltDESC.DescansoTotal += cltHrs.DescansoTotal
                        cltDESC.FestivoActual += cltHrs.FestivoActual
                        cltDESC.FestivoAnteriores += cltHrs.FestivoAnteriores
                        cltDESC.FestivoTotal += cltHrs.FestivoTotal
                        cltDESC.HorasExtraActuales += cltHrs.HorasExtraActuales
                        cltDESC.HorasExtraAnteriores += cltHrs.HorasExtraAnteriores
                        cltDESC.HorasExtraTotales += cltHrs.HorasExtraTotales
                        cltDESC.HorasExtra_fijas += cltHrs.HorasExtra_fijas

                        cltDESC.ClavePeriodo = cltHrs.ClavePeriodo
                        cltDESC.Semana = cltHrs.Semana
                        ' A week counts as truncated if any one of its records is truncated.
                        cltDESC.IsSemanaTrunca = cltDESC.IsSemanaTrunca Or cltHrs.IsSemanaTrunca


                        ' Only a newly created summary is added. An existing one was fetched by
                        ' reference and updated in place above.
                        If cltHrs.Semana <> semana Then collDescto.Add(cltDESC)
                        semana = cltHrs.Semana


                    Next
                    semana = 0

                    ' The exemption unit is the daily UMA or the minimum wage, chosen by concept
                    ' 10's Exento_UMA flag.
                    Dim UMA_VALOR As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    Dim Horas_10 As Double

                    For Each cltHrs In collDescto

                        ' The exemption budget is reset to five units at the start of each week.
                        ' For example, a unit of 100 gives a budget of 500. Doubles, festivo,
                        ' descanso and fixed doubles then draw on it in that order.
                        Horas_10 = UMA_VALOR * 5


                        ' idxA restarts when the week differs from the last week processed. It
                        ' accumulates element 3 of each helper's result, so later helpers in the
                        ' same week receive the running value.
                        If cltHrs.Semana <> semana Then
                            idxA = 0
                        End If
                        Dim exeSemana As Double
                        exeSemana = idx

                        Dim MinHrsAl9 = 9
                        ' The first 9 extra hours are doubles and the rest are triples. For
                        ' example, 12 hours gives 9 doubles and 3 triples, and 6 hours gives 6
                        ' doubles and 0 triples.
                        cltHrs.HorasExtraDobles += IIf((cltHrs.HorasExtraActuales >= MinHrsAl9), MinHrsAl9, cltHrs.HorasExtraActuales)
                        cltHrs.HorasExtraTriples += IIf((cltHrs.HorasExtraActuales >= MinHrsAl9), cltHrs.HorasExtraActuales - MinHrsAl9, 0)

                        ' Truncated weeks are skipped completely, so none of their hours are paid
                        ' here and semana is not updated for them.
                        If cltHrs.IsSemanaTrunca = False Then

                            ' As used here, element 0 is the amount, 1 the exempt part, 2 the part
                            ' added to PGR1, and 3 the idxA increment.
                            tmp_HRSdobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, _
 cltHrs.HorasExtraDobles, 0, exeSemana, idxA, .Item("10").Exento_UMA)

                            .Item("10").Cap1 += cltHrs.HorasExtraDobles
                            .Item("10").Total += tmp_HRSdobles(0)
                            idxA += tmp_HRSdobles(3)
                            exento = tmp_HRSdobles(1)

                            ' If the exempt part covers the remaining budget, only the budget is
                            ' exempt and the budget drops to 0. Otherwise, when concept 10 has a
                            ' positive Total, the whole exempt part counts and the budget shrinks,
                            ' clamped at 0. Only that second branch adds element 2 to PGR1. For
                            ' example, budget 500 and exempt 320 leaves 180; exempt 600 exempts
                            ' 500 and leaves 0.
                            If (exento >= Horas_10) Then
                                .Item("EX10").Total += Horas_10
                                .Item("10").Exento += Horas_10
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                                Horas_10 = 0
                            ElseIf .Item("10").Total > 0 Then
                                .Item("EX10").Total += tmp_HRSdobles(1)
                                .Item("PGR1").Total += tmp_HRSdobles(2)
                                .Item("10").Exento += tmp_HRSdobles(1)
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                Horas_10 -= tmp_HRSdobles(1)
                                Horas_10 = IIf(Horas_10 <= 0, 0, Horas_10)
                            End If

                            ' Triples are always fully taxable. Their amount is SueldoDiario / 8 *
                            ' 3 * hours, so 400 and 3 hours gives 450.
                            tmp_HRStrip = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, cltHrs.HorasExtraTriples)
                            .Item("11").Cap1 += cltHrs.HorasExtraTriples
                            .Item("11").Total += tmp_HRStrip(0)
                            .Item("PGR1").Total += tmp_HRStrip(2)

                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento


                            '******************************************************************
                            '                 FESTIVO RUTINA
                            '******************************************************************

                            tmp_FES = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, _
cltHrs.FestivoActual, 0, exeSemana, idxA, .Item("17").Exento_UMA)

                            ' Festivo draws on whatever budget the doubles left. The third branch
                            ' is reached only when the budget is already 0, so the amount stays
                            ' fully taxable.
                            .Item("17").Cap1 += cltHrs.FestivoActual
                            .Item("17").Total += tmp_FES(0)
                            idxA += tmp_FES(3)

                            exento = tmp_FES(1)
                            ' The Horas_10 > 0 guard stops a spent budget from being matched by
                            ' the first branch.
                            If (exento >= Horas_10) And (Horas_10 > 0) Then
                                .Item("EX17").Total += Horas_10
                                .Item("17").Exento += Horas_10
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                Horas_10 = 0
                            ElseIf (exento > 0) And (Horas_10 > 0) And (exento < Horas_10) Then
                                .Item("EX17").Total += tmp_FES(1)
                                .Item("17").Exento += tmp_FES(1)
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                Horas_10 -= tmp_FES(1)
                                Horas_10 = IIf(Horas_10 <= 0, 0, Horas_10)
                            ElseIf ((.Item("17").Total <> 0) And (exento > 0)) Then
                                .Item("EX17").Total += 0
                                .Item("17").Exento += 0
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                Horas_10 = 0
                            End If

                            '******************************************************************
                            '                 DESCANSO RUTINA
                            '******************************************************************

                            tmp_DES = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, _
                            cltHrs.DescansoActuales, 0, exeSemana, idxA, .Item("18").Exento_UMA)

                            ' Descanso follows the same budget rules. Because its third branch
                            ' accepts exento = 0, a nonzero Total with no exempt part sets the
                            ' remaining budget to 0.
                            .Item("18").Cap1 += cltHrs.DescansoActuales
                            .Item("18").Total += tmp_DES(0)
                            idxA += tmp_DES(3)

                            exento = tmp_DES(1)
                            If (exento >= Horas_10) And (Horas_10 > 0) Then
                                .Item("EX18").Total += Horas_10
                                .Item("18").Exento += Horas_10
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                Horas_10 = 0
                            ElseIf (exento > 0) And (Horas_10 > 0) And (exento < Horas_10) Then
                                .Item("EX18").Total += tmp_DES(1)
                                .Item("18").Exento += tmp_DES(1)
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                Horas_10 -= tmp_DES(1)
                                Horas_10 = IIf(Horas_10 <= 0, 0, Horas_10)
                            ElseIf ((.Item("18").Total <> 0) And (exento >= 0)) Then
                                .Item("EX18").Total += 0
                                .Item("18").Exento += 0
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                Horas_10 = 0
                            End If

                            '******************************************************************
                            '                 DOBLES FIJAS
                            '******************************************************************

                            tmp_HRSDOB_fijAS = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, _
                            cltHrs.HorasExtra_fijas, 0, exeSemana, idxA, .Item("10C").Exento_UMA)

                            ' The exempt part of the fixed doubles is recorded in EX10 alongside
                            ' concept 10C, not in a separate total.
                            .Item("10C").Cap1 += cltHrs.HorasExtra_fijas
                            .Item("10C").Total += tmp_HRSDOB_fijAS(0)
                            idxA += tmp_HRSDOB_fijAS(3)

                            exento = tmp_HRSDOB_fijAS(1)
                            If (exento >= Horas_10) And (Horas_10 > 0) Then
                                .Item("EX10").Total += Horas_10
                                .Item("10C").Exento += Horas_10
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                Horas_10 = 0
                            ElseIf (exento > 0) And (Horas_10 > 0) And (exento < Horas_10) Then
                                .Item("EX10").Total += tmp_HRSDOB_fijAS(1)
                                .Item("10C").Exento += tmp_HRSDOB_fijAS(1)
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                Horas_10 -= tmp_HRSDOB_fijAS(1)
                                Horas_10 = IIf(Horas_10 <= 0, 0, Horas_10)
                            ElseIf ((.Item("10C").Total <> 0) And (exento >= 0)) Then
                                .Item("EX10").Total += 0
                                .Item("10C").Exento += 0
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                Horas_10 = 0
                            End If

                            semana = cltHrs.Semana
                        End If
                    Next

                    ' After all weeks, the three exempt totals are added to EXEN. EX17 and EX18
                    ' include any amount they held before this call.
                    .Item("EXEN").Total += .Item("EX10").Total
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total

                End With
            Catch ex As Exception
                MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
            End Try
        End If
    End Function

    ''' <summary>
    ''' Prices triple overtime at SueldoDiario / 8 * 3 per hour. It returns four elements to match
    ''' the other helpers' shape: 0 and 2 hold the amount, while 1 (exempt) and 3 (idxA increment)
    ''' stay 0. Hours of 0 or less give all zeros. After a caught error, no array is returned, so
    ''' the caller's indexing fails into its own Catch.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal Horas As Double) As Double()
        Dim result(3) As Double
        Try


            With mTRABAJADOR
                If Horas > 0 Then
                    'Factor de las horas extras triples
                    result(0) = ((.SueldoDiario / 8) * 3 * Horas)
                    result(2) = result(0)


                    result(2) = result(0)
                End If
            End With
            Return result
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
End Class
