' Formula routines for payroll concepts identified by code keys in a shared
' CLS_COLLECTION_CONCEPTOS: each routine reads the Total and Cap1–Cap3 values of some concepts and
' writes the Total of others, such as IMP1, CRED, SUBS, 51, 51A, 51B, 51C and 800. Tax amounts
' come from three bracket lookups on CLS_TABLAS_IMPUESTOS (113 for the tax, 114 for the subsidy
' part, 115 for the credit) or from CLS_IMPUESTOS.CalculoReglamento113SinSubsEmp_. A concept
' marked Capturado, or in some routines any nonzero Cap value, replaces the computed figure. The
' routines share no fields, only the concept collection, so results depend on call order: for
' example, d_51D_AjusteAnualIspt fills 890Z and 590Z, and d_51x_REGLAMENTO_86_ reads their capture
' state. Every routine catches its own exceptions, shows them in a message box and returns without
' a value, so a failure leaves earlier writes in place.
Imports System.Data.SqlClient
Imports System.Math
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_IMPUESTOS
Imports LORVAVEX.ESPIRIT.MOD_NOMINA
Imports ConsoftLogic
Imports Procnasa.BussinesLogic.Data

Partial Public Class CLS_LORROREN
    Implements I_FORMULARIO

    '====================================================================================================================================================================
    '******************************************************** BONOS DE PRODUCTIVIDAD ******************************************************************************
    Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' When 890Z is flagged as captured, Cap1 becomes its Total. Otherwise Total keeps whatever
        ' earlier routines wrote, for example the amount d_51D_AjusteAnualIspt stores without
        ' setting Capturado.
        Try
            With mCONCEPTOS
                If .Item("890Z").Capturado = True Then .Item("890Z").Total = .Item("890Z").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function


    '====================================================================================================================================================================
    '******************************************************** FINIQUITOS ******************************************************************************
    Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same rule for 590Z: a captured Cap1 replaces Total, and an uncaptured concept is left as
        ' it is.
        Try
            With mCONCEPTOS
                If .Item("590Z").Capturado = True Then .Item("590Z").Total = .Item("590Z").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    '====================================================================================================================================================================
    '******************************************** P.T.U "REGLAMENTO 86" **********************************************************************************

    Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim SueldoMensual As Double
        Dim AumentoMensual, ISPTTotal, ISPT30 As Double
        Dim CutCapital As Integer
        Dim ISPTAnterior As New CLS_IMPUESTOS
        Dim ISPTActual As New CLS_IMPUESTOS
        Dim ISPT As New CLS_IMPUESTOS
        Dim TdDias, TdBase, TdAdicional, Ispt2Total As Double

        Try
            mCON = mCONCEPTOS
            CutCapital = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            ' The monthly salary is always 30 days of SueldoDiario. Its tax, computed next, is the
            ' baseline that each extra amount below is measured against.
            SueldoMensual = mTRABAJADOR.SueldoDiario * 30

            ISPT30 = 0 : Ispt2Total = 0

            ISPTAnterior.CalculoReglamento113SinSubsEmp_(SueldoMensual)
            ' A captured 51B wins outright, and none of the three component amounts is computed.
            ' Cap1 is used even when it is zero.
            If mCON.Item("51B").Capturado = True Then
                mCON.Item("51B").Total = mCON.Item("51B").Cap1
            Else
                 '******************ISPT_POR_SUELDO*************************
                If mCON.Item("08A").Reglamento = 86 Then
                    TdBase = mCON.Item("08A").Total
                    TdDias = (TdBase / 365) * 30.4
                    TdAdicional = SueldoMensual + TdDias
                    ISPTActual.CalculoReglamento113SinSubsEmp_(TdAdicional)
                    ISPTTotal = ISPTActual.ISPT - ISPTAnterior.ISPT
                    ' A zero base gives a zero share; this guard avoids dividing the tax
                    ' difference by zero and records no tax.
                    If TdDias <> 0 Then
                        AumentoMensual = ISPTTotal / TdDias
                        Ispt2Total = TdBase * AumentoMensual
                    Else
                        Ispt2Total = 0
                    End If
                Else
                    Ispt2Total = 0
                End If
                
                '******************ISPT_POR_TIEMPO_EXTRA*************************
                If mCON.Item("31").Reglamento = 86 Then
                    ' Concept 31 counts only net of its exempt part EX31. Its result is added into
                    ' ISPT30, which also collects 31A.
                    TdBase = mCON.Item("31").Total - mCON.Item("EX31").Total
                    TdDias = (TdBase / 365) * 30.4
                    TdAdicional = SueldoMensual + TdDias
                    ISPTActual.CalculoReglamento113SinSubsEmp_(TdAdicional)
                    ISPTTotal = ISPTActual.ISPT - ISPTAnterior.ISPT
                    If TdDias <> 0 Then
                        AumentoMensual = ISPTTotal / TdDias
                        ISPT30 = ISPT30 + (TdBase * AumentoMensual)
                    Else
                        ISPT30 = ISPT30 + 0
                    End If
                Else
                    ISPT30 = ISPT30 + 0
                End If

                '******************ISPT_POR_TIEMPO_EXTRA_CEDIS*************************
                If mCON.Item("31A").Reglamento = 86 Then
                    ' Unlike concept 31, 31A is taken at its full Total, with no exempt part
                    ' subtracted.
                    TdBase = mCON.Item("31A").Total
                    TdDias = (TdBase / 365) * 30.4
                    TdAdicional = SueldoMensual + TdDias
                    ISPTActual.CalculoReglamento113SinSubsEmp_(TdAdicional)
                    ISPTTotal = ISPTActual.ISPT - ISPTAnterior.ISPT
                    If TdDias <> 0 Then
                        AumentoMensual = ISPTTotal / TdDias
                        ISPT30 = ISPT30 + (TdBase * AumentoMensual)
                    Else
                        ISPT30 = ISPT30 + 0
                    End If
                Else
                    ISPT30 = ISPT30 + 0
                End If

                ' 51B is the sum of the overtime part and the 08A part, floored at zero. If the
                ' tax differences come out negative, for example −12 and 5, the total is 0 rather
                ' than −7.
                mCON.Item("51B").Total = ISPT30 + Ispt2Total
                If mCON.Item("51B").Total < 0 Then
                    mCON.Item("51B").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function


    '====================================================================================================================================================================
    '******************************************************** ISR DE NOMINA PROPORCIONAL ACTUAL ******************************************************************************
    Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' All the work is delegated to MOD_FUNCIONES.CalculaISRNominaSegunTabla with the same
            ' three arguments; this wrapper only turns an exception into a message box.
            MOD_FUNCIONES.CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function

    Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim Limite, CuotaFija, Excedente As Double
        Dim ISPTADICIONAL As Double
        Dim DiasProyecta As Double
        Dim PGR1_aux, ISR_aux, CREDITO_aux As Double
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim CLSPERIODO As CLS_PERIODO
        Dim DiasVig, DiasVigAcum As Double
        Dim TABLA2, TABLA3 As CLS_TABLAS_IMPUESTOS
        Dim TABLA_normal As CLS_TABLAS_IMPUESTOS
        Dim trab As CLS_TRABAJADORc

        Try
            trab = mTRABAJADOR
            mCON = mCONCEPTOS
            CLSPERIODO = mPERIODO
            DiasProyecta = gPARAMS02.DiasProyecta

            ' Days counted for proration in this period are active, separation, pending, vacation
            ' and DIASC days minus absences (DAUS).
            DiasVig = mCON.Item("DVIG").Total + mCON.Item("SEPD").Total + mCON.Item("DPEND").Total + mCON.Item("DVAC").Total + mCON.Item("DIASC").Total
            DiasVig = DiasVig - mCON.Item("DAUS").Total

            DiasVigAcum = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DIASC").AcumuladoMensual
            DiasVigAcum = DiasVigAcum - mANUALES.Item("DAUS").AcumuladoMensual

            ' Tax and credit are computed only when the period has positive taxable income (PGR1
            ' plus PSGR). Otherwise IMP1, SUBS and CRED are zeroed, and the sign split below then
            ' leaves 51 and 51A untouched.
            If mCON.Item("PGR1").Total + mCON.Item("PSGR").Total > 0 Then

                ' At month end the base is the real month: accumulated plus current income.
                ' Earlier periods project to a month instead. Example: accumulated 6000 plus
                ' current 4000 over 15 days, with DiasProyecta 30.4, gives 10000/15*30.4 =
                ' 20266.67.
                If CLSPERIODO.IsMesFin = True Then
                    PGR1_aux = IIf(DiasVig > 0, (mANUALES.Item("PGR1").AcumuladoMensual + mCON.Item("PGR1").Total + mANUALES.Item("PSGR").AcumuladoMensual + mCON.Item("PSGR").Total), 0)
                Else
                    ' IIf evaluates both branches, so the division runs even when DiasVig is 0.
                    ' With Doubles it gives an infinity rather than an error, and the 0 branch is
                    ' the one kept.
                    PGR1_aux = IIf(DiasVig > 0, (mANUALES.Item("PGR1").AcumuladoMensual + mCON.Item("PGR1").Total + mANUALES.Item("PSGR").AcumuladoMensual + mCON.Item("PSGR").Total) / DiasVig * DiasProyecta, 0)
                End If

                '*******************************AJUSTE MENSUAL**************************************************************
                If mCON.Item("PGR1").Cap1 <> 0 Then
                    mCON.Item("PGR1").Total = mCON.Item("PGR1").Cap1
                    PGR1_aux = mCON.Item("PGR1").Total
                ElseIf mCON.Item("PGR1").Cap2 <> 0 Then
                    mCON.Item("PGR1").Total = mCON.Item("PGR1").Cap2
                    PGR1_aux = mCON.Item("PGR1").Total
                ElseIf mCON.Item("PGR1").Cap3 <> 0 Then
                    mCON.Item("PGR1").Total = mCON.Item("PGR1").Cap3
                    PGR1_aux = mCON.Item("PGR1").Total
                End If

                ' The bracket for the base is looked up in each table. Table 113 supplies the tax
                ' terms and table 115 the credit.
                TABLA_normal = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGR1_aux)
                TABLA2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGR1_aux)
                TABLA3 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGR1_aux)

                Limite = TABLA_normal.LimiteInferior
                CuotaFija = TABLA_normal.CuotaFija
                Excedente = TABLA_normal.Excedente / 100
                ' Bracket formula: (base − lower limit) × rate% + fixed fee. Example: base 10000,
                ' limit 8000, rate 20%, fee 500 gives 900.
                ISR_aux = ((PGR1_aux - Limite) * Excedente) + CuotaFija

                ' At month end, tax already withheld this month (accumulated IMP1) is subtracted,
                ' which can leave a negative result. In earlier periods the monthly tax is
                ' prorated to this period's days; 900/30.4*15 = 444.08.
                If CLSPERIODO.IsMesFin = True Then
                    ISR_aux = ISR_aux - mANUALES.Item("IMP1").AcumuladoMensual
                Else
                    ISR_aux = ((ISR_aux / DiasProyecta) * DiasVig)
                End If

                mCON.Item("IMP1").Total = ISR_aux

                ' A captured IMP1 replaces the computed tax with Cap1 after the proration.
                If mCON.Item("IMP1").Capturado = True Then
                    mCON.Item("IMP1").Total = mCON.Item("IMP1").Cap1
                End If

                ' This method never produces a subsidy amount; SUBS is always cleared.
                mCON.Item("SUBS").Total = 0

                ' The credit is the fixed fee of the table 115 bracket. At month end, credit
                ' already given is subtracted, and the rest is scaled by DiasVig over the period's
                ' Dias. Otherwise the credit is prorated like the tax.
                CREDITO_aux = TABLA3.CuotaFija
                If CLSPERIODO.IsMesFin = True Then
                    CREDITO_aux = CREDITO_aux - mANUALES.Item("CRED").AcumuladoMensual
                    CREDITO_aux = CREDITO_aux / CLSPERIODO.Dias * DiasVig
                Else
                    CREDITO_aux = ((CREDITO_aux) / DiasProyecta) * DiasVig
                End If

                mCON.Item("CRED").Total = CREDITO_aux

                If mCON.Item("CRED").Capturado = True Then
                    mCON.Item("CRED").Total = mCON.Item("CRED").Cap1
                End If
            Else
                mCON.Item("IMP1").Total = 0
                mCON.Item("SUBS").Total = 0
                mCON.Item("CRED").Total = 0
            End If

            '**********************************************************************************************
            'ISR ADICIONAL
            ISPTADICIONAL = mCON.Item("IMP1").Total - mCON.Item("CRED").Total
            ' A positive net amount goes to 51 and a negative one stays negative in 51A. A net of
            ' exactly zero writes neither, so both keep their previous Totals.
            If ISPTADICIONAL > 0 Then
                mCON.Item("51").Total = ISPTADICIONAL
                mCON.Item("51A").Total = 0
            ElseIf ISPTADICIONAL < 0 Then
                mCON.Item("51").Total = 0
                mCON.Item("51A").Total = ISPTADICIONAL
            End If

            'ESTO SOLO ES PARA CASO ESPECIAL
            '*****************************************************************************************************************
            'DEVOLUCION  ISR POR DIAS PAGADOS MAYOR A LOS TRABAJADOS
            '*****************************************************************************************************************
            If CLSPERIODO.IsMesFin = True And mCON.Item("PERC").Total > 0 Then
                Dim DIASDELMES As Integer
                Dim TOTALDIASPEN As Double

                DIASDELMES = Date.DaysInMonth(Year(CLSPERIODO.FechaInicial), Month(CLSPERIODO.FechaInicial))

                TOTALDIASPEN = 0

                ' Paid days for the month are current plus accumulated active, separation, pending
                ' and vacation days. Absences and incapacity days are then subtracted.
                TOTALDIASPEN += mCON.Item("DVIG").Total + mCON.Item("SEPD").Total + mCON.Item("DPEND").Total + mCON.Item("DVAC").Total
                ' Incapacity days are taken as an absolute value, so a negative DINCAP total still
                ' reduces the day count.
                TOTALDIASPEN -= mCON.Item("DAUS").Total + IIf(mCON.Item("DINCAP").Total < 0, mCON.Item("DINCAP").Total * -1, mCON.Item("DINCAP").Total)

                'ACUMULADO
                TOTALDIASPEN += mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                TOTALDIASPEN -= mANUALES.Item("DAUS").AcumuladoMensual + IIf(mANUALES.Item("DINCAP").AcumuladoMensual < 0, mANUALES.Item("DINCAP").AcumuladoMensual * -1, mANUALES.Item("DINCAP").AcumuladoMensual)

                ' For workers with Aplica_Dev_ISR, the excess withholding becomes a positive
                ' amount in concept 800. 51 is cleared, and 51A becomes the credit prorated over
                ' the counted days.
                If trab.Aplica_Dev_ISR = True And mCON.Item("IMP1").Total < 0 Then
                    mCON.Item("800").Total = mCON.Item("IMP1").Total * -1
                    mCON.Item("51").Total = 0
                    ' Example: CRED 300, a 30-day month and 28 counted days give 300/30*28*−1 =
                    ' −280.
                    mCON.Item("51A").Total = (mCON.Item("CRED").Total / DIASDELMES) * TOTALDIASPEN * -1

                    If mCON.Item("PERC").Total <= 0 Then
                        mCON.Item("IMP1").Total = 0
                        mCON.Item("CRED").Total = 0
                        mCON.Item("800").Total = 0
                    End If
                ElseIf trab.Aplica_Dev_ISR = False And mCON.Item("IMP1").Total < 0 Then
                    mCON.Item("IMP1").Total = 0
                    mCON.Item("CRED").Total = 0

                    mCON.Item("51").Total = 0
                    mCON.Item("51A").Total = 0
                End If
            End If

            'NO SE PROYECTA
            If mCON.Item("51").Capturado = True Then
                mCON.Item("51").Total = mCON.Item("51").Cap1
                mCON.Item("51A").Total = 0
            End If

            If mCON.Item("51A").Capturado = True Then
                mCON.Item("51").Total = 0
                mCON.Item("51A").Total = mCON.Item("51A").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & trab.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim Limite, CuotaFija, Excedente As Double
        Dim ISPTADICIONAL As Double
        Dim ISR_aux, CREDITO_aux As Double
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim CLSPERIODO As CLS_PERIODO
        Dim PGR1DET As Double
        Dim TABLA_normal, TABLA2, TABLA3 As CLS_TABLAS_IMPUESTOS

        Try
            mCON = mCONCEPTOS
            CLSPERIODO = mPERIODO

            ' Fact counts the periods left in the month, including this one. Example: 4 periods in
            ' the month, current period 2, gives Fact 3. It never drops below 1, which keeps the
            ' later divisions safe.
            Dim Fact As Integer = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
            If Fact <= 0 Then Fact = 1

            ' A captured PGR1 is used as the whole monthly base, with no projection and no
            ' accumulation.
            If mCON.Item("PGR1").Capturado = True Then
                mCON.Item("PGR1").Total = mCON.Item("PGR1").Cap1
                PGR1DET = mCON.Item("PGR1").Total
            Else
                ' Projects the month's income as this period's amount repeated for each remaining
                ' period plus what was already paid. Example: 5000*3 + 4000 = 19000.
                PGR1DET = (mCON.Item("PGR1").Total * Fact) + mANUALES.Item("PGR1").AcumuladoMensual
            End If

            ' The test uses PGR1's Total after any capture override. A zero or negative Total
            ' zeroes IMP1, CRED and SUBS.
            If mCON.Item("PGR1").Total > 0 Then
                TABLA_normal = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGR1DET)
                TABLA2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGR1DET)
                TABLA3 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGR1DET)

                If mCON.Item("IMP1").Capturado = True Then
                    mCON.Item("IMP1").Total = mCON.Item("IMP1").Cap1
                Else
                    Limite = TABLA_normal.LimiteInferior
                    CuotaFija = TABLA_normal.CuotaFija
                    Excedente = TABLA_normal.Excedente / 100
                    ISR_aux = ((PGR1DET - Limite) * Excedente) + CuotaFija
                    ' Tax on the projected month minus tax already withheld this month is the tax
                    ' still to withhold across the remaining periods.
                    mCON.Item("IMP1").Total = ISR_aux - mANUALES.Item("IMP1").AcumuladoMensual
                End If

                If mCON.Item("CRED").Capturado = True Then
                    mCON.Item("CRED").Total = mCON.Item("CRED").Cap1
                Else
                    CREDITO_aux = TABLA3.CuotaFija
                    ' Likewise, the credit still due is the bracket's fixed credit minus credit
                    ' already given this month.
                    mCON.Item("CRED").Total = CREDITO_aux - mANUALES.Item("CRED").AcumuladoMensual
                End If

                ' The remaining tax and credit are split evenly over the remaining periods.
                ' Example: remaining tax 900 with Fact 3 gives 300 now. Captured IMP1 and CRED
                ' values are divided by Fact too.
                mCON.Item("IMP1").Total = mCON.Item("IMP1").Total / Fact
                mCON.Item("CRED").Total = mCON.Item("CRED").Total / Fact
            Else
                mCON.Item("IMP1").Total = 0
                mCON.Item("CRED").Total = 0
                mCON.Item("SUBS").Total = 0
            End If

            '**********************************************************************************************
            'ISR ADICIONAL
            ISPTADICIONAL = mCON.Item("IMP1").Total - mCON.Item("CRED").Total
            ' Same sign split as d_51_ISPT_: positive to 51, negative to 51A, and zero leaves both
            ' untouched.
            If ISPTADICIONAL > 0 Then
                mCON.Item("51").Total = ISPTADICIONAL
                mCON.Item("51A").Total = 0
            ElseIf ISPTADICIONAL < 0 Then
                mCON.Item("51").Total = 0
                mCON.Item("51A").Total = ISPTADICIONAL
            End If

            'NO SE PROYECTA
            If mCON.Item("51").Capturado = True Then
                If mCON.Item("51").Cap1 <> 0 Then
                    mCON.Item("51").Total = mCON.Item("51").Cap1
                ElseIf mCON.Item("51").Cap2 <> 0 Then
                    mCON.Item("51").Total = mCON.Item("51").Cap2
                ElseIf mCON.Item("51").Cap3 <> 0 Then
                    mCON.Item("51").Total = mCON.Item("51").Cap3
                End If
                mCON.Item("51A").Total = 0
            End If

            ' 51A's override runs last, so when both are captured, 51A's value survives and 51 is
            ' zeroed.
            If mCON.Item("51A").Capturado = True Then
                If mCON.Item("51A").Cap1 <> 0 Then
                    mCON.Item("51A").Total = mCON.Item("51A").Cap1
                ElseIf mCON.Item("51A").Cap2 <> 0 Then
                    mCON.Item("51A").Total = mCON.Item("51A").Cap2
                ElseIf mCON.Item("51A").Cap3 <> 0 Then
                    mCON.Item("51A").Total = mCON.Item("51A").Cap3
                End If
                mCON.Item("51").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            ' All the work, including what Operacion selects, is delegated to
            ' MOD_FUNCIONES.CalculaISRNominaIncisoCMixto; only exceptions are handled here.
            MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function

    Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim DiasProyecta As Double
        Dim mCles As CLS_COLLECTION_CONCEPTOS
        Dim DiasNom As Double
        Dim ISR As Double
        Dim PGR1DET As Double
        Dim ISRLIMITE2, ISRCUOTAFIJA, ISRCUOTAFIJA2 As Double
        Dim TABLA1, TABLA2, TABLA3 As CLS_TABLAS_IMPUESTOS
        Dim ISR_LIMITE1 As Double
        Dim DIF_LIMITE As Double
        Dim ISR_EXEDENTE As Double
        Dim DIF_LIMITE2 As Double
        Dim IMSS_A_PAGAR As Double
        Dim IMPORTE_CREDITO As Double
        Dim DIFERENCIA_DEL_ISR As Double
        Dim trab As CLS_TRABAJADORc = mTRABAJADOR

        Try
            DiasProyecta = gPARAMS02.DiasProyecta
            ' The value read from gPARAMS02 is replaced, so this method always projects on 30.4166
            ' days per month.
            DiasProyecta = 30.4166
            mCles = mCONCEPTOS

            ' The paid days used for projection and proration are payroll days plus pending days.
            DiasNom = mCles.Item("DNOM").Total + mCles.Item("DPEND").Total
            ' Projects the period's income to a month from days paid plus pending days. When
            ' DiasNom is 0 the projected income is set to 0 below.
            PGR1DET = (mCles.Item("PGR1").Total / DiasNom) * DiasProyecta

            ' The first nonzero capture replaces PGR1's Total, and the projection is recomputed
            ' from it.
            If mCles.Item("PGR1").Cap1 <> 0 Then
                mCles.Item("PGR1").Total = mCles.Item("PGR1").Cap1
                PGR1DET = (mCles.Item("PGR1").Total / DiasNom) * DiasProyecta
            ElseIf mCles.Item("PGR1").Cap2 <> 0 Then
                mCles.Item("PGR1").Total = mCles.Item("PGR1").Cap2
                PGR1DET = (mCles.Item("PGR1").Total / DiasNom) * DiasProyecta
            ElseIf mCles.Item("PGR1").Cap3 <> 0 Then
                mCles.Item("PGR1").Total = mCles.Item("PGR1").Cap3
                PGR1DET = (mCles.Item("PGR1").Total / DiasNom) * DiasProyecta
            End If

            If DiasNom = 0 Then PGR1DET = 0

            TABLA1 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGR1DET)
            TABLA2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGR1DET)
            TABLA3 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGR1DET)

            ISR_LIMITE1 = TABLA1.LimiteInferior
            ISRCUOTAFIJA = TABLA1.CuotaFija
            ISR_EXEDENTE = TABLA1.Excedente / 100

            ' Example: PGR1 7000 over 14 days projects to 7000/14*30.4166 = 15208.3. The bracket
            ' formula is applied to that monthly figure.
            DIF_LIMITE = PGR1DET - ISR_LIMITE1
            ISR = (DIF_LIMITE * ISR_EXEDENTE + ISRCUOTAFIJA)
            ' The monthly tax is scaled back to the period's days, so the 14-day period carries
            ' 14/30.4166 of it.
            mCles.Item("IMP1").Total = ISR / DiasProyecta * DiasNom

            ' When IMP1 is captured, the first nonzero Cap value replaces the prorated tax. If all
            ' are zero, the computed value stays.
            If mCles.Item("IMP1").Capturado = True Then
                If mCles.Item("IMP1").Cap1 <> 0 Then
                    mCles.Item("IMP1").Total = mCles.Item("IMP1").Cap1
                ElseIf mCles.Item("IMP1").Cap2 <> 0 Then
                    mCles.Item("IMP1").Total = mCles.Item("IMP1").Cap2
                ElseIf mCles.Item("IMP1").Cap3 <> 0 Then
                    mCles.Item("IMP1").Total = mCles.Item("IMP1").Cap3
                End If
            End If

            ISRLIMITE2 = TABLA2.LimiteInferior
            ISRCUOTAFIJA2 = TABLA2.CuotaFija
            DIF_LIMITE2 = TABLA2.Excedente / 100
            ' The subsidy amount is built from the table 114 bracket. It multiplies the table 113
            ' rate by table 114's percentage, then scales by gPARAMS02.FactorSubcidio before
            ' proration.
            IMSS_A_PAGAR = ((PGR1DET - ISRLIMITE2) * ISR_EXEDENTE * DIF_LIMITE2 + ISRCUOTAFIJA2) * gPARAMS02.FactorSubcidio
            mCles.Item("SUBS").Total = (IMSS_A_PAGAR) / DiasProyecta * DiasNom

            ' SUBN holds the portion of the same table 114 amount left after applying
            ' FactorSubcidio, prorated the same way.
            mCles.Item("SUBN").Total = (((PGR1DET - ISRLIMITE2) * ISR_EXEDENTE * DIF_LIMITE2 + ISRCUOTAFIJA2) - IMSS_A_PAGAR) / DiasProyecta * DiasNom

            IMPORTE_CREDITO = TABLA3.CuotaFija
            ' The credit is the table 115 fixed fee, prorated to the period's days.
            mCles.Item("CRED").Total = (IMPORTE_CREDITO) / DiasProyecta * DiasNom

            ' A nonzero Cap in CRED replaces the prorated credit even when CRED is not flagged as
            ' captured.
            If mCles.Item("CRED").Cap1 <> 0 Then
                mCles.Item("CRED").Total = mCles.Item("CRED").Cap1
            ElseIf mCles.Item("CRED").Cap2 <> 0 Then
                mCles.Item("CRED").Total = mCles.Item("CRED").Cap2
            ElseIf mCles.Item("CRED").Cap3 <> 0 Then
                mCles.Item("CRED").Total = mCles.Item("CRED").Cap3
            End If

            ' Net tax is the tax minus both subsidy and credit.
            DIFERENCIA_DEL_ISR = mCles.Item("IMP1").Total - (mCles.Item("SUBS").Total + mCles.Item("CRED").Total)

            '*****************************************************************************************************************
            '*****************************************************************************************************************
            If DIFERENCIA_DEL_ISR > 0 Then
                mCles.Item("51").Total = DIFERENCIA_DEL_ISR
                mCles.Item("51A").Total = 0
            Else
                mCles.Item("51").Total = 0
                mCles.Item("51A").Total = DIFERENCIA_DEL_ISR
            End If

            ' A captured 51 replaces the computed value with its first nonzero Cap; 51A is not
            ' cleared here.
            If mCles.Item("51").Capturado = True Then
                If mCles.Item("51").Cap1 <> 0 Then
                    mCles.Item("51").Total = mCles.Item("51").Cap1
                ElseIf mCles.Item("51").Cap2 <> 0 Then
                    mCles.Item("51").Total = mCles.Item("51").Cap2
                ElseIf mCles.Item("51").Cap3 <> 0 Then
                    mCles.Item("51").Total = mCles.Item("51").Cap3
                End If
            End If

            ' 51A's override does not require Capturado: any nonzero Cap in 51A replaces its
            ' Total.
            If mCles.Item("51A").Cap1 <> 0 Then
                mCles.Item("51A").Total = mCles.Item("51A").Cap1
            ElseIf mCles.Item("51A").Cap2 <> 0 Then
                mCles.Item("51A").Total = mCles.Item("51A").Cap2
            ElseIf mCles.Item("51A").Cap3 <> 0 Then
                mCles.Item("51A").Total = mCles.Item("51A").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & trab.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim SueldoMensual, TdBase, TdDias, TdAdicional, TdBase2, TdDias2, TdAdicional2, ISPTTotal, AumentoMensual, ISPT30, ISPT21, ISPT29 As Double
        Dim CutCapital As Integer
        Dim ISPTAnterior As New CLS_IMPUESTOS
        Dim ISPTActual As New CLS_IMPUESTOS
        Dim ISPTActual2 As New CLS_IMPUESTOS

        Try
            mCON = mCONCEPTOS
            ISPT29 = 0
            ISPT30 = 0
            ISPT21 = 0
            ' This method uses a flat 30-day month, both for the salary and for spreading annual
            ' amounts. d_51x_REGLAMENTO_86_PTU_ uses 30.4 for the spreading.
            CutCapital = 30
            SueldoMensual = mTRABAJADOR.SueldoDiario * CutCapital
            ISPTAnterior.CalculoReglamento113SinSubsEmp_(SueldoMensual)

            ' Marginal-rate tax on concept 30 net of its exempt part EX30, computed like the PTU
            ' routine: the tax rise from adding base/365*30 to the salary, per peso of that share,
            ' times the base.
            If mCON.Item("30").Reglamento = 86 Then
                If mCON.Item("51B").Capturado = True Then
                    ISPT30 = mCON.Item("51B").Cap1
                Else
                    TdBase = mCON.Item("30").Total - mCON.Item("EX30").Total
                    TdDias = (TdBase / 365) * CutCapital
                    TdAdicional = SueldoMensual + TdDias
                    ISPTActual.CalculoReglamento113SinSubsEmp_(TdAdicional)
                    ISPTTotal = ISPTActual.ISPT - ISPTAnterior.ISPT
                    If TdDias <> 0 Then
                        AumentoMensual = ISPTTotal / TdDias
                        ISPT30 = TdBase * AumentoMensual
                    Else
                        ISPT30 = 0
                    End If

                    ' When 890Z or 590Z carries a captured nonzero Cap1, the concept 30 share is
                    ' dropped. Those manual adjustments take its place.
                    If (mCON.Item("890Z").Capturado = True Or mCON.Item("590Z").Capturado = True) And (mCON.Item("890Z").Cap1 <> 0 Or mCON.Item("590Z").Cap1 <> 0) Then
                        ISPT30 = 0
                    End If
                End If
            Else
                ISPT30 = 0
            End If

            ' Same marginal method for concept 21 net of EX21. The result stays separate in
            ' ISPT21.
            If mCON.Item("21").Reglamento = 86 Then
                TdBase2 = mCON.Item("21").Total - mCON.Item("EX21").Total
                TdDias2 = (TdBase2 / 365) * CutCapital
                TdAdicional2 = SueldoMensual + TdDias2
                ISPTActual2.CalculoReglamento113SinSubsEmp_(TdAdicional2)
                ISPTTotal = ISPTActual2.ISPT - ISPTAnterior.ISPT
                If TdDias2 <> 0 Then
                    AumentoMensual = ISPTTotal / TdDias2
                    ISPT21 = TdBase2 * AumentoMensual
                Else
                    ISPT21 = 0
                End If
            Else
                ISPT21 = 0
            End If

            ' Concept 29 is taken at its full Total, with no exempt part subtracted.
            If mCON.Item("29").Reglamento = 86 Then
                TdBase2 = mCON.Item("29").Total
                TdDias2 = (TdBase2 / 365) * CutCapital
                TdAdicional2 = SueldoMensual + TdDias2
                ISPTActual2.CalculoReglamento113SinSubsEmp_(TdAdicional2)
                ISPTTotal = ISPTActual2.ISPT - ISPTAnterior.ISPT
                If TdDias2 <> 0 Then
                    AumentoMensual = ISPTTotal / TdDias2
                    ISPT29 = TdBase2 * AumentoMensual
                Else
                    ISPT29 = 0
                End If
            Else
                ISPT29 = 0
            End If

            ' A captured 51B uses Cap1 directly. Otherwise the three shares are summed and floored
            ' at zero.
            If mCON.Item("51B").Capturado = True Then
                mCON.Item("51B").Total = mCON.Item("51B").Cap1
            Else
                mCON.Item("51B").Total = ISPT30 + ISPT21 + ISPT29
                If mCON.Item("51B").Total < 0 Then
                    mCON.Item("51B").Total = 0
                End If
            End If

            ' In periods flagged IsEspecial but not IsEspecial2, the regular withholding concepts
            ' are cleared, so 51B is the only tax this routine leaves for the period.
            If mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False Then
                mCON.Item("51A").Total = 0
                mCON.Item("51").Total = 0
                mCON.Item("IMP1").Total = 0
                mCON.Item("CRED").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_LORROREN.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function


    '************************************************************************************************************************************************************************************
    '****************************************************************************REGLAMENTO 1979*******************************************************************************
    Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim c As CLS_CONCEPTO
        Dim CutCapital As Integer
        Dim SueldoMensual, ISRDiario, ISR52 As Double
        Dim ISPT As New CLS_IMPUESTOS


        Try
            c = mCONCEPTOS.Item("51C")

            ' A captured 51C takes its first nonzero Cap, or 0 when all three are zero.
            If c.Capturado = True Then
                If c.Cap1 <> 0 Then
                    c.Total = c.Cap1
                ElseIf c.Cap2 <> 0 Then
                    c.Total = c.Cap2
                ElseIf c.Cap3 <> 0 Then
                    c.Total = c.Cap3
                Else
                    c.Total = 0
                End If
            Else
                ' Here the monthly salary uses the actual number of days in the period's starting
                ' month, not a flat 30.
                CutCapital = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                SueldoMensual = mTRABAJADOR.SueldoDiario * CutCapital

                ISPT.CalculoReglamento113SinSubsEmp_(SueldoMensual)
                ' The ratio of tax to monthly salary gives the average rate on the salary.
                ISRDiario = ISPT.ISPT / SueldoMensual

                ' The average rate is applied to PGR3. Example: salary 9300 with tax 930 gives
                ' 0.1, so PGR3 of 2000 yields 200.
                ISR52 = (mCONCEPTOS.Item("PGR3").Total) * ISRDiario
                ' A negative result is not withheld: its absolute value is placed in concept 800,
                ' and 51C is set to 0.
                If ISR52 < 0 Then
                    mCONCEPTOS.Item("800").Total = (ISR52 * -1)
                    c.Total = 0
                Else
                    c.Total = ISR52
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim c As CLS_CONCEPTO
        Try
            c = mCONCEPTOS.Item("51D")
            If c.Capturado = True Then
                If c.Cap1 <> 0 Then
                    ' The sign of the captured annual-adjustment amount picks the target. A
                    ' negative Cap1 becomes a positive 890Z total and a positive Cap1 becomes a
                    ' 590Z total; zero writes neither.
                    If c.Cap1 < 0 Then
                        mCONCEPTOS.Item("890Z").Total = c.Cap1 * -1
                    ElseIf c.Cap1 > 0 Then
                        mCONCEPTOS.Item("590Z").Total = c.Cap1
                    End If
                End If

                ' 51D is fully reset, including its capture flag, so the captured amount is routed
                ' only once and no longer counts as captured on later runs.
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


    '====================================================================================================================================================================
    '******************************************************** AJUSTE AL SUBSIDIO ******************************************************************************
    Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCON As CLS_COLLECTION_CONCEPTOS

        Try
            mCON = mCONCEPTOS

            ' The first nonzero Cap replaces 51B's Total whether or not it is flagged as captured.
            ' When all are zero, the Total is left unchanged.
            If mCON.Item("51B").Cap1 <> 0 Then
                mCON.Item("51B").Total = mCON.Item("51B").Cap1
            ElseIf mCON.Item("51B").Cap2 <> 0 Then
                mCON.Item("51B").Total = mCON.Item("51B").Cap2
            ElseIf mCON.Item("51B").Cap3 <> 0 Then
                mCON.Item("51B").Total = mCON.Item("51B").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mSAL As CLS_SALDOS
        Dim Saldo As Double

        Try
            ' A captured 51C uses Cap1 only, and falls to 0 when Cap1 is zero, ignoring Cap2 and
            ' Cap3.
            If mCONCEPTOS.Item("51C").Capturado = True Then
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If
            ElseIf mSALDOS IsNot Nothing Then
                For Each mSAL In mSALDOS
                    If mSAL.ClaveConcepto = "51C" Then
                        ' Example: balance 1000 with discount 300 adds 300 and leaves 700. Balance
                        ' 200 with discount 300 adds only 200 and leaves 0.
                        Saldo = mSAL.Saldo - mSAL.Descuento
                        ' Total is increased with +=, so it adds to the value it held on entry.
                        ' Saldo is overwritten for each matching balance, so the last match is the
                        ' one kept.
                        mCONCEPTOS.Item("51C").Total += IIf(Saldo > 0, mSAL.Descuento, mSAL.Saldo)
                        mCONCEPTOS.Item("51C").Saldo = IIf(Saldo > 0, Saldo, 0)
                    End If
                Next
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

End Class
