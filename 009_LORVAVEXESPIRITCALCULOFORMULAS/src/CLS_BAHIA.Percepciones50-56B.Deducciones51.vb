#Region "IMPORTACIONES"
Imports System.Data.SqlClient
Imports CAPA_NEGOCIO

Imports System.Math
Imports CAPA_DATOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL


#End Region

Partial Public Class CLS_BAHIA
    Implements I_FORMULARIO

#Region "PERCEPCIONES"

    'AJUSTE DE  SUELDOS NETOS
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Takes the first non-zero captured amount in the order Cap1, Cap2, Cap3 as the total of
        ' concept 50; when all three are zero the total keeps whatever value it already had.
        ' Example: Cap1 0 and Cap2 1500 give a Total of 1500.
        Try
            With mCONCEPTOS
                'calculos
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If
                ' Exento is forced to zero, so the whole total is taxable and Gravado equals
                ' Total, 1500 in the example above.
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            ' Any exception is only shown in a message box; the caller is not told, and concepts
            ' written before the failure keep their values.
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Applies the same capture precedence as concept 50 to concept 56B; the worker, period,
    ''' annual, balance and overtime arguments are accepted but not read here.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                'calculos
                If .Item("56B").Cap1 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap3
                End If
                ' As with 50, concept 56B is treated as fully taxable: Exento 0 and Gravado equal
                ' to Total.
                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds 51B from the taxable part of concept 31 and the full total of 31A when their
    ''' Reglamento is 86: it measures how much the ISPT grows when a monthly share of the amount is
    ''' added to a 30-day salary, and applies that marginal rate to the whole amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                Dim mDiasCalendario As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                Dim imp1m1h As CLS_IMPUESTOS = New CLS_IMPUESTOS
                Dim imp1m2 As CLS_IMPUESTOS = New CLS_IMPUESTOS
                Dim imp1m3 As CLS_IMPUESTOS = New CLS_IMPUESTOS
                Dim mSDMacumulado As Double
                Dim mSDMconGravado As Double
                Dim mDiasdelMes As Double
                Dim mgravadoParaCalculo As Double
                Dim mExcentoDeImpuesto As Double
                Dim msdmImpuestodiferencia As Double
                Dim msdmImpuestoporcada1 As Double
                Dim mImpuestoconreglamento As Double

                ' The reference monthly base is always 30 days of SueldoDiario, whatever the real
                ' length of the period; SueldoDiario 300 gives 9000.
                mSDMacumulado = mTRABAJADOR.SueldoDiario * 30

                mImpuestoconreglamento = 0
                ' imp1m1h keeps the ISPT of the base alone; both sections below subtract it, so it
                ' has to be computed first and is never recalculated.
                imp1m1h.CalculoReglamento113SinSubsEmp_(mSDMacumulado) 'ISPT DE REGLAMENTO SIN SUBSIDIO EMPLEO
                If .Item("31").Reglamento = 86 Then
                    'AGUINALDO
                    mgravadoParaCalculo = .Item("31").Total - .Item("EX31").Total
                    ' Turns the amount into a monthly share: 36500 / 365 * 30.4 = 3040, which is
                    ' added to the base to give 12040.
                    mDiasdelMes = mgravadoParaCalculo / 365 * 30.4
                    mSDMconGravado = mSDMacumulado + mDiasdelMes

                    imp1m2.CalculoReglamento113SinSubsEmp_(mSDMconGravado)
                    ' The difference isolates the tax caused only by the added share.
                    msdmImpuestodiferencia = imp1m2.ISPT - imp1m1h.ISPT

                    ' Dividing that difference by the share gives a rate per unit; a difference of
                    ' 608 over 3040 gives 0.2, so 36500 * 0.2 = 7300 is added. A zero share would
                    ' mean dividing by zero, so nothing is added in that case.
                    If mDiasdelMes <> 0 Then
                        msdmImpuestoporcada1 = msdmImpuestodiferencia / mDiasdelMes
                        mImpuestoconreglamento = mImpuestoconreglamento + (mgravadoParaCalculo * msdmImpuestoporcada1)
                    Else
                        mImpuestoconreglamento = mImpuestoconreglamento + 0
                    End If
                Else
                    mImpuestoconreglamento = mImpuestoconreglamento + 0
                End If
                'PTU
                If .Item("31A").Reglamento = 86 Then
                    ' Unlike 31, the whole total of 31A is used; no exempt concept is subtracted.
                    mgravadoParaCalculo = .Item("31A").Total
                    mDiasdelMes = mgravadoParaCalculo / 365 * 30.4
                    mSDMconGravado = mSDMacumulado + mDiasdelMes

                    ' imp1m2 is reused; its ISPT from the 31 section has already been read before
                    ' this call replaces it.
                    imp1m2.CalculoReglamento113SinSubsEmp_(mSDMconGravado)
                    msdmImpuestodiferencia = imp1m2.ISPT - imp1m1h.ISPT

                    If mDiasdelMes <> 0 Then
                        msdmImpuestoporcada1 = msdmImpuestodiferencia / mDiasdelMes
                        mImpuestoconreglamento = mImpuestoconreglamento + (mgravadoParaCalculo * msdmImpuestoporcada1)
                    Else
                        mImpuestoconreglamento = mImpuestoconreglamento + 0
                    End If
                Else
                    mImpuestoconreglamento = mImpuestoconreglamento + 0
                End If

                ' Both sections add into one amount, so 51B holds the 31 part plus the 31A part,
                ' or zero when neither Reglamento is 86.
                .Item("51B").Total = mImpuestoconreglamento

            End With

        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_: " & ex.Message)
        End Try
    End Function

#End Region

#Region "DEDUCCIONES"

    ''' <summary>
    ''' Computes the tax from tables chosen by the period rather than from a month projection:
    ''' PGR1's total and the trimmed Tabla_Ispt name go to CLS_IMPUESTOS, which gives IMP1 and CRED,
    ''' and their difference is split into 51 or 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                Dim mSDN As Double = .Item("PGR1").Total
                Dim mIMP As Double = 0
                Dim mSUBS As Double = 0
                Dim mISPT_SUBS As Double = 0

                ' With a zero or negative PGR1 no table lookup happens, and IMP1 and CRED both end
                ' up zero.
                If mSDN > 0 Then
                    mIMP = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, mSDN)
                    mSUBS = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, mSDN)
                End If

                .Item("IMP1").Total = mIMP
                .Item("CRED").Total = mSUBS
                ' The difference is read back from the concepts rather than from mIMP and mSUBS,
                ' so it reflects exactly what was stored.
                mISPT_SUBS = .Item("IMP1").Total - .Item("CRED").Total

                ' A positive difference is withheld in 51 and a negative one is carried in 51A;
                ' when the difference is exactly zero neither branch runs and 51 and 51A keep
                ' their previous totals.
                If mISPT_SUBS > 0 Then
                    .Item("51").Total = mISPT_SUBS
                    .Item("51A").Total = 0
                ElseIf mISPT_SUBS < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = mISPT_SUBS
                End If

                'Cuando se captura el ISPT (Concepto 51) directamente
                If .Item("51").Capturado Then
                    ' A captured 51 clears 51A and then takes its first non-zero capture; if all
                    ' three captures are zero it keeps the computed value.
                    .Item("51A").Total = 0
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                End If

                'Cuando se captura el ISPT Negativo (Concepto 51A) directamente
                If .Item("51A").Capturado Then
                    ' This block runs after the 51 block, so when both concepts are flagged as
                    ' captured the 51A capture wins and 51 ends at zero.
                    .Item("51").Total = 0
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                End If

            End With


        Catch ex As Exception
            ' The worker's Clave is included so the message shows which worker failed.
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes tax on a monthly base. At month end the base is the real month-to-date PGR1;
    ''' otherwise it is projected to DiasProyecta days from the daily average. Table rows 113 and
    ''' 115 for that base give the tax and the credit, which are reduced to this period's share
    ''' before the 51/51A split.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                'Variables
                Dim mDiasProyecta As Double = gPARAMS02.DiasProyecta
                Dim mDVIG As Double
                Dim mDPEND As Double
                Dim mDVAC As Double
                Dim mSEPD As Double
                Dim mDIASC As Double
                Dim mDiasActuales As Double
                Dim mDiasAnterior As Double
                Dim mDiasTotales As Double
                Dim mACU As Double
                Dim mSDM As Double
                Dim mLI As Double
                Dim mCF As Double
                Dim mPORC As Double
                Dim mIMP As Double
                Dim mIMPant As Double
                Dim mDIF As Double
                Dim mSUBsem As Double
                Dim mSUBmen As Double
                Dim mIMPACTS101 As Double

                'Paqueteria
                mDVIG = mCONCEPTOS.Item("DVIG").Total
                ' mDiasActuales counts this period's days from five day concepts, while
                ' mDiasAnterior adds only DVIG, DPEND and DVAC accumulated this month, so DIASC
                ' and SEPD from earlier periods are not counted.
                mDPEND = mCONCEPTOS.Item("DPEND").Total
                mDVAC = mCONCEPTOS.Item("DVAC").Total
                mDIASC = mCONCEPTOS.Item("DIASC").Total
                mSEPD = mCONCEPTOS.Item("SEPD").Total
                mDiasActuales = mDVIG + mDPEND + mDVAC + mDIASC + mSEPD


                mDiasAnterior = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                ' mDiasTotales is the divisor of the daily average below and the multiplier in the
                ' month-end 51A adjustment.
                mDiasTotales = mDiasActuales + (mDiasAnterior)


                'calculos
                If mCONCEPTOS.Item("PGR1").Total > 0 Then
                    ' IIf evaluates both arguments, so the division by mDiasTotales runs even when
                    ' mDiasActuales is zero; with Double values this gives Infinity or NaN rather
                    ' than an error, and IIf then returns 0.
                    If mPERIODO.IsMesFin Then
                        ' At month end no projection is needed: the base is everything paid in the
                        ' month, accumulated plus current.
                        mSDM = IIf(mDiasActuales > 0, mANUALES.Item("PGR1").AcumuladoMensual + mCONCEPTOS.Item("PGR1").Total, 0)
                    Else
                        ' Projects the month from the average per day. The average covers this
                        ' period's days plus the ones accumulated in the month. Example: 3000 over 7
                        ' days with DiasProyecta 30.4 gives 13028.57.
                        mSDM = IIf(mDiasActuales > 0, (((mANUALES.Item("PGR1").AcumuladoMensual + mCONCEPTOS.Item("PGR1").Total) / mDiasTotales) * mDiasProyecta), 0)
                    End If


                    'Se sobrepone el ISPT sobre el sueldo mensual
                    If .Item("PGR1").Cap1 <> 0 Then
                        ' A captured PGR1 replaces both the concept total and the base, so the
                        ' capture is taken as the full monthly amount and is not projected.
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        mSDM = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        mSDM = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        mSDM = .Item("PGR1").Total
                    End If

                    ' Only the 113 row (tax) and the 115 row (credit) are used in this method; the
                    ' 114 row is looked up but not read.
                    Dim mTI As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mSDM)
                    Dim mTC As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mSDM)
                    Dim mTS As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mSDM)


                    mLI = mTI.LimiteInferior
                    mCF = mTI.CuotaFija
                    mPORC = mTI.Excedente / 100
                    ' Tax on the base from the row: (base - LimiteInferior) * Excedente% +
                    ' CuotaFija. With a base of 13028.57, LimiteInferior 10000, Excedente 20 and
                    ' CuotaFija 800 this gives 1405.71.
                    mIMP = (mSDM - mLI) * mPORC + mCF


                    ' At month end this period pays the month tax minus the IMP1 already charged;
                    ' otherwise it pays the daily share times its days, for example 1405.71 / 30.4
                    ' * 7 = 323.68.
                    If mPERIODO.IsMesFin Then
                        mIMP = mIMP - (mANUALES.Item("IMP1").AcumuladoMensual)
                    Else
                        mIMP = (mIMP / mDiasProyecta) * mDiasActuales
                    End If

                    ' The computed value is stored first, so a captured IMP1 only replaces it when
                    ' one of Cap1 to Cap3 is non-zero.
                    .Item("IMP1").Total = mIMP

                    'Cuando se captura el impuesto que pago directamente de manera manual
                    If .Item("IMP1").Capturado Then
                        If .Item("IMP1").Cap1 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        ElseIf .Item("IMP1").Cap2 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap2
                        ElseIf .Item("IMP1").Cap3 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap3
                        End If
                    End If

                    'Si aplica el subcidio al empleo
                    .Item("SUBS").Total = 0

                    ' The credit follows the same month-end or proportional rule as the tax, using
                    ' the CuotaFija of the 115 row; SUBS was zeroed just above, so the difference
                    ' below is simply IMP1 minus CRED.
                    mCF = mTS.CuotaFija

                    If mPERIODO.IsMesFin Then
                        mCF = mCF - mANUALES.Item("CRED").AcumuladoMensual
                    Else
                        mCF = (mCF / mDiasProyecta) * mDiasActuales
                    End If
                    .Item("CRED").Total = mCF

                    ' Unlike IMP1, a non-zero CRED capture applies even when the concept is not
                    ' flagged Capturado.
                    If .Item("CRED").Cap1 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    ElseIf .Item("CRED").Cap2 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap2
                    ElseIf .Item("CRED").Cap3 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap3
                    End If


                Else
                    ' When PGR1 is not positive there is no tax, subsidy or credit for the period.
                    .Item("IMP1").Total = 0
                    .Item("SUBS").Total = 0
                    .Item("CRED").Total = 0
                End If 'mCONCEPTOS.Item("PGR1").Total > 0

                mDIF = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)

                ' Same split as elsewhere: positive goes to 51, negative to 51A, and zero leaves
                ' both as they were.
                If mDIF > 0 Then
                    .Item("51").Total = mDIF
                    .Item("51A").Total = 0
                ElseIf mDIF < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = mDIF
                End If

                ' A negative IMP1 can occur at month end when more was charged earlier than the
                ' month's tax. It is moved as a positive amount to concept 800 and clears 51 and
                ' 51A; IMP1 -50 puts 50 in 800.
                If .Item("IMP1").Total < 0 Then
                    .Item("800").Total = (.Item("IMP1").Total * -1)
                    .Item("51").Total = 0
                    .Item("51A").Total = 0
                End If

                ' At month end a negative 51A is scaled by mDiasTotales / DiasProyecta; -100 with
                ' 28 days and 30.4 gives -92.11.
                If mPERIODO.IsMesFin And .Item("51A").Total < 0 Then
                    .Item("51A").Total = (.Item("51A").Total / mDiasProyecta * mDiasTotales)
                End If

                'Cuando se captura el ISPT (Concepto 51) directamente
                If .Item("51").Capturado Then
                    ' Manual captures are applied last so they override everything computed above;
                    ' if both 51 and 51A are captured, the 51A block runs second and leaves 51 at
                    ' zero.
                    .Item("51A").Total = 0
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                End If

                'Cuando se captura el ISPT Negativo (Concepto 51A) directamente
                If .Item("51A").Capturado Then
                    .Item("51").Total = 0
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects the month by assuming that each remaining period pays the same PGR1 as this one. It
    ''' computes the month tax and credit on that base, subtracts what has already been charged this
    ''' month, and spreads the rest evenly over the periods left.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                'Variables
                Dim mDiasMensual As Integer = (mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual) + 1

                Dim mACU As Double
                Dim mSDM As Double
                Dim mLI As Double
                Dim mCF As Double
                Dim mPORC As Double
                Dim mIMP As Double
                Dim mDIF As Double
                Dim mIMPACTS101 As Double
                Dim mcfSUBC As Double
                Dim mporcSUBC As Double
                Dim mCRED As Double
                Dim mCREDpagado As Double

                ' mDiasMensual counts the periods left in the month including this one:
                ' SecuenciasMes 4 and SecuenciaActual 2 give 3. It is forced to at least 1 so the
                ' divisions at the end never divide by zero.
                If mDiasMensual <= 0 Then
                    mDiasMensual = 1
                End If

                ' A captured PGR1 takes only Cap1, and that value is used directly as the monthly
                ' base without projection.
                If .Item("PGR1").Capturado Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    mSDM = .Item("PGR1").Total
                Else
                    ' PGR1 2000 with 3 periods left and 2000 already accumulated gives a base of
                    ' 2000 * 3 + 2000 = 8000.
                    mSDM = .Item("PGR1").Total * mDiasMensual + mANUALES.Item("PGR1").AcumuladoMensual
                End If

                ' This test runs after the capture above, so a captured Cap1 of zero also leads to
                ' all-zero tax concepts.
                If .Item("PGR1").Total > 0 Then

                    Dim mTI As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mSDM)
                    Dim mTC As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mSDM)
                    Dim mTS As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mSDM)

                    ' A captured IMP1 or CRED takes Cap1 as the month amount still owed; it is
                    ' still divided by the periods left below.
                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    Else
                        mLI = mTI.LimiteInferior
                        mCF = mTI.CuotaFija
                        mPORC = mTI.Excedente / 100
                        mIMP = (mSDM - mLI) * mPORC + mCF

                        ' Month tax minus the IMP1 already accumulated this month, which is what
                        ' the remaining periods must still cover.
                        .Item("IMP1").Total = mIMP - mANUALES.Item("IMP1").AcumuladoMensual
                    End If

                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else
                        mcfSUBC = mTS.CuotaFija
                        ' The credit follows the same rule, using the CuotaFija of the 115 row and
                        ' the accumulated CRED.
                        .Item("CRED").Total = mcfSUBC - mANUALES.Item("CRED").AcumuladoMensual
                    End If

                    ' A remaining tax of 900 with 3 periods left gives 300 now; the next period
                    ' recomputes from the new accumulation.
                    .Item("IMP1").Total = .Item("IMP1").Total / mDiasMensual
                    .Item("CRED").Total = .Item("CRED").Total / mDiasMensual
                Else
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                    .Item("SUBS").Total = 0
                End If

                ' SUBS is not part of this difference, unlike in d_51_ISPT_.
                mDIF = .Item("IMP1").Total - .Item("CRED").Total
                If mDIF > 0 Then
                    .Item("51").Total = mDIF
                    .Item("51A").Total = 0
                ElseIf mDIF < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = mDIF
                End If

                'Cuando se captura el ISPT (Concepto 51) directamente
                If .Item("51").Capturado Then
                    ' Here the capture is applied first and 51A is cleared afterwards, which gives
                    ' the same result as the other methods.
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                    .Item("51A").Total = 0
                End If

                'Cuando se captura el ISPT Negativo (Concepto 51A) directamente
                If .Item("51A").Capturado Then
                    ' When both concepts are captured this block runs last, so 51A keeps its
                    ' capture and 51 becomes zero.
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                    .Item("51").Total = 0
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Projects the month base from this period's PGR1, the month-to-date accumulation and
    ''' SueldoDiario times the days of the periods still to come. It then charges this period its
    ''' share of the month's tax and credit according to its own days; weekly and semi-monthly
    ''' periods differ in the day factor and in how that share is taken.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                'Variables
                Dim mDiasMensual As Double = (mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual) + 1
                Dim mDiasMensual2 As Double
                Dim mFactoraUsar As Integer
                Dim mDiasPeriodoP As Double
                Dim mDiasPeriodo As Double
                Dim mDiasActuales As Integer
                Dim mDiasTotales As Integer

                Dim mDias As Double
                Dim mACU As Double
                Dim mSDM As Double
                Dim mLI As Double
                Dim mCF As Double
                Dim mPORC As Double
                Dim mIMP As Double
                Dim mDIF As Double
                Dim mIMPACTS101 As Double
                Dim mcfSUBC As Double
                Dim mporcSUBC As Double
                Dim mCRED As Double
                Dim mCREDpagado As Double

                ' Periods left in the month including this one, kept at a minimum of 1.
                If mDiasMensual <= 0 Then
                    mDiasMensual = 1
                End If

                'calculos PAR DEL SUBSIDIO
                mFactoraUsar = IIf(mPERIODO.Categoria = "SEMANAL", 7, 15)
                ' mFactoraUsar is 7 for SEMANAL and 15 for any other category. mDiasPeriodoP is
                ' the days of the periods after this one, and is zero at month end. Example:
                ' SecuenciasMes 4, SecuenciaActual 2, weekly: mDiasMensual 3, mDiasPeriodo 21,
                ' mDiasPeriodoP 14, mDiasTotales 28.
                mDiasPeriodoP = IIf(mPERIODO.IsMesFin, 0, mDiasMensual * mFactoraUsar)
                If mDiasPeriodoP > 0 Then
                    mDiasPeriodoP = mDiasPeriodoP - mFactoraUsar
                End If
                ' mDiasPeriodo is the days from this period to month end and is the divisor of
                ' this period's share; it is zero at month end, but only the non-month-end
                ' branches divide by it.
                mDiasPeriodo = IIf(mPERIODO.IsMesFin, 0, mDiasMensual * mFactoraUsar)
                ' mDiasTotales is the nominal month length in days and the divisor of the
                ' month-end 51A adjustment.
                mDiasTotales = mPERIODO.SecuenciasMes * mFactoraUsar

                ' mDias counts this period's DVIG, SEPD and DVAC days. mDiasActuales adds the same
                ' concepts accumulated this month and is an Integer, so the sum is rounded to
                ' whole days.
                mDias = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DVAC").Total
                mDiasActuales = mDias + mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual

                If .Item("PGR1").Capturado Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    mSDM = .Item("PGR1").Total
                Else
                    ' PGR1 2100, an accumulated 2100, SueldoDiario 300 and 14 projected days give
                    ' a base of 2100 + 2100 + 4200 = 8400.
                    mSDM = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual + (mTRABAJADOR.SueldoDiario * mDiasPeriodoP)
                End If

                'Calculos para el secundario
                If .Item("PGR1").Total > 0 Then

                    ' The 113 row gives the tax and the 115 row the credit; the 114 row is not
                    ' read.
                    Dim mTI As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mSDM)
                    Dim mTC As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mSDM)
                    Dim mTS As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mSDM)

                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    Else
                        mLI = mTI.LimiteInferior
                        mCF = mTI.CuotaFija
                        mPORC = mTI.Excedente / 100
                        mIMP = (mSDM - mLI) * mPORC + mCF

                        ' The computed tax is only stored for SEMANAL and QUINCENAL periods; for
                        ' any other category IMP1 keeps its previous total.
                        If mPERIODO.Categoria = "SEMANAL" Then
                            If mPERIODO.IsMesFin Then
                                ' When the day counts add up to zero nothing is charged; at month
                                ' end the period otherwise pays the month tax minus the
                                ' accumulated IMP1.
                                If mDiasActuales + mDias = 0 Then
                                    .Item("IMP1").Total = 0
                                Else
                                    .Item("IMP1").Total = mIMP - mANUALES.Item("IMP1").AcumuladoMensual
                                End If
                            Else
                                If mDiasActuales + mDias = 0 Then
                                    .Item("IMP1").Total = 0
                                Else
                                    ' Weekly share: the tax still owed divided by the days to
                                    ' month end, times this period's days; 630 owed with 21 days
                                    ' left and 7 days worked gives 210.
                                    mIMP = (mIMP - mANUALES.Item("IMP1").AcumuladoMensual) / mDiasPeriodo * mDias
                                    .Item("IMP1").Total = mIMP
                                End If

                            End If

                        End If
                        If mPERIODO.Categoria = "QUINCENAL" Then
                            If mPERIODO.IsMesFin Then
                                If mDiasActuales + mDias = 0 Then
                                    .Item("IMP1").Total = 0
                                Else
                                    .Item("IMP1").Total = mIMP - mANUALES.Item("IMP1").AcumuladoMensual
                                End If
                            Else
                                If mDiasActuales + mDias = 0 Then
                                    .Item("IMP1").Total = 0
                                Else
                                    ' The semi-monthly share is taken from the full month tax
                                    ' without subtracting the accumulated IMP1, as the weekly
                                    ' branch does; a month tax of 1200 with 30 days left and 15
                                    ' worked gives 600.
                                    mIMP = mIMP / mDiasPeriodo * mDias
                                    .Item("IMP1").Total = mIMP
                                End If

                            End If

                        End If

                    End If

                    'Si aplica el subcidio al empleo

                    If .Item("CRED").Capturado Then
                        ' A captured CRED takes Cap1 as it is.
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else

                        mCF = mTS.CuotaFija
                        ' The credit mirrors the tax rules for each category: at month end the
                        ' balance against the accumulated CRED, a weekly share of the remaining
                        ' credit, or a semi-monthly share of the full credit.
                        If mCF > 0 Then
                            If mPERIODO.Categoria = "SEMANAL" Then
                                If mPERIODO.IsMesFin Then
                                    If mDiasActuales + mDias = 0 Then
                                        .Item("CRED").Total = 0
                                    Else
                                        .Item("CRED").Total = mCF - mANUALES.Item("CRED").AcumuladoMensual
                                    End If
                                Else
                                    If mDiasActuales + mDias = 0 Then
                                        .Item("CRED").Total = 0
                                    Else
                                        .Item("CRED").Total = ((mCF - mANUALES.Item("CRED").AcumuladoMensual) / mDiasPeriodo) * mDias
                                    End If

                                End If
                            End If
                            If mPERIODO.Categoria = "QUINCENAL" Then
                                If mPERIODO.IsMesFin Then
                                    If mDiasActuales + mDias = 0 Then
                                        .Item("CRED").Total = 0
                                    Else
                                        .Item("CRED").Total = mCF - mANUALES.Item("CRED").AcumuladoMensual
                                    End If
                                Else
                                    If mDiasActuales + mDias = 0 Then
                                        .Item("CRED").Total = 0
                                    Else
                                        .Item("CRED").Total = mCF / mDiasPeriodo * mDias
                                    End If

                                End If

                            End If
                        Else
                            ' When the 115 row gives no positive credit, any credit already given
                            ' this month is reversed as a negative CRED.
                            .Item("CRED").Total = 0
                            If mANUALES.Item("CRED").AcumuladoMensual > 0 Then
                                .Item("CRED").Total = mANUALES.Item("CRED").AcumuladoMensual * -1
                            End If
                        End If


                    End If

                Else
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                End If

                ' The difference and the split work as in the other methods; a zero difference
                ' leaves 51 and 51A unchanged.
                mDIF = .Item("IMP1").Total - .Item("CRED").Total

                If mDIF > 0 Then
                    .Item("51").Total = mDIF
                    .Item("51A").Total = 0
                ElseIf mDIF < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = mDIF
                End If

                ' Before month end no non-zero 51A is kept: 51 and 51A are cleared and CRED is set
                ' to IMP1, so the period's net is zero. The month-end period recomputes the credit
                ' against the accumulated CRED, so the remainder shows up there.
                If Not mPERIODO.IsMesFin And .Item("51A").Total <> 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = 0
                    .Item("CRED").Total = .Item("IMP1").Total
                End If

                If mPERIODO.IsMesFin And .Item("51A").Total < 0 Then
                    ' At month end a negative 51A is scaled by the accumulated DVIG and SEPD days
                    ' plus this period's days, over mDiasTotales; -120 with 14 accumulated days, 7
                    ' current days and 28 total gives -90.
                    .Item("51A").Total = (.Item("51A").Total / mDiasTotales * (mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mDias))
                End If
                'Cuando se captura el ISPT (Concepto 51) directamente
                If .Item("51").Capturado Then
                    ' Captures override last; if both 51 and 51A are captured, the 51A block runs
                    ' second and 51 ends at zero.
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                    .Item("51A").Total = 0
                End If

                'Cuando se captura el ISPT Negativo (Concepto 51A) directamente
                If .Item("51A").Capturado Then
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                    .Item("51").Total = 0
                End If

            End With
        Catch ex As Exception

            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes tax for the paid days without month accumulation. PGR1 is turned into a monthly
    ''' equivalent over 30.4166 days, the 113, 114 and 115 rows give tax, subsidy and credit on that
    ''' amount, and each result is scaled back to the paid days before the 51/51A split.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                'Variables
                Dim mDiasProyecta As Double = gPARAMS02.DiasProyecta
                Dim mDiasProyectar As Double
                Dim mLI As Double
                Dim mCF As Double
                Dim mPORC As Double
                Dim mIMP As Double
                Dim mIMPMM_TI As Double
                Dim mporcSUBE As Double
                Dim mSUBS As Double
                Dim mSUBN As Double
                Dim mcfSUBC As Double
                Dim mporcSUBC As Double
                Dim mCRED As Double
                Dim mSDMEXE As Double
                Dim mDIF As Double
                Dim mSDN As Double

                'Cuando es menos de 30 dias el pago o el calculo hay que tomar en cuenta los 30.4 dias
                mDiasProyectar = 30.4166
                ' Paid days are DNOM plus DPEND; mDiasProyectar is a fixed 30.4166 here rather
                ' than gPARAMS02.DiasProyecta.
                mSDN = .Item("DNOM").Total + .Item("DPEND").Total
                ' PGR1 1500 over 15 days gives 1500 / 15 * 30.4166 = 3041.66 as the monthly base.
                mSDMEXE = (.Item("PGR1").Total / mSDN) * mDiasProyectar 'Le ajustan dias a la nomina

                ' A non-zero capture replaces PGR1, and the base is recomputed from it.
                If .Item("PGR1").Cap1 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    mSDMEXE = (.Item("PGR1").Total / mSDN) * mDiasProyectar
                ElseIf .Item("PGR1").Cap2 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap2
                    mSDMEXE = (.Item("PGR1").Total / mSDN) * mDiasProyectar
                ElseIf .Item("PGR1").Cap3 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap3
                    mSDMEXE = (.Item("PGR1").Total / mSDN) * mDiasProyectar
                End If
                ' With zero days the divisions above give Infinity or NaN for a Double rather than
                ' an error, so the base is reset to zero before the lookups.
                If mSDN = 0 Then
                    mSDMEXE = 0
                End If

                Dim mTI As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mSDMEXE)
                Dim mTC As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mSDMEXE)
                Dim mTS As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mSDMEXE)

                mLI = mTI.LimiteInferior
                mCF = mTI.CuotaFija
                mPORC = mTI.Excedente / 100
                mIMP = (mSDMEXE - mLI) * mPORC + mCF

                ' The monthly tax from the 113 row is scaled to the paid days: a monthly 300 over
                ' 15 days gives 300 / 30.4166 * 15 = 147.95.
                .Item("IMP1").Total = (mIMP / mDiasProyectar) * mSDN 'Le ajustan dias a la nomina

                If .Item("IMP1").Capturado Then 'En caso de que se haya hecho una captura especial todos directamente en este concepto
                    If .Item("IMP1").Cap1 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    ElseIf .Item("IMP1").Cap2 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap2
                    ElseIf .Item("IMP1").Cap3 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap3
                    End If

                End If

                ' mLI and mCF now come from the 114 row, but mPORC still holds the 113 row's
                ' Excedente, so the subsidy is (base - 114 limit) * 113 rate * 114 rate + 114
                ' CuotaFija.
                mLI = mTC.LimiteInferior
                mCF = mTC.CuotaFija
                mporcSUBE = mTC.Excedente / 100

                ' gPARAMS02.FactorSubcidio scales the gross subsidy. SUBS is the scaled amount and
                ' SUBN is the part the factor removes, and both are brought to paid days.
                mSUBS = ((mSDMEXE - mLI) * mPORC * mporcSUBE + mCF) * gPARAMS02.FactorSubcidio
                .Item("SUBS").Total = mSUBS / mDiasProyectar * mSDN
                'Esta linea es para que realice la parte no gravada del subsidio despues de haberle restado el 2 por ciento
                mSUBN = ((mSDMEXE - mLI) * mPORC * mporcSUBE + mCF - mSUBS) / mDiasProyectar * mSDN
                .Item("SUBN").Total = mSUBN

                ' The credit is the 115 row's CuotaFija scaled to paid days; a non-zero capture
                ' replaces it even without the Capturado flag.
                mcfSUBC = mTS.CuotaFija / mDiasProyectar * mSDN
                .Item("CRED").Total = mcfSUBC

                If .Item("CRED").Cap1 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                ElseIf .Item("CRED").Cap2 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap2
                ElseIf .Item("CRED").Cap3 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap3
                End If


                ' Both the subsidy and the credit are subtracted from the tax here.
                mDIF = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)

                ' Unlike the other methods, a zero difference also goes to 51A, so 51 and 51A are
                ' always written.
                If mDIF > 0 Then
                    .Item("51").Total = mDIF
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    .Item("51A").Total = mDIF
                End If

                'Cuando se captura el ISPT (Concepto 51) directamente
                If .Item("51").Capturado Then
                    ' A captured 51 clears 51A before taking its first non-zero capture.
                    .Item("51A").Total = 0
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If


                End If

                'Cuando se captura el ISPT Negativo (Concepto 51A) directamente

                If .Item("51A").Cap1 <> 0 Then
                    ' The 51A capture is checked without the Capturado flag: a non-zero Cap1, Cap2
                    ' or Cap3 replaces the total, and 51 is not cleared here.
                    .Item("51A").Total = .Item("51A").Cap1
                ElseIf .Item("51A").Cap2 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap2
                ElseIf .Item("51A").Cap3 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap3
                End If

            End With
        Catch ex As Exception

            MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 51B from concepts 30 and 21 when their Reglamento is 86. It uses the same
    ''' marginal-rate method as d_51x_REGLAMENTO_86_PTU_, but with 30 instead of 30.4 in the monthly
    ''' share and with captured values allowed for the 30 part.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS


                Dim imp1m1 As CLS_IMPUESTOS = New CLS_IMPUESTOS
                Dim imp1m2 As CLS_IMPUESTOS = New CLS_IMPUESTOS
                Dim imp1m3 As CLS_IMPUESTOS = New CLS_IMPUESTOS
                Dim mSDMacumulado As Double
                Dim mSDMconGravado As Double
                Dim mDiasdelMes As Double
                Dim mgravadoParaCalculo As Double
                Dim mExcentoDeImpuesto As Double
                Dim msdmImpuestodiferencia As Double
                Dim msdmImpuestoporcada1 As Double
                Dim mImpuestoconreglamento As Double
                Dim mImpuestoconreglamento31 As Double
                Dim mImpuestoconreglamento21 As Double
                Dim mDiasdelanio As Integer
                Dim mDiasdelanio2 As Double
                Dim mDiasdelmes2 As Double

                'AGUINALDO
                mDiasdelanio = 30
                ' mDiasdelanio is 30 here, so the base is 30 days of SueldoDiario and each share
                ' is amount / 365 * 30.
                mSDMacumulado = mTRABAJADOR.SueldoDiario * mDiasdelanio

                imp1m1.CalculoReglamento113SinSubsEmp_(mSDMacumulado) 'ISPT DE REGLAMENTO SIN SUBSIDIO EMPLEO
                If .Item("30").Reglamento = 86 Then
                    ' Capture precedence for the 30 part: 51B's Cap1 comes first, then 51D's Cap1,
                    ' but only when 51D's Cap3 is 1; if 51D is captured with any other Cap3, this
                    ' part stays zero.
                    If .Item("51B").Capturado Then
                        mImpuestoconreglamento = .Item("51B").Cap1
                    ElseIf .Item("51D").Capturado Then
                        If .Item("51D").Cap3 = 1 Then
                            mImpuestoconreglamento = .Item("51D").Cap1
                        End If
                    Else
                        ' SueldoDiario 300 gives a base of 9000, and a taxable 36500 gives a share
                        ' of 3000; if the ISPT rises by 600 the rate is 0.2, and 36500 * 0.2 =
                        ' 7300.
                        mgravadoParaCalculo = .Item("30").Total - .Item("EX30").Total
                        mDiasdelanio2 = mgravadoParaCalculo / 365 * mDiasdelanio
                        mSDMconGravado = mSDMacumulado + mDiasdelanio2

                        imp1m2.CalculoReglamento113SinSubsEmp_(mSDMconGravado)

                        msdmImpuestodiferencia = imp1m2.ISPT - imp1m1.ISPT

                        ' A zero share would mean dividing by zero, so this part is zero instead.
                        If mDiasdelanio2 <> 0 Then
                            msdmImpuestoporcada1 = msdmImpuestodiferencia / mDiasdelanio2
                            mImpuestoconreglamento = mgravadoParaCalculo * msdmImpuestoporcada1
                        Else
                            mImpuestoconreglamento = 0
                        End If
                    End If

                Else
                    mImpuestoconreglamento = 0
                End If
                'PTU
                If .Item("21").Reglamento = 86 Then
                    ' The 21 part has no capture path; it always uses its total less EX21,
                    ' computed with a separate CLS_IMPUESTOS instance against the same base tax
                    ' imp1m1.
                    mgravadoParaCalculo = .Item("21").Total - .Item("EX21").Total
                    mDiasdelmes2 = mgravadoParaCalculo / 365 * mDiasdelanio
                    mSDMconGravado = mSDMacumulado + mDiasdelmes2

                    imp1m3.CalculoReglamento113SinSubsEmp_(mSDMconGravado)
                    msdmImpuestodiferencia = imp1m3.ISPT - imp1m1.ISPT

                    If mDiasdelmes2 <> 0 Then
                        msdmImpuestoporcada1 = msdmImpuestodiferencia / mDiasdelmes2
                        mImpuestoconreglamento21 = mgravadoParaCalculo * msdmImpuestoporcada1
                    Else
                        mImpuestoconreglamento21 = 0
                    End If
                Else
                    mImpuestoconreglamento21 = 0
                End If


                ' 51B is replaced, not added to, with the sum of both parts.
                .Item("51B").Total = mImpuestoconreglamento + mImpuestoconreglamento21

                ' In a period that is IsEspecial but not IsEspecial2 the regular tax concepts are
                ' zeroed so only 51B applies; this holds only if this method runs after the one
                ' that fills 51, 51A, IMP1 and CRED.
                If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                    .Item("51A").Total = 0
                    .Item("51").Total = 0
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

#End Region


End Class
