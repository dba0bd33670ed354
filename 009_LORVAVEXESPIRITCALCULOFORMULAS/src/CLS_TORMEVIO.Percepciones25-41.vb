' Computes a set of payroll percepción concepts for one worker and period. Each method reads
' captured inputs (Capturado, Cap1 to Cap3) and day counters from mCONCEPTOS and writes Total,
' Exento and Gravado back on its own concept. The collection is the shared state: counters such as
' DVIG, DAUS, DNOM and DPEND must already hold their values, and most methods add into the PGR1 or
' PGR2 accumulators with +=, so each should run once per calculation. Only p_30_AGUINALDO_,
' p_30_AGUINALDONOM_ and p_31_PTU_PAGO_ can set a nonzero Exento, capped at a multiple of
' gPARAMS02.UMA_Diario or SalarioMinimoDf. Every method catches its own errors and shows them in a
' MessageBox, so the calculation continues.
Imports System.Windows.forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_TORMEVIO
    Implements I_FORMULARIO


    ''' <summary>
    ''' The first nonzero of Cap1, Cap2 and Cap3 becomes Total. If all three are zero, Total is not
    ''' reset, and whatever it already held is still added to PGR1. The function declares no return
    ''' type and returns nothing; callers read the results from the concept items.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' Example: Cap1 = 0, Cap2 = 750 and Cap3 = 900 give Total 750, because Cap3 is
                ' only reached when both earlier fields are zero.
                If .Item("25").Cap1 <> 0 Then
                    .Item("25").Total = .Item("25").Cap1
                ElseIf .Item("25").Cap2 <> 0 Then
                    .Item("25").Total = .Item("25").Cap2
                ElseIf .Item("25").Cap3 <> 0 Then
                    .Item("25").Total = .Item("25").Cap3
                End If
                ' PGR1 is a running sum, so calling this method twice for the same worker counts
                ' concept 25 twice.
                .Item("PGR1").Total += .Item("25").Total
                .Item("25").Exento = 0
                ' Gravado is always Total minus Exento. With Exento forced to zero, the whole
                ' amount is taxable.
                .Item("25").Gravado = .Item("25").Total - .Item("25").Exento
            End With

        Catch ex As Exception
            ' The exception is not rethrown. Any fields assigned before the failure keep their new
            ' values, and the caller goes on to the next concept.
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Prorates the monthly amount in Cap1 over the days to be paid. The divisor is 30 for company
    ''' "008", 15 for factor category "C", and the real length of the period's month for everyone
    ''' else.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mDias As Integer
            Dim DiasxPagar As Double
            With mCONCEPTOS
                With mPERIODO
                    ' Inside this innermost With, the leading-dot members .ClaveCompania and
                    ' .CategoriaFactor resolve to mTRABAJADOR; the concept items are reached by
                    ' their full name.
                    With mTRABAJADOR

                        ' mDias is the number of days in the month of FechaInicial, for example 28
                        ' for a February in a non-leap year. Only the general divisor uses it.
                        mDias = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                        DiasxPagar = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                        ' DiasxPagar = DVIG + DVAC + SEPD + DPEND minus DIASF, DIASP and DIASS. If
                        ' the subtracted counters exceed the added ones, the day count goes
                        ' negative and so does the payment.
                        DiasxPagar -= (mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASP").Total + mCONCEPTOS.Item("DIASS").Total)

                        ' When the concept is not captured, Total keeps whatever value it already
                        ' had, and that value is still added to PGR1 below.
                        If mCONCEPTOS.Item("27").Capturado Then
                            ' The company test is checked before the category test, so a company
                            ' "008" worker with category "C" still divides by 30.
                            If .ClaveCompania.Trim = "008" Then
                                mCONCEPTOS.Item("27").Total = mCONCEPTOS.Item("27").Cap1 / 30 * DiasxPagar
                            ElseIf .CategoriaFactor.Trim = "C" Then
                                mCONCEPTOS.Item("27").Total = mCONCEPTOS.Item("27").Cap1 / 15 * DiasxPagar
                            Else
                                ' Example: Cap1 = 3000 in a 28-day month with DiasxPagar = 14
                                ' gives 3000 / 28 * 14 = 1500.
                                mCONCEPTOS.Item("27").Total = mCONCEPTOS.Item("27").Cap1 / mDias * DiasxPagar
                            End If

                        End If

                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("27").Total
                        mCONCEPTOS.Item("27").Exento = 0D

                        mCONCEPTOS.Item("27").Gravado = mCONCEPTOS.Item("27").Total - mCONCEPTOS.Item("27").Exento
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function

    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("27B").Capturado Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If
                .Item("PGR1").Total += .Item("27B").Total
                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays 18 per day over a fixed 13-day base, minus the days recorded in DAUS, unless an amount
    ''' is captured. Workers of type "CEN" get zero when nothing is captured.
    ''' </summary>
    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim DiasLaboradosF As Double
            Dim DiasLaboradosD As Integer

            With mCONCEPTOS
                ' DAUS is capped at 13, so absences above 13 never push the day count below zero.
                ' IIf evaluates both branches before choosing one.
                DiasLaboradosF = CType(IIf(.Item("DAUS").Total > 13, 13, .Item("DAUS").Total), Double)
                ' Converting to Integer rounds to the nearest whole number, with halves going to
                ' the even neighbour. DAUS = 3 gives 10 days, and DAUS = 2.5 gives 13 - 2.5 =
                ' 10.5, which becomes 10.
                DiasLaboradosD = CType(13 - DiasLaboradosF, Integer)
                ' The reset means a "CEN" worker, or a rerun, starts from zero rather than from a
                ' previous total.
                .Item("27D").Total = 0
                If .Item("27D").Capturado Then
                    .Item("27D").Total = .Item("27D").Cap1
                Else
                    If mTRABAJADOR.TipoTrabajador.Trim <> "CEN" Then
                        ' Example: 10 paid days give 18 * 10 = 180.
                        .Item("27D").Total = 18 * DiasLaboradosD
                    End If
                End If
                ' Nothing is added to PGR1 or PGR2 for 27D in this method.
                .Item("27D").Exento = 0
                .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is reset before the captured check, so an uncaptured concept contributes zero to PGR1
    ''' instead of a stale value. The same pattern is used for 28, 29 and 29B.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                .Item("27E").Total = 0
                If .Item("27E").Capturado Then
                    .Item("27E").Total = .Item("27E").Cap1
                End If
                .Item("PGR1").Total += .Item("27E").Total
                .Item("27E").Exento = 0
                .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same reset-then-capture pattern as 27E, applied to concept 28.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                .Item("28").Total = 0
                If .Item("28").Capturado Then
                    .Item("28").Total = .Item("28").Cap1
                End If
                .Item("PGR1").Total += .Item("28").Total
                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 29 is also written by p_29_OTRAS_PERCEPCIONES_. Running both for one worker adds 29
    ''' to PGR1 twice.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                .Item("29").Total = 0
                If .Item("29").Capturado Then
                    .Item("29").Total = .Item("29").Cap1
                End If
                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same reset-then-capture pattern as 27E, applied to concept 29B.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                .Item("29B").Total = 0
                If .Item("29B").Capturado Then
                    .Item("29B").Total = .Item("29B").Cap1
                End If
                .Item("PGR1").Total += .Item("29B").Total
                .Item("29B").Exento = 0
                .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike p_29_BONO_, this method ignores Capturado and does not reset Total. It takes the
    ''' first nonzero of Cap1, Cap2 and Cap3, and if all are zero the previous Total is kept and
    ''' added again.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If

                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out the aguinaldo amount, then exempts it up to 30 daily units minus the exemption
    ''' already accumulated this year in mANUALES EX30. Only the remainder above that limit is added
    ''' to PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' When captured, a nonzero Cap1 is treated as days and multiplied by SueldoDiario.
                ' Otherwise Cap2 is used as a ready amount, and with neither set the total is 0.
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If

                Else
                    'aguinaldo directo
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If

                'Limitar el Mínimo
                Dim x_limit As Double
                ' Example: a daily value of 100 gives a yearly exemption limit of 3000. Exento_UMA
                ' chooses the daily value; it is a Boolean here, while concepts 40 and 41 compare
                ' AplicaUma to the text "SI".
                x_limit = CType(IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30), Double)


                ' The comparison uses string forms, so an accumulated amount that prints the same
                ' as the limit forces 0 rather than a tiny floating-point remainder.
                If CStr(x_limit) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                    x_limit = 0
                Else
                    x_limit -= mANUALES.Item("EX30").AcumuladoAnual
                End If

                ' If earlier payments already used more than the limit, the remaining exemption is
                ' floored at 0 instead of going negative.
                x_limit = CType(IIf(x_limit <= 0, 0, x_limit), Double)

                ' Example: limit 3000 with 1000 already accumulated leaves 2000. A Total of 5000
                ' gives EX30 = 2000, Gravado = 3000, and PGR2 grows by 3000.
                If .Item("30").Total > x_limit Then
                    .Item("EX30").Total = x_limit
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = x_limit
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    'Exento Completo
                    .Item("EX30").Total = .Item("30").Total
                    ' Here EX30 equals Total, so the amount added to PGR2 is zero.
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Another aguinaldo calculation for regular payroll runs. Its exemption cap is a flat 30 daily
    ''' units that mANUALES does not reduce, and it writes EX30 but adds nothing to PGR1 or PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim mAntig As Integer

                        'limitar el monto exento
                        Dim mTopeExencion As Double = CType(IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf), Double) * 30

                        Dim mDiasDelMes As Integer
                        ' The month length is only used to decide the one-day adjustment further
                        ' down.
                        mDiasDelMes = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))

                        ' In this method a captured Cap1 is a ready amount, not a number of days.
                        If mCONCEPTOS.Item("30").Capturado Then
                            mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1
                            ' The comparison is strict: a Total equal to the cap takes the partial
                            ' branch, which gives the same Exento and a zero Gravado.
                            If mTopeExencion > mCONCEPTOS.Item("30").Total Then
                                'Exento Completo
                                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                                mCONCEPTOS.Item("30").Gravado = 0

                            Else
                                'Exento Parcial
                                mCONCEPTOS.Item("30").Exento = mTopeExencion
                                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mTopeExencion
                            End If
                            ' EX30 mirrors the exempt part so later concepts can read it.
                            mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Exento
                        Else
                            Dim mAjusteVac As Integer


                            Dim dat() As DataRow
                            Dim mDias As Double

                            mAjusteVac = 0
                            ' The one extra day applies only when all of these hold: a 31-day
                            ' month, a period Categoria starting with "Q", a period flagged
                            ' IsMesFin, and a worker type starting with "C". .Categoria and
                            ' .IsMesFin come from mPERIODO, the innermost With. VB's And evaluates
                            ' every operand.
                            If (mDiasDelMes = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin) _
                                And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then

                                If gPARAMS02.PagoConfianza Then
                                    mAjusteVac = 1
                                End If

                            End If


                            ' Completed years of service, plus 1. A hire in December and a
                            ' period end the following January gives mAntig 1.
                            mAntig = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1


                            ' Looks up the row for the worker type and the seniority year, with
                            ' single quotes in the type doubled so the filter expression stays
                            ' valid. The seniority value is written into the filter as quoted
                            ' text.
                            dat = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "'" & _
                                                            " AND antiguedad = '" & mAntig & "'")

                            ' With no matching row, mDias stays 0, so Total becomes 0 and is
                            ' entirely exempt.
                            If dat.Length > 0 Then
                                ' dias_aguinaldo divided by 365 gives the aguinaldo days earned
                                ' per day of service.
                                mDias = CInt(dat(0).Item("dias_aguinaldo")) / 365
                            End If

                            ' Cap1 is overwritten with the computed factor, so afterwards it holds
                            ' days per day rather than any captured amount.
                            mCONCEPTOS.Item("30").Cap1 = mDias
                            ' Example: dias_aguinaldo 15, DNOM 15, DPEND 0, an adjustment of 1 and
                            ' SueldoDiario 365 give 15 / 365 * 16 * 365 = 240.
                            mCONCEPTOS.Item("30").Total = mDias * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + mAjusteVac) * mTRABAJADOR.SueldoDiario


                            If mTopeExencion > mCONCEPTOS.Item("30").Total Then
                                'Exento Completo
                                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                                mCONCEPTOS.Item("30").Gravado = 0
                            Else
                                'Exento Parcial
                                mCONCEPTOS.Item("30").Exento = mTopeExencion
                                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mTopeExencion
                            End If
                            mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Exento
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Takes the first nonzero captured amount, exempts it up to 15 daily units, and adds only the
    ''' taxable remainder to PGR2. No yearly accumulation is subtracted from the limit.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' If the concept is not captured, Total keeps its earlier value and still goes
                ' through the exemption split.
                If .Item("31").Capturado Then
                    If .Item("31").Cap1 <> 0 Then
                        .Item("31").Total = .Item("31").Cap1
                    ElseIf .Item("31").Cap2 <> 0 Then
                        .Item("31").Total = .Item("31").Cap2
                    ElseIf .Item("31").Cap3 <> 0 Then
                        .Item("31").Total = .Item("31").Cap3
                    Else
                        .Item("31").Total = 0
                    End If
                End If

                'Limitar el Mínimo
                Dim x_limit As Double
                ' Example: a daily value of 100 gives a limit of 1500.
                x_limit = CType(IIf(.Item("31").Exento_UMA, _
                    gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15), Double)

                ' Example: a Total of 4000 against a 1500 limit gives EX31 = 1500, Gravado = 2500,
                ' and PGR2 grows by 2500.
                If .Item("31").Total > x_limit Then
                    .Item("EX31").Total = x_limit
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = x_limit
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    'Exento Completo
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies Cap1 when captured and adds the Total to PGR1 as fully taxable. Without a capture the
    ''' previous Total is kept rather than reset.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("31A").Capturado Then
                    .Item("31A").Total = .Item("31A").Cap1
                End If
                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes Cap1, else Cap2, else 0 when captured; Cap3 is not consulted. The whole Total goes to
    ''' PGR2 rather than PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If

                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Punctuality bonus: a captured amount is used as is. Otherwise, worker types listed in the
    ''' InStr text earn a per-day rate or a flat amount from gPARAMS02, capped at the daily value
    ''' times DNOM. The result is fully taxable and not added to PGR1 or PGR2.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mTRABAJADOR
                Dim mSbc As Double
                Dim mSD As Double
                Dim mTope As Double
                Dim mDnom As Double

                ' AplicaUma must equal exactly "SI" to choose UMA_Diario; any other text selects
                ' SalarioMinimoDf.
                mSbc = CType(IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf), Double)
                mSD = CType(IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf), Double)
                mDnom = mCONCEPTOS.Item("DNOM").Total
                ' Example: a daily value of 100 and DNOM 15 give a cap of 1500.
                mTope = mSbc * mDnom
                With mCONCEPTOS.Item("40")

                    ' Captured amounts skip the cap check, which sits only in the uncaptured
                    ' branch.
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        ' InStr does a substring search, so any trimmed type found inside
                        ' "CER,CJL,CAQ", including fragments such as "CJ", counts as eligible.
                        If InStr("CER,CJL,CAQ", mTRABAJADOR.TipoTrabajador.Trim) Then

                            If gPARAMS02.PremioPuntualidadCp > 0 Then
                                ' Example: daily value 100, PremioPuntualidadCp 0.1, DVIG 15 and
                                ' DAUS 1 give 100 * 0.1 * 14 = 140, below the 1500 cap.
                                .Total = mSbc * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                                .Total = gPARAMS02.PremioPuntualidadCc
                            End If
                        End If
                        If .Total >= mTope Then
                            .Total = mTope
                        End If

                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Second punctuality bonus, based on the worker's own SueldoDiario rather than a statutory
    ''' daily value. Only TipoFactor "SAO" earns it when nothing is captured, and no cap applies.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR

                    If mCONCEPTOS.Item("40B").Capturado Then
                        mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("40B").Cap1
                    Else
                        If .TipoFactor.Trim = "SAO" Then
                            ' Example: SueldoDiario 200, PremioPuntualidadSp 0.1, DVIG 15, DPEND 0
                            ' and DAUS 2 give 200 * 0.1 * 13 = 260.
                            mCONCEPTOS.Item("40B").Total = .SueldoDiario * gPARAMS02.PremioPuntualidadSp * _
                            (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DPEND").Total - mCONCEPTOS.Item("DAUS").Total)
                        End If

                    End If

                    ' Other worker types keep their previous Total when nothing is captured.
                    ' Either way the amount is fully taxable and not added to PGR1 or PGR2.
                    mCONCEPTOS.Item("40B").Exento = 0
                    mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Attendance bonus computed exactly like p_40_PremioPuntualidad, but with concept 41 and the
    ''' PremioAsistenciaCp and PremioAsistenciaCc parameters.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mTRABAJADOR
                Dim mSbc As Double
                Dim mSD As Double
                Dim mTope As Double
                Dim mDnom As Double

                mSbc = CType(IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf), Double)
                mSD = CType(IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf), Double)
                mDnom = mCONCEPTOS.Item("DNOM").Total
                ' The cap is the daily value times DNOM, for example 100 * 15 = 1500.
                mTope = mSbc * mDnom
                With mCONCEPTOS.Item("41")

                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        If InStr("CER,CJL,CAQ", mTRABAJADOR.TipoTrabajador.Trim) Then

                            If gPARAMS02.PremioAsistenciaCp > 0 Then
                                ' Example: daily value 100, PremioAsistenciaCp 0.05, DVIG 15 and
                                ' DAUS 0 give 75.
                                .Total = mSbc * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaCc
                            End If
                        End If
                        ' Like concept 40, the cap only applies to computed amounts; captured ones
                        ' pass through unchanged.
                        If .Total >= mTope Then
                            .Total = mTope
                        End If
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function


End Class
