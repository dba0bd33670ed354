' Computes payroll perception concepts 26 through 43 for one worker in one period, working on the
' concept records held in mCONCEPTOS. Each method sets a concept's Total, either from captured
' values (Cap1, Cap2, Cap3) or from a formula built on the worker's daily salary, the period's
' days and day-count concepts such as DVIG, DVAC or DPEND. It then splits that Total into Exento
' and Gravado. Several methods add their taxable part to the shared running totals PGR1, PGR2,
' PGR3 or PSGR with +=, so calling a method twice in one calculation adds its amount twice. Exempt
' limits come from gPARAMS02 (UMA_Diario or SalarioMinimoDf) and, for some concepts, from prior
' accumulations in mANUALES. Any exception is shown in a message box, and the concept is left as
' far as it had been updated.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.FUNC_COMUNES
Imports LORVAVEX.ESPIRIT.MOD_LICENCIAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_VARIABLES

''' <summary>
''' Funciones del Calculo de Nómina
''' </summary>
Partial Public Class CLS_SOLTANEX
    Implements I_FORMULARIO


#Region "REMBOLSO"
    ''' <summary>
    ''' Indemnización por Responbilidad Patronal
    ''' </summary>
    Function p_26_RembolsoResponsabilidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Only a captured concept takes its Total from Cap1. Otherwise Total keeps
                ' whatever value it already held.
                If .Item("26").Capturado Then
                    .Item("26").Total = .Item("26").Cap1
                End If
                ' The whole amount is exempt, so Gravado is zero and nothing is added to any PGR
                ' total.
                .Item("26").Exento = .Item("26").Total
                .Item("26").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_26_RembolsoResponsabilidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' AYUDA RENTA
    ''' </summary>
    Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Unlike concept 26, Total is cleared first, so an uncaptured concept 27 always
                ' ends at zero instead of keeping an earlier value.
                .Item("27").Total = 0
                If .Item("27").Capturado Then
                    .Item("27").Total = .Item("27").Cap1
                End If
                .Item("27").Exento = .Item("27").Total
                .Item("27").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' INTERESES
    ''' </summary>
    Function p_28_INTERESES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The first nonzero capture wins, in the order Cap1, Cap2, Cap3. For example,
                ' Cap1=0, Cap2=150, Cap3=90 gives Total 150. If all three are zero, Total keeps
                ' its previous value, because no Capturado check or reset is done.
                If .Item("28").Cap1 <> 0 Then
                    .Item("28").Total = .Item("28").Cap1
                ElseIf .Item("28").Cap2 <> 0 Then
                    .Item("28").Total = .Item("28").Cap2
                ElseIf .Item("28").Cap3 <> 0 Then
                    .Item("28").Total = .Item("28").Cap3
                End If
                ' Both parts are set to zero, so this amount counts as neither exempt nor taxable
                ' here and feeds no PGR total.
                .Item("28").Exento = 0
                .Item("28").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_28_INTERESES_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "REMBOLSO TRABAJADOR"
    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 without checking Capturado, and treats the
    ''' whole amount as taxable in PGR1.
    ''' </summary>
    Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If
                ' Exento is zero, so the full Total added to PGR1 here equals the Gravado set just
                ' below.
                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same split as concept 29, but only Cap1 is read, and only when the concept is captured.
    ''' </summary>
    Function p_29A_DIF_DE_SALARIO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("29A").Capturado Then
                    .Item("29A").Total = .Item("29A").Cap1
                End If
                ' The full amount goes into PGR1, because the exempt part is fixed at zero.
                .Item("PGR1").Total += .Item("29A").Total
                .Item("29A").Exento = 0
                .Item("29A").Gravado = .Item("29A").Total - .Item("29A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29A_DIF_DE_SALARIO : " & ex.Message)
        End Try
    End Function


#End Region

#Region "AGUINALDO"
    ''' <summary>
    ''' Aguinaldo Trabajador ESP/CP
    ''' </summary>
    Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        ' Holds the exempt room left for the year: 30 days of UMA or of the minimum wage, less
        ' what EX30 has already accumulated this year.
        Dim exAguinaldo As Double

        Try
            With mCONCEPTOS
                ' When captured, Cap2 is read as a ready amount and Cap1 as a number of days. When
                ' not captured, Cap1 is always read as days. For example, Cap1=15 with
                ' SueldoDiario 400 gives Total 6000.
                If .Item("30").Capturado Then
                    If .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    ElseIf .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ' A zero Cap1 and the final Else both leave a captured aguinaldo at zero.
                    ElseIf .Item("30").Cap1 = 0 Then
                        .Item("30").Total = 0
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If
                'Ahora se aplica el limite exento y respecto a otras prestaciones
                exAguinaldo = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                ' The limit and the annual accumulation are compared through their string forms.
                ' When the texts match, no room is left; otherwise the accumulation is subtracted,
                ' which can go negative.
                If CStr(exAguinaldo) = CStr(mANUALES("EX30").AcumuladoAnual) Then
                    exAguinaldo = 0
                Else
                    exAguinaldo = exAguinaldo - mANUALES("EX30").AcumuladoAnual
                End If
                ' A negative room means earlier payments already used the full limit, so it is
                ' floored at zero and the whole aguinaldo becomes taxable.
                exAguinaldo = IIf(exAguinaldo <= 0, 0, exAguinaldo)
                ' Example: UMA_Diario 100 gives a limit of 3000. With 1200 already accumulated,
                ' the room is 1800. A Total of 5000 then gives EX30 and Exento 1800, Gravado 3200,
                ' and 3200 added to PGR2.
                If .Item("30").Total > exAguinaldo Then
                    .Item("EX30").Total = exAguinaldo
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = exAguinaldo
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    ' When the Total fits within the room it is fully exempt, EX30 mirrors it, and
                    ' PGR2 receives zero.
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PTU"
    Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A captured PTU takes the first nonzero of Cap1 to Cap3, or zero. An uncaptured
                ' one keeps its existing Total.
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
                Dim exPTU As Double
                ' The exemption is 15 days of UMA or of the minimum wage, and unlike aguinaldo it
                ' is not reduced by earlier annual exempt amounts. Example: UMA 100 gives 1500, so
                ' a Total of 4000 yields Exento 1500 and Gravado 2500, which goes into PGR3.
                exPTU = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                If .Item("31").Total > exPTU Then
                    .Item("EX31").Total = exPTU
                    .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = exPTU
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
    Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Cap3 is a direct amount. Otherwise the Total is Cap1 times Cap2; for example,
                ' Cap1=10 and Cap2=250 give 2500.
                If .Item("31A").Capturado Then
                    If .Item("31A").Cap3 <> 0 Then
                        .Item("31A").Total = .Item("31A").Cap3
                    Else
                        .Item("31A").Total = .Item("31A").Cap1 * .Item("31A").Cap2
                    End If
                End If
                ' The compensation is fully taxable and is added to PGR2.
                .Item("PGR2").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Gratificacion especial
    ''' 04 Julio 2016
    ''' </summary>
    Function p_31A_GRATIFICACION_ESPECIAL(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Also writes concept 31A, like the compensation method, but reads only Cap1 and adds to
        ' PGR1 instead of PGR2. Which of the two runs therefore decides which running total
        ' receives 31A.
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
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL : " & ex.Message)
        End Try
    End Function
#End Region

#Region "GRATIFICACION POR RETIRO"
    Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only Cap1 and Cap2 are consulted, and Cap3 is ignored. A captured concept with
                ' both at zero ends at zero.
                If mCONCEPTOS.Item("32B").Capturado Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If
                ' The retirement gratification is fully taxable and is added to PGR2.
                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PROPINAS"
    Function p_35_PROPINAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' An uncaptured tip concept keeps its previous Total; a captured one takes Cap1.
                If mCONCEPTOS.Item("35").Capturado Then
                    mCONCEPTOS.Item("35").Total = mCONCEPTOS.Item("35").Cap1
                End If
                ' Tips are fully taxable and are added to PGR1.
                .Item("PGR1").Total += .Item("35").Total
                mCONCEPTOS.Item("35").Exento = 0
                mCONCEPTOS.Item("35").Gravado = mCONCEPTOS.Item("35").Total - mCONCEPTOS.Item("35").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_35_PROPINAS_ : " & ex.Message)
        End Try
    End Function
#End Region


#Region "40 PREMIO DE PUNTUALIDAD"
    Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim Salario, factor, dpend, dias, imss As Double
        Try
            Salario = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            With mCONCEPTOS.Item("40")
                ' The period's day count is the ceiling for the attended days summed below.
                dias = mPERIODO.Dias
                'Primer paso.- Determinar el factor para el calculo del premio
                '   Se debe determinar si el trabajador es categoria "C" (Confianza) o "S" (sindicalizado) 
                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    ' Only category "C" uses PremioPuntualidadCp; any other value, after trimming,
                    ' uses PremioPuntualidadSp.
                    factor = gPARAMS02.PremioPuntualidadCp
                Else
                    factor = gPARAMS02.PremioPuntualidadSp
                End If
                ' A captured premium takes the first nonzero capture and skips the formula and the
                ' absence check below.
                If .Capturado Then
                    'Si existe captuara la tomo  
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
                    'Se calculan los dias laborados 
                    'Ahora se determina el calculo del monto
                    imss = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DIASZ").Total + mCONCEPTOS.Item("SEPD").Total
                    ' The attended days (DVIG, DVAC, DIASC, DIASZ, SEPD) are capped at the
                    ' period's days. DPEND is then added, which can raise or lower the count, and
                    ' the result is floored at zero. Example: a 15-day period with 16 summed days
                    ' caps to 15, and DPEND of -2 gives 13.
                    imss = IIf(imss > dias, dias, imss)
                    dpend = mCONCEPTOS.Item("DPEND").Total
                    dias = imss + dpend
                    dias = IIf(dias < 0, 0, dias)
                    ' The computed day count is written back into Cap3 of the concept.
                    .Cap3 = dias
                    'Ahora se obtiene el monto 
                    imss = (mTRABAJADOR.SueldoDiario * dias)
                    ' The premium is SueldoDiario times days times factor. Example: 300 × 13 × 0.1
                    ' = 390.
                    .Total = (imss * factor)
                    'Para el facto de faltas y suspenciones FALTAS Y SUSPENCIONES
                    If (mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASS").Total) > 0 Then
                        ' Any day of DIASF or DIASS cancels the whole premium, whatever the day
                        ' count.
                        .Total = 0
                    End If
                End If
                ' The premium is fully taxable, but this method adds it to no PGR total.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function
#End Region
#Region "DESPENSA"
    ''' <summary>
    ''' 08 Agosto 2013
    ''' FORMULA ULTIMA PARA DESPENSA
    ''' </summary>
    Function p_40A_DESPENSA_C_MONTO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' An uncaptured concept keeps its earlier Total; a captured one takes Cap1.
                If .Item("40A").Capturado Then
                    .Item("40A").Total = .Item("40A").Cap1
                End If
                ' The pantry amount is fully taxable and is added to PGR1.
                .Item("PGR1").Total += .Item("40A").Total
                .Item("40A").Exento = 0
                .Item("40A").Gravado = .Item("40A").Total - .Item("40A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40A_DESPENSA_C_MONTO : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PREMIO DE ASISTENCIA"
    Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim Salario, factor, monto, dpend, dias, imss As Double

        Try

            ' Unlike the punctuality premium, this base (UMA or minimum wage) is what multiplies
            ' the days, not the worker's own daily salary.
            Salario = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            With mCONCEPTOS.Item("41")
                dias = mPERIODO.Dias
                If .Capturado Then
                    'Si existe captuara la tomo  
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
                    'Se calculan los dias laborados 
                    'Ahora se determina el calculo del monto
                    imss = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DIASZ").Total + mCONCEPTOS.Item("SEPD").Total
                    ' Uses the same day rule as concept 40: attended days are capped at the
                    ' period's days, DPEND is added, and the result is floored at zero.
                    imss = IIf(imss > dias, dias, imss)
                    dpend = mCONCEPTOS.Item("DPEND").Total
                    dias = imss + dpend
                    dias = IIf(dias < 0, 0, dias)


                    ' Example: a base of 100 with 13 days gives 1300, before the category factor
                    ' is applied.
                    monto = (Salario * dias)
                    .Cap3 = dias

                    'Se debe determinar si el trabajador es categoria "C" (Confianza) o "S" (sindicalizado) 
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then

                        ' Category "C" takes PremioAsistenciaCp; every other category takes
                        ' PremioAsistenciaSp.
                        .Total = monto * gPARAMS02.PremioAsistenciaCp
                    Else
                        .Total = monto * gPARAMS02.PremioAsistenciaSp
                    End If



                End If
                ' The premium is fully taxable and is added to no PGR total here.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function
#End Region

#Region "FONDO DE AHORRO"
    Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                              ByVal MOD_CALCULO As String)

        Dim salario, monto, montoMax, limiteExe As Double
        Dim dias, imssdias, imssdias2, imssdias3, fondo As Double


        Try

            With mPERIODO
                dias = .Dias
            End With

            ' This base (UMA or minimum wage, chosen by AplicaUma) sets the per-payment cap
            ' montoMax.
            salario = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim exenta As Double
            ' This separate base, chosen by the Exento_UMA flag, sets the exempt limit.
            exenta = IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            'Maximo deducible anual 
            ' factor 0.13 del anual del salario
            ' Maximo deducible mensual, como se paga quincenalmente se divide entre 2
            montoMax = salario * 30.4166 * 10 * 0.13
            ' The cap is halved for a biweekly payment. Example: a base of 100 gives 100 × 30.4166
            ' × 10 × 0.13 = 3954.158, and half of that is 1977.079.
            montoMax = montoMax / 2
            ' The exempt limit uses 30 days and is not halved. Example: 100 × 30 × 10 × 0.13 =
            ' 3900, less the monthly accumulation of EX42, floored at zero.
            limiteExe = (exenta * 30) * 10 * 0.13
            limiteExe = limiteExe - mANUALES("EX42").AcumuladoMensual
            limiteExe = IIf(limiteExe <= 0, 0, limiteExe)

            ' A captured fund takes Cap1 as its amount; a zero Cap1 gives zero. This amount is
            ' never capped by montoMax, only split against limiteExe.
            If mCONCEPTOS.Item("42").Capturado Then
                If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                    mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                    monto = mCONCEPTOS.Item("42").Total
                Else
                    monto = 0
                    mCONCEPTOS.Item("42").Total = monto
                End If
                ' In mode "F", a concept not flagged IsFiniquito has all its captures and Total
                ' cleared and Capturado reset, so a later run takes the formula path.
                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                    monto = 0
                    mCONCEPTOS.Item("42").Cap1 = monto
                    mCONCEPTOS.Item("42").Cap2 = monto
                    mCONCEPTOS.Item("42").Cap3 = monto
                    mCONCEPTOS.Item("42").Total = monto
                    mCONCEPTOS.Item("42").Capturado = False
                End If
                ' The exempt part is the smaller of the amount and the remaining limit; the rest
                ' becomes taxable through EX42 below.
                If monto > limiteExe Then
                    mCONCEPTOS.Item("42").Exento = limiteExe
                Else
                    mCONCEPTOS.Item("42").Exento = monto
                End If
            Else
                imssdias2 = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DFXV").Total

                ' The day base is DNOM plus DVAC, DIASC, DPEND, DDESC and SEPD, minus DAUS,
                ' floored at zero. Example: DNOM 15 and DAUS 2, with the others at zero, gives 13.
                imssdias = mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DDESC").Total + mCONCEPTOS.Item("SEPD").Total
                imssdias3 = mCONCEPTOS.Item("DAUS").Total
                imssdias2 = mCONCEPTOS.Item("DNOM").Total + imssdias - imssdias3
                If imssdias2 <= 0 Then imssdias2 = 0
                ' Only the first character of the trimmed TipoTrabajador decides the rate: "S"
                ' takes FondoAhorroSp, and anything else takes FondoAhorroCp.
                fondo = IIf(Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S", gPARAMS02.FondoAhorroSp, gPARAMS02.FondoAhorroCp)
                ' The contribution is (daily salary × days + concept 14 Total) × rate. Example:
                ' (300 × 13 + 0) × 0.13 = 507.
                monto = ((mTRABAJADOR.SueldoDiario * imssdias2) + mCONCEPTOS.Item("14").Total) * fondo
                ' On this path Cap1 holds the day count, whereas on the captured path Cap1 holds
                ' an amount.
                mCONCEPTOS.Item("42").Cap1 = imssdias2
                mCONCEPTOS.Item("42").Total = monto

                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                    monto = 0
                    mCONCEPTOS.Item("42").Cap1 = monto
                    mCONCEPTOS.Item("42").Cap2 = monto
                    mCONCEPTOS.Item("42").Cap3 = monto
                    mCONCEPTOS.Item("42").Total = monto
                    mCONCEPTOS.Item("42").Capturado = False
                End If

                ' Only the formula path is capped at montoMax, and this happens before the exempt
                ' split. The Total stored just above is uncapped until it is overwritten at the
                ' end.
                If monto > montoMax Then monto = montoMax
                If monto > limiteExe Then
                    mCONCEPTOS.Item("42").Exento = limiteExe
                Else
                    mCONCEPTOS.Item("42").Exento = monto
                End If

            End If
            ' Overwrites the Total from either branch with the final monto: the capped value, or
            ' zero in mode "F".
            mCONCEPTOS.Item("42").Total = monto
            mCONCEPTOS.Item("EX42").Total = mCONCEPTOS.Item("42").Exento
            ' The taxable part of the fund goes into PSGR, not into a PGR total.
            mCONCEPTOS.Item("PSGR").Total += mCONCEPTOS.Item("42").Total - mCONCEPTOS.Item("EX42").Total
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "INTERESES DEL FONDO DE AHORRO"
    Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            ' An uncaptured interest concept keeps its prior Total; a captured one takes the first
            ' nonzero capture, or zero.
            With mCONCEPTOS.Item("42A")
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
                End If
                ' Both parts are zeroed, as with concept 28, so nothing feeds a running total.
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function
#End Region

#Region "VALES DE GASOLINA"
    Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' There is no Capturado check. The first nonzero of Cap1, Cap2 and Cap3 is used,
                ' and when all are zero the earlier Total stays.
                If .Item("43").Cap1 <> 0 Then
                    .Item("43").Total = .Item("43").Cap1
                ElseIf .Item("43").Cap2 <> 0 Then
                    .Item("43").Total = .Item("43").Cap2
                ElseIf .Item("43").Cap3 <> 0 Then
                    .Item("43").Total = .Item("43").Cap3
                End If
                ' Gasoline vouchers are fully taxable and are added to PGR1.
                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_ : " & ex.Message)
        End Try
    End Function
#End Region


End Class
