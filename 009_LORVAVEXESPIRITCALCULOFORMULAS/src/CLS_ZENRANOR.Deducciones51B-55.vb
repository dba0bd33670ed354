' Computes the totals of payroll deduction concepts 51B through 55 for one worker and period. It
' reads and overwrites entries of a concept collection keyed by string codes such as "30", "51B"
' or "DVIG". Most routines follow one pattern: when a concept is marked Capturado, a captured
' Cap1, Cap2 or Cap3 value sets its total. Otherwise the total is derived from other concepts, day
' counts, the tax tables in CLS_IMPUESTOS or the rate table dbPORCIMSS. Routines read totals left
' by earlier ones, so call order matters: 55 passes the 51, 51A and 52 totals to the pension
' calculation, and 53 reads 45. Every routine returns Nothing and handles any exception by showing
' a message box, so a failure leaves totals partly written and the caller carries on.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_LAYOUTS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Windows.Forms

Partial Public Class CLS_ZENRANOR
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets 51B to the extra tax caused by concepts 30, 21 and 25 when each is flagged Reglamento
    ''' 86, spreading each over a 30-day month. For each concept, the monthly share is amount / 365
    ''' * 30. The tax on the 30-day salary plus that share, minus the tax on the salary alone, gives
    ''' a marginal rate, and that rate times the whole amount is the deduction. Example: a taxable
    ''' 3650 gives a share of 300; if tax rises by 30 the rate is 0.1 and the part is 365.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim D51B1, D51C1, D51C2, tISPT, tMesISPT, tISPTR, tISPTPR, tMesConcepto, tConceptoR, tConceptoPR, tDifISPT, tFactorISPT As Double
        Dim tDias As Integer
        Dim mISPT As New CLS_IMPUESTOS
        Dim mISPTR As New CLS_IMPUESTOS
        Dim mISPTPR As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS
            ' Uses a fixed 30-day month whatever the calendar says; the tax on daily salary * 30
            ' is the reference that every increment below is measured against.
            tDias = 30
            tISPT = mTRABAJADOR.SueldoDiario * tDias
            mISPT.CalculoReglamento113SinSubsEmp_(tISPT)

            If .Item("30").Reglamento = 86 Then
                ' A captured 51B takes Cap1 as the concept-30 part, but 21 and 25 are still
                ' computed and added at the end, so the final total is Cap1 plus those parts.
                If .Item("51B").Capturado Then
                    D51B1 = .Item("51B").Cap1
                Else
                    ' A captured 51D feeds 51B only when its Cap3 is 1; any other Cap3 leaves the
                    ' concept-30 part at 0 and skips the calculation. This pairs with
                    ' d_51D_AjusteAnualIspt, which sets 51D itself to 0.01 whenever Cap3 is
                    ' nonzero.
                    If .Item("51D").Capturado Then
                        If .Item("51D").Cap3 = 1 Then D51B1 = .Item("51D").Cap1
                    Else
                        ' Only the taxable part counts: the exempt amount held in EX30 is removed
                        ' before spreading.
                        tMesISPT = (.Item("30").Total - .Item("EX30").Total)
                        tISPTR = (tMesISPT / 365) * tDias
                        tISPTPR = tISPT + tISPTR
                        mISPTR.CalculoReglamento113SinSubsEmp_(tISPTPR)
                        tDifISPT = mISPTR.ISPT - mISPT.ISPT
                        ' Guards the division when the taxable part is zero, for example when EX30
                        ' equals 30; a negative part still goes through the formula.
                        If tISPTR <> 0 Then
                            tFactorISPT = (tDifISPT / tISPTR)
                            D51B1 = tMesISPT * tFactorISPT
                        Else
                            D51B1 = 0
                        End If
                    End If
                End If
            Else
                D51B1 = 0
            End If


            ' Applies the same marginal-rate method to concept 21, net of its exempt part EX21.
            ' mISPTPR is recalculated here and again for 25, so reusing the object carries nothing
            ' over.
            If .Item("21").Reglamento = 86 Then
                tMesConcepto = (.Item("21").Total - .Item("EX21").Total)
                tConceptoR = (tMesConcepto / 365) * tDias
                tConceptoPR = tISPT + tConceptoR
                mISPTPR.CalculoReglamento113SinSubsEmp_(tConceptoPR)
                tDifISPT = (mISPTPR.ISPT) - mISPT.ISPT
                If tConceptoR <> 0 Then
                    tFactorISPT = (tDifISPT / tConceptoR)
                    D51C1 = tMesConcepto * tFactorISPT
                Else
                    D51C1 = 0
                End If
            Else
                D51C1 = 0
            End If

            'Obtener el acumulado real gravadoISPT de los Dias  de Vacaciones (D25)
            If .Item("25").Reglamento = 86 Then
                ' Concept 25 uses its whole total, with no exempt part removed.
                tMesConcepto = (.Item("25").Total)
                tConceptoR = (tMesConcepto / 365) * tDias
                tConceptoPR = tISPT + tConceptoR
                mISPTPR.CalculoReglamento113SinSubsEmp_(tConceptoPR)
                tDifISPT = mISPTPR.ISPT - mISPT.ISPT
                If tConceptoR <> 0 Then
                    tFactorISPT = (tDifISPT / tConceptoR)
                    D51C2 = tMesConcepto * tFactorISPT

                Else

                    D51C2 = 0
                End If
            Else

                D51C2 = 0
            End If
            ' Overwrites any earlier 51B total, including one set by d_51B_AJUSTE_ISPT_ if that
            ' ran first.
            .Item("51B").Total = (D51B1 + D51C1 + D51C2)
            '------------------------------------
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                ' In a period that is IsEspecial but not IsEspecial2, concepts 51, 51A, IMP1 and
                ' CRED are zeroed after 51B is set, while 51B keeps the amount computed above.
                .Item("51A").Total = 0
                .Item("51").Total = 0
                .Item("IMP1").Total = 0
                .Item("CRED").Total = 0
            End If
            '------------------------------------
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_ZENRANOR.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51C. A captured value takes the first nonzero of Cap1, Cap2 and Cap3, or 0 if all are
    ''' zero. Otherwise PGR3 is taxed at the effective rate of the monthly salary. Example: a daily
    ''' salary of 300 in a 31-day month gives 9300; a tax of 930 on that is 10%, so a PGR3 of 5000
    ''' yields 500.
    ''' </summary>
    Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim tDias As Integer
        Dim tSueldoR As Double
        Dim tPorcentajeISPT As Double = 0.0
        Dim mISPT As New CLS_IMPUESTOS
        Dim tISPTREGLAMENTO79 As Double
        Try
            With mCONCEPTOS.Item("51C")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Unlike the Reglamento 86 routine, takes the month length from the calendar
                    ' month of the period start date, which is 28 to 31 days.
                    tDias = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    tSueldoR = mTRABAJADOR.SueldoDiario * tDias
                    mISPT.CalculoReglamento113_(tSueldoR)
                    ' The effective rate is the tax divided by the monthly base. It uses
                    ' CalculoReglamento113_ rather than the SinSubsEmp variant used for 51B.
                    tPorcentajeISPT = CDbl(mISPT.ISPT / tSueldoR)
                    tISPTREGLAMENTO79 = (CDbl(mCONCEPTOS.Item("PGR3").Total * tPorcentajeISPT))
                    'Aqui el Reglamento 79 que calcule el ISPT
                    .Total = tISPTREGLAMENTO79
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 51D with Cap3 = 0 takes Cap1 as its total. Any other Cap3 sets the token 0.01,
    ''' and when Cap3 is 1, d_51x_REGLAMENTO_86_ carries the Cap1 amount into 51B instead. An
    ''' uncaptured 51D is left untouched.
    ''' </summary>
    Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("51D")
                If .Capturado Then
                    If .Cap3 = 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0.01
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the first nonzero of Cap1, Cap2 and Cap3 into 51B without checking Capturado; when
    ''' all three are zero the existing total is kept, not cleared.
    ''' </summary>
    Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    ''' <summary>
    ''' Sets 51C from a captured Cap1, or else from the worker's 51C balances. Each balance is
    ''' charged its Descuento when that still leaves something owing, and otherwise its remaining
    ''' Saldo. Example: Saldo 1000 with Descuento 300 adds 300 to Total and 700 to Saldo; Saldo 200
    ''' with Descuento 300 adds 200 to Total and nothing to Saldo.
    ''' </summary>
    Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            If mCONCEPTOS.Item("51C").Capturado Then
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If
            Else
                ' Amounts are added to whatever 51C.Total and Saldo hold on entry, since nothing
                ' resets them first. Without a balance collection both stay as they are.
                If mSALDOS IsNot Nothing Then
                    Dim tSALDO As CLS_SALDOS
                    Dim tSALDOANT As Double
                    For Each tSALDO In mSALDOS
                        If tSALDO.ClaveConcepto = "51C" Then
                            ' A balance exactly equal to its Descuento gives 0 here, so the Saldo
                            ' branch is taken and the full balance is charged.
                            tSALDOANT = tSALDO.Saldo - tSALDO.Descuento
                            ' Total and Saldo both accumulate across all 51C balances.
                            mCONCEPTOS.Item("51C").Total += IIf(tSALDOANT > 0, tSALDO.Descuento, tSALDO.Saldo)
                            mCONCEPTOS.Item("51C").Saldo += IIf(tSALDOANT > 0, tSALDOANT, 0)
                        End If
                    Next
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same first-nonzero rule as 51B to concept 51E, again with no Capturado check,
    ''' keeping the total when all captures are zero.
    ''' </summary>
    Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Computes concept 52 from SueldoIntegrado, rates from the newest dbPORCIMSS row dated on or
    ''' before the period start, and day counts built from the period's day concepts. The total is
    ''' the sum of five parts. The first charges the salary above three minimum wages at rate cpt.
    ''' Two more charge the full salary at rates pdt and crpt. The last two use rates ivt and cvt on
    ''' a salary capped at ivst and cvst minimum wages.
    ''' </summary>
    Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Every threshold and cap below uses this single minimum wage from
                ' gPARAMS02.SalarioMinimoDf.
                Dim tSALARIO_MINIMO As Double = gPARAMS02.SalarioMinimoDf
                Dim tSALARIO_MINIMO_ZONA As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                Dim tDIAS_MES As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim tRowsCuotas As DataRow()
                Dim tRowSeleccion As DataRow
                '===================================================================================================================================================
                'DETERMINACION
                '52	CUOTA IMSS
                'No deducir cuotas de IMSS si el salario integrado es < a 1.0452 salarios minimos
                '======================================================================================================================================================
                Dim tCPT As Double 'Cuota imss patronal mensual CPT
                Dim tPDT As Double 'Prestaciones en dinero mensual PDT
                Dim tCRPT As Double 'Cuota mensual Riensgruabajo patronal CRPT
                Dim tIVT As Double 'Invalidez y vida mensual IVT
                Dim tCVT As Double 'Cesantia y Vejez mensual CVT
                Dim tCVST As Integer 'Cesantia y Vejez mensual SAR CSVT
                Dim tIVST As Integer 'Invalidez y vida mensual SAR IVST

                Dim tPensionadoIMSSD52 As Double
                Dim tFactorIMSSD52 As Double
                Dim tDiasIncapacidadesD52 As Integer
                Dim tCUOTA_CYV As Double
                Dim tCUOTA_IYV As Double
                Dim tCUOTA_CEAP As Double

                Dim tDIAS_IMSS_V2 As Integer
                Dim tDIAS_IMSS_V3 As Integer
                Dim tDiasSeptimo As Integer

                ' Month-to-date absences are reduced by incapacity-type days (DINCAP, DIASM,
                ' DIAST), and the first seven of them are then dropped: 5 gives 0 and 9 gives 2.
                Dim tDiasAusMes As Integer = mANUALES.Item("DAUS").AcumuladoMensual
                tDiasAusMes = tDiasAusMes - (mANUALES.Item("DINCAP").AcumuladoMensual + mANUALES.Item("DIASM").AcumuladoMensual + mANUALES.Item("DIAST").AcumuladoMensual)
                tDiasSeptimo = tDiasAusMes
                If tDiasSeptimo >= 7 Then
                    tDiasAusMes -= 7
                Else
                    tDiasAusMes = 0
                End If
                ' Period absences get the same incapacity-type deduction; only this period figure
                ' enters the quota day bases below.
                Dim tDiasAusPeriodo As Integer = .Item("DAUS").Total
                tDiasAusPeriodo = tDiasAusPeriodo - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                Dim tDiasAusTotal As Integer = tDiasAusMes + tDiasAusPeriodo
                tDiasAusTotal = IIf(tDiasAusTotal < 0, 0, tDiasAusTotal)

                ' Paid days of the period; every quota day base starts from this sum.
                Dim tDIAS_IMSS_V1 As Integer = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DIASC").Total + .Item("SEPD").Total + .Item("DPXP").Total 'Dias Laborados.
                Dim tDiasQuincenales As Integer = 0

                ' Pays one extra day only when all of these hold: the month has 31 days, the
                ' period category starts with "Q", the period closes the month, the worker type
                ' starts with "C" and PagoConfianza is on.
                If tDIAS_MES = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                    tDiasQuincenales = 1
                End If

                Dim tD52 As CLS_CONCEPTO = mCONCEPTOS.Item("52")
                ' Day bases for the three full-salary parts are paid days plus net period absences
                ' minus incapacity-type days. Example: 15 paid days, DAUS 2 and 1 incapacity day
                ' give net absences of 1, so 15 + 1 - 1 = 15.
                Dim tDIASP_CYV As Integer = (tDIAS_IMSS_V1 + tDiasAusPeriodo - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total))
                Dim tDIASP_IYV As Integer = (tDIAS_IMSS_V1 + tDiasAusPeriodo - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total))
                Dim tDIASP_CEAP As Integer = (tDIAS_IMSS_V1 + tDiasAusPeriodo - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total))
                ' Day bases for the two capped parts are paid days minus incapacity-type days,
                ' without absences.
                Dim tDIAS_IMSS_V4 As Integer = (tDIAS_IMSS_V1 - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total))
                Dim tDIAS_IMSS_V5 As Integer = (tDIAS_IMSS_V1 - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total))

                If tD52.Capturado Then
                    If tD52.Cap1 <> 0 Then
                        tD52.Total = tD52.Cap1
                        ' Only a Cap1 capture is also added to DNOM; a Cap2 or Cap3 capture sets
                        ' the total alone.
                        .Item("DNOM").Total += tD52.Cap1
                    ElseIf tD52.Cap2 <> 0 Then
                        tD52.Total = tD52.Cap2
                    ElseIf tD52.Cap3 <> 0 Then
                        tD52.Total = tD52.Cap3
                    Else
                        tD52.Total = 0
                    End If
                Else
                    ' This early exit also skips the 52A reset and the 52D offset further down.
                    If mTRABAJADOR.SueldoIntegrado < (1.0452 * tSALARIO_MINIMO) Then
                        mCONCEPTOS.Item("52").Total = 0
                        Exit Function
                    End If

                    Dim tPDVAC As Double = ((.Item("DVAC").Total * .Item("21").Total) + .Item("30").Total) / 365
                    Dim tVAC_RIE As Double = (.Item("10").Total + .Item("19").Total + .Item("18").Total + .Item("17").Total + .Item("45").Total) / (tDIAS_IMSS_V1)
                    Dim tSDI As Double

                    tSDI = mTRABAJADOR.SueldoIntegrado

                    ' The rate row is chosen by the period start date, not the current clock. With
                    ' no row, every rate stays 0 and 52 comes out 0.
                    tRowsCuotas = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaInicial & "'", "FECHA DESC")
                    If tRowsCuotas.Length > 0 Then
                        tRowSeleccion = tRowsCuotas(0)
                        tCPT = IIf(Not IsDBNull(tRowSeleccion.Item("cpt")), tRowSeleccion.Item("cpt"), 0)
                        tPDT = IIf(Not IsDBNull(tRowSeleccion.Item("pdt")), tRowSeleccion.Item("pdt"), 0)
                        tCRPT = IIf(Not IsDBNull(tRowSeleccion.Item("crpt")), tRowSeleccion.Item("crpt"), 0)
                        tIVT = IIf(Not IsDBNull(tRowSeleccion.Item("ivt")), tRowSeleccion.Item("ivt"), 0)
                        tCVT = IIf(Not IsDBNull(tRowSeleccion.Item("cvt")), tRowSeleccion.Item("cvt"), 0)
                        ' cvst and ivst are read into Integer variables, so the wage-multiple caps
                        ' are whole numbers.
                        tCVST = IIf(Not IsDBNull(tRowSeleccion.Item("cvst")), tRowSeleccion.Item("cvst"), 0)
                        tIVST = IIf(Not IsDBNull(tRowSeleccion.Item("ivst")), tRowSeleccion.Item("ivst"), 0)
                    End If
                    'Determinar El factor o los Dias a pagar de la cuota imss
                    tDIAS_IMSS_V2 = (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DIASC").Total + .Item("SEPD").Total + tDiasQuincenales + .Item("DPXP").Total)
                    tDiasIncapacidadesD52 = (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                    ' In a QUINCENAL period with 15 or more incapacity-type days, the extra 31st
                    ' day is withdrawn again.
                    If mPERIODO.Categoria = "QUINCENAL" And tDiasIncapacidadesD52 >= 15 Then
                        tDIAS_IMSS_V2 -= tDiasQuincenales
                        tDiasQuincenales = 0
                    End If
                    ' If the extra day is still granted, it is added to all five quota day bases.
                    tDIASP_CYV += tDiasQuincenales
                    tDIASP_IYV += tDiasQuincenales
                    tDIASP_CEAP += tDiasQuincenales
                    tDIAS_IMSS_V4 += tDiasQuincenales
                    tDIAS_IMSS_V5 += tDiasQuincenales

                    tDIAS_IMSS_V3 = (.Item("DAUS").Total - tDiasIncapacidadesD52)
                    tDIAS_IMSS_V2 = IIf(tDIAS_IMSS_V2 <= 0, 0, tDIAS_IMSS_V2)
                    tDiasIncapacidadesD52 = IIf(tDiasIncapacidadesD52 <= 0, 0, tDiasIncapacidadesD52)
                    tDIAS_IMSS_V3 = IIf(tDIAS_IMSS_V3 <= 0, 0, tDIAS_IMSS_V3)

                    If tDIAS_IMSS_V2 < (tDiasIncapacidadesD52 + tDIAS_IMSS_V3) Then tDiasIncapacidadesD52 = 0


                    ' Only salary above three minimum wages is charged at cpt, and a lower salary
                    ' gives 0 rather than a negative part. Example: with a minimum wage of 200, an
                    ' SDI of 800 is charged 200 * cpt/100 per day.
                    tCUOTA_CYV = ((tSDI - (tSALARIO_MINIMO * 3)) * (tCPT / 100)) * tDIASP_CYV
                    If tCUOTA_CYV < 0 Then tCUOTA_CYV = 0
                    tCUOTA_IYV = (tSDI * (tPDT / 100)) * tDIASP_IYV
                    tCUOTA_CEAP = ((tSDI) * (tCRPT / 100)) * tDIASP_CEAP
                    ' The ivt part caps the salary at ivst minimum wages. With a minimum wage of
                    ' 200 and ivst 25 the cap is 5000, so an SDI of 6000 is charged on 5000. If no
                    ' rate row was found, ivst is 0, the cap is 0 and this part is 0.
                    If mTRABAJADOR.SueldoIntegrado >= (CDbl(tIVST) * CDbl(tSALARIO_MINIMO)) Then
                        tPensionadoIMSSD52 = (CDbl(tSALARIO_MINIMO) * CDbl(tIVST)) * (CDbl(tIVT / 100)) * CDbl(tDIAS_IMSS_V4)
                    Else
                        tPensionadoIMSSD52 = (CDbl(mTRABAJADOR.SueldoIntegrado) * CDbl(tIVT / 100)) * CDbl(tDIAS_IMSS_V4)
                    End If
                    ' The cvt part follows the same cap rule, using the cvst multiple and the V5
                    ' day base.
                    If mTRABAJADOR.SueldoIntegrado >= (CDbl(tCVST) * CDbl(tSALARIO_MINIMO)) Then
                        tFactorIMSSD52 = (CDbl(tSALARIO_MINIMO) * CDbl(tCVST)) * CDbl(tCVT / 100) * CDbl(tDIAS_IMSS_V5)
                    Else
                        tFactorIMSSD52 = CDbl(mTRABAJADOR.SueldoIntegrado) * CDbl(tCVT / 100) * CDbl(tDIAS_IMSS_V5)
                    End If

                    If tCUOTA_CYV < 0 Then tCUOTA_CYV = 0
                    .Item("52").Total = tCUOTA_CYV + tCUOTA_IYV + tCUOTA_CEAP + tPensionadoIMSSD52 + tFactorIMSSD52
                    .Item("52A").Total = 0
                    ' For worker type "SAB" in company "003" or "005" at branch "043", 52D is set
                    ' to minus 52 so that the two offset; otherwise 52D is left as it was.
                    If mTRABAJADOR.TipoTrabajador.Trim = "SAB" Then
                        If (mTRABAJADOR.ClaveCompania.Trim = "003" Or mTRABAJADOR.ClaveCompania.Trim = "005") And mTRABAJADOR.ClaveSucursal.Trim = "043" Then
                            .Item("52D").Total = (.Item("52").Total * -1)
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured 53 also overwrites concept 45 with Cap1, so later readers of 45 see the captured
    ''' amount. Otherwise 53 is 45 plus 45A, which must already be computed.
    ''' </summary>
    Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then 'Item D53 - Vales de despensa Capturado
                    .Item("53").Total = .Item("53").Cap1
                    .Item("45").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = (.Item("45").Total + .Item("45A").Total)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 53B takes Cap1 only when it is captured and all of these hold: the period category starts
    ''' with "C", the company is "003" or "005", the branch is "043", the period starts a month and
    ''' CategoriaFactor starts with "S". Otherwise its total is untouched.
    ''' </summary>
    Function d_53B_CUOTA_SINDICAL_B_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53B").Capturado AndAlso (Mid(mPERIODO.Categoria.Trim, 1, 1) = "C" And (mTRABAJADOR.ClaveCompania.Trim = "003" Or mTRABAJADOR.ClaveCompania.Trim = "005") And mTRABAJADOR.ClaveSucursal.Trim = "043") AndAlso mPERIODO.IsMesInicio AndAlso Mid(mTRABAJADOR.CategoriaFactor, 1, 1) = "S" Then
                    .Item("53B").Total = .Item("53B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_B_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same conditions as 53B to 53C.
    ''' </summary>
    Function d_53C_CUOTA_SINDICAL_C_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53C").Capturado AndAlso (Mid(mPERIODO.Categoria.Trim, 1, 1) = "C" And (mTRABAJADOR.ClaveCompania.Trim = "003" Or mTRABAJADOR.ClaveCompania.Trim = "005") And mTRABAJADOR.ClaveSucursal.Trim = "043") AndAlso mPERIODO.IsMesInicio AndAlso Mid(mTRABAJADOR.CategoriaFactor, 1, 1) = "S" Then
                    .Item("53C").Total = .Item("53C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53C_CUOTA_SINDICAL_C_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 54 and 54A always receive the same amount: a nonzero captured Cap1, or else concept 42's
    ''' total. A capture with Cap1 = 0 leaves both untouched.
    ''' </summary>
    Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("54").Capturado Then
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    .Item("54").Total = (.Item("42").Total)
                    .Item("54A").Total = (.Item("42").Total)  'Item D42 - Cuota Ahorro DEDUCCIONES
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 55 takes Cap1. Otherwise the worker's kardex is reloaded and the amount is
    ''' computed from PERC, 51, 51A, 52 and NOGR. Those must already hold this period's values,
    ''' including the zeros a special period leaves in 51 and 51A.
    ''' </summary>
    Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                If mCONCEPTOS.Item("55").Capturado Then
                    mCONCEPTOS.Item("55").Total = mCONCEPTOS.Item("55").Cap1
                Else
                    'VOLVER A CARGAR KARDEX BASICO PARA Q OBTENGA LISTA DE RETENCIONES EN CASO DE OTROS PERIODOS
                    .LoadKardexBasico()
                    mCONCEPTOS.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(.ClaveCompania, .Clave, mPERIODO.TipoNomina, mPERIODO.Clave, mCONCEPTOS.Item("PERC").Total, mCONCEPTOS.Item("51").Total, mCONCEPTOS.Item("51A").Total, mCONCEPTOS.Item("52").Total, 0, 0, 0, 0, 0, 0, mCONCEPTOS.Item("NOGR").Total)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

End Class
