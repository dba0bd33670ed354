' Computes per-worker payroll concepts in a shared concept collection keyed by code strings. Each
' routine reads day counts, entered amounts (Capturado, Cap1 to Cap3) and global parameters from
' gPARAMS02, then writes Total, Exento and Gravado back into that same collection. Several
' perception routines add their taxable part into the accumulators PGR1 or PSGR with +=. The tax
' routines read those accumulators along with month-to-date values from the annual collection, so
' within a pass the perceptions have to run before the tax step. Every routine catches its own
' exceptions and shows them in a MessageBox without rethrowing, so any values it had already
' written stay in the collection.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.DIOT
Imports LORVAVEX.ESPIRIT.CalculoDeImpuestos

Partial Public Class CLS_CRYSTAL_CUN2_029
    Implements I_FORMULARIO


    ''' <summary>
    ''' Computes the voucher concept 45 and its exempt part, then mirrors the exempt amount into 49
    ''' and EX49 and adds the taxable remainder to PSGR. The parameters are reference types, so the
    ''' o-prefixed locals point at the same objects and every write lands in the caller's
    ''' collections.
    ''' </summary>
    Public Function p_45_ValesDespensa(mTRABAJADOR As CLS_TRABAJADORc, _
                                       mPERIODO As CLS_PERIODO, _
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       mSALDOS As CLS_SALDOS_COLLECTION, _
                                       mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oPERIODO As CLS_PERIODO
        Dim oANUALES As CLS_COLLECTION_CONCEPTOS
        Dim SDI_UMA As Double
        Dim SDI_EXE As Double
        Dim topeDias As Double
        Dim dias_calculo As Double
        Dim limite_exe As Double
        Dim ValesDespensa As Double
        Dim vales As Double
        Dim exento As Double
        Dim diastxmes As Integer

        Try
            'Copiando referencias
            oPERIODO = mPERIODO
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oANUALES = mANUALES

            'Salario diario de UMA ó SMGdf
            SDI_UMA = IIf(oCONCEPTOS.Item("45").AplicaUma = "SI", _
                          gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' SDI_UMA (the daily rate for the day cap) is chosen by the string flag AplicaUma =
            ' "SI", while SDI_EXE (the daily rate for the exempt limit) is chosen by the separate
            ' boolean Exento_UMA, so the two rates can differ.
            SDI_EXE = IIf(mCONCEPTOS.Item("45").Exento_UMA, _
                      gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Day cap on the voucher amount. For example, a daily rate of 100 with 15 period days
            ' and 1 pending day gives 100 * 16 = 1600.
            topeDias = SDI_UMA * (oPERIODO.Dias + oCONCEPTOS.Item("DPEND").Total)

            ' Monthly exempt room is 30 days of the exempt rate minus the exempt amount already
            ' accumulated this month in EX49. For example, 100 * 30 - 1200 = 1800.
            limite_exe = (SDI_EXE * 30) - oANUALES.Item("EX49").AcumuladoMensual

            ' Once the month's exemption is used up the room would go negative, so it is floored
            ' at zero and the whole voucher becomes taxable.
            limite_exe = IIf(limite_exe <= 0, 0, limite_exe)

            ' An entered amount is used as it stands: it is neither prorated by attendance days
            ' nor capped by topeDias, and only the exempt limit applies to it.
            If oCONCEPTOS.Item("45").Capturado = True Then
                'No considera asistencia
                ValesDespensa = oCONCEPTOS.Item("45").Cap1

                If ValesDespensa > limite_exe Then
                    exento = limite_exe
                Else
                    exento = ValesDespensa
                End If
            Else
                'Dias a Pagar
                dias_calculo = (oCONCEPTOS.Item("DVIG").Total + oCONCEPTOS.Item("DVAC").Total + _
                                oCONCEPTOS.Item("SEPD").Total + oCONCEPTOS.Item("DPEND").Total)

                ' Paid days are current, vacation, separation and pending days, minus absences and
                ' plus DIASO. For example, 15 + 0 + 0 + 1 - (2 - 0) = 14.
                dias_calculo = dias_calculo - (oCONCEPTOS.Item("DAUS").Total - oCONCEPTOS.Item("DIASO").Total)

                ' A worker-specific monthly voucher value takes precedence over the global
                ' category values. It is divided by a month length and multiplied by the paid
                ' days.
                If oTRABAJADOR.Vales_Valor <> 0 Then

                    ' Vales_Mes = 0 uses the calendar length of the month in which the period
                    ' starts. Vales_Mes = 1 uses a fixed 30. For example, a value of 1000 over 30
                    ' days with 14 paid days gives 466.67.
                    If oTRABAJADOR.Vales_Mes = 0 Then
                        diastxmes = System.DateTime.DaysInMonth(Microsoft.VisualBasic.DateAndTime.Year(oPERIODO.FechaInicial), Microsoft.VisualBasic.DateAndTime.Month(oPERIODO.FechaInicial))
                    End If

                    If oTRABAJADOR.Vales_Mes = 1 Then
                        diastxmes = 30
                    End If

                    ValesDespensa = oTRABAJADOR.Vales_Valor / diastxmes * dias_calculo
                Else

                    ' Without a worker value, category "S" takes ValesDespensaSc prorated over
                    ' calendar days, and every other category takes ValesDespensaCc prorated over
                    ' 30 days.
                    If oTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        vales = gPARAMS02.ValesDespensaSc
                        diastxmes = System.DateTime.DaysInMonth(Microsoft.VisualBasic.DateAndTime.Year(oPERIODO.FechaInicial), Microsoft.VisualBasic.DateAndTime.Month(oPERIODO.FechaInicial))
                    Else
                        vales = gPARAMS02.ValesDespensaCc
                        diastxmes = 30
                    End If
                    ValesDespensa = vales / diastxmes * dias_calculo
                End If

                'Importe de vales exento y gravado
                If ValesDespensa > topeDias Then
                    ' The cap is applied only on the computed path, before the exempt split, so
                    ' the exempt part is bounded by both topeDias and limite_exe.
                    ValesDespensa = topeDias
                End If

                ' The exempt part is the smaller of the amount and the remaining monthly room. For
                ' example, an amount of 466.67 with 300 of room gives 300 exempt and 166.67
                ' taxable.
                If ValesDespensa > limite_exe Then
                    exento = limite_exe
                Else
                    exento = ValesDespensa
                End If
            End If

            ' When the amount is zero or negative nothing is written, so 45, 49 and EX49 keep
            ' whatever values they already held.
            If ValesDespensa > 0 Then
                oCONCEPTOS.Item("45").Total = ValesDespensa
                oCONCEPTOS.Item("45").Exento = exento
                oCONCEPTOS.Item("49").Total = exento
                oCONCEPTOS.Item("EX49").Total = exento
                ' PSGR is accumulated rather than assigned, so it holds the sum of every
                ' contribution made earlier in the pass plus this taxable remainder.
                oCONCEPTOS.Item("PSGR").Total += oCONCEPTOS.Item("45").Total - oCONCEPTOS.Item("45").Exento
            End If
        Catch ex As Exception
            ' oTRABAJADOR is assigned at the start of the Try block, and its Clave identifies the
            ' worker in the message.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes the voucher complement 45A as a fully taxable concept: either an entered monthly
    ''' amount prorated by paid days, or a computed 10% of the daily wage for one company and
    ''' category. It does not add to PGR1 or PSGR.
    ''' </summary>
    Public Function p_45A_ComplementoVales(mTRABAJADOR As CLS_TRABAJADORc, _
                                           mPERIODO As CLS_PERIODO, _
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           mSALDOS As CLS_SALDOS_COLLECTION, _
                                           mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mANUALES
                        With mPERIODO
                            ' Total is zeroed first, so a worker who matches neither the entered
                            ' branch nor the company branch ends with 45A = 0 rather than a stale
                            ' value.
                            mCONCEPTOS.Item("45A").Total = 0

                            Call mTRABAJADOR.LoadKardexBasico()

                            Dim diastxmes As Integer
                            ' Calendar days of the month in which the period starts. Only the
                            ' entered branch for categories other than "C" uses it.
                            diastxmes = System.DateTime.DaysInMonth(Microsoft.VisualBasic.DateAndTime.Year(mPERIODO.FechaInicial), Microsoft.VisualBasic.DateAndTime.Month(mPERIODO.FechaInicial))

                            Dim DIAS_PE As Double
                            DIAS_PE = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                            ' Paid days are current, vacation, separation and pending days, minus
                            ' absences and plus DIASO. They are the multiplier for every amount
                            ' below.
                            DIAS_PE = DIAS_PE - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DIASO").Total

                            Dim DIAS_PA As Double
                            DIAS_PA = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + _
                                     mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                            DIAS_PA = DIAS_PA - mANUALES.Item("DAUS").AcumuladoMensual + mANUALES.Item("DIASO").AcumuladoMensual

                            Dim SDI_UMA As Double
                            SDI_UMA = IIf(mCONCEPTOS.Item("45A").AplicaUma = "SI", _
                                        gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            Dim topeDias As Double
                            ' Cap for the computed amount. It is the daily UMA or minimum-wage
                            ' rate, selected by AplicaUma, multiplied by the paid days.
                            topeDias = SDI_UMA * DIAS_PE

                            ' An entered Cap1 is read as a monthly amount. Category "C" prorates
                            ' it over 30 days and the others over the calendar month. For example,
                            ' 600 / 30 * 15 = 300.
                            If mCONCEPTOS.Item("45A").Capturado Then
                                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                    mCONCEPTOS.Item("45A").Total = mCONCEPTOS.Item("45A").Cap1 / 30 * DIAS_PE
                                Else
                                    mCONCEPTOS.Item("45A").Total = mCONCEPTOS.Item("45A").Cap1 / diastxmes * DIAS_PE
                                End If
                            Else
                                'este complemento solo se calcula para la compañía 006
                                If mTRABAJADOR.ClaveCompania.Trim = "006" AndAlso mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                    SDI_UMA = IIf(mCONCEPTOS.Item("45A").AplicaUma = "SI", _
                                                gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                    topeDias = SDI_UMA * DIAS_PE


                                    ' 10% of the daily wage per paid day, capped at topeDias. For
                                    ' example, 500 * 0.1 * 15 = 750 against a cap of 100 * 15 =
                                    ' 1500 leaves 750.
                                    mCONCEPTOS.Item("45A").Total = mTRABAJADOR.SueldoDiario * 0.1 * DIAS_PE
                                    If mCONCEPTOS.Item("45A").Total > topeDias Then
                                        mCONCEPTOS.Item("45A").Total = topeDias
                                    End If

                                End If

                            End If

                            'este concepto es grabado
                            mCONCEPTOS.Item("45A").Exento = 0
                            ' Exento is forced to zero, so Gravado always equals Total for this
                            ' concept.
                            mCONCEPTOS.Item("45A").Gravado = mCONCEPTOS.Item("45A").Total - mCONCEPTOS.Item("45A").Exento
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes subsidy 46 only when the global Subsidio_Incap parameter is nonzero, using the
    ''' first nonzero entered field.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR As CLS_TRABAJADORc, _
                                            mPERIODO As CLS_PERIODO, _
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    'Pagar Subsidio
                    If gPARAMS02.Subsidio_Incap <> 0 Then
                        ' Cap1 is a day count paid at 40% of the daily wage, Cap2 a day count paid
                        ' at the full daily wage, and Cap3 a direct amount. For example, a wage of
                        ' 400 with Cap1 = 3 gives 400 * 0.4 * 3 = 480. If all three fields are
                        ' zero, Total keeps its previous value.
                        If mCONCEPTOS.Item("46").Cap1 <> 0 Then
                            mCONCEPTOS.Item("46").Total = .SueldoDiario * 0.4 * mCONCEPTOS.Item("46").Cap1
                        ElseIf mCONCEPTOS.Item("46").Cap2 <> 0 Then
                            mCONCEPTOS.Item("46").Total = .SueldoDiario * mCONCEPTOS.Item("46").Cap2
                        ElseIf mCONCEPTOS.Item("46").Cap3 <> 0 Then
                            mCONCEPTOS.Item("46").Total = mCONCEPTOS.Item("46").Cap3
                        End If

                        ' Parameter value 1 makes the whole amount taxable and value 2 makes it
                        ' wholly exempt. Any other nonzero value leaves Exento and Gravado as they
                        ' were.
                        If gPARAMS02.Subsidio_Incap = 1 Then 'Gravado
                            mCONCEPTOS.Item("46").Exento = 0
                            mCONCEPTOS.Item("46").Gravado = mCONCEPTOS.Item("46").Total
                        End If

                        If gPARAMS02.Subsidio_Incap = 2 Then 'Exento
                            mCONCEPTOS.Item("46").Exento = mCONCEPTOS.Item("46").Total
                            mCONCEPTOS.Item("46").Gravado = 0
                        End If
                    End If 'Si hay subsidio
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets adjustment 50 from the first nonzero entered field and treats it as fully taxable
    ''' salary income.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR As CLS_TRABAJADORc, _
                                            mPERIODO As CLS_PERIODO, _
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If

                ' The taxable base PGR1 is incremented here, so this routine has to run before the
                ' tax step. If all fields are zero, the previous Total is still added.
                .Item("PGR1").Total += .Item("50").Total

                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets 56B from the first nonzero of Cap1, Cap2 or Cap3 and treats it as fully taxable.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, _
                                            mPERIODO As CLS_PERIODO, _
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           mSALDOS As CLS_SALDOS_COLLECTION, _
                                           mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                'Pagar importe
                If .Item("56B").Cap1 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap3
                End If

                ' Added to PGR1 in the same way as concept 50, so it also feeds the later tax
                ' base.
                .Item("PGR1").Total += .Item("56B").Total

                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Perception adjustment 890Z takes Cap1 as its Total only when entered. Otherwise Total is
    ''' left unchanged.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(mTRABAJADOR As CLS_TRABAJADORc, _
                                         mPERIODO As CLS_PERIODO, _
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("890Z").Capturado Then
                    .Item("890Z").Total = .Item("890Z").Cap1    'Cantidad
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction adjustment 590Z takes Cap1 as its Total only when entered. Otherwise Total is left
    ''' unchanged.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(mTRABAJADOR As CLS_TRABAJADORc, _
                                         mPERIODO As CLS_PERIODO, _
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("590Z").Capturado Then
                    .Item("590Z").Total = .Item("590Z").Cap1    'Cantidad
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the withholding 51B on extraordinary payments (08A, 31, 31A) flagged with
    ''' Reglamento 86. Each payment is scaled to a monthly equivalent, and the extra tax it causes
    ''' on top of the regular monthly wage is turned into a rate that is applied to the full
    ''' payment.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR As CLS_TRABAJADORc, _
                                             mPERIODO As CLS_PERIODO, _
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim salario_diario As Double
        Dim impuestos_retenidos_ext As Double
        Dim impuestos_retenidos_ptu As Double

        Dim days As Double
        Dim nube As Double
        Dim raiz1 As Double

        Dim sueldo_mes As Double
        Dim sueldo_ext As Double
        Dim sueldo_base As Double

        Dim ISRb As New CLS_IMPUESTOS
        Dim ISRe As New CLS_IMPUESTOS
        Dim ISRet As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS
                days = System.DateTime.DaysInMonth(Microsoft.VisualBasic.DateAndTime.Year(mPERIODO.FechaInicial), Microsoft.VisualBasic.DateAndTime.Month(mPERIODO.FechaInicial))
                salario_diario = mTRABAJADOR.SueldoDiario
                ' The regular monthly wage is always 30 days of the daily wage. The tax on it
                ' (ISRb.ISPT) is the baseline that every increment below is measured against.
                sueldo_mes = salario_diario * 30

                impuestos_retenidos_ext = 0
                impuestos_retenidos_ptu = 0

                'Cálculo del Impuesto para el Salario Base SIN Días Asimilados a Salarios
                ISRb.CalculoReglamento113SinSubsEmp_(sueldo_mes)

                'Cálculo del Impuesto para el Salario Base CON Días Asimilados a Salarios
                If .Item("51B").Capturado Then
                    ' An entered 51B replaces the whole calculation.
                    .Item("51B").Total = .Item("51B").Cap1
                Else

                    If .Item("08A").Reglamento = 86 Then
                        sueldo_ext = .Item("08A").Total
                        ' Monthly equivalent of an annual amount, divided by 365 and multiplied by
                        ' 30.4. For example, 3650 becomes 304.
                        sueldo_base = sueldo_ext / 365 * 30.4
                        Dim suma As Double
                        suma = sueldo_mes + sueldo_base
                        ISRe.CalculoReglamento113SinSubsEmp_(suma)

                        ' raiz1 is the extra tax the monthly equivalent adds to the regular wage.
                        ' ISRe is recomputed for each concept, and its ISPT is read right after
                        ' each call.
                        raiz1 = ISRe.ISPT - ISRb.ISPT

                        If sueldo_base <> 0 Then
                            ' The effective rate is extra tax over monthly equivalent, applied to
                            ' the whole payment. For example, an extra tax of 30.4 on 304 gives
                            ' 0.1, and 3650 * 0.1 = 365. A zero monthly equivalent is guarded so
                            ' no division by zero occurs.
                            nube = raiz1 / sueldo_base
                            impuestos_retenidos_ext = sueldo_ext * nube
                        Else
                            impuestos_retenidos_ext = 0
                        End If
                    Else
                        impuestos_retenidos_ext = 0
                    End If

                    If .Item("31").Reglamento = 86 Then
                        ' For concept 31 only the non-exempt part (Total minus EX31) enters the
                        ' calculation.
                        sueldo_ext = .Item("31").Total - .Item("EX31").Total
                        sueldo_base = sueldo_ext / 365 * 30.4

                        Dim suma As Double
                        suma = sueldo_mes + sueldo_base
                        ISRe.CalculoReglamento113SinSubsEmp_(suma)
                        raiz1 = ISRe.ISPT - ISRb.ISPT

                        If sueldo_base <> 0 Then
                            nube = raiz1 / sueldo_base
                            impuestos_retenidos_ptu += sueldo_ext * nube
                        Else
                            impuestos_retenidos_ptu += 0
                        End If
                    Else
                        impuestos_retenidos_ptu += 0
                    End If

                    ' The 08A result is assigned to impuestos_retenidos_ext, while the 31 and 31A
                    ' results are both summed into impuestos_retenidos_ptu.
                    If .Item("31A").Reglamento = 86 Then
                        sueldo_ext = .Item("31A").Total
                        sueldo_base = sueldo_ext / 365 * 30.4

                        Dim suma As Double
                        suma = sueldo_mes + sueldo_base
                        ISRe.CalculoReglamento113SinSubsEmp_(suma)

                        raiz1 = ISRe.ISPT - ISRb.ISPT

                        If sueldo_base <> 0 Then
                            nube = raiz1 / sueldo_base
                            impuestos_retenidos_ptu += sueldo_ext * nube
                        Else
                            impuestos_retenidos_ptu += 0
                        End If
                    Else
                        impuestos_retenidos_ptu += 0
                    End If

                    ' The total withholding is the sum of both parts and is floored at zero.
                    .Item("51B").Total = impuestos_retenidos_ptu + impuestos_retenidos_ext
                    If .Item("51B").Total < 0 Then .Item("51B").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates the whole table-based calculation to MOD_FUNCIONES.CalculaISRNominaSegunTabla with
    ''' the same three collections. Any exception it raises is shown here rather than propagated.
    ''' The method is Overridable, so a derived class can replace it.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(mTRABAJADOR As CLS_TRABAJADORc, _
                                         mPERIODO As CLS_PERIODO, _
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            MOD_FUNCIONES.CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Calculo de Retenciones de Impuestos
    ''' </summary>
    ''' <param name="mTRABAJADOR">Trabajador</param>
    ''' <param name="mPERIODO">Periodo</param>
    ''' <param name="mCONCEPTOS">Conceptos</param>
    ''' <param name="mANUALES">Anuales</param>
    ''' <remarks></remarks>
    Public Overridable Function d_51_ISPT_(mTRABAJADOR As CLS_TRABAJADORc, _
                                 mPERIODO As CLS_PERIODO, _
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Computes tax IMP1 and credit CRED for the period from PGR1 and PSGR, either as a
        ' month-end true-up against month-to-date values or as a projection over DiasProyecta days
        ' prorated to the days worked. The net goes to 51 when positive or to 51A when negative.
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oPERIODO As CLS_PERIODO
        Dim oANUALES As CLS_COLLECTION_CONCEPTOS
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Try
            '---- Variables
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO
            oANUALES = mANUALES
            '------- Fin Variables

            Dim dias_calculo As Double
            Dim dias_proyecta As Double
            Dim limite_inferior As Double
            Dim cuota_fija As Double
            Dim tasa_impuesto As Double
            Dim impuesto_retenido As Double
            Dim credito_empleo As Double
            Dim base_gravable As Double
            Dim mesatrbajado As Double


            'Inicializar variables
            dias_proyecta = gPARAMS02.DiasProyecta

            '1.- Calcular días pagados y trabajados
            '--------------------------------------
            dias_calculo = oCONCEPTOS.Item("DVIG").Total + oCONCEPTOS.Item("SEPD").Total + _
                           oCONCEPTOS.Item("DPEND").Total + oCONCEPTOS.Item("DVAC").Total + _
                           oCONCEPTOS.Item("DIASC").Total
            ' Current-period days include DIASC and subtract absences. These days prorate the
            ' projection and the final amounts.
            dias_calculo = dias_calculo - oCONCEPTOS.Item("DAUS").Total

            mesatrbajado = oANUALES.Item("DVIG").AcumuladoMensual + oANUALES.Item("SEPD").AcumuladoMensual + _
           oANUALES.Item("DPEND").AcumuladoMensual + oANUALES.Item("DVAC").AcumuladoMensual + _
           oANUALES.Item("DIASC").AcumuladoMensual
            mesatrbajado = mesatrbajado - oANUALES.Item("DAUS").AcumuladoMensual

            '2.- Sí hay percepciones gravadas
            '--------------------------------
            If (oCONCEPTOS.Item("PGR1").Total + oCONCEPTOS.Item("PSGR").Total) > 0 Then 'Si hay sueldos, salario u otras gravadas

                '2.1.- Calcular la base gravable del impuesto
                If oPERIODO.IsMesFin = True Then
                    ' At month end the base is the full month actually paid: the month-to-date
                    ' PGR1 and PSGR plus this period's amounts. When dias_calculo is not positive
                    ' the base is zero.
                    base_gravable = IIf(dias_calculo > 0, _
                                        oANUALES.Item("PGR1").AcumuladoMensual + oCONCEPTOS.Item("PGR1").Total + _
                                        oANUALES.Item("PSGR").AcumuladoMensual + oCONCEPTOS.Item("PSGR").Total, 0)
                Else
                    ' Otherwise the month-to-date income is scaled to a daily rate and projected.
                    ' For example, (0 + 7500) / 15 * 30.4 = 15200. IIf evaluates both arguments,
                    ' so the Double division still runs when dias_calculo is zero; it raises no
                    ' exception and its result is discarded.
                    base_gravable = IIf(dias_calculo > 0, _
                                        (oANUALES.Item("PGR1").AcumuladoMensual + oCONCEPTOS.Item("PGR1").Total + _
                                        oANUALES.Item("PSGR").AcumuladoMensual + oCONCEPTOS.Item("PSGR").Total) / _
                                        dias_calculo * dias_proyecta, 0)
                End If


                'Si capturo base del impuesto
                If oCONCEPTOS.Item("PGR1").Cap1 <> 0 Then
                    ' The first nonzero entered base overrides both the projected base and the
                    ' PGR1 total.
                    oCONCEPTOS.Item("PGR1").Total = oCONCEPTOS.Item("PGR1").Cap1
                    base_gravable = oCONCEPTOS.Item("PGR1").Total
                ElseIf oCONCEPTOS.Item("PGR1").Cap2 <> 0 Then
                    oCONCEPTOS.Item("PGR1").Total = oCONCEPTOS.Item("PGR1").Cap2
                    base_gravable = oCONCEPTOS.Item("PGR1").Total
                ElseIf oCONCEPTOS.Item("PGR1").Cap3 <> 0 Then
                    oCONCEPTOS.Item("PGR1").Total = oCONCEPTOS.Item("PGR1").Cap3
                    base_gravable = oCONCEPTOS.Item("PGR1").Total
                End If


                '2.2.- Calcular Tabla de Impuestos
                '---------------------------------
                'Buscar Tabla de Impuestos
                Dim objIMP113 As CLS_TABLAS_IMPUESTOS
                ' Rows are looked up by base: the 113 row gives the tax bracket and the 115 row
                ' gives the credit.
                objIMP113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(base_gravable)

                Dim objIMP114 As CLS_TABLAS_IMPUESTOS
                objIMP114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(base_gravable)

                Dim objIMP115 As CLS_TABLAS_IMPUESTOS
                objIMP115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(base_gravable)


                'Si lo encontró en las tablas
                limite_inferior = objIMP113.LimiteInferior
                cuota_fija = objIMP113.CuotaFija
                tasa_impuesto = objIMP113.Excedente / 100

                ' Bracket tax is the excess over the lower limit times the rate, plus the fixed
                ' quota. For example, (15200 - 10000) * 0.20 + 1000 = 2040.
                impuesto_retenido = ((base_gravable - limite_inferior) * tasa_impuesto) + cuota_fija

                If oPERIODO.IsMesFin = True Then
                    ' At month end, tax already withheld this month is subtracted, so IMP1 can
                    ' come out negative.
                    impuesto_retenido = impuesto_retenido - oANUALES.Item("IMP1").AcumuladoMensual
                Else
                    ' Otherwise the projected tax is brought back to the days worked. For example,
                    ' 2040 / 30.4 * 15 = 1006.58.
                    impuesto_retenido = impuesto_retenido / dias_proyecta * dias_calculo
                End If

                'Asignar el valor calculado al concepto
                oCONCEPTOS.Item("IMP1").Total = impuesto_retenido

                'Si capturo el IMPUESTO
                If oCONCEPTOS.Item("IMP1").Capturado = True Then oCONCEPTOS.Item("IMP1").Total = oCONCEPTOS.Item("IMP1").Cap1
                ' SUBS is always reset to zero on this path.
                oCONCEPTOS.Item("SUBS").Total = 0

                '2.3.- Credito al salario
                '------------------------
                credito_empleo = objIMP115.CuotaFija

                'Ajustar el importe al periodo que se liquida
                If oPERIODO.IsMesFin = True Then
                    ' At month end the credit already applied is subtracted, and the remainder is
                    ' prorated by dias_calculo over the period's Dias.
                    credito_empleo = credito_empleo - oANUALES.Item("CRED").AcumuladoMensual
                    credito_empleo = credito_empleo / oPERIODO.Dias * dias_calculo
                Else
                    ' Otherwise the credit is prorated by dias_calculo over the projection days,
                    ' the same way as the tax.
                    credito_empleo = credito_empleo / dias_proyecta * dias_calculo
                End If

                'Asignar el valor calculado al concepto
                oCONCEPTOS.Item("CRED").Total = credito_empleo

                'Si capturo el CREDITO
                If oCONCEPTOS.Item("CRED").Capturado = True Then oCONCEPTOS.Item("CRED").Total = oCONCEPTOS.Item("CRED").Cap1
            Else
                oCONCEPTOS.Item("IMP1").Total = 0
                oCONCEPTOS.Item("SUBS").Total = 0
                oCONCEPTOS.Item("CRED").Total = 0
            End If

            '3.- Definir el tipo de impuesto a asignar (51 o 51A)
            Dim impuesto As Double

            ' The net decides the concept. For example, a tax of 1006.58 and a credit of 200 put
            ' 806.58 in 51 and 0 in 51A. A net of exactly zero leaves both 51 and 51A untouched.
            impuesto = oCONCEPTOS.Item("IMP1").Total - oCONCEPTOS.Item("CRED").Total
            If impuesto > 0 Then
                oCONCEPTOS.Item("51").Total = impuesto
                oCONCEPTOS.Item("51A").Total = 0
            ElseIf impuesto < 0 Then
                oCONCEPTOS.Item("51").Total = 0
                oCONCEPTOS.Item("51A").Total = impuesto
            End If

            'Si quincenal = mensual
            '-----------------------------------------------

            If oPERIODO.IsMesFin And oCONCEPTOS.Item("PERC").Total > 0 Then

                ' At month end with positive perceptions, negative tax is either refunded or
                ' suppressed. dias_mes is the calendar length of the month in which the period
                ' starts.
                Dim dias_mes As Integer
                dias_mes = System.DateTime.DaysInMonth(Microsoft.VisualBasic.DateAndTime.Year(oPERIODO.FechaInicial), Microsoft.VisualBasic.DateAndTime.Month(oPERIODO.FechaInicial))


                Dim dias_acumulado As Double
                dias_acumulado = 0
                dias_acumulado = oCONCEPTOS.Item("DVIG").Total + oCONCEPTOS.Item("SEPD").Total + _
                                oCONCEPTOS.Item("DPEND").Total + oCONCEPTOS.Item("DVAC").Total

                'SI HAY DIAS DE AUSENTISMO LOS QUITAMOS DE LOS DIAS PENDIENTE DE IMPUESTO
                dias_acumulado = dias_acumulado - (oCONCEPTOS.Item("DAUS").Total + _
                IIf(oCONCEPTOS.Item("DINCAP").Total < 0, oCONCEPTOS.Item("DINCAP").Total * (-1), oCONCEPTOS.Item("DINCAP").Total))

                ' Month-to-date days are current plus accumulated days, minus absences and
                ' incapacity days. Incapacity is taken as an absolute value, so a negative DINCAP
                ' still reduces the count, and DIASC is not counted here.
                dias_acumulado = dias_acumulado + (oANUALES.Item("DVIG").AcumuladoMensual + _
                oANUALES.Item("SEPD").AcumuladoMensual + oANUALES.Item("DPEND").AcumuladoMensual + _
                oANUALES.Item("DVAC").AcumuladoMensual)

                'SI HAY DIAS DE AUSENTISMO LOS QUITAMOS DE LOS DIAS PENDIENTE DE IMPUESTO
                dias_acumulado = dias_acumulado - (oANUALES.Item("DAUS").AcumuladoMensual + _
                IIf(oANUALES.Item("DINCAP").AcumuladoMensual < 0, oANUALES.Item("DINCAP").AcumuladoMensual * (-1), oANUALES.Item("DINCAP").AcumuladoMensual))


                ' For workers allowed a tax refund, a negative IMP1 is moved into 800 as a
                ' positive amount, and 51A becomes the credit prorated by month-to-date days, as a
                ' negative value.
                If mTRABAJADOR.Aplica_Dev_ISR = True And oCONCEPTOS.Item("IMP1").Total < 0 Then

                    oCONCEPTOS.Item("800").Total = oCONCEPTOS.Item("IMP1").Total * (-1)  'lo convertimos a positivo para que se sume al neto a pagar

                    oCONCEPTOS.Item("51").Total = 0

                    ' For example, a CRED of 300 with 30 month days and 30 accumulated days gives
                    ' 51A = -300.
                    oCONCEPTOS.Item("51A").Total = oCONCEPTOS.Item("CRED").Total / dias_mes * dias_acumulado * (-1)

                    If oCONCEPTOS.Item("PERC").Total <= 0 Then

                        oCONCEPTOS.Item("IMP1").Total = 0
                        oCONCEPTOS.Item("CRED").Total = 0
                        oCONCEPTOS.Item("800").Total = 0
                    End If

                ElseIf mTRABAJADOR.Aplica_Dev_ISR = False And oCONCEPTOS.Item("IMP1").Total < 0 Then

                    ' Without refund permission, a negative month-end tax clears the tax, the
                    ' credit and both withholding concepts.
                    oCONCEPTOS.Item("IMP1").Total = 0
                    oCONCEPTOS.Item("CRED").Total = 0
                    oCONCEPTOS.Item("51").Total = 0
                    oCONCEPTOS.Item("51A").Total = 0

                End If

            End If
            'Si capturo el concepto ISPT
            If oCONCEPTOS.Item("51").Capturado = True Then
                ' An entered 51 replaces the computed result and clears 51A.
                oCONCEPTOS.Item("51").Total = oCONCEPTOS.Item("51").Cap1
                oCONCEPTOS.Item("51A").Total = 0

            End If 'Si no muestra devolucion pero si Neto a pagar 

            ' This check runs last, so if both 51 and 51A are entered, the entered 51A wins and 51
            ' is zeroed.
            If oCONCEPTOS.Item("51A").Capturado = True Then
                oCONCEPTOS.Item("51").Total = 0
                oCONCEPTOS.Item("51A").Total = oCONCEPTOS.Item("51A").Cap1
            End If 'Si no muestra 722 pero si devolucion al trabajador

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Calcula el Impuesto y el Crédito de Proyección
    ''' </summary>
    ''' <param name="mTRABAJADOR">Trabajador</param>
    ''' <param name="mPERIODO">Periodo</param>
    ''' <param name="mCONCEPTOS">Conceptos</param>
    ''' <param name="mANUALES">Anuales</param>
    ''' <remarks></remarks>
    Public Overridable Function d_51_ISPT_Proyecta(mTRABAJADOR As CLS_TRABAJADORc, _
                                         mPERIODO As CLS_PERIODO, _
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         mANUALES As CLS_COLLECTION_CONCEPTOS)

        ' Projects the month's tax from PGR1 only, over the remaining sequences of the month, and
        ' spreads the unpaid remainder of tax and credit evenly over those sequences.
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oPERIODO As CLS_PERIODO
        Dim oANUALES As CLS_COLLECTION_CONCEPTOS
        Dim dias_proyecta As Integer
        Dim limite_inferior As Double
        Dim cuota_fija As Double
        Dim tasa_impuesto As Double
        Dim impuesto_retenido As Double
        Dim credito_empleo As Double
        Dim base_gravable As Double

        Try
            '---- Variables
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO
            oANUALES = mANUALES

            'Inicializar variables
            dias_proyecta = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
            ' Remaining sequences include the current one. For example, 2 sequences with the
            ' current one being the 1st gives 2 - 1 + 1 = 2. The value is floored at 1 so the
            ' divisions below stay valid.
            If dias_proyecta <= 0 Then dias_proyecta = 1


            '1.- Calcular base gravable y tabla de impuestos
            '----------------------------------------------
            If oCONCEPTOS.Item("PGR1").Capturado Then
                oCONCEPTOS.Item("PGR1").Total = oCONCEPTOS.Item("PGR1").Cap1
                base_gravable = oCONCEPTOS.Item("PGR1").Total
            Else
                ' The projected month is this period's base times the remaining sequences plus
                ' what was already accumulated. For example, 5000 * 2 + 5000 = 15000.
                base_gravable = oCONCEPTOS.Item("PGR1").Total * dias_proyecta + oANUALES.Item("PGR1").AcumuladoMensual
            End If

            ' Only PGR1 is tested, so PSGR income alone produces no tax on this path.
            If oCONCEPTOS.Item("PGR1").Total > 0 Then

                Dim objIMP113 As CLS_TABLAS_IMPUESTOS
                objIMP113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(base_gravable)

                Dim objIMP114 As CLS_TABLAS_IMPUESTOS
                objIMP114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(base_gravable)

                Dim objIMP115 As CLS_TABLAS_IMPUESTOS
                objIMP115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(base_gravable)

                '2.- Calcular el Impuesto
                '------------------------
                If oCONCEPTOS.Item("IMP1").Capturado Then
                    oCONCEPTOS.Item("IMP1").Total = oCONCEPTOS.Item("IMP1").Cap1
                Else
                    limite_inferior = objIMP113.LimiteInferior
                    cuota_fija = objIMP113.CuotaFija
                    tasa_impuesto = objIMP113.Excedente / 100

                    impuesto_retenido = ((base_gravable - limite_inferior) * tasa_impuesto) + cuota_fija
                    ' The month tax minus tax already withheld is what remains to collect.
                    oCONCEPTOS.Item("IMP1").Total = impuesto_retenido - oANUALES.Item("IMP1").AcumuladoMensual
                End If

                '3.- Calcular el Credito
                '-----------------------
                'NO TOCAR ESTA PARTE
                If oCONCEPTOS.Item("CRED").Capturado Then
                    oCONCEPTOS.Item("CRED").Total = oCONCEPTOS.Item("CRED").Cap1
                Else
                    credito_empleo = objIMP115.CuotaFija
                    'Ajustar el importe al periodo que se liquida
                    oCONCEPTOS.Item("CRED").Total = credito_empleo - oANUALES.Item("CRED").AcumuladoMensual
                End If

                ' Both the computed and the entered values are divided by the remaining sequences.
                ' For example, (2000 - 600) / 2 = 700 this period.
                oCONCEPTOS.Item("IMP1").Total = oCONCEPTOS.Item("IMP1").Total / dias_proyecta
                oCONCEPTOS.Item("CRED").Total = oCONCEPTOS.Item("CRED").Total / dias_proyecta
            Else
                oCONCEPTOS.Item("IMP1").Total = 0
                oCONCEPTOS.Item("CRED").Total = 0
                oCONCEPTOS.Item("SUBS").Total = 0
            End If

            '4.-Definir el tipo de impuesto a descontar (51 o 51A)
            Dim impuesto As Double

            ' A positive net goes to 51 and a negative net to 51A. A net of zero leaves both
            ' unchanged.
            impuesto = oCONCEPTOS.Item("IMP1").Total - oCONCEPTOS.Item("CRED").Total
            If impuesto > 0 Then
                oCONCEPTOS.Item("51").Total = impuesto
                oCONCEPTOS.Item("51A").Total = 0
            ElseIf impuesto < 0 Then
                oCONCEPTOS.Item("51").Total = 0
                oCONCEPTOS.Item("51A").Total = impuesto
            End If

            '5.- Aplicar Impuesto
            If oCONCEPTOS.Item("51").Capturado Then
                ' The first nonzero entered field wins. If all three are zero, the computed 51
                ' stays, but 51A is still cleared.
                If oCONCEPTOS.Item("51").Cap1 <> 0 Then
                    oCONCEPTOS.Item("51").Total = oCONCEPTOS.Item("51").Cap1
                ElseIf oCONCEPTOS.Item("51").Cap2 <> 0 Then
                    oCONCEPTOS.Item("51").Total = oCONCEPTOS.Item("51").Cap2
                ElseIf oCONCEPTOS.Item("51").Cap3 <> 0 Then
                    oCONCEPTOS.Item("51").Total = oCONCEPTOS.Item("51").Cap3
                End If
                oCONCEPTOS.Item("51A").Total = 0
            End If

            '6.- Acreditar Impuesto
            If oCONCEPTOS.Item("51A").Capturado Then
                ' Checked after 51, so an entered 51A overrides an entered 51 and clears it.
                If oCONCEPTOS.Item("51A").Cap1 <> 0 Then
                    oCONCEPTOS.Item("51A").Total = oCONCEPTOS.Item("51A").Cap1
                ElseIf oCONCEPTOS.Item("51A").Cap2 <> 0 Then
                    oCONCEPTOS.Item("51A").Total = oCONCEPTOS.Item("51A").Cap2
                ElseIf oCONCEPTOS.Item("51A").Cap3 <> 0 Then
                    oCONCEPTOS.Item("51A").Total = oCONCEPTOS.Item("51A").Cap3
                End If
                oCONCEPTOS.Item("51").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Calcula el Impuesto y el Crédito de Proyección
    ''' </summary>
    ''' <param name="mTRABAJADOR">Trabajador</param>
    ''' <param name="mPERIODO">Periodo</param>
    ''' <param name="mCONCEPTOS">Conceptos</param>
    ''' <param name="mANUALES">Anuales</param>
    ''' <remarks></remarks>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR As CLS_TRABAJADORc,
                                         mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal Operacion As String)

        ' Passes all four collections and Operacion unchanged to
        ' MOD_FUNCIONES.CalculaISRNominaIncisoCMixto and only reports its exceptions.
        Try
            MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)


        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function

End Class
