' Computes payroll deduction concepts keyed "52" through "56B" for one worker and period, writing
' Total, Exento and Gravado into entries of the concept collection passed in rather than returning
' a value. Each method first honours a captured amount (Capturado with Cap1, or the first nonzero
' of Cap1 to Cap3). Otherwise it derives the amount from other concepts, worker fields, gPARAMS02
' and global DataTables. Several formulas read totals that others write ("52" writes "52A", "53"
' reads "45", "53D" reads "53", "54" reads "42", "55" reads "52" and the "51" group), so callers
' must fill those concepts first. Every exception is shown in a message box and swallowed, so
' totals written before the failure remain.
Imports LORVAVEX.ESPIRIT
Imports System.Windows.Forms
Imports ConsoftCore.v5._2._5._2
Imports ProcnasaCore.v5._2._5._2
Imports ConsoftLogic.v5._2._5._2

Partial Public Class CLS_CRYSTAL_NORVALIX_032
    Implements I_FORMULARIO


    ''' <summary>
    ''' Builds "52" as the sum of five rate times base times days products and stores the two capped
    ''' ones in "52A". A captured value wins. Otherwise a worker whose SueldoDiario does not exceed
    ''' gPARAMS02.SalarioMinimoDf gets 0. operacion only takes part in the extra-day test below.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, operacion As String)
        Try

            Dim tmpCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim tmpTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim tmpANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            ' The reference wage is the UMA daily value when concept "52" has AplicaUma "SI",
            ' otherwise the minimum wage. It is used as a daily multiplier in every threshold
            ' below.
            Dim SM_MENSUAL As Double = IIf(tmpCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim UMA_DIARIO As Double = IIf(tmpCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' The calendar length of the month containing the period start, e.g. 31 for any
            ' January start. It only feeds the 31-day test for the extra day.
            Dim DiasMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            Dim DiasTrab_m As Integer = 0

            ' Month-to-date worked days start from the accumulated "DAUS" and drop the accumulated
            ' "DINCAP", "DIASM" and "DIAST" days.
            DiasTrab_m = tmpANUALES("DAUS").AcumuladoMensual

            DiasTrab_m = DiasTrab_m - (tmpANUALES("DINCAP").AcumuladoMensual + tmpANUALES("DIASM").AcumuladoMensual + tmpANUALES("DIAST").AcumuladoMensual)

            Dim Dia As Integer
            If Dia >= 7 Then
                DiasTrab_m = DiasTrab_m - 7
            Else
                DiasTrab_m = 0
            End If

            ' Period worked days are this period's "DAUS" total minus the same three absence
            ' concepts. For example, 15 minus 2 incapacity days gives 13.
            Dim DiasTrab_p As Integer = tmpCONCEPTOS("DAUS").Total

            DiasTrab_p = DiasTrab_p - (tmpCONCEPTOS("DINCAP").Total + tmpCONCEPTOS("DIASM").Total + tmpCONCEPTOS("DIAST").Total)

            Dim DiasTrab_T As Integer = DiasTrab_m + DiasTrab_p
            DiasTrab_T = IIf(DiasTrab_T < 0, 0, DiasTrab_T)

            ' Vigentes_Pend is the base day count for every contribution: the "DVIG" plus "DPEND"
            ' totals, possibly raised by one just below.
            Dim Vigentes_Pend As Integer = tmpCONCEPTOS("DVIG").Total + tmpCONCEPTOS("DPEND").Total

            Dim Pago_CONF_Ordinario As Integer = 0
            ' One extra day is added only when all of these hold: the month has 31 days, the
            ' period category starts with "Q" or "M", the period closes the month, CategoriaFactor
            ' is "C", gPARAMS02.PagoConfianza is on and operacion is "N". A half-month ending 31
            ' January with "DVIG" 15 then gives 16 base days.
            If DiasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And
                mPERIODO.IsMesFin = True And tmpTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True And operacion = "N" Then

                Pago_CONF_Ordinario = 1

            End If

            Dim concepto_52 = mCONCEPTOS("52")

            Vigentes_Pend = Vigentes_Pend + Pago_CONF_Ordinario

            ' The three series 1 day counts are all the base days minus the absence days. For
            ' example, 16 base days with 2 incapacity days gives 14.
            Dim DIAS_IMSS_PAT_S1_ACUM As Integer = Vigentes_Pend - (tmpCONCEPTOS("DINCAP").Total + tmpCONCEPTOS("DIASM").Total + tmpCONCEPTOS("DIAST").Total)

            Dim DIAS_CV_S1_ACUM As Integer = Vigentes_Pend - (tmpCONCEPTOS("DINCAP").Total + tmpCONCEPTOS("DIASM").Total + tmpCONCEPTOS("DIAST").Total)

            Dim DIAS_RT_S1_ACUM As Integer = Vigentes_Pend - (tmpCONCEPTOS("DINCAP").Total + tmpCONCEPTOS("DIASM").Total + tmpCONCEPTOS("DIAST").Total)

            ' The series 2 counts also subtract DiasTrab_p. With 16 base days, "DAUS" 15 and 2
            ' absence days, DiasTrab_p is 13 and this count is 16 - 13 - 2 = 1.
            Dim DIAS_IMSS_PAT_S2_ACUM As Integer = Vigentes_Pend - DiasTrab_p - (tmpCONCEPTOS("DINCAP").Total + tmpCONCEPTOS("DIASM").Total + tmpCONCEPTOS("DIAST").Total)

            Dim DIAS_CV_S2_ACUM As Integer = Vigentes_Pend - DiasTrab_p - (tmpCONCEPTOS("DINCAP").Total + tmpCONCEPTOS("DIASM").Total + tmpCONCEPTOS("DIAST").Total)

            'Ajustar Dias
            DIAS_IMSS_PAT_S1_ACUM = IIf(DIAS_IMSS_PAT_S1_ACUM < 0, 0, DIAS_IMSS_PAT_S1_ACUM)
            DIAS_CV_S1_ACUM = IIf(DIAS_CV_S1_ACUM < 0, 0, DIAS_CV_S1_ACUM)
            DIAS_RT_S1_ACUM = IIf(DIAS_RT_S1_ACUM < 0, 0, DIAS_RT_S1_ACUM)
            DIAS_IMSS_PAT_S2_ACUM = IIf(DIAS_IMSS_PAT_S2_ACUM < 0, 0, DIAS_IMSS_PAT_S2_ACUM)
            DIAS_CV_S2_ACUM = IIf(DIAS_CV_S2_ACUM < 0, 0, DIAS_CV_S2_ACUM)

            ' A captured value takes the first nonzero of Cap1, Cap2 and Cap3 in that order, and 0
            ' when all are zero. "52A" is not written in this branch.
            If concepto_52.Capturado Then
                If concepto_52.Cap1 <> 0 Then
                    concepto_52.Total = concepto_52.Cap1
                ElseIf concepto_52.Cap2 <> 0 Then
                    concepto_52.Total = concepto_52.Cap2
                ElseIf concepto_52.Cap3 <> 0 Then
                    concepto_52.Total = concepto_52.Cap3
                Else
                    concepto_52.Total = 0
                End If
            Else

                ' At or below the minimum wage the total is zero, and "52A" keeps whatever value
                ' it already held.
                If tmpTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    tmpCONCEPTOS("52").Total = 0

                Else
                    Dim promedio_diario = ((tmpCONCEPTOS("DVAC").Total * tmpCONCEPTOS("21").Total) + tmpCONCEPTOS("30").Total) / 365

                    Dim POR_DIA = (((tmpCONCEPTOS("10").Total + tmpCONCEPTOS("19").Total + tmpCONCEPTOS("18").Total + tmpCONCEPTOS("17").Total + tmpCONCEPTOS("45").Total) / Vigentes_Pend))

                    ' The contribution base is SueldoIntegrado, which is multiplied by day counts
                    ' below and so is used as a daily amount.
                    Dim baseCotizacion As Double = tmpTRABAJADOR.SueldoIntegrado

                    Dim tmpCPT As Double
                    Dim tmpPDT As Double
                    Dim tmpCRPT As Double
                    Dim tmpIVT As Double
                    Dim tmpCVT As Double

                    Dim tmpCVST As Integer
                    Dim tmpIVST As Integer

                    ' Takes the rate set from dbPORCIMSS whose FECHA is not later than the current
                    ' clock, newest first, so row(0) is the set in force now, not at the period
                    ' date. Null columns read as 0. If no row matches, every rate stays 0 and the
                    ' computed total is 0.
                    Dim row() As System.Data.DataRow = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")

                    Dim MyRow As System.Data.DataRow
                    If row.Length > 0 Then

                        MyRow = row(0)

                        tmpCPT = IIf(Not IsDBNull(MyRow.Item("cpt")), MyRow.Item("cpt"), 0)
                        tmpPDT = IIf(Not IsDBNull(MyRow.Item("pdt")), MyRow.Item("pdt"), 0)
                        tmpCRPT = IIf(Not IsDBNull(MyRow.Item("crpt")), MyRow.Item("crpt"), 0)
                        tmpIVT = IIf(Not IsDBNull(MyRow.Item("ivt")), MyRow.Item("ivt"), 0)
                        tmpCVT = IIf(Not IsDBNull(MyRow.Item("cvt")), MyRow.Item("cvt"), 0)
                        ' cvst and ivst are whole multiples of the reference wage. They cap the
                        ' base for the two series 2 amounts.
                        tmpCVST = IIf(Not IsDBNull(MyRow.Item("cvst")), MyRow.Item("cvst"), 0)
                        tmpIVST = IIf(Not IsDBNull(MyRow.Item("ivst")), MyRow.Item("ivst"), 0)

                    End If

                    ' Only the part of the base above three reference wages is charged at cpt
                    ' percent, and a negative result is clipped to 0. With base 500, reference
                    ' 100, cpt 0.4 and 14 days: (500 - 300) * 0.004 * 14 = 11.2.
                    Dim sT1 As Double = (baseCotizacion - SM_MENSUAL * 3) * (tmpCPT / 100) * DIAS_IMSS_PAT_S1_ACUM
                    If sT1 < 0 Then
                        sT1 = 0
                    End If

                    ' CESANTIA
                    Dim sC1 As Double = baseCotizacion * (tmpPDT / 100) * DIAS_CV_S1_ACUM

                    ' Riesgos de trabajo
                    Dim sR1 As Double = baseCotizacion * (tmpCRPT / 100) * DIAS_RT_S1_ACUM

                    ' IVS1 and CVS1 apply their percent to the base, capped at the multiple from
                    ' the table, over the series 2 days. For CVS1 the cap is also checked against
                    ' SueldoIntegrado.
                    Dim IVS1 As Double
                    ' With reference 100 and ivst 25 the cap is 2500. A base of 500 stays below it
                    ' and is charged in full, while a base of 3000 is charged as 2500.
                    If tmpTRABAJADOR.SueldoIntegrado >= (tmpIVST * SM_MENSUAL) Then
                        IVS1 = SM_MENSUAL * tmpIVST * (tmpIVT / 100) * DIAS_IMSS_PAT_S2_ACUM
                    Else
                        IVS1 = tmpTRABAJADOR.SueldoIntegrado * (tmpIVT / 100) * DIAS_IMSS_PAT_S2_ACUM
                    End If

                    Dim CVS1 As Double
                    If tmpTRABAJADOR.SueldoIntegrado >= (tmpCVST * SM_MENSUAL) Then
                        CVS1 = SM_MENSUAL * tmpCVST * (tmpCVT / 100) * DIAS_CV_S2_ACUM
                    Else
                        CVS1 = tmpTRABAJADOR.SueldoIntegrado * (tmpCVT / 100) * DIAS_CV_S2_ACUM
                    End If

                    '---CICLO 2---
                    If sT1 < 0 Then
                        sT1 = 0
                    End If

                    ' "52A" receives only the two capped series 2 amounts, so in this branch it is
                    ' always part of the "52" total.
                    tmpCONCEPTOS("52").Total = sT1 + sC1 + sR1 + IVS1 + CVS1

                    tmpCONCEPTOS("52A").Total = IVS1 + CVS1
                End If
            End If

        Catch ex As Exception
            ' A failing lookup or conversion ends the method here, and any totals already assigned
            ' are kept.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured Cap1 replaces whatever d_52_Imss wrote into "52A", so this must run after it for
    ''' the capture to stick. Exento and Gravado are zeroed in every case.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim tmpCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With tmpCONCEPTOS

                If .Item("52A").Capturado = True Then
                    .Item("52A").Total = .Item("52A").Cap1
                End If

                .Item("52A").Exento = 0
                .Item("52A").Gravado = 0

            End With


        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses a captured Cap1 when present and otherwise keeps the existing total. Exento and Gravado
    ''' are always zeroed.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim tmpCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With tmpCONCEPTOS

                If .Item("52D").Capturado = True Then
                    .Item("52D").Total = .Item("52D").Cap1
                End If

                .Item("52D").Exento = 0
                .Item("52D").Gravado = 0

            End With


        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Links "53" with "45" both ways. A captured Cap1 overwrites both totals, otherwise "53"
    ''' copies "45". Formulas reading "45" should therefore run after this one.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim tmpCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With tmpCONCEPTOS
                If .Item("53").Capturado = True Then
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
    ''' <summary>
    ''' Uses a captured Cap1 when present and otherwise keeps the existing total. Exento and Gravado
    ''' are always zeroed.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim tmpCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With tmpCONCEPTOS

                If .Item("53A").Capturado = True Then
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
    ''' Only a captured Cap1 changes the total. Unlike "53A", Exento and Gravado are left as they
    ''' are.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim tmpCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With tmpCONCEPTOS

                If .Item("53B").Capturado = True Then
                    .Item("53B").Total = .Item("53B").Cap1
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured Cap1 changes the total. Exento and Gravado are left as they are.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim tmpCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With tmpCONCEPTOS

                If .Item("53C").Capturado = True Then
                    .Item("53C").Total = .Item("53C").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses a captured Cap1, or for company "002" at month end with TipoFactor SPA, SNA or SMB,
    ''' 0.001 of the "53" total (1,200 gives 1.2). In any other case the total is untouched. "53"
    ''' must already be computed.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim tmpCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim tmpTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim tmpPERIODO As CLS_PERIODO = mPERIODO
            With tmpCONCEPTOS

                If .Item("53D").Capturado = True Then
                    .Item("53D").Total = .Item("53D").Cap1
                ElseIf tmpTRABAJADOR.ClaveCompania.Trim = "002" And tmpPERIODO.IsMesFin = True And
                    (tmpTRABAJADOR.TipoFactor.Trim = "SPA" Or tmpTRABAJADOR.TipoFactor.Trim = "SNA" Or tmpTRABAJADOR.TipoFactor.Trim = "SMB") Then

                    .Item("53D").Total = .Item("53").Total * 0.001

                End If
            End With


        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A capture with a nonzero Cap1 sets both "54" and "54A", while a capture with Cap1 zero
    ''' leaves both unchanged. Otherwise both copy "42", and TipoNomina 6 forces both to 0.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim tmpCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim tmpPERIODO As CLS_PERIODO = mPERIODO
            With tmpCONCEPTOS

                If .Item("54").Capturado = True Then
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                    If tmpPERIODO.TipoNomina = 6 Then
                        .Item("54").Total = 0
                        .Item("54A").Total = 0
                    End If
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured Cap1 changes the "54D" total.
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim tmpCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With tmpCONCEPTOS

                If .Item("54D").Capturado = True Then
                    .Item("54D").Total = .Item("54D").Cap1
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses a captured Cap1, or else delegates to CLS_CONCEPTO.CalculaPensionAlimenticia. It passes
    ''' the worker and period keys, "PERC", the "51" group sum, "51A", "52", six literal zeros and
    ''' "NOGR". All of those totals must be final before this runs.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim tmpTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim tmpCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim tmpPERIODO As CLS_PERIODO = mPERIODO

            With tmpCONCEPTOS

                If .Item("55").Capturado = True Then
                    .Item("55").Total = .Item("55").Cap1

                Else

                    Dim PERCEPCIONES_D = .Item("51").Total + .Item("51B").Total + .Item("51C").Total
                    ' Loads the worker's basic kardex before the calculation call that follows.
                    tmpTRABAJADOR.LoadKardexBasico()
                    .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(tmpTRABAJADOR.ClaveCompania, tmpTRABAJADOR.Clave, tmpPERIODO.TipoNomina, tmpPERIODO.Clave,
                                    .Item("PERC").Total, PERCEPCIONES_D, .Item("51A").Total, .Item("52").Total, 0, 0, 0, 0, 0, 0, .Item("NOGR").Total)

                End If
            End With


        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the "56" credit discount. A capture takes the first nonzero of Cap1 to Cap3.
    ''' Tipo_mov_infonavit 1 gives 0, credit types 1 to 4 are computed, and any other type leaves
    ''' the total unchanged.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Descuento_infonavit As Double = 0
            Dim PeriodoInfonavit As Double


            Dim tmpPERIODO As CLS_PERIODO = mPERIODO
            Dim tmpTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            Dim umadiario As Double

            ' DiasTrabajados is 30 for CategoriaFactor "C", otherwise the calendar month length.
            ' It divides the fixed type 2 amount: 3,100 over 31 days times 15 days gives 1,500.
            Dim DiasTrabajados As Double = IIf(tmpTRABAJADOR.CategoriaFactor.Trim = "C", 30, DateTime.DaysInMonth(tmpPERIODO.FechaInicial.Year, tmpPERIODO.FechaInicial.Month))

            Dim DobleCredito_Default As Integer = 0

            ' The same extra-day test as in d_52_Imss but without operacion. It adds one day to
            ' the non-proportional count.
            If DateTime.DaysInMonth(tmpPERIODO.FechaInicial.Year, tmpPERIODO.FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And
                mPERIODO.IsMesFin = True And tmpTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True Then

                DobleCredito_Default = 1

            End If

            With mCONCEPTOS("56")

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

                    If mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                        'en estos casos no se cobra de descuento por que no hay credito
                        .Total = 0
                    ElseIf mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then

                        ' Proportional mode starts from DiasCalculoInfonavit and subtracts one day
                        ' per absence or incapacity row. The count cannot fall below 0.
                        If mTRABAJADOR.InfonavitProporcional Then
                            PeriodoInfonavit = mTRABAJADOR.DiasCalculoInfonavit

                            Dim Faltas_del_mes As Integer

                            ' ****************************************************************************
                            'se buscan las faltas para realizar el proporcional del infonavit por faltas
                            Dim strWhere As String = "(cve146='" & tmpTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(tmpTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(tmpPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            ' Both filters match the trimmed worker key and dates from
                            ' FechaIniciaCredito to the period end, formatted dd/MM/yyyy. Absences
                            ' cover types F, O, P, R and S, and incapacities cover types I, M and
                            ' T. For example, 30 days less 2 absences and 1 incapacity gives 27.
                            Dim dtFALTAS() As DataRow = gdtFALTAS.Select(strWhere)
                            Faltas_del_mes = dtFALTAS.Length

                            strWhere = "(CLAVE_TRABAJADOR='" & tmpTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(tmpTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(tmpPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            Dim dtINCAPACIDADES() As DataRow = gdtINCAPACIDADES.Select(strWhere)

                            Faltas_del_mes += dtINCAPACIDADES.Length

                            PeriodoInfonavit = PeriodoInfonavit - Faltas_del_mes

                            ' ****************************************************************************
                            If PeriodoInfonavit <= 0 Then
                                'se actualiza el proporcional
                                PeriodoInfonavit = 0
                            End If
                        Else
                            ' Without proportional mode the days are the "DNOM", "DVAC", "DIASC",
                            ' "DPEND" and "SEPD" totals plus the extra day.
                            PeriodoInfonavit = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            PeriodoInfonavit = PeriodoInfonavit + DobleCredito_Default
                        End If

                        ' Types 1 and 4 charge a percentage of the salary. For grants up to the
                        ' cutoff date, a table percentage is chosen when ValorCredito is 20, 25 or
                        ' 30, otherwise ValorCredito itself is used. Later grants always use
                        ' ValorCredito.
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            'factor variable
                            If tmpTRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998") Then
                                'calcular el factor y buscar en la tabla el porcentaje
                                umadiario = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                ' Salary 500 over a reference of 100 gives factor 5. The match is
                                ' exclusive below and inclusive above, so the row from 4 to 5
                                ' matches. With no matching row, Descuento_infonavit stays 0 and
                                ' the total is 0.
                                Dim factor As Double = tmpTRABAJADOR.SueldoIntegrado / umadiario

                                Dim row() As System.Data.DataRow = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & factor & " AND Rango_superior >= " & factor)
                                If row.Length > 0 Then

                                    If tmpTRABAJADOR.ValorCredito = 20 Then
                                        Descuento_infonavit = row(0).Item("20%")
                                    ElseIf tmpTRABAJADOR.ValorCredito = 25 Then
                                        Descuento_infonavit = row(0).Item("25%")
                                    ElseIf tmpTRABAJADOR.ValorCredito = 30 Then
                                        Descuento_infonavit = row(0).Item("30%")

                                    Else
                                        Descuento_infonavit = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                Descuento_infonavit = mTRABAJADOR.ValorCredito
                            End If


                            ' With 20 percent, salary 500 and 15 days, this gives 20 * 500 * 15 /
                            ' 100 = 1500.
                            .Total = (Descuento_infonavit * (mTRABAJADOR.SueldoIntegrado * PeriodoInfonavit)) / 100

                            ' RESTAR EN LA FORMULA DE PERCEPCIONES
                            ' ****************************************************************************
                            Dim SUELDO_NOMINA = mTRABAJADOR.SueldoIntegrado
                            Dim FACTOR_PROMEDIADO = Descuento_infonavit / 100

                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            'cantidad fija
                            .Total = (mTRABAJADOR.ValorCredito / DiasTrabajados) * PeriodoInfonavit
                            ' RESTAR EN LA FORMULA DE PERCEPCIONES
                            ' ****************************************************************************
                            Dim SUELDO_NOMINA_PROMEDIADO = mTRABAJADOR.ValorCredito / 30

                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            'salario minimo
                            If gPARAMS02.FactorSubcidio > 0 Then

                                ' Type 3 spreads twice the factor times ValorCredito over the
                                ' bimester days. With factor 100, ValorCredito 15, Dias_Bim 61 and
                                ' 15 days, this gives 100 * 15 * 2 / 61 * 15 ≈ 737.70.
                                Dim factorSubsidio = gPARAMS02.FactorSubcidio

                                .Total = factorSubsidio * mTRABAJADOR.ValorCredito * 2 / tmpPERIODO.Dias_Bim * PeriodoInfonavit
                                ' ****************************************************************************
                                Dim SUELDO_NOMINA_PROMEDIADO = factorSubsidio * mTRABAJADOR.ValorCredito / 30

                            Else
                                ' When FactorSubcidio is not positive, the reference wage replaces
                                ' it, chosen by the "56" AplicaUma flag.
                                umadiario = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                .Total = umadiario * mTRABAJADOR.ValorCredito * 2 / tmpPERIODO.Dias_Bim * PeriodoInfonavit
                                ' ****************************************************************************
                                Dim SALARIO_PROMEDIADO = umadiario * mTRABAJADOR.ValorCredito / 30

                            End If

                        End If

                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 changes the "56B" total.
    ''' </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim tmpCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With tmpCONCEPTOS

                If .Item("56B").Capturado = True Then
                    .Item("56B").Total = .Item("56B").Cap1
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 without checking Capturado. When all are
    ''' zero, the existing total is kept.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS("56A")

                If .Cap1 <> 0 Then
                    .Total = .Cap1

                ElseIf .Cap2 <> 0 Then
                    .Total = .Cap2

                ElseIf .Cap3 <> 0 Then
                    .Total = .Cap3
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function


End Class
