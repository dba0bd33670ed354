' Computes the payroll deduction concepts 52 through 56B for one worker and one period. Each
' method reads and writes Total, and sometimes Exento and Gravado, on entries of the shared
' concept collection, keyed by concept code. Almost every method first honours a captured value:
' it takes Cap1, or the first nonzero of Cap1, Cap2 and Cap3, when the concept is flagged
' Capturado, and derives an amount only otherwise. Several results read totals written elsewhere,
' so the calls need an order: 45 before 53, 53 before 53D, 42 before 54, and 51, 51A, 51B, 51C,
' 52, PERC and NOGR before 55. Every method catches its own exceptions and shows them in a message
' box instead of passing them to the caller.
Option Explicit On

Imports System.Windows.Forms
Imports MINETRA.NOMINAv513
Imports LORVAVEX.ESPIRIT.MODELO

Partial Public Class CLS_CRYSTAL_VTA_CV : Implements I_FORMULARIO

#Region " c52 SEGURO SOCIAL "
    ''' <summary>
    ''' Computes social security concept 52 and its 52A part from contribution days, the worker's
    ''' integrated daily wage and the newest row of the IMSS rate table. The extra 31st-day
    ''' contribution day can only be granted when operacion is "N".
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                               ByVal operacion As String)
        Try
            Dim pConcepto As CLS_CONCEPTO = Nothing
            Dim pTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim pConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim pAnuales As CLS_COLLECTION_CONCEPTOS = mANUALES

            ' The base daily amount is the UMA when concept 52 has AplicaUma set to "SI",
            ' otherwise the minimum wage parameter. It sets the three-times threshold and the caps
            ' used further down.
            Dim pSm As Double = IIf(pConceptos("52").AplicaUma = "SI", LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.UMA_Diario, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
            Dim pUma As Double = IIf(pConceptos("52").AplicaUma = "SI", LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.UMA_Diario, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
            ' Dias bloqueados por IMSS que no aporta Patrón
            Dim mTotDiasMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim Dias_No_Aportados_IMSS_Ac As Integer
            Dim Dias_No_Aportados_IMSS As Integer
            Dim DiasCotizados As Integer
            Dim DiasCotizadosHist As Integer
            Dim DiasCotizadosVac As Integer
            Dim COTIZAUS As Integer
            Dim ACS As Integer

            Dias_No_Aportados_IMSS_Ac = pAnuales("DAUS").AcumuladoMensual
            Dias_No_Aportados_IMSS_Ac = Dias_No_Aportados_IMSS_Ac - (pAnuales("DINCAP").AcumuladoMensual + pAnuales("DIASM").AcumuladoMensual + pAnuales("DIAST").AcumuladoMensual)
            If ACS >= 7 Then
                Dias_No_Aportados_IMSS_Ac = Dias_No_Aportados_IMSS_Ac - 7
            Else
                Dias_No_Aportados_IMSS_Ac = 0
            End If


            Dias_No_Aportados_IMSS = pConceptos("DAUS").Total
            Dias_No_Aportados_IMSS = Dias_No_Aportados_IMSS - (pConceptos("DINCAP").Total + pConceptos("DIASM").Total + pConceptos("DIAST").Total)
            COTIZAUS = Dias_No_Aportados_IMSS_Ac + Dias_No_Aportados_IMSS
            COTIZAUS = IIf(COTIZAUS < 0, 0, COTIZAUS)

            ' Base contribution days are the period's DVIG plus DPEND totals.
            DiasCotizadosVac = pConceptos("DVIG").Total + pConceptos("DPEND").Total
            DiasCotizadosHist = 0
            ' Adds one extra contribution day only when every condition holds. For example, a
            ' month-end period whose category starts with "Q", in a 31-day month, for a worker
            ' with category factor "C", with PagoConfianza on and operacion "N", gets 15 + 1 = 16
            ' base days.
            If (mTotDiasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And pTrabajador.CategoriaFactor = "C" And LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoConfianza And operacion = "N") Then
                DiasCotizadosHist = 1
            End If

            ' Holds the concept 52 entry so its capture flags can be read below; the computed
            ' totals are written through the collection.
            pConcepto = mCONCEPTOS("52")
            DiasCotizadosVac = DiasCotizadosVac + DiasCotizadosHist

            ' Subtracts the DINCAP, DIASM and DIAST days from the base days to get the days each
            ' employer line is charged for.
            DiasCotizados = DiasCotizadosVac - (pConceptos("DINCAP").Total + pConceptos("DIASM").Total + pConceptos("DIAST").Total)
            Dim DiasCotizados2 As Integer = DiasCotizadosVac - (pConceptos("DINCAP").Total + pConceptos("DIASM").Total + pConceptos("DIAST").Total)
            Dim DiasCotizados3 As Integer = DiasCotizadosVac - (pConceptos("DINCAP").Total + pConceptos("DIASM").Total + pConceptos("DIAST").Total)
            ' The C variants also subtract the net unpaid days. Because those already exclude the
            ' incapacity days, the result equals base days minus DAUS. For example, base 15, DAUS
            ' 3 and DINCAP 2 give 15 - 1 - 2 = 12.
            Dim DiasCotizadosC As Integer = DiasCotizadosVac - Dias_No_Aportados_IMSS - (pConceptos("DINCAP").Total + pConceptos("DIASM").Total + pConceptos("DIAST").Total)
            Dim DiasCotizadosC2 As Integer = DiasCotizadosVac - Dias_No_Aportados_IMSS - (pConceptos("DINCAP").Total + pConceptos("DIASM").Total + pConceptos("DIAST").Total)



            ' Negative day counts are floored at 0, so no quota line is multiplied by a negative
            ' number of days.
            DiasCotizados = IIf(DiasCotizados < 0, 0, DiasCotizados)
            DiasCotizados2 = IIf(DiasCotizados2 < 0, 0, DiasCotizados2)
            DiasCotizados3 = IIf(DiasCotizados3 < 0, 0, DiasCotizados3)
            DiasCotizadosC = IIf(DiasCotizadosC < 0, 0, DiasCotizadosC)
            DiasCotizadosC2 = IIf(DiasCotizadosC2 < 0, 0, DiasCotizadosC2)

            ' A captured 52 uses the first nonzero of Cap1, Cap2 and Cap3 (a nonzero value counts
            ' as True). When all three are zero, the total is 0.
            If pConcepto.Capturado Then
                If pConcepto.Cap1 Then
                    pConcepto.Total = pConcepto.Cap1
                    ' Only a Cap1 capture is also added to the DNOM total; captures from Cap2 or
                    ' Cap3 leave DNOM unchanged.
                    mCONCEPTOS("DNOM").Total += pConcepto.Cap1
                ElseIf pConcepto.Cap2 Then
                    pConcepto.Total = pConcepto.Cap2
                ElseIf pConcepto.Cap3 Then
                    pConcepto.Total = pConcepto.Cap3
                Else
                    pConcepto.Total = 0
                End If
            Else

                ' Workers earning at or below the minimum wage get 52 set to 0 and the method
                ' returns at once. In that case 52A is not recomputed here.
                If pTrabajador.SueldoDiario <= LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf Then
                    pConceptos("52").Total = 0
                    Exit Function
                End If

                Dim primaVacacional As Double = pConceptos("DVAC").Total * pConceptos("21").Total + pConceptos("30").Total
                primaVacacional /= 365
                Dim adicional As Double = (pConceptos("10").Total + pConceptos("19").Total + pConceptos("18").Total + pConceptos("17").Total + pConceptos("45").Total) / DiasCotizadosVac
                Dim pSDI = pTrabajador.SueldoIntegrado

                ' Rows dated up to the current moment are sorted newest first, so adrPorct(0) is
                ' the rate row currently in effect.
                Dim adrPorct() As DataRow = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")

                Dim Cuota_Ent_Fam_Pat, Cuota_Pens_Benef_Pat, Cuota_Ger_Pens_Jub_Pens_Vida_Pat As Double
                Dim Cuota_Ent_Fam_Trab, Cuota_Pens_Benef_Trab As Double
                Dim Sm_ENT, SM_GP_PV As Integer

                ' If the rate table has no qualifying row, every rate and every wage multiple
                ' stays 0, so all quota lines come out 0.
                If adrPorct.Length > 0 Then
                    Dim drw As DataRow = adrPorct(0)
                    Cuota_Ent_Fam_Pat = IIf(Not IsDBNull(drw("cpt")), drw("cpt"), 0)
                    Cuota_Pens_Benef_Pat = IIf(Not IsDBNull(drw("pdt")), drw("pdt"), 0)
                    Cuota_Ger_Pens_Jub_Pens_Vida_Pat = IIf(Not IsDBNull(drw("crpt")), drw("crpt"), 0)

                    Cuota_Ent_Fam_Trab = IIf(Not IsDBNull(drw("ivt")), drw("ivt"), 0)
                    Cuota_Pens_Benef_Trab = IIf(Not IsDBNull(drw("cvt")), drw("cvt"), 0)

                    Sm_ENT = IIf(Not IsDBNull(drw("cvst")), drw("cvst"), 0)
                    SM_GP_PV = IIf(Not IsDBNull(drw("ivst")), drw("ivst"), 0)
                End If

                ' Only the part of the integrated wage above three times the base is charged. For
                ' example, SDI 500, base 100, rate 1.1 and 15 days give (500 - 300) × 0.011 × 15 =
                ' 33. A wage below three times the base would go negative and is clamped to 0.
                Dim CuotaFijaPatronal As Double = (pSDI - (pSm * 3)) * (Cuota_Ent_Fam_Pat / 100) * DiasCotizados
                If CuotaFijaPatronal < 0 Then CuotaFijaPatronal = 0

                ' These two lines apply their rates to the whole integrated wage, with no
                ' threshold or cap.
                Dim GastosMedExcPatronal As Double = pSDI * (Cuota_Pens_Benef_Pat / 100) * DiasCotizados2
                Dim PrestDineroPatronal As Double = pSDI * (Cuota_Ger_Pens_Jub_Pens_Vida_Pat / 100) * DiasCotizados3

                Dim GPV As Double
                Dim GMEC As Double
                ' The wage used here is capped at SM_GP_PV times the base. For example, a multiple
                ' of 25 and a base of 100 cap it at 2500, so an SDI of 3000 is charged as 2500,
                ' while an SDI of 2000 is charged in full.
                If pTrabajador.SueldoIntegrado >= (SM_GP_PV * pSm) Then
                    GMEC = pSm * SM_GP_PV * (Cuota_Ent_Fam_Trab / 100) * DiasCotizadosC
                Else
                    GMEC = pTrabajador.SueldoIntegrado * (Cuota_Ent_Fam_Trab / 100) * DiasCotizadosC
                End If

                ' Uses the same cap rule with the Sm_ENT multiple and its own rate, applied over
                ' the DiasCotizadosC2 days.
                If pTrabajador.SueldoIntegrado >= (Sm_ENT * pSm) Then
                    GPV = pSm * Sm_ENT * (Cuota_Pens_Benef_Trab / 100) * DiasCotizadosC2
                Else
                    GPV = pTrabajador.SueldoIntegrado * (Cuota_Pens_Benef_Trab / 100) * DiasCotizadosC2
                End If

                If CuotaFijaPatronal < 0 Then CuotaFijaPatronal = 0
                ' Concept 52 receives the sum of all five lines, and 52A receives only the two
                ' capped lines. A later d_52A_IMSS_CESENTIA_VEJEZ_ call keeps that 52A value
                ' unless 52A is captured.
                pConceptos("52").Total = CuotaFijaPatronal + GastosMedExcPatronal + PrestDineroPatronal + GMEC + GPV
                pConceptos("52A").Total = GMEC + GPV
            End If

        Catch ex As Exception
            ' On any error, the totals keep whatever had been written before the failure, and the
            ' message names the method.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region " c52A CESANTIA Y VEJEZ PATRONAL "
    ''' <summary>
    ''' Leaves the 52A total as it stands unless 52A is captured, in which case Cap1 replaces it. In
    ''' every case, Exento and Gravado are reset to 0.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("52A").Capturado Then
                    .Item("52A").Total = .Item("52A").Cap1
                End If
                .Item("52A").Exento = 0
                .Item("52A").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region " c52D DEVOLUCION DE SEGURO SOCIAL "
    ''' <summary>
    ''' Devolution concept 52D uses the same rule: a captured Cap1 replaces the total, and the
    ''' exempt and taxable parts are always zeroed.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("52D").Capturado Then
                    .Item("52D").Total = .Item("52D").Cap1
                End If
                .Item("52D").Exento = 0
                .Item("52D").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Links concepts 53 and 45 in both directions. A captured Cap1 overwrites both 53 and 45;
    ''' otherwise 53 copies the total already computed for 45.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("53").Capturado Then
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

#Region " c53A CUOTA SINDICAL Y EXTRAORDINARIA "
    ''' <summary>
    ''' A captured 53A takes Cap1, and its exempt and taxable parts are always reset to 0.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                 ByVal mPERIODO As CLS_PERIODO, _
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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

#End Region

#Region " c53B CUOTA SINDICAL DEFUNCION "
    ''' <summary>
    ''' Only a captured 53B changes, taking Cap1. Unlike 53A, its Exento and Gravado are left as
    ''' they are.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("53B").Capturado Then
                    .Item("53B").Total = .Item("53B").Cap1
                End If


            End With


        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region " c53C SEGURO DE DEFUNCION "
    ''' <summary>
    ''' A captured 53C takes Cap1; otherwise its total is left unchanged.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("53C").Capturado Then
                    .Item("53C").Total = .Item("53C").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region " c53D VALES DE DESPENSA "

    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                ' Capture takes priority over the derived amount below.
                If .Item("53D").Capturado Then
                    .Item("53D").Total = .Item("53D").Cap1
                ElseIf mTRABAJADOR.ClaveCompania.Trim = "002" And _
                    mPERIODO.IsMesFin And (mTRABAJADOR.TipoFactor.Trim = "SPA" Or mTRABAJADOR.TipoFactor.Trim = "SNA" Or mTRABAJADOR.TipoFactor.Trim = "SMB") Then
                    ' Takes one thousandth of concept 53, so 53 must already be final. For
                    ' example, 53 = 1000 gives 53D = 1.
                    .Item("53D").Total = .Item("53").Total * 0.001
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region " c54 FONDO DE AHORRO "
    ''' <summary>
    ''' Fills savings-fund concepts 54 and 54A together, so both always carry the same amount
    ''' whenever either is set here.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("54").Capturado Then
                    ' When 54 is captured but Cap1 is 0, neither 54 nor 54A is touched.
                    If .Item("54").Cap1 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    ' Without a capture, both take concept 42's total.
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total

                    ' Payroll type 6 overrides the copied amount with 0 for both concepts.
                    If mPERIODO.TipoNomina = 6 Then
                        .Item("54").Total = 0
                        .Item("54A").Total = 0
                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " c54D ANTICIPO DE FONDO DE AHORRO "
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("54D").Capturado Then
                    .Item("54D").Total = .Item("54D").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " c55 PENSION ALIMENTICIA "

    ''' <summary>
    ''' Sets alimony concept 55 from Cap1 when captured; otherwise it calculates it from totals
    ''' computed earlier in the run.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
             ByVal mPERIODO As CLS_PERIODO, _
             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim pTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                Dim pPeriodo As CLS_PERIODO = mPERIODO

                If .Item("55").Capturado Then
                    .Item("55").Total = .Item("55").Cap1
                Else
                    ' The net amount passed for garnishment is the sum of concepts 51, 51B and
                    ' 51C.
                    Dim pNetoParaEmbargos As Double = .Item("51").Total + .Item("51B").Total + .Item("51C").Total

                    pTrabajador.LoadKardexBasico()

                    ' Passes the worker and period keys, the PERC, 51A, 52 and NOGR totals, and
                    ' six fixed zeros to the shared calculation.
                    .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(pTrabajador.ClaveCompania, _
                                                               pTrabajador.Clave, _
                                                               pPeriodo.TipoNomina, _
                                                               pPeriodo.Clave, _
                                                               .Item("PERC").Total, _
                                                               pNetoParaEmbargos, _
                                                               .Item("51A").Total, _
                                                               .Item("52").Total, _
                                                               0, 0, 0, 0, 0, 0, .Item("NOGR").Total)

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " c56 CREDITO INFONAVIT "

    ''' <summary>
    ''' Computes the housing-credit deduction 56 from the credit type, the credit value and the
    ''' number of credit days. The credit days are either proportional to the worker's credit period
    ''' or taken from the period's day concepts.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim pConcepto As CLS_CONCEPTO = Nothing
        Dim pPeriodo As CLS_PERIODO = mPERIODO
        Dim pTrabajador As CLS_TRABAJADORc = mTRABAJADOR

        Dim monto_mes As Double
        Dim pDiasCredito As Double
        Dim TotalDiasMes As Double
        Dim nuevoCredito As Double
        Dim pDescuentoInfonavitVSM As Double
        Dim DescuentoInfonavitSM As Double
        Dim pSm As Double
        Dim PorcentajeDesc As Double = 0

        Try
            ' A month is counted as 30 days for category factor "C" and as the real calendar
            ' length for other factors.
            TotalDiasMes = IIf(pTrabajador.CategoriaFactor.Trim = "C", 30, DateTime.DaysInMonth(pPeriodo.FechaInicial.Year, pPeriodo.FechaInicial.Month))

            Dim CV As Integer = 0
            ' Sets the same extra-day condition as concept 52, except that operacion is not
            ' checked.
            If DateTime.DaysInMonth(pPeriodo.FechaInicial.Year, pPeriodo.FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And pTrabajador.CategoriaFactor = "C" And LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoConfianza Then
                CV = 1
            End If

            pConcepto = mCONCEPTOS("56")
            ' A captured 56 uses the first nonzero of Cap1, Cap2 and Cap3, or 0 when all three are
            ' zero.
            If pConcepto.Capturado Then ' primera validacion

                If pConcepto.Cap1 Then
                    pConcepto.Total = pConcepto.Cap1
                ElseIf pConcepto.Cap2 Then
                    pConcepto.Total = pConcepto.Cap2
                ElseIf pConcepto.Cap3 Then
                    pConcepto.Total = pConcepto.Cap3
                Else
                    pConcepto.Total = 0
                End If

            Else

                ' A worker with Tipo_mov_infonavit equal to 1 gets 56 set to 0.
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                    ' Only credit types 1 to 4 are calculated; any other type leaves the total as
                    ' it was.
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then

                        If mTRABAJADOR.InfonavitProporcional Then
                            ' Proportional credits start from DiasCalculoInfonavit and lose one
                            ' day for each matching absence or incapacity row dated from the
                            ' credit start through the period end.
                            pDiasCredito = mTRABAJADOR.DiasCalculoInfonavit

                            ' The worker key has its quotes doubled so it stays a valid literal in
                            ' the DataTable filter. Dates are formatted as dd/MM/yyyy to match the
                            ' filter's text comparison.
                            Dim str As String = "(cve146='" & pTrabajador.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(pTrabajador.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(pPeriodo.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            Dim fijas() As DataRow = MOD_TABLAS.gdtFALTAS.Select(str)
                            Dim numFaltas As Integer = fijas.Length


                            str = "(CLAVE_TRABAJADOR='" & pTrabajador.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(pTrabajador.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(pPeriodo.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            fijas = MOD_TABLAS.gdtINCAPACIDADES.Select(str)
                            numFaltas += fijas.Length

                            ' For example, 30 credit days with 2 absences and 1 incapacity leave
                            ' 27 days. A result of 0 or less becomes 0, so the deduction is never
                            ' negative.
                            pDiasCredito = pDiasCredito - numFaltas
                            If pDiasCredito <= 0 Then
                                pDiasCredito = 0
                            End If
                        Else
                            ' Non-proportional credits count the period's DNOM, DVAC, DIASC, DPEND
                            ' and SEPD days, plus the extra day when CV is 1.
                            pDiasCredito = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total

                            pDiasCredito = pDiasCredito + CV
                        End If

                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            '--- Cálculo de porcentaje de descuento para Infonavit
                            If pTrabajador.FechaOtorgamiento <= "30/1/1998" Then
                                pDescuentoInfonavitVSM = IIf(mCONCEPTOS("56").AplicaUma = "SI", LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.UMA_Diario, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                                DescuentoInfonavitSM = pTrabajador.SueldoIntegrado / pDescuentoInfonavitVSM
                                ' The band is found by dividing the integrated wage by the UMA or
                                ' the minimum wage. For example, 450 / 100 = 4.5 matches the row
                                ' whose lower limit is below 4.5 and whose upper limit is at least
                                ' 4.5.
                                Dim adrCredito() As DataRow = MOD_TABLAS.gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & DescuentoInfonavitSM & " AND Rango_superior >= " & DescuentoInfonavitSM)
                                ' If no band matches, PorcentajeDesc stays 0 and the deduction
                                ' becomes 0. Credit values of 20, 25 and 30 read the matching
                                ' column; any other value is used as the percentage itself.
                                If adrCredito.Length > 0 Then
                                    If pTrabajador.ValorCredito = 20 Then
                                        PorcentajeDesc = CDbl(adrCredito(0).Item("20%"))
                                    ElseIf pTrabajador.ValorCredito = 25 Then
                                        PorcentajeDesc = CDbl(adrCredito(0).Item("25%"))
                                    ElseIf pTrabajador.ValorCredito = 30 Then
                                        PorcentajeDesc = CDbl(adrCredito(0).Item("30%"))
                                    Else
                                        PorcentajeDesc = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                PorcentajeDesc = mTRABAJADOR.ValorCredito
                            End If

                            ' Applies the percentage to the wage over the credit days. For
                            ' example, 20% of an SDI of 400 over 15 days gives 20 × 6000 / 100 =
                            ' 1200.
                            pConcepto.Total = (PorcentajeDesc * (mTRABAJADOR.SueldoIntegrado * pDiasCredito)) / 100

                            monto_mes = mTRABAJADOR.SueldoIntegrado
                            nuevoCredito = PorcentajeDesc / 100
                        ElseIf mTRABAJADOR.TipoCredito = 2 Then

                            ' Type 2 spreads a fixed monthly amount over the month's days. For
                            ' example, 3000 / 30 × 15 days = 1500.
                            pConcepto.Total = (mTRABAJADOR.ValorCredito / TotalDiasMes) * pDiasCredito
                            monto_mes = (mTRABAJADOR.ValorCredito / 30)
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then

                            If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.FactorSubcidio > 0 Then

                                Dim xfac As Object
                                xfac = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.FactorSubcidio

                                ' Type 3 doubles the monthly amount to cover a bimester and
                                ' divides it by the bimester's days to get a daily rate. For
                                ' example, factor 100 and value 30 over 61 days give 6000 / 61 ×
                                ' 15 ≈ 1475.41.
                                pConcepto.Total = ((xfac * mTRABAJADOR.ValorCredito * 2) / pPeriodo.Dias_Bim) * pDiasCredito
                                monto_mes = CDbl(xfac * mTRABAJADOR.ValorCredito) / 30
                            Else

                                ' Without a positive factor, the multiplier is the UMA or the
                                ' minimum wage, chosen by AplicaUma on concept 56.
                                pSm = IIf(mCONCEPTOS("56").AplicaUma = "SI", LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.UMA_Diario, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)

                                pConcepto.Total = (pSm * mTRABAJADOR.ValorCredito * 2) / pPeriodo.Dias_Bim * (pDiasCredito)
                                monto_mes = (pSm * mTRABAJADOR.ValorCredito) / 30
                            End If
                        End If
                    End If

                Else

                    pConcepto.Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function


#End Region

#Region " c56B REEMBOLSO INFONAVIT "
    ''' <summary>
    ''' A captured 56B takes Cap1; otherwise its total is left unchanged.
    ''' </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("56B").Capturado Then
                    .Item("56B").Total = .Item("56B").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function


#End Region

#Region " c56A AJUSTE INFONAVIT "

    ''' <summary>
    ''' Does not check Capturado. The first nonzero of Cap1, Cap2 and Cap3 becomes the 56A total;
    ''' when all three are zero, the existing total is kept.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("56A").Cap1 Then
                    .Item("56A").Total = .Item("56A").Cap1
                ElseIf .Item("56A").Cap2 Then
                    .Item("56A").Total = .Item("56A").Cap2
                ElseIf .Item("56A").Cap3 Then
                    .Item("56A").Total = .Item("56A").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function
#End Region


End Class
