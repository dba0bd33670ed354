' Computes one worker's payroll concepts for one period: the vales concepts 45 and 45A, concepts
' 46, 50 and 56B, the adjustments 890Z and 590Z, and the deductions 51B and 51/51A. Each function
' reads captures (Capturado, Cap1 to Cap3) and monthly accumulations (mANUALES AcumuladoMensual)
' from collections keyed by concept code, and writes Total, Exento and Gravado back into
' mCONCEPTOS instead of returning a value. PGR1 and PSGR are shared running taxable totals: p_45,
' p_50 and p_56B add to them and d_51_ISPT_ reads them as its base, so those must run first. Rates
' and caps come from gPARAMS02. Each function catches its own exceptions, shows them in a message
' box and keeps any writes made before the failure.
Imports LORVAVEX.ESPIRIT.CALCULO.FUNCIONES.CALCULO
Imports System.Math
Partial Public Class CLS_IXLEDOR
    Implements I_FORMULARIO
#Region " PERCEPCIONES "

    ''' <summary>
    ''' Computes concept 45 from a captured Cap1 or from company, category and day rules, then
    ''' splits it into an exempt part and a taxable remainder added to PSGR. The exempt part is
    ''' capped by a monthly allowance net of earlier EX49 and is also copied to 49 and EX49, so
    ''' later periods of the same month see it through mANUALES and have less exempt room.
    ''' </summary>
    Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                Dim lDias As Double
                Dim lDiasAc As Double
                lDias = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                lDias -= .Item("DAUS").Total - .Item("DIASO").Total
                ' A hire date inside the period replaces the count with the calendar days from
                ' hire to period end, inclusive: hired on the 10th with the period ending on the
                ' 15th gives 5 + 1 = 6. And does not short-circuit, so both comparisons are
                ' evaluated.
                If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then lDias = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                ' The same day formula is applied to the monthly accumulations. lDiasTot (this
                ' period plus earlier periods of the month) drives the month-end rules of
                ' companies 006, 002 and 003.
                lDiasAc = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                lDiasAc -= mANUALES.Item("DAUS").AcumuladoMensual - mANUALES.Item("DIASO").AcumuladoMensual
                Dim lDiasTot As Double = lDias + lDiasAc

                'Calculo
                Dim lTope As Double
                Dim lFactor As Double
                Dim lTope2 As Double
                Dim lValesDespensa As Double
                ' Calendar length of the month that contains FechaInicial, for example 28 for a
                ' non-leap February. It is used to turn monthly amounts into daily ones.
                Dim lDiasMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial)) 'mes

                ' Both caps choose between UMA_Diario and SalarioMinimoDf, but on different flags:
                ' lTope compares AplicaUma with "SI", while lTope2 uses Exento_UMA directly. The
                ' overall ceiling is lValesDespensa = lTope × (15 + DPEND); with 100 and DPEND 0
                ' that is 1500.
                lTope = IIf(mCONCEPTOS.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                lTope2 = IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Gravado
                lValesDespensa = lTope * (15 + .Item("DPEND").Total)
                ' Exento
                lFactor = lTope2 * 30
                lFactor = lFactor - mANUALES.Item("EX49").AcumuladoMensual
                lFactor = IIf(lFactor <= 0, 0, lFactor)
                Dim lImporteTotal As Double = 0
                ' A captured 45 takes Cap1 as its amount and skips both the company formulas and
                ' the lValesDespensa ceiling; only the exempt split still applies.
                If .Item("45").Capturado Then
                    If .Item("45").Cap1 <> 0 Then
                        lImporteTotal = .Item("45").Cap1
                    Else
                        lImporteTotal = 0
                    End If
                    ' From here on lDias holds the exempt amount, no longer days: the smaller of
                    ' the amount and the exempt room.
                    If lImporteTotal > lFactor Then
                        lDias = lFactor
                    Else
                        lDias = lImporteTotal
                    End If
                Else

                    ' CategoriaFactor "S" selects the Principales rules and any other value the No
                    ' Principales rules. ClaveCompania is trimmed before every comparison.
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        'Principales
                        If mTRABAJADOR.ClaveCompania.Trim <> "009" And mTRABAJADOR.ClaveCompania.Trim <> "012" And mTRABAJADOR.ClaveCompania.Trim <> "002" And mTRABAJADOR.ClaveCompania.Trim <> "003" And mTRABAJADOR.ClaveCompania.Trim <> "006" Then
                            Dim ValesDespensa As Double
                            Dim mFactor As Double
                            ValesDespensa = gPARAMS02.ValesDespensaSp
                            mFactor = ValesDespensa
                            ' Companies other than 009, 012, 002, 003 and 006 use daily salary ×
                            ' days × the ValesDespensaSp factor; for example 400 × 15 × 0.1 = 600.
                            lImporteTotal = mTRABAJADOR.SueldoDiario * lDias * mFactor
                        Else
                            If mTRABAJADOR.ClaveCompania.Trim = "009" And mTRABAJADOR.TipoFactor.Trim = "SPB" Then lImporteTotal = 135 / lDiasMes * lDias
                            If mTRABAJADOR.ClaveCompania.Trim = "009" And mTRABAJADOR.TipoFactor.Trim = "SNB" Then lImporteTotal = 350 / lDiasMes * lDias
                            ' Company 012 prorates ValesDespensaSc over mPERIODO.Dias and
                            ' multiplies by lDias plus the current DIASO total.
                            If mTRABAJADOR.ClaveCompania.Trim = "012" Then lImporteTotal = gPARAMS02.ValesDespensaSc / mPERIODO.Dias * (lDias + mCONCEPTOS.Item("DIASO").Total())
                            If mTRABAJADOR.ClaveCompania.Trim = "006" And mPERIODO.IsMesFin Then
                                ' Company 006 pays only at month end. It takes 250 minus what
                                ' concept 45 has already accumulated this month, divides by the
                                ' month's calendar days and multiplies by lDiasTot plus the
                                ' current and accumulated DIASO: (250 − 0) / 30 × 30 = 250.
                                lImporteTotal = (250 - mANUALES.Item("45").AcumuladoMensual) / lDiasMes * (lDiasTot + mCONCEPTOS.Item("DIASO").Total() + mANUALES.Item("DIASO").AcumuladoMensual())
                            End If
                            ' Company 002 pays flat amounts at month end depending on TipoFactor:
                            ' 440 for SPA when lDiasTot is at least 21, and 470 for SNA when it is
                            ' above 21. Exactly 21 days qualifies only SPA.
                            If mTRABAJADOR.ClaveCompania.Trim = "002" And mPERIODO.IsMesFin And mTRABAJADOR.TipoFactor.Trim = "SPA" And lDiasTot >= 21 Then lImporteTotal = 440
                            If mTRABAJADOR.ClaveCompania.Trim = "002" And mPERIODO.IsMesFin And mTRABAJADOR.TipoFactor.Trim = "SNA" And lDiasTot > 21 Then lImporteTotal = 470
                            ' Company 003 prorates 530 at month end over the calendar days of the
                            ' month: 530 / 31 × 31 = 530 for a full 31-day month.
                            If mTRABAJADOR.ClaveCompania.Trim = "003" And mPERIODO.IsMesFin Then lImporteTotal = 530 / lDiasMes * lDiasTot
                        End If
                    Else
                        'No Principales
                        If mTRABAJADOR.ClaveCompania.Trim <> "009" Then
                            Dim ValesDespensa As Double
                            Dim mFactor As Double
                            ValesDespensa = gPARAMS02.ValesDespensaCp
                            mFactor = ValesDespensa
                            lImporteTotal = mTRABAJADOR.SueldoDiario * (lDias + mCONCEPTOS.Item("DIASO").Total()) * mFactor
                        Else
                            If mTRABAJADOR.ClaveCompania.Trim = "009" Then lImporteTotal = mTRABAJADOR.SueldoDiario * 0.08 * lDias
                        End If
                    End If
                    ' Computed amounts are capped at lValesDespensa before the exempt split; for
                    ' example 2000 against a 1500 ceiling becomes 1500.
                    If lImporteTotal > lValesDespensa Then lImporteTotal = lValesDespensa
                    If lImporteTotal > lFactor Then
                        lDias = lFactor
                    Else
                        lDias = lImporteTotal
                    End If
                End If
                ' Values are written only when the amount is positive; a zero leaves 45, 49, EX49
                ' and PSGR as they were. PSGR grows by total minus exempt, for example 2000 − 1800
                ' = 200.
                If lImporteTotal > 0 Then
                    .Item("45").Total = lImporteTotal
                    .Item("45").Exento = lDias
                    .Item("49").Total = lDias
                    .Item("EX49").Total = lDias
                    .Item("PSGR").Total += .Item("45").Total - .Item("45").Exento
                End If

            End With
        Catch ex As Exception
            ' The exception is shown with the worker's key and then swallowed.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 45A, which is fully taxable (Exento 0, Gravado = Total). A captured Cap1 is
    ''' treated as a monthly amount and prorated by days. Without a capture, an amount is computed
    ''' only for company 006 with category C. Unlike concept 45, nothing is added to PSGR or PGR1.
    ''' </summary>
    Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                ' The reset comes first so that any company, branch or category not matched below
                ' ends with 45A at 0 instead of an old value.
                .Item("45A").Total = 0
                mTRABAJADOR.LoadKardexBasico()

                Dim lDiasMes As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial)) 'mes
                'Dias
                Dim lDiasTot As Double
                lDiasTot = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                ' Days this period are DVIG, DVAC, SEPD and DPEND, minus DAUS, plus DIASO.
                lDiasTot = lDiasTot - .Item("DAUS").Total + .Item("DIASO").Total

                Dim lDiasAc As Double
                lDiasAc = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + _
                            mANUALES.Item("DPEND").AcumuladoMensual
                lDiasAc = lDiasAc - mANUALES.Item("DAUS").AcumuladoMensual + mANUALES.Item("DIASO").AcumuladoMensual

                ' Daily cap × days. Only the company 006 branch uses it, and it recomputes and
                ' rounds the value there.
                Dim lTope As Double = IIf(mCONCEPTOS.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * lDiasTot

                ' For a captured 45A, category C prorates Cap1 over a fixed 30-day month and other
                ' categories over the calendar days of the month. Example: Cap1 600 and 15 days
                ' give 300 for C, and 321.43 for other categories in a 28-day month.
                If .Item("45A").Capturado = True Then
                    ' Companies 001, 004, 002 and 003 apply to all branches. Company 005 applies
                    ' only for branches 005 and 012, and company 006 only for category S, prorated
                    ' by calendar days. Any other combination keeps 0.
                    If mTRABAJADOR.ClaveCompania.Trim = "001" Or mTRABAJADOR.ClaveCompania.Trim = "004" Then
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = .Item("45A").Cap1() / 30 * lDiasTot
                        Else
                            .Item("45A").Total = .Item("45A").Cap1() / lDiasMes * lDiasTot
                        End If
                    End If
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = .Item("45A").Cap1() / 30 * lDiasTot
                        Else
                            .Item("45A").Total = .Item("45A").Cap1() / lDiasMes * lDiasTot
                        End If

                    End If
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "012" Then
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = .Item("45A").Cap1() / 30 * lDiasTot
                        Else
                            .Item("45A").Total = .Item("45A").Cap1() / lDiasMes * lDiasTot
                        End If
                    End If
                    If mTRABAJADOR.ClaveCompania.Trim = "002" Or mTRABAJADOR.ClaveCompania.Trim = "003" Then
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = .Item("45A").Cap1() / 30 * lDiasTot
                        Else
                            .Item("45A").Total = .Item("45A").Cap1() / lDiasMes * lDiasTot
                        End If
                    End If
                    If mTRABAJADOR.ClaveCompania.Trim = "006" Then
                        If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                            .Item("45A").Total = .Item("45A").Cap1() / lDiasMes * lDiasTot
                        End If
                    End If
                Else
                    If mTRABAJADOR.ClaveCompania.Trim = "006" Then
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            lTope = IIf(mCONCEPTOS.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * lDiasTot
                            ' Math.Round to 0 decimals uses round-half-to-even by default, so a
                            ' cap of 1502.5 becomes 1502.
                            lTope = Round(lTope, 0)
                            ' 10% of daily salary per day, capped by the rounded lTope: a salary
                            ' of 500 over 15 days gives 750, which stands against a cap of 1500.
                            .Item("45A").Total = mTRABAJADOR.SueldoDiario * 0.1 * lDiasTot
                            If .Item("45A").Total > lTope Then
                                .Item("45A").Total = lTope
                            End If
                        End If
                    End If
                End If
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 46, only when Subsidio_Incap is nonzero. The first nonzero capture wins:
    ''' Cap1 is days paid at 40% of daily salary, Cap2 is days at full salary, Cap3 is a fixed
    ''' amount. With all three at zero, Total keeps its previous value. A Subsidio_Incap of 1 makes
    ''' it fully taxable and 2 fully exempt; any other nonzero value leaves Exento and Gravado
    ''' unchanged.
    ''' </summary>
    Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If gPARAMS02.Subsidio_Incap <> 0 Then

                    If .Item("46").Cap1 <> 0 Then
                        ' Example: a salary of 300 and Cap1 of 5 days give 300 × 0.4 × 5 = 600.
                        .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                    Else
                        If .Item("46").Cap2 <> 0 Then
                            .Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2
                        Else
                            If .Item("46").Cap3 <> 0 Then
                                .Item("46").Total = .Item("46").Cap3
                            End If
                        End If
                    End If

                    If gPARAMS02.Subsidio_Incap = 1 Then
                        .Item("46").Exento = 0
                        .Item("46").Gravado = .Item("46").Total
                    End If
                    If gPARAMS02.Subsidio_Incap = 2 Then
                        .Item("46").Exento = .Item("46").Total
                        .Item("46").Gravado = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 50 takes the first nonzero of Cap1, Cap2 and Cap3 as its amount and is fully
    ''' taxable. With no nonzero capture, the Total it already holds is still added to PGR1.
    ''' </summary>
    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                Else
                    If .Item("50").Cap2 <> 0 Then
                        .Item("50").Total = .Item("50").Cap2
                    Else
                        If .Item("50").Cap3 <> 0 Then
                            .Item("50").Total = .Item("50").Cap3
                        End If
                    End If
                End If
                ' PGR1 is the running taxable base that d_51_ISPT_ reads, so this amount is taxed
                ' only if this function runs before it.
                .Item("PGR1").Total += .Item("50").Total
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 56B follows the same pattern: the first nonzero capture becomes Total, which is
    ''' added to PGR1 and treated as fully taxable.
    ''' </summary>
    Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
            ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("56B").Cap1 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap1
                Else
                    If .Item("56B").Cap2 <> 0 Then
                        .Item("56B").Total = .Item("56B").Cap2
                    Else
                        If .Item("56B").Cap3 <> 0 Then
                            .Item("56B").Total = .Item("56B").Cap3
                        End If
                    End If
                End If
                .Item("PGR1").Total += .Item("56B").Total
                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

#End Region

#Region " OTROS "

    ''' <summary>
    ''' Sets 890Z to Cap1 only when it is captured; otherwise Total is left unchanged.
    ''' </summary>
    Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("890Z").Capturado Then .Item("890Z").Total = .Item("890Z").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region " NO IMPRESSS "

    ''' <summary>
    ''' Same rule for 590Z: a captured Cap1 becomes Total, and otherwise nothing changes.
    ''' </summary>
    Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("590Z").Capturado Then .Item("590Z").Total = .Item("590Z").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 51B, the tax on items 08A, 31 and 31A whose Reglamento is 86. For each item
    ''' it taxes the salary with and without a monthly share of the item, then applies the resulting
    ''' marginal rate to the whole item. A captured 51B skips the calculation.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lImpuestos As New CLS_IMPUESTOS
        Dim lImpuestosPTU As New CLS_IMPUESTOS
        Dim lImpuestosReglamento86 As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS
                Dim lDiasMes As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial)) 'mes
                ' SueldoDiario × 30 gives a monthly salary despite the name. Its tax, read from
                ' lImpuestos.ISPT, is the baseline subtracted in each block below.
                Dim lDiario As Double = mTRABAJADOR.SueldoDiario * 30
                Dim ISR_PTU As Double = 0
                Dim REG_86 As Double = 0
                lImpuestos.CalculoReglamento113SinSubsEmp_(lDiario)
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    If .Item("08A").Reglamento = 86 Then
                        Dim lImporte As Double = 0
                        Dim lDiarioComplemento As Double = 0
                        Dim lDiarioTotal As Double = 0
                        Dim lImpuestoTotal As Double = 0
                        Dim lFactor As Double = 0
                        lImporte = .Item("08A").Total
                        ' Monthly share of the item is importe / 365 × 30.4; for example 7300 /
                        ' 365 × 30.4 = 608.
                        lDiarioComplemento = lImporte / 365 * 30.4
                        lDiarioTotal = lDiario + lDiarioComplemento
                        lImpuestosPTU.CalculoReglamento113SinSubsEmp_(lDiarioTotal)
                        ' The extra tax caused by adding the share, divided by the share, gives an
                        ' effective rate applied to the full importe. Example: 60 of extra tax on
                        ' 608 gives a rate of about 0.0987, and 7300 × 0.0987 ≈ 720. A zero share
                        ' skips the division and gives zero tax.
                        lImpuestoTotal = lImpuestosPTU.ISPT - lImpuestos.ISPT
                        If lDiarioComplemento <> 0 Then
                            lFactor = lImpuestoTotal / lDiarioComplemento
                            ISR_PTU = lImporte * lFactor
                        Else
                            ISR_PTU = 0
                        End If
                    Else
                        ISR_PTU = 0
                    End If
                    If .Item("31").Reglamento = 86 Then
                        Dim lImporte As Double = 0
                        Dim lDiarioComplemento As Double = 0
                        Dim lDiarioTotal As Double = 0
                        Dim lImpuestoTotal As Double = 0
                        Dim lFactor As Double = 0
                        ' Item 31 uses only its taxable part, Total minus EX31, while 31A uses its
                        ' full Total.
                        lImporte = .Item("31").Total - .Item("EX31").Total
                        lDiarioComplemento = lImporte / 365 * 30.4
                        lDiarioTotal = lDiario + lDiarioComplemento
                        ' Each item is taxed on its own share added to the base salary, not
                        ' together with the shares of the other items. The results are summed into
                        ' REG_86.
                        lImpuestosPTU.CalculoReglamento113SinSubsEmp_(lDiarioTotal)
                        lImpuestoTotal = lImpuestosPTU.ISPT - lImpuestos.ISPT
                        If lDiarioComplemento <> 0 Then
                            lFactor = lImpuestoTotal / lDiarioComplemento
                            REG_86 += lImporte * lFactor
                        Else
                            REG_86 += 0
                        End If
                    Else
                        REG_86 += 0
                    End If
                    If .Item("31A").Reglamento = 86 Then
                        Dim lImporte As Double = 0
                        Dim lDiarioComplemento As Double = 0
                        Dim lDiarioTotal As Double = 0
                        Dim lImpuestoTotal As Double = 0
                        Dim lFactor As Double = 0
                        lImporte = .Item("31A").Total
                        lDiarioComplemento = lImporte / 365 * 30.4
                        lDiarioTotal = lDiario + lDiarioComplemento
                        lImpuestosPTU.CalculoReglamento113SinSubsEmp_(lDiarioTotal)
                        lImpuestoTotal = lImpuestosPTU.ISPT - lImpuestos.ISPT
                        If lDiarioComplemento <> 0 Then
                            lFactor = lImpuestoTotal / lDiarioComplemento
                            REG_86 += lImporte * lFactor
                        Else
                            REG_86 += 0
                        End If
                    Else
                        REG_86 += 0
                    End If
                    ' 51B is the sum of both parts, floored at zero.
                    .Item("51B").Total = REG_86 + ISR_PTU
                    If .Item("51B").Total < 0 Then .Item("51B").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overridable entry point that passes the table-based tax calculation to
    ''' CalculaISRNominaSegunTabla; exceptions are shown and swallowed.
    ''' </summary>
    Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes IMP1 from the 113 table on a base built from PGR1 and PSGR, and CRED from the
    ''' CuotaFija of the 115 table. Their difference goes to 51 when payable or to 51A when
    ''' negative. Mid-month, both are projected to a DiasProyecta-day month and scaled back to the
    ''' period's days; at month end, amounts already posted in the month are subtracted. Captures
    ''' can override PGR1, IMP1, CRED, 51 and 51A at their steps.
    ''' </summary>
    Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim lDiasProyecta As Double = gPARAMS02.DiasProyecta
                Dim LimiteInferior As Double
                Dim CuotaFija As Double
                Dim Excedente As Double
                Dim lISR As Double
                Dim lBase As Double
                Dim lCredito As Double
                Dim lTotal As Double

                Dim lDias As Double
                Dim lDiasAc As Double

                ' These days include DIASC and subtract DAUS, but unlike the vales functions they
                ' do not add DIASO.
                lDias = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total
                lDias -= .Item("DAUS").Total
                lDiasAc = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + _
                mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DIASC").AcumuladoMensual
                lDiasAc -= mANUALES.Item("DAUS").AcumuladoMensual

                If .Item("PGR1").Total + .Item("PSGR").Total > 0 Then

                    '------------
                    '114,113,115
                    '------------

                    lBase = 0
                    'BASE
                    If mPERIODO.IsMesFin Then
                        ' At month end the base is the month's actual taxable total, accumulated
                        ' plus current.
                        lBase = IIf(lDias > 0, mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + _
                                               mANUALES.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total, 0)
                    Else
                        ' Mid-month, the month-to-date taxable total is projected to a full month:
                        ' 5000 over 15 days with DiasProyecta 30.4 gives 5000 / 15 × 30.4 ≈
                        ' 10133.33. IIf evaluates both arguments, so the division also runs when
                        ' lDias is 0; with Double operands it yields Infinity or NaN instead of an
                        ' exception, and 0 is returned.
                        lBase = IIf(lDias > 0, (mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + _
                                             mANUALES.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total) / (lDias + lDiasAc) * lDiasProyecta, 0)
                    End If
                    ' A capture on PGR1 (the first nonzero of Cap1, Cap2 and Cap3) replaces both
                    ' PGR1's Total and the tax base. In that case the base leaves out PSGR.
                    If .Item("PGR1").Cap1 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        lBase = .Item("PGR1").Total
                    Else
                        If .Item("PGR1").Cap2 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap2
                            lBase = .Item("PGR1").Total
                        Else
                            If .Item("PGR1").Cap3 <> 0 Then
                                .Item("PGR1").Total = .Item("PGR1").Cap3
                                lBase = .Item("PGR1").Total
                            End If
                        End If
                    End If

                    Dim lImpuestosTabla113 As CLS_TABLAS_IMPUESTOS
                    Dim lImpuestosTabla114 As CLS_TABLAS_IMPUESTOS
                    Dim lImpuestosTabla115 As CLS_TABLAS_IMPUESTOS
                    lImpuestosTabla113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(lBase)
                    lImpuestosTabla114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(lBase)
                    lImpuestosTabla115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(lBase)
                    ' Tax = (base − LimiteInferior) × Excedente% + CuotaFija of the bracket that
                    ' holds the base. Example: base 10000 in a bracket of 8000, 500 and 20% gives
                    ' 2000 × 0.2 + 500 = 900.
                    LimiteInferior = lImpuestosTabla113.LimiteInferior
                    CuotaFija = lImpuestosTabla113.CuotaFija
                    Excedente = lImpuestosTabla113.Excedente / 100

                    ' IMPUESTO TABLA 11.3
                    lISR = ((lBase - LimiteInferior) * Excedente) + CuotaFija
                    ' At month end, the IMP1 already accumulated this month is subtracted, so this
                    ' period's IMP1 is the month's tax minus earlier periods' tax and can be
                    ' negative. Mid-month, the projected monthly tax is scaled to the period: 900
                    ' / 30.4 × 15 ≈ 444.08.
                    If mPERIODO.IsMesFin Then
                        lISR -= mANUALES.Item("IMP1").AcumuladoMensual
                    Else
                        lISR = lISR / lDiasProyecta * lDias
                    End If
                    .Item("IMP1").Total = lISR
                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    End If

                    ' SUBSIDIO
                    .Item("SUBS").Total = 0

                    ' CREDITO TABLA 11.5
                    lCredito = lImpuestosTabla115.CuotaFija
                    ' At month end the credit is the month's CuotaFija minus credit already given,
                    ' prorated by lDias over the period length. Mid-month it is prorated over
                    ' DiasProyecta, like the tax.
                    If mPERIODO.IsMesFin Then
                        lCredito -= mANUALES.Item("CRED").AcumuladoMensual
                        lCredito = lCredito / mPERIODO.Dias * lDias
                    Else
                        lCredito = lCredito / lDiasProyecta * lDias
                    End If
                    .Item("CRED").Total = lCredito
                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    End If
                Else
                    .Item("IMP1").Total = 0
                    .Item("SUBS").Total = 0
                    .Item("CRED").Total = 0
                End If

                ' A positive difference goes to 51 and a negative one to 51A as a negative number:
                ' IMP1 444 and CRED 200 give 51 = 244. A difference of exactly zero writes
                ' neither, so both keep their earlier values.
                lTotal = .Item("IMP1").Total - .Item("CRED").Total
                If lTotal > 0 Then
                    .Item("51").Total = lTotal
                    .Item("51A").Total = 0
                ElseIf lTotal < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = lTotal
                End If
                ' Month-end reconciliation, only when PERC is positive. lDiasISR counts this
                ' period's and earlier periods' days, minus DAUS and minus incapacity days, taking
                ' DINCAP as an absolute value whatever its sign.
                If mPERIODO.IsMesFin And .Item("PERC").Total > 0 Then 'mes
                    Dim lDiasMes As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial)) 'mes
                    Dim lDiasISR As Double = 0
                    lDiasISR += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total
                    lDiasISR = lDiasISR - (.Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total))
                    lDiasISR += mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                    lDiasISR = lDiasISR - (mANUALES.Item("DAUS").AcumuladoMensual + IIf(mANUALES.Item("DINCAP").AcumuladoMensual < 0, mANUALES.Item("DINCAP").AcumuladoMensual * -1, mANUALES.Item("DINCAP").AcumuladoMensual))
                    ' When IMP1 is negative and Aplica_Dev_ISR is true, the excess is returned as
                    ' concept 800 and 51A becomes minus the credit prorated by lDiasISR over the
                    ' calendar month: 200 / 30 × 30 gives −200. When Aplica_Dev_ISR is false,
                    ' IMP1, CRED, 51 and 51A are set to zero.
                    If mTRABAJADOR.Aplica_Dev_ISR = True And .Item("IMP1").Total < 0 Then
                        .Item("800").Total = .Item("IMP1").Total * -1
                        .Item("51").Total = 0
                        .Item("51A").Total = .Item("CRED").Total / lDiasMes * lDiasISR * -1
                        If .Item("PERC").Total <= 0 Then
                            .Item("IMP1").Total = 0
                            .Item("CRED").Total = 0
                            .Item("800").Total = 0
                        End If
                    ElseIf mTRABAJADOR.Aplica_Dev_ISR = False And .Item("IMP1").Total < 0 Then
                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                        .Item("51").Total = 0
                        .Item("51A").Total = 0
                    End If
                End If
                ' Captures on 51 and 51A override everything above, and each sets the other to
                ' zero. 51A is checked last, so it wins when both are captured.
                If .Item("51").Capturado Then
                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0
                End If
                If .Item("51A").Capturado Then
                    .Item("51").Total = 0
                    .Item("51A").Total = .Item("51A").Cap1
                End If

            End With
        Catch ex As Exception
            ' The exception is shown with the worker's key and swallowed; values written before
            ' the failure stay in the collection.
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

#End Region

End Class
