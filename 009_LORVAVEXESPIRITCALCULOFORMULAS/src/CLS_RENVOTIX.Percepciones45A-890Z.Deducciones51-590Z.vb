' Calculates single payroll concepts for one worker and one period: the perception concepts 45A,
' 46, 50, 56B and 890Z, the deduction 590Z, and the ISR withholding concepts 51, 51A and 51B.
' Every function reads and writes entries of the shared concept collection, looked up by code, so
' the results of one step are visible to the next. The monthly accumulated collection (mANUALES)
' holds what was already paid earlier in the month, and gPARAMS02 supplies global rates and
' switches. Concepts 50 and 56B add their totals into PGR1, and the ISR functions read PGR1 as
' their taxable base, so those two must run before the ISR step. Each function catches its own
' exceptions and shows them in a message box, so the run goes on and keeps whatever totals were
' already written.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms
Imports Invert
Imports LORVAVEX.ESPIRIT.MOD_Produccion
Imports LORVAVEX.ESPIRIT.CALCULO

Partial Public Class CLS_RENVOTIX : Implements I_FORMULARIO

#Region "14.5 Sección 47 a 52A "

    ''' <summary>
    ''' Computes concept 45A by prorating an amount over the projected days of the period. When 45A
    ''' is captured, that amount is Cap1, split by worker company, branch and category. When it is
    ''' not captured, only company 006 with category C gets a value: 10% of the daily salary,
    ''' capped. No value is returned; the result is left in lConceptos("45A").
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim lPeriodo = mPERIODO
                Dim lTrabajador = mTRABAJADOR
                Dim lConceptos = mCONCEPTOS
                Dim lManuales = mANUALES

                Dim mDIAS_MES As Double
                Dim mSALARIO_DOBLE As Double

                ' *************************************************************
                '         A   R E A L I Z A R      L O S      T o t a l e  s
                ' *************************************************************
                Dim mDiasProyectados, mDiasReales As Double
                ' The total is reset first, so any company, branch or category combination that
                ' matches no branch below ends at 0 rather than keeping a stale value.
                lConceptos("45A").Total = 0
                lTrabajador.LoadKardexBasico()


                mDiasProyectados = 0
                ' This is the number of calendar days in the month where the period starts; a
                ' period beginning in a 31-day month gives 31. It is the divisor for every
                ' category other than C.
                mDias_Mes = Date.DaysInMonth(Year(lPeriodo.FechaInicial), Month(lPeriodo.FechaInicial))


                ' The projected days are the current period's DVIG, DVAC, SEPD and DPEND totals,
                ' minus DAUS, plus DIASO. For example, 15 + 0 + 0 + 0 − 2 + 1 gives 14 days.
                mDiasProyectados = lConceptos("DVIG").Total + lConceptos("DVAC").Total + lConceptos("SEPD").Total + lConceptos("DPEND").Total
                mDiasProyectados -= lConceptos("DAUS").Total
                mDiasProyectados += lConceptos("DIASO").Total


                mDiasReales = lManuales("DVIG").AcumuladoMensual + lManuales("DVAC").AcumuladoMensual + lManuales("SEPD").AcumuladoMensual + lManuales("DPEND").AcumuladoMensual
                mDiasReales -= lManuales("DAUS").AcumuladoMensual
                mDiasReales += lManuales("DIASO").AcumuladoMensual

                ' The daily base is gPARAMS02.UMA_Diario only when AplicaUma is exactly "SI". Any
                ' other value, including lower case or blanks, falls back to
                ' gPARAMS02.SalarioMinimoDf. The cap is that base times the projected days.
                mSALARIO_DOBLE = CDbl(IIf(lConceptos("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * mDiasProyectados

                ' In the captured path, category C always divides Cap1 by a fixed 30 days, and
                ' other categories divide by the calendar days of the month. With Cap1 = 3000 and
                ' 15 days, C gives 3000/30*15 = 1500. In a 31-day month a non-C worker gets
                ' 3000/31*15 ≈ 1451.61.
                If lConceptos("45A").Capturado = True Then
                    If lTrabajador.ClaveCompania.Trim() = "001" Or lTrabajador.ClaveCompania.Trim() = "004" Then
                        If lTrabajador.CategoriaFactor.Trim = "C" Then
                            lConceptos("45A").Total = lConceptos("45A").Cap1 / 30 * mDiasProyectados
                        Else
                            lConceptos("45A").Total = lConceptos("45A").Cap1 / mDias_Mes * mDiasProyectados
                        End If
                    End If
                    If lTrabajador.ClaveCompania.Trim() = "005" And lTrabajador.ClaveSucursal.Trim() = "005" Then
                        If lTrabajador.CategoriaFactor.Trim = "C" Then
                            lConceptos("45A").Total = lConceptos("45A").Cap1 / 30 * mDiasProyectados
                        Else
                            lConceptos("45A").Total = lConceptos("45A").Cap1 / mDias_Mes * mDiasProyectados
                        End If
                    End If
                    If lTrabajador.ClaveCompania.Trim() = "005" And lTrabajador.ClaveSucursal.Trim() = "012" Then
                        If lTrabajador.CategoriaFactor.Trim = "C" Then
                            lConceptos("45A").Total = lConceptos("45A").Cap1 / 30 * mDiasProyectados
                        Else
                            lConceptos("45A").Total = lConceptos("45A").Cap1 / mDias_Mes * mDiasProyectados
                        End If
                    End If
                    If lTrabajador.ClaveCompania.Trim() = "002" Or lTrabajador.ClaveCompania.Trim() = "003" Then
                        If lTrabajador.CategoriaFactor.Trim = "C" Then
                            lConceptos("45A").Total = lConceptos("45A").Cap1 / 30 * mDiasProyectados
                        Else
                            lConceptos("45A").Total = lConceptos("45A").Cap1 / mDias_Mes * mDiasProyectados
                        End If
                    End If
                    '****se salen los que no se corren en quincena
                    If lTrabajador.ClaveCompania.Trim() = "006" AndAlso lTrabajador.CategoriaFactor.Trim = "S" Then
                        ' For company 006 in the captured path, only category S is prorated, and
                        ' it uses calendar days. A captured 006 worker in category C matches
                        ' nothing here and keeps 0.
                        lConceptos("45A").Total = lConceptos("45A").Cap1 / mDias_Mes * mDiasProyectados
                    End If
                Else
                    ' In the uncaptured path, only company 006 in category C is calculated. For
                    ' example, with SueldoDiario = 500 and 15 days, 500*0.1*15 = 750. If the daily
                    ' base were 40, the cap would be 600 and the total would be cut to 600.
                    If lTrabajador.ClaveCompania.Trim() = "006" AndAlso lTrabajador.CategoriaFactor.Trim = "C" Then

                        mSALARIO_DOBLE = CDbl(IIf(lConceptos("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * mDiasProyectados
                        ' Math.Round with zero digits rounds to a whole amount using .NET's
                        ' default to-even rule for midpoints. So the cap is compared as a whole
                        ' number.
                        mSALARIO_DOBLE = Math.Round(mSALARIO_DOBLE, 0)



                        lConceptos("45A").Total = lTrabajador.SueldoDiario * 0.1 * mDiasProyectados
                        If lConceptos("45A").Total > mSALARIO_DOBLE Then
                            lConceptos("45A").Total = mSALARIO_DOBLE
                        End If
                    End If
                End If


                ' The whole amount is treated as taxable: Exento is 0, so Gravado always equals
                ' Total.
                lConceptos("45A").Exento = 0
                lConceptos("45A").Gravado = lConceptos("45A").Total - lConceptos("45A").Exento
            End With
        Catch ex As Exception
            ' Errors are only displayed, never rethrown, so a failure leaves 45A at whatever was
            ' already assigned, possibly the 0 set above.
            MessageBox.Show("p_45A_ComplementoVales : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 46 from the first non-zero capture field, in order Cap1, Cap2, Cap3. When
    ''' gPARAMS02.Subsidio_Incap is 0, nothing is touched at all.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim lTrabajador = mTRABAJADOR

                ' Subsidio_Incap 1 makes the amount fully taxable, and 2 makes it fully exempt.
                ' Any other non-zero value computes Total but leaves Exento and Gravado as they
                ' already were.
                If gPARAMS02.Subsidio_Incap <> 0 Then
                    ' Cap1 is a day count paid at 40% of the daily salary: 400*0.4*3 = 480. Cap2
                    ' is a day count at full daily salary: 400*3 = 1200. Cap3 is a fixed amount
                    ' used as is. If all three are 0, Total keeps its previous value.
                    If mConceptos("46").Cap1 <> 0 Then
                        mConceptos("46").Total = lTrabajador.SueldoDiario * 0.4 * mConceptos("46").Cap1
                    ElseIf mConceptos("46").Cap2 <> 0 Then
                        mConceptos("46").Total = lTrabajador.SueldoDiario * mConceptos("46").Cap2
                    ElseIf mConceptos("46").Cap3 <> 0 Then
                        mConceptos("46").Total = mConceptos("46").Cap3
                    End If

                    If gPARAMS02.Subsidio_Incap = 1 Then
                        mConceptos("46").Exento = 0
                        mConceptos("46").Gravado = mConceptos("46").Total
                    End If
                    If gPARAMS02.Subsidio_Incap = 2 Then
                        mConceptos("46").Exento = mConceptos("46").Total
                        mConceptos("46").Gravado = 0
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes concept 50 from the first non-zero of Cap1, Cap2, Cap3 and adds it to the taxable base
    ''' PGR1. Exento is 0, so the whole amount is taxable.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mConceptos("50").Cap1 <> 0 Then
                    mConceptos("50").Total = mConceptos("50").Cap1
                ElseIf mConceptos("50").Cap2 <> 0 Then
                    mConceptos("50").Total = mConceptos("50").Cap2
                ElseIf mConceptos("50").Cap3 <> 0 Then
                    mConceptos("50").Total = mConceptos("50").Cap3
                End If

                ' The amount is added to PGR1, not assigned. Running this function twice in the
                ' same calculation counts the amount twice. If no capture field is set, whatever
                ' Total already held is added.
                mConceptos("PGR1").Total += mConceptos("50").Total

                mConceptos("50").Exento = 0
                mConceptos("50").Gravado = mConceptos("50").Total - mConceptos("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works exactly like p_50: the first non-zero capture becomes 56B's total, that total is added
    ''' to PGR1, and the amount is fully taxable. The saldo and overtime collections it receives are
    ''' not read.
    ''' </summary>
    Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If mConceptos("56B").Cap1 <> 0 Then
                    mConceptos("56B").Total = mConceptos("56B").Cap1
                ElseIf mConceptos("56B").Cap2 <> 0 Then
                    mConceptos("56B").Total = mConceptos("56B").Cap2
                ElseIf mConceptos("56B").Cap3 <> 0 Then
                    mConceptos("56B").Total = mConceptos("56B").Cap3
                End If

                mConceptos("PGR1").Total += mConceptos("56B").Total

                mConceptos("56B").Exento = 0
                mConceptos("56B").Gravado = mConceptos("56B").Total - mConceptos("56B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When 890Z is captured, its total becomes Cap1. Otherwise the total is left untouched. Exento
    ''' and Gravado are not set here.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mConceptos("890Z").Capturado Then
                    mConceptos("890Z").Total = mConceptos("890Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Mirrors p_890Z for deduction 590Z: a captured Cap1 becomes the total, and otherwise nothing
    ''' changes.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mConceptos("590Z").Capturado Then
                    mConceptos("590Z").Total = mConceptos("590Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " + ex.Message)
        End Try
    End Function
#End Region

#Region "14.6.2 Sección Impues "
    ''' <summary>
    ''' Computes concept 51B, the ISR on concepts 08A, 31 and 31A when their Reglamento is 86. It
    ''' uses an effective-rate method measured against the tax on a plain 30-day salary. A captured
    ''' 51B bypasses the whole calculation.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lConceptos As CLS_COLLECTION_CONCEPTOS
        Dim mDias_Mes, mSalarioDiario, mSalario As Double
        Dim mImpuesto_Reglamento113 As CLS_IMPUESTOS = New CLS_IMPUESTOS()

        Dim mImpuesto_ReglamentoAtrasos As CLS_IMPUESTOS = New CLS_IMPUESTOS()
        Dim mImpuesto_PTU As CLS_IMPUESTOS = New CLS_IMPUESTOS()
        Try

            lConceptos = mCONCEPTOS

            mDias_Mes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            mSalarioDiario = mTRABAJADOR.SueldoDiario
            ' The monthly salary is always 30 × SueldoDiario, whatever the month length. The base
            ' tax on this amount is computed once into mImpuesto_Reglamento113. Every concept
            ' below measures its extra tax against that base.
            mSalario = mSalarioDiario * 30


            ' =============================================================
            ' ISR CALCULO CON AGUINALDO Y ATRASOS
            ' =============================================================
            Dim mAguinaldo As Double
            Dim mCalculoConAguinaldo As Double
            Dim mIngresoGravadoMas, mTasa, mISPTMas As Double
            Dim mTotalISR_ATRASOS, mTotalISR_PTU As Double

            ' Both accumulators start at 0, so a concept whose Reglamento is not 86 adds nothing
            ' to 51B.
            mTotalISR_ATRASOS = 0
            mTotalISR_PTU = 0

            ' =============================================================
            '           I S P T   QUE LE CORRESPONDE EN EL MES ( 30 d )
            ' =============================================================
            mImpuesto_Reglamento113.CalculoReglamento113SinSubsEmp_(mSalario)

            ' =============================================================
            ' ISR A CALCULAR
            ' =============================================================
            If lConceptos("51B").Capturado = True Then
                ' Capturing 51B replaces the whole computation with Cap1, and the clamp at 0 below
                ' is also skipped.
                lConceptos("51B").Total = lConceptos("51B").Cap1
            Else

                ' The amount is spread to a monthly share, A/365*30.4, and taxed on top of the
                ' salary. The extra tax divided by that share gives a rate, and that rate is
                ' applied to the full amount. For example, A = 3650 gives a share of 304. If the
                ' extra tax is 30.40, the rate is 0.10 and the ISR is 365.
                If lConceptos("08A").Reglamento = 86 Then
                    mAguinaldo = lConceptos("08A").Total

                    mCalculoConAguinaldo = mAguinaldo / 365 * 30.4
                    mIngresoGravadoMas = mSalario + mCalculoConAguinaldo

                    ' One tax object is reused for all three concepts. Each block recomputes it
                    ' with its own income before reading ISPT, so that call must stay ahead of the
                    ' subtraction.
                    mImpuesto_ReglamentoAtrasos.CalculoReglamento113SinSubsEmp_(mIngresoGravadoMas)

                    mISPTMas = mImpuesto_ReglamentoAtrasos.ISPT - mImpuesto_Reglamento113.ISPT

                    ' The zero check keeps a 0 amount from dividing 0 by 0. Without it, the result
                    ' would be NaN.
                    If mCalculoConAguinaldo <> 0 Then
                        mTasa = mISPTMas / mCalculoConAguinaldo

                        mTotalISR_PTU = mAguinaldo * mTasa
                    Else
                        mTotalISR_PTU = 0
                    End If
                Else
                    mTotalISR_PTU = 0
                End If

                If lConceptos("31").Reglamento = 86 Then
                    Dim mSALARIO_MIXTO As Double
                    ' Concept 31 is reduced by its exempt part EX31 before the rate method is
                    ' applied. 31A below uses its total as is.
                    mSALARIO_MIXTO = lConceptos("31").Total - lConceptos("EX31").Total
                    mAguinaldo = mSALARIO_MIXTO
                    mCalculoConAguinaldo = mAguinaldo / 365 * 30.4
                    mIngresoGravadoMas = mSalario + mCalculoConAguinaldo
                    mImpuesto_ReglamentoAtrasos.CalculoReglamento113SinSubsEmp_(mIngresoGravadoMas)
                    mISPTMas = mImpuesto_ReglamentoAtrasos.ISPT - mImpuesto_Reglamento113.ISPT

                    If mCalculoConAguinaldo <> 0 Then
                        mTasa = mISPTMas / mCalculoConAguinaldo
                        mTotalISR_ATRASOS += mAguinaldo * mTasa
                    Else
                        mTotalISR_ATRASOS += 0
                    End If
                Else
                    mTotalISR_ATRASOS += 0
                End If

                ' Same rate method as for 31. The result is added to the same accumulator,
                ' mTotalISR_ATRASOS.
                If lConceptos("31A").Reglamento = 86 Then
                    mAguinaldo = lConceptos("31A").Total
                    mCalculoConAguinaldo = mAguinaldo / 365 * 30.4
                    mIngresoGravadoMas = mSalario + mCalculoConAguinaldo
                    mImpuesto_ReglamentoAtrasos.CalculoReglamento113SinSubsEmp_(mIngresoGravadoMas)
                    mISPTMas = mImpuesto_ReglamentoAtrasos.ISPT - mImpuesto_Reglamento113.ISPT

                    If mCalculoConAguinaldo <> 0 Then
                        mTasa = mISPTMas / mCalculoConAguinaldo
                        mTotalISR_ATRASOS += mAguinaldo * mTasa
                    Else
                        mTotalISR_ATRASOS += 0
                    End If
                Else
                    mTotalISR_ATRASOS += 0
                End If

                ' The 08A tax and the 31/31A tax are summed into 51B. A negative sum, which would
                ' come from a negative incremental tax, is clamped to 0.
                lConceptos("51B").Total = mTotalISR_ATRASOS + mTotalISR_PTU

                If lConceptos("51B").Total < 0 Then
                    lConceptos("51B").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates the ISR calculation entirely to MOD_FUNCIONES.CalculaISRNominaSegunTabla. Being
    ''' Overridable, it can be replaced per class. Failures are only shown in a message box.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes IMP1 (tax), CRED (credit) and the net 51 (payable) or 51A (refund). Before month
    ''' end it annualises the period to a projected month and then prorates back to the period's
    ''' days. At month end it uses the real month totals minus what was already withheld.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim lTrabajador As CLS_TRABAJADORc
        Try
            With mCONCEPTOS
                lTrabajador = mTRABAJADOR
                Dim lConceptos = mCONCEPTOS
                Dim lPeriodo = mPERIODO

                Dim lManuales = mANUALES
                Dim mLimiteInf, mCuotaFija, mTasa, mIngresoGravado, mISPT, mSUBSIDIO_CREDITO, mTotalPercepciones, mDiasReales As Double

                ' The projection month length here is the parameter gPARAMS02.DiasProyecta, not
                ' the calendar days used elsewhere in this class.
                Dim mDias_Mes = gPARAMS02.DiasProyecta

                'añadir los dias incapacidad
                ' H A Y   D A T O S   E N V I A D O S
                mTotalPercepciones = lConceptos("DVIG").Total + lConceptos("SEPD").Total + lConceptos("DPEND").Total + lConceptos("DVAC").Total + lConceptos("DIASC").Total
                ' mTotalPercepciones actually holds a day count: DVIG, SEPD, DPEND, DVAC and DIASC
                ' minus DAUS. This set uses DIASC, where p_45A uses DIASO.
                mTotalPercepciones -= lConceptos("DAUS").Total

                mDiasReales = lManuales("DVIG").AcumuladoMensual + lManuales("SEPD").AcumuladoMensual + lManuales("DPEND").AcumuladoMensual + lManuales("DVAC").AcumuladoMensual + lManuales("DIASC").AcumuladoMensual
                mDiasReales -= lManuales("DAUS").AcumuladoMensual

                ' ********************************************************
                '              C  A  L  C  U  L  A  R    I S P T      
                ' ********************************************************

                ' *** PROYECTAR EL INGRESO GRAVADO *********
                'suma delas percepciones
                If lConceptos("PGR1").Total + lConceptos("PSGR").Total > 0 Then

                    ' At month end, the taxable income is the month's accumulated PGR1 and PSGR
                    ' plus the current period's values. Earlier in the month, that same sum is
                    ' divided by the current period's days and scaled to DiasProyecta.
                    If lPeriodo.IsMesFin Then
                        mIngresoGravado = IIf(mTotalPercepciones > 0, lManuales("PGR1").AcumuladoMensual + lConceptos("PGR1").Total + lManuales("PSGR").AcumuladoMensual + lConceptos("PSGR").Total, 0)
                    Else
                        ' For example, with 0 accumulated, 7500 in the current period, 15 days and
                        ' DiasProyecta 30.4, the projected income is 7500/15*30.4 = 15200. IIf
                        ' evaluates both branches, but Double division by 0 does not throw, and 0
                        ' is chosen when there are no days.
                        mIngresoGravado = IIf(mTotalPercepciones > 0, (lManuales("PGR1").AcumuladoMensual + lConceptos("PGR1").Total + lManuales("PSGR").AcumuladoMensual + lConceptos("PSGR").Total) / mTotalPercepciones * mDias_Mes, 0)
                    End If

                    ' A captured PGR1 value, the first non-zero of Cap1 to Cap3, replaces both the
                    ' PGR1 total and the projected income. The tax is then computed on that amount
                    ' as if it were already monthly.
                    If lConceptos("PGR1").Cap1 <> 0 Then
                        lConceptos("PGR1").Total = lConceptos("PGR1").Cap1
                        mIngresoGravado = lConceptos("PGR1").Total
                    ElseIf lConceptos("PGR1").Cap2 <> 0 Then
                        lConceptos("PGR1").Total = lConceptos("PGR1").Cap2
                        mIngresoGravado = lConceptos("PGR1").Total
                    ElseIf lConceptos("PGR1").Cap3 <> 0 Then
                        lConceptos("PGR1").Total = lConceptos("PGR1").Cap3
                        mIngresoGravado = lConceptos("PGR1").Total
                    End If

                    '*** Tablas Anuales
                    Dim mTabla114, mTablaImss, mtablaCred As CLS_TABLAS_IMPUESTOS
                    ' The income selects a table row from each of the three tables. Only the 113
                    ' row, which gives the lower limit, fixed fee and percent rate, and the 115
                    ' row, which gives the credit, are read below.
                    mTablaImss = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mIngresoGravado)
                    mTabla114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mIngresoGravado)
                    mtablaCred = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mIngresoGravado)

                    ' *** Según SAT IMSS
                    mLimiteInf = mTablaImss.LimiteInferior
                    mCuotaFija = mTablaImss.CuotaFija
                    mTasa = mTablaImss.Excedente / 100

                    ' *** Para un mensual completo
                    mISPT = ((mIngresoGravado - mLimiteInf) * mTasa) + mCuotaFija

                    ' At month end the month's tax minus IMP1 already withheld gives this period's
                    ' share. Otherwise the monthly tax is prorated by days. For example,
                    ' 1200/30.4*15 ≈ 592.11.
                    If lPeriodo.IsMesFin Then
                        mISPT -= lManuales("IMP1").AcumuladoMensual
                    Else
                        mISPT = mISPT / mDias_Mes * mTotalPercepciones
                    End If

                    ' *** Cambiamos ISPT
                    lConceptos("IMP1").Total = mISPT

                    If lConceptos("IMP1").Capturado = True Then
                        lConceptos("IMP1").Total = lConceptos("IMP1").Cap1
                    End If

                    ' *** Subsidio
                    lConceptos("SUBS").Total = 0

                    ' *** Credito 
                    mSUBSIDIO_CREDITO = mtablaCred.CuotaFija

                    ' At month end the credit already granted is subtracted, and the rest is
                    ' prorated by the current period's days over lPeriodo.Dias. Before month end,
                    ' it is prorated by days over DiasProyecta, like the tax.
                    If lPeriodo.IsMesFin Then
                        mSUBSIDIO_CREDITO -= lManuales("CRED").AcumuladoMensual
                        mSUBSIDIO_CREDITO = mSUBSIDIO_CREDITO / lPeriodo.Dias * mTotalPercepciones
                    Else
                        mSUBSIDIO_CREDITO = mSUBSIDIO_CREDITO / mDias_Mes * mTotalPercepciones
                    End If

                    lConceptos("CRED").Total = mSUBSIDIO_CREDITO

                    ' A captured Cap1 overrides the computed credit. The same is done for IMP1
                    ' above, so either one can be fixed by hand independently.
                    If lConceptos("CRED").Capturado = True Then
                        lConceptos("CRED").Total = lConceptos("CRED").Cap1
                    End If
                Else
                    ' With no positive taxable income, tax, subsidy and credit are all zeroed. The
                    ' net then becomes 0 and both 51 and 51A are cleared.
                    lConceptos("IMP1").Total = 0
                    lConceptos("SUBS").Total = 0
                    lConceptos("CRED").Total = 0
                End If

                'calcular la resta de impuesto-credito
                Dim mISRTOTAL As Double = 0
                ' When tax equals credit, both 51 and 51A are cleared.
                mISRTOTAL = lConceptos("IMP1").Total - lConceptos("CRED").Total

                'Determinar si va al 51 a pago o al 51A a devolucion
                If mISRTOTAL > 0 Then
                    ' A positive net tax goes to 51. A negative net goes to 51A and keeps its
                    ' negative sign.
                    lConceptos("51").Total = mISRTOTAL 'a pago
                    lConceptos("51A").Total = 0
                ElseIf mISRTOTAL < 0 Then
                    lConceptos("51").Total = 0
                    lConceptos("51A").Total = mISRTOTAL 'a dev
                Else
                    lConceptos("51").Total = 0
                    lConceptos("51A").Total = 0
                End If

                'determinar si hay crédito
                If lPeriodo.IsMesFin And lConceptos("PERC").Total > 0 Then
                    ' Refund handling happens only at month end and only when PERC is positive. It
                    ' uses the calendar days of the month, not DiasProyecta.
                    Dim mDiasMesPeriodo As Integer = Date.DaysInMonth(Year(lPeriodo.FechaInicial), Month(lPeriodo.FechaInicial))
                    Dim mDEVISR As Double = 0

                    ' mDEVISR counts the month's paid days: the current values plus the
                    ' accumulated values of DVIG, SEPD, DPEND and DVAC. Absences are subtracted,
                    ' and incapacity days are subtracted as an absolute value, whatever their
                    ' sign.
                    mDEVISR += lConceptos("DVIG").Total + lConceptos("SEPD").Total + lConceptos("DPEND").Total + lConceptos("DVAC").Total
                    mDEVISR -= lConceptos("DAUS").Total + IIf(lConceptos("DINCAP").Total < 0, lConceptos("DINCAP").Total * -1, lConceptos("DINCAP").Total)

                    mDEVISR += lManuales("DVIG").AcumuladoMensual + lManuales("SEPD").AcumuladoMensual + lManuales("DPEND").AcumuladoMensual + lManuales("DVAC").AcumuladoMensual
                    mDEVISR -= lManuales("DAUS").AcumuladoMensual + IIf(lManuales("DINCAP").AcumuladoMensual < 0, lManuales("DINCAP").AcumuladoMensual * -1, lManuales("DINCAP").AcumuladoMensual)


                    ' For workers with Aplica_Dev_ISR and a negative tax, 800 receives the tax as
                    ' a positive amount. 51A is set to minus the credit prorated by mDEVISR over
                    ' the month's calendar days, for example 300/30*28 → −280.
                    If lTrabajador.Aplica_Dev_ISR = True And lConceptos("IMP1").Total < 0 Then
                        lConceptos("800").Total = lConceptos("IMP1").Total * -1 'por devolver
                        lConceptos("51").Total = 0 'a pago 
                        lConceptos("51A").Total = lConceptos("CRED").Total / mDiasMesPeriodo * mDEVISR * -1 'a devolución 

                        If lConceptos("PERC").Total <= 0 Then
                            lConceptos("IMP1").Total = 0
                            lConceptos("CRED").Total = 0
                            lConceptos("800").Total = 0
                        End If
                    ElseIf lTrabajador.Aplica_Dev_ISR = False And lConceptos("IMP1").Total < 0 Then
                        ' Workers without Aplica_Dev_ISR get no refund when the tax is negative:
                        ' tax, credit, 51 and 51A are all zeroed.
                        lConceptos("IMP1").Total = 0
                        lConceptos("CRED").Total = 0
                        lConceptos("51").Total = 0 'a pago
                        lConceptos("51A").Total = 0 'a devolución
                    End If

                End If

                ' Captures are applied last, so they override every computed value. If both 51 and
                ' 51A are captured, 51A wins because it is applied second.
                If lConceptos("51").Capturado Then
                    lConceptos("51").Total = lConceptos("51").Cap1
                    lConceptos("51A").Total = 0
                End If

                If lConceptos("51A").Capturado Then
                    lConceptos("51").Total = 0
                    lConceptos("51A").Total = lConceptos("51A").Cap1
                End If

                ' ****************************************************
            End With
        Catch ex As Exception
            ' The message includes the worker's key. The exception is not rethrown, so totals
            ' already written are kept.
            MessageBox.Show("d_51_ISR_ (" + lTrabajador.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects the month's tax over the remaining payroll sequences of the month. It takes the
    ''' monthly tax and credit, minus what was already withheld or granted, and divides them evenly
    ''' among the sequences still to run, including the current one.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim lTrabajador As CLS_TRABAJADORc
        Try
            With mCONCEPTOS
                lTrabajador = mTRABAJADOR
                Dim lConceptos = mCONCEPTOS
                Dim lPeriodo = mPERIODO

                Dim lManuales = mANUALES
                Dim mLimiteInf, mCuotaFija, mTasa, mIngresoGravado, mISPT, mSUBSIDIO_CREDITO As Double

                ' ****************
                '   D I A S
                ' ****************

                Dim mSecuenciasProyecta As Integer
                ' Remaining sequences count the current one. With 2 sequences per month, sequence
                ' 1 gives 2 and sequence 2 gives 1. A value of 0 or less is forced to 1 so that
                ' the divisions below never divide by zero.
                mSecuenciasProyecta = ((lPeriodo.SecuenciasMes) - lPeriodo.SecuenciaActual) + 1
                If mSecuenciasProyecta <= 0 Then
                    mSecuenciasProyecta = 1
                End If


                ' ********************************************************
                '              C  A  L  C  U  L  A  R    I S P T      
                ' ********************************************************

                ' *** PROYECTAR EL INGRESO GRAVADO *********
                'Proyección 1 Mes

                If lConceptos("PGR1").Capturado Then
                    ' A captured PGR1 takes Cap1 directly as the monthly income, with no
                    ' projection.
                    lConceptos("PGR1").Total = lConceptos("PGR1").Cap1
                    mIngresoGravado = lConceptos("PGR1").Total
                Else
                    ' Without a capture, the current PGR1 is repeated for each remaining sequence
                    ' and added to the month's accumulated PGR1. For example, 7000*2 + 0 = 14000.
                    mIngresoGravado = (lConceptos("PGR1").Total * mSecuenciasProyecta) + lManuales("PGR1").AcumuladoMensual
                End If

                ' This checks PGR1's own total, not the projected income. A period with PGR1 of 0
                ' zeroes tax, credit and subsidy, even if earlier periods in the month had income.
                If lConceptos("PGR1").Total > 0 Then

                    '*** Tablas Anuales
                    Dim mTabla114, mTablaImpuesto, mTabla115 As CLS_TABLAS_IMPUESTOS
                    mTablaImpuesto = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mIngresoGravado)
                    mTabla114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mIngresoGravado)
                    mTabla115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mIngresoGravado)

                    If lConceptos("IMP1").Capturado Then
                        lConceptos("IMP1").Total = lConceptos("IMP1").Cap1
                    Else

                        ' *** Según SAT IMSS
                        mLimiteInf = mTablaImpuesto.LimiteInferior
                        mCuotaFija = mTablaImpuesto.CuotaFija
                        mTasa = mTablaImpuesto.Excedente / 100
                        ' *** Para un mensual completo
                        mISPT = ((mIngresoGravado - mLimiteInf) * mTasa) + mCuotaFija

                        ' Monthly tax on the projected income, minus the month's IMP1 already
                        ' withheld, is what remains to collect in this and later sequences.
                        lConceptos("IMP1").Total = mISPT - lManuales("IMP1").AcumuladoMensual
                    End If

                    ' *** Credito 
                    If lConceptos("CRED").Capturado Then
                        lConceptos("CRED").Total = lConceptos("CRED").Cap1
                    Else
                        mSUBSIDIO_CREDITO = mTabla115.CuotaFija
                        lConceptos("CRED").Total = mSUBSIDIO_CREDITO - lManuales("CRED").AcumuladoMensual
                    End If

                    ' The remainder is spread evenly over the remaining sequences. Captured IMP1
                    ' and CRED values are divided here too, so a captured amount is treated as the
                    ' month's remainder. For example, 600 over 2 sequences gives 300.
                    lConceptos("IMP1").Total = lConceptos("IMP1").Total / mSecuenciasProyecta
                    lConceptos("CRED").Total = lConceptos("CRED").Total / mSecuenciasProyecta
                Else
                    lConceptos("IMP1").Total = 0
                    lConceptos("CRED").Total = 0
                    lConceptos("SUBS").Total = 0
                End If

                'calcular la resta de impuesto-credito
                Dim mISRTOTAL As Double = 0
                ' The net tax is split into 51 or 51A in the same way as in d_51_ISPT.
                mISRTOTAL = lConceptos("IMP1").Total - lConceptos("CRED").Total

                'Determinar si va al 51 a pago o al 51A a devolucion
                If mISRTOTAL > 0 Then
                    lConceptos("51").Total = mISRTOTAL 'a pago
                    lConceptos("51A").Total = 0
                ElseIf mISRTOTAL < 0 Then
                    lConceptos("51").Total = 0
                    lConceptos("51A").Total = mISRTOTAL 'a dev
                Else
                    lConceptos("51").Total = 0
                    lConceptos("51A").Total = 0
                End If

                ' A captured 51 takes the first non-zero of Cap1 to Cap3 and clears 51A. If all
                ' three are 0, the computed 51 stays, but 51A is still cleared.
                If lConceptos("51").Capturado Then
                    If lConceptos("51").Cap1 <> 0 Then
                        lConceptos("51").Total = lConceptos("51").Cap1
                    ElseIf lConceptos("51").Cap2 <> 0 Then
                        lConceptos("51").Total = lConceptos("51").Cap2
                    ElseIf lConceptos("51").Cap3 <> 0 Then
                        lConceptos("51").Total = lConceptos("51").Cap3
                    End If
                    lConceptos("51A").Total = 0
                End If

                ' Checked after 51, so when both are captured, 51A's value wins and 51 ends at 0.
                If lConceptos("51A").Capturado Then
                    If lConceptos("51A").Cap1 <> 0 Then
                        lConceptos("51A").Total = lConceptos("51A").Cap1
                    ElseIf lConceptos("51A").Cap2 <> 0 Then
                        lConceptos("51A").Total = lConceptos("51A").Cap2
                    ElseIf lConceptos("51A").Cap3 <> 0 Then
                        lConceptos("51A").Total = lConceptos("51A").Cap3
                    End If
                    lConceptos("51").Total = 0
                End If

                ' Leaves as soon as the overrides are applied; no further step runs after this
                ' point.
                Exit Function

                ' ****************************************************
            End With
        Catch ex As Exception
            ' Shown with the worker's key; the error is not rethrown.
            MessageBox.Show("d_51_ISPT_Proyecta (" + lTrabajador.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    'Para proyectar el subsidio en nomina mensual
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            ' Delegates entirely to MOD_FUNCIONES.CalculaISRNominaIncisoCMixto, passing Operacion
            ' through unchanged. Failures are only shown in a message box.
            MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " + ex.Message)
        End Try
    End Function

#End Region

End Class
