' Computes payroll deduction concepts for one worker and period by reading and writing the Total
' of string-keyed items in the period concept collection, with monthly accumulations in a second
' collection where one is passed. The tax methods look up three tables (113, 114, 115) to get a
' lower limit, fixed quota and percentage. From these they derive IMP1, CRED and SUBS, then place
' the net in 51 when positive or 51A when negative; other methods derive 51B, 51C, 51D/51E
' transfers and the 52 contribution. A non-zero Cap1, Cap2 or Cap3, tried in that order, generally
' replaces a computed Total. Exceptions are caught and shown in a message box, leaving any totals
' already written in place.
Imports CL_PERSONALES.BP
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Math
Imports LORVAVEX.ESPIRIT.CIERRES

Partial Public Class CLS_SOLTANEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Projects the period's earnings to the end of the month, computes tax on that projection, and
    ''' subtracts the tax already attributable to earlier periods (mid-month) or the tax and credit
    ''' already accumulated (month end). The remainder becomes this period's IMP1 and CRED, and
    ''' their difference is routed to 51 or 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProporcionInversa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
                                                      )
        Try
            With mCONCEPTOS
                Dim LI_PesosNum As Double
                Dim LI_TasaNum As Double
                Dim ImpMarginalNum As Double
                Dim LI_PesosNumA As Double
                Dim LI_TasaNumA As Double
                Dim ImpuestoNum As Double
                Dim Dias As Integer
                Dim Dias_Id As Integer
                Dim Secuencia As Integer
                Dim iDAnu As Integer
                Dim iDami As Integer
                Dim DAmi As Integer
                ' Periods left in the month, counting the current one; for example SecuenciasMes 4
                ' and SecuenciaActual 2 give 3. A value at or below zero is raised to 1 just
                ' below.
                Dim iDias As Integer = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                ' iDAnu counts this period's DVIG, SEPD and DVAC days; iDAmi counts the same three
                ' from the month's accumulations and later decides whether tax is prorated.
                iDAnu = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DVAC").Total
                DAmi = iDAnu + mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                iDAmi = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                If iDias <= 0 Then iDias = 1
                ' Seven days per period for SEMANAL and 15 for anything else. At month end
                ' Secuencia is 0, so no salary is projected; otherwise a weekly period with iDias
                ' 3 projects 21 days, and a 4-period month gives Dias = 28.
                Dias_Id = CInt(IIf(mPERIODO.Categoria = "SEMANAL", 7, 15))
                Secuencia = CInt(IIf(mPERIODO.IsMesFin, 0, iDias * Dias_Id))
                Dias = mPERIODO.SecuenciasMes * Dias_Id

                Dim BaseI As Boolean = False

                ' BaseIA adds the projected salary to current and accumulated PGR1; BaseMA leaves
                ' it out. Example: PGR1 1000, accumulated 2000, SueldoDiario 150 and Secuencia 21
                ' give BaseIA 6150 and BaseMA 3000.
                Dim BaseIA As Double = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual + mTRABAJADOR.SueldoDiario * Secuencia
                Dim BaseMA As Double = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual
                Dim ISPTA As Double
                Dim ISPTM As Double
                Dim CreditoM As Double

                ' Tax is derived only when this period has positive PGR1; otherwise IMP1, CRED and
                ' SUBS are zeroed and the later steps work from those zeros.
                If .Item("PGR1").Total > 0 Then
                    Dim oT_M As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseIA)
                    Dim oT_N As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseIA)
                    Dim oT_S As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseIA)

                    LI_PesosNum = oT_M.LimiteInferior
                    LI_TasaNum = oT_M.CuotaFija
                    ImpMarginalNum = oT_M.Excedente / 100

                    ' Tax is (base - lower limit) * percentage + fixed quota. With a row of limit
                    ' 5000, Excedente 10 and CuotaFija 300, BaseIA 6150 yields 1150 * 0.10 + 300 =
                    ' 415.
                    ISPTA = (BaseIA - LI_PesosNum) * ImpMarginalNum + LI_TasaNum

                    ' The credit for the projected base is the CuotaFija of table 115 for that
                    ' same base.
                    Dim CreditoNum113 As Double = oT_S.CuotaFija

                    Dim ISPTNetoA As Double = ISPTA - CreditoNum113

                    Dim _51 As Double = mANUALES.Item("IMP1").AcumuladoMensual
                    Dim _51A As Double = mANUALES.Item("CRED").AcumuladoMensual
                    ' BaseI records that projected tax exceeds the projected credit; it is read
                    ' only in the month-end branch for a negative net.
                    If ISPTNetoA > 0 Then
                        BaseI = True
                    End If

                    ' Mid-month, the period's share is the projected tax minus the tax on BaseMA,
                    ' and likewise for the credit, so earlier periods are not charged again.
                    If Not mPERIODO.IsMesFin Then

                        Dim oT_M1 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseMA)
                        Dim oT_S1 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseMA)

                        Dim obt115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseMA)

                        LI_PesosNumA = oT_M1.LimiteInferior
                        LI_TasaNumA = oT_M1.CuotaFija
                        ImpMarginalNum = oT_M1.Excedente / 100

                        ISPTM = (BaseMA - LI_PesosNumA) * ImpMarginalNum + LI_TasaNumA

                        CreditoM = obt115.CuotaFija

                        ISPTM = ISPTA - ISPTM
                        CreditoM = CreditoNum113 - CreditoM
                    Else
                        ' At month end BaseIA equals BaseMA, so the share is the projected amount
                        ' minus the IMP1 and CRED already accumulated for the month.
                        ISPTM = ISPTA - mANUALES.Item("IMP1").AcumuladoMensual
                        CreditoM = CreditoNum113 - mANUALES.Item("CRED").AcumuladoMensual
                    End If

                    .Item("IMP1").Total = ISPTM

                    .Item("CRED").Total = CreditoM
                    .Item("SUBS").Total = 0

                    ' IMP1 captures apply only when the item is flagged Capturado, whereas CRED
                    ' captures below apply whenever any of them is non-zero.
                    If .Item("IMP1").Capturado Then
                        If .Item("IMP1").Cap1 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        ElseIf .Item("IMP1").Cap2 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap2
                        ElseIf .Item("IMP1").Cap3 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap3
                        End If
                    End If

                    If .Item("CRED").Cap1 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    ElseIf .Item("CRED").Cap2 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap2
                    ElseIf .Item("CRED").Cap3 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap3
                    End If
                Else
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                    .Item("SUBS").Total = 0
                End If


                ' With no DVIG, SEPD or DVAC days accumulated yet in the month, IMP1 and CRED are
                ' prorated by this period's days; for example 100 / 28 * 7 = 25.
                If iDAmi = 0 Then
                    .Item("IMP1").Total = .Item("IMP1").Total / Dias * iDAnu
                    .Item("CRED").Total = .Item("CRED").Total / Dias * iDAnu
                End If

                ' The net of IMP1 and CRED is routed to 51 when positive and to 51A when negative;
                ' a net of exactly zero writes neither, so both keep their prior Totals.
                ImpuestoNum = .Item("IMP1").Total - .Item("CRED").Total
                If ImpuestoNum > 0 Then
                    If mPERIODO.IsMesFin Then
                        ' At month end, TipoNomina "6" prorates the net by iDAnu / Dias. Other
                        ' types keep it unchanged when both 51 and 51A have accumulations;
                        ' otherwise they subtract the accumulated 51A.
                        If mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                            If mANUALES.Item("51").AcumuladoMensual <> 0 And mANUALES.Item("51A").AcumuladoMensual <> 0 Then
                                ImpuestoNum = ImpuestoNum
                            Else
                                ImpuestoNum = ImpuestoNum - mANUALES.Item("51A").AcumuladoMensual
                            End If
                        Else
                            ImpuestoNum = ImpuestoNum / Dias * iDAnu
                        End If
                    End If
                    .Item("51").Total = ImpuestoNum
                    .Item("51A").Total = 0
                ElseIf ImpuestoNum < 0 Then
                    ' A negative net at month end stays as is when BaseI is set, apart from the
                    ' type "6" proration. Without BaseI, accumulated 51 is subtracted unless both
                    ' 51 and 51A have accumulations; type "6" always subtracts and then prorates.
                    If mPERIODO.IsMesFin Then
                        If BaseI Then
                            If mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                                ImpuestoNum = ImpuestoNum
                            Else
                                ImpuestoNum = ImpuestoNum / Dias * iDAnu
                            End If
                        Else
                            If mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                                If mANUALES.Item("51").AcumuladoMensual <> 0 And mANUALES.Item("51A").AcumuladoMensual <> 0 Then
                                    ImpuestoNum = ImpuestoNum
                                Else
                                    ImpuestoNum = ImpuestoNum - mANUALES.Item("51").AcumuladoMensual
                                End If

                            Else
                                ImpuestoNum = ImpuestoNum - mANUALES.Item("51").AcumuladoMensual
                                ImpuestoNum = ImpuestoNum / Dias * iDAnu
                            End If
                        End If
                    End If
                    .Item("51").Total = 0
                    .Item("51A").Total = ImpuestoNum
                End If

                ' A captured 51 zeroes 51A, and a captured 51A zeroes 51; when both are flagged,
                ' 51A wins because its block runs second.
                If .Item("51").Capturado Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                    .Item("51A").Total = 0
                End If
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

                ' These run after 51 and 51A were derived, so the net used above reflects the
                ' Cap1/Cap2/Cap3 choice while the stored IMP1 and CRED end equal to Cap1 whenever
                ' flagged Capturado.
                If .Item("IMP1").Capturado Then
                    .Item("IMP1").Total = .Item("IMP1").Cap1
                End If
                If .Item("CRED").Capturado Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                End If
            End With
        Catch EX As Exception
            ' The message includes the worker Clave so the failing record can be found; totals set
            ' before the failure are kept.
            MessageBox.Show("d_51_ISPT_ProporcionInversa (" + mTRABAJADOR.Clave.Trim + "): " + EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Converts the period's PGR1 to a monthly equivalent, derives monthly tax, subsidy and credit
    ''' from tables 113, 114 and 115, and scales each back to the period's days before routing the
    ''' net to 51 or 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                         )
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim BaseNum As Double
                    Dim LI_PesosNum As Double
                    Dim LI_TasaNum As Double
                    Dim ImpMarginalNum As Double
                    Dim CoutaFijaNum As Double
                    Dim CoutaFijaNum2 As Double
                    Dim ImpMarginalSub As Double
                    Dim LI_TasaNumS As Double
                    Dim ImpuestoNum As Double
                    Dim Subsidio As Double
                    Dim Dias As Double = gPARAMS02.DiasProyecta
                    Dim BaseDias As Double

                    ' The projection constant used is 30.4166, replacing the value first read from
                    ' DiasProyecta.
                    Dias = 30.4166

                    ' Days paid are DNOM plus DPEND. Example: PGR1 1500 over 15 days gives 100 *
                    ' 30.4166 = 3041.66. Division is in Double, so zero days yields Infinity or
                    ' NaN rather than an exception.
                    BaseDias = (.Item("DNOM").Total + .Item("DPEND").Total)
                    BaseNum = (.Item("PGR1").Total / BaseDias) * Dias

                    ' A non-zero PGR1 capture replaces PGR1 Total and the base is recomputed from
                    ' it, without checking the Capturado flag.
                    If .Item("PGR1").Cap1 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        BaseNum = (.Item("PGR1").Total / BaseDias) * Dias
                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        BaseNum = (.Item("PGR1").Total / BaseDias) * Dias
                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        BaseNum = (.Item("PGR1").Total / BaseDias) * Dias
                    End If

                    Dim oT_M As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseNum)
                    Dim oT_N As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseNum)
                    Dim oT_S As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseNum)

                    LI_PesosNum = oT_M.LimiteInferior
                    LI_TasaNum = oT_M.CuotaFija
                    ImpMarginalNum = oT_M.Excedente / 100

                    CoutaFijaNum = (BaseNum - LI_PesosNum) * ImpMarginalNum + LI_TasaNum
                    ' Monthly tax is turned back into a period amount by dividing by 30.4166 and
                    ' multiplying by the days paid.
                    .Item("IMP1").Total = (CoutaFijaNum / Dias) * BaseDias
                    If .Item("IMP1").Capturado Then
                        If .Item("IMP1").Cap1 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        ElseIf .Item("IMP1").Cap2 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap2
                        ElseIf .Item("IMP1").Cap3 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap3
                        End If
                    End If


                    ' LI_PesosNum is reused for the table 114 lower limit. The subsidy multiplies
                    ' the excess by both the table 113 percentage and the table 114 percentage,
                    ' adds the 114 fixed quota, and scales by FactorSubcidio.
                    LI_PesosNum = oT_N.LimiteInferior
                    CoutaFijaNum2 = oT_N.CuotaFija
                    ImpMarginalSub = oT_N.Excedente / 100

                    Subsidio = (((BaseNum - LI_PesosNum) * ImpMarginalNum * ImpMarginalSub + CoutaFijaNum2) * LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.FactorSubcidio)

                    .Item("SUBS").Total = (Subsidio / Dias) * BaseDias
                    ' SUBN holds the part of the same gross amount not covered by FactorSubcidio,
                    ' prorated to the period like SUBS.
                    .Item("SUBN").Total = (((BaseNum - LI_PesosNum) * ImpMarginalNum * ImpMarginalSub + CoutaFijaNum2 - Subsidio) / Dias) * BaseDias

                    LI_TasaNumS = oT_S.CuotaFija

                    .Item("CRED").Total = (LI_TasaNumS / Dias) * BaseDias
                    If .Item("CRED").Cap1 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    ElseIf .Item("CRED").Cap2 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap2
                    ElseIf .Item("CRED").Cap3 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap3
                    End If

                    ' The net subtracts both SUBS and CRED. A net of zero falls into the Else
                    ' branch, leaving 51 and 51A at 0.
                    ImpuestoNum = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)

                    If ImpuestoNum > 0 Then
                        .Item("51").Total = ImpuestoNum
                        .Item("51A").Total = 0
                    Else
                        .Item("51").Total = 0
                        .Item("51A").Total = ImpuestoNum
                    End If

                    ' Only 51 captures need the Capturado flag. 51A captures apply on any non-zero
                    ' value, and unlike the previous method neither capture zeroes the other.
                    If .Item("51").Capturado Then
                        If .Item("51").Cap1 <> 0 Then
                            .Item("51").Total = .Item("51").Cap1
                        ElseIf .Item("51").Cap2 <> 0 Then
                            .Item("51").Total = .Item("51").Cap2
                        ElseIf .Item("51").Cap3 <> 0 Then
                            .Item("51").Total = .Item("51").Cap3
                        End If
                    End If

                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If

                End With
            End With
        Catch EX As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" + mTRABAJADOR.Clave.Trim + "): " + EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 51B as the extra tax caused by spreading concepts 30 and 21 over a monthly base.
    ''' The tax with the spread amount minus the tax without it, divided by the spread amount, gives
    ''' an effective percentage that is applied to the whole concept.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                 )
        ' Separate CLS_IMPUESTOS instances keep each ISPT result apart; IsptSinGroup is the
        ' baseline subtracted in both the concept 30 and concept 21 differences.
        Dim IsptSinGroup As New CLS_IMPUESTOS
        Dim IsptGroup30 As New CLS_IMPUESTOS
        Dim IsptGrupo30 As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS
                Dim DiasP As Double = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.DiasProyecta


                ' The baseline is SueldoDiario times DiasProyecta; for example 200 * 30 = 6000.
                Dim BaseReglamento86 As Double = (mTRABAJADOR.SueldoDiario * DiasP)

                IsptSinGroup.CalculoReglamento113SinSubsEmp_(BaseReglamento86)

                ' A captured 51B takes Cap1, even when zero, and skips every calculation below,
                ' including the special-period zeroing.
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else


                    Dim Reglamento30 As Double
                    Dim X As Double
                    Dim BaseR30 As Double
                    Dim Factor30 As Double
                    Dim Diferencia As Double
                    Dim Concepto730 As Double
                    ' Concept 30 counts only when its Reglamento is 86. Example: Total 7300 and
                    ' EX30 0 spread over 30 days gives X = 600 and base 6600. If the tax
                    ' difference is 90, the factor is 0.15 and Concepto730 = 7300 * 0.15 = 1095.
                    If .Item("30").Reglamento = 86 Then
                        If .Item("51B").Capturado Then
                            Concepto730 = mCONCEPTOS.Item("51B").Cap1
                        Else
                            'Calculo para partes variables o gratificacion Mensual
                            Reglamento30 = .Item("30").Total - .Item("EX30").Total
                            X = Reglamento30 / 365 * DiasP
                            BaseR30 = BaseReglamento86 + X

                            IsptGroup30.CalculoReglamento113SinSubsEmp_(BaseR30)

                            Diferencia = (IsptGroup30.ISPT) - (IsptSinGroup.ISPT)
                            ' When X is zero, no effective percentage can be formed and the
                            ' concept 30 share is 0.
                            If X <> 0 Then
                                Factor30 = Diferencia / X
                                Concepto730 = Reglamento30 * (Factor30)
                            Else
                                Concepto730 = 0
                            End If

                            ' If 890Z or 590Z is flagged Capturado and either has a non-zero Cap1,
                            ' the concept 30 share is dropped.
                            If (mCONCEPTOS.Item("890Z").Capturado Or mCONCEPTOS.Item("590Z").Capturado) And (mCONCEPTOS.Item("890Z").Cap1 <> 0 Or mCONCEPTOS.Item("590Z").Cap1 <> 0) Then
                                Concepto730 = 0
                            End If
                        End If
                    Else
                        Concepto730 = 0
                    End If

                    Dim Conc30 As Double
                    Dim DiasMes As Double
                    Dim Base_30 As Double
                    Dim DifDos As Double
                    Dim Factor1 As Double
                    Dim Concepto21 As Double
                    ' Concept 21 follows the same method but spreads over a fixed 30.4 days
                    ' instead of DiasProyecta; for example 3650 net of EX21 gives 304 added to the
                    ' baseline.
                    If .Item("21").Reglamento = 86 Then
                        Conc30 = .Item("21").Total - .Item("EX21").Total
                        DiasMes = Conc30 / 365 * 30.4
                        Base_30 = BaseReglamento86 + DiasMes
                        IsptGrupo30.CalculoReglamento113SinSubsEmp_(Base_30)
                        DifDos = (IsptGrupo30.ISPT) - (IsptSinGroup.ISPT)
                        If DiasMes <> 0 Then
                            Factor1 = DifDos / DiasMes
                            Concepto21 = Conc30 * Factor1
                        Else
                            Concepto21 = 0
                        End If
                    Else
                        Concepto21 = 0
                    End If
                    ' 51B is the sum of both shares; either may be 0 when its Reglamento is not 86
                    ' or its spread amount is zero.
                    .Item("51B").Total = Concepto730 + Concepto21


                    ' In a period that is IsEspecial but not IsEspecial2, the regular tax concepts
                    ' are zeroed. This has effect only if this method runs after the methods that
                    ' set them.
                    If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                        .Item("51A").Total = 0
                        .Item("51").Total = 0
                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                    End If
                End If
            End With
        Catch EX_51x_REGLAMENTO_86_ As Exception
            MessageBox.Show("CLS_ZENRANOR.d__REGLAMENTO_86 : " + EX_51x_REGLAMENTO_86_.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51C from its capture or, when not captured, applies the worker's effective monthly tax
    ''' percentage to PGR3.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION
                                         )
        Dim DiasMes As Integer
        Dim BaseR As Double
        Dim PorcenISPT As Double = 0
        Dim Concepto730 As Double
        Dim IsptSinGroup As New CLS_IMPUESTOS
        Try
            Dim mConcepto As CLS_CONCEPTO
            mConcepto = mCONCEPTOS.Item("51C")
            With mConcepto

                ' A captured 51C takes the first non-zero of Cap1, Cap2 and Cap3, or 0 when all
                ' are zero.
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
                    ' The month is the calendar month of FechaInicial, so a daily salary of 200
                    ' gives a base of 6200 in a 31-day month and 5600 in a 28-day one.
                    DiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    BaseR = (mTRABAJADOR.SueldoDiario * DiasMes)

                    IsptSinGroup.CalculoReglamento113_(BaseR)

                    ' Effective percentage is tax divided by base; for example 620 / 6200 = 0.10,
                    ' so a PGR3 of 3000 gives 51C = 300. A zero daily salary makes this 0/0, which
                    ' is NaN in Double.
                    PorcenISPT = IsptSinGroup.ISPT / BaseR

                    ' calculo aplicable al aguinaldo
                    Concepto730 = mCONCEPTOS("PGR3").Total * PorcenISPT
                    .Total = Concepto730

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Consumes a one-off 51D capture by moving its Cap1 into 890Z or 590Z by sign, then clears 51D
    ''' so it contributes nothing itself.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Concepto As CLS_CONCEPTO

            Concepto = mCONCEPTOS.Item("51D")

            With Concepto

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' A negative Cap1 goes to 890Z as a positive amount and a positive Cap1
                        ' goes to 590Z; for example -250 sets 890Z Total to 250. A zero Cap1 moves
                        ' nothing.
                        If .Cap1 < 0 Then
                            mCONCEPTOS.Item("890Z").Total = .Cap1 * -1
                        ElseIf .Cap1 > 0 Then
                            mCONCEPTOS.Item("590Z").Total = .Cap1
                        End If
                    End If

                    ' Clearing the captures, Total, Exento and the Capturado flag means a second
                    ' call in the same run finds nothing to transfer.
                    mCONCEPTOS.Item("51D").Cap1 = 0
                    mCONCEPTOS.Item("51D").Cap2 = 0
                    mCONCEPTOS.Item("51D").Cap3 = 0

                    mCONCEPTOS.Item("51D").Total = 0
                    mCONCEPTOS.Item("51D").Exento = 0
                    mCONCEPTOS.Item("51D").Capturado = False


                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only non-zero captures change 51B; when all three are zero, the Total left by
    ''' d_51x_REGLAMENTO_86_ or earlier stays.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                          )
        Try
            With mCONCEPTOS
                If .Item("51B").Cap1 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap1
                ElseIf .Item("51B").Cap2 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap2
                ElseIf .Item("51B").Cap3 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap3
                End If
            End With
        Catch EX As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " + EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51C from a capture or, failing that, discounts pending balances for 51C from the
    ''' balance collection.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION
                                         )
        Try
            Dim Saldo As CLS_SALDOS
            Dim SaldoRes As Double


            ' A captured 51C takes Cap1 only, or 0 when Cap1 is zero; Cap2 and Cap3 are not
            ' consulted here.
            If mCONCEPTOS.Item("51C").Capturado Then
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If
            ElseIf mSALDOS IsNot Nothing Then
                ' Every balance keyed 51C is applied. With Saldo 500 and Descuento 200, 200 is
                ' added to Total and 300 remains; with Saldo 150 and Descuento 200, the whole 150
                ' is added and 0 remains.
                For Each Saldo In mSALDOS
                    If Saldo.ClaveConcepto = "51C" Then
                        SaldoRes = Saldo.Saldo - Saldo.Descuento
                        ' Total is accumulated with +=, so it adds onto any value 51C already
                        ' holds, and with several matching balances the stored Saldo is that of
                        ' the last one.
                        mCONCEPTOS.Item("51C").Total += IIf(SaldoRes > 0, Saldo.Descuento, Saldo.Saldo)
                        mCONCEPTOS.Item("51C").Saldo = IIf(SaldoRes > 0, SaldoRes, 0)
                    End If
                Next
            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the first non-zero of Cap1, Cap2 and Cap3 to 51E; with all three zero the existing
    ''' Total is unchanged.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                 )
        Try
            With mCONCEPTOS
                If .Item("51E").Cap1 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap1
                ElseIf .Item("51E").Cap2 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap2
                ElseIf .Item("51E").Cap3 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap3
                End If
            End With
        Catch EX As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " + EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 52 as the sum of five contribution parts, each a daily rate from the most
    ''' recent percentage row times the integrated salary (or a capped version of it) times a day
    ''' count.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                  )
        Try

            With mCONCEPTOS
                ' Tope is UMA_Diario when AplicaUma on item 52 is "SI", else SalarioMinimoDf; it
                ' scales every cap and threshold below.
                Dim Tope As Double = IIf(.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim DiasMes_30 As Double = IIf(.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim DiasMes As Double
                Dim DiasP As Double
                DiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))


                Dim DAusentismoANUAL As Double

                DAusentismoANUAL = mANUALES.Item("DAUS").AcumuladoMensual - mANUALES.Item("DIASP").AcumuladoMensual
                DAusentismoANUAL = DAusentismoANUAL - (mANUALES.Item("DIASM").AcumuladoMensual + mANUALES.Item("DIAST").AcumuladoMensual)

                If DiasP >= 7 Then
                    DAusentismoANUAL = DAusentismoANUAL - 7
                Else
                    DAusentismoANUAL = 0
                End If


                Dim DAusentismo As Double = .Item("DAUS").Total


                Dim DvacDAusentismo As Double = DAusentismoANUAL + DAusentismo


                DvacDAusentismo = IIf(DvacDAusentismo < 0, 0, DvacDAusentismo)

                DvacDAusentismo = 0

                ' Dias30 totals every day-type concept paid in the period.
                Dim Dias30 As Double = .Item("DNOM").Total + .Item("DVAC").Total + .Item("DPEND").Total _
                                       + .Item("DIASC").Total + .Item("SEPD").Total _
                                           + .Item("DFXV").Total + .Item("DPXP").Total + .Item("DIASZ").Total


                Dim AplicaConfianza As Boolean = DiasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza

                Dim Concepto As CLS_CONCEPTO = mCONCEPTOS("52")

                ' DiasE, DiasC and DiasG exclude DINCAP, DIASM and DIAST days; DiasF and DiasD
                ' also exclude this period's DAUS days.
                Dim DiasE As Double = Dias30 - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                Dim DiasC As Double = Dias30 - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                Dim DiasG As Double = Dias30 - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                Dim DiasF As Double = Dias30 - DAusentismo - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                Dim DiasD As Double = Dias30 - DAusentismo - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)

                ' A captured 52 takes Cap1 as is and skips the calculation, including the PCOSM
                ' and 52A writes.
                If Concepto.Capturado Then
                    Concepto.Total = Concepto.Cap1
                Else
                    Dim SueldoInte As Double = mTRABAJADOR.SueldoIntegrado

                    ' Rows dated up to now are sorted newest first, so row 0 holds the percentages
                    ' in force. With no rows, every percentage stays 0 and each part comes to 0.
                    Dim Reglamento113() As DataRow = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")

                    Dim Caas As Double
                    Dim Psd As Double
                    Dim Cra As Double
                    Dim Ivn As Double
                    Dim Cvn As Double
                    ' CvsN and Ivsn are Integer, so a fractional cvst or ivst value is rounded
                    ' when assigned.
                    Dim CvsN As Integer
                    Dim Ivsn As Integer

                    If Reglamento113.Length > 0 Then
                        With Reglamento113(0)
                            Caas = IIf(Not IsDBNull(.Item("cpt")), .Item("cpt"), 0)
                            Psd = IIf(Not IsDBNull(.Item("pdt")), .Item("pdt"), 0)
                            Cra = IIf(Not IsDBNull(.Item("crpt")), .Item("crpt"), 0)
                            Ivn = IIf(Not IsDBNull(.Item("ivt")), .Item("ivt"), 0)
                            Cvn = IIf(Not IsDBNull(.Item("cvt")), .Item("cvt"), 0)
                            CvsN = IIf(Not IsDBNull(.Item("cvst")), .Item("cvst"), 0)
                            Ivsn = IIf(Not IsDBNull(.Item("ivst")), .Item("ivst"), 0)
                        End With
                    End If

                    ' Only the integrated salary above three times Tope is charged here. With
                    ' SueldoInte 500, Tope 100 and Caas 1, that is 200 * 0.01 = 2 per day, or 30
                    ' over 15 days; a salary below the threshold is floored to 0.
                    Dim CcsG As Double = ((SueldoInte - (Tope * 3)) * (Caas / 100)) * (DiasE)
                    If CcsG < 0 Then CcsG = 0
                    Dim CCSFC As Double = (SueldoInte * (Psd / 100)) * (DiasC)
                    Dim CccC As Double = (SueldoInte * (Cra / 100)) * (DiasG)
                    Dim ccsvD As Double
                    Dim CrpsIC As Double

                    ' The salary used is capped at Ivsn * Tope; for example Ivsn 25 and Tope 100
                    ' cap it at 2500 per day. CrpsIC below caps in the same way with CvsN and the
                    ' cvt percentage.
                    If mTRABAJADOR.SueldoIntegrado >= Ivsn * Tope Then
                        ccsvD = Tope * Ivsn * (Ivn / 100) * DiasF
                    Else
                        ccsvD = (mTRABAJADOR.SueldoIntegrado) * (Ivn / 100) * DiasF
                    End If

                    If mTRABAJADOR.SueldoIntegrado >= CvsN * Tope Then
                        CrpsIC = Tope * CvsN * (Cvn / 100) * DiasD
                    Else
                        CrpsIC = (mTRABAJADOR.SueldoIntegrado) * (Cvn / 100) * DiasD
                    End If

                    If CcsG < 0 Then CcsG = 0

                    ' Workers at or below SalarioMinimoDf, whatever Tope is, have 52 zeroed and
                    ' the total placed in PCOSM; the others get it in 52 with 52A zeroed.
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        mCONCEPTOS.Item("52").Total = 0
                        mCONCEPTOS.Item("PCOSM").Total = CcsG + CCSFC + CccC + ccsvD + CrpsIC
                    Else
                        mCONCEPTOS.Item("52").Total = CcsG + CCSFC + CccC + ccsvD + CrpsIC
                        mCONCEPTOS.Item("52A").Total = 0
                    End If
                End If
            End With
        Catch ex1 As Exception
            MessageBox.Show("d_52_IMSS_ : " + ex1.Message)
        End Try
    End Function



End Class
