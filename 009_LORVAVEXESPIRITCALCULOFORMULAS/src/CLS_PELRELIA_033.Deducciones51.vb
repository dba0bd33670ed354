' Fills the "51" family of concepts in a CLS_COLLECTION_CONCEPTOS for one worker and period,
' reading and writing each entry's Total, Cap1–Cap3, Capturado, Exento, Gravado and Saldo by
' string code. The larger methods look up brackets in CLS_TABLAS_IMPUESTOS or run CLS_IMPUESTOS on
' a monthly base, then scale the figure back to the period and split the net into "51" when
' positive or "51A" when negative. Most methods let a captured amount replace the calculated one.
' Calls depend on order: d_51F_IVA_RETENIDO_ reads the "51J" total that
' d_51J_IVA_CAUSADO_HONORARIOS_ writes. Errors are shown in a MessageBox and swallowed everywhere
' except d_51_ISPT_SA_, which rethrows.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_PELRELIA_033
    Implements I_FORMULARIO

    ''' <summary>
    ''' Projects the pay concept "PGR1" to the end of the month, works out tax and credit on that
    ''' projection, and spreads them over the periods still left. mCONCEPTOS is changed in place,
    ''' and mANUALES supplies the amounts already accumulated this month.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Try
            oTRABAJADOR = mTRABAJADOR

            Dim mLimiteInferior, mQuota, mExcedente, mPorExcedente, mISR, mISRSUBS, mCredito As Double
            Dim PROY As Double
            Dim mTabla, mTablaC As CLS_TABLAS_IMPUESTOS
            Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS
            ' Counts the periods left in the month, including this one. For example, SecuenciasMes
            ' 4 and SecuenciaActual 2 give 3. If the current sequence is past the month's count,
            ' the value is forced to 1, which also keeps the divisions further down from being by
            ' zero.
            Dim iPROYECTA As Integer = (mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual) + 1
            If iPROYECTA <= 0 Then iPROYECTA = 1
            mCOLECCION = mCONCEPTOS
            ' A captured "PGR1" is taken as the already-projected base and used as it is.
            ' Otherwise the current total is repeated for each remaining period and added to the
            ' month's accumulation: 5,000 × 3 + 10,000 gives a PROY of 25,000.
            If mCOLECCION.Item("PGR1").Capturado Then
                mCOLECCION.Item("PGR1").Total = mCOLECCION.Item("PGR1").Cap1
                PROY = mCOLECCION.Item("PGR1").Total
            Else
                PROY = (mCOLECCION.Item("PGR1").Total * iPROYECTA) + (mANUALES.Item("PGR1").AcumuladoMensual)
            End If
            ' The test is on this period's "PGR1" total, not on PROY, so a zero current pay clears
            ' "IMP1", "CRED" and "SUBS" even when earlier periods accumulated pay.
            If mCOLECCION.Item("PGR1").Total > 0 Then
                mTabla = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PROY)
                CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PROY)
                mTablaC = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PROY)
                If mCOLECCION.Item("IMP1").Capturado Then
                    mCOLECCION.Item("IMP1").Total = mCOLECCION.Item("IMP1").Cap1
                Else
                    mLimiteInferior = mTabla.LimiteInferior
                    mQuota = mTabla.CuotaFija
                    mExcedente = mTabla.Excedente
                    mPorExcedente = mExcedente / 100
                    ' Bracket formula: the excess over the lower limit times the percentage, plus
                    ' the fixed quota. The tax already accumulated this month is then subtracted,
                    ' so "IMP1" holds only what is still owed for the remaining periods.
                    mISR = ((PROY - mLimiteInferior) * mPorExcedente) + mQuota
                    mCOLECCION.Item("IMP1").Total = mISR - mANUALES.Item("IMP1").AcumuladoMensual
                End If

                '***************************
                If mCOLECCION.Item("CRED").Capturado Then
                    mCOLECCION.Item("CRED").Total = mCOLECCION.Item("CRED").Cap1
                Else
                    ' The credit is the table-115 fixed quota for the projected base, less the
                    ' credit already given this month.
                    mCredito = mTablaC.CuotaFija
                    mCOLECCION.Item("CRED").Total = mCredito - mANUALES.Item("CRED").AcumuladoMensual
                End If

                ' Divides what is still owed evenly across the remaining periods. A captured
                ' "IMP1" or "CRED" is divided here too, so the captured figure is treated as a
                ' remaining-month amount rather than a per-period amount.
                mCOLECCION.Item("IMP1").Total = mCOLECCION.Item("IMP1").Total / iPROYECTA
                mCOLECCION.Item("CRED").Total = mCOLECCION.Item("CRED").Total / iPROYECTA
                '***************************
            Else
                mCOLECCION.Item("IMP1").Total = 0
                mCOLECCION.Item("CRED").Total = 0
                mCOLECCION.Item("SUBS").Total = 0
            End If

            ' The net of tax minus credit is split by sign. A positive net goes to "51" and a
            ' negative one goes to "51A", kept negative. A net of exactly zero takes neither
            ' branch, so both totals keep whatever they held before.
            mISRSUBS = mCOLECCION.Item("IMP1").Total - mCOLECCION.Item("CRED").Total
            If (mISRSUBS > 0) Then
                mCOLECCION.Item("51").Total = mISRSUBS
                mCOLECCION.Item("51A").Total = 0
            ElseIf mISRSUBS < 0 Then
                mCOLECCION.Item("51").Total = 0
                mCOLECCION.Item("51A").Total = mISRSUBS
            End If

            ' A captured "51" takes its first nonzero capture column, checked in the order Cap1,
            ' Cap2, Cap3, and clears "51A". If none of the columns is nonzero, the computed "51"
            ' is kept.
            If mCOLECCION.Item("51").Capturado Then
                If mCOLECCION.Item("51").Cap1 <> 0 Then
                    mCOLECCION.Item("51").Total = mCOLECCION.Item("51").Cap1
                ElseIf mCOLECCION.Item("51").Cap2 <> 0 Then
                    mCOLECCION.Item("51").Total = mCOLECCION.Item("51").Cap2
                ElseIf mCOLECCION.Item("51").Cap3 <> 0 Then
                    mCOLECCION.Item("51").Total = mCOLECCION.Item("51").Cap3
                End If
                mCOLECCION.Item("51A").Total = 0
            End If

            ' Runs after the "51" override, so when both concepts are captured "51A" wins and "51"
            ' ends at 0.
            If mCOLECCION.Item("51A").Capturado Then
                If mCOLECCION.Item("51A").Cap1 <> 0 Then
                    mCOLECCION.Item("51A").Total = mCOLECCION.Item("51A").Cap1
                ElseIf mCOLECCION.Item("51A").Cap2 <> 0 Then
                    mCOLECCION.Item("51A").Total = mCOLECCION.Item("51A").Cap2
                ElseIf mCOLECCION.Item("51A").Cap3 <> 0 Then
                    mCOLECCION.Item("51A").Total = mCOLECCION.Item("51A").Cap3
                End If
                mCOLECCION.Item("51").Total = 0
            End If

        Catch ex As Exception
            ' The message names the worker's Clave. The exception is not rethrown, so the caller
            ' carries on with whatever totals were set before the failure.
            MessageBox.Show("d_51_ISPT_Proyecta (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Hands the whole calculation to MOD_FUNCIONES.CalculaISRNominaIncisoCMixto with the same
    ''' arguments plus Operacion. This method only adds the error message.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Non-projected variant. It converts this period's "PGR1" to a monthly base, applies the 113,
    ''' 114 and 115 tables, and scales each monthly result back to the period's days. The results go
    ''' to "IMP1", "SUBS", "SUBN" and "CRED", and the net goes to "51" or "51A".
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Try
            oTRABAJADOR = mTRABAJADOR

            Dim DIAS As Double = MOD_GLOBAL.gPARAMS02.DiasProyecta
            ' Every scaling step below uses this fixed 30.4166 days per month.
            DIAS = 30.4166
            ' The period's day count. A zero here gives a monthly salary of 0, so the scaled
            ' results are 0.
            Dim DIVISOR As Double = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total
            Dim mSueldo, mLimiteInferior, mQuota, mExcedente, mPorExcedente, mPorExcedenteS, mISR, mISRSUBS, mISRRS As Double
            Dim mISR2 As Double

            ' Converts the period's pay to a monthly base. For example, 7,000 over 15 days gives
            ' 7,000 / 15 × 30.4166 ≈ 14,194.41.
            mSueldo = mCONCEPTOS.Item("PGR1").Total / DIVISOR * DIAS

            ' These overrides do not check Capturado. The first nonzero capture column replaces
            ' the "PGR1" total, and the monthly base is recomputed from it.
            If mCONCEPTOS.Item("PGR1").Cap1 <> 0 Then
                mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap1
                mSueldo = mCONCEPTOS.Item("PGR1").Total / DIVISOR * DIAS
            ElseIf mCONCEPTOS.Item("PGR1").Cap2 <> 0 Then
                mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap2
                mSueldo = mCONCEPTOS.Item("PGR1").Total / DIVISOR * DIAS
            ElseIf mCONCEPTOS.Item("PGR1").Cap3 <> 0 Then
                mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap3
                mSueldo = mCONCEPTOS.Item("PGR1").Total / DIVISOR * DIAS
            End If

            ' Dividing a Double by zero gives Infinity or NaN rather than an exception, so the
            ' base is reset here, after the divisions, before any table lookup.
            If DIVISOR = 0 Then mSueldo = 0

            Dim mTabla, mTablaS, mTablaC As CLS_TABLAS_IMPUESTOS
            mTabla = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mSueldo)
            mTablaS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mSueldo)
            mTablaC = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mSueldo)

            mLimiteInferior = mTabla.LimiteInferior
            mQuota = mTabla.CuotaFija
            mExcedente = mTabla.Excedente
            mPorExcedente = mExcedente / 100
            mISR = ((mSueldo - mLimiteInferior) * mPorExcedente) + mQuota

            ' Turns the monthly tax back into the period's share: divide by 30.4166 and multiply
            ' by the period's days. A 1,500 monthly tax over 15 days gives about 739.73.
            mCONCEPTOS.Item("IMP1").Total = mISR / DIAS * DIVISOR

            If mCONCEPTOS.Item("IMP1").Capturado Then
                If mCONCEPTOS.Item("IMP1").Cap1 <> 0 Then
                    mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap1
                ElseIf mCONCEPTOS.Item("IMP1").Cap2 <> 0 Then
                    mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap2
                ElseIf mCONCEPTOS.Item("IMP1").Cap3 <> 0 Then
                    mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap3
                End If
            End If

            mLimiteInferior = mTablaS.LimiteInferior
            mQuota = mTablaS.CuotaFija
            mExcedente = mTablaS.Excedente
            mPorExcedenteS = mExcedente / 100
            ' The subsidy term multiplies the excess over the table-114 lower limit by both the
            ' table-113 percentage and the table-114 percentage, adds the table-114 quota, then
            ' scales by FactorSubcidio.
            mISRSUBS = (((mSueldo - mLimiteInferior) * mPorExcedente * mPorExcedenteS) + mQuota) * MOD_GLOBAL.gPARAMS02.FactorSubcidio
            mCONCEPTOS.Item("SUBS").Total = mISRSUBS / DIAS * DIVISOR
            ' "SUBN" gets the same bracket amount minus the factored part, that is, the share not
            ' covered by FactorSubcidio. A factor of 1 leaves "SUBN" at 0.
            mCONCEPTOS.Item("SUBN").Total = (((mSueldo - mLimiteInferior) * mPorExcedente * mPorExcedenteS) + mQuota - mISRSUBS) / DIAS * DIVISOR


            ' Only the table-115 fixed quota is used for the credit. Its bracket's limit and
            ' percentage play no part.
            mISRRS = mTablaC.CuotaFija
            mCONCEPTOS.Item("CRED").Total = mISRRS / DIAS * DIVISOR

            ' As with "PGR1", any nonzero capture column replaces the computed credit, whether or
            ' not Capturado is set.
            If mCONCEPTOS.Item("CRED").Cap1 <> 0 Then
                mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap1
            ElseIf mCONCEPTOS.Item("CRED").Cap2 <> 0 Then
                mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap2
            ElseIf mCONCEPTOS.Item("CRED").Cap3 <> 0 Then
                mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap3
            End If

            ' The net is the tax minus the sum of subsidy and credit.
            mISR2 = mCONCEPTOS.Item("IMP1").Total - (mCONCEPTOS.Item("SUBS").Total + mCONCEPTOS.Item("CRED").Total)

            ' Unlike the projected method, a zero net takes the Else branch, so both "51" and
            ' "51A" end at 0.
            If mISR2 > 0 Then
                mCONCEPTOS.Item("51").Total = mISR2
                mCONCEPTOS.Item("51A").Total = 0
            Else
                mCONCEPTOS.Item("51").Total = 0
                mCONCEPTOS.Item("51A").Total = mISR2
            End If


            If mCONCEPTOS.Item("51").Capturado Then
                If mCONCEPTOS.Item("51").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap1
                ElseIf mCONCEPTOS.Item("51").Cap2 <> 0 Then
                    mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap2
                ElseIf mCONCEPTOS.Item("51").Cap3 <> 0 Then
                    mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap3
                End If
            End If

            ' "51A" overrides are applied without checking Capturado and without clearing "51", so
            ' both concepts can end up nonzero.
            If mCONCEPTOS.Item("51A").Cap1 <> 0 Then
                mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap1
            ElseIf mCONCEPTOS.Item("51A").Cap2 <> 0 Then
                mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap2
            ElseIf mCONCEPTOS.Item("51A").Cap3 <> 0 Then
                mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
            ' This is the only method in the class that rethrows after showing the message, so the
            ' caller sees the failure.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Works out the extra tax for "51B" on the concepts "30", "21" and "29" when their Reglamento
    ''' is 86. Each concept uses the same marginal-rate method against a 30-day salary base, and the
    ''' three results are added together.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim impuesto As CLS_IMPUESTOS
        Dim impuesto_conceptosIntegrados As CLS_IMPUESTOS
        Dim impuesto_conceptosIntegrados_separados As CLS_IMPUESTOS
        ' Uses three separate tax objects: one for the salary-only baseline, and others for the
        ' salary plus the prorated concept, so the baseline ISPT stays available for each
        ' difference.
        impuesto = New CLS_IMPUESTOS
        impuesto_conceptosIntegrados = New CLS_IMPUESTOS
        impuesto_conceptosIntegrados_separados = New CLS_IMPUESTOS
        Try
            'a) Si la clave del recibo origen es  30 (AGUINALDO)
            'y tiene clave de reglamento 86,  siendo diferente a nulo, entonces calculamos el recibo 51B así:
            'Separamos el monto integrado a sueldos antes de restar la exentas
            'sacamos cuanto acumuló el empleado de sueldos (Suelo Particip * Días_Laborado)
            'sueldoacumulado + montoDelAguinaldo a integrar, debe ser tratado con la tabla normal
            'restamos lo que sacó el ISR del total (la tabla normal sin complemento)
            ' IMPORTANTE Todos los conceptos a integrar deben traer los mismos días ra visar el ISR del Total de los dias   ********
            'el resultado de la resta, debemos dividirlo ntre los días laborados del sueldoacumulado + monto_del_aguinaldo_a_integrar
            'y el resultado multiplicarlo contra el monto del aguinaldo a integrar
            'El resultado es el monto a pagar en el recibo complemento 51B

            'b) si la clave del recibo origen es 21 (INDEMNIZACION),
            '    y tiene clave de rag 86
            '        siendo diferente a nulo en la columna 86, entonces calculamos el recibo 51B así:
            '        Separamos el monto integrado a sueldos antes de restar la exentas
            '        sacamos cuanto acumuló el empleado de sueldos (Suelo Particip * Días_Laborado)
            '        sueldoacumulado + montoDelAguinaldo a integrar, debe ser tratado con la tabla normal y el resultado lo multiplicariámos por 
            '        los días de indemnización
            '        restamos lo que sacó el ISR del total (la tabla normal sin complemento)
            '        el resultado de la resta, debemos dividirlo ntre los días laborados del sueldoacumulado + monto_del_aguinaldo_a_integrar
            '        y el resultado multiplicariamolsoporlos días a integrar  contra el monto del aguinaldo a integrar
            '        El resultado es el monto a pagar en el recibo complemento 51B

            Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS
            mCOLECCION = mCONCEPTOS

            Dim diasLaborados As Integer
            Dim sinCB, conCB, totalCB, ISRseparado, promedio_ISR_integrar, sueldoDiarioTrab, ISR_a_Pagar_Aguinaldo, ISR_a_pagar_Indemnizacion, ISR_a_pagar_Vacaciones As Double

            ISR_a_pagar_Vacaciones = 0
            ISR_a_Pagar_Aguinaldo = 0
            ISR_a_pagar_Indemnizacion = 0

            ' A fixed 30-day month is used both for the salary base and for prorating the concepts
            ' over the 365-day year.
            diasLaborados = 30

            sueldoDiarioTrab = mTRABAJADOR.SueldoDiario * diasLaborados

            ' The baseline tax on salary alone. For example, a SueldoDiario of 400 gives a base of
            ' 12,000. Each concept's extra tax is measured against this figure.
            impuesto.CalculoReglamento113SinSubsEmp_(sueldoDiarioTrab)


            If mCOLECCION.Item("30").Reglamento = 86 Then
                ' A captured "51B" skips the "30" calculation and takes Cap1 as that concept's
                ' share.
                If mCOLECCION.Item("51B").Capturado Then

                    ISR_a_Pagar_Aguinaldo = mCOLECCION.Item("51B").Cap1

                Else

                    ' The taxable part of "30" is its total minus the exempt amount held in
                    ' "EX30". Its 30-day share of the year is added to the salary base.
                    sinCB = mCOLECCION.Item("30").Total - mCOLECCION.Item("EX30").Total
                    promedio_ISR_integrar = sinCB / 365 * diasLaborados
                    conCB = sueldoDiarioTrab + promedio_ISR_integrar
                    impuesto_conceptosIntegrados.CalculoReglamento113SinSubsEmp_(conCB)

                    ' Dividing the tax difference by the prorated amount gives a marginal rate,
                    ' which is then applied to the full taxable amount. For example, a sinCB of
                    ' 7,300 gives 600 prorated. If the tax rises by 120, the rate is 0.20 and the
                    ' amount to pay is 1,460.
                    totalCB = impuesto_conceptosIntegrados.ISPT - impuesto.ISPT

                    ' A zero taxable amount would give a zero divisor, so the share is set to 0
                    ' instead.
                    If promedio_ISR_integrar <> 0 Then
                        ISRseparado = totalCB / promedio_ISR_integrar
                        ISR_a_Pagar_Aguinaldo = sinCB * ISRseparado
                    Else
                        ISR_a_Pagar_Aguinaldo = 0
                    End If

                    ' When "890Z" or "590Z" is captured and either has a nonzero Cap1, the "30"
                    ' share is dropped.
                    If (mCOLECCION.Item("890Z").Capturado Or mCOLECCION.Item("590Z").Capturado) And (mCOLECCION.Item("890Z").Cap1 <> 0 Or mCOLECCION.Item("590Z").Cap1 <> 0) Then
                        ISR_a_Pagar_Aguinaldo = 0
                    End If

                End If
            Else
                ISR_a_Pagar_Aguinaldo = 0
            End If


            If mCOLECCION.Item("21").Reglamento = 86 Then

                ' Same steps for "21", with its exempt amount taken from "EX21".
                sinCB = mCOLECCION.Item("21").Total - mCOLECCION.Item("EX21").Total
                promedio_ISR_integrar = sinCB / 365 * diasLaborados
                conCB = sueldoDiarioTrab + promedio_ISR_integrar
                impuesto_conceptosIntegrados_separados.CalculoReglamento113SinSubsEmp_(conCB)
                totalCB = impuesto_conceptosIntegrados_separados.ISPT - impuesto.ISPT

                If promedio_ISR_integrar <> 0 Then
                    ISRseparado = totalCB / promedio_ISR_integrar
                    ISR_a_pagar_Indemnizacion = sinCB * ISRseparado
                Else
                    ISR_a_pagar_Indemnizacion = 0
                End If
            Else
                ISR_a_pagar_Indemnizacion = 0
            End If


            If mCOLECCION.Item("29").Reglamento = 86 Then

                ' For "29" no exempt amount is subtracted. The whole total is prorated and taxed
                ' at the marginal rate.
                sinCB = mCOLECCION.Item("29").Total
                promedio_ISR_integrar = sinCB / 365 * diasLaborados
                conCB = sueldoDiarioTrab + promedio_ISR_integrar
                impuesto_conceptosIntegrados_separados.CalculoReglamento113SinSubsEmp_(conCB)
                totalCB = impuesto_conceptosIntegrados_separados.ISPT - impuesto.ISPT

                If promedio_ISR_integrar <> 0 Then
                    ISRseparado = totalCB / promedio_ISR_integrar
                    ISR_a_pagar_Vacaciones = sinCB * ISRseparado
                Else
                    ISR_a_pagar_Vacaciones = 0
                End If
            Else
                ISR_a_pagar_Vacaciones = 0
            End If


            ' A captured "51B" takes Cap1 as the whole result. Otherwise the three shares are
            ' summed, and a negative sum is clamped to 0.
            If mCOLECCION.Item("51B").Capturado Then
                mCOLECCION.Item("51B").Total = mCOLECCION.Item("51B").Cap1
            Else
                mCOLECCION.Item("51B").Total = ISR_a_Pagar_Aguinaldo + ISR_a_pagar_Indemnizacion + ISR_a_pagar_Vacaciones
                If mCOLECCION.Item("51B").Total < 0 Then mCOLECCION.Item("51B").Total = 0
            End If

            '*****DIFERENCIARLO**********************
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                mCOLECCION.Item("51A").Total = 0
                mCOLECCION.Item("51").Total = 0
                mCOLECCION.Item("IMP1").Total = 0
                mCOLECCION.Item("CRED").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_PELRELIA_033.d__REGLAMENTO_86_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets "51C" either from its captures or by applying the worker's effective monthly rate to
    ''' "PGR3". A negative result goes to "800" as a positive amount instead.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim diasLaborados As Integer
        Dim VarSueldoDiario As Double
        Dim iTasa As Double = 0

        Dim impuesto As CLS_IMPUESTOS
        impuesto = New CLS_IMPUESTOS
        Try
            Dim cop As CLS_CONCEPTO

            cop = mCONCEPTOS.Item("51C")
            ' Captured "51C" takes its first nonzero column, checked in the order Cap1, Cap2,
            ' Cap3, or 0 when all are zero.
            If cop.Capturado Then
                If cop.Cap1 <> 0 Then
                    cop.Total = cop.Cap1
                Else
                    If cop.Cap2 <> 0 Then
                        cop.Total = cop.Cap2
                    Else
                        If cop.Cap3 <> 0 Then
                            cop.Total = cop.Cap3
                        Else
                            cop.Total = 0
                        End If
                    End If
                End If
            Else
                ' The month's real length, 28 to 31 days, taken from the period's start date, sets
                ' the salary base here. d_51x_REGLAMENTO_86_ uses a fixed 30 instead.
                diasLaborados = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                VarSueldoDiario = mTRABAJADOR.SueldoDiario * diasLaborados

                impuesto.CalculoReglamento113SinSubsEmp_(VarSueldoDiario)

                ' Effective rate on a month of salary. A zero SueldoDiario gives a rate of 0.
                ' For example, 1,240 / 12,400 = 0.10, so a PGR3 of 5,000 gives
                ' 500.
                iTasa = If(VarSueldoDiario = 0, 0, impuesto.ISPT / VarSueldoDiario)

                Dim resultado As Double = mCONCEPTOS.Item("PGR3").Total * iTasa

                ' A negative result is moved to "800" with its sign flipped, and "51C" is set to
                ' 0, so the amount appears in only one concept.
                If resultado < 0 Then
                    mCONCEPTOS.Item("800").Total = resultado * -1
                    cop.Total = 0
                Else
                    cop.Total = resultado
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Moves a captured "51D" Cap1 into "890Z" (when negative, as a positive amount) or into "590Z"
    ''' (when positive), then clears "51D" completely.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim cop As CLS_CONCEPTO
            cop = mCONCEPTOS.Item("51D")
            If cop.Capturado Then
                If cop.Cap1 <> 0 Then
                    If cop.Cap1 < 0 Then
                        ' Only the Total of "890Z" and "590Z" is written here. Their Capturado and
                        ' Cap1 values, which d_51x_REGLAMENTO_86_ tests, are left as they are.
                        mCONCEPTOS.Item("890Z").Total = cop.Cap1 * -1
                    ElseIf cop.Cap1 > 0 Then
                        mCONCEPTOS.Item("590Z").Total = cop.Cap1
                    End If
                End If
                ' Clearing the captures and Capturado makes the move happen once. A second call
                ' finds "51D" uncaptured and changes nothing.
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
    ''' Takes the first nonzero capture column for "51B" without checking Capturado. When all three
    ''' are zero, the existing Total is left unchanged.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim oSALDO As CLS_SALDOS
        Dim R As Double
        Try
            ' A captured "51C" uses Cap1, or 0 when Cap1 is zero. Otherwise it draws from the
            ' worker's pending "51C" balances.
            If mCONCEPTOS.Item("51C").Capturado Then
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If
            ElseIf mSALDOS IsNot Nothing Then
                For Each oSALDO In mSALDOS
                    If oSALDO.ClaveConcepto = "51C" Then
                        ' Each matching balance gives up at most its Descuento. For example, a
                        ' Saldo of 1,000 with a Descuento of 300 adds 300 and leaves 700, while a
                        ' Saldo of 200 with a Descuento of 300 adds 200 and leaves 0. The Total
                        ' accumulates over every match, but Saldo keeps only the last match's
                        ' remainder.
                        R = oSALDO.Saldo - oSALDO.Descuento
                        mCONCEPTOS.Item("51C").Total += IIf(R > 0, oSALDO.Descuento, oSALDO.Saldo)
                        mCONCEPTOS.Item("51C").Saldo = IIf(R > 0, R, 0)
                    End If
                Next oSALDO
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero-capture pattern as d_51B_AJUSTE_ISPT_, applied to "51E". All-zero
    ''' captures leave the Total untouched.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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

        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured "51B" takes Cap1. Exento and Gravado are zeroed whether or not it is captured, so
    ''' the concept never carries an exempt or taxable split.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Same capture-or-keep pattern for "51C", with its Exento and Gravado always zeroed.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Same pattern for "51D". Because d_51D_AjusteAnualIspt clears Capturado on "51D", running it
    ''' first leaves this method to change only Exento and Gravado.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Same capture-or-keep pattern for "51E", zeroing Exento and Gravado.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Sets "51G" to 10% of "01A" without any capture override. For example, 10,000 gives 1,000.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim VARRESULTADO As Double
            With mCONCEPTOS
                VARRESULTADO = .Item("01A").Total * 0.1
                .Item("51G").Total = VARRESULTADO

            End With
        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-or-keep pattern for "51H", zeroing Exento and Gravado.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Same capture-or-keep pattern for "51I", zeroing Exento and Gravado.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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

    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51J").Capturado Then
                    .Item("51J").Total = .Item("51J").Cap1
                Else
                    ' Uncaptured "51J" is 16% of "01A" stored as a negative. For example, 10,000
                    ' gives −1,600.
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
    ''' Depends on "51J" having been computed first in the same run, because it reads that Total.
    ''' </summary>
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51F").Capturado Then
                    .Item("51F").Total = .Item("51F").Cap1
                Else
                    ' Two thirds of "51J" with the sign flipped, so the −1,600 from the example
                    ' above gives about 1,066.67. A captured "51F" uses Cap1 instead.
                    .Item("51F").Total = (.Item("51J").Total / 3 * 2) * -1
                End If
                .Item("51F").Exento = 0
                .Item("51F").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function

End Class
