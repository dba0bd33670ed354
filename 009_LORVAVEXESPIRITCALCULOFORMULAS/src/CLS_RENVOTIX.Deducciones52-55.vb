' Computes the payroll deduction concepts 52 through 55 for one worker and period, reading and
' writing amounts in a shared concept collection keyed by concept code. Each method first honours
' a value entered by hand (Capturado with Cap1, and for 52 also Cap2 and Cap3), otherwise derives
' the Total from other concepts, the period, the worker and global parameters. Several methods
' read totals that other methods write, so call order matters: 45 before 53, 53 before 53D, 42
' before 54, and 51, 51A, 51B, 51C and 52 before 55. Errors are caught inside each method and
' shown in a message box, so the caller sees no exception and totals keep whatever was written
' before the failure.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.MOD_FORMULAS

Partial Public Class CLS_RENVOTIX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes the social security deduction (concept 52) from the worker's integrated daily
    ''' salary, the counted days in the period and the latest rate row in dbPORCIMSS, and also
    ''' writes the CVT plus IVT share into 52A.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal operacion As String)
        Dim colCONCEPTOS As CLS_CONCEPTO, cTRABAJADOR As CLS_TRABAJADORc, colCONTEOS As CLS_COLLECTION_CONCEPTOS, colMANUALES As CLS_COLLECTION_CONCEPTOS
        Dim SDIMSS As Double
        Try
            colCONTEOS = mCONCEPTOS
            cTRABAJADOR = mTRABAJADOR
            colMANUALES = mANUALES
            Dim uma As Double, sm As Double
            Dim diasixMes As Integer
            Dim EXD As Double, PRD As Double, GMD As Double, RST As Double, CVT As Double, IVT As Double
            Dim cPorcIMSS As Double, pPorcIMSS As Double, tPorcentrab As Double, porcCVT As Double, porcIVT As Double
            Dim cvst As Integer, ivst As Integer
            Dim IMSS As Double, VEJEZ As Double, VEJ As Double, Retiro As Double, CYV As Double
            Dim dEMSS As Integer, dEV As Integer, dEMSSRET As Integer, dEVTOTRAB As Integer, dEMSSRETTOTRAB As Integer
            Dim demax As Integer
            Dim diasPagIMSS As Integer
            ' When concept 52 has AplicaUma set to "SI" the reference daily amount is the UMA,
            ' otherwise the minimum daily wage; it scales the excess threshold and the CVT and IVT
            ' caps.
            uma = IIf(colCONTEOS.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            sm = IIf(colCONTEOS.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim diasMes As Integer
            ' Days in the calendar month of the period's start date; used only to decide whether a
            ' 31st day is added.
            diasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim cAUSENTISMO As Integer
            cAUSENTISMO = colMANUALES.Item("DAUS").AcumuladoMensual
            cAUSENTISMO = cAUSENTISMO - (colMANUALES.Item("DINCAP").AcumuladoMensual + colMANUALES.Item("DIASM").AcumuladoMensual + colMANUALES.Item("DIAST").AcumuladoMensual)

            If diasPagIMSS >= 7 Then
                cAUSENTISMO = cAUSENTISMO - 7
            Else
                cAUSENTISMO = 0
            End If

            Dim ausentismo As Integer
            ' Absence days in this period net of incapacity and the DIASM and DIAST days, e.g.
            ' DAUS 3, DINCAP 1, DIASM 0, DIAST 0 gives 2.
            ausentismo = colCONTEOS.Item("DAUS").Total
            ausentismo = ausentismo - (colCONTEOS.Item("DINCAP").Total + colCONTEOS.Item("DIASM").Total + colCONTEOS.Item("DIAST").Total)

            Dim DiasCotizado As Integer
            DiasCotizado = cAUSENTISMO + ausentismo
            DiasCotizado = IIf(DiasCotizado < 0, 0, DiasCotizado)

            ' Base day count is current plus pending days (DVIG + DPEND).
            demax = colCONTEOS.Item("DVIG").Total + colCONTEOS.Item("DPEND").Total
            Dim dits As Integer
            dits = 0
            ' Adds one day only when the month has 31 days, the period category starts with Q or
            ' M, the period closes the month, the worker's factor is "C", PagoConfianza is on and
            ' the operation is "N"; every condition must hold.
            If diasMes = 31 And
                  ((Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And
                   (mPERIODO.IsMesFin = True) And (cTRABAJADOR.CategoriaFactor = "C") And
                    gPARAMS02.PagoConfianza = True And (operacion = "N")) Then
                dits = 1
            End If


            colCONCEPTOS = mCONCEPTOS.Item("52") 'Cotización IMSS.

            demax = demax + dits

            ' The three employer-side day counts are identical: base days minus incapacity, DIASM
            ' and DIAST, e.g. DVIG 15, DPEND 0, dits 1, DINCAP 2 gives 14.
            dEMSS = demax - (colCONTEOS.Item("DINCAP").Total + colCONTEOS.Item("DIASM").Total + colCONTEOS.Item("DIAST").Total)

            dEV = demax - (colCONTEOS.Item("DINCAP").Total + colCONTEOS.Item("DIASM").Total + colCONTEOS.Item("DIAST").Total)

            dEMSSRET = demax - (colCONTEOS.Item("DINCAP").Total + colCONTEOS.Item("DIASM").Total + colCONTEOS.Item("DIAST").Total)

            ' The two worker-side day counts also subtract absences, so with the numbers above and
            ' ausentismo 1 they come to 13.
            dEVTOTRAB = demax - ausentismo - (colCONTEOS.Item("DINCAP").Total + colCONTEOS.Item("DIASM").Total + colCONTEOS.Item("DIAST").Total)

            dEMSSRETTOTRAB = demax - ausentismo - (colCONTEOS.Item("DINCAP").Total + colCONTEOS.Item("DIASM").Total + colCONTEOS.Item("DIAST").Total)

            ' Negative day counts are clamped to zero so no piece of the deduction can turn
            ' negative through its day factor.
            dEMSS = IIf(dEMSS < 0, 0, dEMSS)
            dEV = IIf(dEV < 0, 0, dEV)
            dEMSSRET = IIf(dEMSSRET < 0, 0, dEMSSRET)
            dEVTOTRAB = IIf(dEVTOTRAB < 0, 0, dEVTOTRAB)
            dEMSSRETTOTRAB = IIf(dEMSSRETTOTRAB < 0, 0, dEMSSRETTOTRAB)

            ' A captured amount replaces the calculation: the first non-zero of Cap1, Cap2, Cap3
            ' wins, only Cap1 is also added to DNOM, and 52A is not touched on this path.
            If colCONCEPTOS.Capturado = True Then
                If colCONCEPTOS.Cap1 <> 0 Then
                    colCONCEPTOS.Total = colCONCEPTOS.Cap1
                    mCONCEPTOS.Item("DNOM").Total += colCONCEPTOS.Cap1
                ElseIf colCONCEPTOS.Cap2 <> 0 Then
                    colCONCEPTOS.Total = colCONCEPTOS.Cap2
                ElseIf colCONCEPTOS.Cap3 <> 0 Then
                    colCONCEPTOS.Total = colCONCEPTOS.Cap3

                Else
                    colCONCEPTOS.Total = 0
                End If
            Else

                ' Below the wage floor the deduction is zero and the method leaves before writing
                ' 52A, e.g. a minimum wage of 100 gives a floor of 104.52.
                If cTRABAJADOR.SueldoDiario < (gPARAMS02.SalarioMinimoDf * 1.0452) Then
                    colCONTEOS.Item("52").Total = 0
                    Exit Function
                End If

                Dim diasVAC As Double
                diasVAC = ((colCONTEOS.Item("DVAC").Total * colCONTEOS.Item("21").Total) + colCONTEOS.Item("30").Total) / 365

                Dim Integrado As Double
                Integrado = (colCONTEOS.Item("10").Total + colCONTEOS.Item("19").Total + colCONTEOS.Item("18").Total + colCONTEOS.Item("17").Total + colCONTEOS.Item("45").Total) / demax
                ' The worker's integrated daily salary is the base for every piece computed below.
                SDIMSS = cTRABAJADOR.SueldoIntegrado

                Dim SDIMSSBIM As Double

                Dim drPorcImss() As DataRow
                ' Rate rows dated up to the current moment are sorted newest first and only the
                ' first is used; with no matching row every rate stays 0 and so does the
                ' deduction.
                drPorcImss = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")

                If drPorcImss.Length > 0 Then
                    Dim oDATA As DataRow = drPorcImss(0)
                    ' A DBNull in any rate column is read as 0.
                    cPorcIMSS = CDbl(IIf(Not IsDBNull(oDATA.Item("cpt")), oDATA.Item("cpt"), 0))
                    pPorcIMSS = CDbl(IIf(Not IsDBNull(oDATA.Item("pdt")), oDATA.Item("pdt"), 0))
                    tPorcentrab = CDbl(IIf(Not IsDBNull(oDATA.Item("crpt")), oDATA.Item("crpt"), 0))
                    porcCVT = CDbl(IIf(Not IsDBNull(oDATA.Item("ivt")), oDATA.Item("ivt"), 0))
                    porcIVT = CDbl(IIf(Not IsDBNull(oDATA.Item("cvt")), oDATA.Item("cvt"), 0))
                    cvst = CInt(IIf(Not IsDBNull(oDATA.Item("cvst")), oDATA.Item("cvst"), 0))
                    ivst = CInt(IIf(Not IsDBNull(oDATA.Item("ivst")), oDATA.Item("ivst"), 0))
                End If

                ' Only the part of the salary above three reference amounts is charged, e.g.
                ' SDIMSS 400, uma 100, rate 1.1 and 14 days gives (400 − 300) × 0.011 × 14 = 15.4;
                ' a salary under the threshold gives 0.
                EXD = (SDIMSS - (uma * 3)) * (cPorcIMSS / 100) * dEMSS
                If EXD < 0 Then EXD = 0

                ' PRD and GMD apply their rates to the whole salary, each over its own day count.
                PRD = SDIMSS * (pPorcIMSS / 100) * dEV

                GMD = SDIMSS * (tPorcentrab / 100) * dEMSSRET

                ' The CVT base is capped at ivst reference amounts, e.g. ivst 25 and uma 100 cap
                ' it at 2500, so a salary of 3000 is charged as 2500.
                If cTRABAJADOR.SueldoIntegrado >= (ivst * uma) Then
                    CVT = ((uma * ivst) * (porcCVT / 100)) * dEVTOTRAB
                Else
                    CVT = (cTRABAJADOR.SueldoIntegrado * (porcCVT / 100)) * dEVTOTRAB
                End If

                ' The IVT base is capped the same way, using cvst as the multiple.
                If cTRABAJADOR.SueldoIntegrado >= (cvst * uma) Then
                    IVT = ((uma * cvst) * (porcIVT / 100)) * dEMSSRETTOTRAB
                Else
                    IVT = (cTRABAJADOR.SueldoIntegrado * (porcIVT / 100)) * dEMSSRETTOTRAB
                End If

                If EXD < 0 Then EXD = 0

                ' Concept 52 holds the sum of all five pieces while 52A keeps only the CVT plus
                ' IVT part, which d_52A_IMSS_CESENTIA_VEJEZ_ later keeps unless 52A is captured.
                colCONTEOS.Item("52").Total = EXD + PRD + GMD + CVT + IVT
                colCONTEOS.Item("52A").Total = CVT + IVT

            End If
        Catch exc As Exception
            MessageBox.Show("d_52_IMSS_ : " & exc.Message)
        End Try

    End Function
    ''' <summary>
    ''' Variant of the concept 52 routine with no operation argument, a different extra-day rule and
    ''' different day counts.
    ''' </summary>
    Public Function d_52_Imss_Especial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim colCONCEPTOS As CLS_CONCEPTO, cTRABAJADOR As CLS_TRABAJADORc, colCONTEOS As CLS_COLLECTION_CONCEPTOS, colMANUALES As CLS_COLLECTION_CONCEPTOS
        Dim SDIMSS As Double
        Try
            colCONTEOS = mCONCEPTOS
            cTRABAJADOR = mTRABAJADOR
            colMANUALES = mANUALES
            Dim uma As Double, sm As Double

            ' The reference amount is chosen by the same AplicaUma rule as in d_52_Imss.
            uma = IIf(colCONTEOS.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            sm = IIf(colCONTEOS.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim diasMes As Integer
            diasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim cAUSENTISMO As Integer
            cAUSENTISMO = colMANUALES.Item("DAUS").AcumuladoMensual
            cAUSENTISMO = cAUSENTISMO - (colMANUALES.Item("DINCAP").AcumuladoMensual + colMANUALES.Item("DIASM").AcumuladoMensual + colMANUALES.Item("DIAST").AcumuladoMensual)


            Dim diasPagIMSS As Integer

            If diasPagIMSS >= 7 Then
                cAUSENTISMO = cAUSENTISMO - 7
            Else
                cAUSENTISMO = 0
            End If

            Dim ausentismo As Integer
            ausentismo = colCONTEOS.Item("DAUS").Total
            ausentismo = ausentismo - (colCONTEOS.Item("DINCAP").Total + colCONTEOS.Item("DIASM").Total + colCONTEOS.Item("DIAST").Total)

            Dim DiasCotizado As Integer
            DiasCotizado = cAUSENTISMO + ausentismo
            DiasCotizado = IIf(DiasCotizado < 0, 0, DiasCotizado)

            Dim demax As Integer
            demax = colCONTEOS.Item("DVIG").Total + colCONTEOS.Item("DPEND").Total

            Dim dits As Integer
            dits = 0
            ' The extra day here requires a category starting with Q only, and tests the first
            ' letter of the trimmed TipoTrabajador instead of CategoriaFactor.
            If diasMes = 31 And
                Mid(mPERIODO.Categoria, 1, 1) = "Q" And (mPERIODO.IsMesFin = True) And
                Mid(cTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                dits = 1
            End If


            colCONCEPTOS = mCONCEPTOS.Item("52") 'Cotización IMSS.

            Dim dEMSS As Integer, dEV As Integer, dEMSSRET As Integer, dEVTOTRAB As Integer, dEMSSRETTOTRAB As Integer

            ' Unlike d_52_Imss, the employer-side counts add absences and the extra day, e.g.
            ' demax 15, ausentismo 2, DINCAP 1, dits 1 gives 17.
            dEMSS = demax + ausentismo - (colCONTEOS.Item("DINCAP").Total + colCONTEOS.Item("DIASM").Total + colCONTEOS.Item("DIAST").Total) + dits

            dEV = demax + ausentismo - (colCONTEOS.Item("DINCAP").Total + colCONTEOS.Item("DIASM").Total + colCONTEOS.Item("DIAST").Total) + dits

            dEMSSRET = demax + ausentismo - (colCONTEOS.Item("DINCAP").Total + colCONTEOS.Item("DIASM").Total + colCONTEOS.Item("DIAST").Total) + dits

            ' Worker-side counts leave absences out but still add the extra day.
            dEVTOTRAB = demax - (colCONTEOS.Item("DINCAP").Total + colCONTEOS.Item("DIASM").Total + colCONTEOS.Item("DIAST").Total) + dits

            dEMSSRETTOTRAB = demax - (colCONTEOS.Item("DINCAP").Total + colCONTEOS.Item("DIASM").Total + colCONTEOS.Item("DIAST").Total) + dits

            dEMSS = IIf(dEMSS < 0, 0, dEMSS)
            dEV = IIf(dEV < 0, 0, dEV)
            dEMSSRET = IIf(dEMSSRET < 0, 0, dEMSSRET)
            dEVTOTRAB = IIf(dEVTOTRAB < 0, 0, dEVTOTRAB)
            dEMSSRETTOTRAB = IIf(dEMSSRETTOTRAB < 0, 0, dEMSSRETTOTRAB)

            ' The captured value is applied with the same precedence as in d_52_Imss, and only
            ' Cap1 adds to DNOM.
            If colCONCEPTOS.Capturado = True Then
                If colCONCEPTOS.Cap1 <> 0 Then
                    colCONCEPTOS.Total = colCONCEPTOS.Cap1
                    mCONCEPTOS.Item("DNOM").Total += colCONCEPTOS.Cap1
                ElseIf colCONCEPTOS.Cap2 <> 0 Then
                    colCONCEPTOS.Total = colCONCEPTOS.Cap2
                ElseIf colCONCEPTOS.Cap3 <> 0 Then
                    colCONCEPTOS.Total = colCONCEPTOS.Cap3

                Else
                    colCONCEPTOS.Total = 0
                End If
            End If
        Catch exc As Exception
            MessageBox.Show("d_52_IMSS_ : " & exc.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured 52A replaces the CVT plus IVT amount written by d_52_Imss; if d_52_Imss runs
    ''' after this method, its value overwrites the captured one.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("52A").Capturado Then
                    .Item("52A").Total = .Item("52A").Cap1
                End If
                ' The exempt and taxable parts are always zeroed, captured or not.
                .Item("52A").Exento = 0
                .Item("52A").Gravado = 0
            End With
        Catch exc As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 52D is copied into Total; otherwise Total stays as it was, and the exempt and
    ''' taxable parts are always zeroed.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("52D").Capturado Then
                    .Item("52D").Total = .Item("52D").Cap1
                End If
                .Item("52D").Exento = 0
                .Item("52D").Gravado = 0
            End With
        Catch exc As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured amount is written to both 53 and 45; otherwise 53 copies 45's Total, which must
    ''' already be computed.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                    .Item("45").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch exc As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 53A is copied into Total, and the exempt and taxable parts are always zeroed.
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
        Catch exc As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 53B is written; otherwise Total is left unchanged and, unlike 53A, Exento
    ''' and Gravado are not reset.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53B").Capturado Then
                    .Item("53B").Total = .Item("53B").Cap1
                End If
            End With
        Catch exc As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured 53C is written; otherwise its Total is left unchanged.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53C").Capturado Then
                    .Item("53C").Total = .Item("53C").Cap1
                End If
            End With
        Catch exc As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & exc.Message)
        End Try
    End Function
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53D").Capturado Then
                    .Item("53D").Total = .Item("53D").Cap1
                Else
                    ' Without a captured value, 53D is one thousandth of 53's Total, e.g. 1000
                    ' gives 1, so 53 must be computed first.
                    .Item("53D").Total = .Item("53").Total * 0.001
                End If
            End With
        Catch exc As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Keeps 54 and 54A equal, taking the amount from a captured Cap1 or from concept 42.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("54").Capturado Then
                    ' A captured Cap1 of zero leaves both 54 and 54A unchanged.
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                    ' TipoNomina 6 forces both totals to zero even though 42 was copied just
                    ' before, e.g. 42 at 500 still leaves 0.
                    If mPERIODO.TipoNomina = 6 Then
                        .Item("54").Total = 0
                        .Item("54A").Total = 0
                    End If
                End If
            End With

        Catch exc As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & exc.Message)
        End Try
    End Function
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("54D").Capturado Then
                    .Item("54D").Total = .Item("54D").Cap1
                End If
            End With
        Catch exc As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 55 is taken as is; otherwise the amount comes from
    ''' CLS_CONCEPTO.CalculaPensionAlimenticia using totals computed earlier in the run.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("55").Capturado Then
                    .Item("55").Total = .Item("55").Cap1
                Else
                    Dim IMSS As Double
                    ' The IMSS figure passed on is the sum of 51, 51B and 51C, e.g. 100 + 20 + 5 =
                    ' 125; 51A is passed separately.
                    IMSS = .Item("51").Total + .Item("51B").Total + .Item("51C").Total
                    ' The worker's basic kardex is loaded before the calculation that uses the
                    ' worker's company and key.
                    mTRABAJADOR.LoadKardexBasico()
                    ' Passes PERC, the IMSS sum, 51A, 52 and NOGR with six zero arguments between
                    ' them, so concept 52 must already be final.
                    .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, CStr(mPERIODO.TipoNomina), mPERIODO.Clave, .Item("PERC").Total, IMSS, .Item("51A").Total, .Item("52").Total, 0, 0, 0, 0, 0, 0, .Item("NOGR").Total)
                End If
            End With
        Catch exc As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & exc.Message)
        End Try
    End Function

End Class
