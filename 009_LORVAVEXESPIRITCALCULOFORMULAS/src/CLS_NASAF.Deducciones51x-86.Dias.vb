' Computes one worker's deductions and day counts for one period and writes them into entries of
' the concept collection, keyed by concept code. Every routine has the same shape. A captured
' value in Cap1, or the first nonzero of Cap1 to Cap3 for some codes, overrides the formula.
' Otherwise the Total comes from period dates, gPARAMS02 settings, annual accumulators, the Totals
' of other concepts (56, 08A, 31, EX31, 31A, PGR3) or row counts in gdtFALTAS, gdtAUSENTISMOSc and
' gdtINCAPACIDADES, so those sources must be filled before these routines run. Each routine
' catches its own errors and shows them in a message box instead of passing them on, and none
' returns a value.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports Microsoft.VisualBasic
Imports LORVAVEX.ESPIRIT.CALCULO
Imports System.Windows.Forms
Imports System.Math

Partial Public Class CLS_NASAF

#Region "08 DIARIO"

    ''' <summary>
    ''' Sets concept 66 only when concept 56 has a nonzero Total. A capture takes the first nonzero
    ''' of Cap1, Cap2 and Cap3. Without a capture, the amount gPARAMS02.PolizaSeguroInfonavit is
    ''' spread over the bimester: each ordinary period takes an equal share, and the closing period
    ''' takes whatever the annual accumulator still lacks, so any shortfall in the shares is made up
    ''' at the end.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    ' Concept 56 is the gate: with no 56 amount this period, 66 is zero even when
                    ' it was captured.
                    If .Item("56").Total <> 0 Then '//LORVAVEX - KARDEX V2011
                        If .Item("66").Capturado = True Then
                            If .Item("66").Cap1 <> 0 Then
                                .Item("66").Total = .Item("66").Cap1
                            Else
                                If .Item("66").Cap2 <> 0 Then
                                    .Item("66").Total = .Item("66").Cap2
                                ElseIf .Item("66").Cap3 <> 0 Then
                                    .Item("66").Total = .Item("66").Cap3
                                Else
                                    ' Reached only when Cap1, Cap2 and Cap3 are all zero, so the
                                    ' Total becomes zero.
                                    .Item("66").Total = .Item("66").Cap1
                                End If

                            End If
                        Else
                            ' AcumuladoBimestral in the annual collection holds what 66 has
                            ' already charged in the bimester. Once it reaches the policy amount,
                            ' nothing more is taken.
                            If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                If mPERIODO.IsBimestreFin Then
                                    ' The closing period charges the remainder. Example: with a
                                    ' policy of 15 and 3.75 charged three times, 11.25 is
                                    ' accumulated and this line charges 3.75; with only 7.5
                                    ' accumulated it would charge 7.5.
                                    .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                                Else
                                    ' Ordinary share. Example: a policy of 15 with
                                    ' PeriodosBimestre 4 gives 3.75 per period.
                                    .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre
                                End If
                            Else
                                ' The accumulator is already at or above the policy amount, so
                                ' nothing is charged.
                                .Item("66").Total = 0
                            End If
                        End If
                    Else
                        .Item("66").Total = 0
                    End If
                End With
            End With
        Catch ex As Exception
            ' The message names the routine so the failing concept can be identified, and the
            ' exception stops here.
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 68 has no formula: it takes Cap1 when captured and otherwise keeps whatever Total it
    ''' already held.
    ''' </summary>
    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68").Capturado = True Then
                    .Item("68").Total = .Item("68").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Charges 71D once a month. Total is zeroed first, so every period that does not close the
    ''' month reports zero. The closing period uses the captured Cap1, and without a capture the
    ''' Total stays zero even at month end.
    ''' </summary>
    Public Function d_71D_PRESTAMO_PERSONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '//LORVAVEX V2016 7 mensual
            With mCONCEPTOS
                With mPERIODO
                    ' The reset must come before the test; without it, a non-closing period would
                    ' keep whatever Total the entry already held.
                    mCONCEPTOS.Item("71D").Total = 0
                    If .IsMesFin Then
                        If mCONCEPTOS.Item("71D").Capturado = True Then
                            mCONCEPTOS.Item("71D").Total = mCONCEPTOS.Item("71D").Cap1
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_71D_PRESTAMO_PERSONAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as d_68_RESPONSABILIDADES_ for concept 75: Cap1 when captured, Total untouched
    ''' otherwise.
    ''' </summary>
    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("75").Capturado = True Then
                    .Item("75").Total = .Item("75").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture-only pattern for concept 84.
    ''' </summary>
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84").Capturado = True Then
                    .Item("84").Total = .Item("84").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture-only pattern for concept 85.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("85").Capturado = True Then
                    .Item("85").Total = .Item("85").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture-only pattern for concept 86.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("86").Capturado = True Then
                    .Item("86").Total = .Item("86").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "51 Y SUBSIDIO"

    ''' <summary>
    ''' Computes 51B as the tax attributable to the amounts whose concept has Reglamento 86 (08A, 31
    ''' net of EX31, and 31A), using a marginal method. Each amount is turned into a monthly
    ''' equivalent and added to a 30-day salary. The extra tax over the salary alone, divided by
    ''' that equivalent, gives a rate that is applied to the whole amount. A captured Cap1 bypasses
    ''' all of this.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '//LORVAVEX - 2015 - KARDEX
            With mCONCEPTOS
                Dim DiasMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' The monthly salary is fixed at 30 daily salaries whatever the month's length,
                ' and it is the common base for all three comparisons.
                Dim SueldoTotal As Double = mTRABAJADOR.SueldoDiario * 30.0#
                Dim ISPT As Double
                Dim ConceptoAplica As CLS_IMPUESTOS
                Dim ConceptoNoAplica As CLS_IMPUESTOS
                ConceptoNoAplica = New CLS_IMPUESTOS
                ConceptoAplica = New CLS_IMPUESTOS

                '//PROCESO NORMAL
                Dim BasePTU01 As Double
                Dim BasePTU02 As Double

                Dim ImporteISPT_47 As Double = 0.0#
                Dim ImporteISPT_86 As Double = 0.0#
                Dim Dias As Double
                Dim DiasProporcion As Double
                Dim SueldoBase As Double

                ' Tax on the salary alone is computed once, before any branch, and every ISPT
                ' difference below subtracts it, so ConceptoNoAplica must keep this base.
                ConceptoNoAplica.CalculoReglamento113SinSubsEmp_(SueldoTotal)

                If mCONCEPTOS.Item("51B").Capturado Then
                    .Item("51B").Total = mCONCEPTOS.Item("51B").Cap1
                Else
                    '//AGUINALDO NO SE CONSIDERA, POR 86 SI
                    If mCONCEPTOS.Item("08A").Reglamento = 86 Then
                        ' 08A enters only when marked Reglamento 86. Its result goes to
                        ' ImporteISPT_86, while 31 and 31A go to ImporteISPT_47.
                        BasePTU02 = mCONCEPTOS.Item("08A").Total
                        ' Example: an amount of 3650 gives Dias = 3650 / 365 * 30.4 = 304, so
                        ' SueldoBase is the 30-day salary plus 304.
                        Dias = BasePTU02 / 365 * 30.4
                        SueldoBase = SueldoTotal + Dias
                        ConceptoAplica.CalculoReglamento113SinSubsEmp_(SueldoBase)

                        ' ConceptoAplica is reused for each amount, and its ISPT is read right
                        ' after each recalculation, so this call-then-read order must be kept.
                        ISPT = ConceptoAplica.ISPT - ConceptoNoAplica.ISPT
                        '//ISPT/DIAS ES COEFICIENTE PARA OBTENER EL ISPT PROPORCIONAL
                        If Dias <> 0 Then
                            ' Extra tax per unit of monthly equivalent. Example: if the extra tax
                            ' on 304 were 60.8, the rate is 0.2, and 3650 * 0.2 = 730 is charged.
                            DiasProporcion = ISPT / Dias
                            ImporteISPT_86 = BasePTU02 * DiasProporcion
                        Else
                            ' A zero amount makes Dias zero; the guard skips the division and
                            ' charges nothing.
                            ImporteISPT_86 = 0.0#
                        End If
                    Else
                        ImporteISPT_86 = 0.0#
                    End If

                    If mCONCEPTOS.Item("31").Reglamento = 86 Then
                        ' Only the part of 31 above the EX31 Total is used. Example: 5000 with
                        ' 1200 in EX31 leaves a base of 3800.
                        BasePTU01 = mCONCEPTOS.Item("31").Total - mCONCEPTOS.Item("EX31").Total
                        Dias = BasePTU01 / 365 * 30.4
                        SueldoBase = SueldoTotal + Dias
                        ConceptoAplica.CalculoReglamento113SinSubsEmp_(SueldoBase)

                        ISPT = ConceptoAplica.ISPT - ConceptoNoAplica.ISPT
                        '//ISPT/DIAS ES COEFICIENTE PARA OBTENER EL ISPT PROPORCIONAL
                        If Dias <> 0 Then
                            DiasProporcion = ISPT / Dias
                            ' Adds rather than assigns, because 31 and 31A both feed
                            ' ImporteISPT_47. Each is priced against the same salary base, not
                            ' stacked on the other.
                            ImporteISPT_47 += BasePTU01 * DiasProporcion
                        Else
                            ImporteISPT_47 += 0.0#
                        End If
                    Else
                        ImporteISPT_47 += 0.0#
                    End If

                    '//MOVIL NO TIENE EXENTO AL DIA
                    If mCONCEPTOS.Item("31A").Reglamento = 86 Then
                        ' 31A is taken whole with nothing subtracted. BasePTU02 is reused here
                        ' after its 08A value has already been consumed.
                        BasePTU02 = mCONCEPTOS.Item("31A").Total
                        Dias = BasePTU02 / 365 * 30.4
                        SueldoBase = SueldoTotal + Dias
                        ConceptoAplica.CalculoReglamento113SinSubsEmp_(SueldoBase)

                        ISPT = ConceptoAplica.ISPT - ConceptoNoAplica.ISPT
                        '//ISPT/DIAS ES COEFICIENTE PARA OBTENER EL ISPT PROPORCIONAL
                        If Dias <> 0 Then
                            DiasProporcion = ISPT / Dias
                            ImporteISPT_47 += BasePTU02 * DiasProporcion
                        Else
                            ImporteISPT_47 += 0.0#
                        End If
                    Else
                        ImporteISPT_47 += 0.0#
                    End If

                    ' Sum of both buckets. A negative result, from a negative base or tax
                    ' difference, is floored to zero on the next line.
                    .Item("51B").Total = ImporteISPT_47 + ImporteISPT_86
                    If .Item("51B").Total < 0 Then .Item("51B").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 51C as the worker's average monthly tax rate applied to the PGR3 Total. A capture
    ''' takes the first nonzero of Cap1, Cap2 and Cap3, or zero. Otherwise the salary uses the real
    ''' day count of FechaInicial's month. Example: a daily salary of 300 in a 31-day month gives
    ''' 9300; if its tax were 930, the rate is 0.1 and a PGR3 of 2000 yields 200.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS

                Dim DiasMes As Integer
                Dim SueldoTotal As Double

                Dim Proporcion As Double = 0.0#
                Dim ImporteISPT As Double
                Dim Impuestos As CLS_IMPUESTOS
                Impuestos = New CLS_IMPUESTOS

                Dim Concepto51C As CLS_CONCEPTO
                Concepto51C = .Item("51C")
                '//LORVAVEX DIAM 2010
                If Concepto51C.Capturado Then
                    If Concepto51C.Cap1 <> 0 Then
                        Concepto51C.Total = Concepto51C.Cap1
                    ElseIf Concepto51C.Cap2 <> 0 Then
                        Concepto51C.Total = Concepto51C.Cap2
                    ElseIf Concepto51C.Cap3 <> 0 Then
                        Concepto51C.Total = Concepto51C.Cap3
                    Else
                        Concepto51C.Total = 0.0#
                    End If
                Else
                    ' Unlike d_51x_REGLAMENTO_86_PTU_, the month length here is real, so the
                    ' salary spans 28 to 31 days.
                    DiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    SueldoTotal = mTRABAJADOR.SueldoDiario * DiasMes
                    Impuestos.CalculoReglamento113_(SueldoTotal)
                    ' This is an average rate, tax over the whole salary, not the marginal rate
                    ' used for 51B.
                    Proporcion = Impuestos.ISPT / SueldoTotal
                    ImporteISPT = mCONCEPTOS.Item("PGR3").Total * Proporcion
                    Concepto51C.Total = ImporteISPT
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "C DIAS PAGO"

    ''' <summary>
    ''' DAGU is set from Cap1 only when captured; there is no computed fallback, so an uncaptured
    ''' Total stays as it was.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DAGU").Capturado = True Then .Item("DAGU").Total = .Item("DAGU").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-only rule for DPTU.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DPTU").Capturado = True Then .Item("DPTU").Total = .Item("DPTU").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the worker's type F rows in gdtFALTAS inside a date window and stores the count in
    ''' both Cap1 and Total of DIASF. A capture wins. Without one, the count runs only when
    ''' gPARAMS02.PagoVigencia is "NO"; otherwise DIASF is left unchanged. Overridable, so a derived
    ''' class may replace this count.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim Contador As Integer = 0
                        '//LORVAVEX - DIM V IRREGULAR
                        If mCONCEPTOS.Item("DIASF").Capturado = True Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim Datos As String
                            Dim Inicio As DateTime
                            Dim Fin As DateTime
                            ' When TipoCorteAusentismo is "A", absences are counted between the
                            ' period's cut-off dates instead of its ordinary dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                Inicio = mPERIODO.FechaCorteInicial
                                Fin = mPERIODO.FechaCorteFinal
                            Else
                                Inicio = mPERIODO.FechaInicial
                                Fin = mPERIODO.FechaFinal
                            End If
                            '//ING LORVAVEX - 02/10/2007 - FECHA ULTIMO MOVIMIENTO
                            If mTRABAJADOR.FechaUltimoMov >= Inicio And mTRABAJADOR.FechaUltimoMov <= Fin Then
                                ' The window starts at the last movement when that date lies
                                ' inside it. Example: with a window from the 1st to the 15th and a
                                ' movement on the 9th, only the 9th through the 15th are counted;
                                ' a movement outside the window leaves it unchanged.
                                Inicio = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' DataTable.Select filter: trimmed worker key, date column between
                            ' both bounds inclusive, and type F, with dates written as dd/MM/yyyy
                            ' text.
                            Datos = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(Inicio, "dd/MM/yyyy") & "' and fha194<='" & Format(Fin, "dd/MM/yyyy") & "') and (tipo ='F')"
                            ' The number of matching rows becomes the day count, so two rows on
                            ' the same date count twice.
                            Contador = gdtFALTAS.Select(Datos).Length

                            '//LORVAVEX NOMINA1 LUNES A SABADO 15/10/2010
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Contador > 6 Then Contador = 6

                            ' Payroll type 1 was capped at 6 just above (8 rows store 6). Writing
                            ' Cap1 as well as Total keeps both equal for any later reader.
                            mCONCEPTOS.Item("DIASF").Cap1 = Contador
                            mCONCEPTOS.Item("DIASF").Total = Contador

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same counting as c_DIASF_DiasFaltaInjustificada, but over gdtAUSENTISMOSc with type PP. It
    ''' does not depend on PagoVigencia, and no 6-day cap applies, so every matching row counts.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim Contador As Integer = 0
                        If mCONCEPTOS.Item("DPXP").Capturado = True Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            Dim Datos As String
                            Dim Inicio As DateTime
                            Dim Fin As DateTime
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                Inicio = mPERIODO.FechaCorteInicial
                                Fin = mPERIODO.FechaCorteFinal
                            Else
                                Inicio = mPERIODO.FechaInicial
                                Fin = mPERIODO.FechaFinal
                            End If
                            '//ING LORVAVEX - 02/10/2007 - FECHA ULTIMO MOVIMIENTO
                            If mTRABAJADOR.FechaUltimoMov >= Inicio And mTRABAJADOR.FechaUltimoMov <= Fin Then
                                Inicio = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Uses the same cve146 and fha194 columns as the gdtFALTAS filters,
                            ' but type PP.
                            Datos = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(Inicio, "dd/MM/yyyy") & "' and fha194<='" & Format(Fin, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            Contador = gdtAUSENTISMOSc.Select(Datos).Length

                            mCONCEPTOS.Item("DPXP").Cap1 = Contador
                            mCONCEPTOS.Item("DPXP").Total = Contador

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Contador As Integer = 0
                        If mCONCEPTOS.Item("DINCAP").Capturado = True Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1


                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim Datos As String
                            Dim Inicio As DateTime
                            Dim Fin As DateTime
                            '//LORVAVEX - 2013 AGUASCALIENTES - RECIBOS NEGATIVOS
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                ' The cut-off window is selected by the incapacity setting, not
                                ' the absence one.
                                Inicio = mPERIODO.FechaCorteInicial
                                Fin = mPERIODO.FechaCorteFinal
                            Else
                                Inicio = mPERIODO.FechaInicial
                                Fin = mPERIODO.FechaFinal
                            End If
                            '//ING LORVAVEX - 02/10/2007 - FECHA ULTIMO MOVIMIENTO
                            If mTRABAJADOR.FechaUltimoMov >= Inicio And mTRABAJADOR.FechaUltimoMov <= Fin Then
                                Inicio = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' This table is filtered on CLAVE_TRABAJADOR and FECHA instead of
                            ' cve146 and fha194, and also by clasificacion.
                            Datos = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(Inicio, "dd/MM/yyyy") & "' and FECHA<='" & Format(Fin, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                            Contador = gdtINCAPACIDADES.Select(Datos).Length

                            '//LORVAVEX NOMINA1 LUNES A SABADO 15/10/2010
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Contador > 6 Then Contador = 6

                            ' Payroll type 1 was capped at 6 just above; 7 matching rows store 6.
                            mCONCEPTOS.Item("DINCAP").Cap1 = Contador
                            mCONCEPTOS.Item("DINCAP").Total = Contador

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Identical to c_DINCAP_DiasIncapacidadEG except that the filter asks for clasificacion M and
    ''' the result goes to DIASM.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Contador As Integer = 0
                        If mCONCEPTOS.Item("DIASM").Capturado = True Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim Datos As String
                            Dim Inicio As DateTime
                            Dim Fin As DateTime
                            '//LORVAVEX - 2013 AGUASCALIENTES - RECIBOS NEGATIVOS
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                Inicio = mPERIODO.FechaCorteInicial
                                Fin = mPERIODO.FechaCorteFinal
                            Else
                                Inicio = mPERIODO.FechaInicial
                                Fin = mPERIODO.FechaFinal
                            End If
                            '//ING LORVAVEX - 02/10/2007 - FECHA ULTIMO MOVIMIENTO
                            If mTRABAJADOR.FechaUltimoMov >= Inicio And mTRABAJADOR.FechaUltimoMov <= Fin Then
                                Inicio = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Only clasificacion M rows count; E and T rows are left to the
                            ' sibling routines.
                            Datos = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(Inicio, "dd/MM/yyyy") & "' and FECHA<='" & Format(Fin, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                            Contador = gdtINCAPACIDADES.Select(Datos).Length

                            '//LORVAVEX NOMINA1 LUNES A SABADO 15/10/2010
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Contador > 6 Then Contador = 6

                            mCONCEPTOS.Item("DIASM").Cap1 = Contador
                            mCONCEPTOS.Item("DIASM").Total = Contador

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Identical to c_DINCAP_DiasIncapacidadEG with clasificacion T, stored in DIAST.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim Contador As Integer = 0
                        If mCONCEPTOS.Item("DIAST").Capturado = True Then
                            mCONCEPTOS.Item("DIAST").Total = mCONCEPTOS.Item("DIAST").Cap1

                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim Datos As String
                            Dim Inicio As DateTime
                            Dim Fin As DateTime

                            '//LORVAVEX - 2013 AGUASCALIENTES - RECIBOS NEGATIVOS
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                Inicio = mPERIODO.FechaCorteInicial
                                Fin = mPERIODO.FechaCorteFinal
                            Else
                                Inicio = mPERIODO.FechaInicial
                                Fin = mPERIODO.FechaFinal
                            End If

                            '//ING LORVAVEX - 02/10/2007 - FECHA ULTIMO MOVIMIENTO
                            If mTRABAJADOR.FechaUltimoMov >= Inicio And mTRABAJADOR.FechaUltimoMov <= Fin Then
                                Inicio = mTRABAJADOR.FechaUltimoMov
                            End If

                            Datos = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(Inicio, "dd/MM/yyyy") & "' and FECHA<='" & Format(Fin, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                            Contador = gdtINCAPACIDADES.Select(Datos).Length

                            '//LORVAVEX NOMINA1 LUNES A SABADO 15/10/2010
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Contador > 6 Then Contador = 6

                            mCONCEPTOS.Item("DIAST").Cap1 = Contador
                            mCONCEPTOS.Item("DIAST").Total = Contador

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same flow as c_DIASF_DiasFaltaInjustificada over gdtFALTAS, counting type O rows into DIASO,
    ''' with the same 6-day cap for payroll type 1 and the same window rules from
    ''' TipoCorteAusentismo.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim Contador As Integer = 0
                        If mCONCEPTOS.Item("DIASO").Capturado = True Then
                            mCONCEPTOS.Item("DIASO").Total = mCONCEPTOS.Item("DIASO").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim Datos As String
                            Dim Inicio As DateTime
                            Dim Fin As DateTime

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                Inicio = mPERIODO.FechaCorteInicial
                                Fin = mPERIODO.FechaCorteFinal
                            Else
                                Inicio = mPERIODO.FechaInicial
                                Fin = mPERIODO.FechaFinal
                            End If

                            '//ING LORVAVEX - 02/10/2007 - FECHA ULTIMO MOVIMIENTO
                            If mTRABAJADOR.FechaUltimoMov >= Inicio And mTRABAJADOR.FechaUltimoMov <= Fin Then
                                Inicio = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' The type test is an exact match, so O rows are never counted as F or
                            ' P.
                            Datos = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(Inicio, "dd/MM/yyyy") & "' and fha194<='" & Format(Fin, "dd/MM/yyyy") & "') and (tipo ='O')"
                            Contador = gdtFALTAS.Select(Datos).Length

                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Contador > 6 Then Contador = 6

                            mCONCEPTOS.Item("DIASO").Cap1 = Contador
                            mCONCEPTOS.Item("DIASO").Total = Contador

                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same as c_DIASO_DiasPermisoSinSueldo's sibling c_DIASO_DiasPermisoSolidario, but counts type
    ''' P rows into DIASP.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim Contador As Integer = 0
                        If mCONCEPTOS.Item("DIASP").Capturado = True Then
                            mCONCEPTOS.Item("DIASP").Total = mCONCEPTOS.Item("DIASP").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim Datos As String
                            Dim Inicio As DateTime
                            Dim Fin As DateTime

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                Inicio = mPERIODO.FechaCorteInicial
                                Fin = mPERIODO.FechaCorteFinal
                            Else
                                Inicio = mPERIODO.FechaInicial
                                Fin = mPERIODO.FechaFinal
                            End If

                            '//ING LORVAVEX - 02/10/2007 - FECHA ULTIMO MOVIMIENTO
                            If mTRABAJADOR.FechaUltimoMov >= Inicio And mTRABAJADOR.FechaUltimoMov <= Fin Then
                                Inicio = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' P is an exact match here, so this filter never picks up the PP rows
                            ' that c_DPXP_DiasPermisoPaternidad counts in gdtAUSENTISMOSc.
                            Datos = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(Inicio, "dd/MM/yyyy") & "' and fha194<='" & Format(Fin, "dd/MM/yyyy") & "') and (tipo ='P')"
                            Contador = gdtFALTAS.Select(Datos).Length

                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Contador > 6 Then Contador = 6

                            mCONCEPTOS.Item("DIASP").Cap1 = Contador
                            mCONCEPTOS.Item("DIASP").Total = Contador

                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function
#End Region

End Class
