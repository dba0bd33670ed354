' Computes payroll deduction concepts for one worker and period by reading and writing totals in a
' concept collection keyed by code strings. Most methods follow one pattern: a captured concept
' takes its Total from Cap1 (or Cap2/Cap3), and otherwise a Total is derived from other concepts'
' totals, the worker's salary data and global parameters. The bonus-tax methods work out a
' marginal rate: tax on monthly salary plus a prorated bonus, minus tax on salary alone, divided
' by the prorated bonus, then applied to the whole bonus. Order of calls matters because methods
' read totals others write; for example, 55 reads 51, 51B, 51A and 52. Each method catches its own
' exception and shows a message box, so a failure leaves totals as written up to that point.
Imports Procnasa.MetaData.Manager
Imports Procnasa.MetaData
Imports System
Imports System.Data
Imports System.Math
Imports System.Windows.Forms
Imports ConsoftLogic
Imports Procnasa



Partial Public Class CLS_GARDAZO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Builds the 51B total from concepts 30 and 21 when their Reglamento is 86. Salary base is the
    ''' calendar days of the period's starting month. Example: SueldoDiario 100 in March gives SD
    ''' 3100. A taxable Prima of 3650 prorates to 310. If the tax on 3410 exceeds the tax on 3100 by
    ''' 31, Conte is 0.1 and P51B is 365.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '----------------------------------------------
        Dim IMP_ANTES As New CLS_IMPUESTOS
        Dim IMP_DESPUES As New CLS_IMPUESTOS
        Dim IMP_DESPUES_75DIAS As New CLS_IMPUESTOS

        '----------------------------------------------
        Try
            Dim mvCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim NumDias As Integer
            Dim SD As Double
            Dim SDPrima As Double
            Dim Prima As Double
            Dim ISR_PRIMA As Double
            Dim Prima75 As Double
            Dim Conte As Double
            Dim P51B As Double
            Dim P51A As Double


            ' DaysInMonth returns 28 to 31, so SD is the salary of the month in which the period
            ' starts, not of the period itself.
            NumDias = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            SD = mTRABAJADOR.SueldoDiario * NumDias
            ' The baseline tax; both bonus blocks subtract this ISPT from their own result.
            IMP_ANTES.CalculoReglamento113_(SD)

            'PRIMA DOMINICAL
            If mvCONCEPTOS("30").Reglamento = 86 Then
                ' A captured 51B replaces only the Sunday-bonus part; the seniority part below is
                ' still added to it at the end.
                If mvCONCEPTOS("51B").Capturado Then
                    P51B = mvCONCEPTOS("51B").Cap1
                Else
                    ' Only the taxable part counts: the total of 30 minus its exempt counterpart
                    ' EX30.
                    Prima = mvCONCEPTOS("30").Total - mvCONCEPTOS("EX30").Total
                    ' Spreads the annual bonus over the month's days, as if earned evenly across
                    ' 365 days.
                    ISR_PRIMA = (Prima / 365) * NumDias
                    SDPrima = SD + ISR_PRIMA
                    IMP_DESPUES.CalculoReglamento113SinSubsEmp_(SDPrima)

                    Conte = IMP_DESPUES.ISPT - IMP_ANTES.ISPT
                    ' Guards the division when the taxable part is zero, for example when EX30
                    ' equals the whole of 30.
                    If ISR_PRIMA <> 0 Then
                        Conte = Conte / ISR_PRIMA
                        P51B = Prima * Conte
                    Else
                        P51B = 0
                    End If
                    ' Any captured nonzero Cap1 in 890Z or 590Z suppresses this part entirely.
                    ' Non-short-circuit Or and And mean all four lookups always run.
                    If (mvCONCEPTOS("890Z").Capturado Or mvCONCEPTOS("590Z").Capturado) And (mvCONCEPTOS("890Z").Cap1 <> 0 Or mvCONCEPTOS("590Z").Cap1 <> 0) Then P51B = 0
                End If
            Else
                P51B = 0
            End If


            'Prima Antigüedad
            If mvCONCEPTOS("21").Reglamento = 86 Then
                Prima75 = mvCONCEPTOS("21").Total - mvCONCEPTOS("EX21").Total
                ' Unlike the Sunday bonus, this prorates with a fixed 30.4 days rather than
                ' NumDias.
                ISR_PRIMA = (Prima75 / 365) * 30.4
                SDPrima = SD + ISR_PRIMA
                IMP_DESPUES_75DIAS.CalculoReglamento113_(SDPrima)

                Conte = IMP_DESPUES_75DIAS.ISPT - IMP_ANTES.ISPT
                If ISR_PRIMA <> 0 Then
                    Conte = Conte / ISR_PRIMA
                    P51A = Prima75 * Conte
                Else
                    P51A = 0
                End If
            Else
                P51A = 0
            End If

            ' Overwrites 51B, so any earlier total is discarded; a concept whose Reglamento isn't
            ' 86 contributes 0.
            mvCONCEPTOS("51B").Total = P51B + P51A



        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Overridable variant of the 51B calculation. It uses a fixed 30-day base and tax without
    ''' subsidy for both baseline and increments. It adds concepts 31 and 35, then writes 51B as the
    ''' sum of four parts. In a special period that isn't IsEspecial2, it clears the PTU-related
    ''' concepts.
    ''' </summary>
    Public Overridable Function d_51B_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '----------------------------------------------
        Dim IMP_ANTES As New CLS_IMPUESTOS
        Dim IMP_DESPUES As New CLS_IMPUESTOS
        Dim IMP_DESPUES_75DIAS As New CLS_IMPUESTOS

        '----------------------------------------------
        Try
            Dim mvCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim NumDias As Integer
            Dim SD As Double
            Dim SDPrima As Double
            Dim Prima As Double
            Dim ISR_PRIMA As Double
            Dim Prima75 As Double
            Dim Conte As Double
            Dim P51B As Double
            Dim P51A As Double


            ' A fixed 30-day month whatever the calendar, e.g. SueldoDiario 100 gives SD 3000.
            NumDias = 30
            SD = mTRABAJADOR.SueldoDiario * NumDias
            IMP_ANTES.CalculoReglamento113SinSubsEmp_(SD)

            'PRIMA DOMINICAL
            If mvCONCEPTOS("30").Reglamento = 86 Then
                If mvCONCEPTOS("51B").Capturado Then
                    P51B = mvCONCEPTOS("51B").Cap1
                Else
                    Prima = mvCONCEPTOS("30").Total - mvCONCEPTOS("EX30").Total
                    ISR_PRIMA = (Prima / 365) * NumDias
                    SDPrima = SD + ISR_PRIMA
                    IMP_DESPUES.CalculoReglamento113SinSubsEmp_(SDPrima)

                    Conte = IMP_DESPUES.ISPT - IMP_ANTES.ISPT
                    If ISR_PRIMA <> 0 Then
                        Conte = Conte / ISR_PRIMA
                        P51B = Prima * Conte
                    Else
                        P51B = 0
                    End If
                    If (mvCONCEPTOS("890Z").Capturado Or mvCONCEPTOS("590Z").Capturado) And (mvCONCEPTOS("890Z").Cap1 <> 0 Or mvCONCEPTOS("590Z").Cap1 <> 0) Then P51B = 0
                End If
            Else
                P51B = 0
            End If


            'Prima Antigüedad
            If mvCONCEPTOS("21").Reglamento = 86 Then
                Prima75 = mvCONCEPTOS("21").Total - mvCONCEPTOS("EX21").Total
                ' Seniority bonus prorates with NumDias (30) here, while concepts 31 and 35 below
                ' use 30.4.
                ISR_PRIMA = (Prima75 / 365) * NumDias
                SDPrima = SD + ISR_PRIMA
                IMP_DESPUES_75DIAS.CalculoReglamento113SinSubsEmp_(SDPrima)

                Conte = IMP_DESPUES_75DIAS.ISPT - IMP_ANTES.ISPT
                If ISR_PRIMA <> 0 Then
                    Conte = Conte / ISR_PRIMA
                    P51A = Prima75 * Conte
                Else
                    P51A = 0
                End If
            Else
                P51A = 0
            End If

            'PRIMA ADICIONAL PVAC
            Dim P51B_mXvac As Double
            ' Concept 31's taxable part (total minus EX31) is handled like the other bonuses.
            If mvCONCEPTOS("31").Reglamento = 86 Then

                Prima = mvCONCEPTOS("31").Total - mvCONCEPTOS("EX31").Total
                ISR_PRIMA = (Prima / 365) * 30.4
                SDPrima = SD + ISR_PRIMA
                ' IMP_DESPUES is reused from the Sunday block. Its ISPT is read right after each
                ' call, so each block uses the tax from its own call; keep call and read together.
                IMP_DESPUES.CalculoReglamento113SinSubsEmp_(SDPrima)

                Conte = IMP_DESPUES.ISPT - IMP_ANTES.ISPT
                If ISR_PRIMA <> 0 Then
                    Conte = Conte / ISR_PRIMA
                    ' The local starts at 0 and is set once, so += here acts as a plain
                    ' assignment.
                    P51B_mXvac += Prima * Conte
                Else
                    P51B_mXvac += 0
                End If
            Else
                P51B_mXvac += 0
            End If

            '--------------------------------------------------------------------------------------------
            'PRIMA CONCEPTO 35
            Dim P51B_36iAG As Double
            ' Concept 35 uses its full total with no exempt part subtracted; its result is the
            ' fourth term added into 51B.
            If mvCONCEPTOS("35").Reglamento = 86 Then

                Prima = mvCONCEPTOS("35").Total
                ISR_PRIMA = (Prima / 365) * 30.4
                SDPrima = SD + ISR_PRIMA
                IMP_DESPUES.CalculoReglamento113SinSubsEmp_(SDPrima)

                Conte = IMP_DESPUES.ISPT - IMP_ANTES.ISPT
                If ISR_PRIMA <> 0 Then
                    Conte = Conte / ISR_PRIMA
                    P51B_36iAG += Prima * Conte
                Else
                    P51B_36iAG += 0
                End If
            Else
                P51B_36iAG += 0
            End If
            '--------------------------------------------------------------------------------------------
            mvCONCEPTOS("51B").Total = P51B + P51A + P51B_mXvac + P51B_36iAG

            '--------------------------------
            If mPERIODO.IsEspecial And mPERIODO.IsEspecial2 = False Then
                'ELIMINAR INGRESOS POR PTU EN CALCULO ESPECIAL
                mvCONCEPTOS("51A").Total = 0
                ' Together with 51A above, clears 51, IMP1 and CRED only for a special period
                ' whose IsEspecial2 is False.
                mvCONCEPTOS("51").Total = 0
                mvCONCEPTOS("IMP1").Total = 0
                mvCONCEPTOS("CRED").Total = 0
            End If
            '-----------------------------------------------------

        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies the average tax rate on a month's salary to the PGR3 total, unless 51C was captured.
    ''' Example: SD 3100 with ISPT 310 gives a rate of 0.1, so a PGR3 of 1000 yields 100.
    ''' </summary>
    Public Overridable Function d_51C_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim NumDias As Integer
        Dim SD As Double
        Dim I As Double = 0
        Dim TotPgr3 As Double
        Dim IMP_ANTES As New CLS_IMPUESTOS
        Try
            Dim mvCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            '-----------------------------------------------------
            If mvCONCEPTOS("51C").Capturado Then
                mvCONCEPTOS("51C").Total = mvCONCEPTOS("51C").Cap1
            Else

                NumDias = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                SD = mTRABAJADOR.SueldoDiario * NumDias
                IMP_ANTES.CalculoReglamento113SinSubsEmp_(SD)
                ' Double division raises no exception: a zero SueldoDiario makes I NaN or
                ' infinite, and that flows into 51C.
                I = IMP_ANTES.ISPT / SD

                TotPgr3 = mvCONCEPTOS("PGR3").Total * I
                mvCONCEPTOS("51C").Total = TotPgr3
            End If


        Catch ex As Exception
            MessageBox.Show("d_51C_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Moves a captured, signed annual adjustment into 890Z or 590Z, then clears 51D completely.
    ''' Because Capturado is reset, a second call in the same run does nothing and leaves 890Z/590Z
    ''' as written. An uncaptured 51D is left untouched.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Concepto As CLS_CONCEPTO = mCONCEPTOS("51D")
            With Concepto
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        If .Cap1 < 0 Then
                            ' A negative adjustment is stored as positive in 890Z, e.g. Cap1 -250
                            ' gives 890Z 250; a positive one goes to 590Z unchanged.
                            mCONCEPTOS("890Z").Total = .Cap1 * -1
                        ElseIf .Cap1 > 0 Then
                            mCONCEPTOS("590Z").Total = .Cap1
                        End If
                    End If

                    mCONCEPTOS("51D").Cap1 = 0
                    mCONCEPTOS("51D").Cap2 = 0
                    mCONCEPTOS("51D").Cap3 = 0
                    mCONCEPTOS("51D").Total = 0 : mCONCEPTOS("51D").Exento = 0
                    mCONCEPTOS("51D").Capturado = False

                End If
            End With


        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the worker's IMSS deduction. It normalizes day counts to positive values and picks
    ''' a daily limit: the UMA when AplicaUma is "SI", otherwise the minimum wage. It then reads the
    ''' most recent rate row dated on or before now and sums five components over effective days. A
    ''' captured 52 replaces all of this with Cap1.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Concepto As CLS_CONCEPTO = mCONCEPTOS("52")
            Dim mCollection As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR

            '------------------------------------------
            Dim SueldLimit As Double
            Dim SMG As Double
            ' SueldLimit and SMG always hold the same value; every cap and threshold below is a
            ' multiple of SueldLimit.
            SueldLimit = IIf(mCollection("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            SMG = IIf(mCollection("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim vDValor As Double

            'MODIFICADO 30-OCT-2014
            mCollection("DVIG").Total = IIf(mCollection("DVIG").Total < 0, mCollection("DVIG").Total * -1, mCollection("DVIG").Total)
            ' Absolute values are written back into the collection, so any later reader of these
            ' day concepts also sees them positive.
            mCollection("DICG").Total = IIf(mCollection("DICG").Total < 0, mCollection("DICG").Total * -1, mCollection("DICG").Total)
            mCollection("DPXP").Total = IIf(mCollection("DPXP").Total < 0, mCollection("DPXP").Total * -1, mCollection("DPXP").Total)

            mCollection("DVAC").Total = IIf(mCollection("DVAC").Total < 0, mCollection("DVAC").Total * -1, mCollection("DVAC").Total)

            mCollection("DINCAP").Total = IIf(mCollection("DINCAP").Total < 0, mCollection("DINCAP").Total * -1, mCollection("DINCAP").Total)
            mCollection("DIASM").Total = IIf(mCollection("DIASM").Total < 0, mCollection("DIASM").Total * -1, mCollection("DIASM").Total)
            mCollection("DIAST").Total = IIf(mCollection("DIAST").Total < 0, mCollection("DIAST").Total * -1, mCollection("DIAST").Total)
            mCollection("DAUS").Total = IIf(mCollection("DAUS").Total < 0, mCollection("DAUS").Total * -1, mCollection("DAUS").Total)
            mCollection("DIPE").Total = IIf(mCollection("DIPE").Total < 0, mCollection("DIPE").Total * -1, mCollection("DIPE").Total)


            '-------------------------------------
            Dim DiasPagados As Integer = mCollection("DVIG").Total + mCollection("DICG").Total + mCollection("DPXP").Total
            ' Assigning a Double total to Integer rounds to nearest, with halves going to the even
            ' number, e.g. 2.5 becomes 2 and 3.5 becomes 4.
            Dim DiasPagados2 As Integer = mCollection("DVAC").Total

            Dim DiasIncapacidad As Integer = mCollection("DINCAP").Total
            Dim DiasAusen As Integer = mCollection("DIASM").Total
            Dim DiasAusen2 As Integer = mCollection("DIAST").Total

            'DIAS AUSENTISMO SE MOVIO A LA SEGUINTE LINEA 
            Dim DiasNoPagados As Integer = mCollection("DAUS").Total + mCollection("DIPE").Total

            '------------------------------------------
            Dim DiasPago As Double
            Dim DatBaseP As Double
            Dim DatosBa As Double
            If mCollection("50").Capturado = True Then ' SI ES INTELISIS
                DiasPago = mTrab.DiasTrabajados
                DatosBa = mCollection("DVAC").Total
                DatBaseP = mCollection("DPXP").Total
            Else  'SI NO ES INTELISIS
                DiasPago = mCollection("DVIG").Total
                DatosBa = mCollection("DICG").Total
                DiasPago = mTRABAJADOR.DiasIncapacidad
                DiasPago = mTRABAJADOR.DiasAusentismo
                DatBaseP = mCollection("DPXP").Total
            End If

            Dim SdiPromedio As Double
            Dim SdiAyer As Double
            ' A captured concept takes Cap1 directly and skips the rate lookup.
            If Concepto.Capturado Then
                Concepto.Total = Concepto.Cap1
            Else
                'Calculamos el valor diario para vacaciones del sueldo diario de From_tacones
                vDValor = ((mCollection("DVAC").Total * mCollection("21").Total) + mCollection("30").Total) / 365
                'calculamos el SDI de bonos(primer imss)
                SdiAyer = (mCollection("10").Total + mCollection("19").Total + mCollection("18").Total + mCollection("17").Total + mCollection("45").Total) / mTRABAJADOR.DiasTrabajados
                SdiPromedio = mTRABAJADOR.SueldoIntegrado

                '----------------------------
                Dim drP As DataRow() = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                ' Rows with FECHA up to now, sorted newest first, so drP(0) is the current rate
                ' set. The filter text comes from Now in the current culture. With no matching row
                ' every rate stays 0 and the computed total is 0.
                Dim dr As DataRow
                Dim cpt As Double
                Dim pdt As Double
                Dim crpt As Double
                Dim ivt As Double
                Dim cvt As Double
                Dim cvst As Integer
                Dim ivst As Integer
                If drP.Length > 0 Then
                    dr = drP(0)
                    ' A null rate column is read as 0, which removes that component from the sum.
                    cpt = IIf(Not IsDBNull(dr("cpt")), dr("cpt"), 0)
                    pdt = IIf(Not IsDBNull(dr("pdt")), dr("pdt"), 0)
                    crpt = IIf(Not IsDBNull(dr("crpt")), dr("crpt"), 0)
                    ivt = IIf(Not IsDBNull(dr("ivt")), dr("ivt"), 0)
                    cvt = IIf(Not IsDBNull(dr("cvt")), dr("cvt"), 0)
                    cvst = IIf(Not IsDBNull(dr("cvst")), dr("cvst"), 0)
                    ivst = IIf(Not IsDBNull(dr("ivst")), dr("ivst"), 0)
                End If

                Dim CESANTIA As Double
                Dim PATRONAL As Double = 0
                Dim PATRONAL2 As Double = 0
                Dim PATRONAL3 As Double = 0
                Dim PATRONAL4 As Double = 0
                '----SE DEJA COMO ESTA
                'Ya que se manejaran las incapacidades y ausentismos de manera diferente en nuevos calculos
                CESANTIA = (SdiPromedio - (SueldLimit * 3)) * (cpt / 100) * (DiasPagados + DiasPagados2 - (DiasIncapacidad + DiasAusen + DiasAusen2))
                ' CESANTIA only taxes SDI above three times the limit. Example: SDI 500, limit
                ' 100, cpt 0.4 and 30 effective days give 200 × 0.004 × 30 = 24. Below the
                ' threshold the result is negative and is clamped to 0.
                If CESANTIA < 0 Then CESANTIA = 0
                ' These two rates apply to the full SDI over the same effective days as CESANTIA,
                ' which exclude incapacity and absence days.
                PATRONAL = (SdiPromedio) * (pdt / 100) * (DiasPagados + DiasPagados2 - (DiasIncapacidad + DiasAusen + DiasAusen2))
                PATRONAL2 = (SdiPromedio) * (crpt / 100) * (DiasPagados + DiasPagados2 - (DiasIncapacidad + DiasAusen + DiasAusen2))

                '-----IDENTIFICAMOS SI NECESITO RECUPERAR PATRONALES PRIMERO CASO--------
                If mTRABAJADOR.SueldoIntegrado >= (ivst * SueldLimit) Then
                    ' The SDI is capped at ivst times the limit, e.g. ivst 25 and limit 100 cap it
                    ' at 2500. This component and the next also subtract DiasNoPagados from the
                    ' days.
                    PATRONAL3 = (SueldLimit * ivst) * (ivt / 100) * (DiasPagados + DiasPagados2 - (DiasIncapacidad + DiasAusen + DiasAusen2 + DiasNoPagados))
                Else
                    PATRONAL3 = (mTRABAJADOR.SueldoIntegrado) * (ivt / 100) * (DiasPagados + DiasPagados2 - (DiasIncapacidad + DiasAusen + DiasAusen2 + DiasNoPagados))
                End If
                ' Same cap logic as above, using cvst and the cvt rate.
                If mTRABAJADOR.SueldoIntegrado >= (cvst * SueldLimit) Then
                    PATRONAL4 = (SueldLimit * cvst) * (cvt / 100) * (DiasPagados + DiasPagados2 - (DiasIncapacidad + DiasAusen + DiasAusen2 + DiasNoPagados))
                Else
                    PATRONAL4 = (mTRABAJADOR.SueldoIntegrado) * (cvt / 100) * (DiasPagados + DiasPagados2 - (DiasIncapacidad + DiasAusen + DiasAusen2 + DiasNoPagados))
                End If
                If CESANTIA < 0 Then CESANTIA = 0

                Concepto.Total = CESANTIA + PATRONAL + PATRONAL2 + PATRONAL3 + PATRONAL4
                ' Workers earning at most the minimum daily wage pay nothing. This check always
                ' uses SalarioMinimoDf, even when AplicaUma selected the UMA.
                If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then Concepto.Total = 0
                '------------------------------------

            End If
        Catch ex As Exception
            MessageBox.Show("d_52_Imss : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured value takes the first nonzero of Cap1, Cap2, Cap3, or 0 if all are zero.
    ''' Otherwise the total becomes 45 plus 45A when either is positive. If neither is positive, the
    ''' existing Total is left as is.
    ''' </summary>
    Public Function d_53_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Concepto As CLS_CONCEPTO = mCONCEPTOS("53")
            With Concepto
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
                ElseIf mCONCEPTOS("45").Total > 0 Or mCONCEPTOS("45A").Total > 0 Then
                    .Total = mCONCEPTOS("45").Total + mCONCEPTOS("45A").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_ValesDespensa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured value copies Cap1. Otherwise the total is set to 1 when 45 is positive, and left
    ''' unchanged if not.
    ''' </summary>
    Public Function d_53A_ComplementoValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Concepto As CLS_CONCEPTO = mCONCEPTOS("53A")
            With Concepto
                If .Capturado Then
                    .Total = .Cap1
                ElseIf mCONCEPTOS("45").Total > 0 Then
                    .Total = 1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53A_ComplementoValesDespensa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Mirrors concept 42 into both 54 and 54A and adds that amount to each Saldo. Saldo is only
    ''' accumulated on the uncaptured path, and calling twice adds twice. A captured zero Cap1
    ''' leaves both totals unchanged.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If vC("54").Capturado Then
                If vC("54").Cap1 <> 0 Then
                    vC("54").Total = vC("54").Cap1
                    vC("54A").Total = vC("54").Cap1
                End If
            Else
                vC("54").Total = vC("42").Total
                vC("54A").Total = vC("42").Total
                '---SALDOS 
                vC("54").Saldo = vC("54").Saldo + vC("54").Total
                ' 54A's balance is accumulated independently of 54's, from its own Total.
                vC("54A").Saldo = vC("54A").Saldo + vC("54A").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only acts when captured: Cap1 becomes the total, or 0 when Cap1 is 0. An uncaptured 54B
    ''' keeps whatever Total it already had.
    ''' </summary>
    Public Function d_54B_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS("54B").Capturado Then
                If mCONCEPTOS("54B").Cap1 <> 0 Then
                    mCONCEPTOS("54B").Total = mCONCEPTOS("54B").Cap1
                Else
                    mCONCEPTOS("54B").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54B_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unlike 54B, this always writes: Cap1 when captured, 0 otherwise.
    ''' </summary>
    Public Function d_54D_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            If mCONCEPTOS("54D").Capturado Then
                mCONCEPTOS("54D").Total = mCONCEPTOS("54D").Cap1
            Else
                mCONCEPTOS("54D").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("d_54D_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rule as 54D: Cap1 when captured, otherwise explicitly 0.
    ''' </summary>
    Public Function d_54E_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            If mCONCEPTOS("54E").Capturado Then
                mCONCEPTOS("54E").Total = mCONCEPTOS("54E").Cap1
            Else
                mCONCEPTOS("54E").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("d_54E_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured pension takes Cap1. Otherwise it loads the worker's basic kardex and delegates to
    ''' CalculaPensionAlimenticia. That call gets the company, worker, payroll type and period keys
    ''' plus PERC, tax, 51A, 52 and NOGR totals. The tax and IMSS concepts must therefore already be
    ''' computed when this runs.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vTR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vP As CLS_PERIODO = mPERIODO


            If vC("55").Capturado Then
                vC("55").Total = vC("55").Cap1
            Else
                vTR.LoadKardexBasico()

                'Por tipo de calculo de ISPT... 
                Dim VSUELDO As Double = vC("51").Total + vC("51B").Total
                ' The tax passed in is 51 plus 51B, so the bonus tax from the 51B methods reduces
                ' the base alongside regular tax.
                vC("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(vTR.ClaveCompania, vTR.Clave, vP.TipoNomina, vP.Clave,
                                                                        vC("PERC").Total, VSUELDO, vC("51A").Total,
                                                                        vC("52").Total, 0, 0, 0, 0, 0, 0, vC("NOGR").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

End Class
