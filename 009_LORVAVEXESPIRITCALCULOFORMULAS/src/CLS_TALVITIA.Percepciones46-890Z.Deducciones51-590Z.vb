' Computes individual payroll concepts for one worker in one period by reading and writing entries
' of a concept collection keyed by code, each carrying a captured flag, captured values (Cap1 and
' others), and Total, Exento and Gravado amounts. A captured entry generally replaces the computed
' amount with Cap1. The income-tax routines build a taxable base from this period's concepts plus
' monthly accumulations held in a second collection, look up tax tables by that base, prorate tax
' and credit by days or by remaining sequences, and split the net between concept 51 (positive)
' and 51A (negative). Each method catches any exception and shows it in a message box instead of
' propagating it, so a failure leaves the concepts updated only as far as the method got.
' d_51_ISPT_ and d_51_ISPT_Proyecta write the same concepts (IMP1, CRED, 51, 51A), and
' d_51D_AjusteAnualIspt writes 890Z or 590Z, so the order in which these are called decides which
' values survive.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_TALVITIA
    Implements I_FORMULARIO

    ''' <summary>
    ''' A captured amount replaces Total; Exento is then forced to zero, so the whole Total is
    ''' taxable, e.g. a Total of 1500 gives a Gravado of 1500.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'SUBSIDIO POR INCAPACIDAD========================================================================
        Try
            With mCONCEPTOS
                If .Item("46").Capturado = True Then
                    .Item("46").Total = .Item("46").Cap1
                End If
                .Item("46").Exento = 0
                .Item("46").Gravado = .Item("46").Total - .Item("46").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies Cap1 into Total only when captured and leaves Exento and Gravado untouched. When not
    ''' captured, Total keeps any value already set, such as the one d_51D_AjusteAnualIspt writes
    ''' from a negative 51D capture. When captured, it overwrites that value.
    ''' </summary>
    Public Function p_890Z_AJUSTE_( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("890Z").Capturado = True Then .Item("890Z").Total = .Item("890Z").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as 890Z for concept 590Z, which d_51D_AjusteAnualIspt fills from a positive 51D
    ''' capture.
    ''' </summary>
    Public Function d_590Z_AJUSTE_( _
         ByVal mTRABAJADOR As CLS_TRABAJADORc, _
         ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("590Z").Capturado = True Then .Item("590Z").Total = .Item("590Z").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same rule as concept 46: the captured amount wins, and the whole Total is
    ''' taxable because Exento is zero.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_( _
                        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("50").Capturado = True Then .Item("50").Total = .Item("50").Cap1
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Keeps concepts 53 and 45 equal. A capture on 53 is written to both, e.g. Cap1 200 makes both
    ''' 200. Without a capture, 53 copies 45's current Total, e.g. 350. Because of this, 45 must
    ''' already hold its amount when this runs.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_( _
                                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado = True Then
                    .Item("53").Total = .Item("53").Cap1
                    .Item("45").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ' =========================================INICIO CALCULO DEL ISR=====================================================
    ' Confirmado valido 28-06-2008
    Public Overridable Function d_51_ISPT_(mTRABAJADOR As CLS_TRABAJADORc,
                                  mPERIODO As CLS_PERIODO,
                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Computes the period's ISR by projecting the month's taxable income to a fixed day count,
        ' taking gross tax from table 113 and the credit from table 115's CuotaFija, and prorating
        ' both to the days this period covers. The net result is then split into 51 or 51A.
        Try
            'modificado 12032008  depurado
            ''los dias vigentes del trabajador
            With mCONCEPTOS
                Dim LimInferior, CuotaFija, PorcentajeExcedente, ImpuestoMarginal, ImpuestoBruto As Double
                Dim Credito, ImpuestoNeto As Double


                Dim Imptbl As CLS_TABLAS_IMPUESTOS
                Dim TbSUBS As CLS_TABLAS_IMPUESTOS
                Dim TbCRED As CLS_TABLAS_IMPUESTOS

                ' DiasProyecta comes from global parameters and is the day count the monthly base
                ' is projected to and prorated from.
                Dim DiasProyecta As Double = gPARAMS02.DiasProyecta

                Dim DiasActuales As Double
                Dim AcumDiasActuales As Double
                Dim DiasProyectados As Double

                ' Sums this period's day concepts and subtracts absences (DAUS), e.g. DVIG 15 with
                ' DAUS 2 gives 13 days.
                DiasActuales += .Item("DVIG").Total
                DiasActuales += .Item("SEPD").Total
                DiasActuales += .Item("DPEND").Total
                DiasActuales += .Item("DVAC").Total
                DiasActuales += .Item("DIASC").Total
                DiasActuales += .Item("DVAA").Total
                DiasActuales += .Item("SEPVA").Total
                DiasActuales -= .Item("DAUS").Total

                ' The same day concepts taken from the monthly accumulations. DiasProyectados adds
                ' them to the current days, e.g. 13 + 15 = 28.
                AcumDiasActuales += mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DIASC").AcumuladoMensual + mANUALES.Item("DVAA").AcumuladoMensual + mANUALES.Item("SEPVA").AcumuladoMensual
                AcumDiasActuales -= mANUALES.Item("DAUS").AcumuladoMensual
                DiasProyectados = DiasActuales + AcumDiasActuales


                Dim BaseISR As Double

                ' Tax is computed only when this period has taxable income (PGR1 + PSGR > 0).
                ' Otherwise IMP1, SUBS and CRED are zeroed. At month end, the base is the actual
                ' monthly total and is not projected.
                If .Item("PGR1").Total + .Item("PSGR").Total > 0 Then
                    If mPERIODO.IsMesFin Then
                        BaseISR = mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANUALES.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total
                    Else
                        ' Outside month end, the month's taxable income so far (accumulated plus
                        ' this period's) is scaled to DiasProyecta days by dividing it by
                        ' DiasProyectados, which is current plus accumulated days this month.
                        ' With Double arithmetic, a DiasProyectados of zero gives Infinity or NaN
                        ' rather than an exception.
                        BaseISR = (mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANUALES.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total) / DiasProyectados * DiasProyecta
                    End If

                    ' A captured PGR1 becomes the base outright and replaces the projected or
                    ' month-end base, including PSGR and the accumulations.
                    If .Item("PGR1").Capturado Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        BaseISR = .Item("PGR1").Total
                    End If

                    ' The tables are looked up by the base after any PGR1 capture. Table 113
                    ' supplies the lower limit, the fixed fee and the excess percentage; table 115
                    ' supplies the credit through its CuotaFija.
                    Imptbl = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseISR)
                    TbSUBS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseISR)
                    TbCRED = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseISR)
                    LimInferior = Imptbl.LimiteInferior
                    CuotaFija = Imptbl.CuotaFija
                    PorcentajeExcedente = Imptbl.Excedente / 100
                    ' Worked example: base 10000, lower limit 8000, Excedente 20 gives a marginal
                    ' tax of 2000 * 0.20 = 400; adding a fixed fee of 500 gives a gross tax of
                    ' 900.
                    ImpuestoMarginal = (BaseISR - LimInferior) * PorcentajeExcedente
                    Credito = TbCRED.CuotaFija

                    ImpuestoBruto = ImpuestoMarginal + CuotaFija

                    ' At month end, tax already withheld this month (accumulated IMP1) is
                    ' subtracted. Otherwise the projected monthly tax is scaled to the current
                    ' days, e.g. 900 / 30 * 15 = 450.
                    If mPERIODO.IsMesFin = True Then
                        ImpuestoBruto = ImpuestoBruto - mANUALES.Item("IMP1").AcumuladoMensual
                    Else
                        ImpuestoBruto = ImpuestoBruto / DiasProyecta * DiasActuales
                    End If

                    .Item("IMP1").Total = ImpuestoBruto

                    ' A captured IMP1 is applied after the computation, so it replaces the
                    ' computed tax.
                    If .Item("IMP1").Capturado = True Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    End If

                    .Item("SUBS").Total = 0

                    ' The credit is prorated like the tax. At month end, the accumulated credit is
                    ' subtracted and the rest is spread by mPERIODO.Dias; otherwise it is scaled
                    ' from DiasProyecta, e.g. 300 / 30 * 15 = 150.
                    ImpuestoNeto = Credito

                    If mPERIODO.IsMesFin = True Then
                        ImpuestoNeto = ImpuestoNeto - mANUALES.Item("CRED").AcumuladoMensual
                        ''busca que se distribuya de acuerdo al numero de secuencias en el mes
                        ImpuestoNeto = ImpuestoNeto / mPERIODO.Dias * DiasActuales
                    Else
                        ImpuestoNeto = ImpuestoNeto / DiasProyecta * DiasActuales
                    End If
                    .Item("CRED").Total = ImpuestoNeto

                    If .Item("CRED").Capturado = True Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    End If
                Else
                    .Item("IMP1").Total = 0
                    .Item("SUBS").Total = 0
                    .Item("CRED").Total = 0
                End If


                ' The sign of IMP1 minus CRED chooses the concept: a positive net goes to 51, a
                ' negative net goes to 51A as a negative amount. When the net is exactly zero,
                ' neither is written, and both keep their earlier values.
                Dim NetoISR As Double = .Item("IMP1").Total - .Item("CRED").Total
                If NetoISR > 0 Then
                    .Item("51").Total = NetoISR
                    .Item("51A").Total = 0
                ElseIf NetoISR < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = NetoISR
                End If
                ' 09 feb 2007
                '  Este codigo contempla el ISR subsidiado como ISR a favor (concepto 800)
                If (mPERIODO.IsMesFin) And (.Item("PERC").Total > 0) Then
                    ' The month-end correction runs only when PERC is positive. FinDeMesDias is
                    ' the calendar length of the month containing the period start, e.g. 29 for
                    ' February of a leap year.
                    Dim FinDeMesDias As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    Dim AcumDias As Double = 0
                    '   Acumula dias pagados (suma y resta)
                    AcumDias += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total
                    ' Absences and incapacity days are subtracted. DINCAP is taken by its
                    ' magnitude, so either sign reduces the count, e.g. 15 - (1 + 2) = 12. Unlike
                    ' DiasActuales, this count leaves out DIASC, DVAA and SEPVA.
                    AcumDias = AcumDias - (.Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total))

                    AcumDias += mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                    AcumDias = AcumDias - (mANUALES.Item("DAUS").AcumuladoMensual + IIf(mANUALES.Item("DINCAP").AcumuladoMensual < 0, mANUALES.Item("DINCAP").AcumuladoMensual * -1, mANUALES.Item("DINCAP").AcumuladoMensual))

                    ' A negative IMP1 is handled by the worker's Aplica_Dev_ISR flag. With the
                    ' flag set, the tax is moved to 800 as a positive amount, 51 is cleared, and
                    ' 51A becomes the credit prorated by paid days and negated, e.g. 300 / 30 * 15
                    ' gives -150. Without the flag, the negative tax is dropped, and IMP1, CRED,
                    ' 51 and 51A are all zeroed.
                    If mTRABAJADOR.Aplica_Dev_ISR And (.Item("IMP1").Total < 0) Then

                        .Item("800").Total = (.Item("IMP1").Total) * -1
                        .Item("51").Total = 0
                        '' 07/09/2016   ISR proporciona por dias ismt-714
                        .Item("51A").Total = (.Item("CRED").Total / FinDeMesDias * AcumDias) * -1
                        If .Item("PERC").Total <= 0 Then
                            .Item("IMP1").Total = 0
                            .Item("CRED").Total = 0
                            .Item("800").Total = 0
                        End If
                    ElseIf (mTRABAJADOR.Aplica_Dev_ISR = False) And (.Item("IMP1").Total < 0) Then
                        '' 07/09/2016  ismt-713 se asigna 0 al cambias el periodo a mensual
                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                        .Item("51").Total = 0
                        .Item("51A").Total = 0
                    End If
                End If


                ' Captures of 51 and 51A are applied last, so they override every computed value.
                ' 51A is checked second, so if both are captured, 51A wins and 51 is zeroed.
                If .Item("51").Capturado Then
                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0
                End If

                If .Item("51A").Capturado Then
                    .Item("51").Total = 0
                    .Item("51A").Total = .Item("51A").Cap1
                End If

            End With
        Catch ex As Exception
            ' The worker's Clave is included so a failure can be traced to one employee.
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Public Overridable Function d_51_ISPT_Proyecta(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Projects the month by assuming the remaining sequences pay the same PGR1 as this one,
        ' computes the full month's tax and credit less what has already been accumulated, and
        ' divides the remainder evenly over the remaining sequences.
        Try
            'modificado 12032008  depurado
            With mCONCEPTOS
                Dim LimInferior, CuotaFija, PorcentajeExcedente, ImpuestoMarginal As Double
                Dim Credito As Double


                Dim Imptbl As CLS_TABLAS_IMPUESTOS
                Dim TbSUBS As CLS_TABLAS_IMPUESTOS
                Dim TbCRED As CLS_TABLAS_IMPUESTOS

                ' numSec counts the remaining sequences including the current one, e.g. 4 in the
                ' month with the current being 2 gives 3. It is floored at 1 so the later
                ' divisions never use zero or a negative number.
                Dim numSec As Integer = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                If numSec <= 0 Then numSec = 1

                Dim BaseISR As Double
                If .Item("PGR1").Capturado Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    BaseISR = .Item("PGR1").Total
                Else
                    ' Worked example: a PGR1 of 2000 times 3 remaining sequences, plus 2000
                    ' already accumulated, gives a base of 8000.
                    BaseISR = (.Item("PGR1").Total * numSec) + mANUALES.Item("PGR1").AcumuladoMensual
                End If

                ' The test uses PGR1's Total, which is Cap1 when captured, rather than the
                ' projected base, so a period without its own taxable income gets no tax even if
                ' the month has some.
                If .Item("PGR1").Total > 0 Then

                    Imptbl = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseISR)
                    TbSUBS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseISR)
                    TbCRED = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseISR)

                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    Else
                        LimInferior = Imptbl.LimiteInferior
                        CuotaFija = Imptbl.CuotaFija
                        PorcentajeExcedente = Imptbl.Excedente / 100
                        ImpuestoMarginal = (BaseISR - LimInferior) * PorcentajeExcedente
                        ' The tax for the whole projected month, less the tax already withheld
                        ' this month.
                        .Item("IMP1").Total = (ImpuestoMarginal + CuotaFija) - mANUALES.Item("IMP1").AcumuladoMensual
                    End If

                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else
                        Credito = TbCRED.CuotaFija
                        .Item("CRED").Total = Credito - mANUALES.Item("CRED").AcumuladoMensual
                    End If

                    ' The remaining tax and credit are split evenly among the remaining sequences,
                    ' e.g. 900 / 3 = 300. This division also applies to captured IMP1 and CRED
                    ' values.
                    .Item("IMP1").Total = .Item("IMP1").Total / numSec
                    .Item("CRED").Total = .Item("CRED").Total / numSec
                Else
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                    .Item("SUBS").Total = 0
                End If


                ' Same split as in d_51_ISPT_: the sign chooses 51 or 51A, and a zero net leaves
                ' both unchanged.
                Dim NetoISR As Double = .Item("IMP1").Total - .Item("CRED").Total
                If NetoISR > 0 Then
                    .Item("51").Total = NetoISR
                    .Item("51A").Total = 0
                ElseIf NetoISR < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = NetoISR
                End If


                If .Item("51").Capturado Then
                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0
                End If

                ' 51A is applied after 51, so when both are captured, 51A wins.
                If .Item("51A").Capturado Then
                    .Item("51A").Total = .Item("51A").Cap1
                    .Item("51").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal Operacion As String)
        ' Passes everything, including Operacion, to MOD_FUNCIONES.CalculaISRNominaIncisoCMixto.
        Try
            'modificado 12032008  depurado
            MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function


    Public Overridable Function d_51_ISPT_SegunTabla(mTRABAJADOR As CLS_TRABAJADORc,
                                                     mPERIODO As CLS_PERIODO,
                                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Delegates to the table-based calculation, which receives no monthly accumulations.
        Try
            MOD_FUNCIONES.CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function
    'ismt-713 ---------------------------------------------- INICIO DE LA IMPLEMENTACION DE LOS CONCEPTOS PARA EL AJUSTE ISR---------------------------------------
    Public Function d_51C_ISR_INDEM_(mTRABAJADOR As CLS_TRABAJADORc,
                                     mPERIODO As CLS_PERIODO,
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      mSALDOS As CLS_SALDOS_COLLECTION,
                                      mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Takes only a captured amount, and forces both Exento and Gravado to zero regardless of
        ' Total.
        Try
            With mCONCEPTOS
                If .Item("51C").Capturado Then
                    .Item("51C").Total = .Item("51C").Cap1
                End If

                .Item("51C").Exento = 0
                .Item("51C").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR As CLS_TRABAJADORc,
                                             mPERIODO As CLS_PERIODO,
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             mSALDOS As CLS_SALDOS_COLLECTION,
                                             mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Same pattern as 51C for concept 51D.
        Try
            With mCONCEPTOS
                If .Item("51D").Capturado Then
                    .Item("51D").Total = .Item("51D").Cap1
                End If

                .Item("51D").Exento = 0
                .Item("51D").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51x_REGLAMENTO_86_( _
                                            ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCPTS As CLS_COLLECTION_CONCEPTOS

        Dim SueldoDiario As Double
        Dim SalarioDiarioAcumAguinaldoSinImpv, SalarioProporcionalSinImpv, SalarioDiarioAcumAguinaldoAutoSinImpv As Double
        Dim ISRaguinaldoSinImpv As Double, ImptoPromXdia As Double
        Dim isr86_51B, isr86_21, isr86_29 As Double
        Dim DiasARVactAuto As Integer

        Dim ISRsinPTU_Bimp As New CLS_IMPUESTOS()
        Dim ISRconPTU_auto_Bimp As New CLS_IMPUESTOS()
        Dim ISRprima14_Bimp As New CLS_IMPUESTOS()

        ' Applies regulation 86 to concepts 30, 21 and 29. It taxes 30 days of salary alone, then
        ' taxes that salary plus the concept's monthly share (amount / 365 * 30). It divides the
        ' extra tax by that share to get a rate, and applies the rate to the full amount.
        Try
            mCPTS = mCONCEPTOS
            DiasARVactAuto = 30
            ' Despite its name, SueldoDiario holds the daily salary times 30, e.g. 300 * 30 =
            ' 9000. Its tax is the baseline that each part subtracts.
            SueldoDiario = mTRABAJADOR.SueldoDiario * DiasARVactAuto

            ISRsinPTU_Bimp.CalculoReglamento113SinSubsEmp_(SueldoDiario)

            ' For concept 30, only the taxable part (Total minus EX30) is used, and a captured 51B
            ' skips the computation. Worked example: 3650 gives a share of 300; an extra tax of 30
            ' gives a rate of 0.10 and an ISR of 365.
            If mCPTS.Item("30").Reglamento = 86 Then
                If mCPTS.Item("51B").Capturado Then
                    isr86_51B = mCPTS.Item("51B").Cap1
                Else
                    'Part 51B 
                    SalarioDiarioAcumAguinaldoSinImpv = (mCPTS.Item("30").Total - mCPTS.Item("EX30").Total)
                    SalarioProporcionalSinImpv = SalarioDiarioAcumAguinaldoSinImpv / 365 * DiasARVactAuto

                    SalarioDiarioAcumAguinaldoAutoSinImpv = SueldoDiario + SalarioProporcionalSinImpv

                    ISRconPTU_auto_Bimp.CalculoReglamento113SinSubsEmp_(SalarioDiarioAcumAguinaldoAutoSinImpv)
                    ISRaguinaldoSinImpv = ISRconPTU_auto_Bimp.ISPT - ISRsinPTU_Bimp.ISPT
                    ' A zero share would make the rate a division by zero, so that part is set to
                    ' zero instead.
                    If SalarioProporcionalSinImpv <> 0 Then
                        ImptoPromXdia = ISRaguinaldoSinImpv / SalarioProporcionalSinImpv
                        isr86_51B = SalarioDiarioAcumAguinaldoSinImpv * ImptoPromXdia
                    Else
                        isr86_51B = 0
                    End If

                    ' A nonzero captured adjustment on 890Z or 590Z drops the concept 30 part.
                    If (mCPTS.Item("890Z").Capturado Or mCPTS.Item("590Z").Capturado) And (mCPTS.Item("890Z").Cap1 <> 0 Or mCPTS.Item("590Z").Cap1 <> 0) Then
                        isr86_51B = 0
                    End If
                End If
            Else
                isr86_51B = 0
            End If

            If mCPTS.Item("21").Reglamento = 86 Then
                'Part 21 
                SalarioDiarioAcumAguinaldoSinImpv = (mCPTS.Item("21").Total - mCPTS.Item("EX21").Total)
                SalarioProporcionalSinImpv = SalarioDiarioAcumAguinaldoSinImpv / 365 * DiasARVactAuto

                SalarioDiarioAcumAguinaldoAutoSinImpv = SueldoDiario + SalarioProporcionalSinImpv

                ' The same CLS_IMPUESTOS object is reused for concepts 21 and 29. Each call
                ' recalculates it from the new base before ISPT is read.
                ISRprima14_Bimp.CalculoReglamento113SinSubsEmp_(SalarioDiarioAcumAguinaldoAutoSinImpv)
                ISRaguinaldoSinImpv = ISRprima14_Bimp.ISPT - ISRsinPTU_Bimp.ISPT
                If SalarioProporcionalSinImpv <> 0 Then
                    ImptoPromXdia = ISRaguinaldoSinImpv / SalarioProporcionalSinImpv
                    isr86_21 = SalarioDiarioAcumAguinaldoSinImpv * ImptoPromXdia
                Else
                    isr86_21 = 0
                End If
            Else
                isr86_21 = 0
            End If

            If mCPTS.Item("29").Reglamento = 86 Then
                'Part29 
                SalarioDiarioAcumAguinaldoSinImpv = (mCPTS.Item("29").Total)
                SalarioProporcionalSinImpv = SalarioDiarioAcumAguinaldoSinImpv / 365 * DiasARVactAuto

                SalarioDiarioAcumAguinaldoAutoSinImpv = SueldoDiario + SalarioProporcionalSinImpv

                ISRprima14_Bimp.CalculoReglamento113SinSubsEmp_(SalarioDiarioAcumAguinaldoAutoSinImpv)
                ISRaguinaldoSinImpv = ISRprima14_Bimp.ISPT - ISRsinPTU_Bimp.ISPT
                If SalarioProporcionalSinImpv <> 0 Then
                    ImptoPromXdia = ISRaguinaldoSinImpv / SalarioProporcionalSinImpv
                    isr86_29 = SalarioDiarioAcumAguinaldoSinImpv * ImptoPromXdia
                Else
                    isr86_29 = 0
                End If
            Else
                isr86_29 = 0
            End If


            ' A captured 51B wins. Otherwise the three parts are added and the sum is floored at
            ' zero.
            If mCPTS.Item("51B").Capturado Then
                mCPTS.Item("51B").Total = mCPTS.Item("51B").Cap1
            Else
                mCPTS.Item("51B").Total = isr86_51B + isr86_21 + isr86_29
                If mCPTS.Item("51B").Total < 0 Then
                    mCPTS.Item("51B").Total = 0
                End If
            End If


            '' 19-05-2016 ----limpia variables calculadas por nomina mensual para reglamento 86------------------------------
            If (mPERIODO.IsEspecial) And mPERIODO.IsEspecial2 = False Then
                ' In special periods that are not IsEspecial2, the ISR values from the monthly
                ' calculation are cleared, so only 51B carries tax.
                mCPTS.Item("51A").Total = 0
                mCPTS.Item("51").Total = 0
                mCPTS.Item("IMP1").Total = 0
                mCPTS.Item("CRED").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try

    End Function


    Public Function d_51D_AjusteAnualIspt(mTRABAJADOR As CLS_TRABAJADORc,
                     mPERIODO As CLS_PERIODO,
                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                     mANUALES As CLS_COLLECTION_CONCEPTOS,
                     mSALDOS As CLS_SALDOS_COLLECTION,
                     mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mCPTO As CLS_CONCEPTO

            ' Turns a captured 51D into an adjustment concept by its sign: -400 gives 890Z = 400,
            ' and 250 gives 590Z = 250. A zero capture routes nothing.
            mCPTO = mCONCEPTOS.Item("51D")

            If mCPTO.Capturado Then
                If mCPTO.Cap1 <> 0 Then
                    If mCPTO.Cap1 < 0 Then
                        ' Se convierte a ingreso que se resta en el 51
                        mCONCEPTOS.Item("890Z").Total = mCPTO.Cap1 * -1
                    ElseIf mCPTO.Cap1 > 0 Then
                        ' Se convierte a descuento que se suma en el 51
                        mCONCEPTOS.Item("590Z").Total = mCPTO.Cap1
                    End If
                End If
                ' 51D is fully reset, including its captured flag, so a second call does nothing
                ' and the amount survives only in 890Z or 590Z.
                mCONCEPTOS.Item("51D").Cap1 = 0
                mCONCEPTOS.Item("51D").Cap2 = 0
                mCONCEPTOS.Item("51D").Cap3 = 0
                mCONCEPTOS.Item("51D").Total = 0
                mCONCEPTOS.Item("51D").Exento = 0
                mCONCEPTOS.Item("51D").Capturado = False
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try

    End Function
End Class
