' Computes withholding-style deduction concepts in a CLS_COLLECTION_CONCEPTOS keyed by concept
' codes such as "51", "51A", "51B" and "51C". Each method reads totals already in the collection,
' sometimes runs bracket tables from CLS_TABLAS_IMPUESTOS or CLS_IMPUESTOS, and writes Total (and
' sometimes Saldo, Exento or Gravado) back into the same collection, so later formulas see earlier
' results. Captured values Cap1, Cap2 and Cap3 override computed ones; a nonzero Double tests
' True, so the first nonzero capture wins. Several methods write the same concept (51B, 51C and
' 51E each have more than one writer), so which methods run and in what order decides the final
' value. Errors are shown in a message box and not rethrown.
Imports LORVAVEX.ESPIRIT.CONSTANTES

Partial Public Class CLS_RENBERO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Projects the period's taxable amount to a Dias-length base, runs three bracket tables on it,
    ''' and scales each table result back to the period by Resultado / Dias * TotalPercepciones.
    ''' Writes IMP1, SUBS, SUBN, CRED, 51 and 51A. Captures on PGR1, IMP1, CRED, 51 and 51A override
    ''' computed values.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mTRA As CLS_TRABAJADORc

        Try
            ' mTRA is set first so the error message in the Catch can show the worker's Clave.
            mTRA = mTRABAJADOR
            With mCONCEPTOS
                Dim LimiteInferior As Double
                Dim Cuota As Double
                Dim Porcentaje As Double
                Dim Resultado As Double

                Dim LimiteInferiorSUBS As Double
                Dim CuotaSUBS As Double
                Dim PorcentajeSUBS As Double
                Dim Resultado2 As Double

                Dim ResultadoSUBS As Double
                Dim ResultadoSUBN As Double

                Dim ImpuestoRet As Double

                Dim Dias As Double = gPARAMS02.DiasProyecta
                ' Dias is 30.4166 for everything below; the parameter value read on the line above
                ' is replaced.
                Dias = 30.4166

                Dim TotalPercepciones As Double
                ' DNOM plus DPEND is the period amount used both to project PGR1 up to Dias and to
                ' scale each result back down.
                TotalPercepciones = (.Item("DNOM").Total + .Item("DPEND").Total)

                Dim BaseFactor As Double
                ' The period's taxable amount is projected to a Dias-length base for the tables.
                ' With PGR1 1500, TotalPercepciones 15 and Dias 30.4166, BaseFactor is 1500 / 15 *
                ' 30.4166 = 3041.66. A zero TotalPercepciones sets BaseFactor to 0 below.
                BaseFactor = (.Item("PGR1").Total / TotalPercepciones * Dias) 'SI GRAVADO LUNES MIERCOLES Y VIERNES EL FACTOR SE SACA CON ESTE GRAVADO  31/10/2013


                ' A nonzero capture on PGR1 replaces PGR1's Total in the collection, not only the
                ' local base, so later formulas reading PGR1 see the captured value.
                If .Item("PGR1").Cap1 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1

                    BaseFactor = (.Item("PGR1").Total / TotalPercepciones * Dias)
                ElseIf .Item("PGR1").Cap2 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap2

                    BaseFactor = (.Item("PGR1").Total / TotalPercepciones * Dias)
                ElseIf .Item("PGR1").Cap3 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap3

                    BaseFactor = (.Item("PGR1").Total / TotalPercepciones * Dias)
                End If
                ' Guards the division by zero above: with no DNOM or DPEND the tables are queried
                ' with a base of 0.
                If TotalPercepciones = 0 Then BaseFactor = 0


                Dim TablaIsr113 As CLS_TABLAS_IMPUESTOS
                ' All three tables are looked up with the same projected base; 113 feeds IMP1, 114
                ' feeds SUBS and SUBN, and 115 feeds CRED.
                TablaIsr113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseFactor)

                Dim TablaIsr114 As CLS_TABLAS_IMPUESTOS
                TablaIsr114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseFactor)


                Dim TablaIsr115 As CLS_TABLAS_IMPUESTOS
                TablaIsr115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseFactor)


                LimiteInferior = TablaIsr113.LimiteInferior
                Cuota = TablaIsr113.CuotaFija
                Porcentaje = TablaIsr113.Excedente / 100

                ' Example: with BaseFactor 3041.66, LimiteInferior 2700, Excedente 10 and
                ' CuotaFija 200, Resultado is 341.66 * 0.10 + 200 = 234.166.
                Resultado = (BaseFactor - LimiteInferior) * Porcentaje + Cuota

                ' Scales the projected amount back to the period: 234.166 / 30.4166 * 15 is about
                ' 115.48.
                .Item("IMP1").Total = Resultado / Dias * TotalPercepciones
                ' The IMP1 override applies only when IMP1 is flagged Capturado; if all three
                ' captures are zero the computed value stays.
                If (.Item("IMP1").Capturado) Then
                    If .Item("IMP1").Cap1 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    ElseIf .Item("IMP1").Cap2 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap2
                    ElseIf .Item("IMP1").Cap3 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap3
                    End If
                End If



                ' Bracket values from table 114 are combined below with the rate from table 113.
                LimiteInferiorSUBS = TablaIsr114.LimiteInferior
                CuotaSUBS = TablaIsr114.CuotaFija
                PorcentajeSUBS = TablaIsr114.Excedente / 100

                ' The table-114 amount is multiplied by gPARAMS02.FactorSubcidio; the part the
                ' factor removes goes to SUBN below.
                Resultado2 = (((BaseFactor - LimiteInferiorSUBS) * Porcentaje * PorcentajeSUBS) + CuotaSUBS) * gPARAMS02.FactorSubcidio

                ' Resultado2 is scaled back to the period the same way as IMP1.
                ResultadoSUBS = (Resultado2 / Dias * TotalPercepciones)
                .Item("SUBS").Total = ResultadoSUBS

                ' Because Resultado2 is the inner amount times FactorSubcidio, SUBN is the inner
                ' amount times (1 - FactorSubcidio), scaled to the period, so SUBS + SUBN equals
                ' the unfactored amount for the period.
                ResultadoSUBN = (((BaseFactor - LimiteInferiorSUBS) * Porcentaje * PorcentajeSUBS) + CuotaSUBS - Resultado2) / Dias * TotalPercepciones
                .Item("SUBN").Total = ResultadoSUBN

                Dim ResultadoCreditoSalario As Double
                ' Only the fixed quota of table 115 is used; there is no excess-over-limit part.
                ResultadoCreditoSalario = TablaIsr115.CuotaFija

                .Item("CRED").Total = ResultadoCreditoSalario / Dias * TotalPercepciones

                ' CRED captures are applied whether or not CRED is flagged Capturado.
                If .Item("CRED").Cap1 Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                ElseIf .Item("CRED").Cap2 Then
                    .Item("CRED").Total = .Item("CRED").Cap2
                ElseIf .Item("CRED").Cap3 Then
                    .Item("CRED").Total = .Item("CRED").Cap3
                End If


                ' Net result is IMP1 minus SUBS and CRED, using the totals after any captures.
                ' Example: 115.48 - (40 + 90) = -14.52.
                ImpuestoRet = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)
                ' A positive net goes to 51 with 51A cleared; zero or negative goes to 51A, so the
                ' example -14.52 leaves 51 at 0 and 51A at -14.52.
                If (ImpuestoRet > 0) Then
                    .Item("51").Total = ImpuestoRet
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    .Item("51A").Total = ImpuestoRet
                End If


                ' A captured 51 replaces the net only when 51 is flagged Capturado; 51A is not
                ' touched here.
                If .Item("51").Capturado Then
                    If .Item("51").Cap1 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                End If

                ' 51A captures apply regardless of the Capturado flag, after the split above.
                If .Item("51A").Cap1 Then                     '2023
                    .Item("51A").Total = .Item("51A").Cap1
                ElseIf .Item("51A").Cap2 Then
                    .Item("51A").Total = .Item("51A").Cap2
                ElseIf .Item("51A").Cap3 Then
                    .Item("51A").Total = .Item("51A").Cap3
                End If

            End With

        Catch ex As Exception
            ' Any failure shows a message and returns; concepts already written keep their new
            ' values.
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRA.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds 51B from four concepts ("30", "08A", "21", "29") whose Reglamento is 86. Each is
    ''' spread to a 30-day share (amount / 365 * 30), the ISPT on salary plus that share is compared
    ''' with the ISPT on salary alone, and the extra per unit of share is applied as a rate to the
    ''' whole amount. In special periods it also clears 51, 51A, IMP1 and CRED.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim SUELDO As Double
        Dim SUELDIARIO As Double
        Dim PREESPCOMPL As Double
        Dim PREFINAN As Double
        Dim DIAS As Integer


        Dim Lim_sup As Double


        Dim PTUNAL As Double
        Dim ESPCOMPLNAL As Double
        Dim FINACNAL As Double
        Dim BaseISR As Double
        Dim isr_agui As Double
        Dim FactBaseISR As Double
        Dim imptu As New CLS_IMPUESTOS
        Dim imptuant As New CLS_IMPUESTOS
        Dim impagui As New CLS_IMPUESTOS



        Try
            mCON = mCONCEPTOS
            FINACNAL = 0
            ESPCOMPLNAL = 0
            PTUNAL = 0
            ' The month is fixed at 30 days for both the salary and each share below.
            DIAS = 30

            SUELDIARIO = mTRABAJADOR.SueldoDiario
            ' SUELDO is a 30-day salary; the next call computes its ISPT into imptu, the baseline
            ' subtracted in each block below.
            SUELDO = SUELDIARIO * DIAS

            '''obtiene isr anterior
            imptu.CalculoReglamento113SinSubsEmp_(SUELDO)
            '''''''''''''''''''''''''''''''''


            ''''''    inicio ptu
            If mCON.Item("30").Reglamento = 86 Then

                ' A captured 51B takes its Cap1 as the concept-30 part and skips the computation.
                If mCON.Item("51B").Capturado = True Then

                    PTUNAL = mCON.Item("51B").Cap1

                Else

                    ' Only the part of concept 30 not covered by EX30 is used.
                    Lim_sup = mCON.Item("30").Total - mCON.Item("EX30").Total  'se trajo EX30 para que funcionara el nuevo reglamento

                    ' Example: Lim_sup 3650 gives a 30-day share of 3650 / 365 * 30 = 300.
                    PTUNAL = Lim_sup / 365 * DIAS

                    BaseISR = SUELDO + PTUNAL
                    imptuant.CalculoReglamento113SinSubsEmp_(BaseISR)


                    ' Extra ISPT caused by adding the share to the monthly salary.
                    isr_agui = imptuant.ISPT - imptu.ISPT

                    If PTUNAL <> 0 Then
                        ' Example: an extra ISPT of 45 on a share of 300 gives a rate of 0.15, and
                        ' PTUNAL becomes 3650 * 0.15 = 547.5. A zero share skips the division and
                        ' yields 0.
                        FactBaseISR = isr_agui / PTUNAL
                        PTUNAL = Lim_sup * FactBaseISR
                    Else
                        PTUNAL = 0
                    End If

                    ' A captured 890Z or 590Z with a nonzero Cap1 drops the concept-30 part
                    ' entirely.
                    If ((mCON.Item("890Z").Capturado = True Or mCON.Item("590Z").Capturado = True) And (mCON.Item("890Z").Cap1 <> 0 Or mCON.Item("590Z").Cap1 <> 0)) Then
                        PTUNAL = 0
                    End If


                End If

            Else

                ' Concepts under any other Reglamento contribute nothing.
                PTUNAL = 0

            End If
            '''''''''''''''''''FIN PTU NAL''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''



            If mCON.Item("08A").Reglamento = 86 Then

                ' For 08A the full Total is used; unlike 30 and 21, no exempt amount is
                ' subtracted.
                ESPCOMPLNAL = mCON.Item("08A").Total

                ' Same 30-day share as for concept 30; PREESPCOMPL is reused below for concept 29.
                PREESPCOMPL = ESPCOMPLNAL / 365 * DIAS

                BaseISR = SUELDO + PREESPCOMPL
                ' impagui is shared by the 08A, 21 and 29 blocks; each block reads its ISPT right
                ' after its own call.
                impagui.CalculoReglamento113SinSubsEmp_(BaseISR)

                isr_agui = impagui.ISPT - imptu.ISPT

                ' A zero share would divide by zero, so the part is set to 0 instead.
                If PREESPCOMPL <> 0 Then
                    FactBaseISR = isr_agui / PREESPCOMPL
                    ESPCOMPLNAL = ESPCOMPLNAL * FactBaseISR
                Else
                    ESPCOMPLNAL = 0
                End If

            Else

                ESPCOMPLNAL = 0

            End If
            '''''''''''''''''''''''''''''''''''FIN ESPCOMPLNAL'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ''''''INICIO FINANC



            If mCON.Item("21").Reglamento = 86 Then

                ' As with concept 30, EX21 is subtracted before the share is taken.
                FINACNAL = mCON.Item("21").Total - mCON.Item("EX21").Total

                PREFINAN = FINACNAL / 365 * DIAS

                BaseISR = SUELDO + PREFINAN
                impagui.CalculoReglamento113SinSubsEmp_(BaseISR)

                isr_agui = impagui.ISPT - imptu.ISPT

                ' Same rate-from-share step as above, applied to the full non-exempt amount of 21.
                If PREFINAN <> 0 Then
                    FactBaseISR = isr_agui / PREFINAN
                    FINACNAL = FINACNAL * FactBaseISR
                Else
                    FINACNAL = 0
                End If

            Else

                FINACNAL = 0

            End If

            '''''''''''''''''''''''''''''FIN FINANC''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            ''''''''''''''''''' INICIO COMPENSACION NAL'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            Dim compensNAL As Double
            compensNAL = 0

            If mCON.Item("29").Reglamento = 86 Then

                ' Concept 29 uses its full Total, like 08A.
                compensNAL = mCON.Item("29").Total

                PREESPCOMPL = compensNAL / 365 * DIAS

                BaseISR = SUELDO + PREESPCOMPL
                impagui.CalculoReglamento113SinSubsEmp_(BaseISR)

                isr_agui = impagui.ISPT - imptu.ISPT

                ' A zero share gives 0 instead of dividing.
                If PREESPCOMPL <> 0 Then
                    FactBaseISR = isr_agui / PREESPCOMPL
                    compensNAL = compensNAL * FactBaseISR
                Else
                    compensNAL = 0
                End If

            Else

                compensNAL = 0

            End If

            '''''''''''''''''''FIN COMPENSACION NAL''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            '''''''''''''''''''AJUSTE ISPT

            If mCON.Item("51B").Capturado Then
                ' A captured 51B keeps its Cap1 as the final total, matching the value used for
                ' the concept-30 part.
                mCON.Item("51B").Total = mCON.Item("51B").Cap1
            Else
                ' The four parts are summed; a negative sum is clamped to 0.
                mCON.Item("51B").Total = PTUNAL + FINACNAL + compensNAL + ESPCOMPLNAL

                If (mCON.Item("51B").Total < 0) Then
                    mCON.Item("51B").Total = 0
                End If
            End If

            '' si es periodo especial borrar la base de empleo y el impuesto
            If (mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False) Then


                ' Special periods that are not also IsEspecial2 have these four concepts zeroed;
                ' this only has an effect if d_51_ISPT_SA_ ran earlier for the same collection.
                mCON.Item("51A").Total = 0
                mCON.Item("51").Total = 0
                mCON.Item("IMP1").Total = 0
                mCON.Item("CRED").Total = 0
            End If


        Catch ex As Exception
            ' Errors are shown and swallowed; 51B may already have been written.
            MessageBox.Show("CLS_RENBERO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets 51C either from a capture or from an effective monthly rate applied to PGR3. A negative
    ''' result is moved, with its sign flipped, into concept 800 and 51C is set to 0.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Dim DiasMes As Integer
        Dim SueldoMensual As Double
        Dim FactorISR As Double = 0
        Dim ISRImpl As Double

        Dim ImpuestoRetenido As CLS_CONCEPTO
        Dim Isr As New CLS_IMPUESTOS


        Try

            ' ImpuestoRetenido is the 51C object from the collection, so assigning its Total
            ' updates the collection directly.
            ImpuestoRetenido = mCONCEPTOS.Item("51C")
            ' Captured: first nonzero of Cap1, Cap2, Cap3 wins; all zero gives 0.
            If ImpuestoRetenido.Capturado Then
                If ImpuestoRetenido.Cap1 Then
                    ImpuestoRetenido.Total = ImpuestoRetenido.Cap1
                ElseIf ImpuestoRetenido.Cap2 Then
                    ImpuestoRetenido.Total = ImpuestoRetenido.Cap2
                ElseIf ImpuestoRetenido.Cap3 Then
                    ImpuestoRetenido.Total = ImpuestoRetenido.Cap3
                Else
                    ImpuestoRetenido.Total = 0
                End If
            Else
                ' Days in the calendar month of the period's start date. Example: a 31-day month
                ' and SueldoDiario 200 give SueldoMensual 6200.
                DiasMes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                SueldoMensual = mTRABAJADOR.SueldoDiario * DiasMes


                ''mandamos el subsidio
                Isr.CalculoReglamento113SinSubsEmp_(SueldoMensual)


                ' Effective monthly rate applied to PGR3. A zero SueldoDiario leaves the rate at
                ' 0.
                If SueldoMensual <> 0 Then FactorISR = Isr.ISPT / SueldoMensual
                ' Example: ISPT 620 on 6200 gives FactorISR 0.1, so a PGR3 of 1000 yields 100.
                ISRImpl = mCONCEPTOS.Item("PGR3").Total * FactorISR
                ' A negative rate product gives a negative ISRImpl; its absolute value goes to
                ' concept 800.
                If (ISRImpl < 0) Then
                    ''cobrar todo lo que sea negativo al subsidio entregado
                    mCONCEPTOS.Item("800").Total = ISRImpl * -1
                    ImpuestoRetenido.Total = 0
                Else
                    ImpuestoRetenido.Total = ISRImpl
                End If

            End If


        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Routes a captured 51D amount by sign: a negative Cap1 goes to 890Z as a positive Total, a
    ''' positive one to 590Z, and zero to neither. 51D is then fully reset.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim Ajuste As CLS_CONCEPTO
            Ajuste = mCONCEPTOS.Item("51D")
            If Ajuste.Capturado Then
                If Ajuste.Cap1 Then
                    ' The sign flip means 890Z always receives a positive amount.
                    If Ajuste.Cap1 < 0 Then
                        mCONCEPTOS.Item("890Z").Total = Ajuste.Cap1 * -1
                    Else
                        If Ajuste.Cap1 > 0 Then
                            mCONCEPTOS.Item("590Z").Total = Ajuste.Cap1
                        End If
                    End If
                End If
                ' Clearing captures and Capturado consumes the capture, so a second call in the
                ' same run finds Capturado False and changes nothing.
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


    ''' <summary>
    ''' Sets 51B from the first nonzero of Cap1, Cap2, Cap3 without checking Capturado; if all are
    ''' zero, the existing Total is left as is.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS
                If .Item("51B").Cap1 Then
                    mCONCEPTOS.Item("51B").Total = mCONCEPTOS.Item("51B").Cap1
                ElseIf mCONCEPTOS.Item("51B").Cap2 Then
                    mCONCEPTOS.Item("51B").Total = mCONCEPTOS.Item("51B").Cap2
                ElseIf mCONCEPTOS.Item("51B").Cap3 Then
                    mCONCEPTOS.Item("51B").Total = mCONCEPTOS.Item("51B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51C from a capture, or else draws installments from matching saldo records.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Dim mSAL As CLS_SALDOS
        Dim Saldo As Double

        Try

            ' Only Cap1 is considered here; a zero Cap1 gives 0 even if Cap2 or Cap3 are set.
            If mCONCEPTOS.Item("51C").Capturado = True Then
                If mCONCEPTOS.Item("51C").Cap1 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If

            Else
                ' With no saldos collection, 51C keeps whatever Total it had.
                If Not mSALDOS Is Nothing Then
                    For Each mSAL In mSALDOS
                        If mSAL.ClaveConcepto = "51C" Then
                            ' Remaining balance after this period's installment. Example: Saldo
                            ' 500, Descuento 200 leave 300, so Total gains 200 and Saldo becomes
                            ' 300; Saldo 150, Descuento 200 leave -50, so Total gains only 150 and
                            ' Saldo becomes 0.
                            Saldo = mSAL.Saldo - mSAL.Descuento
                            With mCONCEPTOS.Item("51C")
                                ' Total is added to, not assigned, so several 51C saldo records
                                ' accumulate; the concept's Saldo keeps only the last record's
                                ' remainder.
                                .Total += IIf(Saldo > 0, mSAL.Descuento, mSAL.Saldo)
                                mCONCEPTOS.Item("51C").Saldo = IIf(Saldo > 0, Saldo, 0)
                            End With
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' First nonzero of Cap1, Cap2, Cap3 becomes 51E's Total; if all are zero, Total is left
    ''' unchanged. Capturado is not checked.
    ''' </summary>
    Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("51E").Cap1 Then
                    .Item("51E").Total = .Item("51E").Cap1

                Else
                    If .Item("51E").Cap2 Then
                        .Item("51E").Total = .Item("51E").Cap2
                    ElseIf .Item("51E").Cap3 Then
                        .Item("51E").Total = .Item("51E").Cap3
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' When 51B is flagged Capturado, Cap1 becomes its Total even if it is zero. Exento and Gravado
    ''' are zeroed on every call.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                End If
                .Item("51B").Exento = 0
                .Item("51B").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture rule as for 51B: Cap1 is used only when Capturado, and Exento and Gravado are
    ''' always cleared.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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

    ''' <summary>
    ''' A captured 51D takes Cap1. If d_51D_AjusteAnualIspt ran earlier, its reset leaves 51D
    ''' uncaptured and this only clears the split fields.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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

    ''' <summary>
    ''' Cap1 is used only when 51E is flagged Capturado; Exento and Gravado are always zeroed.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("51E").Capturado Then
                    .Item("51E").Total = .Item("51E").Cap1
                End If
                .Item("51E").Exento = 0
                .Item("51E").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Withholds 10% of 01A. Example: 01A 10000 gives 51G 1000. There is no capture override.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                Dim retension As Double
                retension = .Item("01A").Total * 0.1
                .Item("51G").Total = retension
            End With

        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is used only when 51H is flagged Capturado; Exento and Gravado are always zeroed.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("51H").Capturado Then
                    .Item("51H").Total = .Item("51H").Cap1
                End If
                .Item("51H").Exento = 0
                .Item("51H").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is used only when 51I is flagged Capturado; Exento and Gravado are always zeroed.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("51I").Capturado Then
                    .Item("51I").Total = .Item("51I").Cap1
                End If
                .Item("51I").Exento = 0
                .Item("51I").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unless captured, 51J is 16% of 01A with a negative sign. Example: 01A 10000 gives -1600.
    ''' </summary>
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("51J").Capturado Then
                    .Item("51J").Total = .Item("51J").Cap1
                Else
                    .Item("51J").Total = .Item("01A").Total * 0.16 * -1
                End If
                .Item("51J").Exento = 0
                .Item("51J").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unless captured, 51F is two thirds of 51J with the sign flipped, so it reads 51J's current
    ''' Total and must run after d_51J_IVA_CAUSADO_HONORARIOS_. Example: 51J -1600 gives 51F about
    ''' 1066.67.
    ''' </summary>
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("51F").Capturado Then
                    .Item("51F").Total = .Item("51F").Cap1
                Else
                    .Item("51F").Total = .Item("51J").Total / 3 * 2 * -1
                End If
                .Item("51F").Exento = 0
                .Item("51F").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function

End Class
