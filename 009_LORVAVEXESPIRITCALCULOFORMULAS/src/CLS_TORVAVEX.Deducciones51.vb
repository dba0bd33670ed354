' Computes the period's tax withholding for one worker in four variants and writes the results in
' place into the concept collection passed in, keyed by codes such as "PGR1", "IMP1", "CRED",
' "SUBS", "51" and "51A". Three variants build a taxable base from PGR1, in some cases adding
' month-to-date AcumuladoMensual values from the annual collection or a projection. They look up
' bracket rows with CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113 and 115 and compute tax as (base −
' LimiteInferior) × Excedente/100 + CuotaFija, with the 115 row's CuotaFija as the credit. They
' then net IMP1 − CRED into 51 when positive or into 51A, kept negative, when below zero. Captured
' values (the Capturado flag and Cap1/Cap2/Cap3) override computed totals at several steps, so the
' order of those steps decides which value wins. The fourth variant only hands its arguments to
' MOD_FUNCIONES.CalculaISRNominaIncisoCMixto.
Imports LORVAVEX.ESPIRIT.MODELO
Imports LORVAVEX.ESPIRIT.CALCULO

Partial Public Class CLS_TORVAVEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Picks one of three bases. At month end (IsMesFin), it uses the whole month's PGR1 + PSGR,
    ''' current plus accumulated, and subtracts tax already withheld this month. Mid-month it does
    ''' the same once month-to-date days exceed the nominal month days. Otherwise it scales the
    ''' period's gravado to DiasX days and prorates the tax back by days worked.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim pTRABAJADOR As CLS_TRABAJADORc
        Try

            pTRABAJADOR = mTRABAJADOR
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim pPERIODO As CLS_PERIODO = mPERIODO
            Dim pANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim Nivel1_Inferior As Double
            Dim Nivel1_CuotaFija As Double
            Dim Nivel1_Excedente As Double
            Dim Nivel1_ISR As Double
            Dim Nivel1_ISR_SUelto As Double
            Dim Nivel1_SUBS_SUelto As Double
            Dim Nivel1_CRED_SUelto As Double
            Dim Nivel1_Subsidio As Double
            Dim Nivel1_Credito As Double
            Dim OPERACION_PRIMERA As Double
            Dim OPERACION_SEGUNDA As Double
            Dim OPERACION_TERCERA As Double
            Dim OPERACION_CUARTA As Double
            Dim DifPGravado As Double

            ' DiasX is the projection span, and the prorated tax and credit divide by it. Because
            ' these are Double divisions, a zero DiasProyecta would yield Infinity or NaN rather
            ' than raise an error.
            Dim DiasX As Double = gPARAMS02.DiasProyecta
            Dim DiasPeriodo As Integer
            Dim DiasPeriodoMensual As Integer

            DiasPeriodo = pPERIODO.Dias
            ' Gives the nominal days in the month: 7 per sequence when Categoria starts with "S",
            ' otherwise 15. For example, 4 weekly sequences give 28 and 2 sequences of another
            ' category give 30.
            DiasPeriodoMensual = IIf(Mid(pPERIODO.Categoria, 1, 1) = "S", 7 * pPERIODO.SecuenciasMes, 15 * pPERIODO.SecuenciasMes)

            If Mid(pPERIODO.Categoria, 1, 1) = "S" Then
                DiasPeriodo = DiasPeriodo + 1
            End If

            ' Counts this period's days worked as the sum of seven day concepts minus DAUS and
            ' DINCAP. For example, DVIG 7 with DAUS 1 gives 6.
            Dim pDiasTrabajados As Double = pCONCEPTOS.Item("DVIG").Total + pCONCEPTOS.Item("DPEND").Total + pCONCEPTOS.Item("DVAC").Total + pCONCEPTOS.Item("DIASC").Total + pCONCEPTOS.Item("SEPD").Total + pCONCEPTOS.Item("DFXV").Total + pCONCEPTOS.Item("DIASX").Total
            pDiasTrabajados = pDiasTrabajados - pCONCEPTOS.Item("DAUS").Total
            pDiasTrabajados = pDiasTrabajados - pCONCEPTOS.Item("DINCAP").Total

            ' Applies the same sum to the month-to-date accumulations, i.e. days already paid
            ' earlier in this month. Added to pDiasTrabajados, this total decides whether the
            ' month counts as complete.
            Dim pDiasTrabajadosMe As Double = pANUALES.Item("DVIG").AcumuladoMensual + pANUALES.Item("DPEND").AcumuladoMensual + pANUALES.Item("DVAC").AcumuladoMensual + pANUALES.Item("DIASC").AcumuladoMensual + pANUALES.Item("SEPD").AcumuladoMensual + pANUALES.Item("DFXV").AcumuladoMensual + pANUALES.Item("DIASX").AcumuladoMensual
            pDiasTrabajadosMe = pDiasTrabajadosMe - pANUALES.Item("DAUS").AcumuladoMensual
            pDiasTrabajadosMe = pDiasTrabajadosMe - pANUALES.Item("DINCAP").AcumuladoMensual

            If pDiasTrabajados + pDiasTrabajadosMe > DiasPeriodoMensual Then
            End If


            ' Resets the outputs first, so that a net of exactly zero, which sets neither 51 nor
            ' 51A further down, leaves both at zero instead of any earlier value.
            pCONCEPTOS.Item("IMP1").Total = 0
            pCONCEPTOS.Item("SUBS").Total = 0
            pCONCEPTOS.Item("CRED").Total = 0
            pCONCEPTOS.Item("51").Total = 0
            pCONCEPTOS.Item("51A").Total = 0

            ' Requires both positive gravado and positive days; otherwise the Else branch zeroes
            ' IMP1, SUBS and CRED. VB's And evaluates both operands, which is harmless here.
            If pCONCEPTOS.Item("PGR1").Total > 0 And pDiasTrabajados > 0 Then

                If pPERIODO.IsMesFin Then
                    ' At month end, the base is the full month: current PGR1 and PSGR plus their
                    ' accumulations. The IIf test is already satisfied by the enclosing condition.
                    OPERACION_PRIMERA = IIf(pDiasTrabajados > 0, (pANUALES.Item("PGR1").AcumuladoMensual + pCONCEPTOS.Item("PGR1").Total + pCONCEPTOS.Item("PSGR").Total + pANUALES.Item("PSGR").AcumuladoMensual), 0)
                Else
                    ' Example: weekly with 4 sequences gives 28 days. Then 21 accumulated plus 7
                    ' current is not above 28, so the projection path is taken, while 22 + 7 takes
                    ' this accumulated path.
                    If pDiasTrabajados + pDiasTrabajadosMe > DiasPeriodoMensual Then
                        OPERACION_PRIMERA = pCONCEPTOS.Item("PGR1").Total + pANUALES.Item("PGR1").AcumuladoMensual + pCONCEPTOS.Item("PSGR").Total + pANUALES.Item("PSGR").AcumuladoMensual
                    Else
                        ' Projects the daily gravado over DiasX. For example, 3500 over 7 days is
                        ' 500 per day, and with a DiasX of 30 the base is 15000.
                        OPERACION_PRIMERA = IIf(pDiasTrabajados > 0, ((pCONCEPTOS.Item("PGR1").Total + pCONCEPTOS.Item("PSGR").Total) / pDiasTrabajados) * DiasX, 0)
                    End If
                End If

                ' The first nonzero of Cap1, Cap2 and Cap3 replaces the computed base. It is also
                ' written back to PGR1.Total, so later reads of PGR1 see the captured amount.
                If pCONCEPTOS.Item("PGR1").Cap1 <> 0 Then
                    pCONCEPTOS.Item("PGR1").Total = pCONCEPTOS.Item("PGR1").Cap1
                    OPERACION_PRIMERA = pCONCEPTOS.Item("PGR1").Total
                ElseIf pCONCEPTOS.Item("PGR1").Cap2 <> 0 Then
                    pCONCEPTOS.Item("PGR1").Total = pCONCEPTOS.Item("PGR1").Cap2
                    OPERACION_PRIMERA = pCONCEPTOS.Item("PGR1").Total
                ElseIf pCONCEPTOS.Item("PGR1").Cap3 <> 0 Then
                    pCONCEPTOS.Item("PGR1").Total = pCONCEPTOS.Item("PGR1").Cap3
                    OPERACION_PRIMERA = pCONCEPTOS.Item("PGR1").Total
                End If


                ' Each lookup receives the base. The tax below reads the 113 row, and the credit
                ' reads the 115 row's CuotaFija.
                Dim oTablaImp As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(OPERACION_PRIMERA)
                Dim oTablaImpSub As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(OPERACION_PRIMERA)
                Dim oTablaImpCred As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(OPERACION_PRIMERA)

                Nivel1_Inferior = oTablaImp.LimiteInferior
                Nivel1_CuotaFija = oTablaImp.CuotaFija
                ' Excedente is held as a percentage, so 10.88 becomes the rate 0.1088.
                Nivel1_Excedente = oTablaImp.Excedente / 100

                ' Example: base 15000, LimiteInferior 10000, rate 0.10 and CuotaFija 500 give 5000
                ' × 0.10 + 500 = 1000.
                Nivel1_ISR = (OPERACION_PRIMERA - Nivel1_Inferior) * Nivel1_Excedente + Nivel1_CuotaFija

                ' On the full-month paths, the IMP1 already withheld this month is subtracted so
                ' this period carries only the remainder. On the projection path, the tax is
                ' scaled back to the days worked, e.g. 1000 / 30 × 7 = 233.33.
                If pPERIODO.IsMesFin Then
                    Nivel1_ISR = Nivel1_ISR - pANUALES.Item("IMP1").AcumuladoMensual
                Else
                    If pDiasTrabajados + pDiasTrabajadosMe > DiasPeriodoMensual Then
                        Nivel1_ISR = Nivel1_ISR - pANUALES.Item("IMP1").AcumuladoMensual
                    Else
                        Nivel1_ISR = (Nivel1_ISR / DiasX) * pDiasTrabajados
                    End If
                End If

                pCONCEPTOS.Item("IMP1").Total = Nivel1_ISR
                ' A captured IMP1 takes only Cap1, unlike the Cap1→Cap2→Cap3 chain used for PGR1.
                If pCONCEPTOS.Item("IMP1").Capturado = True Then
                    pCONCEPTOS.Item("IMP1").Total = pCONCEPTOS.Item("IMP1").Cap1
                End If

                pCONCEPTOS.Item("SUBS").Total = 0

                ' The credit is the flat CuotaFija of the 115 row. It follows the same month-end,
                ' full-month or prorate choice as the tax, so both sit on the same footing before
                ' netting.
                Nivel1_Credito = oTablaImpCred.CuotaFija
                If pPERIODO.IsMesFin Then
                    Nivel1_Credito = Nivel1_Credito - pANUALES.Item("CRED").AcumuladoMensual
                Else
                    If pDiasTrabajados + pDiasTrabajadosMe > DiasPeriodoMensual Then
                        Nivel1_Credito = Nivel1_Credito - pANUALES.Item("CRED").AcumuladoMensual
                    Else
                        Nivel1_Credito = (Nivel1_Credito / DiasX) * pDiasTrabajados
                    End If
                End If

                pCONCEPTOS.Item("CRED").Total = Nivel1_Credito
                If pCONCEPTOS.Item("CRED").Capturado = True Then
                    pCONCEPTOS.Item("CRED").Total = pCONCEPTOS.Item("CRED").Cap1
                End If

            Else
                pCONCEPTOS.Item("IMP1").Total = 0
                pCONCEPTOS.Item("SUBS").Total = 0
                pCONCEPTOS.Item("CRED").Total = 0
            End If

            ' A positive net goes to 51 and a negative one to 51A as a negative number. A zero net
            ' leaves both at the zero set earlier.
            OPERACION_CUARTA = pCONCEPTOS.Item("IMP1").Total - pCONCEPTOS.Item("CRED").Total

            If OPERACION_CUARTA > 0 Then
                pCONCEPTOS.Item("51").Total = OPERACION_CUARTA
                pCONCEPTOS.Item("51A").Total = 0
                '----------------------------------------------------------------------
            ElseIf OPERACION_CUARTA < 0 Then
                pCONCEPTOS.Item("51").Total = 0
                pCONCEPTOS.Item("51A").Total = OPERACION_CUARTA
            End If


            ' The month-end adjustment runs only when PERC is positive. It decides what happens
            ' when the month's recalculated IMP1 has turned negative.
            If pPERIODO.IsMesFin And pCONCEPTOS.Item("PERC").Total > 0 Then
                Dim DiasMes As Integer
                Dim TotalDiasM As Double
                ' Uses the calendar length of the month containing FechaInicial, e.g. 29 for
                ' February in a leap year.
                DiasMes = Date.DaysInMonth(Year(pPERIODO.FechaInicial), Month(pPERIODO.FechaInicial))
                TotalDiasM = 0

                ' TotalDiasM uses four day concepts, not the seven counted for pDiasTrabajados,
                ' current and accumulated. DINCAP is subtracted by absolute value, so it reduces
                ' the count whether stored positive or negative.
                TotalDiasM += pCONCEPTOS.Item("DVIG").Total + pCONCEPTOS.Item("SEPD").Total + pCONCEPTOS.Item("DPEND").Total + pCONCEPTOS.Item("DVAC").Total
                TotalDiasM = TotalDiasM - (pCONCEPTOS.Item("DAUS").Total + IIf(pCONCEPTOS.Item("DINCAP").Total < 0, pCONCEPTOS.Item("DINCAP").Total * -1, pCONCEPTOS.Item("DINCAP").Total))
                TotalDiasM += pANUALES.Item("DVIG").AcumuladoMensual + pANUALES.Item("SEPD").AcumuladoMensual + pANUALES.Item("DPEND").AcumuladoMensual + pANUALES.Item("DVAC").AcumuladoMensual
                TotalDiasM = TotalDiasM - (pANUALES.Item("DAUS").AcumuladoMensual + IIf(pANUALES.Item("DINCAP").AcumuladoMensual < 0, pANUALES.Item("DINCAP").AcumuladoMensual * -1, pANUALES.Item("DINCAP").AcumuladoMensual))
                ' With Aplica_Dev_ISR, a negative IMP1 is moved as a positive amount into concept
                ' "800", 51 is cleared, and 51A becomes the credit prorated to days present,
                ' negated. For example, CRED 300, DiasMes 30 and TotalDiasM 15 give −150.
                If pTRABAJADOR.Aplica_Dev_ISR = True And pCONCEPTOS.Item("IMP1").Total < 0 Then
                    pCONCEPTOS.Item("800").Total = pCONCEPTOS.Item("IMP1").Total * -1
                    pCONCEPTOS.Item("51").Total = 0
                    pCONCEPTOS.Item("51A").Total = pCONCEPTOS.Item("CRED").Total / DiasMes * TotalDiasM * -1
                    If pCONCEPTOS.Item("PERC").Total <= 0 Then
                        pCONCEPTOS.Item("IMP1").Total = 0
                        pCONCEPTOS.Item("CRED").Total = 0
                        pCONCEPTOS.Item("800").Total = 0
                    End If
                ElseIf pTRABAJADOR.Aplica_Dev_ISR = False And pCONCEPTOS.Item("IMP1").Total < 0 Then
                    pCONCEPTOS.Item("IMP1").Total = 0
                    pCONCEPTOS.Item("CRED").Total = 0
                    pCONCEPTOS.Item("51").Total = 0
                    pCONCEPTOS.Item("51A").Total = 0
                End If
            End If

            ' A captured 51 clears 51A and takes the first nonzero Cap; if all three Caps are
            ' zero, 51 keeps its computed total. The 51A block runs after this one, so when both
            ' are captured 51A wins and 51 ends at zero.
            If pCONCEPTOS.Item("51").Capturado = True Then
                pCONCEPTOS.Item("51A").Total = 0
                If pCONCEPTOS.Item("51").Cap1 <> 0 Then
                    pCONCEPTOS.Item("51").Total = pCONCEPTOS.Item("51").Cap1
                ElseIf pCONCEPTOS.Item("51").Cap2 <> 0 Then
                    pCONCEPTOS.Item("51").Total = pCONCEPTOS.Item("51").Cap2
                ElseIf pCONCEPTOS.Item("51").Cap3 <> 0 Then
                    pCONCEPTOS.Item("51").Total = pCONCEPTOS.Item("51").Cap3
                End If
            End If

            If pCONCEPTOS.Item("51A").Capturado = True Then
                pCONCEPTOS.Item("51").Total = 0
                If pCONCEPTOS.Item("51A").Cap1 <> 0 Then
                    pCONCEPTOS.Item("51A").Total = pCONCEPTOS.Item("51A").Cap1
                ElseIf pCONCEPTOS.Item("51A").Cap2 <> 0 Then
                    pCONCEPTOS.Item("51A").Total = pCONCEPTOS.Item("51A").Cap2
                ElseIf pCONCEPTOS.Item("51A").Cap3 <> 0 Then
                    pCONCEPTOS.Item("51A").Total = pCONCEPTOS.Item("51A").Cap3
                End If
            End If

        Catch ex As Exception
            ' The exception is shown with the worker's Clave and not rethrown, so the collection
            ' keeps whatever was written before the failure.
            MessageBox.Show("d_51_ISR_ (" & pTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Projects the month's gravado by adding SueldoDiario times the days still to come. It
    ''' computes full-month tax and credit less what this month already withheld, then nets into 51
    ''' or 51A, prorating by days at month end.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim pTRABAJADOR As CLS_TRABAJADORc
        Try

            pTRABAJADOR = mTRABAJADOR
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim pPERIODO As CLS_PERIODO = mPERIODO
            Dim pANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim Nivel1_Inferior As Double
            Dim Nivel1_CuotaFija As Double
            Dim Nivel1_Excedente As Double
            Dim Nivel1_ISR As Double
            Dim Nivel1_Subsidio As Double
            Dim Nivel1_Credito As Double
            Dim OPERACION_PRIMERA As Double
            Dim OPERACION_SEGUNDA As Double

            Dim SecAjuste As Integer        'Factor Semanas Ajuste mensual isn
            Dim SecISN As Integer           'Semana Calculo ISN
            Dim macro_PeriodosMes As Integer
            Dim PDiasV As Integer           ' plVaca                   'Dias de vacaciones
            Dim PDiasP As Integer           ' plPrima Vacacional       'Prima vacacional
            Dim PMFI_PD As Integer
            Dim pEliminaVaca As Boolean

            ' SecAjuste counts the periods left, including the current one. For example,
            ' SecuenciasMes 4 and SecuenciaActual 2 give 3, and the value is clamped to at least
            ' 1.
            SecAjuste = pPERIODO.SecuenciasMes - pPERIODO.SecuenciaActual + 1
            ' The Double totals are stored in Integers, so fractional days are rounded by VB's
            ' conversion, which rounds halves to even. PDiasP then adds the month-to-date
            ' counterparts.
            PDiasV = pCONCEPTOS.Item("DVIG").Total + pCONCEPTOS.Item("SEPD").Total + pCONCEPTOS.Item("DVAC").Total
            PDiasP = PDiasV + pANUALES.Item("DVIG").AcumuladoMensual + pANUALES.Item("SEPD").AcumuladoMensual + pANUALES.Item("DVAC").AcumuladoMensual

            If SecAjuste <= 0 Then SecAjuste = 1
            ' For TipoNomina other than "6", a period counts 7 days when Categoria is exactly
            ' "SEMANAL" and 15 otherwise. For "6", it counts this period's own days.
            If pPERIODO.TipoNomina.ToString.Trim <> "6" Then
                'Periodo X 15 dias en dias X 7 para semanales
                PMFI_PD = IIf(pPERIODO.Categoria = "SEMANAL", 7, 15)
            Else
                PMFI_PD = PDiasV
            End If
            ' Gives the days still to project: zero at month end, otherwise all remaining periods
            ' minus the current one, whose pay is already in PGR1. For example, 3 weekly periods
            ' give 21 − 7 = 14 days.
            SecISN = IIf(pPERIODO.IsMesFin, 0, SecAjuste * PMFI_PD)
            If SecISN > 0 Then SecISN = SecISN - PMFI_PD

            ' Nominal month days, e.g. 4 × 7 = 28 or 2 × 15 = 30. It is the divisor for the
            ' month-end proration further down.
            macro_PeriodosMes = pPERIODO.SecuenciasMes * IIf(pPERIODO.Categoria = "SEMANAL", 7, 15)     'Periodos mensuales

            ' A captured PGR1 (Cap1) becomes the whole base with no accumulation or projection.
            ' Otherwise the base is, for example, 3500 current + 3500 accumulated + 500 × 14 =
            ' 14000.
            If pCONCEPTOS.Item("PGR1").Capturado = True Then
                pCONCEPTOS.Item("PGR1").Total = pCONCEPTOS.Item("PGR1").Cap1
                OPERACION_PRIMERA = pCONCEPTOS.Item("PGR1").Total
            Else
                OPERACION_PRIMERA = pCONCEPTOS.Item("PGR1").Total + pANUALES.Item("PGR1").AcumuladoMensual + pTRABAJADOR.SueldoDiario * SecISN
            End If


            ' Tests PGR1.Total after the captured override above may have replaced it.
            If pCONCEPTOS.Item("PGR1").Total > 0 Then
                ' ''---Faltan las Cuotas Sindicales------------------------------
                Dim oTablaImp As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(OPERACION_PRIMERA)
                Dim oTablaImpSub As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(OPERACION_PRIMERA)
                Dim oTablaImpCred As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(OPERACION_PRIMERA)

                ' A captured Cap1 replaces the tax outright. Otherwise the full projected tax is
                ' reduced by the IMP1 accumulated this month, with no day proration, because the
                ' base already covers the rest of the month.
                If pCONCEPTOS.Item("IMP1").Capturado = True Then
                    pCONCEPTOS.Item("IMP1").Total = pCONCEPTOS.Item("IMP1").Cap1
                Else
                    Nivel1_Inferior = oTablaImp.LimiteInferior
                    Nivel1_CuotaFija = oTablaImp.CuotaFija
                    Nivel1_Excedente = oTablaImp.Excedente / 100
                    Nivel1_ISR = (OPERACION_PRIMERA - Nivel1_Inferior) * Nivel1_Excedente + Nivel1_CuotaFija
                    pCONCEPTOS.Item("IMP1").Total = Nivel1_ISR - pANUALES.Item("IMP1").AcumuladoMensual
                End If


                If pCONCEPTOS.Item("CRED").Capturado = True Then
                    pCONCEPTOS.Item("CRED").Total = pCONCEPTOS.Item("CRED").Cap1
                Else
                    Nivel1_Credito = oTablaImpCred.CuotaFija
                    pCONCEPTOS.Item("CRED").Total = Nivel1_Credito - pANUALES.Item("CRED").AcumuladoMensual
                End If

            Else
                pCONCEPTOS.Item("IMP1").Total = 0
                pCONCEPTOS.Item("CRED").Total = 0
                pCONCEPTOS.Item("SUBS").Total = 0
            End If

            ' Nets tax and credit. SUBS is not part of this difference.
            OPERACION_SEGUNDA = pCONCEPTOS.Item("IMP1").Total - pCONCEPTOS.Item("CRED").Total

            If OPERACION_SEGUNDA > 0 Then
                ' Mid-month, 51 is the net less the month-to-date 51A accumulation. At month end,
                ' that amount is spread over nominal month days and multiplied by days present,
                ' e.g. 600 / 30 × (30 − 2) = 560.
                If pPERIODO.IsMesFin = False Then
                    pCONCEPTOS.Item("51").Total = OPERACION_SEGUNDA - pANUALES.Item("51A").AcumuladoMensual
                Else
                    pCONCEPTOS.Item("51").Total = ((OPERACION_SEGUNDA - pANUALES.Item("51A").AcumuladoMensual) / macro_PeriodosMes) * (PDiasP - pCONCEPTOS.Item("DAUS").Total)
                End If
                pCONCEPTOS.Item("51A").Total = 0
                '----------------------------------------------------------------------
            ElseIf OPERACION_SEGUNDA < 0 Then 'SALDO A FAVOR
                ' A negative net mid-month is kept whole, except for TipoNomina "6", where it is
                ' scaled by (PDiasV − DAUS) / PDiasV, e.g. −70 / 7 × 6 = −60. At month end it gets
                ' the same month proration as a positive net but without the 51A subtraction.
                If pPERIODO.IsMesFin = False Then
                    If pPERIODO.TipoNomina.ToString.Trim <> "6" Then
                        pCONCEPTOS.Item("51A").Total = OPERACION_SEGUNDA
                    Else
                        ' Pagos a semanas
                        pCONCEPTOS.Item("51A").Total = (OPERACION_SEGUNDA / PDiasV) * (PDiasV - pCONCEPTOS.Item("DAUS").Total)
                    End If
                Else
                    pCONCEPTOS.Item("51A").Total = (OPERACION_SEGUNDA / macro_PeriodosMes) * (PDiasP - pCONCEPTOS.Item("DAUS").Total)
                End If
                pCONCEPTOS.Item("51").Total = 0
            End If


            'PARA PRIMAS VACACIONALES Y AGUINALDO
            'En la tabla las cuentas 52 y 53 que se mandan a llamar:
            'Valor de la cuenta 51IMP, valor solo, sin importar si es positivo o negativo
            'En caso de ser 0 no imprimir valor
            'Clave de la cuenta 51IMP: Se mandan con la operación que da la columna
            ' 51: IMP1-SUBS-CRED, solo cuando sea positivo
            ' 51A: IMP1-SUBS-CRED, solo cuando sea negativo

            If pCONCEPTOS.Item("51").Capturado = True Then
                ' A captured 51 takes the first nonzero Cap, and 51A is then cleared even when all
                ' Caps are zero.
                If pCONCEPTOS.Item("51").Cap1 <> 0 Then
                    pCONCEPTOS.Item("51").Total = pCONCEPTOS.Item("51").Cap1
                ElseIf pCONCEPTOS.Item("51").Cap2 <> 0 Then
                    pCONCEPTOS.Item("51").Total = pCONCEPTOS.Item("51").Cap2
                ElseIf pCONCEPTOS.Item("51").Cap3 <> 0 Then
                    pCONCEPTOS.Item("51").Total = pCONCEPTOS.Item("51").Cap3
                End If
                pCONCEPTOS.Item("51A").Total = 0
            End If
            ' Captured 51A is applied last and clears 51, so it prevails when both flags are set.
            If pCONCEPTOS.Item("51A").Capturado = True Then
                If pCONCEPTOS.Item("51A").Cap1 <> 0 Then
                    pCONCEPTOS.Item("51A").Total = pCONCEPTOS.Item("51A").Cap1
                ElseIf pCONCEPTOS.Item("51A").Cap2 <> 0 Then
                    pCONCEPTOS.Item("51A").Total = pCONCEPTOS.Item("51A").Cap2
                ElseIf pCONCEPTOS.Item("51A").Cap3 <> 0 Then
                    pCONCEPTOS.Item("51A").Total = pCONCEPTOS.Item("51A").Cap3
                End If
                pCONCEPTOS.Item("51").Total = 0
            End If

        Catch ex As Exception
            ' The failure is reported with the worker's Clave and swallowed; totals written before
            ' it remain.
            MessageBox.Show("d_51_ISPT_Proyecta (" & pTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates the whole calculation, including the Operacion string, to
    ''' MOD_FUNCIONES.CalculaISRNominaIncisoCMixto. The error message carries no worker key because
    ''' the worker is not read here.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try

            Call MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Works from the current period's concepts only. It scales the period's gravado to DiasX days,
    ''' looks up tax and credit, and prorates both back by the days worked, with no month-to-date
    ''' accumulation.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaDiasFijos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim pTRABAJADOR As CLS_TRABAJADORc
        Try

            pTRABAJADOR = mTRABAJADOR
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim DiasX As Double = gPARAMS02.DiasProyecta


            Dim Nivel1_Inferior As Double
            Dim Nivel1_CuotaFija As Double
            Dim Nivel1_Excedente As Double
            Dim Nivel1_ISR As Double
            Dim Nivel1_Subsidio As Double
            Dim Nivel1_Credito As Double
            Dim OPERACION_PRIMERA As Double
            Dim OPERACION_SEGUNDA As Double
            Dim pDiasTrabajados As Double

            ' Counts six day concepts less DAUS. DIASX and DINCAP are not part of this count.
            pDiasTrabajados = pCONCEPTOS.Item("DVIG").Total + pCONCEPTOS.Item("DPEND").Total + pCONCEPTOS.Item("DVAC").Total + pCONCEPTOS.Item("DIASC").Total + pCONCEPTOS.Item("SEPD").Total + pCONCEPTOS.Item("DFXV").Total
            pDiasTrabajados = pDiasTrabajados - pCONCEPTOS.Item("DAUS").Total

            ' Only positive PGR1 is required. With zero days the base is 0, and the tax and credit
            ' are multiplied by zero days, so they come out as zero.
            If pCONCEPTOS.Item("PGR1").Total > 0 Then
                OPERACION_PRIMERA = IIf(pDiasTrabajados > 0, (pCONCEPTOS.Item("PGR1").Total / pDiasTrabajados) * DiasX, 0)
                ' The first nonzero Cap replaces both PGR1.Total and the base, as in d_51_ISPT_.
                If pCONCEPTOS.Item("PGR1").Cap1 <> 0 Then
                    pCONCEPTOS.Item("PGR1").Total = pCONCEPTOS.Item("PGR1").Cap1
                    OPERACION_PRIMERA = pCONCEPTOS.Item("PGR1").Total
                ElseIf pCONCEPTOS.Item("PGR1").Cap2 <> 0 Then
                    pCONCEPTOS.Item("PGR1").Total = pCONCEPTOS.Item("PGR1").Cap2
                    OPERACION_PRIMERA = pCONCEPTOS.Item("PGR1").Total
                ElseIf pCONCEPTOS.Item("PGR1").Cap3 <> 0 Then
                    pCONCEPTOS.Item("PGR1").Total = pCONCEPTOS.Item("PGR1").Cap3
                    OPERACION_PRIMERA = pCONCEPTOS.Item("PGR1").Total
                End If


                Dim oTablaImp As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(OPERACION_PRIMERA)
                Dim oTablaImpSub As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(OPERACION_PRIMERA)
                Dim oTablaImpCred As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(OPERACION_PRIMERA)

                Nivel1_Inferior = oTablaImp.LimiteInferior
                Nivel1_CuotaFija = oTablaImp.CuotaFija
                Nivel1_Excedente = oTablaImp.Excedente / 100

                Nivel1_ISR = (OPERACION_PRIMERA - Nivel1_Inferior) * Nivel1_Excedente + Nivel1_CuotaFija
                ' Prorates the full-span tax to days worked, e.g. 1000 / 30 × 15 = 500.
                Nivel1_ISR = (Nivel1_ISR / DiasX) * pDiasTrabajados

                pCONCEPTOS.Item("IMP1").Total = Nivel1_ISR
                ' A captured IMP1 takes the first nonzero of Cap1, Cap2 and Cap3; with all three
                ' zero, the computed tax stands.
                If pCONCEPTOS.Item("IMP1").Capturado = True Then
                    If pCONCEPTOS.Item("IMP1").Cap1 <> 0 Then
                        pCONCEPTOS.Item("IMP1").Total = pCONCEPTOS.Item("IMP1").Cap1
                    ElseIf pCONCEPTOS.Item("IMP1").Cap2 <> 0 Then
                        pCONCEPTOS.Item("IMP1").Total = pCONCEPTOS.Item("IMP1").Cap2
                    ElseIf pCONCEPTOS.Item("IMP1").Cap3 <> 0 Then
                        pCONCEPTOS.Item("IMP1").Total = pCONCEPTOS.Item("IMP1").Cap3
                    End If
                End If

                pCONCEPTOS.Item("SUBS").Total = 0

                Nivel1_Credito = oTablaImpCred.CuotaFija
                Nivel1_Credito = (Nivel1_Credito / DiasX) * pDiasTrabajados

                pCONCEPTOS.Item("CRED").Total = Nivel1_Credito
                ' The credit override checks the Caps without the Capturado flag, so any nonzero
                ' captured value replaces the prorated credit.
                If pCONCEPTOS.Item("CRED").Cap1 <> 0 Then
                    pCONCEPTOS.Item("CRED").Total = pCONCEPTOS.Item("CRED").Cap1
                ElseIf pCONCEPTOS.Item("CRED").Cap2 <> 0 Then
                    pCONCEPTOS.Item("CRED").Total = pCONCEPTOS.Item("CRED").Cap2
                ElseIf pCONCEPTOS.Item("CRED").Cap3 <> 0 Then
                    pCONCEPTOS.Item("CRED").Total = pCONCEPTOS.Item("CRED").Cap3
                End If
            Else
                pCONCEPTOS.Item("IMP1").Total = 0
                pCONCEPTOS.Item("SUBS").Total = 0
                pCONCEPTOS.Item("CRED").Total = 0
            End If

            ' SUBS was set to zero just before, so this equals IMP1 − CRED.
            OPERACION_SEGUNDA = pCONCEPTOS.Item("IMP1").Total - (pCONCEPTOS.Item("SUBS").Total + pCONCEPTOS.Item("CRED").Total)

            ' This method does not reset 51 and 51A beforehand, so a net of exactly zero leaves
            ' both at whatever they held on entry.
            If OPERACION_SEGUNDA > 0 Then
                pCONCEPTOS.Item("51").Total = OPERACION_SEGUNDA
                pCONCEPTOS.Item("51A").Total = 0
            ElseIf OPERACION_SEGUNDA < 0 Then
                pCONCEPTOS.Item("51").Total = 0
                pCONCEPTOS.Item("51A").Total = OPERACION_SEGUNDA
            End If

            ' A captured 51 clears 51A before taking the first nonzero Cap. The 51A block after it
            ' wins when both are captured.
            If pCONCEPTOS.Item("51").Capturado = True Then
                pCONCEPTOS.Item("51A").Total = 0
                If pCONCEPTOS.Item("51").Cap1 <> 0 Then
                    pCONCEPTOS.Item("51").Total = pCONCEPTOS.Item("51").Cap1
                ElseIf pCONCEPTOS.Item("51").Cap2 <> 0 Then
                    pCONCEPTOS.Item("51").Total = pCONCEPTOS.Item("51").Cap2
                ElseIf pCONCEPTOS.Item("51").Cap3 <> 0 Then
                    pCONCEPTOS.Item("51").Total = pCONCEPTOS.Item("51").Cap3
                End If
            End If

            If pCONCEPTOS.Item("51A").Capturado = True Then
                pCONCEPTOS.Item("51").Total = 0
                If pCONCEPTOS.Item("51A").Cap1 <> 0 Then
                    pCONCEPTOS.Item("51A").Total = pCONCEPTOS.Item("51A").Cap1
                ElseIf pCONCEPTOS.Item("51A").Cap2 <> 0 Then
                    pCONCEPTOS.Item("51A").Total = pCONCEPTOS.Item("51A").Cap2
                ElseIf pCONCEPTOS.Item("51A").Cap3 <> 0 Then
                    pCONCEPTOS.Item("51A").Total = pCONCEPTOS.Item("51A").Cap3
                End If
            End If

        Catch ex As Exception
            ' The exception is shown with the worker's Clave and not rethrown.
            MessageBox.Show("d_51_ISPT_ProyectaDiasFijos (" & pTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes the tax on a projected month base and on the actual month-to-date base. Mid-month,
    ''' the period is charged the difference between those two taxes and credits; at month end, it
    ''' is charged the full-month amounts less what was already accumulated. The net then goes to 51
    ''' or 51A with month-end adjustments that depend on TipoNomina and earlier 51/51A
    ''' accumulations.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProporcionInversa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim pTRABAJADOR As CLS_TRABAJADORc
        Try

            pTRABAJADOR = mTRABAJADOR
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim pPERIODO As CLS_PERIODO = mPERIODO
            Dim pANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim Nivel1_Inferior As Double
            Dim Nivel1_CuotaFija As Double
            Dim Nivel1_Excedente As Double
            Dim Nivel1_ISR As Double
            Dim Nivel1_Subsidio As Double
            Dim Nivel1_Credito As Double
            Dim OPERACION_PRIMERA As Double
            Dim OPERACION_SEGUNDA As Double
            Dim OPERACION_NOMINA_TOTAL As Double
            Dim OPERACION_ANUAL_TOTAL As Double
            Dim OPERACION_ISR_TOTAL As Double
            Dim OPERACION_CRED_TOTAL As Double
            Dim OPERACION_ISR_MENSUAL As Double
            Dim OPERACION_CRED_MENSUAL As Double

            Dim SecAjuste As Integer        'Factor Semanas Ajuste mensual isn
            Dim SecISN As Integer           'Semana Calculo ISN
            Dim macro_PeriodosMes As Integer
            Dim PDiasV As Integer           ' plVaca                   'Dias de vacaciones
            Dim PDiasP As Integer           ' plPrima Vacacional       'Prima vacacional
            Dim PDiasAg As Integer           ' plPrima Vacacional       'Prima vacacional
            Dim PMFI_PD As Integer
            Dim pEliminaVaca As Boolean

            ' SecAjuste counts remaining periods, clamped to at least 1. PDiasAg holds only the
            ' days accumulated earlier this month, and its being zero triggers day scaling further
            ' down.
            SecAjuste = pPERIODO.SecuenciasMes - pPERIODO.SecuenciaActual + 1
            PDiasV = pCONCEPTOS.Item("DVIG").Total + pCONCEPTOS.Item("SEPD").Total + pCONCEPTOS.Item("DVAC").Total
            PDiasP = PDiasV + pANUALES.Item("DVIG").AcumuladoMensual + pANUALES.Item("SEPD").AcumuladoMensual + pANUALES.Item("DVAC").AcumuladoMensual
            PDiasAg = pANUALES.Item("DVIG").AcumuladoMensual + pANUALES.Item("SEPD").AcumuladoMensual + pANUALES.Item("DVAC").AcumuladoMensual

            If SecAjuste <= 0 Then SecAjuste = 1
            'Periodo X 15 dias en dias X 7 para semanales
            PMFI_PD = IIf(pPERIODO.Categoria = "SEMANAL", 7, 15)
            ' Unlike d_51_ISPT_Proyecta, this value is not reduced by the current period, so
            ' mid-month it covers all remaining periods, e.g. 3 × 7 = 21 days.
            SecISN = IIf(pPERIODO.IsMesFin, 0, SecAjuste * PMFI_PD)

            macro_PeriodosMes = pPERIODO.SecuenciasMes * PMFI_PD     'Periodos mensuales

            ' OPERACION_NOMINA_TOTAL includes the projected salary, while OPERACION_ANUAL_TOTAL is
            ' only current plus accumulated PGR1. At month end SecISN is 0, so the two are equal.
            OPERACION_NOMINA_TOTAL = pCONCEPTOS.Item("PGR1").Total + pANUALES.Item("PGR1").AcumuladoMensual + pTRABAJADOR.SueldoDiario * SecISN
            OPERACION_ANUAL_TOTAL = pCONCEPTOS.Item("PGR1").Total + pANUALES.Item("PGR1").AcumuladoMensual

            Dim DiferenciaCredito
            Dim DiferenciaISR As Double

            DiferenciaISR = 0
            DiferenciaCredito = 0
            Dim Pendiente As Boolean = False
            Dim PDiferencia As Boolean = False
            If pCONCEPTOS.Item("PGR1").Total > 0 Then
                Dim oTablaImp As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(OPERACION_NOMINA_TOTAL)
                Dim oTablaImpSub As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(OPERACION_NOMINA_TOTAL)
                Dim oTablaImpCred As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(OPERACION_NOMINA_TOTAL)

                Nivel1_Inferior = oTablaImp.LimiteInferior
                Nivel1_CuotaFija = oTablaImp.CuotaFija
                Nivel1_Excedente = oTablaImp.Excedente / 100

                OPERACION_ISR_TOTAL = (OPERACION_NOMINA_TOTAL - Nivel1_Inferior) * Nivel1_Excedente + Nivel1_CuotaFija
                OPERACION_CRED_TOTAL = oTablaImpCred.CuotaFija
                ' A positive tax-minus-credit on the projected total sets Pendiente. At month end,
                ' Pendiente decides whether a negative net is left unadjusted by the 51
                ' accumulation.
                DiferenciaISR = OPERACION_ISR_TOTAL - OPERACION_CRED_TOTAL
                Dim DiferenciaISRAnterior As Double
                Dim DiferenciaCREDAnterior As Double
                DiferenciaISRAnterior = pANUALES.Item("IMP1").AcumuladoMensual
                DiferenciaCREDAnterior = pANUALES.Item("CRED").AcumuladoMensual
                If DiferenciaISR > 0 Then
                    Pendiente = True
                End If
                ' Mid-month, fresh rows are looked up for the unprojected base. IMP1 is the tax on
                ' the projected base minus the tax on the actual base, e.g. 1200 − 400 = 800, and
                ' CRED is found the same way.
                If pPERIODO.IsMesFin = False Then
                    Dim pOPERACION_ISR_TOTAL As Double
                    Dim pOPERACION_CRED_TOTAL As Double
                    Dim pDiferenciaISR As Double
                    Dim pDiferenciaCred As Double

                    oTablaImp = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(OPERACION_ANUAL_TOTAL)
                    oTablaImpSub = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(OPERACION_ANUAL_TOTAL)
                    oTablaImpCred = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(OPERACION_ANUAL_TOTAL)

                    Nivel1_Inferior = oTablaImp.LimiteInferior
                    Nivel1_CuotaFija = oTablaImp.CuotaFija
                    Nivel1_Excedente = oTablaImp.Excedente / 100

                    pOPERACION_ISR_TOTAL = (OPERACION_ANUAL_TOTAL - Nivel1_Inferior) * Nivel1_Excedente + Nivel1_CuotaFija
                    pOPERACION_CRED_TOTAL = oTablaImpCred.CuotaFija

                    pDiferenciaISR = OPERACION_ISR_TOTAL - pOPERACION_ISR_TOTAL
                    pDiferenciaCred = OPERACION_CRED_TOTAL - pOPERACION_CRED_TOTAL

                    OPERACION_ISR_MENSUAL = pDiferenciaISR
                    OPERACION_CRED_MENSUAL = pDiferenciaCred
                Else
                    ' At month end, the full-month tax and credit are reduced by the IMP1 and CRED
                    ' already accumulated this month.
                    OPERACION_ISR_MENSUAL = OPERACION_ISR_TOTAL - pANUALES.Item("IMP1").AcumuladoMensual
                    OPERACION_CRED_MENSUAL = OPERACION_CRED_TOTAL - pANUALES.Item("CRED").AcumuladoMensual
                End If
                pCONCEPTOS.Item("IMP1").Total = OPERACION_ISR_MENSUAL
                pCONCEPTOS.Item("CRED").Total = OPERACION_CRED_MENSUAL
                pCONCEPTOS.Item("SUBS").Total = 0

                ' A captured IMP1 takes the first nonzero Cap, and a nonzero CRED Cap replaces the
                ' credit even without the Capturado flag.
                If pCONCEPTOS.Item("IMP1").Capturado = True Then
                    If pCONCEPTOS.Item("IMP1").Cap1 <> 0 Then
                        pCONCEPTOS.Item("IMP1").Total = pCONCEPTOS.Item("IMP1").Cap1
                    ElseIf pCONCEPTOS.Item("IMP1").Cap2 <> 0 Then
                        pCONCEPTOS.Item("IMP1").Total = pCONCEPTOS.Item("IMP1").Cap2
                    ElseIf pCONCEPTOS.Item("IMP1").Cap3 <> 0 Then
                        pCONCEPTOS.Item("IMP1").Total = pCONCEPTOS.Item("IMP1").Cap3
                    End If
                End If

                If pCONCEPTOS.Item("CRED").Cap1 <> 0 Then
                    pCONCEPTOS.Item("CRED").Total = pCONCEPTOS.Item("CRED").Cap1
                ElseIf pCONCEPTOS.Item("CRED").Cap2 <> 0 Then
                    pCONCEPTOS.Item("CRED").Total = pCONCEPTOS.Item("CRED").Cap2
                ElseIf pCONCEPTOS.Item("CRED").Cap3 <> 0 Then
                    pCONCEPTOS.Item("CRED").Total = pCONCEPTOS.Item("CRED").Cap3
                End If
            Else
                pCONCEPTOS.Item("IMP1").Total = 0
                pCONCEPTOS.Item("CRED").Total = 0
                pCONCEPTOS.Item("SUBS").Total = 0
            End If

            ' When nothing was accumulated earlier this month, IMP1 and CRED are scaled to this
            ' period's share of the month, e.g. 7 / 28 gives a quarter.
            If PDiasAg = 0 Then
                pCONCEPTOS.Item("IMP1").Total = (pCONCEPTOS.Item("IMP1").Total / macro_PeriodosMes) * PDiasV
                pCONCEPTOS.Item("CRED").Total = (pCONCEPTOS.Item("CRED").Total / macro_PeriodosMes) * PDiasV
            End If

            ''---Faltan las Cuotas Sindicales

            OPERACION_SEGUNDA = pCONCEPTOS.Item("IMP1").Total - pCONCEPTOS.Item("CRED").Total

            ' A positive net at month end depends on TipoNomina. For other than "6", it subtracts
            ' the 51A accumulation unless both 51 and 51A accumulations are nonzero, in which case
            ' it is kept. For "6", it is prorated by PDiasV over nominal month days. Mid-month,
            ' the net goes to 51 unchanged.
            If OPERACION_SEGUNDA > 0 Then
                If pPERIODO.IsMesFin Then
                    If pPERIODO.TipoNomina.ToString.Trim <> "6" Then
                        If pANUALES.Item("51").AcumuladoMensual <> 0 And pANUALES.Item("51A").AcumuladoMensual <> 0 Then
                            OPERACION_SEGUNDA = OPERACION_SEGUNDA
                        Else
                            OPERACION_SEGUNDA = OPERACION_SEGUNDA - pANUALES.Item("51A").AcumuladoMensual
                        End If
                    Else
                        OPERACION_SEGUNDA = (OPERACION_SEGUNDA / macro_PeriodosMes) * PDiasV
                    End If
                End If
                pCONCEPTOS.Item("51").Total = OPERACION_SEGUNDA
                pCONCEPTOS.Item("51A").Total = 0
                '----------------------------------------------------------------------
            ElseIf OPERACION_SEGUNDA < 0 Then 'SALDO A FAVOR
                ' A negative net at month end is kept when Pendiente is set, except that
                ' TipoNomina "6" is prorated. Without Pendiente, it subtracts the 51 accumulation,
                ' skipped for non-"6" when both accumulations are nonzero, and "6" is then
                ' prorated. 51A receives the negative result.
                If pPERIODO.IsMesFin Then
                    If Pendiente = True Then
                        If pPERIODO.TipoNomina.ToString.Trim <> "6" Then
                            OPERACION_SEGUNDA = OPERACION_SEGUNDA
                        Else
                            ' Pagos a semanas
                            OPERACION_SEGUNDA = (OPERACION_SEGUNDA / macro_PeriodosMes) * PDiasV
                        End If
                    Else
                        If pPERIODO.TipoNomina.ToString.Trim <> "6" Then
                            If pANUALES.Item("51").AcumuladoMensual <> 0 And pANUALES.Item("51A").AcumuladoMensual <> 0 Then
                                OPERACION_SEGUNDA = OPERACION_SEGUNDA
                            Else
                                OPERACION_SEGUNDA = OPERACION_SEGUNDA - pANUALES.Item("51").AcumuladoMensual
                            End If
                        Else
                            OPERACION_SEGUNDA = OPERACION_SEGUNDA - pANUALES.Item("51").AcumuladoMensual
                            OPERACION_SEGUNDA = (OPERACION_SEGUNDA / macro_PeriodosMes) * PDiasV
                        End If
                    End If
                End If
                pCONCEPTOS.Item("51").Total = 0
                pCONCEPTOS.Item("51A").Total = OPERACION_SEGUNDA
            End If


            'PARA PRIMAS VACACIONALES Y AGUINALDO
            'En la tabla las cuentas 52 y 53 que se mandan a llamar:
            'Valor de la cuenta 51IMP, valor solo, sin importar si es positivo o negativo
            'En caso de ser 0 no imprimir valor
            'Clave de la cuenta 51IMP: Se mandan con la operación que da la columna
            ' 51: IMP1-SUBS-CRED, solo cuando sea positivo
            ' 51A: IMP1-SUBS-CRED, solo cuando sea negativo


            If pCONCEPTOS.Item("51").Capturado = True Then
                ' A captured 51 takes the first nonzero Cap and clears 51A.
                If pCONCEPTOS.Item("51").Cap1 <> 0 Then
                    pCONCEPTOS.Item("51").Total = pCONCEPTOS.Item("51").Cap1
                ElseIf pCONCEPTOS.Item("51").Cap2 <> 0 Then
                    pCONCEPTOS.Item("51").Total = pCONCEPTOS.Item("51").Cap2
                ElseIf pCONCEPTOS.Item("51").Cap3 <> 0 Then
                    pCONCEPTOS.Item("51").Total = pCONCEPTOS.Item("51").Cap3
                End If
                pCONCEPTOS.Item("51A").Total = 0
            End If
            ' Captured 51A is applied after 51 and clears it, so it wins when both are captured.
            If pCONCEPTOS.Item("51A").Capturado = True Then
                If pCONCEPTOS.Item("51A").Cap1 <> 0 Then
                    pCONCEPTOS.Item("51A").Total = pCONCEPTOS.Item("51A").Cap1
                ElseIf pCONCEPTOS.Item("51A").Cap2 <> 0 Then
                    pCONCEPTOS.Item("51A").Total = pCONCEPTOS.Item("51A").Cap2
                ElseIf pCONCEPTOS.Item("51A").Cap3 <> 0 Then
                    pCONCEPTOS.Item("51A").Total = pCONCEPTOS.Item("51A").Cap3
                End If
                pCONCEPTOS.Item("51").Total = 0
            End If

            ' A captured IMP1 or CRED is set to Cap1 once more, after 51 and 51A were computed,
            ' which are not recomputed. With Cap1 zero, this sets the Total to zero even where the
            ' earlier step had chosen Cap2 or Cap3.
            If pCONCEPTOS.Item("IMP1").Capturado = True Then
                pCONCEPTOS.Item("IMP1").Total = pCONCEPTOS.Item("IMP1").Cap1
            End If
            If pCONCEPTOS.Item("CRED").Capturado = True Then
                pCONCEPTOS.Item("CRED").Total = pCONCEPTOS.Item("CRED").Cap1
            End If

        Catch ex As Exception
            ' The failure is shown with the worker's Clave and swallowed, so partial totals remain
            ' in the collection.
            MessageBox.Show("d_51_ISPT_ProporcionInversa (" & pTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

End Class
