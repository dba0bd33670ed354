' Computes one worker's payroll withholding-tax concepts by reading and writing Total, Cap1 to
' Cap3, Capturado, Exento and Gravado on entries of a concept collection keyed by code. The tax
' routines look up bracket rows through CLS_TABLAS_IMPUESTOS or CLS_IMPUESTOS and apply a
' lower-limit, percent-on-excess and fixed-fee formula. They then split the net result between
' concept 51 (net owed) and 51A (net in the worker's favour). Captured amounts override computed
' ones, usually through the first nonzero of Cap1, Cap2 and Cap3. Some routines read totals that
' others write, such as 51F reading 51J, so the caller's order matters. Each routine catches its
' own exceptions and shows them in a message box without rethrowing, so the concepts keep whatever
' values had been set when the error occurred.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL


Partial Public Class CLS_CRYSTAL_MELTANIA_507
    Implements I_FORMULARIO

    ''' <summary>
    ''' Projects the tax over the payroll sequences left in the month. It builds a monthly base from
    ''' the current PGR1 amount and the PGR1 already accumulated, computes the tax and credit for
    ''' that base, and subtracts what was already charged. It spreads the remainder over the
    ''' sequences left and splits the net into 51 or 51A, writing every result into the collection
    ''' passed in.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Try

            oTRABAJADOR = mTRABAJADOR
            Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim mCOL_ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim LimiteInferior As Double
            Dim CuotaFija As Double
            Dim Factor As Double
            Dim Excedente As Double
            Dim CREDITO_SAT As Double
            Dim SUBSIDIO As Double
            Dim BASE_PAM As Double

            Dim oTBI_01 As CLS_TABLAS_IMPUESTOS 'Tarifa 
            Dim oTBI_114 As CLS_TABLAS_IMPUESTOS 'Subsidio
            Dim oTBI_115 As CLS_TABLAS_IMPUESTOS 'Credito
            Dim nQ_MESES_AÑO As Integer
            ' Counts the sequences left in the month, including the current one: with 4 sequences
            ' and the current one at 3, 4 - 3 + 1 = 2. Zero or negative counts become 1, so the
            ' divisions further down never divide by zero.
            nQ_MESES_AÑO = oPERIODO.SecuenciasMes - oPERIODO.SecuenciaActual + 1
            If nQ_MESES_AÑO <= 0 Then nQ_MESES_AÑO = 1
            'Nota: durante el primer mes del periodo de Activacion la proyeccion de los acumulados mensuales
            '     se ha hecho anteriormente ::: la secuencia actual = primer mes del activacion =0
            '      por lo que la f(x) anterior: PROYECTA hace la proyeccion en cada mes del calculo de nomina
            'Asi queasignamos la PROYECCIÓN del acumulado como si fuera el Saldo


            If mCOL_CONCEPTOS("PGR1").Capturado Then
                ' A captured PGR1 replaces the period amount and is used directly as the monthly
                ' base, with no projection and no accumulated amount added.
                mCOL_CONCEPTOS("PGR1").Total = mCOL_CONCEPTOS("PGR1").Cap1
                BASE_PAM = mCOL_CONCEPTOS("PGR1").Total
            Else
                ' Projected base: this sequence's PGR1 repeated for every remaining sequence, plus
                ' the PGR1 accumulated earlier in the month. For example, 2500 × 2 + 5000 = 10000.
                BASE_PAM = mCOL_CONCEPTOS("PGR1").Total * nQ_MESES_AÑO + mCOL_ANUALES("PGR1").AcumuladoMensual
            End If

            'primer PASO: obtener Sueldo + bono tot de las percepciones y proyectar

            If mCOL_CONCEPTOS("PGR1").Total > 0 Then


                ' Runs only when PGR1 Total is positive; after a capture, that total is Cap1. The
                ' tariff row comes from GetTablaImpuestos113 and the credit row from
                ' GetTablaImpuestos115, both chosen by the same monthly base.
                oTBI_01 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BASE_PAM)
                Dim oTBI_112 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BASE_PAM)
                oTBI_114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BASE_PAM)

                If mCOL_CONCEPTOS("IMP1").Capturado Then
                    ' A captured IMP1 is taken as it is, without subtracting the accumulated IMP1,
                    ' but it is still divided by the remaining sequences below.
                    mCOL_CONCEPTOS("IMP1").Total = mCOL_CONCEPTOS("IMP1").Cap1
                Else
                    LimiteInferior = oTBI_01.LimiteInferior
                    CuotaFija = oTBI_01.CuotaFija
                    Excedente = oTBI_01.Excedente / 100
                    ' Bracket formula: the excess over the lower limit times the percentage, plus
                    ' the fixed fee. With base 10000, lower limit 8000, Excedente 10 and fee 500,
                    ' the result is 2000 × 0.10 + 500 = 700.
                    Factor = (BASE_PAM - LimiteInferior) * Excedente + CuotaFija
                    ' Subtracts the IMP1 already charged this month, so with 300 accumulated the
                    ' remainder is 400.
                    mCOL_CONCEPTOS("IMP1").Total = (Factor - mCOL_ANUALES("IMP1").AcumuladoMensual)
                End If

                If mCOL_CONCEPTOS("CRED").Capturado Then
                    mCOL_CONCEPTOS("CRED").Total = mCOL_CONCEPTOS("CRED").Cap1
                Else
                    ' The credit is the fixed fee of the GetTablaImpuestos115 row, less the credit
                    ' already applied this month.
                    CREDITO_SAT = oTBI_114.CuotaFija
                    mCOL_CONCEPTOS("CRED").Total = (CREDITO_SAT - mCOL_ANUALES("CRED").AcumuladoMensual)
                End If

                'Distribuimos en los N meses que quedan por pagar
                mCOL_CONCEPTOS("IMP1").Total = mCOL_CONCEPTOS("IMP1").Total / nQ_MESES_AÑO
                ' Both remainders, computed or captured, are divided by the same count. In the
                ' example, 400 / 2 = 200 of tax per sequence.
                mCOL_CONCEPTOS("CRED").Total = mCOL_CONCEPTOS("CRED").Total / nQ_MESES_AÑO

            Else
                ' With no positive PGR1, tax, credit and SUBS are all zeroed, so the net below
                ' becomes 0.
                mCOL_CONCEPTOS("IMP1").Total = 0
                mCOL_CONCEPTOS("CRED").Total = 0
                mCOL_CONCEPTOS("SUBS").Total = 0
            End If

            Dim AA As Double
            ' Net tax after credit for this sequence: tax 200 and credit 250 give -50.
            AA = mCOL_CONCEPTOS("IMP1").Total - mCOL_CONCEPTOS("CRED").Total

            If AA > 0 Then
                ' A positive net goes to 51 and clears 51A.
                mCOL_CONCEPTOS("51").Total = AA
                mCOL_CONCEPTOS("51A").Total = 0
            Else
                ' When the net is exactly 0, neither branch runs, so 51 and 51A keep whatever
                ' totals they had before this call.
                If AA < 0 Then
                    ' A negative net is stored in 51A as a negative amount, and 51 is cleared.
                    mCOL_CONCEPTOS("51").Total = 0
                    mCOL_CONCEPTOS("51A").Total = AA
                End If
            End If

            'Monto capturado por el usuario
            If mCOL_CONCEPTOS("51").Capturado Then
                ' A captured 51 takes its first nonzero Cap1, Cap2 or Cap3; if all three are zero,
                ' the computed total stays. In either case 51A is cleared.
                If mCOL_CONCEPTOS("51").Cap1 <> 0 Then
                    mCOL_CONCEPTOS("51").Total = mCOL_CONCEPTOS("51").Cap1
                ElseIf mCOL_CONCEPTOS("51").Cap2 <> 0 Then
                    mCOL_CONCEPTOS("51").Total = mCOL_CONCEPTOS("51").Cap2
                ElseIf mCOL_CONCEPTOS("51").Cap3 <> 0 Then
                    mCOL_CONCEPTOS("51").Total = mCOL_CONCEPTOS("51").Cap3
                End If
                mCOL_CONCEPTOS("51A").Total = 0
            End If
            If mCOL_CONCEPTOS("51A").Capturado Then
                ' The 51A capture is checked after the 51 capture and clears 51. When both are
                ' captured, 51A wins and 51 ends at 0.
                If mCOL_CONCEPTOS("51A").Cap1 <> 0 Then
                    mCOL_CONCEPTOS("51A").Total = mCOL_CONCEPTOS("51A").Cap1
                ElseIf mCOL_CONCEPTOS("51A").Cap2 <> 0 Then
                    mCOL_CONCEPTOS("51A").Total = mCOL_CONCEPTOS("51A").Cap2
                ElseIf mCOL_CONCEPTOS("51A").Cap3 <> 0 Then
                    mCOL_CONCEPTOS("51A").Total = mCOL_CONCEPTOS("51A").Cap3
                End If
                mCOL_CONCEPTOS("51").Total = 0
            End If

        Catch err As Exception
            ' The worker's key identifies the failing record. The exception is not rethrown, so
            ' the run continues with the concepts as far as they had been set.
            MessageBox.Show("d_51_ISPT_Proyecta (" & oTRABAJADOR.Clave.Trim() & "): " & err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Hands the whole calculation, including the Operacion mode, to
    ''' MOD_FUNCIONES.CalculaISRNominaIncisoCMixto. Any exception it raises is shown in a message
    ''' box and not rethrown.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, Operacion As String)
        Try
            MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes tax, subsidy and credit on a monthly base derived from the period amount and its
    ''' day count, then scales each back to the period's days. It uses no accumulated amounts and no
    ''' remaining-sequence count. Captured amounts are checked concept by concept, each right after
    ''' it is computed.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc


        Try
            oTRABAJADOR = mTRABAJADOR

            Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim LimiteInferior As Double
            Dim CuotaFija As Double
            Dim Factor As Double
            Dim Excedente As Double
            Dim ExcedenteSubsidio As Double
            Dim CREDITO_SAT As Double
            Dim SUBSIDIO As Double
            Dim SUBSIDIO_NEGATIVO As Double
            Dim BASE_PAM As Double
            Dim QQ As Double
            Dim DIASxMES As Double

            Dim oTBI_01 As CLS_TABLAS_IMPUESTOS 'Tarifa 
            Dim oTBI_114 As CLS_TABLAS_IMPUESTOS 'Subsidio
            Dim oTBI_115 As CLS_TABLAS_IMPUESTOS 'Credito

            'Nota: para la proyeccion de percepciones del resto del AÑO
            '      se usan los dias en que permaneció el trabajador en el mes
            '     La BASE PAM capturada representa los dias laborados en el mes
            '      no se proyecta, solo se calcula el isr correspondiente a un mes
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            DIASxMES = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.DiasProyecta
            ' The DiasProyecta value read on the previous line is overwritten here, so the month
            ' length used below is the fixed 30.4166.
            DIASxMES = 30.4166


            'primer PASO: obtner base de impuestos
            QQ = mCOL_CONCEPTOS("DNOM").Total + mCOL_CONCEPTOS("DPEND").Total
            ' DNOM plus DPEND serve as the period's day count QQ. The period amount becomes a
            ' monthly base by dividing by QQ and multiplying by the month length: 5000 / 15 ×
            ' 30.4166 ≈ 10138.87.
            BASE_PAM = mCOL_CONCEPTOS("PGR1").Total / QQ * DIASxMES
            'Monto capturado por el usuario
            If mCOL_CONCEPTOS("PGR1").Cap1 <> 0 Then
                ' The first nonzero Cap1, Cap2 or Cap3 of PGR1 replaces its total, and the base is
                ' recomputed. This check ignores the Capturado flag.
                mCOL_CONCEPTOS("PGR1").Total = mCOL_CONCEPTOS("PGR1").Cap1
                BASE_PAM = mCOL_CONCEPTOS("PGR1").Total / QQ * DIASxMES
            ElseIf mCOL_CONCEPTOS("PGR1").Cap2 <> 0 Then
                mCOL_CONCEPTOS("PGR1").Total = mCOL_CONCEPTOS("PGR1").Cap2
                BASE_PAM = mCOL_CONCEPTOS("PGR1").Total / QQ * DIASxMES
            ElseIf mCOL_CONCEPTOS("PGR1").Cap3 <> 0 Then
                mCOL_CONCEPTOS("PGR1").Total = mCOL_CONCEPTOS("PGR1").Cap3
                BASE_PAM = mCOL_CONCEPTOS("PGR1").Total / QQ * DIASxMES
            End If
            ' With QQ at zero, Double division gives infinity or NaN instead of throwing, so the
            ' base is forced to 0 before the table lookups.
            If QQ = 0 Then BASE_PAM = 0

            ' All three rows are chosen by the same monthly base: GetTablaImpuestos113 for the
            ' tariff, GetTablaImpuestos114 for the subsidy and GetTablaImpuestos115 for the
            ' credit.
            oTBI_01 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BASE_PAM)
            Dim oTBI_112 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BASE_PAM)
            oTBI_114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BASE_PAM)

            LimiteInferior = oTBI_01.LimiteInferior
            CuotaFija = oTBI_01.CuotaFija
            Excedente = oTBI_01.Excedente / 100
            Factor = (BASE_PAM - LimiteInferior) * Excedente + CuotaFija
            ' The monthly tax from the bracket formula is scaled back to the period by dividing by
            ' the month length and multiplying by QQ. A monthly tax of 800 over 15 days gives 800
            ' / 30.4166 × 15 ≈ 394.52.
            mCOL_CONCEPTOS("IMP1").Total = Factor / DIASxMES * QQ

            If mCOL_CONCEPTOS("IMP1").Capturado Then
                ' A captured IMP1 with a nonzero Cap1, Cap2 or Cap3 replaces the computed tax. The
                ' subsidy below is still computed from the base, not from the captured value.
                If mCOL_CONCEPTOS("IMP1").Cap1 <> 0 Then
                    mCOL_CONCEPTOS("IMP1").Total = mCOL_CONCEPTOS("IMP1").Cap1
                ElseIf mCOL_CONCEPTOS("IMP1").Cap2 <> 0 Then
                    mCOL_CONCEPTOS("IMP1").Total = mCOL_CONCEPTOS("IMP1").Cap2
                ElseIf mCOL_CONCEPTOS("IMP1").Cap3 <> 0 Then
                    mCOL_CONCEPTOS("IMP1").Total = mCOL_CONCEPTOS("IMP1").Cap3
                End If
            End If

            LimiteInferior = oTBI_112.LimiteInferior
            CuotaFija = oTBI_112.CuotaFija
            ExcedenteSubsidio = oTBI_112.Excedente / 100
            ' The subsidy takes the excess over the subsidy row's lower limit and multiplies it by
            ' both the tariff percentage still held in Excedente and the subsidy row's own
            ' percentage. It then adds that row's fixed fee and scales the sum by
            ' gPARAMS02.FactorSubcidio.
            SUBSIDIO = (((BASE_PAM - LimiteInferior) * Excedente * ExcedenteSubsidio) + CuotaFija) * gPARAMS02.FactorSubcidio
            mCOL_CONCEPTOS("SUBS").Total = SUBSIDIO / DIASxMES * QQ
            ' SUBN holds the share of the unscaled subsidy removed by FactorSubcidio, prorated the
            ' same way as SUBS. With a factor of 1 it is 0.
            mCOL_CONCEPTOS("SUBN").Total = ((((BASE_PAM - LimiteInferior) * Excedente * ExcedenteSubsidio) + CuotaFija) - SUBSIDIO) / DIASxMES * QQ

            CREDITO_SAT = oTBI_114.CuotaFija
            ' The credit is the fixed fee of the GetTablaImpuestos115 row, prorated to QQ days. A
            ' nonzero Cap1, Cap2 or Cap3 replaces it whether or not Capturado is set.
            mCOL_CONCEPTOS("CRED").Total = CREDITO_SAT / DIASxMES * QQ
            'Monto capturado por el usuario
            If mCOL_CONCEPTOS("CRED").Cap1 <> 0 Then
                mCOL_CONCEPTOS("CRED").Total = mCOL_CONCEPTOS("CRED").Cap1
            ElseIf mCOL_CONCEPTOS("CRED").Cap2 <> 0 Then
                mCOL_CONCEPTOS("CRED").Total = mCOL_CONCEPTOS("CRED").Cap2
            ElseIf mCOL_CONCEPTOS("CRED").Cap3 <> 0 Then
                mCOL_CONCEPTOS("CRED").Total = mCOL_CONCEPTOS("CRED").Cap3
            End If

            'Concepto 51 si es a cargo
            Dim AA As Double
            ' Net tax after both subsidy and credit. A zero or negative net goes to 51A (as 0 or a
            ' negative amount) and 51 is set to 0, so both concepts are assigned on every path.
            AA = mCOL_CONCEPTOS("IMP1").Total - (mCOL_CONCEPTOS("SUBS").Total + mCOL_CONCEPTOS("CRED").Total)
            If AA > 0 Then
                mCOL_CONCEPTOS("51").Total = AA
                mCOL_CONCEPTOS("51A").Total = 0
            Else
                mCOL_CONCEPTOS("51").Total = 0
                mCOL_CONCEPTOS("51A").Total = AA
            End If
            'Monto capturado por el usuario
            If mCOL_CONCEPTOS("51").Capturado Then
                ' A captured 51 here does not clear 51A. The 51A override below needs only a
                ' nonzero Cap value, not the Capturado flag.
                If mCOL_CONCEPTOS("51").Cap1 <> 0 Then
                    mCOL_CONCEPTOS("51").Total = mCOL_CONCEPTOS("51").Cap1
                ElseIf mCOL_CONCEPTOS("51").Cap2 <> 0 Then
                    mCOL_CONCEPTOS("51").Total = mCOL_CONCEPTOS("51").Cap2
                ElseIf mCOL_CONCEPTOS("51").Cap3 <> 0 Then
                    mCOL_CONCEPTOS("51").Total = mCOL_CONCEPTOS("51").Cap3
                End If
            End If
            '                Monto capturado por el usuario
            If mCOL_CONCEPTOS("51A").Cap1 <> 0 Then
                ' The first nonzero Cap wins; when all three are zero, 51A keeps the computed net.
                mCOL_CONCEPTOS("51A").Total = mCOL_CONCEPTOS("51A").Cap1
            ElseIf mCOL_CONCEPTOS("51A").Cap2 <> 0 Then
                mCOL_CONCEPTOS("51A").Total = mCOL_CONCEPTOS("51A").Cap2
            ElseIf mCOL_CONCEPTOS("51A").Cap3 <> 0 Then
                mCOL_CONCEPTOS("51A").Total = mCOL_CONCEPTOS("51A").Cap3
            End If


        Catch err As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & oTRABAJADOR.Clave.Trim() & "): " & err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes 51B as the extra tax caused by concepts 30, 21 and 29, each only when its
    ''' Reglamento is 86. Each taxable amount is turned into a 30-day share and added to a month of
    ''' salary. The tax increase over the salary alone gives a rate, which is applied to the whole
    ''' amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim DiasAnio As Integer

        Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim SC_GRAVADA As Double
        Dim SC_SAT As Double
        Dim PGR1_SAT As Double

        Dim CONCEPTO30 As Double
        Dim CONCEPTO21 As Double
        Dim CONCEPTO29 As Double
        Dim DIAS_TRABAJADOR As Double
        Dim PGR1_SAT_125 As Double
        Dim DIFERENCIA As Double
        Dim DIFERENCIA_ANUAL As Double
        Dim DIAS_RESTANTES As Integer
        Dim DIFERENCIA_SIMPLE As Double
        Dim IMPUESTO_LIQUIDADO As Double
        Dim BASE_GRAVABLE_SAT As Double
        Dim ISR_BRUTO_SAT As Double
        Dim ISR_BRUTO_SAT_125 As Double
        Dim ISR_NETO_SAT As Double
        Dim BASE_GRAVABLE As Double
        Dim oIMP_SC As New CLS_IMPUESTOS
        Dim oIMP_SC_DP As New CLS_IMPUESTOS
        Dim oIMP_SC_DP2 As New CLS_IMPUESTOS
        Try

            mCOL_CONCEPTOS = mCONCEPTOS
            'Inicializacion de variables
            CONCEPTO29 = 0
            CONCEPTO30 = 0
            CONCEPTO21 = 0
            ' DiasAnio is 30, so SC_GRAVADA is thirty days of daily salary, and each proportional
            ' share below is amount / 365 × 30.
            DiasAnio = 30
            'Concepto 30
            SC_GRAVADA = mTRABAJADOR.SueldoDiario * DiasAnio
            ' Tax on the salary alone; its ISPT is the baseline subtracted in each of the three
            ' concept blocks.
            oIMP_SC.CalculoReglamento113SinSubsEmp_(SC_GRAVADA)
            If mCOL_CONCEPTOS("30").Reglamento = 86 Then
                If mCOL_CONCEPTOS("51B").Capturado Then
                    ' With 51B captured, concept 30 takes 51B's Cap1, and the 51B total is set
                    ' from Cap1 again further down.
                    CONCEPTO30 = mCOL_CONCEPTOS("51B").Cap1
                Else
                    '(Total - Exento) A.1
                    BASE_GRAVABLE = mCOL_CONCEPTOS("30").Total - mCOL_CONCEPTOS("EX30").Total
                    'Dias proporcionales
                    DIAS_TRABAJADOR = BASE_GRAVABLE / 365 * DiasAnio
                    'SC anterior + días proporcionales
                    BASE_GRAVABLE_SAT = SC_GRAVADA + DIAS_TRABAJADOR
                    oIMP_SC_DP.CalculoReglamento113SinSubsEmp_(BASE_GRAVABLE_SAT)
                    'A.2 Y A.3
                    DIFERENCIA_ANUAL = oIMP_SC_DP.ISPT - oIMP_SC.ISPT
                    'A.4
                    If DIAS_TRABAJADOR <> 0 Then
                        ' Worked example: a daily salary of 300 gives SC 9000. A taxable concept
                        ' 30 of 36500 gives a share of 36500 / 365 × 30 = 3000 and a base of
                        ' 12000. If the tax rises from 900 to 1500, the difference gives 600 /
                        ' 3000 = 0.2, and applied to 36500 that is 7300.
                        DIFERENCIA_SIMPLE = DIFERENCIA_ANUAL / DIAS_TRABAJADOR
                        CONCEPTO30 = BASE_GRAVABLE * DIFERENCIA_SIMPLE
                    Else
                        ' A zero share means a taxable amount of 0, so no rate can be derived and
                        ' the concept adds nothing.
                        CONCEPTO30 = 0
                    End If

                    ' When either 890Z or 590Z is captured and either has a nonzero Cap1, concept
                    ' 30 contributes nothing.
                    If (mCOL_CONCEPTOS("890Z").Capturado Or mCOL_CONCEPTOS("590Z").Capturado) And (mCOL_CONCEPTOS("890Z").Cap1 <> 0 Or mCOL_CONCEPTOS("590Z").Cap1 <> 0) Then
                        CONCEPTO30 = 0
                    End If
                End If

            Else
                CONCEPTO30 = 0
            End If
            'Concepto 21
            If mCOL_CONCEPTOS("21").Reglamento = 86 Then

                '"(Total - Exento) A.1
                BASE_GRAVABLE = mCOL_CONCEPTOS("21").Total - mCOL_CONCEPTOS("EX21").Total
                'Dias proporcionales
                DIAS_TRABAJADOR = BASE_GRAVABLE / 365 * DiasAnio
                'SC anterior + días proporcionales
                BASE_GRAVABLE_SAT = SC_GRAVADA + DIAS_TRABAJADOR
                ' Same steps as for concept 30, using EX21 as the exempt part and oIMP_SC_DP2 for
                ' the combined tax, with no 51B or 890Z/590Z checks.
                oIMP_SC_DP2.CalculoReglamento113SinSubsEmp_(BASE_GRAVABLE_SAT)
                'A.2 Y A.3
                DIFERENCIA_ANUAL = oIMP_SC_DP2.ISPT - oIMP_SC.ISPT
                'A.4
                If DIAS_TRABAJADOR <> 0 Then
                    DIFERENCIA_SIMPLE = DIFERENCIA_ANUAL / DIAS_TRABAJADOR
                    CONCEPTO21 = BASE_GRAVABLE * DIFERENCIA_SIMPLE
                Else
                    CONCEPTO21 = 0
                End If
            Else
                CONCEPTO21 = 0
            End If

            'Concepto 29

            If mCOL_CONCEPTOS("29").Reglamento = 86 Then

                'Total A.1
                BASE_GRAVABLE = mCOL_CONCEPTOS("29").Total
                'Dias proporcionales
                DIAS_TRABAJADOR = BASE_GRAVABLE / 365 * DiasAnio
                'SC anterior + días proporcionales
                BASE_GRAVABLE_SAT = SC_GRAVADA + DIAS_TRABAJADOR
                ' Concept 29 uses its whole total as the taxable amount, with no exempt part
                ' subtracted. oIMP_SC_DP2 is recalculated for this new base, replacing the concept
                ' 21 result.
                oIMP_SC_DP2.CalculoReglamento113SinSubsEmp_(BASE_GRAVABLE_SAT)
                'A.2 Y A.3
                DIFERENCIA_ANUAL = oIMP_SC_DP2.ISPT - oIMP_SC.ISPT
                'A.4
                If DIAS_TRABAJADOR <> 0 Then
                    DIFERENCIA_SIMPLE = DIFERENCIA_ANUAL / DIAS_TRABAJADOR
                    CONCEPTO29 = BASE_GRAVABLE * DIFERENCIA_SIMPLE
                Else
                    CONCEPTO29 = 0
                End If
            Else
                CONCEPTO29 = 0
            End If
            '51B

            If mCOL_CONCEPTOS("51B").Capturado Then
                mCOL_CONCEPTOS("51B").Total = mCOL_CONCEPTOS("51B").Cap1
            Else
                ' Sum of the three contributions, floored at 0 so a negative sum leaves 51B at 0.
                mCOL_CONCEPTOS("51B").Total = CONCEPTO30 + CONCEPTO21 + CONCEPTO29
                If mCOL_CONCEPTOS("51B").Total < 0 Then
                    mCOL_CONCEPTOS("51B").Total = 0
                End If
            End If


            'termina calculo 2011
            If mPERIODO.IsEspecial And (mPERIODO.IsEspecial2 = False) Then
                ' In a period with IsEspecial set and IsEspecial2 clear, 51, 51A, IMP1 and CRED
                ' are zeroed last. This replaces any value they held, captured or computed.
                mCOL_CONCEPTOS("51A").Total = 0
                mCOL_CONCEPTOS("51").Total = 0
                mCOL_CONCEPTOS("IMP1").Total = 0
                mCOL_CONCEPTOS("CRED").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_MELTANIA_507.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes 51C by applying to PGR3 the effective tax rate of one calendar month of daily
    ''' salary, unless 51C is captured.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Dim QVA As Integer
        Dim SC_GRAVADA As Double
        Dim factor As Double = 0
        Dim PGR3_SISTEMA As Double
        Dim oIMP_SC As New CLS_IMPUESTOS

        Try
            Dim CONCEPTO51C As CLS_CONCEPTO = mCONCEPTOS("51C")


            If CONCEPTO51C.Capturado Then
                ' A captured 51C takes the first nonzero Cap1, Cap2 or Cap3, and 0 when all three
                ' are zero.
                If CONCEPTO51C.Cap1 <> 0 Then
                    CONCEPTO51C.Total = CONCEPTO51C.Cap1
                ElseIf CONCEPTO51C.Cap2 <> 0 Then
                    CONCEPTO51C.Total = CONCEPTO51C.Cap2
                ElseIf CONCEPTO51C.Cap3 <> 0 Then
                    CONCEPTO51C.Total = CONCEPTO51C.Cap3
                Else
                    CONCEPTO51C.Total = 0
                End If
            Else
                ' The month length comes from the period's start date, for example 28 for February
                ' in a non-leap year.
                QVA = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                SC_GRAVADA = mTRABAJADOR.SueldoDiario * QVA
                oIMP_SC.CalculoReglamento113SinSubsEmp_(SC_GRAVADA)
                ' Effective rate is ISPT divided by the salary it was computed on. With a daily
                ' salary of 300 over 28 days, SC is 8400; a tax of 840 gives a rate of 0.1, so a
                ' PGR3 of 2000 yields 200.
                factor = oIMP_SC.ISPT / SC_GRAVADA
                PGR3_SISTEMA = mCONCEPTOS("PGR3").Total * factor
                If PGR3_SISTEMA < 0 Then
                    ' A negative result is moved to concept 800 as a positive amount, and 51C is
                    ' set to 0.
                    mCONCEPTOS("800").Total = PGR3_SISTEMA * -1
                    CONCEPTO51C.Total = 0
                Else
                    CONCEPTO51C.Total = PGR3_SISTEMA
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Moves a captured 51D amount to 890Z when negative (as its absolute value) or to 590Z when
    ''' positive. It then clears every 51D field, including Capturado, so a later run finds nothing
    ''' to move.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS("51D")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        If .Cap1 < 0 Then
                            mCONCEPTOS("890Z").Total = (.Cap1 * -1)
                        ElseIf .Cap1 > 0 Then
                            mCONCEPTOS("590Z").Total = .Cap1
                        End If
                    End If
                    mCONCEPTOS("51D").Cap1 = 0
                    mCONCEPTOS("51D").Cap2 = 0
                    mCONCEPTOS("51D").Cap3 = 0
                    mCONCEPTOS("51D").Total = 0
                    mCONCEPTOS("51D").Exento = 0
                    mCONCEPTOS("51D").Capturado = False

                End If
            End With


        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 51B to its first nonzero Cap1, Cap2 or Cap3 without checking Capturado. When all three
    ''' are zero, the total is left unchanged.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            mCOL_CONCEPTOS = mCONCEPTOS
            If mCOL_CONCEPTOS("51B").Cap1 <> 0 Then
                mCOL_CONCEPTOS("51B").Total = mCOL_CONCEPTOS("51B").Cap1
            ElseIf mCOL_CONCEPTOS("51B").Cap2 <> 0 Then
                mCOL_CONCEPTOS("51B").Total = mCOL_CONCEPTOS("51B").Cap2
            ElseIf mCOL_CONCEPTOS("51B").Cap3 <> 0 Then
                mCOL_CONCEPTOS("51B").Total = mCOL_CONCEPTOS("51B").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 51C from its captured Cap1, or 0 when Cap1 is zero. Otherwise it adds, for each saldo
    ''' record whose ClaveConcepto is 51C, either the installment or the remaining saldo, whichever
    ''' applies.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim Diferencia As Double
            Dim oSALDO As CLS_SALDOS

            With mCONCEPTOS
                If mCONCEPTOS("51C").Capturado Then
                    If mCONCEPTOS("51C").Cap1 <> 0 Then
                        mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                    Else
                        mCONCEPTOS("51C").Total = 0
                    End If
                Else
                    If mSALDOS Is Nothing Then
                    Else
                        For Each oSALDO In mSALDOS
                            If oSALDO.ClaveConcepto = "51C" Then
                                ' Saldo 1000 with descuento 300 adds 300 and leaves 700; saldo 200
                                ' with descuento 300 adds 200 and leaves 0. Equal values give a
                                ' difference of 0, so the whole saldo is taken.
                                Diferencia = oSALDO.Saldo - oSALDO.Descuento
                                With mCONCEPTOS("51C")
                                    ' Total is added to, not assigned, so it builds on whatever
                                    ' 51C already held and sums across several matching records.
                                    ' Saldo keeps only the last record's remainder.
                                    .Total += IIf(Diferencia > 0, oSALDO.Descuento, oSALDO.Saldo)
                                End With
                                mCONCEPTOS("51C").Saldo = (IIf(Diferencia > 0, Diferencia, 0))
                            End If
                        Next
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 51E to its first nonzero Cap1, Cap2 or Cap3 without checking Capturado; otherwise the
    ''' total stays as it was.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Only a captured 51B sets the total, from Cap1; otherwise the total is left as it was. In
    ''' every case Exento and Gravado are reset to 0, so 51B carries no exempt or taxable portion
    ''' after this call.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            mCOL_CONCEPTOS = mCONCEPTOS
            If mCOL_CONCEPTOS("51B").Capturado Then
                mCOL_CONCEPTOS("51B").Total = mCOL_CONCEPTOS("51B").Cap1
            Else
                'nada por hora extra dobles sin impuestos reparto gratificaciob especial
            End If
            mCOL_CONCEPTOS("51B").Exento = 0
            mCOL_CONCEPTOS("51B").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For 51C, a captured Cap1 becomes the total, and otherwise the total is untouched. Exento and
    ''' Gravado are reset on every call.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            mCOL_CONCEPTOS = mCONCEPTOS
            If mCOL_CONCEPTOS("51C").Capturado Then
                mCOL_CONCEPTOS("51C").Total = mCOL_CONCEPTOS("51C").Cap1
            Else
                'nada
            End If
            mCOL_CONCEPTOS("51C").Exento = 0
            mCOL_CONCEPTOS("51C").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For 51D, a captured Cap1 becomes the total and an uncaptured total is left alone. Exento and
    ''' Gravado are always cleared.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            mCOL_CONCEPTOS = mCONCEPTOS
            If mCOL_CONCEPTOS("51D").Capturado Then
                mCOL_CONCEPTOS("51D").Total = mCOL_CONCEPTOS("51D").Cap1
            Else
                'SOLO CALCULO CAMBIOS AL CONCEPTO 51 2011
            End If
            mCOL_CONCEPTOS("51D").Exento = 0
            mCOL_CONCEPTOS("51D").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For 51E, a captured Cap1 becomes the total and nothing is computed otherwise. Exento and
    ''' Gravado are always zeroed.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS


        Try

            mCOL_CONCEPTOS = mCONCEPTOS

            If mCOL_CONCEPTOS("51E").Capturado Then
                mCOL_CONCEPTOS("51E").Total = mCOL_CONCEPTOS("51E").Cap1
            Else
                'solo calculo cambios al concepto 51 2011
            End If

            mCOL_CONCEPTOS("51E").Exento = 0
            mCOL_CONCEPTOS("51E").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes 51G as 10% of 01A's total, with no capture override: 10000 gives 1000.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                Dim RH_B As Double
                RH_B = .Item("01A").Total * 0.1  'deducible
                .Item("51G").Total = RH_B
            End With
        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For 51H, a captured Cap1 becomes the total and an uncaptured total is kept. Exento and
    ''' Gravado are always reset to 0.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            mCOL_CONCEPTOS = mCONCEPTOS
            If mCOL_CONCEPTOS("51H").Capturado Then
                mCOL_CONCEPTOS("51H").Total = mCOL_CONCEPTOS("51H").Cap1
            Else
                'SOLO CALCULO CAMBIOS AL CONCEPTO 51
            End If
            mCOL_CONCEPTOS("51H").Exento = 0
            mCOL_CONCEPTOS("51H").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For 51I, a captured Cap1 becomes the total and nothing is computed otherwise. Exento and
    ''' Gravado are cleared on each call.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            mCOL_CONCEPTOS = mCONCEPTOS
            If mCOL_CONCEPTOS("51I").Capturado Then
                mCOL_CONCEPTOS("51I").Total = mCOL_CONCEPTOS("51I").Cap1
            Else
                'SOLO CALCULO CAMBIOS AL CONCEPTO 51 2011
            End If
            mCOL_CONCEPTOS("51I").Exento = 0
            mCOL_CONCEPTOS("51I").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            mCOL_CONCEPTOS = mCONCEPTOS
            If mCOL_CONCEPTOS("51J").Capturado Then
                mCOL_CONCEPTOS("51J").Total = mCOL_CONCEPTOS("51J").Cap1
            Else

                ' Minus 16% of 01A's total: 10000 gives -1600.
                mCOL_CONCEPTOS("51J").Total = mCOL_CONCEPTOS("01A").Total * 0.16 * -1
            End If
            mCOL_CONCEPTOS("51J").Exento = 0
            mCOL_CONCEPTOS("51J").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unless captured, 51F is two thirds of 51J with the sign flipped, so a 51J of -1600 gives
    ''' 1066.67. It reads 51J's total as it stands, so 51J has to be computed first for the two to
    ''' match.
    ''' </summary>
    Public Function d_51F_IVA_RETENIDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            mCOL_CONCEPTOS = mCONCEPTOS

            If mCOL_CONCEPTOS("51F").Capturado Then
                mCOL_CONCEPTOS("51F").Total = mCOL_CONCEPTOS("51F").Cap1
            Else

                mCOL_CONCEPTOS("51F").Total = (mCOL_CONCEPTOS("51J").Total / 3 * 2) * -1
            End If
            mCOL_CONCEPTOS("51F").Exento = 0
            mCOL_CONCEPTOS("51F").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function
End Class
