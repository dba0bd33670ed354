' Computes payroll deduction concepts for one worker and one period. Results are written to Total,
' and sometimes to Exento and Gravado, on the shared concept collection; nothing is returned. Most
' routines let a captured amount override the formula: Capturado with Cap1, and in some cases Cap2
' or Cap3. The routines read concepts written earlier, so call order matters: 45 before 53, 53
' before 53D, 42 before 54, and 51, 51A, 51B, 51C, 52, PERC and NOGR before 55. Rates come from
' gPARAMS02 and the global tables dbPORCIMSS and gdtDESCUENTOsINFONAVIT. Every routine catches its
' own exceptions, shows them in a message box and lets the caller continue.
Option Strict Off
Option Explicit On

Imports System.Math
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_LORRITOR : Implements I_FORMULARIO

    ''' <summary>
    ''' Builds concept 52 from the worker's integrated daily wage, per-branch day counts and the
    ''' rate row in force at the period end, and stores the two capped branches in 52A. A captured
    ''' 52, or a wage under the threshold, ends the method early and leaves 52A as it was.
    ''' </summary>
    Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal operacion As String)
        Try

            Dim FactorAP As Double, FactorEM As Double, SalarioMinimoDF As Double
            Dim MENSAJE As String




            Dim PrimaEnf As Double, PrimaIvm As Double, PrimaGuarderia As Double
            Dim PrimaRiesgo As Double
            Dim Guarderia As Integer, EnfPresMed As Integer
            Dim IvmCyv As Integer
            With mCONCEPTOS
                Dim oCPTO_DNOM As CLS_CONCEPTO
                Dim ValorUMA As Double = CDbl(IIf(.Item("52").AplicaUma = "SI", _
                    gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                Dim UMA_Diario As Double = CDbl(IIf(.Item("52").AplicaUma = "SI", _
                    gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                Dim days As Integer
                days = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim Factor_Pago As Integer = 0
                Dim DiasSumario As Integer = 0
                Dim DiasImss As Integer

                Dim OCPTO_52 As CLS_CONCEPTO


                'Manuales
                DiasImss = mANUALES.Item("DAUS").AcumuladoMensual
                ' The monthly DAUS manual total minus the DINCAP, DIASM and DIAST manual totals;
                ' it may go negative here and is only clamped later through DiasCotiza.
                DiasImss = DiasImss - (mANUALES.Item("DINCAP").AcumuladoMensual + mANUALES.Item("DIASM").AcumuladoMensual + mANUALES.Item("DIAST").AcumuladoMensual)
                If DiasSumario >= 7 Then
                    DiasImss = DiasImss - 7
                Else
                    DiasImss = 0
                End If

                Dim D1, D2, D3, D4, D5, D6 As Integer
                Dim CapDiasImss As Integer = .Item("DAUS").Total
                Dim DiasCotiza As Integer
                CapDiasImss = CapDiasImss - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                DiasCotiza = DiasImss + CapDiasImss
                ' Negative day counts are clamped to 0; for example, 10 days against 12 deducted
                ' gives 0.
                DiasCotiza = IIf(DiasCotiza < 0, 0, DiasCotiza)
                ' D3 is the base day count (DVIG plus DPEND) from which the branch day counts D1
                ' to D6 are derived.
                D3 = .Item("DVIG").Total + .Item("DPEND").Total

                Dim DiasFacSS As Integer
                DiasFacSS = 0
                ' One extra day is added only when the month has 31 days, the period category
                ' starts with Q or M, the period closes the month, CategoriaFactor is C,
                ' PagoConfianza is on and operacion is N; for example, 15 base days become 16.
                If days = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And operacion = "N" Then
                    DiasFacSS = 1
                End If
                OCPTO_52 = mCONCEPTOS("52")
                D3 = D3 + DiasFacSS
                ' D1, D2 and D4 subtract the same three day totals from D3, and D5 and D6 also
                ' subtract CapDiasImss. Each is clamped at 0 below, so no branch amount turns
                ' negative through its day count.
                D1 = D3 - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                D2 = D3 - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                D4 = D3 - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                D5 = D3 - CapDiasImss - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                D6 = D3 - CapDiasImss - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                D1 = IIf(D1 < 0, 0, D1)
                D2 = IIf(D2 < 0, 0, D2)
                D4 = IIf(D4 < 0, 0, D4)
                D5 = IIf(D5 < 0, 0, D5)
                D6 = IIf(D6 < 0, 0, D6)
                ' A captured amount wins in the order Cap1, Cap2, Cap3, and only a Cap1 value is
                ' also added to DNOM. The method exits here, so 52A is not recalculated.
                If OCPTO_52.Capturado Then
                    If OCPTO_52.Cap1 <> 0 Then
                        OCPTO_52.Total = OCPTO_52.Cap1
                        mCONCEPTOS("DNOM").Total += OCPTO_52.Cap1
                    ElseIf OCPTO_52.Cap2 <> 0 Then
                        OCPTO_52.Total = OCPTO_52.Cap2
                    ElseIf OCPTO_52.Cap3 <> 0 Then
                        OCPTO_52.Total = OCPTO_52.Cap3
                    Else
                        OCPTO_52.Total = 0
                    End If
                    Exit Function
                End If
                ' Wages below this multiple of SalarioMinimoDf get no deduction and skip the rate
                ' lookup. For example, with 200 the cut-off is 209.04, so a daily wage of 209
                ' yields 0.
                If mTRABAJADOR.SueldoDiario < gPARAMS02.SalarioMinimoDf * (1.0452) Then
                    .Item("52").Total = 0
                    Exit Function
                End If

                'PRESTACIONES EN ESPECIE
                Dim ProvConcepto As Double = (.Item("DVAC").Total * .Item("21").Total + .Item("30").Total) / 365
                Dim SalarioBase_Cot As Double = (.Item("10").Total + .Item("19").Total + .Item("18").Total + .Item("17").Total + .Item("45").Total) / D3
                Dim B As Double = mTRABAJADOR.SueldoIntegrado
                Dim ConceptoFS As String
                Dim Pss As Double, Pms As Double, Pgs As Double
                Dim IVTSS As Double, CVTSS As Double
                Dim CIVTSS As Integer, CCVTSS As Integer
                Dim foundtb As DataRow()
                ' Rows are sorted newest first, so element 0 is the table in force at the period end. If no row
                ' qualifies, every rate and cap stays 0 and the computed fee is 0.
                foundtb = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                If foundtb.Length > 0 Then
                    Dim row As DataRow
                    row = foundtb(0)
                    Dim mcpt As Object
                    Dim mpdt As Object, mcrpt As Object, mivt As Object, mcvt As Object
                    Dim mcvst As Object, mivst As Object
                    ' Null columns become 0. The cvst and ivst caps are then converted into
                    ' Integer variables, so they act as whole multiples of ValorUMA.
                    mcpt = IIf(Not IsDBNull(row("cpt")), row("cpt"), 0)
                    mpdt = IIf(Not IsDBNull(row("pdt")), row("pdt"), 0)
                    mcrpt = IIf(Not IsDBNull(row("crpt")), row("crpt"), 0)
                    mivt = IIf(Not IsDBNull(row("ivt")), row("ivt"), 0)
                    mcvt = IIf(Not IsDBNull(row("cvt")), row("cvt"), 0)
                    mcvst = IIf(Not IsDBNull(row("cvst")), row("cvst"), 0)
                    mivst = IIf(Not IsDBNull(row("ivst")), row("ivst"), 0)
                    PrimaEnf = mcpt
                    PrimaIvm = mpdt
                    PrimaGuarderia = mcrpt
                    PrimaRiesgo = mivt
                    ' CVTSS holds the rate here and is overwritten with the amount below. The rate
                    ' is read on the right-hand side before it is replaced.
                    CVTSS = mcvt
                    CCVTSS = mcvst
                    CIVTSS = mivst
                End If
                ' Only the part of B above three times ValorUMA is charged. For example, B 500,
                ' ValorUMA 100, rate 1.1 and 15 days give (500 - 300) × 0.011 × 15 = 33, and a B
                ' below 300 gives a negative result that is floored to 0.
                Pss = (B - (ValorUMA * 3)) * (PrimaEnf / 100) * D1
                If Pss < 0 Then
                    Pss = 0
                End If
                ' These two branches charge the full integrated wage B without a cap, each over
                ' its own day count.
                Pms = B * (PrimaIvm / 100) * D2
                Pgs = B * (PrimaGuarderia / 100) * D4
                ' The base is capped at CIVTSS times ValorUMA. For example, cap 25 and ValorUMA
                ' 100 give 2500, so a wage of 3000 is charged on 2500 while a wage of 2000 is
                ' charged on itself.
                If mTRABAJADOR.SueldoIntegrado >= (CIVTSS * ValorUMA) Then
                    IVTSS = ValorUMA * CIVTSS * (PrimaRiesgo / 100) * D5
                Else
                    IVTSS = mTRABAJADOR.SueldoIntegrado * (PrimaRiesgo / 100) * D5
                End If
                ' Same capping as above, using CCVTSS as the multiple and the cvt column as the
                ' rate.
                If mTRABAJADOR.SueldoIntegrado >= (CCVTSS * ValorUMA) Then
                    CVTSS = ValorUMA * CCVTSS * (CVTSS / 100) * D6
                Else
                    CVTSS = mTRABAJADOR.SueldoIntegrado * (CVTSS / 100) * D6
                End If
                If Pss < 0 Then
                    Pss = 0
                End If
                ' 52 is the sum of all five branches, while 52A keeps only the two capped ones.
                .Item("52").Total = Pss + Pms + Pgs + IVTSS + CVTSS
                .Item("52A").Total = IVTSS + CVTSS

            End With
        Catch ex As Exception
            ' The error is shown and swallowed, and any totals written before the failure stay in
            ' place.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Keeps the 52A amount set by d_52 unless 52A is captured, in which case Cap1 replaces it.
    ''' Exento and Gravado are reset to 0 in both cases.
    ''' </summary>
    Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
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
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Sets 52D from Cap1 only when captured and otherwise leaves its Total as it is. Exento and
    ''' Gravado are always zeroed.
    ''' </summary>
    Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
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
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Ties 53 to 45. A captured Cap1 is written to both, so they stay equal; otherwise 53 copies
    ''' the 45 total, which must already be computed.
    ''' </summary>
    Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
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
        Finally

        End Try
    End Function
    ''' <summary>
    ''' A captured Cap1 becomes the 53A total, and Exento and Gravado are zeroed either way.
    ''' </summary>
    Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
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
        Finally

        End Try

    End Function
    ''' <summary>
    ''' Only a captured Cap1 sets 53B; otherwise the existing total is kept.
    ''' </summary>
    Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53B").Capturado Then
                    .Item("53B").Total = .Item("53B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        Finally

        End Try

    End Function
    ''' <summary>
    ''' Only a captured Cap1 sets 53C; otherwise the existing total is kept.
    ''' </summary>
    Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53C").Capturado Then
                    .Item("53C").Total = .Item("53C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        Finally

        End Try

    End Function

    ''' <summary>
    ''' A captured Cap1 wins. Otherwise, only company code 002 in a month-end period with TipoFactor
    ''' SPA, SNA or SMB gets 0.001 of the 53 total (for example, 2000 yields 2). All other workers
    ''' keep the existing 53D total, and d_53 must run first.
    ''' </summary>
    Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53D").Capturado Then
                    .Item("53D").Total = .Item("53D").Cap1
                ElseIf mTRABAJADOR.ClaveCompania.Trim = "002" And mPERIODO.IsMesFin And ( _
                            mTRABAJADOR.TipoFactor.Trim = "SPA" Or _
                            mTRABAJADOR.TipoFactor.Trim = "SNA" Or _
                            mTRABAJADOR.TipoFactor.Trim = "SMB") Then
                    .Item("53D").Total = .Item("53").Total * 0.001
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        Finally

        End Try
    End Function


    ''' <summary>
    ''' Sets 54 and its mirror 54A together, so both always change as a pair.
    ''' </summary>
    Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
               ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim factor As Double
            Dim ValorFondoAhorro As Double

            With mCONCEPTOS
                Dim oCpto_54 As CLS_CONCEPTO

                oCpto_54 = .Item("54")
                ' A captured Cap1 of 0 changes nothing, so both totals keep their prior values.
                If oCpto_54.Capturado Then
                    If oCpto_54.Cap1 <> 0 Then
                        oCpto_54.Total = oCpto_54.Cap1
                        .Item("54A").Total = oCpto_54.Cap1
                    End If
                Else
                    ' When not captured, both copy concept 42, which must be computed beforehand.
                    ' For TipoNomina 6, both are then forced to 0.
                    oCpto_54.Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                    If mPERIODO.TipoNomina = 6 Then

                        oCpto_54.Total = 0
                        .Item("54A").Total = 0

                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets 54D.
    ''' </summary>
    Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("54D").Capturado Then
                    .Item("54D").Total = .Item("54D").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 wins. Otherwise the amount comes from
    ''' CLS_CONCEPTO.CalculaPensionAlimenticia, fed with totals calculated earlier in the run.
    ''' </summary>
    Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("55").Capturado Then
                    .Item("55").Total = .Item("55").Cap1
                Else
                    ' 51, 51B and 51C are summed into one argument, while 51A, 52, PERC and NOGR
                    ' are passed separately.
                    Dim DecImpuesto As Double = .Item("51").Total + .Item("51B").Total + .Item("51C").Total
                    ' LoadKardexBasico is called on the worker immediately before the shared
                    ' calculation on every uncaptured run.
                    mTRABAJADOR.LoadKardexBasico()
                    .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, mPERIODO.TipoNomina, mPERIODO.Clave, .Item("PERC").Total, DecImpuesto, .Item("51A").Total, .Item("52").Total, 0, 0, 0, 0, 0, 0, .Item("NOGR").Total)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Computes the 56 amortization from the worker's credit type and value, multiplied by a day
    ''' count. The day count is either proportional from the credit start date or taken from this
    ''' period's day concepts.
    ''' </summary>
    Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim ValorCredito As Double = 0

        Try
            Dim Factor_Pago As Double, Dias As Double
            Dim UMA_Diario As Double, Factor As Object
            Dim UMA_Diario_Fact As Double
            Dim TotalFaltas As Integer
            Dim sCadena As String
            Dim reg() As DataRow
            With mCONCEPTOS
                Dim mCPTO_56 As CLS_CONCEPTO


                'Sub Rutina para determinar aplicacion de factor por pago adelantado de sueldos
                Dias = IIf(mTRABAJADOR.CategoriaFactor.Trim = "C", 30, DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month))
                Dim Factor_Pago_Adelantado As Integer = 0

                ' Same extra-day rule as in d_52, but without the operacion check. The extra day
                ' is added only in the non-proportional branch.
                If DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                    Factor_Pago_Adelantado = 1
                End If


                mCPTO_56 = mCONCEPTOS.Item("56")
                'Amortizaciones Infonavit     Calculo Amortizaciones
                With mCONCEPTOS
                    ' Capture precedence is Cap1, Cap2, Cap3, as in d_52, and all zero gives 0.
                    If mCPTO_56.Capturado Then
                        If mCPTO_56.Cap1 <> 0 Then
                            mCPTO_56.Total = mCPTO_56.Cap1
                        ElseIf mCPTO_56.Cap2 <> 0 Then
                            mCPTO_56.Total = mCPTO_56.Cap2
                        ElseIf mCPTO_56.Cap3 <> 0 Then
                            mCPTO_56.Total = mCPTO_56.Cap3
                        Else : mCPTO_56.Total = 0
                        End If
                        Exit Function
                    End If
                    'INFONAVIT AMORTIZACION

                    If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then '2,3,4
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                            If mTRABAJADOR.InfonavitProporcional Then
                                ' Proportional days are DiasCalculoInfonavit minus one per
                                ' matching row in gdtFALTAS (types F, O, P, R, S) and
                                ' gdtINCAPACIDADES (types I, M, T), dated from the credit start to
                                ' the period end and floored at 0. For example, 60 days with 3 and
                                ' 2 rows leaves 55.
                                Factor_Pago = mTRABAJADOR.DiasCalculoInfonavit
                                ' Single quotes in the worker key are doubled so the DataTable
                                ' filter string stays well formed.
                                sCadena = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                                reg = gdtFALTAS.Select(sCadena)
                                TotalFaltas = reg.Length

                                sCadena = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                                reg = gdtINCAPACIDADES.Select(sCadena)
                                TotalFaltas += reg.Length
                                Factor_Pago -= TotalFaltas
                                If Factor_Pago <= 0 Then
                                    Factor_Pago = 0
                                End If
                            Else
                                ' Otherwise the days are the sum of the DNOM, DVAC, DIASC, DPEND
                                ' and SEPD totals, plus the extra advance-payment day.
                                Factor_Pago = mCONCEPTOS.Item("DNOM").Total + _
                                            mCONCEPTOS.Item("DVAC").Total + _
                                            mCONCEPTOS.Item("DIASC").Total + _
                                            mCONCEPTOS.Item("DPEND").Total + _
                                            mCONCEPTOS.Item("SEPD").Total
                                Factor_Pago = Factor_Pago + Factor_Pago_Adelantado
                            End If
                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then 'TIPO DE FACTOR DE DESCUENTO
                                ' Credits granted on or before this date take their percentage
                                ' from the discount table; later credits use ValorCredito directly
                                ' as the percentage.
                                If mTRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then
                                    UMA_Diario = CDbl(IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", _
                                        gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                                    ' VecesUmi is the wage as a multiple of the daily reference.
                                    ' The row whose range (Rango_inferior, Rango_superior] holds
                                    ' it supplies the 20%, 25% or 30% column matching
                                    ' ValorCredito. Any other ValorCredito is used as is, and if
                                    ' no row matches, ValorCredito stays 0 and so does the total.
                                    Dim VecesUmi As Double = mTRABAJADOR.SueldoIntegrado / UMA_Diario
                                    Dim Incremento() As DataRow = _
                                        gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & VecesUmi & " AND Rango_superior >= " & VecesUmi)
                                    If Incremento.Length > 0 Then
                                        If mTRABAJADOR.ValorCredito = 20 Then
                                            ValorCredito = Incremento(0)("20%")
                                        ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                            ValorCredito = Incremento(0)("25%")
                                        ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                            ValorCredito = Incremento(0)("30%")
                                        Else
                                            ValorCredito = mTRABAJADOR.ValorCredito
                                        End If
                                    End If
                                Else
                                    ValorCredito = mTRABAJADOR.ValorCredito
                                End If

                                ' The percentage is applied to the integrated wage times the days.
                                ' For example, 20 with a wage of 400 and 15 days gives 20 × 400 ×
                                ' 15 / 100 = 1200.
                                mCPTO_56.Total = ValorCredito * (mTRABAJADOR.SueldoIntegrado * Factor_Pago) / 100
                                Dim DesAmortiza As Double = mTRABAJADOR.SueldoIntegrado
                                Dim PorcentaAmortiza As Double = ValorCredito / 100
                            ElseIf mTRABAJADOR.TipoCredito = 2 Then
                                ' A fixed amount is prorated over Dias; for example, 3000 over 30
                                ' days for 15 days gives 1500.
                                mCPTO_56.Total = (mTRABAJADOR.ValorCredito / Dias * Factor_Pago)
                                Dim valorCreditoDiario As Double = mTRABAJADOR.ValorCredito / 30
                            ElseIf mTRABAJADOR.TipoCredito = 3 Then
                                ' The amount is doubled and spread over Dias_Bim days. A positive
                                ' FactorSubcidio replaces the daily reference as the multiplier.
                                If gPARAMS02.FactorSubcidio > 0 Then
                                    Factor = gPARAMS02.FactorSubcidio
                                    mCPTO_56.Total = (((Factor * mTRABAJADOR.ValorCredito) * 2) / mPERIODO.Dias_Bim) * Factor_Pago
                                    Dim diario As Double = CDbl(Factor * mTRABAJADOR.ValorCredito) / 30
                                Else
                                    UMA_Diario_Fact = CDbl(IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", _
                                         gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                                    ' For example, reference 100, ValorCredito 10, Dias_Bim 61 and
                                    ' 15 days give 100 × 10 × 2 / 61 × 15 ≈ 491.80.
                                    mCPTO_56.Total = (UMA_Diario_Fact * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim) * Factor_Pago
                                    Dim diario As Double = (UMA_Diario_Fact * mTRABAJADOR.ValorCredito) / 30
                                End If
                            End If
                        End If
                    Else
                        mCPTO_56.Total = 0
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets 56B.
    ''' </summary>
    Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56B").Capturado Then
                    .Item("56B").Total = .Item("56B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Unlike the other routines, this one does not check Capturado. The first non-zero of Cap1,
    ''' Cap2 and Cap3 becomes the total, and if all are zero the existing total is kept.
    ''' </summary>
    Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56A").Cap1 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap1
                ElseIf .Item("56A").Cap2 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap2
                ElseIf .Item("56A").Cap3 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function
End Class
