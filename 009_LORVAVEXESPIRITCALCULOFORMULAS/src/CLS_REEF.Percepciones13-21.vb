' Computes payroll earning concepts 13 through 21 for one worker and period, writing each
' concept's Total, Exento and Gravado into the shared concept collection under its code. Each
' method reads the captured inputs Cap1, Cap2 and Cap3 from its own concept, usually scales them
' by the worker's SueldoDiario, and adds into the running accumulators "PGR1", "EXEN", "EX19" or
' "EX21" with +=, so calling a method twice adds its amount twice. Order matters: p_20_VACACIONES_
' writes the "DVAC" values that p_20A_VAC_NO_DISF_ reads, and both vacation totals feed the 25%
' and percentage rules in p_21_PRIMA_VACACIONAL_PROPORCIONAL_. No method returns a value; results
' travel only through the collection, and any exception is shown in a message box, keeping
' whatever was written before the failure.
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.MODELO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_REEF
    Implements I_FORMULARIO

    ''' <summary>
    ''' Total is Cap1 days at the daily wage plus the fixed amount in Cap2, all of it taxable and
    ''' all of it added to PGR1; for example Cap1=2, SueldoDiario=500 and Cap2=100 give 2*500+100 =
    ''' 1100.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("13").Total = .Item("13").Cap1 * mTRABAJADOR.SueldoDiario + .Item("13").Cap2
                    .Item("PGR1").Total += .Item("13").Total
                    .Item("13").Exento = 0
                    .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                End With
            End With

        Catch ex As Exception
            ' A missing concept key or a null worker lands here; assignments already made, such as
            ' the PGR1 addition, are not rolled back.
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The first nonzero of Cap1, Cap2 and Cap3 becomes the amount, so Cap1=0, Cap2=750 and
    ''' Cap3=300 give 750; when all three are zero Total keeps the value it already held, and that
    ''' value is still added to PGR1.
    ''' </summary>
    Public Function p_13A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try


            With mCONCEPTOS
                If .Item("13A").Cap1 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap1

                ElseIf .Item("13A").Cap2 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap2

                ElseIf .Item("13A").Cap3 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap3

                End If

                .Item("PGR1").Total += .Item("13A").Total

                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_13A_GRATIFICACION_ESPECIAL_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Cap1 holds the taxable retroactive amount and Cap2 the exempt amount. With Cap1=1000 and
    ''' Cap2=200, Total is 1200, Gravado 1000 goes to PGR1 and Exento 200 goes to EXEN, so the two
    ''' accumulators never receive the same money.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try

            With mCONCEPTOS

                Dim mRETROACTIVO As Double
                Dim mEXENTO_UMA As Double

                ' The locals start at 0, so these guards give the same result as assigning Cap1
                ' and Cap2 directly.
                If .Item("14").Cap1 <> 0 Then
                    mRETROACTIVO = .Item("14").Cap1
                End If

                If .Item("14").Cap2 <> 0 Then
                    mEXENTO_UMA = .Item("14").Cap2
                End If

                .Item("14").Total = mRETROACTIVO + mEXENTO_UMA

                .Item("PGR1").Total += mRETROACTIVO
                .Item("EXEN").Total += mEXENTO_UMA

                .Item("14").Exento = mEXENTO_UMA
                .Item("14").Gravado = mRETROACTIVO

            End With

        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Double shifts pay Cap1 times twice the daily wage; Cap1=3 with SueldoDiario=400 gives 2400.
    ''' Both the captured and uncaptured branches produce the same figure, since a zero Cap1 already
    ''' yields 0.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

                .Item("PGR1").Total += .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same formula as concept 13: Cap1 days at the daily wage plus Cap2, fully taxable and added
    ''' to PGR1.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario + .Item("16").Cap2
                    .Item("PGR1").Total += .Item("16").Total
                    .Item("16").Exento = 0
                    .Item("16").Gravado = .Item("16").Total - .Item("16").Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The amount is taken as entered in Cap1, with no wage scaling, and is fully taxable.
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
    ''' Like 16A, the entered Cap1 amount is the Total and all of it counts toward PGR1.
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

    ''' <summary>
    ''' Rest-day work pays double: Total = Cap1 * SueldoDiario * 2 + Cap2. The full Total goes to
    ''' PGR1 even though part of it is later marked exempt, and nothing is added to EXEN here.
    ''' </summary>
    Public Function p_17_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                Dim mUMA As Double
                ' AplicaUma must be exactly "SI" to use the UMA daily value; any other text,
                ' including lowercase, selects the minimum wage.
                mUMA = IIf(mCONCEPTOS.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                mCONCEPTOS.Item("17").Total = mCONCEPTOS.Item("17").Cap1 * .SueldoDiario * 2 + mCONCEPTOS.Item("17").Cap2
                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("17").Total
                mCONCEPTOS.Item("17").Exento = 0

                ' Fewer than 2 days use a cap of 5 units; 2 or more use 10. Exento is half
                ' the Total, limited to that cap.
                If mCONCEPTOS.Item("17").Cap1 < 2 Then

                    ' With Cap1=1, SueldoDiario=300, Cap2=0 and mUMA=100, Total is 600; half is
                    ' 300, under the cap of 500, so Exento is 300 and Gravado 300.
                    If (mCONCEPTOS.Item("17").Total / 2 > (mUMA * 5)) Then
                        mCONCEPTOS.Item("17").Exento = (mUMA * 5)
                    Else
                        mCONCEPTOS.Item("17").Exento = mCONCEPTOS.Item("17").Total / 2
                    End If

                Else
                    If (mCONCEPTOS.Item("17").Total / 2 > (mUMA * 10)) Then
                        mCONCEPTOS.Item("17").Exento = (mUMA * 10)
                    Else
                        mCONCEPTOS.Item("17").Exento = mCONCEPTOS.Item("17").Total / 2
                    End If

                End If
                mCONCEPTOS.Item("17").Gravado = mCONCEPTOS.Item("17").Total - mCONCEPTOS.Item("17").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Sunday premium for one pay group. Cap2 takes priority and skips every exclusion check; Cap1
    ''' is used only when the worker passes them. The exempt part is capped at one mUMA per Sunday
    ''' and copied into EX19, but this variant adds nothing to PGR1 or EXEN.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            Dim mUMA As Double

            With mTRABAJADOR

#Region "GERENCIAS"

                ' When only Capturado is true and both counts are zero, neither inner branch runs
                ' and the concept is left as it was.
                If mCONCEPTOS.Item("19").Cap1 <> 0 Or mCONCEPTOS.Item("19").Cap2 <> 0 Or mCONCEPTOS.Item("19").Capturado = True Then

                    'EXENTO UMA
                    If mCONCEPTOS.Item("19").Cap2 <> 0 Then
                        ' With Cap2=2, SueldoDiario=500 and PrimaDominical=0.25, Total is 250;
                        ' with mUMA=100 the cap is 200, so Exento is 200 and Gravado 50.
                        mCONCEPTOS.Item("19").Total = mCONCEPTOS.Item("19").Cap2 * .SueldoDiario * gPARAMS02.PrimaDominical

                        mUMA = IIf(mCONCEPTOS.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        If mCONCEPTOS.Item("19").Total > (mUMA * mCONCEPTOS.Item("19").Cap2) Then
                            mCONCEPTOS.Item("EX19").Total = (mUMA * mCONCEPTOS.Item("19").Cap2)
                            mCONCEPTOS.Item("19").Exento = (mUMA * mCONCEPTOS.Item("19").Cap2)
                            mCONCEPTOS.Item("19").Gravado = mCONCEPTOS.Item("19").Total - mCONCEPTOS.Item("19").Exento
                        Else
                            mCONCEPTOS.Item("EX19").Total = mCONCEPTOS.Item("19").Total
                            mCONCEPTOS.Item("19").Exento = mCONCEPTOS.Item("19").Total
                            mCONCEPTOS.Item("19").Gravado = mCONCEPTOS.Item("19").Total - mCONCEPTOS.Item("19").Exento
                        End If

                    ElseIf mCONCEPTOS.Item("19").Cap1 <> 0 Then

                        ' The exclusion lists are matched as ",key," so entries must be wrapped in
                        ' commas on both sides, for example ",A,B,"; this keeps "A" from matching
                        ' "AB", and a first entry without a leading comma never matches. A match
                        ' clears Capturado and leaves Total untouched.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & .TipoTrabajador.Trim & ",") <> 0 Then
                            mCONCEPTOS.Item("19").Capturado = False

                        ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & .ClaveDepartamento.Trim & ",") <> 0 Then
                            mCONCEPTOS.Item("19").Capturado = False

                        ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & .ClavePuesto.Trim & ",") <> 0 Then
                            mCONCEPTOS.Item("19").Capturado = False

                        ' The rest-day fields are compared after trimming, against the exact
                        ' uppercase text "DOMINGO".
                        ElseIf .Descanso1.Trim = "DOMINGO" Or .Descanso2.Trim = "DOMINGO" Then
                            mCONCEPTOS.Item("19").Capturado = False

                        Else
                            mCONCEPTOS.Item("19").Total = mCONCEPTOS.Item("19").Cap1 * .SueldoDiario * gPARAMS02.PrimaDominical
                            mUMA = IIf(mCONCEPTOS.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            If mCONCEPTOS.Item("19").Total > (mUMA * mCONCEPTOS.Item("19").Cap1) Then
                                mCONCEPTOS.Item("EX19").Total = (mUMA * mCONCEPTOS.Item("19").Cap1)
                                mCONCEPTOS.Item("19").Exento = (mUMA * mCONCEPTOS.Item("19").Cap1)
                                mCONCEPTOS.Item("19").Gravado = mCONCEPTOS.Item("19").Total - mCONCEPTOS.Item("19").Exento

                            Else
                                mCONCEPTOS.Item("EX19").Total = mCONCEPTOS.Item("19").Total
                                mCONCEPTOS.Item("19").Exento = mCONCEPTOS.Item("19").Total
                                mCONCEPTOS.Item("19").Gravado = mCONCEPTOS.Item("19").Total - mCONCEPTOS.Item("19").Exento
                            End If
                        End If

                    End If

                End If


#End Region

            End With

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sunday premium for the other pay group. The condition reduces to Cap1 &lt;&gt; 0 because
    ''' AndAlso also demands it, and no exclusion lists are consulted. Only the part above the cap
    ''' goes to PGR1, and the exempt part goes to EXEN.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_NORMAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mUMA As Double
            With mTRABAJADOR

#Region "VENTAS"

                If (mCONCEPTOS.Item("19").Cap1 <> 0 Or mCONCEPTOS.Item("19").Capturado = True) AndAlso mCONCEPTOS.Item("19").Cap1 <> 0 Then

                    mCONCEPTOS.Item("19").Total = mCONCEPTOS.Item("19").Cap1 * .SueldoDiario * gPARAMS02.PrimaDominical
                    mUMA = IIf(mCONCEPTOS.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If mCONCEPTOS.Item("19").Total > (mUMA * mCONCEPTOS.Item("19").Cap1) Then
                        mCONCEPTOS.Item("EX19").Total = (mUMA * mCONCEPTOS.Item("19").Cap1)
                        ' Example: Cap1=2, SueldoDiario=500, PrimaDominical=0.25 and mUMA=100 give
                        ' Total 250, cap 200, PGR1 += 50; within the cap PGR1 receives nothing.
                        mCONCEPTOS.Item("PGR1").Total += (mCONCEPTOS.Item("19").Total - (mUMA * mCONCEPTOS.Item("19").Cap1))
                        mCONCEPTOS.Item("19").Exento = mUMA * mCONCEPTOS.Item("19").Cap1
                        mCONCEPTOS.Item("19").Gravado = mCONCEPTOS.Item("19").Total - mCONCEPTOS.Item("19").Exento

                    Else
                        mCONCEPTOS.Item("EX19").Total = mCONCEPTOS.Item("19").Total
                        mCONCEPTOS.Item("19").Exento = mCONCEPTOS.Item("19").Total
                        mCONCEPTOS.Item("19").Gravado = mCONCEPTOS.Item("19").Total - mCONCEPTOS.Item("19").Exento
                    End If

                End If
                ' This runs even when Cap1 is zero, so whatever EX19.Total already holds is added
                ' to EXEN.
                mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX19").Total
#End Region

            End With

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_NORMAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Vacation pay takes the first nonzero day count from Cap1, Cap2 or Cap3 and multiplies it by
    ''' the daily wage. Only the Cap1 path records the days in DVAC; with no counts it falls back to
    ''' DVAC.Total days. If everything is zero, Total keeps its prior value and is still added to
    ''' PGR1.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR

                If mCONCEPTOS.Item("20").Cap1 <> 0 Then
                    mCONCEPTOS.Item("20").Total = mCONCEPTOS.Item("20").Cap1 * .SueldoDiario
                    mCONCEPTOS.Item("DVAC").Cap1 = mCONCEPTOS.Item("20").Cap1
                    mCONCEPTOS.Item("DVAC").Total = mCONCEPTOS.Item("DVAC").Cap1

                ElseIf mCONCEPTOS.Item("20").Cap2 <> 0 Then
                    mCONCEPTOS.Item("20").Total = mCONCEPTOS.Item("20").Cap2 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("20").Cap3 <> 0 Then
                    mCONCEPTOS.Item("20").Total = mCONCEPTOS.Item("20").Cap3 * mTRABAJADOR.SueldoDiario

                ElseIf mCONCEPTOS.Item("DVAC").Total > 0 Then
                    ' DVAC.Total=6 with SueldoDiario=400 gives 2400, and the 6 days are written
                    ' back into Cap1, where the 25% rule in the proportional vacation premium adds
                    ' them up.
                    mCONCEPTOS.Item("20").Total = .SueldoDiario * mCONCEPTOS.Item("DVAC").Total
                    mCONCEPTOS.Item("20").Cap1 = mCONCEPTOS.Item("DVAC").Total

                End If

                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("20").Total
                mCONCEPTOS.Item("20").Exento = 0
                mCONCEPTOS.Item("20").Gravado = mCONCEPTOS.Item("20").Total - mCONCEPTOS.Item("20").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' When captured, pays Cap1 days and copies Cap1, even zero, into DVAC.Cap1. Otherwise it pays
    ''' the DVAC.Total day count, which p_20_VACACIONES_ may have set, and records those days in
    ''' Cap1.
    ''' </summary>
    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("20A").Capturado = True Then

                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    Else
                        .Item("20A").Total = 0

                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    End If

                Else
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
    ''' Chooses the vacation premium method from the global TipoPrimaVacacional: "P" for
    ''' proportional, "A" for anniversary; any other value computes nothing. The With blocks have no
    ''' effect, since the calls pass the parameters by name.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES
                            If gPARAMS02.TipoPrimaVacacional = "P" Then
                                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                                p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                            End If
                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the vacation premium, then splits it into an exempt part limited to 15 daily units
    ''' and a taxable remainder. When a yearly collection is supplied, the limit is shared across
    ''' the whole year.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES

                            Dim mACUMULADOEXENTO As Double
                            Dim mEXENTO_UMA As Double
                            Dim mEX21 As CLS_CONCEPTO

                            ' With UMA_Diario=100 the limit is 1500; Exento_UMA set to false uses
                            ' 15 times the minimum wage instead.
                            mEXENTO_UMA = IIf(mCONCEPTOS.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                            ' Captured input: Cap1 days at 25% of the daily wage, otherwise Cap2
                            ' as a fixed amount, otherwise Cap3 as a percentage of the vacation
                            ' totals; for example Cap3=30 over 4000 of vacation pay gives 1200.
                            If mCONCEPTOS.Item("21").Capturado = True Then
                                If mCONCEPTOS.Item("21").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * 0.25

                                ElseIf mCONCEPTOS.Item("21").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap2
                                ElseIf mCONCEPTOS.Item("21").Cap3 <> 0 Then
                                    mCONCEPTOS.Item("21").Total = (mCONCEPTOS.Item("20").Total + mCONCEPTOS.Item("20A").Total) * (mCONCEPTOS.Item("21").Cap3 / 100)

                                Else
                                    mCONCEPTOS.Item("21").Total = 0

                                End If
                            Else
                                'regla del 25%
                                mCONCEPTOS.Item("21").Total = (mCONCEPTOS.Item("20").Total + mCONCEPTOS.Item("20A").Total) * 0.25
                                ' The combined vacation days are stored in Cap1 so the applied day
                                ' count stays visible with the computed premium.
                                mCONCEPTOS.Item("21").Cap1 = mCONCEPTOS.Item("20").Cap1 + mCONCEPTOS.Item("20A").Cap1
                            End If

                            ' EX21 is cleared first so a zero premium leaves it at zero; in that
                            ' case Exento and Gravado of 21 are not recalculated.
                            mCONCEPTOS.Item("EX21").Total = 0

                            If mCONCEPTOS.Item("21").Total > 0 Then
                                'AMBITO ANUAL
                                If mCONCEPTOSANUALES IsNot Nothing Then

                                    ' The remaining yearly exemption is the limit minus what EX21
                                    ' has already accumulated this year, or the full limit in the
                                    ' year's first period. When both values print the same text,
                                    ' the remainder is set to exactly 0.
                                    mEX21 = mCONCEPTOSANUALES.Item("EX21")

                                    If mPERIODO.IsAnioInicio = True Then
                                        mACUMULADOEXENTO = mEXENTO_UMA

                                    Else
                                        If mEXENTO_UMA.ToString = mEX21.AcumuladoAnual.ToString Then
                                            mACUMULADOEXENTO = 0
                                        Else
                                            mACUMULADOEXENTO = mEXENTO_UMA - mEX21.AcumuladoAnual
                                        End If
                                    End If

                                    ' The accumulated amount can exceed the limit, so a negative
                                    ' remainder is clamped to 0.
                                    If mACUMULADOEXENTO < 0 Then
                                        mACUMULADOEXENTO = 0
                                    End If

                                    ' With a limit of 1500 and 1000 already used, 500 remains: a
                                    ' Total of 1200 gives Exento 500 and Gravado 700, while a
                                    ' Total of 400 is fully exempt. This yearly branch adds
                                    ' nothing to PGR1.
                                    If mACUMULADOEXENTO > mCONCEPTOS.Item("21").Total Then
                                        mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                    ElseIf mACUMULADOEXENTO > 0 Then
                                        mCONCEPTOS.Item("EX21").Total = mACUMULADOEXENTO
                                        mCONCEPTOS.Item("21").Exento = mACUMULADOEXENTO
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    Else
                                        'ACUMULADO EXENTO UMA <= 0

                                        mCONCEPTOS.Item("EX21").Total = 0
                                        mCONCEPTOS.Item("21").Exento = 0
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                    End If

                                    'SIN AMBITO ANUAL
                                Else

                                    ' Without a yearly collection the limit applies per period:
                                    ' Total 2000 against 1500 sets EX21 to 1500, adds 500 to PGR1,
                                    ' and makes Gravado 500. The Total > 0 test is already
                                    ' guaranteed by the outer check.
                                    If mCONCEPTOS.Item("21").Total > mEXENTO_UMA And mCONCEPTOS.Item("21").Total > 0 Then
                                        mCONCEPTOS.Item("EX21").Total = mEXENTO_UMA
                                        mCONCEPTOS.Item("PGR1").Total += (mCONCEPTOS.Item("21").Total - mEXENTO_UMA)
                                        mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Exento = mEXENTO_UMA
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                    Else
                                        mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                    End If

                                End If

                            End If

                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            ' The error text names this method so a failure can be told apart from one in the
            ' dispatcher that called it.
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try

    End Function

End Class
