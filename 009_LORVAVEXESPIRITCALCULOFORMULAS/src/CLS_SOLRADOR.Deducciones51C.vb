' Computes payroll deduction concepts for one worker and period by reading and writing the Total
' of entries in a concepts collection keyed by string codes. Most functions follow one pattern: if
' the concept was entered by hand (Capturado, or a nonzero Cap1 to Cap3), that value is copied to
' Total; otherwise the amount is derived from other concepts' totals, from CLS_IMPUESTOS tax
' calculations, or from the IMSS rate table. Several functions write totals that others read, such
' as 51B, 51C, 45 and 52, so the order in which the caller runs them decides the results. Each
' function catches its own exceptions and shows them in a MessageBox, so a failing step keeps
' whatever totals it had already written.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_ENUMERACIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_SOLRADOR
    Implements I_FORMULARIO


    ''' <summary>
    ''' Builds 51B from two projections, one for concept 30 and one for concept 21, each taxed over
    ''' a 30-day base. Example: SueldoDiario 100 gives a base of 3000; if 30's Total minus EX30 is
    ''' 3650, the projection is 3650/365*30 = 300; with T the ISPT on 3300 minus the ISPT on 3000,
    ''' the unit rate is T/300 and lPRES51 is 3650*T/300.
    ''' </summary>
    Public Function [d_51x_REGLAMENTO_86_](ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim lCOL As CLS_COLLECTION_CONCEPTOS
        Dim lSB_51x As Double 'sdo base, is, sdo integrado, proy is, is+proy is, los proyectamos por dias pendientes de pagar
        Dim lSDO_IS As Double 'sucueldo integrado
        Dim lIS_PROYECTADO As Double
        Dim lIS_PROYECTADO_MAS_SUELDO_INTEGRADO As Double
        Dim lDIAS_SEMANA As Integer

        Dim lPRES51 As Double
        Dim lPRES51X As Double

        'limpiando
        Dim lDB_ISPT_51 As New CLS_IMPUESTOS 'base para ispt sin subsidio al empleo
        Dim lDB_ISPT_51X As New CLS_IMPUESTOS 'base para ispt sin subsidio al empleo 
        Dim lDB_ISPT_51Y As New CLS_IMPUESTOS 'base para ispt sin subsidio al empleo 
        Dim ISPT_T As Double
        Dim ISPT_UNITARIO As Double


        Try
            lCOL = mCONCEPTOS

            ' Despite the variable's name, it holds 30, and that day count is used both for the
            ' base salary and for spreading the annual amounts.
            lDIAS_SEMANA = 30
            lSB_51x = mTRABAJADOR.SueldoDiario * lDIAS_SEMANA


            'calculamos el impuesto sin subsidio al empleo para el sueldo base,
            '+ su proporcion del 51:
            lDB_ISPT_51.CalculoReglamento113SinSubsEmp_(lSB_51x)

            'proyectando para impuestos del concepto 51's concepto
            If (lCOL.Item("30").Reglamento = 86) Then

                ' Priority order: a captured 51B Cap1 wins; next a captured 51D whose Cap3 is 1
                ' supplies its Cap1; a captured 51D with any other Cap3 leaves lPRES51 at its
                ' default of 0; only when neither is captured is the projection computed.
                If (lCOL.Item("51B").Capturado = True) Then
                    lPRES51 = lCOL.Item("51B").Cap1
                Else
                    If (lCOL.Item("51D").Capturado = True) Then
                        If (lCOL.Item("51D").Cap3 = 1) Then
                            lPRES51 = lCOL.Item("51D").Cap1
                        End If
                    Else
                        ' Only the part of concept 30 not covered by EX30 is projected.
                        lSDO_IS = lCOL.Item("30").Total - lCOL.Item("EX30").Total
                        ' Turns the annual amount into its 30-day share; the 365 divisor is fixed
                        ' and does not follow leap years.
                        lIS_PROYECTADO = lSDO_IS / 365 * lDIAS_SEMANA
                        lIS_PROYECTADO_MAS_SUELDO_INTEGRADO = lSB_51x + lIS_PROYECTADO

                        'calculamos el impuesto sin susbsidio al empleo para el sueldo base + el proyectado,
                        lDB_ISPT_51X.CalculoReglamento113SinSubsEmp_(lIS_PROYECTADO_MAS_SUELDO_INTEGRADO)

                        'BUSCAMOS LA DIFERENCIA DE AMBOS ISPT HASTA EL 365
                        ISPT_T = lDB_ISPT_51X.ISPT - lDB_ISPT_51.ISPT

                        'calculamos el monto mensual del sueldo integrado para proporcionarlo al 51:
                        If lIS_PROYECTADO <> 0 Then
                            'obtenemos el unitario
                            ISPT_UNITARIO = ISPT_T / lIS_PROYECTADO
                            'luego encontramos su equivalente en 30
                            lPRES51 = lSDO_IS * ISPT_UNITARIO
                        Else
                            ' A zero projection would make the unit-rate division fail, so the
                            ' contribution is set to 0 instead.
                            lPRES51 = 0
                        End If
                    End If
                End If
            Else
                ' When concept 30 is not under Reglamento 86, neither the captured values nor the
                ' projection are used.
                lPRES51 = 0
            End If


            ' Same projection as for concept 30 but for concept 21, independent of it and without
            ' any captured override; its result is added to lPRES51 below.
            If (lCOL.Item("21").Reglamento = 86) Then
                lSDO_IS = lCOL.Item("21").Total - lCOL.Item("EX21").Total
                lIS_PROYECTADO = lSDO_IS / 365 * lDIAS_SEMANA
                lIS_PROYECTADO_MAS_SUELDO_INTEGRADO = lSB_51x + lIS_PROYECTADO

                'calculamos el impuesto sin susbsidio al empleo para el sueldo base + el proyectado,
                lDB_ISPT_51Y.CalculoReglamento113SinSubsEmp_(lIS_PROYECTADO_MAS_SUELDO_INTEGRADO)

                'BUSCAMOS LA DIFERENCIA DE AMBOS ISPT HASTA EL 365
                ISPT_T = lDB_ISPT_51Y.ISPT - lDB_ISPT_51.ISPT

                'calculamos el monto mensual del sueldo integrado para proporcionarlo al 51:
                If lIS_PROYECTADO <> 0 Then
                    'obtenemos el unitario
                    ISPT_UNITARIO = ISPT_T / lIS_PROYECTADO
                    'luego encontramos su equivalente en 30
                    lPRES51X = lSDO_IS * ISPT_UNITARIO
                Else
                    lPRES51X = 0
                End If
            Else
                ' With concept 21 outside Reglamento 86, only the concept 30 part reaches 51B.
                lPRES51X = 0
            End If

            'grabamos los importes
            lCOL.Item("51B").Total = lPRES51 + lPRES51X

            ' In special periods that are not also IsEspecial2, the 51A, 51, IMP1 and CRED totals
            ' are cleared after 51B is written; both flags are evaluated because And does not
            ' short-circuit.
            If mPERIODO.IsEspecial = True And Not mPERIODO.IsEspecial2 Then
                lCOL.Item("51A").Total = 0
                lCOL.Item("51").Total = 0
                lCOL.Item("IMP1").Total = 0
                lCOL.Item("CRED").Total = 0
            End If
        Catch ex As Exception
            ' The message text names d__REGLAMENTO_86_, not the function's own name.
            MessageBox.Show("CLS_SOLRADOR.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills 51C. A captured concept takes the first nonzero of Cap1, Cap2 and Cap3, or 0.
    ''' Otherwise an effective rate (ISPT divided by a month of daily salary) is applied to the PGR3
    ''' total. Example: SueldoDiario 200 in a 31-day month gives 6200; if ISPT is 620 the rate is
    ''' 0.1, and a PGR3 of 1000 yields 100.
    ''' </summary>
    Public Function [d_51xx_REGLAMENTO_79_](ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Dim lCONCEPTO As CLS_CONCEPTO
        Dim lDIAS_MENSUAL As Integer
        Dim lSB_51x As Double
        Dim lPERCEPCIONES_MES As Double = 0
        Dim lDB_ISPT_51 As New CLS_IMPUESTOS


        Try
            lCONCEPTO = mCONCEPTOS.Item("51C")

            If lCONCEPTO.Capturado Then
                If lCONCEPTO.Cap1 <> 0 Then
                    lCONCEPTO.Total = lCONCEPTO.Cap1
                Else
                    If lCONCEPTO.Cap2 <> 0 Then
                        lCONCEPTO.Total = lCONCEPTO.Cap2
                    Else
                        If lCONCEPTO.Cap3 <> 0 Then
                            lCONCEPTO.Total = lCONCEPTO.Cap3
                        Else
                            lCONCEPTO.Total = 0
                        End If
                    End If
                End If
            Else

                ' The base uses the real number of days in the month of the period's start date,
                ' so it ranges from 28 to 31 days of salary.
                lDIAS_MENSUAL = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                lSB_51x = mTRABAJADOR.SueldoDiario * lDIAS_MENSUAL

                'calculamos el impuesto sin subsidio al empleo para el sueldo base,
                '+ su proporcion del 51:
                lDB_ISPT_51.CalculoReglamento113_(lSB_51x)
                ' Effective rate = tax / base. A SueldoDiario of 0 gives a base of 0, and the
                ' rate then stays 0.
                If lSB_51x <> 0 Then
                    lPERCEPCIONES_MES = lDB_ISPT_51.ISPT / lSB_51x
                End If

                Dim lPGR3 As Double
                ' PGR3 must already be totalled before this runs, since only its Total is read.
                lPGR3 = mCONCEPTOS.Item("PGR3").Total * lPERCEPCIONES_MES
                lCONCEPTO.Total = lPGR3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only acts when 51D is captured: Cap3 of 0 copies Cap1, and any other Cap3 sets the Total to
    ''' 0.01. When not captured, the Total is left untouched. d_51x_REGLAMENTO_86_ separately reads
    ''' 51D's Cap3 = 1 to take Cap1 into 51B.
    ''' </summary>
    Public Function [d_51D_AjusteAnualIspt](ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim lCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("51D")

            If lCONCEPTO.Capturado Then
                If lCONCEPTO.Cap3 = 0 Then
                    lCONCEPTO.Total = lCONCEPTO.Cap1
                Else
                    lCONCEPTO.Total = 0.01
                End If

            End If


        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Overwrites 51B with the first nonzero of Cap1, Cap2 and Cap3 without checking Capturado; if
    ''' all three are 0 the Total is left as is, so an amount written earlier by
    ''' d_51x_REGLAMENTO_86_ survives.
    ''' </summary>
    Public Function [d_51B_AJUSTE_ISPT_](ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object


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
    ''' Sets 51C from the saldo records unless it is captured. Each record with key 51C adds its
    ''' installment, limited by its balance. Example: Saldo 500, Descuento 200 adds 200 and leaves
    ''' 300; Saldo 150, Descuento 200 adds 150 and leaves 0; Saldo 200, Descuento 200 gives lSALD 0,
    ''' which is not above 0, so 200 is added and 0 is left.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim lSDO As CLS_SALDOS
        Dim lSALD As Double
        Try


            ' The captured path returns early, so the saldo records are neither applied nor
            ' updated.
            If mCONCEPTOS.Item("51C").Capturado Then
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If

                Exit Function
            End If

            ' Without a saldo collection, 51C keeps whatever Total it already had.
            If mSALDOS Is Nothing Then Exit Function
            For Each lSDO In mSALDOS
                If lSDO.ClaveConcepto = "51C" Then

                    'El importe no debe ser mayor al saldo
                    lSALD = lSDO.Saldo - lSDO.Descuento
                    ' Uses += without resetting first, so several 51C records accumulate, and any
                    ' amount already in 51C (for example from d_51xx_REGLAMENTO_79_) is added to.
                    ' Saldo keeps only the value from the last matching record.
                    mCONCEPTOS.Item("51C").Total += IIf(lSALD > 0, lSDO.Descuento, lSDO.Saldo)
                    mCONCEPTOS.Item("51C").Saldo = IIf(lSALD > 0, lSALD, 0)
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same first-nonzero rule as 51B: Cap1, then Cap2, then Cap3, without checking Capturado; all
    ''' zero leaves 51E unchanged.
    ''' </summary>
    Public Function [d_51E_ComplementoSubsidioEmpleo](ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
    ''' Computes the IMSS employer amount in concept 52. Day counts come from the current and
    ''' accumulated day concepts, and rates come from the newest dbPORCIMSS row not later than now.
    ''' Five components are summed: excess over 3 UMA, pdt, crpt, invalidity and life, and severance
    ''' and old age.
    ''' </summary>
    Public Function [d_52_Imss](ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim lCONCEPTO As CLS_CONCEPTO
            Dim lMAT As CLS_TRABAJADORc
            Dim lCOL As CLS_COLLECTION_CONCEPTOS
            Dim lCOLM As CLS_COLLECTION_CONCEPTOS

            Dim lROWS() As DataRow
            Dim lROW As DataRow
            Dim lcpt, lpdt, lcrpt, livt, lcvt As Double
            Dim lcvst, livst As Integer
            Dim lVSB, lVSB_PAT, lVIV_PAT, lVCES_PAT, lVRCV_PAT As Double
            Dim lDIAS_COT, lDIAS_FALT, lDIAS_INCAP As Integer
            Dim lDGEXC_PAT, lDGPA_PAT, lDRCV_PAT, lDIV_PAT, lDCES_PAT As Integer
            Dim lDFEOS As Integer = 0
            Dim lDFEOS_YST As Integer = 0

            Dim lUMA_Diario As Double
            Dim lUMA_Mensual As Double
            Dim lDIA_MES As Integer

            Dim lDIASM_YST As Integer
            Dim lDIASM_ACM As Integer
            Dim lDIASM_ACM_YVIV As Integer
            Dim lDIAS_ACU As Integer


            'inicio
            lCOL = mCONCEPTOS
            lMAT = mTRABAJADOR
            lCOLM = mANUALES

            lUMA_Diario = gPARAMS02.UMA_Diario
            lUMA_Mensual = gPARAMS02.UMA_Diario
            lDIA_MES = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))


            '*********************************************************************************************
            '*********************************************************************************************
            '*********************************************************************************************
            ''calculo de recuperacion ante IMSS PARA TRAER LOS DIAS DE YVIV EN EL MES DE SU RECUPERACION
            lDIASM_YST = lCOLM.Item("DAUS").AcumuladoMensual                '>>>>>>>>>>>>>>>> DIAS DE AUSENCIA ANTERIOR DE IMSS ^
            ' Absence days from the monthly accumulations, net of incapacity days (DINCAP, DIASM,
            ' DIAST).
            lDIASM_YST = lDIASM_YST - (lCOLM.Item("DINCAP").AcumuladoMensual + lCOLM.Item("DIASM").AcumuladoMensual + lCOLM.Item("DIAST").AcumuladoMensual)
            ' lDFEOS_YST is initialised to 0 and not changed before this test, so the Else branch
            ' applies and lDIASM_YST becomes 0.
            If lDFEOS_YST >= 7 Then
                lDIASM_YST = lDIASM_YST - 7
            Else
                lDIASM_YST = 0
            End If

            '*********************************************************************************************
            '*********************************************************************************************
            '*********************************************************************************************

            ''calculo de ausencias actual+anterior
            lDIASM_ACM = lCOL.Item("DAUS").Total                '>>>>>>>>>>>>>>>> DIAS DE AUSENCIA ACTUAL
            ' Current-period absences net of the same three incapacity concepts, so incapacity
            ' days are not counted twice in the subtractions below.
            lDIASM_ACM = lDIASM_ACM - (lCOL.Item("DINCAP").Total + lCOL.Item("DIASM").Total + lCOL.Item("DIAST").Total)
            lDIASM_ACM_YVIV = lDIASM_YST + lDIASM_ACM
            ' IIf evaluates both branches, which is harmless here; the clamp keeps the combined
            ' absences from going below 0.
            lDIASM_ACM_YVIV = IIf(lDIASM_ACM_YVIV < 0, 0, lDIASM_ACM_YVIV)


            ''dias acumulados del periodo
            lDIAS_ACU = lCOL.Item("DVIG").Total + lCOL.Item("DVAC").Total + lCOL.Item("DPEND").Total +
                        lCOL.Item("DIASC").Total + lCOL.Item("SEPD").Total + lCOL.Item("DPXP").Total


            lCONCEPTO = mCONCEPTOS.Item("52")

            ' The first three day counts subtract absences and incapacity days, while lDIV_PAT and
            ' lDCES_PAT subtract only incapacity. Example: DIAS_ACU 15, DAUS 3 and DINCAP 1 give
            ' lDIASM_ACM 2, so lDGEXC_PAT = 15-2-1 = 12 and lDIV_PAT = 15-1 = 14.
            lDGEXC_PAT = lDIAS_ACU - lDIASM_ACM - (lCOL.Item("DINCAP").Total + lCOL.Item("DIASM").Total + lCOL.Item("DIAST").Total)
            lDGPA_PAT = lDIAS_ACU - lDIASM_ACM - (lCOL.Item("DINCAP").Total + lCOL.Item("DIASM").Total + lCOL.Item("DIAST").Total)
            lDRCV_PAT = lDIAS_ACU - lDIASM_ACM - (lCOL.Item("DINCAP").Total + lCOL.Item("DIASM").Total + lCOL.Item("DIAST").Total)
            lDIV_PAT = lDIAS_ACU - (lCOL.Item("DINCAP").Total + lCOL.Item("DIASM").Total + lCOL.Item("DIAST").Total)
            lDCES_PAT = lDIAS_ACU - (lCOL.Item("DINCAP").Total + lCOL.Item("DIASM").Total + lCOL.Item("DIAST").Total)

            ' When absences use up every accrued day, all five counts are zeroed, including the
            ' two that do not subtract absences.
            If lDIAS_ACU - lDIASM_ACM <= 0 Then
                lDGEXC_PAT = 0
                lDGPA_PAT = 0
                lDRCV_PAT = 0
                lDIV_PAT = 0
                lDCES_PAT = 0
            End If

            ' A captured 52 takes the first nonzero Cap value and returns before the calculation;
            ' only the Cap1 path also adds the amount to DNOM, and 52A and 52D are not touched.
            If lCONCEPTO.Capturado Then
                If lCONCEPTO.Cap1 <> 0 Then
                    lCONCEPTO.Total = lCONCEPTO.Cap1
                    mCONCEPTOS.Item("DNOM").Total += lCONCEPTO.Cap1
                ElseIf lCONCEPTO.Cap2 <> 0 Then
                    lCONCEPTO.Total = lCONCEPTO.Cap2
                ElseIf lCONCEPTO.Cap3 <> 0 Then
                    lCONCEPTO.Total = lCONCEPTO.Cap3
                Else
                    lCONCEPTO.Total = 0
                End If

                Exit Function
            End If


            'IMSS
            'si el sueldo integrado es menor al sueldo minimo

            If (lMAT.SueldoIntegrado < (gPARAMS02.SalarioMinimoDf * 1.0452)) Then
                ' Below 1.0452 times SalarioMinimoDf, 52 is set to 0 and 52A and 52D keep their
                ' previous values.
                lCOL.Item("52").Total = 0
            Else

                Dim lpppp As Double

                lpppp = (lCOL.Item("DVAC").Total * lCOL.Item("21").Total + lCOL.Item("30").Total) / 365

                lpppp = (lCOL.Item("10").Total + lCOL.Item("19").Total + lCOL.Item("18").Total + lCOL.Item("17").Total + lCOL.Item("45").Total) / lDIAS_ACU


                Dim lSUELDO_INTEGRADO As Double = lMAT.SueldoIntegrado


                ' The date filter is built from CStr(Now), so it depends on the current culture's
                ' date format; descending order makes row 0 the latest rate already in effect, so
                ' rows with future dates are ignored. With no rows, every rate stays 0 and so does
                ' every component.
                lROWS = dbPORCIMSS.Select("FECHA<='" & CStr(Now) & "'", "FECHA DESC")


                'para cpt, pdt, crpt, ivt, cvt tomamos la fecha desc mayor o igual a la fecha actual, si ya existe otra fecha mayor
                'a la ffecha actual, no se considera, ni existe para la formula, de esta manera facilitamos la captura
                'de las tasas en tiempo futuro, SE LLEVARIA DE cpt, pdt, crpt, ivt, cvt

                If lROWS.Length > 0 Then
                    lROW = lROWS(0)

                    ' DBNull columns count as 0, which makes the matching component 0.
                    lcpt = IIf(Not IsDBNull(lROW!cpt), lROW!cpt, 0) 'cuota patronal
                    lpdt = IIf(Not IsDBNull(lROW!pdt), lROW!pdt, 0) 'prima de riesgos de trabajo
                    lcrpt = IIf(Not IsDBNull(lROW!crpt), lROW!crpt, 0) 'enfermedades y accidentes de trabajo
                    livt = IIf(Not IsDBNull(lROW!ivt), lROW!ivt, 0) 'invalidez y vida
                    lcvt = IIf(Not IsDBNull(lROW!cvt), lROW!cvt, 0) 'cesantia avanzada, vejez pp
                    ' cvst and ivst are Integer multiples of UMA_Diario that cap the salary used
                    ' by the last two components.
                    lcvst = IIf(Not IsDBNull(lROW!cvst), lROW!cvst, 0) 'cesantia avanzada, vejez sp
                    livst = IIf(Not IsDBNull(lROW!ivst), lROW!ivst, 0) 'invalidez y vida, sp
                End If


                'IMSS. CALC PG1 y PR1
                '*********************************************************************************************
                '*********************************************************************************************
                '*********************************************************************************************
                lDIAS_COT = lCOL.Item("DVIG").Total + lCOL.Item("DVAC").Total + lCOL.Item("DPEND").Total +
                          lCOL.Item("DIASC").Total + lCOL.Item("SEPD").Total + lDFEOS + lCOL.Item("DPXP").Total  'dias que se cotizan de esta rc ante imss


                lDIAS_INCAP = lCOL.Item("DINCAP").Total + lCOL.Item("DIASM").Total + lCOL.Item("DIAST").Total
                lDIAS_FALT = lCOL.Item("DAUS").Total - lDIAS_INCAP

                lDIAS_COT = IIf(lDIAS_COT <= 0, 0, lDIAS_COT)
                lDIAS_INCAP = IIf(lDIAS_INCAP <= 0, 0, lDIAS_INCAP)
                lDIAS_FALT = IIf(lDIAS_FALT <= 0, 0, lDIAS_FALT)

                If lDIAS_COT < (lDIAS_INCAP + lDIAS_FALT) Then
                    lDIAS_INCAP = 0
                End If

                '------------------------------------------------------------------------------------------------
                '------------------------------------------------------------------------------------------------
                ''CPT*****************************************************CUOTA PATRONAL EXCEDENTE
                lVSB = (lSUELDO_INTEGRADO - lUMA_Diario * 3) * (lcpt / 100) * lDGEXC_PAT
                ' Only the part of the integrated salary above 3 UMA is charged. Example: salary
                ' 500 and UMA 100 leave an excess of 200, multiplied by cpt/100 and lDGEXC_PAT; a
                ' salary at or below 3 UMA makes the result negative, and the clamp sets it to 0.
                If lVSB < 0 Then
                    lVSB = 0
                End If
                '------------------------------------------------------------------------------------------------
                '------------------------------------------------------------------------------------------------


                '------------------------------------------------------------------------------------------------
                '------------------------------------------------------------------------------------------------
                ''PDT*****************************************************
                lVSB_PAT = lSUELDO_INTEGRADO * (lpdt / 100) * lDGPA_PAT
                '------------------------------------------------------------------------------------------------
                '------------------------------------------------------------------------------------------------


                '------------------------------------------------------------------------------------------------
                '------------------------------------------------------------------------------------------------
                ''CRPT*****************************************************ACCIDENTES Y ENFERMEDADES DEL TRABAJO
                lVRCV_PAT = lSUELDO_INTEGRADO * (lcrpt / 100) * lDRCV_PAT
                '------------------------------------------------------------------------------------------------
                '------------------------------------------------------------------------------------------------


                '------------------------------------------------------------------------------------------------
                '------------------------------------------------------------------------------------------------
                ''IVT livst sp*****************************************************Invalidez y vida
                If lMAT.SueldoIntegrado >= (livst * lUMA_Diario) Then
                    ' The salary used is capped at livst times UMA. Example: livst 25, UMA 100 and
                    ' a salary of 3000 charge on 2500; a salary of 2000 charges on 2000.
                    lVIV_PAT = lUMA_Diario * livst * (livt / 100) * lDIV_PAT
                Else
                    lVIV_PAT = lMAT.SueldoIntegrado * (livt / 100) * lDIV_PAT
                End If
                '------------------------------------------------------------------------------------------------
                '------------------------------------------------------------------------------------------------


                '------------------------------------------------------------------------------------------------
                '------------------------------------------------------------------------------------------------
                ''CVT lcvst sp*****************************************************Cesantia avanzada y vejez
                If (lMAT.SueldoIntegrado >= (lcvst * lUMA_Diario)) Then
                    ' Same cap rule as above, with lcvst and the lDCES_PAT days.
                    lVCES_PAT = lUMA_Diario * lcvst * (lcvt / 100) * lDCES_PAT
                Else
                    lVCES_PAT = lMAT.SueldoIntegrado * (lcvt / 100) * lDCES_PAT
                End If
                '------------------------------------------------------------------------------------------------
                '------------------------------------------------------------------------------------------------


                If lVSB < 0 Then
                    lVSB = 0
                End If

                ' Overwrites 52 with the sum of all five components, whatever it held before.
                lCOL.Item("52").Total = lVSB + lVSB_PAT + lVRCV_PAT + lVIV_PAT + lVCES_PAT


                ' 52A is cleared only on the calculated path.
                lCOL.Item("52A").Total = 0
                'END IMSS. CALC PG1 y PR1 
                '*********************************************************************************************
                '*********************************************************************************************
                '*********************************************************************************************


                'para los sabs extraordinarios se debe cubrir el imss en su totalidad
                If mTRABAJADOR.TipoTrabajador.Trim = "SAB" AndAlso
                    (mTRABAJADOR.ClaveCompania.Trim = "003" And
                    mTRABAJADOR.ClaveSucursal.Trim = "043") Then
                    ' For workers of type SAB with company code 003 and branch 043, 52D carries
                    ' the negated 52 amount, offsetting it.
                    lCOL.Item("52D").Total = lCOL.Item("52").Total * -1
                End If



            End If


        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured 53 copies Cap1 into both 53 and 45; otherwise 53 is the sum of 45 and 45A, so
    ''' those must be totalled first.
    ''' </summary>
    Public Function [d_53_VALES_DESPENSA_](ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                    .Item("45").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total + .Item("45A").Total
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' 53B gets Cap1 only when captured, the period category starts with Q, the company and branch
    ''' codes are 003 and 043, the period is IsMesInicio, and CategoriaFactor starts with S. In
    ''' every other case the Total is left unchanged; CategoriaFactor is compared without Trim.
    ''' </summary>
    Public Function [d_53B_CUOTA_SINDICAL_B_](ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53B").Capturado Then
                    If Mid(mPERIODO.Categoria.Trim, 1, 1) = "Q" And
                    mTRABAJADOR.ClaveCompania.Trim = "003" And
                    mTRABAJADOR.ClaveSucursal.Trim = "043" Then
                        If mPERIODO.IsMesInicio Then
                            If Mid(mTRABAJADOR.CategoriaFactor, 1, 1) = "S" Then
                                .Item("53B").Total = .Item("53B").Cap1
                            End If
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_B_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same conditions as 53B, applied to 53C.
    ''' </summary>
    Public Function [d_53C_CUOTA_SINDICAL_C_](ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53C").Capturado Then
                    If Mid(mPERIODO.Categoria.Trim, 1, 1) = "Q" And
                    mTRABAJADOR.ClaveCompania.Trim = "003" And
                    mTRABAJADOR.ClaveSucursal.Trim = "043" Then
                        If mPERIODO.IsMesInicio Then
                            If Mid(mTRABAJADOR.CategoriaFactor, 1, 1) = "S" Then
                                .Item("53C").Total = .Item("53C").Cap1
                            End If
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_53C_CUOTA_SINDICAL_C_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' A captured 54 with a nonzero Cap1 copies it into 54 and 54A; captured with Cap1 of 0 changes
    ''' neither. When not captured, both mirror concept 42's Total.
    ''' </summary>
    Public Function [d_54_FONDO_AHORRO_](ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("54").Capturado Then
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 55 takes Cap1. Otherwise the worker's kardex is loaded and the shared calculation
    ''' receives PERC, 51, 51A, 52 and NOGR, plus six zero arguments. The result therefore depends
    ''' on those totals, including 52 from d_52_Imss, having been written before this runs.
    ''' </summary>
    Public Function [d_55_PENSION_ALIMENTICIA_](ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR

                If mCONCEPTOS.Item("55").Capturado = True Then
                    mCONCEPTOS.Item("55").Total = mCONCEPTOS.Item("55").Cap1

                Else
                    .LoadKardexBasico()
                    mCONCEPTOS.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(.ClaveCompania,
                                                                                          .Clave,
                                                                                          mPERIODO.TipoNomina,
                                                                                          mPERIODO.Clave,
                                                                                          mCONCEPTOS.Item("PERC").Total,
                                                                                          mCONCEPTOS.Item("51").Total,
                                                                                          mCONCEPTOS.Item("51A").Total,
                                                                                          mCONCEPTOS.Item("52").Total,
                                                                                          0, 0, 0, 0, 0, 0,
                                                                                          mCONCEPTOS.Item("NOGR").Total)

                End If

            End With

        Catch ex As Exception
            ' Errors are only shown, so 55 keeps its earlier Total when the calculation throws.
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try

    End Function

End Class
