' Turns each taxable perception for one worker and one period into a Total, splits it into Exento
' and Gravado on the same concept, and adds the taxable part to PGR1, PGR2 or PGR3, all inside the
' shared mCONCEPTOS collection. Many concepts take the first nonzero of Cap1, Cap2, Cap3 as their
' amount and are fully taxable. Concepts 21, 30 and 31 instead cap the exempt part at a multiple
' of GetSalarioMinimo_, and 21 and 30 also subtract the exemption already accumulated in an annual
' collection. The accumulators are only incremented with += in this file, so they must be reset
' before a run and each function called once per worker and period, since a second call adds the
' same amount again. Every function catches its own exception and shows it in a MessageBox, so
' writes made before the failure stay in the collection and nothing propagates to the caller.
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_FUNCIONES

Partial Public Class CLS_DRYCLEAN
    Implements I_FORMULARIO


#Region "PERCEPCIONES GRAVADAS"

#Region "21 PRIMA VACACIONAL PROPORCIONAL"

    'Codigo del bueno, que trabaja
    Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Days are the sum of Cap1 of concepts 20 and 20A, and Total = days × SueldoDiario ×
        ' f_pvaca / 100; e.g. 6 days at 300 with f_pvaca 25 gives 6 × 300 × 0.25 = 450. The days
        ' and the percentage are kept in Cap1 and Cap2 of 21 for later display or reuse.
        Try
            With mCONCEPTOS
                Dim mCONCEPTOEX As CLS_CONCEPTO, mExento As Double, mConcepto21 As Double
                ' The exempt ceiling is the GetSalarioMinimo_ result times 15, e.g. 200 gives
                ' 3000. The anniversary and captured variants below repeat this ceiling and split,
                ' so a change here must be made in all three.
                Dim mInestable As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                'AQUI SE CALCULA CUANDO LA PRIMA FUE PROPORCIONAL 
                mConcepto21 = (.Item("20").Cap1 + .Item("20A").Cap1)                       'CAPTURAR PRIMA DE ANTIGUEDAD 
                .Item("21").Total = (mConcepto21 * mTRABAJADOR.SueldoDiario) * (mTRABAJADOR.f_pvaca / 100)
                .Item("21").Cap1 = mConcepto21
                .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                ' With annual data the ceiling is reduced by what EX21 has already accumulated,
                ' except in the period flagged IsAnioInicio, where the full ceiling is used; e.g.
                ' 3000 minus 2000 accumulated leaves 1000.
                If Not mCONCEPTOSANUALES Is Nothing Then
                    mCONCEPTOEX = mCONCEPTOSANUALES.Item("EX21")
                    If mPERIODO.IsAnioInicio Then
                        mExento = mInestable                    '---ENERO
                    Else
                        mExento = mInestable - mCONCEPTOEX.AcumuladoAnual
                    End If
                    ' Clamping turns an exhausted ceiling into zero, e.g. 3000 − 3500 = −500
                    ' becomes 0, so the whole of 21 then goes to the taxable side instead of
                    ' producing a negative exemption.
                    If mExento < 0 Then mExento = 0
                    ' Strictly greater means the whole Total fits under what is left: all of it is
                    ' exempt, Gravado is zero and PGR1 is left alone. When what is left equals
                    ' Total, the else branch runs and adds zero to PGR1, with the same result.
                    If mExento > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        ' Example: 1000 left against a Total of 1450 gives EX21 1000, PGR1 += 450
                        ' and Gravado 450.
                        .Item("EX21").Total = mExento
                        .Item("PGR1").Total += (.Item("21").Total - mExento)
                        .Item("21").Exento = mExento
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                Else
                    ' Without annual data nothing is subtracted, so the full ceiling is compared
                    ' with Total; a Total equal to the ceiling falls into the all-exempt branch.
                    If .Item("21").Total > mInestable Then
                        .Item("EX21").Total = mInestable
                        .Item("PGR1").Total += (.Item("21").Total - mInestable)
                        .Item("21").Exento = mInestable
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If
                ' EXEN gathers exempt amounts; here it grows by whatever EX21 was just set to in
                ' either branch.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " + ex.Message)
        End Try
    End Function

