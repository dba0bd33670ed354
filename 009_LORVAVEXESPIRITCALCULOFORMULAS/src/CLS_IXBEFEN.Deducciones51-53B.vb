REM ESTE ARCHIVO DEBERA CONTENER LAS FORMULAS DE LOS PUESTOS

Partial Public Class CLS_IXBEFEN
    Implements I_FORMULARIO

#Region "DEDUCCIONES TRABAJADOR"


    ''' <summary>
    ''' Works out the period's income tax from the taxable amount in PGR1 and writes IMP1, SUBS,
    ''' SUBN, CRED, 51 and 51A into the shared concepts collection. PGR1 is first scaled to a
    ''' 30.4166-day base and each table row is looked up with that figure. The results are then
    ''' scaled back to the period's days (DNOM plus DPEND). No value is returned, so callers read
    ''' the results only from the collection.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim moTRABAJADOR As CLS_TRABAJADORc = Nothing

        Try
            ' The worker is copied before any other step so the Catch block can still show the
            ' worker's key when a later line fails.
            moTRABAJADOR = mTRABAJADOR
            '*****************************************************************
            Dim moCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            '*****************************************************************
            Dim vLimiteInferior, vCuotaFija, vExcedente, vISPT, vLimiteInferior2, vCuotaFija2, vExcedente2, vExcedente3, vISPTReglamento, vCouta2, vISPTTotal, vOperaciones2 As Double
            ' The parameter value is overwritten on the next line, so every later scaling uses
            ' 30.4166.
            Dim vDiasPeriodo As Double = gPARAMS02.DiasProyecta
            vDiasPeriodo = 30.4166
            '***CALCULO DE BRUTO O GRAVADO***********************************
            vExcedente3 = (moCONCEPTOS("DNOM").Total + moCONCEPTOS("DPEND").Total)
            ' Scales the period's taxable amount to the 30.4166-day base. Example: PGR1 3000 over
            ' 15 days gives 3000 / 15 * 30.4166 = 6083.32. Zero days gives Infinity or NaN under
            ' Double division, not an exception.
            vOperaciones2 = (moCONCEPTOS("PGR1").Total / vExcedente3) * vDiasPeriodo
            ' The first nonzero of Cap1, Cap2 and Cap3, in that order, replaces PGR1 and the
            ' monthly figure is recomputed. The replacement is written back to PGR1, so every
            ' formula that later reads PGR1 sees the captured amount. Capturado is not checked
            ' here.
            If moCONCEPTOS("PGR1").Cap1 <> 0 Then
                moCONCEPTOS("PGR1").Total = moCONCEPTOS("PGR1").Cap1
                vOperaciones2 = (moCONCEPTOS("PGR1").Total / vExcedente3) * vDiasPeriodo
            ElseIf moCONCEPTOS("PGR1").Cap2 <> 0 Then
                moCONCEPTOS("PGR1").Total = moCONCEPTOS("PGR1").Cap2
                vOperaciones2 = (moCONCEPTOS("PGR1").Total / vExcedente3) * vDiasPeriodo
            ElseIf moCONCEPTOS("PGR1").Cap3 <> 0 Then
                moCONCEPTOS("PGR1").Total = moCONCEPTOS("PGR1").Cap3
                vOperaciones2 = (moCONCEPTOS("PGR1").Total / vExcedente3) * vDiasPeriodo
            End If
            '###############################################################################
            'ISPT DIRECTO
            '###############################################################################
            Dim moTABLA_SUBSIDIO As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(vOperaciones2)
            ' All three tables are keyed by the same monthly figure. The row held in
            ' moTABLA_SUBSIDIO drives IMP1, the row in moTABLA_ISPT drives SUBS and SUBN, and only
            ' the fixed quota of moTABLA_CREDITO is used, for CRED.
            Dim moTABLA_ISPT As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(vOperaciones2)
            Dim moTABLA_CREDITO As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(vOperaciones2)
            'Limite Inferior
            vLimiteInferior = moTABLA_SUBSIDIO.LimiteInferior
            'Cuota Fija
            vCuotaFija = moTABLA_SUBSIDIO.CuotaFija
            'Excedente
            vExcedente = moTABLA_SUBSIDIO.Excedente / 100
            'ISPT Directo
            vISPT = ((vOperaciones2 - vLimiteInferior) * vExcedente) + vCuotaFija
            ' The monthly tax is brought back to the period by dividing by 30.4166 and multiplying
            ' by the period's days. Example: a monthly 500 over 15 days gives 500 / 30.4166 * 15 ≈
            ' 246.58.
            moCONCEPTOS("IMP1").Total = (vISPT / vDiasPeriodo) * vExcedente3
            ' A captured IMP1 replaces the computed value only when Capturado is set and a Cap is
            ' nonzero. Otherwise the computed tax stays.
            If moCONCEPTOS("IMP1").Capturado = True Then
                If moCONCEPTOS("IMP1").Cap1 <> 0 Then
                    moCONCEPTOS("IMP1").Total = moCONCEPTOS("IMP1").Cap1
                ElseIf moCONCEPTOS("IMP1").Cap2 <> 0 Then
                    moCONCEPTOS("IMP1").Total = moCONCEPTOS("IMP1").Cap2
                ElseIf moCONCEPTOS("IMP1").Cap3 <> 0 Then
                    moCONCEPTOS("IMP1").Total = moCONCEPTOS("IMP1").Cap3
                End If
            End If
            '##############################################################################
            'Subsidio Menor
            vLimiteInferior2 = moTABLA_ISPT.LimiteInferior
            'Cuota Fija
            vCuotaFija2 = moTABLA_ISPT.CuotaFija
            'Excedente
            vExcedente2 = moTABLA_ISPT.Excedente / 100
            'ISPT Reglamento
            vISPTReglamento = (((vOperaciones2 - vLimiteInferior2) * vExcedente * vExcedente2) + vCuotaFija2) * gPARAMS02.FactorSubcidio
            ' vISPTReglamento multiplies the marginal part by both bracket rates, adds the second
            ' quota, and applies gPARAMS02.FactorSubcidio. SUBS is that amount pro-rated to the
            ' period.
            moCONCEPTOS("SUBS").Total = (vISPTReglamento / vDiasPeriodo) * vExcedente3
            ' SUBN takes the remainder of the same bracket amount that the factor left out.
            ' Example: a bracket amount of 100 with factor 0.8 puts 80 into SUBS and 20 into SUBN,
            ' before pro-rating.
            moCONCEPTOS("SUBN").Total = (((vOperaciones2 - vLimiteInferior2) * vExcedente * vExcedente2) + vCuotaFija2 - vISPTReglamento) / vDiasPeriodo * vExcedente3
            '##############################################
            'CReditoAlSalario
            vCouta2 = moTABLA_CREDITO.CuotaFija

            ' CRED is the credit table's fixed quota pro-rated to the period's days. Any nonzero
            ' Cap overrides it, without checking Capturado, unlike IMP1.
            moCONCEPTOS("CRED").Total = (vCouta2 / vDiasPeriodo) * vExcedente3
            If moCONCEPTOS("CRED").Cap1 <> 0 Then
                moCONCEPTOS("CRED").Total = moCONCEPTOS("CRED").Cap1
            ElseIf moCONCEPTOS("CRED").Cap2 <> 0 Then
                moCONCEPTOS("CRED").Total = moCONCEPTOS("CRED").Cap2
            ElseIf moCONCEPTOS("CRED").Cap3 <> 0 Then
                moCONCEPTOS("CRED").Total = moCONCEPTOS("CRED").Cap3
            End If

            'Si el resultado ISPT - ISPT Reglamento es mayor a 0 se considera como 51ISPT y las otras variables cargo y favor se iguala a cero
            vISPTTotal = moCONCEPTOS("IMP1").Total - (moCONCEPTOS("SUBS").Total + moCONCEPTOS("CRED").Total)
            ' The net result goes to 51 when positive, or to 51A otherwise, and the other concept
            ' is set to 0. Example: IMP1 300, SUBS 100 and CRED 250 give -50 in 51A and 0 in 51. A
            ' net of exactly 0 leaves both at 0.
            If vISPTTotal > 0 Then
                moCONCEPTOS("51").Total = vISPTTotal
                moCONCEPTOS("51A").Total = 0
            Else
                moCONCEPTOS("51").Total = 0
                moCONCEPTOS("51A").Total = vISPTTotal
            End If


            ' A captured 51 replaces the net tax only when Capturado is set. It does not move any
            ' amount into or out of 51A.
            If moCONCEPTOS("51").Capturado Then
                If moCONCEPTOS("51").Cap1 <> 0 Then
                    moCONCEPTOS("51").Total = moCONCEPTOS("51").Cap1
                ElseIf moCONCEPTOS("51").Cap2 <> 0 Then
                    moCONCEPTOS("51").Total = moCONCEPTOS("51").Cap2
                ElseIf moCONCEPTOS("51").Cap3 <> 0 Then
                    moCONCEPTOS("51").Total = moCONCEPTOS("51").Cap3
                End If
            End If

            ' 51A takes any nonzero Cap whether or not it is marked as captured, so a stored Cap
            ' value always wins over the computed credit.
            If moCONCEPTOS("51A").Cap1 <> 0 Then
                moCONCEPTOS("51A").Total = moCONCEPTOS("51A").Cap1
            ElseIf moCONCEPTOS("51A").Cap2 <> 0 Then
                moCONCEPTOS("51A").Total = moCONCEPTOS("51A").Cap2
            ElseIf moCONCEPTOS("51A").Cap3 <> 0 Then
                moCONCEPTOS("51A").Total = moCONCEPTOS("51A").Cap3
            End If

        Catch ex As Exception
            ' The error is shown and swallowed. Totals written before the failing step stay in the
            ' collection.
            System.Windows.Forms.MessageBox.Show("d_51_ISPT_SA_ (" & moTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the extra tax (51B) on the portions of concepts 30, 21, 16, 16A and 22 whose
    ''' Reglamento is 86. For each one, a thirtieth-of-a-year share (amount / 365 * 30) is added to
    ''' 30 days of salary. The tax increase divided by that share gives a marginal rate, and the
    ''' rate is applied to the concept's full amount. The five results are summed into 51B, which is
    ''' floored at 0.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' moIMPUESTOS holds the base 30-day tax that every difference is measured against.
        ' moIMPUESTOSExtra serves concept 30 only. moIMPUESTOSExtLav is reused for 21, 16, 16A and
        ' 22, so its ISPT must be read right after each calculation, before the next call replaces
        ' it.
        Dim moIMPUESTOS As New CLS_IMPUESTOS
        Dim moIMPUESTOSExtra As New CLS_IMPUESTOS
        Dim moIMPUESTOSExtLav As New CLS_IMPUESTOS
        Try
            Dim moCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Fixed 30-day month for the base salary and for the share of each annual amount.
            Dim vDiasExtraISPT As Integer = 30
            Dim vImporteBruto As Double
            Dim vImporteProporcional, vImporteBrutoProporcional, vImporteUnitarioIsptDiferente, vIsptDifImporte, vIsptDifImporteExtra As Double

            Dim vPrimaDominProp As Double
            Dim vPrima16Prop As Double
            Dim vEuvProp As Double

            Dim vIsptProp, vIsptPropIsptExtra, vIsptPropIsptExtra16A, vIsptEuvProp As Double
            '30 DIAS PARA EL CALCULO DE IMPUESTOS DIARIO PROPORCIONAL MENSUAL NEGATIVO

            'CALCULO ISPT DIARIO----------------------------------------------------------------------------------
            vImporteBruto = mTRABAJADOR.SueldoDiario * vDiasExtraISPT
            ' Base tax without employment subsidy on 30 days of daily salary. Each concept's extra
            ' tax is the rise above this figure.
            moIMPUESTOS.CalculoReglamento113SinSubsEmp_(vImporteBruto)

            'CALCULO PRIMA DOMINICAL  SIN GRAVAR-------------------------------------------------------------------
            If moCONCEPTOS("30").Reglamento = 86 Then
                ' A captured 51B takes its Cap1 as the concept-30 part. The final total is later
                ' set to Cap1 anyway, so the other parts do not reach 51B in that case.
                If moCONCEPTOS("51B").Capturado = True Then
                    vIsptDifImporte = moCONCEPTOS("51B").Cap1

                Else
                    'Operacion Secundaria
                    vPrimaDominProp = moCONCEPTOS("30").Total - moCONCEPTOS("EX30").Total 'PorDifenenciaSalarial
                    ' Only the non-exempt part of 30 is used (Total minus EX30). Example: 3650
                    ' gives 3650 / 365 * 30 = 300 added to the monthly base.
                    vImporteProporcional = vPrimaDominProp / 365 * vDiasExtraISPT
                    vImporteBrutoProporcional = vImporteBruto + vImporteProporcional
                    moIMPUESTOSExtra.CalculoReglamento113SinSubsEmp_(vImporteBrutoProporcional)
                    vIsptDifImporteExtra = moIMPUESTOSExtra.ISPT - moIMPUESTOS.ISPT 'Monto del Prima proporcional sin subsidio
                    'calculo de Factor ISPT
                    If vImporteProporcional <> 0 Then
                        ' Marginal rate = added tax / added income. Example: if the base 6000 is
                        ' taxed 500 and 6300 is taxed 560, the rate is 60 / 300 = 0.2, and the
                        ' full 3650 gives 730. A zero share skips the division and yields 0.
                        vImporteUnitarioIsptDiferente = vIsptDifImporteExtra / vImporteProporcional 'Calculo de factor 
                        vIsptDifImporte = vPrimaDominProp * vImporteUnitarioIsptDiferente
                    Else
                        vIsptDifImporte = 0
                    End If
                    ' When either annual-adjustment concept 890Z or 590Z is captured with a
                    ' nonzero Cap1, the concept-30 part is dropped.
                    If (moCONCEPTOS("890Z").Capturado = True Or moCONCEPTOS("590Z").Capturado = True) And (moCONCEPTOS("890Z").Cap1 <> 0 Or moCONCEPTOS("590Z").Cap1 <> 0) Then
                        vIsptDifImporte = 0
                    End If
                End If
            Else
                ' Concepts not under Reglamento 86 contribute nothing.
                vIsptDifImporte = 0
            End If


            'CALCULO PRIMA 21 SIN GRAVAR-------------------------------------------------------------------
            If moCONCEPTOS("21").Reglamento = 86 Then
                'Operacion Secundaria
                vPrimaDominProp = moCONCEPTOS("21").Total - moCONCEPTOS("EX21").Total 'PorDifenenciaSalarial
                ' Like 30, concept 21 uses only its non-exempt part (Total minus EX21).
                vImporteProporcional = vPrimaDominProp / 365 * vDiasExtraISPT
                vImporteBrutoProporcional = vImporteBruto + vImporteProporcional
                moIMPUESTOSExtLav.CalculoReglamento113SinSubsEmp_(vImporteBrutoProporcional)
                vIsptDifImporteExtra = moIMPUESTOSExtLav.ISPT - moIMPUESTOS.ISPT 'Monto del Prima proporcional sin subsidio

                'calculo de Factor ISPT
                If vImporteProporcional <> 0 Then
                    vImporteUnitarioIsptDiferente = vIsptDifImporteExtra / vImporteProporcional 'Calculo de factor 
                    vIsptProp = vPrimaDominProp * vImporteUnitarioIsptDiferente
                Else
                    vIsptProp = 0
                End If
            Else
                vIsptProp = 0
            End If

            'ISPT EXTRA VACACIONES
            If moCONCEPTOS("16").Reglamento = 86 Then

                ' Unlike 30 and 21, concept 16 uses its whole Total, with no exempt amount
                ' subtracted.
                vPrima16Prop = moCONCEPTOS("16").Total
                vImporteProporcional = vPrima16Prop / 365 * vDiasExtraISPT
                vImporteBrutoProporcional = vImporteBruto + vImporteProporcional
                ' This reuses the calculator from concept 21. The difference on the next line must
                ' read its ISPT immediately, before 16A or 22 recalculate it.
                moIMPUESTOSExtLav.CalculoReglamento113SinSubsEmp_(vImporteBrutoProporcional)

                vIsptDifImporteExtra = moIMPUESTOSExtLav.ISPT - moIMPUESTOS.ISPT 'Monto del Prima proporcional sin subsidio
                'calculo de Factor ISPT
                If vImporteProporcional <> 0 Then
                    vImporteUnitarioIsptDiferente = vIsptDifImporteExtra / vImporteProporcional 'Calculo de factor 
                    vIsptPropIsptExtra = vPrima16Prop * vImporteUnitarioIsptDiferente
                Else
                    vIsptPropIsptExtra = 0
                End If
            Else
                vIsptPropIsptExtra = 0
            End If

            ' Same marginal-rate steps as concept 16, applied to 16A's full Total.
            If moCONCEPTOS("16A").Reglamento = 86 Then
                vPrima16Prop = moCONCEPTOS("16A").Total
                vImporteProporcional = vPrima16Prop / 365 * vDiasExtraISPT
                vImporteBrutoProporcional = vImporteBruto + vImporteProporcional
                moIMPUESTOSExtLav.CalculoReglamento113SinSubsEmp_(vImporteBrutoProporcional)

                vIsptDifImporteExtra = moIMPUESTOSExtLav.ISPT - moIMPUESTOS.ISPT 'Monto del Prima proporcional sin subsidio
                'calculo de Factor ISPT
                If vImporteProporcional <> 0 Then
                    vImporteUnitarioIsptDiferente = vIsptDifImporteExtra / vImporteProporcional 'Calculo de factor 
                    vIsptPropIsptExtra16A = vPrima16Prop * vImporteUnitarioIsptDiferente
                Else
                    vIsptPropIsptExtra16A = 0
                End If
            Else
                vIsptPropIsptExtra16A = 0
            End If


            ' Same marginal-rate steps applied to the full Total of concept 22.
            If moCONCEPTOS("22").Reglamento = 86 Then
                'Operacion Secundaria
                vEuvProp = moCONCEPTOS("22").Total
                vImporteProporcional = vEuvProp / 365 * vDiasExtraISPT
                vImporteBrutoProporcional = vImporteBruto + vImporteProporcional
                moIMPUESTOSExtLav.CalculoReglamento113SinSubsEmp_(vImporteBrutoProporcional)
                vIsptDifImporteExtra = moIMPUESTOSExtLav.ISPT - moIMPUESTOS.ISPT 'Monto del Prima proporcional sin subsidio

                'calculo de Factor ISPT
                If vImporteProporcional <> 0 Then
                    vImporteUnitarioIsptDiferente = vIsptDifImporteExtra / vImporteProporcional 'Calculo de factor 
                    vIsptEuvProp = vEuvProp * vImporteUnitarioIsptDiferente
                Else
                    vIsptEuvProp = 0
                End If
            Else
                vIsptEuvProp = 0
            End If
            'TOTAL---
            If moCONCEPTOS("51B").Capturado Then
                ' A captured 51B takes Cap1 only. Cap2 and Cap3 are ignored here, unlike in
                ' d_51B_AJUSTE_ISPT_.
                moCONCEPTOS("51B").Total = moCONCEPTOS("51B").Cap1
            Else
                ' Sum of the five parts. Each part can be negative when its tax difference is
                ' negative.
                moCONCEPTOS("51B").Total = vIsptDifImporte + vIsptProp + vIsptPropIsptExtra + vIsptPropIsptExtra16A + vIsptEuvProp
                ' A negative sum is stored as 0, so 51B never reduces tax.
                If moCONCEPTOS("51B").Total < 0 Then
                    moCONCEPTOS("51B").Total = 0
                End If
            End If
            ' In a period flagged IsEspecial but not IsEspecial2, the regular tax concepts are
            ' cleared. This only holds if d_51_ISPT_SA_ has already run, because running it
            ' afterwards would set them again.
            If mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False Then
                moCONCEPTOS("51A").Total = 0
                moCONCEPTOS("51").Total = 0
                moCONCEPTOS("IMP1").Total = 0
                moCONCEPTOS("CRED").Total = 0
            End If
        Catch ex As Exception
            ' The error is shown and swallowed, leaving whatever 51B value was reached.
            System.Windows.Forms.MessageBox.Show("CLS_ZENRANOR.d__REGLAMENTO_86_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Sets 51C to a captured amount, or else to PGR3 times the effective tax rate of one calendar
    ''' month's salary. mSALDOS is not read.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim vDiasPeriodo As Integer
        Dim vImporteBruto, Isptbrutodel As Double
        Dim vTasaIsptReferencia As Double = 0.0

        Dim MoImpuestos113 As New CLS_IMPUESTOS
        Try

            ' moCONCEPTO is the collection's own 51C item, so setting its Total changes the shared
            ' concept.
            Dim moCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("51C")
            ' When captured, the first nonzero Cap is used. If all are zero, 51C is explicitly set
            ' to 0.
            If moCONCEPTO.Capturado Then
                If moCONCEPTO.Cap1 <> 0 Then
                    moCONCEPTO.Total = moCONCEPTO.Cap1
                ElseIf moCONCEPTO.Cap2 <> 0 Then
                    moCONCEPTO.Total = moCONCEPTO.Cap2
                ElseIf moCONCEPTO.Cap3 <> 0 Then
                    moCONCEPTO.Total = moCONCEPTO.Cap3
                Else
                    moCONCEPTO.Total = 0
                End If
            Else
                'ISPT BRUTO
                vDiasPeriodo = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' The month of the period's start date sets the day count, e.g. 29 for a 29-day
                ' February. Example: 200 a day over 30 days gives 6000. A tax of 600 then gives a
                ' rate of 0.10, and a PGR3 of 1000 gives 51C = 100.
                vImporteBruto = mTRABAJADOR.SueldoDiario * vDiasPeriodo
                MoImpuestos113.CalculoReglamento113_(vImporteBruto)
                ' A zero daily salary makes this divisor zero, and Double division then yields NaN
                ' or infinity rather than an error.
                vTasaIsptReferencia = MoImpuestos113.ISPT / vImporteBruto
                Isptbrutodel = mCONCEPTOS("PGR3").Total * vTasaIsptReferencia
                moCONCEPTO.Total = Isptbrutodel
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Turns a captured 51D adjustment into 890Z (when negative) or 590Z (when positive), then
    ''' clears 51D completely. A second call in the same run therefore finds nothing to do.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim moCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("51D")
            ' A non-captured 51D is left untouched, and 890Z and 590Z are not changed.
            If moCONCEPTO.Capturado = True Then
                If moCONCEPTO.Cap1 <> 0 Then
                    If moCONCEPTO.Cap1 < 0 Then
                        ' The negative amount is stored as a positive value. Example: Cap1 -250
                        ' sets 890Z to 250.
                        mCONCEPTOS("890Z").Total = moCONCEPTO.Cap1 * -1
                    ElseIf moCONCEPTO.Cap1 > 0 Then
                        mCONCEPTOS("590Z").Total = moCONCEPTO.Cap1
                    End If
                End If

                ' Clearing the captures and the Capturado flag keeps the same adjustment from
                ' being moved again on a later call.
                mCONCEPTOS("51D").Cap1 = 0
                mCONCEPTOS("51D").Cap2 = 0
                mCONCEPTOS("51D").Cap3 = 0

                mCONCEPTOS("51D").Total = 0
                mCONCEPTOS("51D").Exento = 0
                mCONCEPTOS("51D").Capturado = False

            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Any nonzero Cap on 51B replaces its Total, in the order Cap1, Cap2, Cap3, without checking
    ''' Capturado. If every Cap is zero, whatever 51B already held is kept.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim moCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If moCONCEPTOS("51B").Cap1 <> 0 Then
                moCONCEPTOS("51B").Total = moCONCEPTOS("51B").Cap1
            ElseIf moCONCEPTOS("51B").Cap2 <> 0 Then
                moCONCEPTOS("51B").Total = moCONCEPTOS("51B").Cap2
            ElseIf moCONCEPTOS("51B").Cap3 <> 0 Then
                moCONCEPTOS("51B").Total = moCONCEPTOS("51B").Cap3
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets 51C from its capture, or else draws this period's instalment from each pending 51C
    ''' balance.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim vSaldoTmp As Double
            Dim moSaldo As CLS_SALDOS

            ' When captured, only Cap1 counts. A zero Cap1 yields 0.
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                ' Without a balances collection, 51C keeps whatever Total it had on entry.
                If Not (mSALDOS Is Nothing) Then
                    For Each moSaldo In mSALDOS
                        ' Only balances whose concept key is 51C are read. Total and Saldo are
                        ' incremented rather than set, so they add to the values 51C holds on
                        ' entry.
                        If moSaldo.ClaveConcepto = "51C" Then
                            ' Each 51C balance gives up its Descuento while it exceeds it,
                            ' otherwise the whole remaining Saldo. Example: 1000 with 300 gives
                            ' 300 and leaves 700; 200 with 300 gives 200 and leaves 0. With
                            ' several 51C balances, Total and Saldo both accumulate.
                            vSaldoTmp = moSaldo.Saldo - moSaldo.Descuento
                            mCONCEPTOS("51C").Total += IIf(vSaldoTmp > 0, moSaldo.Descuento, moSaldo.Saldo)
                            mCONCEPTOS("51C").Saldo += IIf(vSaldoTmp > 0, vSaldoTmp, 0)
                        End If
                    Next
                End If
            End If


        Catch ex As Exception
            ' The error is shown and swallowed. Amounts already added stay in 51C.
            System.Windows.Forms.MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "COMPLEMENTO"

    ''' <summary>
    ''' Sets 51E from the first nonzero Cap, in order, without checking Capturado. With every Cap
    ''' zero, Total is left as it was.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim moCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If moCONCEPTOS("51E").Cap1 <> 0 Then
                moCONCEPTOS("51E").Total = moCONCEPTOS("51E").Cap1
            ElseIf moCONCEPTOS("51E").Cap2 <> 0 Then
                moCONCEPTOS("51E").Total = moCONCEPTOS("51E").Cap2
            ElseIf moCONCEPTOS("51E").Cap3 <> 0 Then
                moCONCEPTOS("51E").Total = moCONCEPTOS("51E").Cap3
            End If

            '51E COMPLEMENTO SUBSIDIO DEMPLEO

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured 51F takes Cap1 even when it is zero. Otherwise Total is not touched.
    ''' </summary>
    Public Function d_51F_AjusteDeImpuesto(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim moCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If moCONCEPTOS("51F").Capturado Then
                moCONCEPTOS("51F").Total = moCONCEPTOS("51F").Cap1
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51F_AjusteDeImpuesto : " & ex.Message)
        End Try

    End Function

#End Region

#Region "IMSS"

    ''' <summary>
    ''' Computes the IMSS deduction 52 from the worker's integrated daily salary and the latest rate
    ''' row in dbPORCIMSS. The salary is multiplied by the period's contribution days in five parts,
    ''' and the parts are added.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '*****************************************************************
            Dim moCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim moPERIODO As CLS_PERIODO = mPERIODO
            Dim moTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            '*****************************************************************
            Dim moANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            '*****************************************************************
            Dim vSALARIO_MINIMO As Double = IIf(mCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            '*****************************************************************
            Dim vSalarioMinimoDf As Double = IIf(mCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            '*****************************************************************
            Dim mDiasEnElMes As Double = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            ' The absence totals built in steps 1 and 2 are floored at zero but do not enter the
            ' 52 amount computed below.
            Dim vAusentismosAcumulado, vAusentismos, vDiasProporcionales, vDiasBase As Double
            '*****************************************************************
            '1 EXTRAER AUSENTISMOS ACUMULADOS
            vAusentismosAcumulado = moANUALES("DAUS").AcumuladoMensual
            ' Accumulated absences exclude incapacity days and the DIASM and DIAST days.
            vAusentismosAcumulado = vAusentismosAcumulado - (moANUALES("DINCAP").AcumuladoMensual + moANUALES("DIASM").AcumuladoMensual + moANUALES("DIAST").AcumuladoMensual)
            ' The first 7 accumulated days are forgiven. Example: 10 gives 3 and 5 gives 0.
            If vAusentismosAcumulado >= 7 Then
                vAusentismosAcumulado = vAusentismosAcumulado - 7
            Else
                vAusentismosAcumulado = 0
            End If


            '2 EXTRAER AUSENTISMOS DEL PERIODO ACTUAL
            vAusentismos = mCONCEPTOS("DAUS").Total
            vAusentismos = vAusentismos - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + moCONCEPTOS("DIAST").Total)
            Dim vAusentismosTotal As Double = vAusentismosAcumulado + vAusentismos

            vAusentismosTotal = IIf(vAusentismosTotal < 0, 0, vAusentismosTotal)

            ' Sum of the period's day concepts, before any extra day for confianza workers is
            ' added.
            vDiasBase = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DFXV").Total + mCONCEPTOS("DPXP").Total + mCONCEPTOS("DIASX").Total

            'Si es confianza solo de los trabajadores
            Dim DiasConfianza As Double = 0
            ' One extra contribution day is added only when all five conditions hold: a 31-day
            ' month, a category starting with Q, a month-end period, a worker type starting with
            ' C, and PagoConfianza switched on.
            If mDiasEnElMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True And Mid(moTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                DiasConfianza = 1
            End If

            Dim moCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("52")
            Dim vDiasProporcionalesEMP9, vDiasProporcionalesEMP6, vDiasProporcionalesEMP3, vDiasProporcionalesEMP25, vDiasQuincenales As Double
            ' These starting values are replaced by vDiasCuotasTotal in the computed branch.
            vDiasProporcionalesEMP9 = vDiasBase
            vDiasProporcionalesEMP6 = vDiasBase
            vDiasProporcionalesEMP3 = vDiasBase
            vDiasProporcionalesEMP25 = vDiasBase
            vDiasQuincenales = vDiasBase

            ' A captured 52 takes Cap1, and the rate calculation is skipped entirely.
            If moCONCEPTO.Capturado Then
                moCONCEPTO.Total = moCONCEPTO.Cap1
            ElseIf mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                ' A daily salary at or below gPARAMS02.SalarioMinimoDf pays no IMSS. This test
                ' uses that value even when AplicaUma selects the UMA figure for the bracket
                ' limits.
                mCONCEPTOS("52").Total = 0
            Else
                Dim vDiasAguinaldo As Double = (mCONCEPTOS("DVAC").Total * mCONCEPTOS("21").Total + (mCONCEPTOS("30").Total)) / 365
                Dim vDiasADescontar As Double = ((mCONCEPTOS("10").Total + mCONCEPTOS("19").Total + mCONCEPTOS("18").Total + mCONCEPTOS("17").Total + mCONCEPTOS("45").Total) / vDiasBase)

                Dim vSueldoBaseIntegrado As Double = mTRABAJADOR.SueldoIntegrado

                ' The newest rate row dated on or before the period's end is used. With no row, every rate
                ' stays 0 and 52 comes out 0.
                Dim vFilas() As DataRow = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                ' Each rate defaults to 0 when no row matches, so the parts below then come out 0.
                Dim vCasillero As Double
                Dim vPatronPorcExcedentes As Double
                Dim vPatronPorcPrestDinero As Double
                Dim vPatronPorcGastosMed As Double
                Dim vPatronPorcInvVivienda As Double
                ' These two are Integers, so any fractional value read from the table is rounded
                ' to a whole number on assignment.
                Dim vPatronPorcCVStotal As Integer
                Dim vPatronPorcCVS As Integer
                ' Only the first row is read, which is the newest because of the descending date
                ' order.
                If vFilas.Length > 0 Then
                    Dim vFila As DataRow = vFilas(0)
                    ' A DBNull column is read as 0 instead of raising a conversion error.
                    vCasillero = IIf(Not IsDBNull(vFila("cpt")), vFila("cpt"), 0)
                    vPatronPorcExcedentes = IIf(Not IsDBNull(vFila("pdt")), vFila("pdt"), 0)
                    vPatronPorcPrestDinero = IIf(Not IsDBNull(vFila("crpt")), vFila("crpt"), 0)
                    vPatronPorcGastosMed = IIf(Not IsDBNull(vFila("ivt")), vFila("ivt"), 0)
                    vPatronPorcInvVivienda = IIf(Not IsDBNull(vFila("cvt")), vFila("cvt"), 0)
                    vPatronPorcCVStotal = IIf(Not IsDBNull(vFila("cvst")), vFila("cvst"), 0)
                    vPatronPorcCVS = IIf(Not IsDBNull(vFila("ivst")), vFila("ivst"), 0)
                End If
                ' Contribution days are the same day concepts as vDiasBase, plus the possible
                ' extra confianza day.
                Dim vDiasCuotasTotal As Double = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("SEPD").Total + DiasConfianza + mCONCEPTOS("DFXV").Total + mCONCEPTOS("DPXP").Total + mCONCEPTOS("DIASX").Total
                Dim vFaltas As Double = mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total

                'Cuando es Quincenal 
                If moPERIODO.Categoria = "QUINCENAL" And vFaltas >= 15 Then
                    ' In a QUINCENAL period with 15 or more days of incapacity and DIASM or DIAST
                    ' days, the extra confianza day is removed again.
                    vDiasCuotasTotal -= DiasConfianza
                End If

                ' Absence days that are not incapacity, DIASM or DIAST days. This is floored at
                ' zero below.
                Dim vDiasInvalidezVAusentismos As Double = mCONCEPTOS("DAUS").Total - vFaltas
                ' Negative day counts are clamped to 0, so no negative contribution can arise from
                ' the day count.
                vDiasCuotasTotal = IIf(vDiasCuotasTotal <= 0, 0, vDiasCuotasTotal)
                vFaltas = IIf(vFaltas <= 0, 0, vFaltas)
                vDiasInvalidezVAusentismos = IIf(vDiasInvalidezVAusentismos <= 0, 0, vDiasInvalidezVAusentismos)
                If vDiasCuotasTotal < vFaltas + vDiasInvalidezVAusentismos Then
                    vFaltas = 0
                End If
                ' Each of the four parts uses the same number of days.
                vDiasProporcionalesEMP25 = vDiasCuotasTotal
                vDiasProporcionalesEMP3 = vDiasCuotasTotal
                vDiasProporcionalesEMP9 = vDiasCuotasTotal
                vDiasProporcionalesEMP6 = vDiasCuotasTotal

                ' Only the salary above three times the selected minimum wage or UMA pays this
                ' rate. Example: an integrated salary of 500, a minimum of 100, a rate of 1.1 and
                ' 15 days give (500 - 300) * 0.011 * 15 = 33. A salary below the threshold is
                ' floored to 0.
                Dim vCuotaPatronal1 As Double = (vSueldoBaseIntegrado - (vSALARIO_MINIMO * 3)) * (vCasillero / 100) * vDiasProporcionalesEMP25
                If vCuotaPatronal1 < 0 Then
                    vCuotaPatronal1 = 0
                End If


                ' These two parts apply their rates to the full integrated salary, with no cap.
                Dim vCuotaPatronal2 As Double = vSueldoBaseIntegrado * (vPatronPorcExcedentes / 100) * vDiasProporcionalesEMP3
                Dim vCuotaPatronal3 As Double = vSueldoBaseIntegrado * (vPatronPorcPrestDinero / 100) * vDiasProporcionalesEMP3

                Dim vValidacionSi As Double
                Dim CuotaPatronal4 As Double
                Dim CuotaPatronal5 As Double
                ' The salary is capped at vPatronPorcCVS times the minimum or UMA. Example: a
                ' salary of 3000 with a minimum of 100 and a multiple of 25 uses 2500 as the base.
                ' A salary below the cap uses its own value.
                If mTRABAJADOR.SueldoIntegrado >= (vPatronPorcCVS * vSALARIO_MINIMO) Then
                    vValidacionSi = vSALARIO_MINIMO * vPatronPorcCVS
                    CuotaPatronal4 = (vValidacionSi * (vPatronPorcGastosMed / 100)) * vDiasProporcionalesEMP9
                Else
                    CuotaPatronal4 = (mTRABAJADOR.SueldoIntegrado * (vPatronPorcGastosMed / 100)) * vDiasProporcionalesEMP9
                End If

                ' Same cap logic as the previous part, but the multiple is vPatronPorcCVStotal and
                ' the rate is vPatronPorcInvVivienda.
                If mTRABAJADOR.SueldoIntegrado >= (vPatronPorcCVStotal * vSALARIO_MINIMO) Then
                    vValidacionSi = vSALARIO_MINIMO * vPatronPorcCVStotal
                    CuotaPatronal5 = (vValidacionSi * (vPatronPorcInvVivienda / 100)) * vDiasProporcionalesEMP6
                Else
                    CuotaPatronal5 = (mTRABAJADOR.SueldoIntegrado * (vPatronPorcInvVivienda / 100)) * vDiasProporcionalesEMP6
                End If

                If vCuotaPatronal1 < 0 Then
                    vCuotaPatronal1 = 0
                End If

                ' 52 is the sum of the five parts, and 52A is reset to 0 whenever 52 is computed
                ' this way.
                mCONCEPTOS("52").Total = vCuotaPatronal1 + vCuotaPatronal2 + vCuotaPatronal3 + CuotaPatronal4 + CuotaPatronal5
                mCONCEPTOS("52A").Total = 0
            End If


        Catch ex As Exception
            ' The error is shown and swallowed, and 52 keeps whatever value it had reached.
            System.Windows.Forms.MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "PRESTACIONES"

    ''' <summary>
    ''' Keeps 53 and 45 equal. A captured 53 forces its Cap1 into both concepts. Otherwise 53 copies
    ''' 45, so 45 must already be computed for the copy to be meaningful.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim moCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If moCONCEPTOS("53").Capturado Then
                moCONCEPTOS("53").Total = moCONCEPTOS("53").Cap1
                ' Sacado de BONODIST
                moCONCEPTOS("45").Total = moCONCEPTOS("53").Cap1
            Else
                ' Without a capture, 53 simply mirrors 45's current Total.
                moCONCEPTOS("53").Total = moCONCEPTOS("45").Total
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets 53A from its capture and adds its Total to the taxable amount PGR1. It must run before
    ''' d_51_ISPT_SA_ for the tax to include it. Running it twice adds the amount twice.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim moCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If moCONCEPTOS("53A").Capturado Then
                moCONCEPTOS("53A").Total = moCONCEPTOS("53A").Cap1
            End If
            'SE AGREGA AL GRAVADO DEL BRUTO
            moCONCEPTOS("PGR1").Total += moCONCEPTOS("53A").Total

            ' The whole amount is treated as taxable: Exento is 0, so Gravado equals Total.
            moCONCEPTOS("53A").Exento = 0
            moCONCEPTOS("53A").Gravado = moCONCEPTOS("53A").Total - moCONCEPTOS("53A").Exento

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same steps as d_53A_CUOTA_SIND_EXTRAORD, applied to 53B. Its Total is added to PGR1 on every
    ''' call, captured or not.
    ''' </summary>
    Public Function d_53B_C_SINDICAL_ORDINARIA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim moCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If moCONCEPTOS("53B").Capturado Then
                moCONCEPTOS("53B").Total = moCONCEPTOS("53B").Cap1
            End If
            'SE AGREGA AL GRAVADO DEL BRUTO
            moCONCEPTOS("PGR1").Total += moCONCEPTOS("53B").Total

            ' Exento is forced to 0, so Gravado always equals Total.
            moCONCEPTOS("53B").Exento = 0
            moCONCEPTOS("53B").Gravado = moCONCEPTOS("53B").Total - moCONCEPTOS("53B").Exento
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_53B_C_SINDICAL_ORDINARIA : " & ex.Message)
        End Try

    End Function

#End Region

End Class
