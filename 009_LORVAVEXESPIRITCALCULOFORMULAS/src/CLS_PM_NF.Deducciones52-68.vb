' Computes payroll deduction concepts by writing Total, and in some cases Saldo, Exento or
' Gravado, into the concept collection keyed by code. Almost every method first checks Capturado
' and then copies a captured value (Cap1, sometimes Cap2) instead of calculating; only d_52, d_54,
' d_55, d_56, d_58, d_60A and d_66 calculate otherwise. Inputs come from the worker, the period,
' the concept and annual collections, the global parameters in gPARAMS02 and the global tables
' dbPORCIMSS, gdtFALTAS, gdtINCAPACIDADES and gdtDESCUENTOsINFONAVIT. Some methods read totals
' written by others: d_55 reads "52", d_66 reads "56" and d_54 reads "42", so those must run first
' in the same pass. Exceptions are caught per method and shown in a message box, so totals keep
' whatever was written before the failure.
Imports LORVAVEX.ESPIRIT.CALCULO
Partial Public Class CLS_PM_NF
    Implements I_FORMULARIO


    ''' <summary>
    ''' Builds concept 52 from five components, each a rate from the newest applicable dbPORCIMSS
    ''' row times a daily base times its own day count. A captured Cap1 skips all of this. If
    ''' SueldoDiario falls under the minimum-wage threshold, the computed sum is moved to CUOO and
    ''' 52 and 52A are set to zero.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            Dim lCONCEPTOS, lANUALES As CLS_COLLECTION_CONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc

            lCONCEPTOS = mCONCEPTOS
            lTRABAJADOR = mTRABAJADOR
            lANUALES = mANUALES

            ' The concept's AplicaUma flag chooses the daily base: "SI" takes UMA_Diario and
            ' anything else takes SalarioMinimoDf. This value is the unit for the three-times
            ' threshold and for the caps further down.
            Dim lUMA As Double = IIf(lCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim lSDMG As Double = IIf(lCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Month length is taken from the period's start date. Its only use is to detect a
            ' 31-day month for the extra day.
            Dim lDIAS_DEL_MES = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            Dim lDIAS_LAB_QUI As Integer

            Dim lDIAS_BASE_IMSS As Integer

            lDIAS_LAB_QUI = lANUALES("DAUS").AcumuladoMensual
            lDIAS_LAB_QUI = lDIAS_LAB_QUI - (lANUALES("DINCAP").AcumuladoMensual + lANUALES("DIASM").AcumuladoMensual + lANUALES("DIAST").AcumuladoMensual)
            If (lDIAS_BASE_IMSS >= 7) Then
                lDIAS_LAB_QUI = lDIAS_LAB_QUI - 7
            Else
                lDIAS_LAB_QUI = 0
            End If

            Dim lDIAS_LAB_QUI_ACT As Integer

            ' Current-period worked days are DAUS less DINCAP, DIASM and DIAST. For example, 15 -
            ' (2 + 0 + 1) gives 12, and this number is later subtracted from the day counts for
            ' the two capped components.
            lDIAS_LAB_QUI_ACT = lCONCEPTOS("DAUS").Total
            lDIAS_LAB_QUI_ACT = lDIAS_LAB_QUI_ACT - (lCONCEPTOS("DINCAP").Total + lCONCEPTOS("DIASM").Total + lCONCEPTOS("DIAST").Total)

            Dim lTOTAL_DIAS_LAB = lDIAS_LAB_QUI + lDIAS_LAB_QUI_ACT

            lTOTAL_DIAS_LAB = IIf(lTOTAL_DIAS_LAB < 0, 0, lTOTAL_DIAS_LAB)

            ' Quoted days add up the paid-day concepts DVIG, DPEND, DVAC, SEPD, DVAA and SEPVA for
            ' the current period.
            Dim lDIAS_COTIZADOS As Integer = lCONCEPTOS("DVIG").Total + lCONCEPTOS("DPEND").Total + lCONCEPTOS("DVAC").Total + lCONCEPTOS("SEPD").Total + lCONCEPTOS("DVAA").Total + lCONCEPTOS("SEPVA").Total

            Dim AdicionalConfianza As Integer = 0
            ' One extra quoted day is added only when every condition holds: a 31-day month, a
            ' category starting with Q or M, a month-end period, CategoriaFactor "C" and
            ' PagoConfianza enabled. VB's And evaluates every operand, so Categoria and the worker
            ' are always read.
            If lDIAS_DEL_MES = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And lTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                AdicionalConfianza = 1
            End If


            Dim lDIAS_COT1_12_IMSS As Integer

            Dim lDIAS_COT1_19_IMSS As Integer

            Dim lDIAS_COT1_25_IMSS As Integer

            Dim lDIAS_COT52_IMSS As Integer

            Dim lDIAS_COT22_IMSS As Integer

            Dim lCAP52 As CLS_CONCEPTO

            lCAP52 = mCONCEPTOS("52")

            ' The extra day is added before any day count is derived, so all five counts include
            ' it.
            lDIAS_COTIZADOS = lDIAS_COTIZADOS + AdicionalConfianza

            ' The first three day counts are the same: quoted days less DINCAP, DIASM and DIAST.
            ' For example, 15 quoted plus 1 extra, less 3 such days, gives 13.
            lDIAS_COT1_12_IMSS = lDIAS_COTIZADOS - (lCONCEPTOS("DINCAP").Total + lCONCEPTOS("DIASM").Total + lCONCEPTOS("DIAST").Total)
            lDIAS_COT1_19_IMSS = lDIAS_COTIZADOS - (lCONCEPTOS("DINCAP").Total + lCONCEPTOS("DIASM").Total + lCONCEPTOS("DIAST").Total)
            lDIAS_COT1_25_IMSS = lDIAS_COTIZADOS - (lCONCEPTOS("DINCAP").Total + lCONCEPTOS("DIASM").Total + lCONCEPTOS("DIAST").Total)


            ' These two counts also subtract the current worked days. With the numbers above, 16 -
            ' 12 - 3 = 1, so the capped components are charged on 1 day.
            lDIAS_COT52_IMSS = lDIAS_COTIZADOS - lDIAS_LAB_QUI_ACT - (lCONCEPTOS("DINCAP").Total + lCONCEPTOS("DIASM").Total + lCONCEPTOS("DIAST").Total)
            lDIAS_COT22_IMSS = lDIAS_COTIZADOS - lDIAS_LAB_QUI_ACT - (lCONCEPTOS("DINCAP").Total + lCONCEPTOS("DIASM").Total + lCONCEPTOS("DIAST").Total)

            ' Each day count is clamped at zero, so no component can turn into a negative charge.
            lDIAS_COT1_12_IMSS = IIf(lDIAS_COT1_12_IMSS < 0, 0, lDIAS_COT1_12_IMSS)
            lDIAS_COT1_19_IMSS = IIf(lDIAS_COT1_19_IMSS < 0, 0, lDIAS_COT1_19_IMSS)
            lDIAS_COT1_25_IMSS = IIf(lDIAS_COT1_25_IMSS < 0, 0, lDIAS_COT1_25_IMSS)

            lDIAS_COT52_IMSS = IIf(lDIAS_COT52_IMSS < 0, 0, lDIAS_COT52_IMSS)
            lDIAS_COT22_IMSS = IIf(lDIAS_COT22_IMSS < 0, 0, lDIAS_COT22_IMSS)


            ' A captured value replaces the whole calculation, including the low-salary transfer
            ' to CUOO.
            If lCAP52.Capturado Then
                lCONCEPTOS("52").Total = lCAP52.Cap1
            Else

                Dim lINGRESONORMAL, lKINGRESOIMSS As Double

                lINGRESONORMAL = ((lCONCEPTOS("DVAC").Total + lCONCEPTOS("DVAA").Total + lCONCEPTOS("SEPVA").Total) * lCONCEPTOS("21").Total + lCONCEPTOS("30").Total) / 365
                lKINGRESOIMSS = (lCONCEPTOS("10").Total + lCONCEPTOS("19").Total + lCONCEPTOS("18").Total + lCONCEPTOS("17").Total + lCONCEPTOS("45").Total) / lDIAS_COTIZADOS

                Dim lSUELDO_INTEGRADO As Double = lTRABAJADOR.SueldoIntegrado

                Dim mRows() As DataRow
                Dim mPorcImms As DataRow
                Dim mCP As Double
                Dim mPP As Double
                Dim mCRP As Double
                Dim mIEP As Double
                Dim mCVP As Double
                Dim mCVSTP As Integer
                Dim mIVSTP As Integer


                ' Rows are sorted newest first, so mRows(0) is the rate set in force at the
                ' period's final date.
                mRows = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")

                ' If no rate row is dated on or before the period end, every rate and cap stays 0.
                ' With a non-negative integrated salary, every component then computes to zero.
                If mRows.Length > 0 Then
                    mPorcImms = mRows(0)
                    ' A null column becomes 0, which removes that component from the sum.
                    mCP = IIf(Not IsDBNull(mPorcImms("cpt")), mPorcImms("cpt"), 0)
                    mPP = IIf(Not IsDBNull(mPorcImms("pdt")), mPorcImms("pdt"), 0)
                    mCRP = IIf(Not IsDBNull(mPorcImms("crpt")), mPorcImms("crpt"), 0)
                    mIEP = IIf(Not IsDBNull(mPorcImms("ivt")), mPorcImms("ivt"), 0)
                    mCVP = IIf(Not IsDBNull(mPorcImms("cvt")), mPorcImms("cvt"), 0)

                    ' The two cap multiples are stored as Integer, so a fractional column value is
                    ' rounded to a whole multiple.
                    mCVSTP = IIf(Not IsDBNull(mPorcImms("cvst")), mPorcImms("cvst"), 0)
                    mIVSTP = IIf(Not IsDBNull(mPorcImms("ivst")), mPorcImms("ivst"), 0)

                End If

                Dim lMONTO_1_25_IMSS As Double
                Dim lMONTO_1_19_IMSS As Double
                Dim lMONTO_1_12_V_IMSS As Double, lMONTO_1_12_S_IMSS As Double, lMONTO_1_12_VAA_IMSS As Double

                ' Only the part of the integrated salary above three times lUMA is charged. For
                ' example, a salary of 500 with lUMA 100, mCP 1 and 13 days gives (500 - 300) *
                ' 0.01 * 13 = 26, and a salary below 300 clamps to 0.
                lMONTO_1_25_IMSS = (lSUELDO_INTEGRADO - (lUMA * 3)) * (mCP / 100) * lDIAS_COT1_25_IMSS
                If lMONTO_1_25_IMSS < 0 Then lMONTO_1_25_IMSS = 0

                ' Both of these components apply their rate to the full integrated salary over the
                ' same lDIAS_COT1_19_IMSS day count.
                lMONTO_1_19_IMSS = (lSUELDO_INTEGRADO * (mPP / 100)) * lDIAS_COT1_19_IMSS
                lMONTO_1_12_VAA_IMSS = (lSUELDO_INTEGRADO * (mCRP / 100)) * lDIAS_COT1_19_IMSS


                ' The base is capped at mIVSTP times lUMA. With a cap of 25 and lUMA 100, a salary
                ' of 3000 is charged on 2500, while a salary of 500 is charged on 500. This
                ' component uses lDIAS_COT52_IMSS.
                If lTRABAJADOR.SueldoIntegrado >= mIVSTP * lUMA Then
                    lMONTO_1_12_V_IMSS = lUMA * mIVSTP * (mIEP / 100) * lDIAS_COT52_IMSS
                Else
                    lMONTO_1_12_V_IMSS = lTRABAJADOR.SueldoIntegrado * (mIEP / 100) * lDIAS_COT52_IMSS
                End If

                ' The same cap rule applies with mCVSTP and the mCVP rate, over lDIAS_COT22_IMSS.
                If lTRABAJADOR.SueldoIntegrado >= mCVSTP * lUMA Then
                    lMONTO_1_12_S_IMSS = lUMA * mCVSTP * (mCVP / 100) * lDIAS_COT22_IMSS
                Else
                    lMONTO_1_12_S_IMSS = lTRABAJADOR.SueldoIntegrado * (mCVP / 100) * lDIAS_COT22_IMSS
                End If

                If lMONTO_1_25_IMSS < 0 Then lMONTO_1_25_IMSS = 0

                lCONCEPTOS("52").Total = lMONTO_1_25_IMSS + lMONTO_1_19_IMSS + lMONTO_1_12_VAA_IMSS + lMONTO_1_12_V_IMSS + lMONTO_1_12_S_IMSS

                ' The threshold is SalarioMinimoDf times 1.0452, and it ignores AplicaUma. With a
                ' minimum of 200 the threshold is 209.04, so a daily salary of 205 zeroes 52 and
                ' 52A and stores the full five-part sum in CUOO.
                If lTRABAJADOR.SueldoDiario < CDbl(gPARAMS02.SalarioMinimoDf) * 1.0452 Then
                    lCONCEPTOS("52").Total = 0
                    lCONCEPTOS("52A").Total = 0
                    lCONCEPTOS("CUOO").Total = lMONTO_1_25_IMSS + lMONTO_1_19_IMSS + lMONTO_1_12_VAA_IMSS + lMONTO_1_12_V_IMSS + lMONTO_1_12_S_IMSS
                End If
            End If

        Catch ex As Exception
            ' On any exception the user sees a message and execution continues. Any concept totals
            ' already assigned stay as they are.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured Cap1 becomes the total; otherwise Total is left as it was. Exento and Gravado are
    ''' zeroed in both cases.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("53A").Capturado Then
                    .Item("53A").Total = .Item("53A").Cap1
                End If
                .Item("53A").Exento = 0
                .Item("53A").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Unless captured, concepts 54 and 54A both mirror the current total of concept 42, and their
    ''' balances are taken from mSALDOS.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("54").Capturado Then
                    .Item("54").Total = .Item("54").Cap1
                    .Item("54A").Total = .Item("54").Cap1
                ElseIf .Item("54").Capturado Then
                    .Item("54").Total = .Item("54").Cap1
                    .Item("54A").Total = .Item("54").Cap1
                Else
                    ' Concept 42 must already be calculated in this pass, or a stale or zero value
                    ' is copied into both totals.
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                    ' A balance is copied only when mSALDOS returns an entry for the code;
                    ' otherwise the concept keeps its existing Saldo.
                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Item("54").Saldo = mSALDOS.Item("54").Saldo
                    End If
                    If Not mSALDOS.Item("54A") Is Nothing Then
                        .Item("54A").Saldo = mSALDOS.Item("54A").Saldo
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unless captured, concept 55 is delegated to CLS_CONCEPTO.CalculaPensionAlimenticia. It
    ''' passes the worker and period keys, the perceptions total PERC, prior deductions and NOGR.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                Dim lPERIODO As CLS_PERIODO = mPERIODO
                If .Item("55").Capturado Then
                    .Item("55").Total = .Item("55").Cap1
                Else


                    ' The sum of 51, 51B and 51C is passed as the prior-deduction amount. 51A and
                    ' 52 are passed separately, so d_52 must run before this method.
                    Dim lSALDO_ANTERIOR As Double = .Item("51").Total + .Item("51B").Total + .Item("51C").Total
                    lTRABAJADOR.LoadKardexBasico()
                    .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(lTRABAJADOR.ClaveCompania,
                                          lTRABAJADOR.Clave,
                                          lPERIODO.TipoNomina,
                                          lPERIODO.Clave,
                                          .Item("PERC").Total,
                                          lSALDO_ANTERIOR,
                                          .Item("51A").Total,
                                          .Item("52").Total, 0, 0, 0, 0, 0, 0, .Item("NOGR").Total)
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the concept 56 credit discount for TipoCredito 1 to 4. Any other credit type leaves
    ''' Total unchanged. The day base comes either from the worker's own day count less absences, or
    ''' from the period's paid-day concepts.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lCONCEPTO As CLS_CONCEPTO
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lDIAS_DEL_MES, lUMA, lVSM, lVECESSM As Double
            Dim lDiasInfonavit As Double

            Dim lPorcentajeTablaInfonavit As Double = 0

            lDIAS_DEL_MES = Date.DaysInMonth(lPERIODO.FechaInicial.Year, lPERIODO.FechaInicial.Month)
            Dim mRows() As DataRow

            'Si estaba capturado el infonavit lo utiliza para no obtenerlo por porcentaje
            With mCONCEPTOS
                Dim AdicionalConfianza As Integer = 0
                Dim lsql As String
                Dim lrows_faltas() As DataRow

                ' This is the same extra-day rule as in d_52. It is added only in the
                ' non-proportional branch.
                If lDIAS_DEL_MES = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And lTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                    AdicionalConfianza = 1
                End If
                lCONCEPTO = .Item("56")
                If lCONCEPTO.Capturado Then
                    lCONCEPTO.Total = lCONCEPTO.Cap1
                Else
                    ' A Tipo_mov_infonavit of 1 zeroes the discount and leaves the method at once,
                    ' skipping every other rule.
                    If mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                        'Descuento de INFONAVIT congelado o suspendido
                        lCONCEPTO.Total = 0
                        Exit Function
                    End If
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                        If mTRABAJADOR.InfonavitProporcional Then

                            ' Proportional days start from DiasCalculoInfonavit. Each matching
                            ' absence row (types F, O, P, R, S) and each incapacity row (types I,
                            ' M, T), from FechaIniciaCredito through the period end, removes one
                            ' day. For example, 30 days less 2 absences and 1 incapacity gives 27.
                            lDiasInfonavit = mTRABAJADOR.DiasCalculoInfonavit

                            lsql = "(cve146='" & lTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(lTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(lPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            lrows_faltas = gdtFALTAS.Select(lsql)

                            Dim lDiasNo_pagados As Integer

                            lDiasNo_pagados = lrows_faltas.Length

                            lsql = "(CLAVE_TRABAJADOR='" & lTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(lTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(lPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"

                            lrows_faltas = gdtINCAPACIDADES.Select(lsql)

                            lDiasNo_pagados = lDiasNo_pagados + lrows_faltas.Length

                            lDiasInfonavit = lDiasInfonavit - lDiasNo_pagados

                            ' The day count is clamped at zero, so a long absence record cannot
                            ' produce a negative discount.
                            If lDiasInfonavit <= 0 Then
                                lDiasInfonavit = 0
                            End If
                        Else

                            ' Non-proportional days add up the paid-day concepts DNOM, DVAC,
                            ' DIASC, DPEND, SEPD, DVAA and SEPVA, plus the extra day.
                            lDiasInfonavit = .Item("DNOM").Total + .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total + .Item("DVAA").Total + .Item("SEPVA").Total
                            lDiasInfonavit = lDiasInfonavit + AdicionalConfianza

                        End If
                        ' Types 1 and 4 charge a percentage of the integrated salary per counted
                        ' day.
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then 'Tipo porcentaje
                            ' For a grant date on or before this one, the percentage comes from
                            ' the gdtDESCUENTOsINFONAVIT table by salary multiple. Later grants
                            ' use ValorCredito directly.
                            If lTRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then 'Condonado
                                lUMA = IIf(.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' The multiple is the integrated salary over the daily base. A
                                ' salary of 450 with a base of 100 gives 4.5, which matches the
                                ' row where Rango_inferior < 4.5 and Rango_superior >= 4.5.
                                lVECESSM = lTRABAJADOR.SueldoIntegrado / lUMA

                                mRows = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & lVECESSM & " AND Rango_superior >= " & lVECESSM)

                                ' ValorCredito 20, 25 or 30 selects the column of the same label;
                                ' any other value is used as the percentage itself. If no row
                                ' matches, the percentage stays 0 and so does the total.
                                If mRows.Length > 0 Then
                                    If lTRABAJADOR.ValorCredito = 20 Then
                                        lPorcentajeTablaInfonavit = mRows(0).Item("20%")
                                    ElseIf lTRABAJADOR.ValorCredito = 25 Then
                                        lPorcentajeTablaInfonavit = mRows(0).Item("25%")
                                    ElseIf lTRABAJADOR.ValorCredito = 30 Then
                                        lPorcentajeTablaInfonavit = mRows(0).Item("30%")
                                    Else
                                        lPorcentajeTablaInfonavit = mTRABAJADOR.ValorCredito
                                    End If

                                End If
                            Else
                                lPorcentajeTablaInfonavit = mTRABAJADOR.ValorCredito
                            End If

                            ' For example, a percentage of 20, an integrated salary of 450 and 15
                            ' days give 20 * 450 * 15 / 100 = 1350.
                            lCONCEPTO.Total = lPorcentajeTablaInfonavit * (mTRABAJADOR.SueldoIntegrado * lDiasInfonavit) / 100

                            Dim lBASE As Double = mTRABAJADOR.SueldoIntegrado
                            Dim lPORC As Double = lPorcentajeTablaInfonavit / 100

                        ElseIf mTRABAJADOR.TipoCredito = 2 Then 'Tipo Fijo

                            ' A fixed credit is spread over 30 days per month. For example, 900 /
                            ' 30 * 15 days gives 450.
                            lCONCEPTO.Total = mTRABAJADOR.ValorCredito / 30 * lDiasInfonavit

                            Dim lBASE As Double = mTRABAJADOR.ValorCredito / 30

                        ElseIf mTRABAJADOR.TipoCredito = 3 Then 'Tipo Veces Salario Mínimo
                            lVSM = IIf(.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                            ' The multiple-based amount is scaled by 2 and divided by the period's
                            ' Dias_Bim. For example, base 100, ValorCredito 15, Dias_Bim 60 and 15
                            ' days give 100 * 15 * 2 / 60 * 15 = 750.
                            lCONCEPTO.Total = lVSM * mTRABAJADOR.ValorCredito * 2 / lPERIODO.Dias_Bim * lDiasInfonavit

                            Dim lBASE As Double = lVSM * mTRABAJADOR.ValorCredito / 30
                        End If
                    End If
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets concept 56A; otherwise its total is left as it was.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56A").Capturado Then
                    .Item("56A").Total = .Item("56A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unless captured, the fixed CuotaSindicalMonto is applied first, and a positive
    ''' CuotaSindicalPorcentaje then overwrites it. If neither parameter is positive, Total stays as
    ''' it was.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                Else
                    Dim lDias As Double

                    If gPARAMS02.CuotaSindicalMonto > 0 Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If
                    If gPARAMS02.CuotaSindicalPorcentaje > 0 Then
                        ' The percentage is applied as a fraction, with no division by 100. For
                        ' example, 15 DVIG days, 0 SEPD and 1 DAUS give 14 days, and 14 * 300 *
                        ' 0.02 = 84.
                        lDias = .Item("DVIG").Total + .Item("SEPD").Total - .Item("DAUS").Total


                        .Item("58").Total = lDias * mTRABAJADOR.SueldoDiario * gPARAMS02.CuotaSindicalPorcentaje
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is reset to zero first, so without a capture the concept is 0. A nonzero Cap1 is taken
    ''' as an amount; otherwise Cap2 counts meals priced at gPARAMS02.Alimentos, for example 10 * 45
    ''' = 450.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("59").Total = 0
                If .Item("59").Capturado Then
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 <> 0 Then
                        .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                    Else
                        .Item("59").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unless captured, CategoriaFactor "S" takes SeguroVidaSindicato, and every other value,
    ''' including "C", takes SeguroVidaConfianza.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                .Item("60A").Total = 0
                If .Item("60A").Capturado Then
                    .Item("60A").Total = .Item("60A").Cap1
                Else
                    If lTRABAJADOR.CategoriaFactor = "S" Then
                        .Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                    Else
                        .Item("60A").Total = gPARAMS02.SeguroVidaConfianza
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A nonzero Cap1 counts days at SueldoDiario, for example 3 * 300 = 900. Otherwise a nonzero
    ''' Cap2 is taken as an amount. Without a capture, Total is left as it was.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("61").Capturado Then
                    If .Item("61").Cap1 <> 0 Then
                        .Item("61").Total = lTRABAJADOR.SueldoDiario * .Item("61").Cap1
                    ElseIf .Item("61").Cap2 <> 0 Then
                        .Item("61").Total = .Item("61").Cap2
                    Else
                        .Item("61").Total = 0
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured Cap1 sets concept 63; otherwise its total is left as it was.
    ''' </summary>
    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("63").Capturado Then
                    .Item("63").Total = .Item("63").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Dividing Cap1 by SueldoDiario and multiplying back gives Cap1 for any nonzero daily salary.
    ''' Without a capture, Total is left as it was.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65").Capturado Then
                    Dim lx As Double
                    lx = .Item("65").Cap1 / mTRABAJADOR.SueldoDiario
                    .Item("65").Total = lx * mTRABAJADOR.SueldoDiario
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The housing insurance premium is charged only while concept 56 is nonzero, so d_56 must run
    ''' first. The premium PolizaSeguroInfonavit is split evenly across the bimester's periods. At
    ''' bimester end the remainder not yet accumulated is charged, for example a policy of 30 over 4
    ''' periods gives 7.5 each, and it stops once the bimestral accumulation reaches the policy.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            With mCONCEPTOS
                If .Item("56").Total <> 0 Then
                    If .Item("66").Capturado Then
                        .Item("66").Total = .Item("66").Cap1
                    ElseIf mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        If lPERIODO.IsBimestreFin = True Then
                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                        Else
                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / lPERIODO.PeriodosBimestre
                        End If
                    Else
                        .Item("66").Total = 0
                    End If
                Else
                    .Item("66").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured Cap1 sets concept 68; otherwise its total is left as it was.
    ''' </summary>
    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68").Capturado Then
                    .Item("68").Total = .Item("68").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function

End Class