#End Region

#Region "21 PRIMA VACACIONAL FECHA ANIVERSARIO de CONTRATACION"

    ''' <summary>
    ''' Pays concept 21 only in the period that contains the worker's hiring anniversary, as f_vaca
    ''' days × SueldoDiario × f_pvaca / 100. The amount is then split with the same ceiling logic as
    ''' the proportional variant, and outside that period the Total of 21 is left as it was.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mFechaIngreso As Date, mVacaciones As Integer = 0, mProVacaciones As Integer = 0

        Try
            With mCONCEPTOS
                Dim mExento As Double, mConcepto21 As Double, mConceptoEX As CLS_CONCEPTO
                Dim mInestable As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                ' A FechaIngreso equal to CDate("00:00:00"), the default Date value, is treated as
                ' no hiring date, and FechaAlta is used instead.
                mFechaIngreso = IIf(mTRABAJADOR.FechaIngreso = CDate("00:00:00"), mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)

                mVacaciones = mTRABAJADOR.f_vaca
                mProVacaciones = mTRABAJADOR.f_pvaca

                'AQUI SE CALCULA CUANDO LA PRIMA VACACIONAL 
                Dim mAniversario As Date = mFechaIngreso.AddYears(mPERIODO.FechaInicial.Year - mFechaIngreso.Year)
                ' The anniversary is first placed in the year of FechaInicial and, if that falls
                ' before the period starts, moved to the following year, so it is the next
                ' anniversary on or after the start. AddYears turns a 29 February hire into 28
                ' February in non-leap years.
                If mAniversario < mPERIODO.FechaInicial Then mAniversario = mFechaIngreso.AddYears(mPERIODO.FechaInicial.Year + 1 - mFechaIngreso.Year)
                ' The worker must be hired before FechaInicial, and the anniversary must lie
                ' within FechaInicial..FechaFinal inclusive. Take an anniversary on day 10: a
                ' period from day 4 to day 17 pays. A period from day 11 to day 25 does not,
                ' because the anniversary moved to the next year.
                If mFechaIngreso < mPERIODO.FechaInicial And mPERIODO.FechaInicial <= mAniversario And mPERIODO.FechaFinal >= mAniversario Then

                    Dim anios As Double
                    anios = Math.Truncate(CDec(DateDiff(DateInterval.Day, mFechaIngreso, mPERIODO.FechaInicial.AddMonths(-2)) / 365))


                    ' E.g. f_vaca 12 days at a SueldoDiario of 400 with f_pvaca 25 gives 12 × 400
                    ' × 0.25 = 1200.
                    mConcepto21 = mVacaciones
                    .Item("21").Total = (mConcepto21 * mTRABAJADOR.SueldoDiario) * (mProVacaciones / 100)
                    .Item("21").Cap1 = mConcepto21

                    ' The ceiling is GetSalarioMinimo_ × 15, less the annual EX21 accumulated
                    ' except in the IsAnioInicio period, and clamped at zero. Any excess over it
                    ' goes to PGR1.
                    If Not mCONCEPTOSANUALES Is Nothing Then
                        mConceptoEX = mCONCEPTOSANUALES.Item("EX21")
                        If mPERIODO.IsAnioInicio Then
                            mExento = mInestable                    '---ENERO
                        Else
                            mExento = mInestable - mConceptoEX.AcumuladoAnual
                        End If
                        If mExento < 0 Then mExento = 0
                        If mExento > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = mExento
                            .Item("PGR1").Total += (.Item("21").Total - mExento)
                            .Item("21").Exento = mExento
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    Else
                        If .Item("21").Total > mInestable Then
                            .Item("EX21").Total = mInestable
                            .Item("PGR1").Total += (.Item("21").Total - mInestable)
                            .Item("21").Exento = mInestable
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                End If
                ' Runs whether or not the anniversary branch did, adding the current Total of EX21
                ' to EXEN.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " + ex.Message)
        End Try
    End Function


