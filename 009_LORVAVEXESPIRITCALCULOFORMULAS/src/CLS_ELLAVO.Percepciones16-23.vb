' Computes the earnings concepts keyed 16 through 23 for one worker and one period. Each method
' reads the captured inputs Cap1 to Cap3 of its concept in the shared concept collection and
' writes Total, Exento and Gravado back into that same collection. Most methods also add into
' running totals kept there: PGR1, and EXEN for the vacation premium. Exempt parts are copied into
' EX-prefixed concepts. Call order matters: 20 and 20A trade values through DVAC, the vacation
' premium reads the totals of 20 and 20A, and 23 reads DNOM. Every method catches its own
' exceptions and shows them in a message box instead of rethrowing, so a failure can leave the
' collection partly updated.
Imports System.Windows.Forms
Imports System.Convert
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_ELLAVO
    Implements I_FORMULARIO


#Region "REMUNERACIONES"

#Region "REMUNERACIONES FIJAS MENSUALES"
    ''' <summary>
    ''' Concept 16 is Cap1 days times the daily salary plus a flat Cap2 amount, and it is fully
    ''' taxable. For example, Cap1=3, SueldoDiario=400 and Cap2=100 give Total=1300.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' When Cap1 is zero, Total is not reset here, so Cap2 is added onto whatever Total
            ' already holds.
            If mC.Item("16").Cap1 <> 0 Then
                mC.Item("16").Total = mC.Item("16").Cap1 * mT.SueldoDiario
            End If

            mC.Item("16").Total += mC.Item("16").Cap2
            ' PGR1 accumulates concept totals across the methods of this class, so each method
            ' must run once per calculation or its amount is counted twice.
            mC.Item("PGR1").Total += mC.Item("16").Total

            ' Nothing is exempt, so Gravado always equals Total.
            mC.Item("16").Exento = 0
            mC.Item("16").Gravado = mC.Item("16").Total - mC.Item("16").Exento

        Catch ex As Exception
            ' The exception is shown and swallowed; PGR1 may already hold this concept's amount
            ' when the failure comes after the line that adds it.
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 16A takes Cap1 as a ready amount, with no exemption, and adds it to PGR1.
    ''' </summary>
    Public Function p_16A_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                .Item("16A").Total = .Item("16A").Cap1

                .Item("PGR1").Total += .Item("16A").Total

                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_16A_EVENTOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 16B follows the same rule as 16A: Cap1 is the amount, nothing is exempt, and the
    ''' total is added to PGR1.
    ''' </summary>
    Public Function p_16B_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                .Item("16B").Total = .Item("16B").Cap1

                .Item("PGR1").Total += .Item("16B").Total

                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_16B_PMOMES_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region "REMUNERACIONES FIJAS DIARIAS,en periodos de pago menor a mensuales"

    ''' <summary>
    ''' Concept 17 pays Cap1 days at double daily salary plus Cap2. Half of the total is exempt,
    ''' capped at 5 times ZSMD when Cap1 is under 2 and at 10 times ZSMD otherwise.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mP As CLS_PERIODO = mPERIODO
            ' ZSMD is the base for the exemption cap, taken from GetSalarioMinimo_ for this worker
            ' and period.
            Dim ZSMD As Double = GetSalarioMinimo_(mT, mP)

            ' For example, Cap1=1, SueldoDiario=3000 and Cap2=0 give Total=6000.
            mC.Item("17").Total = mC.Item("17").Cap1 * mT.SueldoDiario * 2 + mC.Item("17").Cap2
            mC.Item("PGR1").Total += mC.Item("17").Total


            mC.Item("17").Exento = 0
            ' Continuing the example with ZSMD=200: Cap1 is under 2, so the cap is 1000. Half the
            ' total is 3000, which is above the cap, so Exento=1000 and Gravado=5000. With Cap1=3
            ' the cap would be 2000 instead.
            If mC.Item("17").Cap1 < 2 Then
                If mC.Item("17").Total / 2 > ZSMD * 5 Then
                    mC.Item("17").Exento = ZSMD * 5
                Else
                    mC.Item("17").Exento = mC.Item("17").Total / 2
                End If
            Else
                If mC.Item("17").Total / 2 > ZSMD * 10 Then
                    mC.Item("17").Exento = ZSMD * 10
                Else
                    mC.Item("17").Exento = mC.Item("17").Total / 2
                End If
            End If
            ' EX17 mirrors the exempt amount so later steps can read it as its own concept.
            mC.Item("EX17").Total = mC.Item("17").Exento
            mC.Item("17").Gravado = mC.Item("17").Total - mC.Item("17").Exento

        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 18 uses the same double-pay and half-exempt rule as 17, with the same 5 or 10 times
    ''' ZSMD caps chosen by Cap1, and mirrors the exempt part into EX18.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mP As CLS_PERIODO = mPERIODO
            Dim ZSMD As Double = GetSalarioMinimo_(mT, mP)

            mC.Item("18").Total = mC.Item("18").Cap1 * mT.SueldoDiario * 2 + mC.Item("18").Cap2
            mC.Item("PGR1").Total += mC.Item("18").Total

            mC.Item("18").Exento = 0
            If mC.Item("18").Cap1 < 2 Then
                If mC.Item("18").Total / 2 > ZSMD * 5 Then
                    mC.Item("18").Exento = ZSMD * 5
                Else
                    mC.Item("18").Exento = mC.Item("18").Total / 2
                End If
            Else
                If mC.Item("18").Total / 2 > ZSMD * 10 Then
                    mC.Item("18").Exento = ZSMD * 10
                Else
                    mC.Item("18").Exento = mC.Item("18").Total / 2
                End If
            End If

            mC.Item("EX18").Total = mC.Item("18").Exento
            mC.Item("18").Gravado = mC.Item("18").Total - mC.Item("18").Exento

        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 19 is daily salary times gPARAMS02.PrimaDominical per counted day. The exemption is
    ''' one UMA_Diario or SalarioMinimoDf per day, and any excess is taxable. Its total is not added
    ''' to PGR1 here.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim uma As Double

            ' Nothing is computed unless some input exists. When only Capturado is set and both
            ' Cap1 and Cap2 are zero, no branch below assigns anything.
            If mC.Item("19").Cap1 <> 0 Or mC.Item("19").Cap2 <> 0 Or mC.Item("19").Capturado Then

                ' Cap2 takes precedence over Cap1 and skips the exclusion checks that the Cap1
                ' path applies.
                If mC.Item("19").Cap2 <> 0 Then
                    mC.Item("19").Total = mC.Item("19").Cap2 * mT.SueldoDiario * gPARAMS02.PrimaDominical
                    ' Exento_UMA on the concept chooses which daily base sets the exemption per
                    ' day.
                    uma = IIf(mC.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' For example, Cap2=2, SueldoDiario=400 and PrimaDominical=0.25 give
                    ' Total=200. With a base of 100 the cap is 200, the total is not above it, and
                    ' all 200 is exempt.
                    If mC.Item("19").Total > uma * mC.Item("19").Cap2 Then
                        mC.Item("EX19").Total = uma * mC.Item("19").Cap2
                        mC.Item("19").Exento = uma * mC.Item("19").Cap2
                        mC.Item("19").Gravado = mC.Item("19").Total - mC.Item("19").Exento
                    Else
                        mC.Item("EX19").Total = mC.Item("19").Total
                        mC.Item("19").Exento = mC.Item("19").Total
                        mC.Item("19").Gravado = mC.Item("19").Total - mC.Item("19").Exento
                    End If

                ElseIf mC.Item("19").Cap1 <> 0 Then

                    ' Revisar si paga Prima Dominical
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mT.TipoTrabajador.Trim & ",") <> 0 Then
                        ' A match means the list string holds the key between commas, so entries
                        ' must be delimited on both sides; for example ",A,B," matches type A.
                        ' Clearing Capturado and exiting leaves Total, Exento and Gravado as they
                        ' were.
                        mC.Item("19").Capturado = False
                        Exit Function
                    End If
                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mT.ClaveDepartamento.Trim & ",") <> 0 Then
                        mC.Item("19").Capturado = False
                        Exit Function
                    End If
                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mT.ClavePuesto.Trim & ",") <> 0 Then
                        mC.Item("19").Capturado = False
                        Exit Function
                    End If
                    ' A worker whose rest day is Sunday gets no premium through the Cap1 path.
                    If mT.Descanso1.Trim = "DOMINGO" Or mT.Descanso2.Trim = "DOMINGO" Then
                        mC.Item("19").Capturado = False
                        Exit Function
                    End If

                    ' Same calculation as the Cap2 branch, with Cap1 as the day count.
                    mC.Item("19").Total = mC.Item("19").Cap1 * mT.SueldoDiario * gPARAMS02.PrimaDominical
                    uma = IIf(mC.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If mC.Item("19").Total > uma * mC.Item("19").Cap1 Then
                        mC.Item("EX19").Total = uma * mC.Item("19").Cap1
                        mC.Item("19").Exento = uma * mC.Item("19").Cap1
                        mC.Item("19").Gravado = mC.Item("19").Total - mC.Item("19").Exento
                    Else
                        mC.Item("EX19").Total = mC.Item("19").Total
                        mC.Item("19").Exento = mC.Item("19").Total
                        mC.Item("19").Gravado = mC.Item("19").Total - mC.Item("19").Exento
                    End If

                End If
            End If


        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

#End Region

#Region "REMUNERACIONES VARIABLES"

    ''' <summary>
    ''' Concept 20 is vacation days times daily salary. The day count comes from the first nonzero
    ''' of Cap1, Cap2 and Cap3, and otherwise from DVAC.Total. The result is fully taxable.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mC.Item("20").Cap1 <> 0 Then
                mC.Item("20").Total = mC.Item("20").Cap1 * mT.SueldoDiario
                ' El día de vacaciones tomados va en la "cap1 de DVAC",
                ' va para que el sistema NO SE VAYA COMO VACACIONES 
                ' DE DÍAS NO DISFRUTADOS el siguiente
                mC.Item("DVAC").Cap1 = mC.Item("20").Cap1
            ElseIf mC.Item("20").Cap2 <> 0 Then
                ' The Cap2 and Cap3 paths do not touch DVAC.Cap1; only the Cap1 path records days
                ' there.
                mC.Item("20").Total = mC.Item("20").Cap2 * mTRABAJADOR.SueldoDiario
            ElseIf mC.Item("20").Cap3 <> 0 Then
                mC.Item("20").Total = mC.Item("20").Cap3 * mTRABAJADOR.SueldoDiario
            ElseIf mC.Item("DVAC").Total > 0 Then
                ' The fallback also writes the day count into Cap1, which the proportional
                ' vacation premium later sums.
                mC.Item("20").Total = mT.SueldoDiario * mC.Item("DVAC").Total
                mC.Item("20").Cap1 = mC.Item("DVAC").Total
            End If

            ' When no branch applies, Total keeps its previous value and that value is still added
            ' to PGR1.
            mC.Item("PGR1").Total += mC.Item("20").Total


            mC.Item("20").Exento = 0
            mC.Item("20").Gravado = mC.Item("20").Total - mC.Item("20").Exento

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 20A is untaken vacation days times daily salary, and it is fully taxable. Captured
    ''' input uses Cap1; otherwise the day count comes from DVAC.Total.
    ''' </summary>
    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("20A").Capturado Then
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        ' El día de Vacaciones No Disfrutados concepto 20A
                        ' ACTIVA EL "cap1 de DVAC"
                        ' PARA QUE NO SE VAYA REPETIDO en la siguiente Vac No Disfrutada
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    Else
                        ' A captured entry with Cap1 zero pays nothing and also sets DVAC.Cap1 to
                        ' zero.
                        .Item("20A").Total = 0
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    End If

                Else
                    ' Without capture, the day count is DVAC.Total, and it is copied to Cap1 so
                    ' the proportional premium can sum the days.
                    .Item("20A").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                    .Item("20A").Cap1 = .Item("DVAC").Total
                End If

                .Item("PGR1").Total += .Item("20A").Total


                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses the vacation premium method from gPARAMS02.TipoPrimaVacacional. A captured concept
    ''' uses the captured method for "C" and the proportional method for any other value. An
    ''' uncaptured concept uses "P", "A" or "C", and any other value computes nothing.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("21").Capturado Then
                    If gPARAMS02.TipoPrimaVacacional = "C" Then
                        p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    Else
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    End If
                Else
                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                        p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the vacation premium as a percentage of vacation pay, then splits it into exempt
    ''' and taxable parts against a cap of 15 times the GetSalarioMinimo_ value, reduced by what was
    ''' already exempted this year.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim ConceptoE As CLS_CONCEPTO
                Dim exento_dia As Double

                Dim uma As Double
                ' uma here is the annual exemption cap. For example, a base of 200 gives 3000.
                uma = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                If .Item("21").Capturado Then
                    ' Captured inputs are taken in order: Cap1 is days at the worker's f_pvaca
                    ' percent, Cap2 is a fixed amount, and Cap3 is a percent applied to the
                    ' vacation totals.
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * _
                                            (mTRABAJADOR.f_pvaca / 100)

                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2

                    ElseIf .Item("21").Cap3 <> 0 Then
                        ' Cap3 reads the totals of 20 and 20A, so p_20_VACACIONES_ and
                        ' p_20A_VAC_NO_DISF_ must run first.
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * _
                                            (.Item("21").Cap3 / 100)
                    Else
                        .Item("21").Total = 0
                    End If
                Else
                    ' For example, 20.Total=3000, 20A.Total=0 and f_pvaca=25 give Total=750.
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * _
                                        (mTRABAJADOR.f_pvaca / 100)
                    ' The days of both vacation concepts are summed so Cap1 reflects the days the
                    ' premium covers.
                    .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                End If

                ' With the annual collection available, the cap shrinks by the EX21 amount already
                ' accumulated this year. The first period of the year uses the full cap.
                If mCONCEPTOSANUALES IsNot Nothing Then
                    ConceptoE = mCONCEPTOSANUALES.Item("EX21")
                    If mPERIODO.IsAnioInicio Then
                        exento_dia = uma
                    Else
                        ' For example, uma=3000 and AcumuladoAnual=2500 leave 500. A total of 750
                        ' then gives Exento=500 and Gravado=250.
                        exento_dia = uma - ConceptoE.AcumuladoAnual
                    End If
                    ' Flooring at zero keeps a year already over the cap from producing a negative
                    ' exemption.
                    If exento_dia < 0 Then exento_dia = 0

                    If exento_dia > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = exento_dia
                        ' Only the taxable excess goes into PGR1; a fully exempt premium adds
                        ' nothing to it.
                        .Item("PGR1").Total += (.Item("21").Total - exento_dia)
                        .Item("21").Exento = exento_dia
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                Else
                    ' Without annual data, the whole cap applies to this period alone.
                    If uma < .Item("21").Total And .Item("21").Total > 0 Then
                        .Item("EX21").Total = uma
                        .Item("PGR1").Total += (.Item("21").Total - uma)
                        .Item("21").Exento = uma
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If
                ' EXEN accumulates each exempt amount, so it has the same run-once requirement as
                ' PGR1.
                .Item("EXEN").Total += .Item("EX21").Total

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the full yearly premium (f_vaca days at the f_pvaca percent) only in the period that
    ''' contains the anniversary of the hire date. It then applies the same annual exemption cap as
    ''' the proportional method.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Dim ConceptoE As CLS_CONCEPTO
            Dim exento_dia As Double
            Dim uma As Double

            Dim fecha_ing_base As Date

            Dim dias_vac As Integer = 0
            Dim fv_porc As Integer = 0
            Try
                ' Cap of 15 times the GetSalarioMinimo_ value, as in the proportional method.
                uma = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                ' FechaIngreso left at the default Date counts as Nothing, so FechaAlta is used
                ' instead.
                fecha_ing_base = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)

                dias_vac = mTRABAJADOR.f_vaca
                fv_porc = mTRABAJADOR.f_pvaca

                ' Pays only when the hire date is before the period start and this year's
                ' anniversary falls inside the period. The year comes from the period start date.
                ' The date string is built day first and read with that exact pattern, whatever
                ' the culture. A 29 February hire date in a non-leap year makes the parse throw,
                ' which ends in the Catch.
                If fecha_ing_base < mPERIODO.FechaInicial And _
                    mPERIODO.FechaInicial <= _
                    Date.ParseExact(fecha_ing_base.Day.ToString & "/" & fecha_ing_base.Month.ToString & "/" & mPERIODO.FechaInicial.Year, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture) And _
                    mPERIODO.FechaFinal >= _
                    Date.ParseExact(fecha_ing_base.Day.ToString & "/" & fecha_ing_base.Month.ToString & "/" & mPERIODO.FechaInicial.Year, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture) Then

                    Dim años_ant As Double = Fix(CDec(DateDiff(DateInterval.Day, fecha_ing_base, mPERIODO.FechaInicial.AddMonths(-2)) / 365))


                    ' The whole entitlement is paid at once. For example, 12 days at 500 and 25
                    ' percent give 1500.
                    .Item("21").Total = dias_vac * mTRABAJADOR.SueldoDiario * (fv_porc / 100)

                    .Item("21").Cap1 = dias_vac

                    If mCONCEPTOSANUALES IsNot Nothing Then
                        ConceptoE = mCONCEPTOSANUALES.Item("EX21")
                        If mPERIODO.IsAnioInicio Then
                            exento_dia = uma
                        Else
                            exento_dia = uma - ConceptoE.AcumuladoAnual
                        End If
                        If exento_dia < 0 Then exento_dia = 0

                        If exento_dia > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = exento_dia
                            .Item("PGR1").Total += (.Item("21").Total - exento_dia)
                            .Item("21").Exento = exento_dia
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    Else
                        If uma < .Item("21").Total And .Item("21").Total > 0 Then
                            .Item("EX21").Total = uma
                            .Item("PGR1").Total += (.Item("21").Total - uma)
                            .Item("21").Exento = uma
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If


                End If
                ' This runs whether or not the anniversary test passed, so EXEN receives whatever
                ' EX21 holds at this point.
                .Item("EXEN").Total += .Item("EX21").Total

            Catch ex As Exception
                MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Computes the premium only from captured values, then applies the same annual exemption split
    ''' as the other two methods.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim ConceptoE As CLS_CONCEPTO
                Dim exento_dia As Double
                Dim uma As Double
                uma = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                If .Item("21").Capturado Then
                    ' Both days (Cap1) and percent (Cap2) are required; otherwise Cap3 is taken as
                    ' a fixed amount.
                    If .Item("21").Cap1 <> 0 AndAlso .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * _
                                            (.Item("21").Cap2 / 100)

                    ElseIf .Item("21").Cap3 <> 0 Then
                        .Item("21").Total = .Item("21").Cap3
                    End If
                End If

                ' When the concept is not captured, or neither input path applies, the split runs
                ' on the Total already stored in concept 21.
                If mCONCEPTOSANUALES IsNot Nothing Then
                    ConceptoE = mCONCEPTOSANUALES.Item("EX21")
                    If mPERIODO.IsAnioInicio Then
                        exento_dia = uma
                    Else
                        exento_dia = uma - ConceptoE.AcumuladoAnual
                    End If
                    If exento_dia < 0 Then exento_dia = 0

                    If exento_dia > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = exento_dia
                        .Item("PGR1").Total += (.Item("21").Total - exento_dia)
                        .Item("21").Exento = exento_dia
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                Else
                    If uma < .Item("21").Total And .Item("21").Total > 0 Then
                        .Item("EX21").Total = uma
                        .Item("PGR1").Total += (.Item("21").Total - uma)
                        .Item("21").Exento = uma
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If
                .Item("EXEN").Total += .Item("EX21").Total

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 21A is a prior-year vacation premium entered directly in Cap1, and it is fully
    ''' taxable.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("21A").Capturado Then

                    .Item("21A").Total = .Item("21A").Cap1

                End If

                ' Without capture, the existing Total is kept and still added to PGR1.
                .Item("PGR1").Total += .Item("21A").Total


                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 22 takes the first nonzero of Cap1, Cap2 and Cap3 as a ready amount, with no
    ''' exemption. When all three are zero, the previous Total stays and is added to PGR1.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1

                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2

                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3

                End If


                .Item("PGR1").Total += .Item("22").Total

                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 23 is either a fixed Cap1 amount or a 30-day Cap2 amount prorated by the days in
    ''' DNOM.Total, and it is fully taxable.
    ''' </summary>
    Public Function p_23_COMPENSACION_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("23").Cap1 <> 0 Then
                    .Item("23").Total = .Item("23").Cap1

                ElseIf .Item("23").Cap2 <> 0 Then
                    ' For example, Cap2=3000 and DNOM.Total=15 give 3000/30*15=1500. DNOM must
                    ' already be computed for this to be correct.
                    .Item("23").Total = .Item("23").Cap2 / 30 * .Item("DNOM").Total

                End If


                .Item("PGR1").Total += .Item("23").Total

                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_23_COMPENSACION_F_() : " & ex.Message)
        End Try
    End Function

#End Region

#End Region


End Class
