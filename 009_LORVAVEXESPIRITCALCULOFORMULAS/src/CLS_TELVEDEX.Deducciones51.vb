' Computes a worker's income-tax withholding for one payroll period by writing Totals into the
' period's concepts collection: tax into IMP1, credit into CRED, and the net split into 51 when
' positive or 51A when negative. Each variant reads day concepts and the PGR1 base from the
' period, most add month-to-date AcumuladoMensual values from the annual collection, and all but
' one look up CLS_TABLAS_IMPUESTOS rows to apply (base − LimiteInferior) × Excedente% + CuotaFija.
' The variants differ in how they turn the period into a monthly base and how they scale the
' result back. Manual captures (Capturado, Cap1–Cap3) are applied after the calculation and
' override computed values. Only d_51_ISPT_ rethrows errors; the others show a message box and
' return normally.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CONCEPTOS

Partial Public Class CLS_TELVEDEX
    Implements I_FORMULARIO
    ''' <summary>
    ''' Sets IMP1 (tax), CRED (credit) and the net split into 51 (positive) or 51A (negative) for
    ''' one worker and period. Any exception is shown in a message box and then passed on to
    ''' the caller.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim oConcAnuales As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim Limite, CuotaFija, Excedente, CreditoEmpleoB As Double
            Dim Dias, DiasMesMensual As Integer

            ' DiasProyecta is the day count a period's income is scaled up to before the table
            ' lookup and scaled back down from afterwards; the proration branches divide by it.
            Dim DiasProyecta As Double = MOD_GLOBAL.gPARAMS02.DiasProyecta

            Dim DiasTrabs, DiasAnuales As Double

            Dim ImpIntegrado, ISRNeteado As Double
            Dim vPERC_PROYECTA As Double

            Dias = oPeriodo.Dias
            ' Days the month's periods cover: 7 per sequence when Categoria starts with "S", else
            ' 15. For example, 4 weekly sequences give 28 and 2 other sequences give 30. It is
            ' compared below with days worked so far to tell whether the month is already
            ' complete.
            DiasMesMensual = IIf(Mid(oPeriodo.Categoria, 1, 1) = "S", 7 * oPeriodo.SecuenciasMes, 15 * oPeriodo.SecuenciasMes)

            If Mid(oPeriodo.Categoria, 1, 1) = "S" Then
                Dias = Dias + 1
            End If

            ' Days worked in this period: the sum of seven day concepts minus DAUS and DINCAP.
            DiasTrabs = oConceptos.Item("DVIG").Total + oConceptos.Item("DPEND").Total + oConceptos.Item("DVAC").Total + oConceptos.Item("DIASC").Total + oConceptos.Item("SEPD").Total + oConceptos.Item("DFXV").Total + oConceptos.Item("DIASX").Total
            DiasTrabs = DiasTrabs - oConceptos.Item("DAUS").Total
            DiasTrabs = DiasTrabs - oConceptos.Item("DINCAP").Total

            ' The same sum over month-to-date AcumuladoMensual, so DiasTrabs + DiasAnuales is the
            ' month's days including this period.
            DiasAnuales = oConcAnuales.Item("DVIG").AcumuladoMensual + oConcAnuales.Item("DPEND").AcumuladoMensual + oConcAnuales.Item("DVAC").AcumuladoMensual + oConcAnuales.Item("DIASC").AcumuladoMensual + oConcAnuales.Item("SEPD").AcumuladoMensual + oConcAnuales.Item("DFXV").AcumuladoMensual + oConcAnuales.Item("DIASX").AcumuladoMensual
            DiasAnuales = DiasAnuales - oConcAnuales.Item("DAUS").AcumuladoMensual
            DiasAnuales = DiasAnuales - oConcAnuales.Item("DINCAP").AcumuladoMensual

            ' All five outputs start at zero, so a net of exactly zero, or the branch without
            ' income, leaves zeros rather than values from an earlier run.
            oConceptos.Item("IMP1").Total = 0
            oConceptos.Item("SUBS").Total = 0
            oConceptos.Item("CRED").Total = 0
            oConceptos.Item("51").Total = 0
            oConceptos.Item("51A").Total = 0

            'VALIDAMOS QUE TENGA PERCEPCIONES EL TRABAJADOR
            If oConceptos.Item("PGR1").Total > 0 And DiasTrabs > 0 Then

                ' Month-end, or a month whose days already exceed DiasMesMensual, uses the actual
                ' month-to-date PGR1 + PSGR including this period. Otherwise this period's daily
                ' income is scaled to DiasProyecta days; for example, 3000 over 15 days gives 200
                ' per day times DiasProyecta.
                If oPeriodo.IsMesFin Then
                    vPERC_PROYECTA = IIf(DiasTrabs > 0, oConcAnuales.Item("PGR1").AcumuladoMensual + oConceptos.Item("PGR1").Total + oConceptos.Item("PSGR").Total + oConcAnuales.Item("PSGR").AcumuladoMensual, 0)
                ElseIf DiasTrabs + DiasAnuales > DiasMesMensual Then
                    vPERC_PROYECTA = oConceptos.Item("PGR1").Total + oConcAnuales.Item("PGR1").AcumuladoMensual + oConceptos.Item("PSGR").Total + oConcAnuales.Item("PSGR").AcumuladoMensual
                Else
                    vPERC_PROYECTA = IIf(DiasTrabs > 0, (oConceptos.Item("PGR1").Total + oConceptos.Item("PSGR").Total) / DiasTrabs * DiasProyecta, 0)
                End If

                ' The first nonzero Cap1, Cap2 or Cap3 on PGR1 replaces both PGR1.Total and the
                ' base, checked without looking at Capturado. When all three are zero, the
                ' computed base stands.
                If oConceptos.Item("PGR1").Cap1 <> 0 Then
                    oConceptos.Item("PGR1").Total = oConceptos.Item("PGR1").Cap1
                    vPERC_PROYECTA = oConceptos.Item("PGR1").Total
                ElseIf oConceptos.Item("PGR1").Cap2 <> 0 Then
                    oConceptos.Item("PGR1").Total = oConceptos.Item("PGR1").Cap2
                    vPERC_PROYECTA = oConceptos.Item("PGR1").Total
                ElseIf oConceptos.Item("PGR1").Cap3 <> 0 Then
                    oConceptos.Item("PGR1").Total = oConceptos.Item("PGR1").Cap3
                    vPERC_PROYECTA = oConceptos.Item("PGR1").Total
                End If

                ' Rows are chosen by the base; only the 113 and 115 rows are read below.
                Dim oTABLA_IMPUESTOS_113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(vPERC_PROYECTA)
                Dim oTABLA_IMPUESTOS_114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(vPERC_PROYECTA)
                Dim oTABLA_IMPUESTOS_115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(vPERC_PROYECTA)

                Limite = oTABLA_IMPUESTOS_113.LimiteInferior
                CuotaFija = oTABLA_IMPUESTOS_113.CuotaFija
                Excedente = oTABLA_IMPUESTOS_113.Excedente / 100
                ' For a row with LimiteInferior 8000, Excedente 20 and CuotaFija 500, a base of
                ' 10000 gives (10000 − 8000) × 0.20 + 500 = 900.
                ImpIntegrado = (vPERC_PROYECTA - Limite) * Excedente + CuotaFija

                ' The cumulative branches subtract IMP1 already withheld this month, so this
                ' period carries only the difference. The projected branch scales the monthly tax
                ' back by DiasTrabs / DiasProyecta.
                If oPeriodo.IsMesFin Then
                    ImpIntegrado = ImpIntegrado - oConcAnuales.Item("IMP1").AcumuladoMensual
                ElseIf DiasTrabs + DiasAnuales > DiasMesMensual Then
                    ImpIntegrado = ImpIntegrado - oConcAnuales.Item("IMP1").AcumuladoMensual
                Else
                    ImpIntegrado = ImpIntegrado / DiasProyecta * DiasTrabs
                End If

                oConceptos.Item("IMP1").Total = ImpIntegrado

                ' A captured IMP1 is replaced by Cap1 alone, even when Cap1 is zero.
                If oConceptos.Item("IMP1").Capturado Then
                    oConceptos.Item("IMP1").Total = oConceptos.Item("IMP1").Cap1
                End If

                oConceptos.Item("SUBS").Total = 0

                ' The credit is the CuotaFija of the 115 row. It is adjusted by the same three
                ' branches as the tax, so both sides of the net are on the same basis.
                CreditoEmpleoB = oTABLA_IMPUESTOS_115.CuotaFija

                If oPeriodo.IsMesFin Then
                    CreditoEmpleoB = CreditoEmpleoB - oConcAnuales.Item("CRED").AcumuladoMensual
                ElseIf DiasTrabs + DiasAnuales > DiasMesMensual Then
                    CreditoEmpleoB = CreditoEmpleoB - oConcAnuales.Item("CRED").AcumuladoMensual
                Else
                    CreditoEmpleoB = CreditoEmpleoB / DiasProyecta * DiasTrabs
                End If

                oConceptos.Item("CRED").Total = CreditoEmpleoB

                ' As with IMP1, a captured CRED takes Cap1 only.
                If oConceptos.Item("CRED").Capturado Then
                    oConceptos.Item("CRED").Total = oConceptos.Item("CRED").Cap1
                End If
            Else
                oConceptos.Item("IMP1").Total = 0
                oConceptos.Item("SUBS").Total = 0
                oConceptos.Item("CRED").Total = 0
            End If

            ' For example, IMP1 900 and CRED 400 put 500 in 51, while IMP1 300 and CRED 400 put
            ' −100 in 51A. A net of exactly zero leaves both at the zeros set above.
            ISRNeteado = oConceptos.Item("IMP1").Total - oConceptos.Item("CRED").Total

            If ISRNeteado > 0 Then
                oConceptos.Item("51").Total = ISRNeteado
                oConceptos.Item("51A").Total = 0
            ElseIf ISRNeteado < 0 Then
                oConceptos.Item("51").Total = 0
                oConceptos.Item("51A").Total = ISRNeteado
            End If

            ' Extra month-end handling, applied only when PERC is positive.
            If oPeriodo.IsMesFin And oConceptos.Item("PERC").Total > 0 Then

                Dim DiasOrdinario As Integer
                ' Calendar days in the month of FechaInicial; this is the divisor for the credit
                ' proration below.
                DiasOrdinario = Date.DaysInMonth(Year(oPeriodo.FechaInicial), Month(oPeriodo.FechaInicial))

                Dim DiasTrabNormal As Double = 0

                DiasTrabNormal = DiasTrabNormal + oConceptos.Item("DVIG").Total + oConceptos.Item("SEPD").Total + oConceptos.Item("DPEND").Total + oConceptos.Item("DVAC").Total

                ' Month-to-date plus current days from four day concepts, minus DAUS and the
                ' absolute value of DINCAP. A DINCAP stored as negative still reduces the count.
                DiasTrabNormal = DiasTrabNormal - (oConceptos.Item("DAUS").Total + (IIf(oConceptos.Item("DINCAP").Total < 0, (oConceptos.Item("DINCAP").Total * -1), oConceptos.Item("DINCAP").Total)))

                DiasTrabNormal = DiasTrabNormal + (oConcAnuales.Item("DVIG").AcumuladoMensual + oConcAnuales.Item("SEPD").AcumuladoMensual + oConcAnuales.Item("DPEND").AcumuladoMensual + oConcAnuales.Item("DVAC").AcumuladoMensual)

                DiasTrabNormal = DiasTrabNormal - (oConcAnuales.Item("DAUS").AcumuladoMensual + (IIf(oConcAnuales.Item("DINCAP").AcumuladoMensual < 0, (oConcAnuales.Item("DINCAP").AcumuladoMensual * -1), oConcAnuales.Item("DINCAP").AcumuladoMensual)))

                ' A negative IMP1 for a worker with Aplica_Dev_ISR moves its positive amount to
                ' 800, clears 51, and puts the credit prorated by DiasTrabNormal / DiasOrdinario
                ' into 51A as a negative. For example, CRED 400 in a 30-day month with 15 days
                ' gives −200.
                If oTrab.Aplica_Dev_ISR And oConceptos.Item("IMP1").Total < 0 Then

                    oConceptos.Item("800").Total = oConceptos.Item("IMP1").Total * -1
                    oConceptos.Item("51").Total = 0

                    'Recalculo del Credito para Devolución
                    oConceptos.Item("51A").Total = (oConceptos.Item("CRED").Total / DiasOrdinario * DiasTrabNormal) * -1

                    If oConceptos.Item("PERC").Total <= 0 Then
                        oConceptos.Item("IMP1").Total = 0
                        oConceptos.Item("CRED").Total = 0
                        oConceptos.Item("800").Total = 0
                    End If
                ElseIf Not oTrab.Aplica_Dev_ISR And oConceptos.Item("IMP1").Total < 0 Then
                    ''Aplicación del ISR NO REcuperable
                    oConceptos.Item("IMP1").Total = 0
                    ' Together with the line above, a negative IMP1 for a worker without
                    ' Aplica_Dev_ISR leaves IMP1, CRED, 51 and 51A all at zero.
                    oConceptos.Item("CRED").Total = 0
                    oConceptos.Item("51").Total = 0
                    oConceptos.Item("51A").Total = 0
                End If
            End If

            'Correcciones manuales ISR
            If oConceptos.Item("51").Capturado Then
                ' A captured 51 clears 51A and takes the first nonzero Cap1–Cap3. If all three are
                ' zero, the computed 51 stays, but 51A is still cleared. The 51A block runs
                ' afterwards, so when both are captured, 51A wins and 51 ends at zero.
                oConceptos.Item("51A").Total = 0
                If oConceptos.Item("51").Cap1 <> 0 Then
                    oConceptos.Item("51").Total = oConceptos.Item("51").Cap1
                ElseIf oConceptos.Item("51").Cap2 <> 0 Then
                    oConceptos.Item("51").Total = oConceptos.Item("51").Cap2
                ElseIf oConceptos.Item("51").Cap3 <> 0 Then
                    oConceptos.Item("51").Total = oConceptos.Item("51").Cap3
                End If
            End If

            ' Mirror of the block above; running last means a captured 51A always forces 51 to
            ' zero.
            If oConceptos.Item("51A").Capturado Then
                oConceptos.Item("51").Total = 0
                If oConceptos.Item("51A").Cap1 <> 0 Then
                    oConceptos.Item("51A").Total = oConceptos.Item("51A").Cap1
                ElseIf oConceptos.Item("51A").Cap2 <> 0 Then
                    oConceptos.Item("51A").Total = oConceptos.Item("51A").Cap2
                ElseIf oConceptos.Item("51A").Cap3 <> 0 Then
                    oConceptos.Item("51A").Total = oConceptos.Item("51A").Cap3
                End If
            End If

        Catch ex As Exception
            ' The worker's Clave is included in the message. Throw without an argument rethrows
            ' the same exception with its stack trace, so the caller still sees the failure.
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Projects the month's taxable income as month-to-date PGR1 plus SueldoDiario times the days
    ''' of the month's later periods, then taxes it. It subtracts IMP1 and CRED already withheld
    ''' this month and splits the net into 51 or 51A, prorating at month-end. Errors are shown and
    ''' not rethrown.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim oConcAnuales As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim Limite, CuotaFija, Excedente As Double
            Dim DiasActual, DiasMes As Integer
            Dim ImpIntegrado As Double
            Dim ISRNeteado As Double
            Dim BaseGrav As Double
            Dim oTABLA_IMPUESTOS_113 As CLS_TABLAS_IMPUESTOS
            Dim oTABLA_IMPUESTOS_115 As CLS_TABLAS_IMPUESTOS
            Dim vDiasAcum, vDiasTrab As Integer

            Dim CredEmpleo As Double

            ' Periods left in the month, counting the current one: 4 sequences with
            ' SecuenciaActual 2 give 3.
            DiasActual = oPeriodo.SecuenciasMes - oPeriodo.SecuenciaActual + 1

            Dim Dias As Integer

            Dim DiasAcum As Integer

            ' These are assigned to Integer, so fractional day totals are rounded. Only DVIG, SEPD
            ' and DVAC are counted here.
            vDiasTrab = oConceptos.Item("DVIG").Total + oConceptos.Item("SEPD").Total + oConceptos.Item("DVAC").Total

            vDiasAcum = vDiasTrab + oConcAnuales.Item("DVIG").AcumuladoMensual + oConcAnuales.Item("SEPD").AcumuladoMensual + oConcAnuales.Item("DVAC").AcumuladoMensual

            ' Keeps DiasActual at least 1 when SecuenciaActual is past SecuenciasMes, so the
            ' projected days below are not negative.
            If DiasActual <= 0 Then
                DiasActual = 1
            End If

            ' For TipoNomina "6" the period length is the days actually worked. Other types use 7
            ' when Categoria is exactly "SEMANAL", else 15.
            If oPeriodo.TipoNomina.ToString.Trim <> "6" Then
                Dias = IIf(oPeriodo.Categoria = "SEMANAL", 7, 15)
            Else
                Dias = vDiasTrab
            End If

            ' Days in the later periods of the month, excluding the current one; zero at
            ' month-end. For a weekly month of 4 sequences at sequence 1, this is 4 × 7 − 7 = 21.
            DiasAcum = IIf(oPeriodo.IsMesFin = True, 0, DiasActual * Dias)

            If DiasAcum > 0 Then
                DiasAcum = DiasAcum - Dias
            End If

            DiasMes = oPeriodo.SecuenciasMes * IIf(oPeriodo.Categoria = "SEMANAL", 7, 15)

            ' A captured PGR1 makes Cap1 the whole base, with no month-to-date amount or
            ' projection added.
            If oConceptos.Item("PGR1").Capturado Then
                oConceptos.Item("PGR1").Total = oConceptos.Item("PGR1").Cap1
                BaseGrav = oConceptos.Item("PGR1").Total
            Else
                ' For example, current PGR1 1500, month-to-date 1500, SueldoDiario 100 and
                ' DiasAcum 15 give a base of 4500.
                BaseGrav = oConceptos.Item("PGR1").Total + oConcAnuales.Item("PGR1").AcumuladoMensual + (oTrab.SueldoDiario * DiasAcum)
            End If

            ' The gate uses the current PGR1 after any capture. A zero or negative value skips the
            ' tables and zeroes IMP1, CRED and SUBS.
            If oConceptos.Item("PGR1").Total > 0 Then

                oTABLA_IMPUESTOS_113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseGrav)
                Dim oTABLA_IMPUESTOS_114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseGrav)
                oTABLA_IMPUESTOS_115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseGrav)

                If oConceptos.Item("IMP1").Capturado Then
                    oConceptos.Item("IMP1").Total = oConceptos.Item("IMP1").Cap1
                Else
                    Limite = oTABLA_IMPUESTOS_113.LimiteInferior
                    CuotaFija = oTABLA_IMPUESTOS_113.CuotaFija
                    Excedente = oTABLA_IMPUESTOS_113.Excedente / 100
                    ImpIntegrado = (BaseGrav - Limite) * Excedente + CuotaFija

                    ' IMP1 is the monthly tax on the projected base minus IMP1 withheld earlier
                    ' this month.
                    oConceptos.Item("IMP1").Total = ImpIntegrado - oConcAnuales.Item("IMP1").AcumuladoMensual
                End If

                If oConceptos.Item("CRED").Capturado Then
                    oConceptos.Item("CRED").Total = oConceptos.Item("CRED").Cap1
                Else
                    CredEmpleo = oTABLA_IMPUESTOS_115.CuotaFija

                    ' The credit follows the same rule: the 115 CuotaFija minus CRED already given
                    ' this month.
                    oConceptos.Item("CRED").Total = CredEmpleo - oConcAnuales.Item("CRED").AcumuladoMensual
                End If
            Else
                oConceptos.Item("IMP1").Total = 0
                oConceptos.Item("CRED").Total = 0
                oConceptos.Item("SUBS").Total = 0
            End If

            ' This method does not reset 51 and 51A first. A net of exactly zero therefore leaves
            ' them with whatever values they already had.
            ISRNeteado = oConceptos.Item("IMP1").Total - oConceptos.Item("CRED").Total

            ' Outside month-end, 51 is the net minus month-to-date 51A. At month-end, that amount
            ' is prorated by (vDiasAcum − DAUS) / DiasMes; for example, 600 with 30 days, 30
            ' accumulated and 3 DAUS gives 540.
            If ISRNeteado > 0 Then
                If Not oPeriodo.IsMesFin Then
                    oConceptos.Item("51").Total = ISRNeteado - oConcAnuales.Item("51A").AcumuladoMensual
                Else
                    oConceptos.Item("51").Total = (ISRNeteado - oConcAnuales.Item("51A").AcumuladoMensual) / DiasMes * (vDiasAcum - oConceptos.Item("DAUS").Total)
                End If
                oConceptos.Item("51A").Total = 0
            ElseIf ISRNeteado < 0 Then
                ' Outside month-end, a negative net is kept whole, except for TipoNomina "6",
                ' where it is scaled by (vDiasTrab − DAUS) / vDiasTrab; 10 days with 2 DAUS keeps
                ' 80%. At month-end, the DiasMes proration applies.
                If Not oPeriodo.IsMesFin Then
                    If oPeriodo.TipoNomina.ToString.Trim <> "6" Then
                        oConceptos.Item("51A").Total = ISRNeteado
                    Else
                        oConceptos.Item("51A").Total = ISRNeteado / vDiasTrab * (vDiasTrab - oConceptos.Item("DAUS").Total)
                    End If
                Else
                    oConceptos.Item("51A").Total = ISRNeteado / DiasMes * (vDiasAcum - oConceptos.Item("DAUS").Total)
                End If
                oConceptos.Item("51").Total = 0
            End If

            'Correcciones manuales ISR
            If oConceptos.Item("51").Capturado Then
                If oConceptos.Item("51").Cap1 <> 0 Then
                    oConceptos.Item("51").Total = oConceptos.Item("51").Cap1
                ElseIf oConceptos.Item("51").Cap2 <> 0 Then
                    oConceptos.Item("51").Total = oConceptos.Item("51").Cap2
                ElseIf oConceptos.Item("51").Cap3 <> 0 Then
                    oConceptos.Item("51").Total = oConceptos.Item("51").Cap3
                End If

                oConceptos.Item("51A").Total = 0
            End If

            If oConceptos.Item("51A").Capturado Then
                If oConceptos.Item("51A").Cap1 <> 0 Then
                    oConceptos.Item("51A").Total = oConceptos.Item("51A").Cap1
                ElseIf oConceptos.Item("51A").Cap2 <> 0 Then
                    oConceptos.Item("51A").Total = oConceptos.Item("51A").Cap2
                ElseIf oConceptos.Item("51A").Cap3 <> 0 Then
                    oConceptos.Item("51A").Total = oConceptos.Item("51A").Cap3
                End If

                oConceptos.Item("51").Total = 0
            End If

        Catch ex As Exception
            ' The error is shown and swallowed, so the caller continues with whatever Totals were
            ' already written.
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Delegates the whole calculation to MOD_FUNCIONES.CalculaISRNominaIncisoCMixto, passing
    ''' Operacion unchanged. Its error message omits the worker's Clave, and the error is not
    ''' rethrown.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try

            MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Works from the current period alone: no period data or annual accumulations are read. It
    ''' projects this period's PGR1 to DiasProyecta days, taxes that amount, and scales tax and
    ''' credit back to the days worked.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaDiasFijos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim Limite, CuotaFija, Excedente As Double
            Dim ImpIntegrado As Double
            Dim ISRNeteado As Double
            Dim oTABLA_IMPUESTOS_115 As CLS_TABLAS_IMPUESTOS
            Dim CredEmpleo As Double
            Dim DiasProyecta As Double = MOD_GLOBAL.gPARAMS02.DiasProyecta
            Dim DiasTrab As Double

            Dim vPERC_PROYECTA As Double

            ' Six day concepts minus DAUS; unlike d_51_ISPT_, neither DIASX nor DINCAP is counted.
            DiasTrab = oConceptos.Item("DVIG").Total + oConceptos.Item("DPEND").Total + oConceptos.Item("DVAC").Total + oConceptos.Item("DIASC").Total + oConceptos.Item("SEPD").Total + oConceptos.Item("DFXV").Total

            DiasTrab = DiasTrab - oConceptos.Item("DAUS").Total

            'VALIDAMOS QUE TENGA PERCEPCIONES EL TRABAJADOR
            If oConceptos.Item("PGR1").Total > 0 Then

                ' For example, PGR1 1500 over 15 days is 100 per day times DiasProyecta. When
                ' DiasTrab is zero or negative, the base is 0.
                vPERC_PROYECTA = IIf(DiasTrab > 0, (oConceptos.Item("PGR1").Total / DiasTrab) * DiasProyecta, 0)

                ' As in d_51_ISPT_, PGR1 Cap values override the base without checking Capturado.
                If oConceptos.Item("PGR1").Cap1 <> 0 Then
                    oConceptos.Item("PGR1").Total = oConceptos.Item("PGR1").Cap1
                    vPERC_PROYECTA = oConceptos.Item("PGR1").Total
                ElseIf oConceptos.Item("PGR1").Cap2 <> 0 Then
                    oConceptos.Item("PGR1").Total = oConceptos.Item("PGR1").Cap2
                    vPERC_PROYECTA = oConceptos.Item("PGR1").Total
                ElseIf oConceptos.Item("PGR1").Cap3 <> 0 Then
                    oConceptos.Item("PGR1").Total = oConceptos.Item("PGR1").Cap3
                    vPERC_PROYECTA = oConceptos.Item("PGR1").Total
                End If

                Dim oTABLA_IMPUESTOS_113 As CLS_TABLAS_IMPUESTOS
                oTABLA_IMPUESTOS_113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(vPERC_PROYECTA)
                Dim oTABLA_IMPUESTOS_114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(vPERC_PROYECTA)
                oTABLA_IMPUESTOS_115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(vPERC_PROYECTA)

                Limite = oTABLA_IMPUESTOS_113.LimiteInferior
                CuotaFija = oTABLA_IMPUESTOS_113.CuotaFija
                Excedente = oTABLA_IMPUESTOS_113.Excedente / 100
                ImpIntegrado = (vPERC_PROYECTA - Limite) * Excedente + CuotaFija

                ' The monthly tax is scaled back by DiasTrab / DiasProyecta; for example, 900 × 15
                ' / 30 = 450 when DiasProyecta is 30.
                ImpIntegrado = ImpIntegrado / DiasProyecta * DiasTrab

                oConceptos.Item("IMP1").Total = ImpIntegrado

                ' A captured IMP1 takes the first nonzero Cap1–Cap3; if all three are zero, the
                ' computed tax stays.
                If oConceptos.Item("IMP1").Capturado Then
                    If oConceptos.Item("IMP1").Cap1 <> 0 Then
                        oConceptos.Item("IMP1").Total = oConceptos.Item("IMP1").Cap1
                    ElseIf oConceptos.Item("IMP1").Cap2 <> 0 Then
                        oConceptos.Item("IMP1").Total = oConceptos.Item("IMP1").Cap2
                    ElseIf oConceptos.Item("IMP1").Cap3 <> 0 Then
                        oConceptos.Item("IMP1").Total = oConceptos.Item("IMP1").Cap3

                    End If
                End If

                oConceptos.Item("SUBS").Total = 0

                CredEmpleo = oTABLA_IMPUESTOS_115.CuotaFija

                CredEmpleo = (CredEmpleo / DiasProyecta * DiasTrab)

                oConceptos.Item("CRED").Total = CredEmpleo

                ' CRED Cap values override the prorated credit even when CRED is not flagged
                ' Capturado.
                If oConceptos.Item("CRED").Cap1 <> 0 Then
                    oConceptos.Item("CRED").Total = oConceptos.Item("CRED").Cap1
                ElseIf oConceptos.Item("CRED").Cap2 <> 0 Then
                    oConceptos.Item("CRED").Total = oConceptos.Item("CRED").Cap2
                ElseIf oConceptos.Item("CRED").Cap3 <> 0 Then
                    oConceptos.Item("CRED").Total = oConceptos.Item("CRED").Cap3
                End If
            Else
                oConceptos.Item("IMP1").Total = 0
                oConceptos.Item("SUBS").Total = 0
                oConceptos.Item("CRED").Total = 0
            End If

            ' SUBS is zero on both branches above, so this net equals IMP1 − CRED.
            ISRNeteado = oConceptos.Item("IMP1").Total - (oConceptos.Item("SUBS").Total + oConceptos.Item("CRED").Total)

            If ISRNeteado > 0 Then
                oConceptos.Item("51").Total = ISRNeteado
                oConceptos.Item("51A").Total = 0
            ElseIf ISRNeteado < 0 Then
                oConceptos.Item("51").Total = 0
                oConceptos.Item("51A").Total = ISRNeteado
            End If


            'Correcciones manuales ISR
            If oConceptos.Item("51").Capturado Then
                ' The capture rules here are the same as in d_51_ISPT_, and a captured 51A still
                ' wins over a captured 51.
                oConceptos.Item("51A").Total = 0
                If oConceptos.Item("51").Cap1 <> 0 Then
                    oConceptos.Item("51").Total = oConceptos.Item("51").Cap1
                ElseIf oConceptos.Item("51").Cap2 <> 0 Then
                    oConceptos.Item("51").Total = oConceptos.Item("51").Cap2
                ElseIf oConceptos.Item("51").Cap3 <> 0 Then
                    oConceptos.Item("51").Total = oConceptos.Item("51").Cap3
                End If
            End If

            If oConceptos.Item("51A").Capturado Then
                oConceptos.Item("51").Total = 0
                If oConceptos.Item("51A").Cap1 <> 0 Then
                    oConceptos.Item("51A").Total = oConceptos.Item("51A").Cap1
                ElseIf oConceptos.Item("51A").Cap2 <> 0 Then
                    oConceptos.Item("51A").Total = oConceptos.Item("51A").Cap2
                ElseIf oConceptos.Item("51A").Cap3 <> 0 Then
                    oConceptos.Item("51A").Total = oConceptos.Item("51A").Cap3
                End If
            End If

        Catch ex As Exception
            ' Errors are shown with the worker's Clave and swallowed.
            MessageBox.Show("d_51_ISPT_ProyectaDiasFijos (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Taxes both the projected month income and the income to date, and charges the difference
    ''' between the two taxes; the credit is handled the same way. At month-end, IMP1 and CRED
    ''' withheld earlier are subtracted instead. The net is then adjusted against month-to-date 51
    ''' and 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProporcionInversa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim oConcAnuales As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim Limite, CuotaFija, Excedente As Double
            ' Periods left including the current one, as in d_51_ISPT_Proyecta.
            Dim DiasActual As Integer = oPeriodo.SecuenciasMes - oPeriodo.SecuenciaActual + 1
            Dim ISRNeteado As Double
            Dim oTABLA_IMPUESTOS_113 As CLS_TABLAS_IMPUESTOS
            Dim oTABLA_IMPUESTOS_115 As CLS_TABLAS_IMPUESTOS
            Dim vDiasAcum, vDiasTrab As Integer
            Dim vPercepActual As Integer

            Dim DiasNomina As Integer

            Dim CredEmpleoMas, ISRMas As Double

            Dim Dias As Integer

            Dim DiasAcum As Integer

            Dim PERC_PROYECTA As Double
            Dim ISR_PROYECTA, ISR_PROYECTA_ACUM As Double
            Dim CRED_PROYECTA As Double
            Dim CRED_PROY_ACUM As Double

            vDiasTrab = oConceptos.Item("DVIG").Total + oConceptos.Item("SEPD").Total + oConceptos.Item("DVAC").Total

            vDiasAcum = vDiasTrab + oConcAnuales.Item("DVIG").AcumuladoMensual + oConcAnuales.Item("SEPD").AcumuladoMensual + oConcAnuales.Item("DVAC").AcumuladoMensual

            ' vPercepActual holds month-to-date days before this period. Zero marks the first
            ' period of the month, which triggers the proration further down.
            vPercepActual = oConcAnuales.Item("DVIG").AcumuladoMensual + oConcAnuales.Item("SEPD").AcumuladoMensual + oConcAnuales.Item("DVAC").AcumuladoMensual

            If DiasActual <= 0 Then
                DiasActual = 1
            End If

            Dias = IIf(oPeriodo.Categoria = "SEMANAL", 7, 15)

            ' As in d_51_ISPT_Proyecta, the current period is subtracted here. For example, 3
            ' remaining sequences of 15 days give 30.
            DiasAcum = IIf(oPeriodo.IsMesFin = True, 0, (DiasActual - 1) * Dias)

            ' Nominal days of the month; for example, 2 sequences × 15 give 30.
            DiasNomina = oPeriodo.SecuenciasMes * Dias

            ' PERC_PROYECTA adds SueldoDiario for the later periods to the income to date.
            ' CRED_PROYECTA is the income through this period without projection, and it serves as
            ' the base for both the to-date tax and the to-date credit.
            PERC_PROYECTA = oConceptos.Item("PGR1").Total + oConcAnuales.Item("PGR1").AcumuladoMensual + (oTrab.SueldoDiario * DiasAcum)
            CRED_PROYECTA = oConceptos.Item("PGR1").Total + oConcAnuales.Item("PGR1").AcumuladoMensual

            Dim bNUEVO_INV As Boolean = False

            ' When the current PGR1 is zero or negative, the tables are skipped and IMP1, CRED and
            ' SUBS are zeroed.
            If oConceptos.Item("PGR1").Total > 0 Then

                oTABLA_IMPUESTOS_113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PERC_PROYECTA)
                Dim oTABLA_IMPUESTOS_114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PERC_PROYECTA)
                oTABLA_IMPUESTOS_115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PERC_PROYECTA)

                Limite = oTABLA_IMPUESTOS_113.LimiteInferior
                CuotaFija = oTABLA_IMPUESTOS_113.CuotaFija
                Excedente = oTABLA_IMPUESTOS_113.Excedente / 100

                ISR_PROYECTA = ((PERC_PROYECTA - Limite) * Excedente) + CuotaFija

                Dim CRED_PROY As Double = oTABLA_IMPUESTOS_115.CuotaFija

                ' bNUEVO_INV marks that the projected tax exceeds the projected credit. It is read
                ' only in the negative month-end branch.
                If (ISR_PROYECTA - CRED_PROY) > 0 Then
                    bNUEVO_INV = True
                End If


                ' Outside month-end, IMP1 = tax(projected) − tax(to date) and CRED =
                ' credit(projected) − credit(to date). For example, taxes of 900 and 400 charge
                ' 500.
                If Not oPeriodo.IsMesFin Then

                    oTABLA_IMPUESTOS_113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(CRED_PROYECTA)
                    Dim oTABLA_IMPUESTOS_114_B As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(CRED_PROYECTA)
                    oTABLA_IMPUESTOS_115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(CRED_PROYECTA)

                    Limite = oTABLA_IMPUESTOS_113.LimiteInferior
                    CuotaFija = oTABLA_IMPUESTOS_113.CuotaFija
                    Excedente = oTABLA_IMPUESTOS_113.Excedente / 100

                    ISR_PROYECTA_ACUM = ((CRED_PROYECTA - Limite) * Excedente) + CuotaFija

                    CRED_PROY_ACUM = oTABLA_IMPUESTOS_115.CuotaFija

                    ISRMas = ISR_PROYECTA - ISR_PROYECTA_ACUM

                    CredEmpleoMas = CRED_PROY - CRED_PROY_ACUM

                Else

                    ' At month-end, the amounts already withheld this month are subtracted
                    ' instead.
                    ISRMas = ISR_PROYECTA - oConcAnuales.Item("IMP1").AcumuladoMensual

                    CredEmpleoMas = CRED_PROY - oConcAnuales.Item("CRED").AcumuladoMensual

                End If

                oConceptos.Item("IMP1").Total = (ISRMas)

                oConceptos.Item("CRED").Total = (CredEmpleoMas)

                oConceptos.Item("SUBS").Total = 0

                ' A captured IMP1 takes the first nonzero Cap1–Cap3.
                If oConceptos.Item("IMP1").Capturado Then
                    If oConceptos.Item("IMP1").Cap1 <> 0 Then
                        oConceptos.Item("IMP1").Total = oConceptos.Item("IMP1").Cap1
                    ElseIf oConceptos.Item("IMP1").Cap2 <> 0 Then
                        oConceptos.Item("IMP1").Total = oConceptos.Item("IMP1").Cap2
                    ElseIf oConceptos.Item("IMP1").Cap3 <> 0 Then
                        oConceptos.Item("IMP1").Total = oConceptos.Item("IMP1").Cap3
                    End If
                End If

                ' CRED Cap values apply without checking Capturado.
                If oConceptos.Item("CRED").Cap1 <> 0 Then
                    oConceptos.Item("CRED").Total = oConceptos.Item("CRED").Cap1
                ElseIf oConceptos.Item("CRED").Cap2 <> 0 Then
                    oConceptos.Item("CRED").Total = oConceptos.Item("CRED").Cap2
                ElseIf oConceptos.Item("CRED").Cap3 <> 0 Then
                    oConceptos.Item("CRED").Total = oConceptos.Item("CRED").Cap3
                End If
            Else
                oConceptos.Item("IMP1").Total = 0
                oConceptos.Item("CRED").Total = 0
                oConceptos.Item("SUBS").Total = 0
            End If

            ' In the first period of the month, IMP1 and CRED are scaled by vDiasTrab /
            ' DiasNomina; 15 of 30 days halves them. This runs after the captures above, so
            ' captured values are scaled too.
            If vPercepActual = 0 Then

                oConceptos.Item("IMP1").Total = (oConceptos.Item("IMP1").Total / DiasNomina * vDiasTrab)
                oConceptos.Item("CRED").Total = (oConceptos.Item("CRED").Total / DiasNomina * vDiasTrab)

            End If

            ISRNeteado = oConceptos.Item("IMP1").Total - (oConceptos.Item("CRED").Total)

            If ISRNeteado > 0 Then

                ' A positive net is adjusted only at month-end; outside month-end it goes to 51
                ' unchanged.
                If oPeriodo.IsMesFin Then

                    If oPeriodo.TipoNomina.ToString.Trim <> "6" Then

                        ' When both 51 and 51A have month-to-date amounts, the net stays as is.
                        ' Otherwise month-to-date 51A is subtracted.
                        If oConcAnuales.Item("51").AcumuladoMensual <> 0 And oConcAnuales.Item("51A").AcumuladoMensual <> 0 Then
                            ISRNeteado = ISRNeteado
                        Else
                            ISRNeteado = ISRNeteado - oConcAnuales.Item("51A").AcumuladoMensual
                        End If

                    Else

                        ' TipoNomina "6" prorates by vDiasTrab / DiasNomina instead of using the
                        ' accumulations.
                        ISRNeteado = ISRNeteado / DiasNomina * vDiasTrab

                    End If

                End If

                oConceptos.Item("51").Total = ISRNeteado

                oConceptos.Item("51A").Total = 0

            ElseIf ISRNeteado < 0 Then

                ' A negative net is adjusted only at month-end.
                If oPeriodo.IsMesFin Then

                    ' When the projected tax exceeded the projected credit, a negative net stays
                    ' whole, or is prorated for TipoNomina "6".
                    If bNUEVO_INV Then

                        If oPeriodo.TipoNomina.ToString.Trim <> "6" Then
                            ISRNeteado = ISRNeteado
                        Else
                            ISRNeteado = ISRNeteado / DiasNomina * vDiasTrab
                        End If

                    Else
                        ' Otherwise month-to-date 51 is subtracted, unless both 51 and 51A already
                        ' have month-to-date amounts.
                        If oPeriodo.TipoNomina.ToString.Trim <> "6" Then
                            If oConcAnuales.Item("51").AcumuladoMensual <> 0 And oConcAnuales.Item("51A").AcumuladoMensual <> 0 Then
                                ISRNeteado = ISRNeteado
                            Else
                                ISRNeteado = ISRNeteado - oConcAnuales.Item("51").AcumuladoMensual
                            End If
                        Else
                            ' TipoNomina "6" subtracts month-to-date 51 and then prorates by
                            ' vDiasTrab / DiasNomina.
                            ISRNeteado = ISRNeteado - oConcAnuales.Item("51").AcumuladoMensual

                            ISRNeteado = ISRNeteado / DiasNomina * vDiasTrab
                        End If

                    End If

                End If

                oConceptos.Item("51").Total = 0
                oConceptos.Item("51A").Total = ISRNeteado
            End If


            'Correcciones manuales ISR
            If oConceptos.Item("51").Capturado Then
                ' A captured 51 takes the first nonzero Cap1–Cap3 and clears 51A; the 51A block
                ' runs last and wins when both are captured.
                If oConceptos.Item("51").Cap1 <> 0 Then
                    oConceptos.Item("51").Total = oConceptos.Item("51").Cap1
                ElseIf oConceptos.Item("51").Cap2 <> 0 Then
                    oConceptos.Item("51").Total = oConceptos.Item("51").Cap2
                ElseIf oConceptos.Item("51").Cap3 <> 0 Then
                    oConceptos.Item("51").Total = oConceptos.Item("51").Cap3
                End If

                oConceptos.Item("51A").Total = 0
            End If

            If oConceptos.Item("51A").Capturado Then

                If oConceptos.Item("51A").Cap1 <> 0 Then
                    oConceptos.Item("51A").Total = oConceptos.Item("51A").Cap1
                ElseIf oConceptos.Item("51A").Cap2 <> 0 Then
                    oConceptos.Item("51A").Total = oConceptos.Item("51A").Cap2
                ElseIf oConceptos.Item("51A").Cap3 <> 0 Then
                    oConceptos.Item("51A").Total = oConceptos.Item("51A").Cap3
                End If

                oConceptos.Item("51").Total = 0
            End If

            'Validación de captura para calculo automático
            If oConceptos.Item("IMP1").Capturado Then
                ' Cap1 is applied to IMP1 and CRED after 51 and 51A are written. These captures
                ' change the IMP1 and CRED Totals but not the net already stored.
                oConceptos.Item("IMP1").Total = oConceptos.Item("IMP1").Cap1
            End If

            'Validación de captura para calculo automático
            If oConceptos.Item("CRED").Capturado Then
                oConceptos.Item("CRED").Total = oConceptos.Item("CRED").Cap1
            End If

        Catch ex As Exception
            ' Errors are shown with the worker's Clave and not rethrown.
            MessageBox.Show("d_51_ISPT_ProporcionInversa (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

End Class