#End Region

    ''' <summary>
    ''' Uses the Total that concept 21 already holds and only divides it into exempt and taxable
    ''' parts. Nothing here computes the amount, so Total must be filled before the call.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mExento As Double, mConceptoEX As CLS_CONCEPTO, mInestable As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                If Not mCONCEPTOSANUALES Is Nothing Then
                    mConceptoEX = mCONCEPTOSANUALES.Item("EX21")
                    If mPERIODO.IsAnioInicio Then
                        mExento = mInestable                    '---ENERO
                    Else
                        mExento = mInestable - mConceptoEX.AcumuladoAnual
                    End If
                    If mExento < 0 Then mExento = 0
                    If mExento > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = mExento
                        .Item("PGR1").Total += (.Item("21").Total - mExento)
                        .Item("21").Exento = mExento
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                Else
                    If .Item("21").Total > mInestable Then
                        .Item("EX21").Total = mInestable
                        .Item("PGR1").Total += (.Item("21").Total - mInestable)
                        .Item("21").Exento = mInestable
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If
                ' Each of the three variants of 21 adds EX21 to EXEN and the excess to PGR1, so
                ' running more than one for the same worker and period counts them twice.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " + ex.Message)
        End Try
    End Function
#Region "22 PREMIO X PRODUCTIVIDAD"
    ''' <summary>
    ''' The first nonzero of Cap1, Cap2, Cap3 becomes Total, e.g. Cap1 0, Cap2 500, Cap3 200 gives
    ''' 500. If all three are zero, Total keeps its previous value rather than being reset. The
    ''' whole amount is taxable and added to PGR1.
    ''' </summary>
    Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
        Catch ex As System.Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " + ex.Message)
        End Try
    End Function
