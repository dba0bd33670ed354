' Computes payroll deduction concepts 52 through 56 for one worker and period by writing Total
' (and sometimes Exento and Gravado) on items of the concept collection, which are looked up by
' code strings. Each method follows the same shape: when the concept is flagged Capturado, a
' captured amount (Cap1, or the first nonzero of Cap1 to Cap3) wins; otherwise the value is
' derived from other concepts' totals, worker fields, gPARAMS02 settings and global DataTables.
' Several methods read totals that others write: 55 reads 52, 53 reads or writes 45, 54 copies 42,
' and 52 also fills 52A, so the caller must run them after their inputs are set. Each method
' catches its own exceptions and shows them in a message box, leaving any totals already written
' in place. None of the methods returns a value.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.MINETRALOGIC
Imports LORVAVEX.ZALBENO.PROCNASA
Imports LORVAVEX.ZALBENO.CALCULO.PROCESOS
Imports LORVAVEX.ZALBENO.CALCULO.FORMULAS.VARIABLES
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_CRYSTAL_MELTANIA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Builds the social security quota (concept 52) as the sum of five branch amounts, each a rate
    ''' percentage times a daily base times a day count. The two branches whose base is capped by a
    ''' multiple of the reference value are also stored in 52A. The operacion argument only matters
    ''' for the extra 31st-day rule below.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, operacion As String) As Object
        Try

            With mCONCEPTOS
                Dim concepto As CLS_CONCEPTO

                Dim Trabajador = mTRABAJADOR
                With Trabajador
                    Dim SBC As Double
                    ' SBC is a daily reference value, not the worker's wage: it is the UMA when
                    ' concept 52 has AplicaUma "SI" and the minimum wage parameter otherwise. The
                    ' thresholds from the rates table are multiples of it.
                    SBC = IIf(mCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim limitesbc As Double = IIf(mCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Days in the month of the period's start date; used only to detect 31-day
                    ' months.
                    Dim dias_mes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    Dim DiasLaborados As Integer
                    ' Monthly figure from Manuales: accumulated DAUS days minus incapacity and
                    ' DIASM/DIAST days, truncated to Integer.
                    DiasLaborados = CInt(Manuales("DAUS").AcumuladoMensual)
                    DiasLaborados = CInt(DiasLaborados - (Manuales("DINCAP").AcumuladoMensual + Manuales("DIASM").AcumuladoMensual + Manuales("DIAST").AcumuladoMensual))
                    Dim AcumuladoFaltasAnteriores As Integer


                    ' Seven days come off the monthly figure only when the counter reaches 7;
                    ' otherwise the monthly figure is dropped to 0.
                    If AcumuladoFaltasAnteriores >= 7 Then
                        DiasLaborados = DiasLaborados - 7
                    Else
                        DiasLaborados = 0
                    End If

                    Dim DiasLaboradosPeriodo As Integer
                    ' Same subtraction as the monthly figure, but using this period's concept
                    ' totals.
                    DiasLaboradosPeriodo = CInt(mCONCEPTOS("DAUS").Total)
                    DiasLaboradosPeriodo = CInt(DiasLaboradosPeriodo - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total))

                    Dim luneTradaTotalMes As Integer
                    luneTradaTotalMes = DiasLaborados + DiasLaboradosPeriodo
                    ' Clamped at zero so negative day balances never reduce the result.
                    luneTradaTotalMes = IIf(luneTradaTotalMes < 0, 0, luneTradaTotalMes)
                    Dim prima_dominical As Integer
                    Dim DomingoDia As Integer
                    ' Despite its name this is a day count, DVIG plus DPEND, and it drives all
                    ' five branch day counts.
                    prima_dominical = CInt(mCONCEPTOS("DVIG").Total + mCONCEPTOS("DPEND").Total)
                    DomingoDia = 0
                    ' Adds one day only when all of these hold: the month has 31 days, the period
                    ' category starts with Q or M, the period closes the month, the worker's
                    ' CategoriaFactor is "C", PagoConfianza is set and operacion is "N".
                    If dias_mes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And Trabajador.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And operacion = "N" Then
                        DomingoDia = 1
                    End If
                    concepto = mCONCEPTOS("52")
                    prima_dominical += DomingoDia
                    ' Groups 1 to 3 share the same count; groups 11 and 22 also subtract the
                    ' period's worked days. Example: DVIG 15, DPEND 0, extra day 1, incapacity 2
                    ' gives group 1 = 14; with 10 period days, group 11 = 4.
                    Dim DiasGrupo1 As Integer = CInt(prima_dominical - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total))
                    Dim DiasGrupo2 As Integer = CInt(prima_dominical - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total))
                    Dim DiasGrupo3 As Integer = CInt(prima_dominical - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total))
                    Dim DiasGrupo11 As Integer = CInt(prima_dominical - DiasLaboradosPeriodo - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total))
                    Dim DiasGrupo22 As Integer = CInt(prima_dominical - DiasLaboradosPeriodo - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total))
                    ' Each group is floored at zero so no branch can come out negative from days
                    ' alone.
                    DiasGrupo1 = IIf(DiasGrupo1 < 0, 0, DiasGrupo1)
                    DiasGrupo2 = IIf(DiasGrupo2 < 0, 0, DiasGrupo2)
                    DiasGrupo3 = IIf(DiasGrupo3 < 0, 0, DiasGrupo3)
                    DiasGrupo11 = IIf(DiasGrupo11 < 0, 0, DiasGrupo11)
                    DiasGrupo22 = IIf(DiasGrupo22 < 0, 0, DiasGrupo22)

                    ' Captured amounts are tried in order Cap1, Cap2, Cap3, and the first nonzero
                    ' one is used. If all are zero, the total is 0.
                    If concepto.Capturado Then
                        If concepto.Cap1 <> 0 Then
                            concepto.Total = concepto.Cap1
                        ElseIf concepto.Cap2 <> 0 Then
                            concepto.Total = concepto.Cap2
                        ElseIf concepto.Cap3 <> 0 Then
                            concepto.Total = concepto.Cap3
                        Else
                            concepto.Total = 0
                        End If
                    ElseIf Trabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        ' Workers earning at or below the minimum wage owe no quota here; only 52
                        ' is zeroed and 52A keeps whatever it already held.
                        mCONCEPTOS("52").Total = 0
                    Else
                        Dim vacaciones As Double = (mCONCEPTOS("DVAC").Total * mCONCEPTOS("21").Total + mCONCEPTOS("30").Total) / 365
                        Dim gratificacion As Double
                        gratificacion = (mCONCEPTOS("10").Total + mCONCEPTOS("19").Total + mCONCEPTOS("18").Total + mCONCEPTOS("17").Total + mCONCEPTOS("45").Total) / prima_dominical
                        Dim SBC_Imss As Double
                        SBC_Imss = Trabajador.SueldoIntegrado
                        Dim cta_ramas() As DataRow
                        ' Selects rate rows whose FECHA is not later than now, newest first, so
                        ' the first row holds the rates in force. Now is concatenated as text in
                        ' the current culture's format.
                        cta_ramas = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")

                        Dim dtRamo As DataRow
                        Dim cpt, pdt, crpt, ivt, cvt As Double
                        Dim cvst, ivst As Integer
                        ' If no row qualifies, every rate and threshold stays 0, so all five
                        ' branches, and therefore 52 and 52A, come out 0.
                        If cta_ramas.Length > 0 Then
                            dtRamo = cta_ramas(0)
                            cpt = IIf(Not IsDBNull(dtRamo("cpt")), dtRamo("cpt"), 0)
                            pdt = IIf(Not IsDBNull(dtRamo("pdt")), dtRamo("pdt"), 0)
                            crpt = IIf(Not IsDBNull(dtRamo("crpt")), dtRamo("crpt"), 0)
                            ivt = IIf(Not IsDBNull(dtRamo("ivt")), dtRamo("ivt"), 0)
                            cvt = IIf(Not IsDBNull(dtRamo("cvt")), dtRamo("cvt"), 0)
                            ' The two thresholds are Integer variables, so a fractional value from
                            ' the table is rounded on assignment.
                            cvst = IIf(Not IsDBNull(dtRamo("cvst")), dtRamo("cvst"), 0)
                            ivst = IIf(Not IsDBNull(dtRamo("ivst")), dtRamo("ivst"), 0)
                        End If

                        Dim cta1, cta2, cta3, cta4, cta5 As Double
                        ' Branch 1 charges cpt percent only on the integrated wage above three
                        ' times SBC. Example: wage 500, SBC 100, cpt 1.1, 14 days gives (500 -
                        ' 300) * 0.011 * 14 = 30.8. A wage under the threshold is floored to 0.
                        cta1 = (SBC_Imss - (SBC * 3)) * (cpt / 100) * DiasGrupo1
                        If (cta1 < 0) Then cta1 = 0
                        ' Branches 2 and 3 apply their rates to the full integrated wage, without
                        ' a cap.
                        cta2 = SBC_Imss * (pdt / 100) * DiasGrupo2
                        cta3 = SBC_Imss * (crpt / 100) * DiasGrupo3

                        ' Branch 4 caps the base at ivst times SBC. Example: ivst 25 and SBC 100
                        ' give a cap of 2500, so a wage of 3000 uses 2500 while a wage of 500 uses
                        ' 500. With ivt 0.625 and 4 days, the second case gives 500 * 0.00625 * 4
                        ' = 12.5.
                        If (Trabajador.SueldoIntegrado >= (ivst * SBC)) Then
                            cta4 = (SBC * ivst) * (ivt / 100) * DiasGrupo11
                        Else
                            cta4 = Trabajador.SueldoIntegrado * (ivt / 100) * DiasGrupo11
                        End If

                        ' Branch 5 applies the same cap rule with cvst and cvt over the group 22
                        ' days.
                        If (Trabajador.SueldoIntegrado >= (cvst * SBC)) Then
                            cta5 = (SBC * cvst) * (cvt / 100) * DiasGrupo22
                        Else
                            cta5 = Trabajador.SueldoIntegrado * (cvt / 100) * DiasGrupo22
                        End If
                        If (cta1 < 0) Then cta1 = 0
                        ' 52 carries all five branches; 52A repeats branches 4 and 5, which are
                        ' therefore already included in 52.
                        mCONCEPTOS("52").Total = cta1 + cta2 + cta3 + cta4 + cta5
                        mCONCEPTOS("52A").Total = cta4 + cta5

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For 52A a captured Cap1 overrides the value that d_52_Imss wrote; if it is not captured,
    ''' that value stays. Exento and Gravado are zeroed in both cases.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("52A").Capturado Then .Item("52A").Total = .Item("52A").Cap1
                .Item("52A").Exento = 0
                .Item("52A").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 52D only ever takes a captured Cap1; otherwise its Total is left as found. Exento
    ''' and Gravado are always zeroed.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("52D").Capturado Then .Item("52D").Total = .Item("52D").Cap1
                .Item("52D").Exento = 0
                .Item("52D").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concepts 53 and 45 are kept equal: a captured Cap1 goes into both, and otherwise 53 copies
    ''' 45's current total.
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
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 53A takes a captured Cap1 and has Exento and Gravado zeroed; when it is not
    ''' captured, Total is untouched.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("53A").Capturado Then .Item("53A").Total = .Item("53A").Cap1
                .Item("53A").Exento = 0
                .Item("53A").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 53B changes only when captured; Exento and Gravado are not touched here.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53B").Capturado Then .Item("53B").Total = .Item("53B").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Concept 53C changes only when captured, in the same way as 53B.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53C").Capturado Then .Item("53C").Total = .Item("53C").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 53D takes a captured Cap1. Otherwise it is derived only for company "002" at month
    ''' end with TipoFactor SPA, SNA or SMB. In every other case Total keeps its prior value.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        If mCONCEPTOS.Item("53D").Capturado Then
                            mCONCEPTOS.Item("53D").Total = mCONCEPTOS.Item("53D").Cap1
                        ElseIf mTRABAJADOR.ClaveCompania.Trim = "002" And .IsMesFin And (mTRABAJADOR.TipoFactor.Trim = "SPA" Or mTRABAJADOR.TipoFactor.Trim = "SNA" Or mTRABAJADOR.TipoFactor.Trim = "SMB") Then
                            ' One tenth of a percent of concept 53; for example, a 53 total of
                            ' 1200 gives 1.2.
                            mCONCEPTOS.Item("53D").Total = mCONCEPTOS.Item("53").Total * 0.001
                        End If


                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills 54 and 54A with the same amount. When captured, a Cap1 of zero leaves both untouched.
    ''' When not captured, both copy concept 42, and both are then forced to 0 for TipoNomina 6.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mPERIODO
                    If mCONCEPTOS.Item("54").Capturado Then
                        If mCONCEPTOS.Item("54").Cap1 <> 0 Then
                            mCONCEPTOS.Item("54").Total = mCONCEPTOS.Item("54").Cap1
                            mCONCEPTOS.Item("54A").Total = mCONCEPTOS.Item("54").Cap1
                        End If

                    Else
                        mCONCEPTOS.Item("54").Total = mCONCEPTOS.Item("42").Total
                        mCONCEPTOS.Item("54A").Total = mCONCEPTOS.Item("42").Total

                        If .TipoNomina = 6 Then
                            mCONCEPTOS.Item("54").Total = 0
                            mCONCEPTOS.Item("54A").Total = 0
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("54D").Capturado Then .Item("54D").Total = .Item("54D").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 55 as a captured Cap1 or through CLS_CONCEPTO.CalculaPensionAlimenticia. It
    ''' depends on 52 and the 51 family being computed before it.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("55").Capturado Then
                            mCONCEPTOS.Item("55").Total = mCONCEPTOS.Item("55").Cap1
                        Else
                            Dim ISR_PTU As Double
                            ' Sums the three tax concepts 51, 51B and 51C into one figure; 51A is
                            ' passed on separately.
                            ISR_PTU = mCONCEPTOS.Item("51").Total + mCONCEPTOS.Item("51B").Total + mCONCEPTOS.Item("51C").Total

                            ' LoadKardexBasico runs immediately before the calculation call.
                            mTRABAJADOR.LoadKardexBasico()

                            mCONCEPTOS.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, .TipoNomina, .Clave, mCONCEPTOS.Item("PERC").Total, ISR_PTU, mCONCEPTOS.Item("51A").Total, mCONCEPTOS.Item("52").Total, 0, 0, 0, 0, 0, 0, mCONCEPTOS.Item("NOGR").Total)
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the housing-credit deduction (concept 56). Captured values are tried in order Cap1,
    ''' Cap2, Cap3; a worker with Tipo_mov_infonavit 1 gets 0. Otherwise credit types 1 to 4 are
    ''' derived from worked days, and any other type leaves Total unchanged.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim concepto As CLS_CONCEPTO
            Dim Periodo = mPERIODO
            Dim Trabajador = mTRABAJADOR
            With Trabajador
                Dim SalarioMinimoDiario As Double
                ' Despite its name this is a day count: 30 for category "C" workers, otherwise the
                ' days in the period's start month. Only credit type 2 uses it, as the divisor.
                SalarioMinimoDiario = IIf(Trabajador.CategoriaFactor.Trim = "C", 30, Date.DaysInMonth(Periodo.FechaInicial.Year, Periodo.FechaInicial.Month))
                Dim DiasLaborados, ValorUMA As Double
                Dim CuotaInfonavit, ValorCreditoInfonavit, FactorDescuento As Double
                FactorDescuento = 0

                Dim DomingoDia As Integer = 0
                Dim whereDay As String
                Dim resultRows() As DataRow
                Dim DiasFaltas As Integer
                ' Same extra-day rule as in d_52_Imss, without the operacion check.
                If Date.DaysInMonth(Periodo.FechaInicial.Year, Periodo.FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And Trabajador.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                    DomingoDia = 1
                End If

                concepto = mCONCEPTOS("56")
                If concepto.Capturado Then
                    If concepto.Cap1 <> 0 Then
                        concepto.Total = concepto.Cap1
                    ElseIf concepto.Cap2 <> 0 Then
                        concepto.Total = concepto.Cap2
                    ElseIf concepto.Cap3 <> 0 Then
                        concepto.Total = concepto.Cap3
                    Else
                        concepto.Total = 0
                    End If
                ElseIf mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                    ' Only credit types 1, 2, 3 and 4 produce a derived amount.
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 2 Then
                        If mTRABAJADOR.InfonavitProporcional Then
                            ' Proportional mode starts from DiasCalculoInfonavit and subtracts one
                            ' day for each absence row (types F, O, P, R, S) and each incapacity
                            ' row (types I, M, T) between the credit start and the period end,
                            ' flooring the result at zero.
                            DiasLaborados = mTRABAJADOR.DiasCalculoInfonavit
                            ' The worker key has its single quotes doubled so the filter literal
                            ' stays intact; dates are written as dd/MM/yyyy inside the filter
                            ' text.
                            whereDay = "(cve146='" & Trabajador.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(Trabajador.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(Periodo.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            resultRows = gdtFALTAS.Select(whereDay)
                            DiasFaltas = resultRows.Length
                            whereDay = "(CLAVE_TRABAJADOR='" & Trabajador.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(Trabajador.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(Periodo.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            resultRows = gdtINCAPACIDADES.Select(whereDay)
                            DiasFaltas = DiasFaltas + resultRows.Length
                            DiasLaborados = DiasLaborados - DiasFaltas
                            If DiasLaborados <= 0 Then DiasLaborados = 0
                        Else
                            ' Non-proportional mode adds the DNOM, DVAC, DIASC, DPEND and SEPD day
                            ' totals plus the extra 31st day.
                            DiasLaborados = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            DiasLaborados = DiasLaborados + DomingoDia
                        End If
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            ' For types 1 and 4, grants on or before the fixed cutoff take their
                            ' percentage from the discount table; later grants use ValorCredito
                            ' directly as the percentage.
                            If Trabajador.FechaOtorgamiento <= "30/1/1998" Then
                                ValorUMA = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' Wage expressed as a multiple of the reference value. The table
                                ' row chosen has its lower bound excluded and its upper bound
                                ' included.
                                Dim vecesSB As Double = Trabajador.SueldoIntegrado / ValorUMA
                                Dim descuento As DataRow()
                                descuento = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & vecesSB & " AND Rango_superior >= " & vecesSB)
                                If descuento.Length > 0 Then
                                    ' ValorCredito values of 20, 25 or 30 pick the matching
                                    ' column; any other value is used as the percentage itself. If
                                    ' no table row matches, the factor stays 0 and the deduction
                                    ' is 0.
                                    If mTRABAJADOR.ValorCredito = 20 Then
                                        FactorDescuento = descuento(0)("20%")
                                    ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                        FactorDescuento = descuento(0)("25%")
                                    ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                        FactorDescuento = descuento(0)("30%")
                                    Else
                                        FactorDescuento = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                FactorDescuento = mTRABAJADOR.ValorCredito
                            End If
                            ' Percentage of the integrated wage over the counted days. Example:
                            ' factor 20, wage 400 and 15 days give 20 * 400 * 15 / 100 = 1200.
                            concepto.Total = (FactorDescuento * (mTRABAJADOR.SueldoIntegrado * DiasLaborados)) / 100
                            CuotaInfonavit = (mTRABAJADOR.SueldoIntegrado)
                            ValorCreditoInfonavit = (FactorDescuento) / 100
                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' Type 2 treats ValorCredito as a fixed amount spread over the day
                            ' divisor. Example: 900 over 30 days for 15 days gives 450.
                            concepto.Total = (mTRABAJADOR.ValorCredito / SalarioMinimoDiario) * DiasLaborados
                            ValorCreditoInfonavit = (mTRABAJADOR.ValorCredito / 30)
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            ' Type 3 multiplies ValorCredito by twice a daily value and spreads
                            ' the result over the bimester days. FactorSubcidio is used when it is
                            ' positive, otherwise UMA or the minimum wage. Example: 100 * 30 * 2 /
                            ' 60 * 15 = 1500.
                            If gPARAMS02.FactorSubcidio > 0 Then
                                Dim Operador = gPARAMS02.FactorSubcidio
                                concepto.Total = ((Operador * mTRABAJADOR.ValorCredito * 2) / Periodo.Dias_Bim) * DiasLaborados
                                ValorCreditoInfonavit = ((Operador * mTRABAJADOR.ValorCredito)) / 30
                            Else
                                ValorUMA = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                concepto.Total = ((ValorUMA * mTRABAJADOR.ValorCredito * 2) / Periodo.Dias_Bim) * DiasLaborados
                                ValorCreditoInfonavit = (ValorUMA * mTRABAJADOR.ValorCredito) / 30
                            End If
                        End If
                    End If
                Else
                    concepto.Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56B").Capturado Then .Item("56B").Total = .Item("56B").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 56A takes the first nonzero of Cap1, Cap2 and Cap3 without checking Capturado. When
    ''' all three are zero, Total is left as found.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " + ex.Message)
        End Try
    End Function
End Class
End Namespace
