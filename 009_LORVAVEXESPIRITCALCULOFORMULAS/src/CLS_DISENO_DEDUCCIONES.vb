' Computes payroll deduction concepts for one worker and period by reading and writing entries of
' a shared concept collection keyed by code strings such as "51B", "52" or "56". Each method first
' honours a captured value, copying Cap1 to Total when Capturado is set, and otherwise derives
' Total from other concepts' totals, worker fields, period flags, gPARAMS02 parameters and lookup
' tables (dbPORCIMSS, gdtDESCUENTOsINFONAVIT, gdtFALTAS, gdtINCAPACIDADES). Because every method
' mutates the same collection, one that reads another concept's Total sees whatever an earlier
' call left there, so the caller's order decides the inputs; d_55 reading 51, 51B, 51A and 52 is
' an example. Errors in any method are shown in a message box and swallowed, leaving totals partly
' updated, and no method returns a value.
Imports LORVAVEX.ESPIRIT.MOD_CALCULOS
Imports System.Windows.Forms

Imports MinetraLogic
Imports MinetraLogic.LibraryCATALOGOS

Partial Public Class CLS_DISENO


    ''' <summary>
    ''' Computes concept 51B as the extra tax attributable to concepts 30, 21, 29 and 34A, each
    ''' counted only when that concept's Reglamento is 86. For each part, its amount is prorated to
    ''' 30 days (amount / 365 * 30) and added to a 30-day base of daily salary. Tax is computed on
    ''' that sum, and the tax on the base alone is subtracted. That difference, divided by the
    ''' prorated amount, gives a rate that is applied to the whole amount. The four results are
    ''' summed into 51B.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'NOMINA

        'NOMINA AGUINALDO: AGUINALDO CONCEPTOS 30, 21, 29(PTU), 34A 
        'NOMINA QUINCENA: 30, 21 

        Dim lNEW As CLS_COLLECTION_CONCEPTOS

        Dim lDIARIO As Double
        Dim lAGUINALDO As Double, lSUELDO As Double, lSUELDO2 As Double, lPTU As Double

        ' The tax objects are kept separate so oimpAGUIN's ISPT on the base stays readable while
        ' the others are recomputed; oimpPP is reused for 21, 29 and 34A, each call overwriting
        ' its ISPT before it is read.
        Dim oimpAGUIN As New CLS_IMPUESTOS
        Dim oimpPERC As New CLS_IMPUESTOS
        Dim oimpPP As New CLS_IMPUESTOS

        Dim vNOM30 As Double
        Dim vDIFISPT As Double, vFACT As Double
        Dim vNOM21 As Double
        Dim vPTU As Double, vPPCR As Double

        Dim vAGUI, vPTU1, vPPCR1 As Double

        Dim DIASAGUINALDO As Integer

        Try

            lNEW = mCONCEPTOS

            ' Fixed 30-day window: every part is prorated to 30 days of a 365-day year and stacked
            ' on 30 days of daily salary.
            DIASAGUINALDO = 30

            lDIARIO = mTRABAJADOR.SueldoDiario

            ' Example: a daily salary of 100 gives a base of 3000.
            lAGUINALDO = lDIARIO * DIASAGUINALDO

            ' Tax on the base alone, computed once and subtracted from each part's tax below.
            oimpAGUIN.CalculoReglamento113SinSubsEmp_(lAGUINALDO)

            If lNEW("30").Reglamento = 86 Then

                ' A captured 51B skips the concept-30 calculation and uses the captured amount for
                ' this part; the final total is set from Cap1 again further down.
                If lNEW("51B").Capturado Then
                    vAGUI = lNEW("51B").Cap1
                Else
                    ' Only concept 30 net of its EX30 counterpart is used.
                    vNOM30 = (lNEW("30").Total - lNEW("EX30").Total)

                    lSUELDO = vNOM30 / 365 * DIASAGUINALDO

                    lSUELDO2 = lAGUINALDO + lSUELDO

                    oimpPERC.CalculoReglamento113SinSubsEmp_(lSUELDO2)

                    ' Example: vNOM30 = 36500 gives lSUELDO = 36500 / 365 * 30 = 3000 and lSUELDO2
                    ' = 6000; if ISPT were 600 on 6000 and 300 on 3000, vFACT = 300 / 3000 = 0.1
                    ' and vAGUI = 36500 * 0.1 = 3650.
                    vDIFISPT = oimpPERC.ISPT - oimpAGUIN.ISPT

                    ' Guards the division; a zero net concept 30 yields no tax for this part.
                    If lSUELDO <> 0 Then
                        vFACT = vDIFISPT / lSUELDO
                        vAGUI = vNOM30 * vFACT
                    Else
                        vAGUI = 0
                    End If

                    ' A captured annual adjustment in 890Z or 590Z drops the concept-30 part, but
                    ' only when Capturado is set and Cap1 is non-zero.
                    If lNEW("890Z").Capturado Or lNEW("590Z").Capturado Then
                        If lNEW("890Z").Cap1 <> 0 Or lNEW("590Z").Cap1 <> 0 Then
                            vAGUI = 0
                        End If
                    End If
                End If
            Else
                vAGUI = 0
            End If

            ' Same proration and rate steps for concept 21 net of EX21.
            If lNEW("21").Reglamento = 86 Then
                vNOM21 = (lNEW("21").Total - lNEW("EX21").Total)

                lSUELDO = vNOM21 / 365 * DIASAGUINALDO

                lSUELDO2 = lAGUINALDO + lSUELDO

                oimpPP.CalculoReglamento113SinSubsEmp_(lSUELDO2)

                vDIFISPT = oimpPP.ISPT - oimpAGUIN.ISPT

                If lSUELDO <> 0 Then
                    vFACT = vDIFISPT / lSUELDO
                    vPTU1 = vNOM21 * vFACT
                Else
                    vPTU1 = 0
                End If
            Else
                vPTU1 = 0
            End If

            ' Concept 29 and, below, 34A use their full Total with no exempt amount subtracted.
            If lNEW("29").Reglamento = 86 Then
                vPTU = lNEW("29").Total

                lSUELDO = vPTU / 365 * DIASAGUINALDO

                lSUELDO2 = lAGUINALDO + lSUELDO

                oimpPP.CalculoReglamento113SinSubsEmp_(lSUELDO2)

                vDIFISPT = oimpPP.ISPT - oimpAGUIN.ISPT

                If lSUELDO <> 0 Then
                    vFACT = vDIFISPT / lSUELDO
                    lPTU = vPTU * vFACT
                Else
                    lPTU = 0
                End If
            Else
                lPTU = 0
            End If

            If lNEW("34A").Reglamento = 86 Then
                vPPCR = lNEW("34A").Total

                lSUELDO = vPPCR / 365 * DIASAGUINALDO

                lSUELDO2 = lAGUINALDO + lSUELDO

                oimpPP.CalculoReglamento113SinSubsEmp_(lSUELDO2)

                vDIFISPT = oimpPP.ISPT - oimpAGUIN.ISPT

                If lSUELDO <> 0 Then
                    vFACT = vDIFISPT / lSUELDO
                    vPPCR1 = vPPCR * vFACT
                Else
                    vPPCR1 = 0
                End If
            Else
                vPPCR1 = 0
            End If


            'CAPTURADO
            If lNEW("51B").Capturado Then
                lNEW("51B").Total = lNEW("51B").Cap1
            Else
                'NO CAPTURADO POR DOBLE CALCULO
                lNEW("51B").Total = vAGUI + vPTU1 + lPTU + vPPCR1
                ' A negative calculated sum is clamped to zero; a captured value is not clamped.
                If lNEW("51B").Total < 0 Then lNEW("51B").Total = 0
            End If

            '20121105 NO CALCULAMOS PROVISIONES EN PERIODOS ESPECIALES
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                ' Runs whether or not 51B was captured, zeroing 51A, 51, IMP1 and CRED only when
                ' the period is special but not IsEspecial2.
                lNEW("51A").Total = 0
                lNEW("51").Total = 0
                lNEW("IMP1").Total = 0
                lNEW("CRED").Total = 0
            End If

        Catch ex As Exception

            ' Totals already written before a failure, such as 51B, keep those values.
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Moves a captured annual tax adjustment out of 51D. Negative captures go to 890Z, stored as a
    ''' positive amount, and positive captures go to 590Z; then 51D is cleared. Example: Cap1 = -250
    ''' sets 890Z.Total to 250; Cap1 = 0 writes neither target but still clears 51D. Only the
    ''' target's Total is set, not its Capturado or Cap1, which are the fields d_51x_REGLAMENTO_86_
    ''' checks.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim lCONC As CLS_CONCEPTO
        Dim vISPT As Double
        Try

            lCONC = mCONCEPTOS("51D")

            If lCONC.Capturado Then

                vISPT = lCONC.Cap1

                If lCONC.Cap1 <> 0 Then

                    If lCONC.Cap1 < 0 Then
                        mCONCEPTOS("890Z").Total = vISPT * -1
                    ElseIf lCONC.Cap1 > 0 Then
                        mCONCEPTOS("590Z").Total = vISPT
                    End If

                End If

                mCONCEPTOS("51D").Cap1 = 0
                mCONCEPTOS("51D").Cap2 = 0
                mCONCEPTOS("51D").Cap3 = 0
                mCONCEPTOS("51D").Total = 0
                mCONCEPTOS("51D").Exento = 0

                ' Resetting Capturado means a second call in the same run finds nothing to move.
                mCONCEPTOS("51D").Capturado = False


            End If

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 52 as the sum of five contribution parts over the period's contribution
    ''' days, and stores the two capped parts in 52A. Day counts come from DVIG, DPEND, DVAC and
    ''' SEPD less incapacity days. Rates come from the latest dbPORCIMSS row dated on or before the
    ''' period's final date. The cap unit is UMA or the minimum wage, chosen by the concept's
    ''' AplicaUma flag.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        '<SUBPROGRAMA laPRES003 lNEW.DAT lNEW.CTR 
        '     SUELDO.ACT 50 DATAS.ACT DIAS.ACT laVARS.DAT 
        '    laDATOS.CTE lCANT.DAT CT.DAT
        '** SE ANEXO EL CALCULO DE CUOTA IMSS PATRON CEAV

        Dim lNEW As CLS_COLLECTION_CONCEPTOS
        Dim lCONC As CLS_CONCEPTO
        Dim lCTR As CLS_TRABAJADORc
        Dim lANUAL As CLS_COLLECTION_CONCEPTOS


        Dim lDIAS_BONO_Y_VAC As Integer
        Dim lAGUI As Double
        Dim lINCAP_IMSS As Integer
        Dim lBONO As Double

        Dim lSUELDO_LIMITE As Double

        Dim lSUMA As Double

        Dim lDIAS_PERIODO As Integer
        Dim lDIAS_MES As Integer
        Dim lCUOTAS_ENFERMEDAD As Integer

        Dim lCUOTA_PATRONAL_S_EXC_EYM As Double
        Dim lCUOTA_PDT As Double
        Dim lCUOTA_CRPT As Double

        Dim lOtroDia As Integer

        Dim lFESTIVOS_PERIODO_ANT As Integer
        Dim vOTROS2, vTOTAL2 As Double

        Dim cBDPORCIMSS As DataTable

        Dim lCPT As Double, lPDT As Double, lCRPT As Double, lIVT As Double
        Dim lDATA As DataRow()
        Dim lTRONCO As DataRow
        Dim lCVT As Double, lCVST As Integer, lIVST As Integer
        Try

            lNEW = mCONCEPTOS
            lCTR = mTRABAJADOR
            lANUAL = mANUALES


            Dim vDAUSANU_ As Integer
            Dim vDAUSANU_PARA_CALCULO_ As Integer
            Dim vDAUSANU_PARA_CALCULO As Integer
            Dim vDAUSANU As Integer
            Dim i As Integer

            Dim vFEST As Integer

            Dim UMA As Double

            ' The chosen daily amount is the unit for the three-times threshold and for the lIVST
            ' and lCVST caps.
            UMA = IIf(lNEW("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            lSUELDO_LIMITE = UMA

            ' Days in the month of the period's start date; only a 31-day month can add the extra
            ' day below.
            lDIAS_MES = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            'DIAS CALCULO IMSS ANUAL
            vDAUSANU_PARA_CALCULO_ = lANUAL("DAUS").AcumuladoMensual
            vDAUSANU_PARA_CALCULO_ -= lANUAL("DINCAP").AcumuladoMensual + lANUAL("DIASM").AcumuladoMensual + lANUAL("DIAST").AcumuladoMensual
            If i >= 7 Then
                vDAUSANU_PARA_CALCULO_ -= 7
            Else
                vDAUSANU_PARA_CALCULO_ = 0
            End If


            'DIAS CALCULO IMSS PERIODO

            vDAUSANU = lNEW("DAUS").Total
            ' vDAUSANU is absence days net of incapacity days; subtracting it again below removes
            ' absences from the IV and CV day counts.
            vDAUSANU -= lNEW("DINCAP").Total + lNEW("DIASM").Total + lNEW("DIAST").Total
            vDAUSANU_PARA_CALCULO = vDAUSANU_PARA_CALCULO_ + vDAUSANU
            vDAUSANU_PARA_CALCULO = IIf(vDAUSANU_PARA_CALCULO < 0, 0, vDAUSANU_PARA_CALCULO)

            'DIAS CALCULO IMSS ACUMULADO BIMESTRE

            lDIAS_PERIODO = lNEW("DVIG").Total + lNEW("DPEND").Total + lNEW("DVAC").Total + lNEW("SEPD").Total
            ' vFEST adds one day when every nested condition holds: a 31-day month, a category
            ' starting with Q or M, the month-end period, CategoriaFactor "C", and PagoConfianza
            ' enabled.
            vFEST = 0
            'SOLO SI ES 31 DIAS: ENERO,MARZO,MAYO,JULIO,AGOSTO,OCTUBRE,DICIEMBRE
            If lDIAS_MES = 31 And ((Mid(mPERIODO.Categoria, 1, 1) = "Q") Or (Mid(mPERIODO.Categoria, 1, 1) = "M")) Then
                'SI ES FIN DE MES
                If mPERIODO.IsMesFin Then
                    'SOLO SI ES CONFIANZA: GTE,GTEPT,GRUP,GRUPPT,DIR
                    If lCTR.CategoriaFactor = "C" Then
                        'SOLO SI ESTA PERMITIDO EN PARAMETROS
                        If gPARAMS02.PagoConfianza Then
                            vFEST = 1
                        End If
                    End If
                End If
            End If
            lCONC = mCONCEPTOS("52")

            lDIAS_PERIODO = lDIAS_PERIODO + vFEST
            ' The first three counts exclude incapacity days only; lOtroDia and
            ' lFESTIVOS_PERIODO_ANT also subtract vDAUSANU, which nets to period days minus DAUS.
            ' Example: 15 days, DAUS 2 and DINCAP 1 give 14 for the first three and 15 - 1 - 1 =
            ' 13 for the last two.
            lCUOTAS_ENFERMEDAD = lDIAS_PERIODO - (lNEW("DINCAP").Total + lNEW("DIASM").Total + lNEW("DIAST").Total)
            lINCAP_IMSS = lDIAS_PERIODO - (lNEW("DINCAP").Total + lNEW("DIASM").Total + lNEW("DIAST").Total)
            lDIAS_BONO_Y_VAC = lDIAS_PERIODO - (lNEW("DINCAP").Total + lNEW("DIASM").Total + lNEW("DIAST").Total)
            lOtroDia = lDIAS_PERIODO - vDAUSANU - (lNEW("DINCAP").Total + lNEW("DIASM").Total + lNEW("DIAST").Total)
            lFESTIVOS_PERIODO_ANT = lDIAS_PERIODO - vDAUSANU - (lNEW("DINCAP").Total + lNEW("DIASM").Total + lNEW("DIAST").Total)

            ' Each count is floored at zero so heavy absences cannot produce negative
            ' contributions.
            lCUOTAS_ENFERMEDAD = IIf(lCUOTAS_ENFERMEDAD < 0, 0, lCUOTAS_ENFERMEDAD)
            lINCAP_IMSS = IIf(lINCAP_IMSS < 0, 0, lINCAP_IMSS)
            lDIAS_BONO_Y_VAC = IIf(lDIAS_BONO_Y_VAC < 0, 0, lDIAS_BONO_Y_VAC)
            lOtroDia = IIf(lOtroDia < 0, 0, lOtroDia)
            lFESTIVOS_PERIODO_ANT = IIf(lFESTIVOS_PERIODO_ANT < 0, 0, lFESTIVOS_PERIODO_ANT)

            ' A capture wins and leaves 52A untouched; a daily salary at or below the minimum wage
            ' sets 52 to zero, also without touching 52A.
            If lCONC.Capturado Then
                lCONC.Total = lCONC.Cap1

            ElseIf lCTR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                lNEW("52").Total = 0
            Else

                lAGUI = (lNEW("DVAC").Total * lNEW("21").Total + lNEW("30").Total) / 365
                lBONO = (lNEW("10").Total + lNEW("19").Total + lNEW("18").Total + lNEW("17").Total + lNEW("45").Total) / lDIAS_PERIODO

                lSUMA = lCTR.SueldoIntegrado

                cBDPORCIMSS = dbPORCIMSS

                ' The rate row is the latest dated up to the period's final date. If no row
                ' matches, every rate stays 0 and the calculated parts are 0.
                lDATA = cBDPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")

                If lDATA.Length > 0 Then

                    lTRONCO = lDATA(0)

                    ' Null rate columns read as 0; lCVST and lIVST are Integer, so values from
                    ' those columns are held as whole cap multiples.
                    lCPT = IIf(IsDBNull(lTRONCO("cpt")) = False, lTRONCO("cpt"), 0)
                    lPDT = IIf(IsDBNull(lTRONCO("pdt")) = False, lTRONCO("pdt"), 0)
                    lCRPT = IIf(IsDBNull(lTRONCO("crpt")) = False, lTRONCO("crpt"), 0)
                    lIVT = IIf(IsDBNull(lTRONCO("ivt")) = False, lTRONCO("ivt"), 0)

                    lCVT = IIf(IsDBNull(lTRONCO("cvt")) = False, lTRONCO("cvt"), 0)
                    lCVST = IIf(IsDBNull(lTRONCO("cvst")) = False, lTRONCO("cvst"), 0)
                    lIVST = IIf(IsDBNull(lTRONCO("ivst")) = False, lTRONCO("ivst"), 0)

                End If


                ' Only the integrated salary above three times the unit pays this part, floored at
                ' zero. Example: SueldoIntegrado 500, unit 100, cpt 1.1 and 14 days give (500 -
                ' 300) * 0.011 * 14 = 30.8.
                lCUOTA_PATRONAL_S_EXC_EYM = (lSUMA - lSUELDO_LIMITE * 3) * (lCPT / 100) * lCUOTAS_ENFERMEDAD

                If lCUOTA_PATRONAL_S_EXC_EYM < 0 Then
                    lCUOTA_PATRONAL_S_EXC_EYM = 0
                End If

                ' These two parts apply to the full integrated salary with no cap.
                lCUOTA_PDT = lSUMA * (lPDT / 100) * lINCAP_IMSS
                lCUOTA_CRPT = lSUMA * (lCRPT / 100) * lDIAS_BONO_Y_VAC

                ' The base is capped at lIVST times the unit. With lIVST 25 and unit 100, any
                ' salary of 2500 or more is charged on 2500.
                If (lCTR.SueldoIntegrado >= (lIVST * lSUELDO_LIMITE)) Then
                    vOTROS2 = (lSUELDO_LIMITE * lIVST * (lIVT / 100) * lOtroDia)
                Else
                    vOTROS2 = (lCTR.SueldoIntegrado * (lIVT / 100) * lOtroDia)
                End If

                If (lCTR.SueldoIntegrado >= (lCVST * lSUELDO_LIMITE)) Then
                    vTOTAL2 = (lSUELDO_LIMITE * lCVST * (lCVT / 100) * lFESTIVOS_PERIODO_ANT)
                Else
                    vTOTAL2 = (lCTR.SueldoIntegrado * (lCVT / 100) * lFESTIVOS_PERIODO_ANT)
                End If

                ' 52 holds all five parts, while 52A repeats only the two capped parts.
                lNEW("52").Total = (lCUOTA_PATRONAL_S_EXC_EYM + lCUOTA_PDT + lCUOTA_CRPT + vOTROS2 + vTOTAL2)
                lNEW("52A").Total = vOTROS2 + vTOTAL2
            End If

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies a captured 53A amount; otherwise the existing Total is kept. Exento and Gravado are
    ''' zeroed on every call, captured or not.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim lNEW As CLS_COLLECTION_CONCEPTOS
        Try
            lNEW = mCONCEPTOS
            If lNEW("53A").Capturado Then
                lNEW("53A").Total = lNEW("53A").Cap1
            End If
            lNEW("53A").Exento = 0
            lNEW("53A").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 54 and 54A to the same amount: the captured 54 value, or else concept 42's Total.
    ''' Balances are copied only in the calculated branch, and only when mSALDOS returns an entry
    ''' for that code.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim lNEW As CLS_COLLECTION_CONCEPTOS
        Try
            lNEW = mCONCEPTOS
            If lNEW("54").Capturado Then
                lNEW("54").Total = lNEW("54").Cap1
                lNEW("54A").Total = lNEW("54").Cap1
            Else
                lNEW("54").Total = lNEW("42").Total
                lNEW("54A").Total = lNEW("42").Total
                If mSALDOS("54") IsNot Nothing Then
                    lNEW("54").Saldo = mSALDOS("54").Saldo
                End If
                If mSALDOS("54A") IsNot Nothing Then
                    lNEW("54A").Saldo = mSALDOS("54A").Saldo
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes 55 through CLS_CONCEPTO.CalculaPensionAlimenticia. It passes PERC, a base of 51 +
    ''' 51B + 51C, 51A, 52 and NOGR, with six zero arguments in between. Those concepts must already
    ''' hold this run's values. A captured 55 bypasses the calculation.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim lTRABAJADOR As CLS_TRABAJADORc, lNEW As CLS_COLLECTION_CONCEPTOS, lPERIODO As CLS_PERIODO

        Dim lBASE As Double



        Try


            lTRABAJADOR = mTRABAJADOR
            lNEW = mCONCEPTOS
            lPERIODO = mPERIODO

            If lNEW("55").Capturado Then
                lNEW("55").Total = lNEW("55").Cap1
            Else
                lBASE = lNEW("51").Total + lNEW("51B").Total + lNEW("51C").Total

                ' Runs before the shared calculation, which is given only the worker's company and
                ' worker keys, not the worker object.
                lTRABAJADOR.LoadKardexBasico()

                lNEW("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(lTRABAJADOR.ClaveCompania, lTRABAJADOR.Clave, lPERIODO.TipoNomina, lPERIODO.Clave, _
                                                                          lNEW("PERC").Total, lBASE, lNEW("51A").Total, lNEW("52").Total, 0, 0, 0, 0, 0, 0, lNEW("NOGR").Total)

            End If
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes deduction 56 from the worker's credit type 1 to 4 and a day count. When
    ''' Tipo_mov_infonavit is 1 the total is set to 0. For uncaptured credit types outside 1 to 4
    ''' the existing Total is left as it was.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim lNEW As CLS_CONCEPTO
        Dim lPERI As CLS_PERIODO
        Dim lCTR As CLS_TRABAJADORc
        Dim lDIAS As Double
        Dim lDIAS_MES As Integer

        Dim lMULT As Double = 0

        Dim lDATA As DataRow()

        Dim lTRONCO As DataRow
        Dim lSALARIOS_MIN_VECES As Double
        Dim lVECES_SALARIO As Double

        Dim lFALTAS As DataRow()
        Dim lINCAPACIDADES As DataRow()
        Dim vNumeroFaltas As Integer
        Dim lConsulta As String

        Dim vDias_Ext_Del_Mes As Integer
        Dim vDiasSemana As Integer

        Dim vTotal As Double

        Try
            lPERI = mPERIODO
            lCTR = mTRABAJADOR

            lDIAS_MES = DateTime.DaysInMonth(lPERI.FechaInicial.Year, lPERI.FechaInicial.Month)

            vDias_Ext_Del_Mes = 0

            ' Same extra-day rule as d_52_Imss; it affects only the non-proportional day count.
            If lDIAS_MES = 31 And ((Mid(lPERI.Categoria, 1, 1) = "Q") Or (Mid(lPERI.Categoria, 1, 1) = "M")) Then
                'SI ES FIN DE MES
                If lPERI.IsMesFin Then
                    'SOLO SI ES CONFIANZA: GTE,GTEPT,GRUP,GRUPPT,DIR
                    If lCTR.CategoriaFactor = "C" Then
                        'SOLO SI ESTA PERMITIDO EN PARAMETROS
                        If gPARAMS02.PagoConfianza Then
                            vDias_Ext_Del_Mes = 1
                        End If
                    End If
                End If
            End If

            ' Used by type 2, which divides ValorCredito by SecuenciasMes and by this count, then
            ' multiplies by the days. Example: 3000 / 2 / 15 * 15 = 1500. The count is 7 for
            ' categories starting with S and the period's Dias for Q or M.
            If Mid(lPERI.Categoria, 1, 1) = "S" Then
                vDiasSemana = 7
            ElseIf Mid(lPERI.Categoria, 1, 1) = "Q" Or Mid(lPERI.Categoria, 1, 1) = "M" Then
                vDiasSemana = lPERI.Dias
            End If

            lNEW = mCONCEPTOS("56")

            If lNEW.Capturado Then
                lNEW.Total = lNEW.Cap1
            ElseIf mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then


                    ' Proportional mode starts from DiasCalculoInfonavit. It subtracts one day per
                    ' absence row (types F, O, P, R, S) and per incapacity row (types I, M, T)
                    ' from the credit start date through the period's final date, then floors the
                    ' result at 0.
                    If mTRABAJADOR.InfonavitProporcional Then
                        lDIAS = mTRABAJADOR.DiasCalculoInfonavit
                        'FALTAS

                        lConsulta = "(cve146='" & lCTR.Clave.Trim & "') and (fha194>='" & Format(lCTR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(lPERI.FechaFinal, "dd/MM/yyyy") & "')" & _
                                    " and (tipo IN ('F','O','P','R','S'))"

                        lFALTAS = gdtFALTAS.Select(lConsulta)
                        vNumeroFaltas = lFALTAS.Length
                        'INCAPACIDADES
                        lConsulta = "(CLAVE_TRABAJADOR='" & lCTR.Clave.Trim & "') and (FECHA>='" & Format(lCTR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(lPERI.FechaFinal, "dd/MM/yyyy") & "')" & _
                                    " and (tipo in ('I','M','T'))"

                        lINCAPACIDADES = gdtINCAPACIDADES.Select(lConsulta)

                        vNumeroFaltas = vNumeroFaltas + lINCAPACIDADES.Length

                        lDIAS = lDIAS - vNumeroFaltas
                        If lDIAS <= 0 Then
                            lDIAS = 0
                        End If
                    Else
                        ' Otherwise days are DNOM + DVAC + DIASC + DPEND + SEPD plus the extra
                        ' month-end day.
                        lDIAS = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                        lDIAS = lDIAS + vDias_Ext_Del_Mes

                    End If


                    ' Types 1 and 4 take a percentage of integrated salary per day. For grants up
                    ' to the cutoff, the percentage comes from the gdtDESCUENTOsINFONAVIT row
                    ' whose range holds the salary multiple, with the lower bound exclusive and
                    ' the upper inclusive. That row's 20%, 25% or 30% column is used when
                    ' ValorCredito matches; otherwise ValorCredito itself is used. Later grants
                    ' use ValorCredito directly.
                    If (mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4) Then
                        'CREDITO AL SALARIO

                        If mTRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998") Then
                            lSALARIOS_MIN_VECES = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            lVECES_SALARIO = mTRABAJADOR.SueldoIntegrado / lSALARIOS_MIN_VECES

                            lDATA = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & lVECES_SALARIO & " AND Rango_superior >= " & lVECES_SALARIO)

                            ' With no matching row lMULT stays 0, so the deduction is 0.
                            If lDATA.Length > 0 Then
                                lTRONCO = lDATA(0)

                                If mTRABAJADOR.ValorCredito = 20 Then
                                    lMULT = lTRONCO("20%")
                                ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                    lMULT = lTRONCO("25%")
                                ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                    lMULT = lTRONCO("30%")
                                Else
                                    lMULT = mTRABAJADOR.ValorCredito
                                End If

                            End If
                        Else
                            lMULT = mTRABAJADOR.ValorCredito
                        End If
                        ' Example: lMULT 20, SueldoIntegrado 500 and 14 days give 20 * 500 * 14 /
                        ' 100 = 1400.
                        lNEW.Total = lMULT * (mTRABAJADOR.SueldoIntegrado * lDIAS) / 100

                    ElseIf mTRABAJADOR.TipoCredito = 2 Then
                        'CREDITO A LA TASA
                        lNEW.Total = (mTRABAJADOR.ValorCredito / (lPERI.SecuenciasMes) / vDiasSemana) * lDIAS


                    ElseIf mTRABAJADOR.TipoCredito = 3 Then
                        'CREDITO A LA CUOTA FIJA (SMDF)

                        If gPARAMS02.FactorSubcidio > 0 Then

                            ' Type 3 spreads twice ValorCredito, scaled by FactorSubcidio, over
                            ' the bimester's days. Example: factor 100, value 10, Dias_Bim 61 and
                            ' 15 days give 100 * 10 * 2 / 61 * 15 ≈ 491.80.
                            vTotal = gPARAMS02.FactorSubcidio * mTRABAJADOR.ValorCredito * 2 / lPERI.Dias_Bim * lDIAS
                            lNEW.Total = vTotal

                        Else
                            vTotal = gPARAMS02.FactorSubcidio * mTRABAJADOR.ValorCredito * 2 / lPERI.Dias_Bim * lDIAS
                            lNEW.Total = vTotal

                        End If

                    End If
                End If
            Else
                ' Reached only when Tipo_mov_infonavit is 1.
                lNEW.Total = 0

            End If


        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Copies a captured 56A amount; without a capture the Total is left as found.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lNEW As CLS_COLLECTION_CONCEPTOS
        Try
            lNEW = mCONCEPTOS
            If lNEW("56A").Capturado Then
                lNEW("56A").Total = lNEW("56A").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies a captured 57A amount; without a capture the Total is left as found.
    ''' </summary>
    Public Function d_57A_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim lNEW As CLS_COLLECTION_CONCEPTOS
        Try
            lNEW = mCONCEPTOS
            If lNEW("57A").Capturado Then
                lNEW("57A").Total = lNEW("57A").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_57A_FONACOT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uncaptured dues are (DVIG + SEPD - DAUS) days times daily salary times
    ''' CuotaSindicalPorcentaje, which is used as stored with no division by 100. Example: 15 + 0 -
    ''' 1 = 14 days at 200 with a factor of 0.01 gives 28.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim lNEW As CLS_COLLECTION_CONCEPTOS, lCTR As CLS_TRABAJADORc
        Try
            lNEW = mCONCEPTOS
            lCTR = mTRABAJADOR
            If lNEW("58").Capturado Then
                lNEW("58").Total = lNEW("58").Cap1
            Else
                lNEW("58").Total = ((lNEW("DVIG").Total + lNEW("SEPD").Total - lNEW("DAUS").Total) * lCTR.SueldoDiario * gPARAMS02.CuotaSindicalPorcentaje)
            End If
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Clears 59 first so only a current capture produces an amount. A non-zero Cap1 is taken as
    ''' the amount; otherwise Cap2 is multiplied by gPARAMS02.Alimentos, so 10 * 12.5 = 125.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lNEW As CLS_COLLECTION_CONCEPTOS
        Try

            lNEW = mCONCEPTOS

            lNEW("59").Total = 0

            If lNEW("59").Capturado Then

                If lNEW("59").Cap1 <> 0 Then
                    lNEW("59").Total = lNEW("59").Cap1
                ElseIf lNEW("59").Cap2 <> 0 Then
                    lNEW("59").Total = lNEW("59").Cap2 * gPARAMS02.Alimentos
                Else
                    lNEW("59").Total = 0
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Clears 60A, then uses a captured Cap1. Otherwise it uses the sindicato amount for
    ''' CategoriaFactor "S" and the confianza amount for any other factor.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lNEW As CLS_COLLECTION_CONCEPTOS
        Dim lCTR As CLS_TRABAJADORc
        Try
            lNEW = mCONCEPTOS
            lCTR = mTRABAJADOR

            lNEW("60A").Total = 0

            If lNEW("60A").Capturado Then
                lNEW("60A").Total = lNEW("60A").Cap1
            ElseIf lCTR.CategoriaFactor = "S" Then
                'SEGURO SINDICATO
                lNEW("60A").Total = gPARAMS02.SeguroVidaSindicato
            Else
                'SEGURO CONFIANZA
                lNEW("60A").Total = gPARAMS02.SeguroVidaConfianza
            End If
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function


End Class