#End Region
#Region "23 COMPENSACION F"
    ''' <summary>
    ''' Cap1 is taken as a fixed amount. Otherwise Cap2 is prorated by the Total of DNOM over 30,
    ''' e.g. Cap2 3000 with DNOM 15 gives 3000 / 30 × 15 = 1500. DNOM must already be calculated for
    ''' the period, and with both captures zero Total keeps its previous value.
    ''' </summary>
    Function p_23_COMPENSACION_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("23").Cap1 <> 0 Then
                    .Item("23").Total = .Item("23").Cap1
                ElseIf .Item("23").Cap2 <> 0 Then
                    .Item("23").Total = ((.Item("23").Cap2 / 30) * .Item("DNOM").Total)
                End If
                .Item("PGR1").Total += .Item("23").Total
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_23_COMPENSACION_F_() : " + ex.Message)
        End Try
    End Function
#End Region

#Region "23A SEGURO DE VIDA"
    ''' <summary>
    ''' When 23A is flagged Capturado its Cap1 becomes Total; otherwise the existing Total is used.
    ''' Either way the whole amount is taxable and goes to PGR1.
    ''' </summary>
    Function p_23A_SEGURO_DE_VIDA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS
                If .Item("23A").Capturado Then
                    .Item("23A").Total = .Item("23A").Cap1
                End If
                .Item("PGR1").Total += .Item("23A").Total
                .Item("23A").Exento = 0
                .Item("23A").Gravado = .Item("23A").Total - .Item("23A").Exento
            End With


        Catch ex As System.Exception
            MessageBox.Show("p_23A_SEGURO_DE_VIDA : " + ex.Message)
        End Try
    End Function

#End Region
#Region "24 FONDO FIJO"
    ''' <summary>
    ''' Same first-nonzero-capture rule as concept 22, with the whole amount taxable and added to
    ''' PGR1.
    ''' </summary>
    Function p_24_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("24").Cap1 <> 0 Then
                    .Item("24").Total = .Item("24").Cap1
                ElseIf .Item("24").Cap2 <> 0 Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf .Item("24").Cap3 <> 0 Then
                    .Item("24").Total = .Item("24").Cap3
                End If
                .Item("PGR1").Total += .Item("24").Total
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_24_FONDO_FIJO_() : " + ex.Message)
        End Try
    End Function
#End Region
#Region "25 INCENTIVO"
    ''' <summary>
    ''' Same first-nonzero-capture rule as concept 22; if no capture is nonzero the earlier Total is
    ''' still added to PGR1.
    ''' </summary>
    Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("25").Cap1 <> 0 Then
                    .Item("25").Total = .Item("25").Cap1
                ElseIf .Item("25").Cap2 <> 0 Then
                    .Item("25").Total = .Item("25").Cap2
                ElseIf .Item("25").Cap3 <> 0 Then
                    .Item("25").Total = .Item("25").Cap3
                End If
                .Item("PGR1").Total += .Item("25").Total
                .Item("25").Exento = 0
                .Item("25").Gravado = .Item("25").Total - .Item("25").Exento
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_25_INCENTIVO_ : " + ex.Message)
        End Try
    End Function
#End Region
#Region "27 AYUDA RENTA"
    Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Total is zeroed first, so concept 27 pays only in periods flagged IsMesFin; any
                ' other period adds 0 to PGR1 even if captures are present.
                .Item("27").Total = 0
                If mPERIODO.IsMesFin Then
                    If .Item("27").Cap1 <> 0 Then
                        .Item("27").Total = .Item("27").Cap1
                    ElseIf .Item("27").Cap2 <> 0 Then
                        .Item("27").Total = .Item("27").Cap2
                    ElseIf .Item("27").Cap3 <> 0 Then
                        .Item("27").Total = .Item("27").Cap3
                    End If
                End If
                .Item("PGR1").Total += .Item("27").Total
                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " + ex.Message)
        End Try
    End Function
#End Region
#Region "28 INTERESES"
    ''' <summary>
    ''' Same first-nonzero-capture rule as concept 22, fully taxable into PGR1.
    ''' </summary>
    Function p_28_INTERESES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("28").Cap1 <> 0 Then
                    .Item("28").Total = .Item("28").Cap1
                ElseIf .Item("28").Cap2 <> 0 Then
                    .Item("28").Total = .Item("28").Cap2
                ElseIf .Item("28").Cap3 <> 0 Then
                    .Item("28").Total = .Item("28").Cap3
                End If
                .Item("PGR1").Total += .Item("28").Total
                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_28_INTERESES_ : " + ex.Message)
        End Try
    End Function
#End Region
#Region "29 OTRAS_PERCEPCIONES"
    ''' <summary>
    ''' Same first-nonzero-capture rule as concept 22, fully taxable into PGR1.
    ''' </summary>
    Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
        Catch ex As System.Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " + ex.Message)
        End Try
    End Function
#End Region

#Region "29A DIFERENCIA DE SALARIO"

    ''' <summary>
    ''' Same rule as 23A: Cap1 when Capturado, else the existing Total, all taxable into PGR1.
    ''' </summary>
    Function p_29A_DIF_DE_SALARIO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("29A").Capturado Then
                    .Item("29A").Total = .Item("29A").Cap1
                End If
                .Item("PGR1").Total += .Item("29A").Total
                .Item("29A").Exento = 0
                .Item("29A").Gravado = .Item("29A").Total - .Item("29A").Exento
            End With

        Catch ex As System.Exception
            MessageBox.Show("p_29A_DIF_DE_SALARIO : " + ex.Message)
        End Try
    End Function

#End Region


#End Region

#Region "30 AGUINALDO"
    ''' <summary>
    ''' When captured, a nonzero Cap1 counts as days × SueldoDiario, a nonzero Cap2 alone is taken
    ''' as an amount, and neither gives 0. When not captured, Cap1 × SueldoDiario is still used, so
    ''' an empty Cap1 gives zero. Being Overridable, a derived class can replace the whole
    ''' calculation.
    ''' </summary>
    Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS.Item("30").Capturado Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If
            ' Ceiling is GetSalarioMinimo_ × 30 less the AcumuladoAnual of EX30, clamped at zero;
            ' e.g. 200 × 30 = 6000 minus 1000 leaves 5000. Unlike 21 there is no IsAnioInicio
            ' case, and mANUALES is read directly, so it must hold EX30 or the exception is caught
            ' and shown.
            Dim mExento As Double = (GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30)                  '---INESTABLE
            mExento -= mANUALES.Item("EX30").AcumuladoAnual    '---RECUPERAR ACUMULADO ANUAL
            mExento = IIf(mExento < 0, 0, mExento)                           '---EVITAR NEGATIVOS
            ' E.g. 15 days at 400 = 6000 against 5000 left gives EX30 5000, PGR2 += 1000 and
            ' Gravado 1000. A Total at or below the ceiling is all exempt and adds 0 to PGR2. EXEN
            ' is not updated here.
            If mCONCEPTOS.Item("30").Total > mExento Then
                mCONCEPTOS.Item("EX30").Total = mExento
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = mExento
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If
        Catch ex As System.Exception
            MessageBox.Show("p_30_AGUINALDO_ : " + ex.Message)
        End Try
    End Function
#End Region

#Region "31 PTU PAGO"
    Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' When Capturado, the first nonzero capture sets Total, or 0 if none; when not
                ' captured, the existing Total is split.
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
                ' The ceiling is GetSalarioMinimo_ × 15 with no annual accumulation subtracted, so
                ' each call gets the full ceiling; e.g. 3000 against 5000 gives EX31 3000 and PGR3
                ' += 2000. EXEN is not updated here.
                Dim mExento As Double = (GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15) '---INESTABLE
                If .Item("31").Total > mExento Then
                    .Item("EX31").Total = mExento
                    .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = mExento
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " + ex.Message)
        End Try
    End Function
#End Region

#Region "31A COMPENSACION PTU"
    ''' <summary>
    ''' When captured, a nonzero Cap3 is a fixed amount; otherwise Total = Cap1 × Cap2, e.g. 10 ×
    ''' 250 = 2500. The whole amount is taxable and added to PGR2.
    ''' </summary>
    Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31A").Capturado Then
                    If .Item("31A").Cap3 <> 0 Then
                        .Item("31A").Total = .Item("31A").Cap3
                    Else
                        .Item("31A").Total = .Item("31A").Cap1 * .Item("31A").Cap2
                    End If
                End If
                .Item("PGR2").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With


        Catch ex As System.Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " + ex.Message)
        End Try
    End Function

#End Region
#Region "31A GRATIFICACION ESPECIAL"

    ''' <summary>
    ''' Writes the same key 31A as p_31A_COMPENSACION_PTU_ but takes only Cap1 and adds to PGR1
    ''' instead of PGR2. Which of the two a formula calls decides the receiving accumulator, and
    ''' calling both overwrites Total and counts it twice.
    ''' </summary>
    Function p_31A_GRATIFICACION_ESPECIAL(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("31A").Capturado Then
                    .Item("31A").Total = .Item("31A").Cap1
                End If
                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With

        Catch ex As System.Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL : " + ex.Message)
        End Try
    End Function

#End Region


#Region "32B GRATIFICACION RETIRO"
    ''' <summary>
    ''' When captured, Total comes from Cap1, else Cap2, else 0; uncaptured keeps its existing
    ''' Total. The whole amount is taxable and added to PGR2.
    ''' </summary>
    Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
        Catch ex As System.Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " + ex.Message)
        End Try
    End Function
#End Region


End Class
