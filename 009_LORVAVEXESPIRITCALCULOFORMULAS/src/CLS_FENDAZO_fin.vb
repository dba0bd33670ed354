' Computes a settlement run: overtime with a shared exemption cap, retirement gratification,
' indemnity and seniority premium from the settlement record, savings liquidation from balances,
' and settlement income tax, with ProcesarCalculoFiniquito running the whole sequence. Every
' method works on the shared mCONCEPTOS collection. Earlier steps write Total, Exento and Gravado,
' and later steps read them, so PGR1 gathers taxable amounts that d_51_ISPT_FIN turns into IMP1,
' CRED, 51 and 51A. Where a concept is overridden, Cap1, Cap2 and Cap3 are tried in that order,
' and a zero Cap counts as not given. Each method here catches its own exceptions and shows the
' message in a dialog, so a failure leaves the collection partly updated and the sequence goes on.
Imports System.Windows.Forms
Imports NASACORP.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MODULOS

''' <summary>
''' Settlement variant of CLS_FENDAZO. Each step reads and writes Total, Exento and Gravado on
''' concepts keyed by code in mCONCEPTOS. The Functions have no Return, so results live only in
''' the collection.
''' </summary>
Public Class CLS_FENDAZO_fin
    Inherits CLS_FENDAZO

#Region "Pagos"
    ''' <summary>
    ''' Splits concepts 10, 17 and 18 into exempt and taxable parts under one cap of SueldoMinimo *
    ''' 5 * Dias. The cap is used up in order 10, then 17, then 18, so each later concept only gets
    ''' what EX10 and EX17 left. Taxable parts are added to PGR1, and concept 11 is fully taxable.
    ''' PGR1 is only ever added to in this method, never reset.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                Dim Trabajador As CLS_TRABAJADOR
                Trabajador = mTRABAJADOR
                Dim SueldoMinimo As Double = 0.0

                ' Totals of 10, 11 and EX10 are cleared at the start. 17, 18, EX17 and EX18 are
                ' not cleared here, so they keep their previous values when their concepts are not
                ' captured.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                ' A Cap1 on concept 10 below 9 gives one day of cap, and anything else gives two.
                ' For example, Cap1 8 gives Dias 1, so with a base of 100 the cap is 100 * 5 * 1 =
                ' 500. The same Dias also sizes the caps of 17 and 18, even though it is read only
                ' from concept 10.
                Dim Dias As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)

                If ((.Item("10").Capturado)) Then
                    ' Cap1 alone is multiplied by SueldoDiario / 8 * 2. For example, SueldoDiario
                    ' 400 and Cap1 3 give 400 / 8 * 2 * 3 = 300. Cap2 alone is taken as the
                    ' amount. If both are nonzero, or both are zero, Total stays at the 0 set
                    ' above.
                    If (.Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0) Then
                        .Item("10").Total = Trabajador.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    End If

                    If (.Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0) Then
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    ' Exento_UMA picks gPARAMS02.UMA_Diario instead of SalarioMinimoDf. That base
                    ' serves both the low-wage test and the cap.
                    SueldoMinimo = IIf(.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim ExentoMax As Double = SueldoMinimo * 5 * Dias

                    ' A worker at or below the base gets the whole amount exempt, and nothing is
                    ' added to PGR1. Otherwise half is exempt while it fits under ExentoMax, and
                    ' the rest goes to PGR1. Past the cap only ExentoMax is exempt. For example,
                    ' Total 1200 and ExentoMax 500 give half = 600 > 500, so Exento 500, Gravado
                    ' 700 and PGR1 += 700.
                    If (Trabajador.SueldoDiario <= SueldoMinimo) Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    ElseIf (.Item("10").Total / 2 <= ExentoMax) Then
                        .Item("EX10").Total = .Item("10").Total / 2
                        .Item("PGR1").Total = .Item("PGR1").Total + (.Item("10").Total / 2)
                        .Item("10").Exento = .Item("10").Total / 2
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        .Item("EX10").Total = ExentoMax
                        .Item("PGR1").Total = .Item("PGR1").Total + (.Item("10").Total - ExentoMax)
                        .Item("10").Exento = ExentoMax
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    End If
                End If

                If (.Item("11").Capturado) Then
                    ' Concept 11 uses three times the SueldoDiario / 8 rate and has no exemption,
                    ' so its whole Total joins PGR1. For example, SueldoDiario 400 and Cap1 2 give
                    ' 400 / 8 * 3 * 2 = 300. Cap2 is not consulted for this concept.
                    .Item("11").Total = Trabajador.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                'FIN
                If (.Item("17").Capturado) Then
                    If (.Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0) Then
                        ' Concept 17 uses the full daily wage rather than the / 8 rate:
                        ' SueldoDiario * 2 * Cap1.
                        .Item("17").Total = Trabajador.SueldoDiario * 2 * .Item("17").Cap1
                    End If

                    If (.Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0) Then
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    SueldoMinimo = IIf(.Item("17").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim ExentoMax As Double = SueldoMinimo * 5 * Dias

                    If (Trabajador.SueldoDiario <= SueldoMinimo) Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    ElseIf ((.Item("17").Total / 2) + .Item("EX10").Total <= ExentoMax) Then
                        .Item("EX17").Total = .Item("17").Total / 2
                        .Item("PGR1").Total = .Item("PGR1").Total + (.Item("17").Total / 2)
                        .Item("17").Exento = (.Item("17").Total / 2)
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        .Item("EX17").Total = ExentoMax - .Item("EX10").Total
                        .Item("PGR1").Total = .Item("PGR1").Total + (.Item("17").Total - .Item("EX17").Total)
                        .Item("17").Exento = ExentoMax - .Item("EX10").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End If
                End If

                'DOMINICAL
                If (.Item("18").Capturado) Then

                    ' Concept 18 is priced the same way as concept 17, from the full daily wage
                    ' times 2 times Cap1, or from Cap2 alone.
                    If (.Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0) Then
                        .Item("18").Total = Trabajador.SueldoDiario * 2 * .Item("18").Cap1
                    End If

                    If (.Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0) Then
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    SueldoMinimo = IIf(.Item("18").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim ExentoMax As Double = SueldoMinimo * 5 * Dias


                    If (Trabajador.SueldoDiario <= SueldoMinimo) Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Concept 18 is last in line for the cap. Only ExentoMax minus EX10 and
                        ' EX17 is left for it, so with ExentoMax 500, EX10 300 and EX17 200 its
                        ' exempt part is 0.
                        If ((.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total <= ExentoMax) Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("18").Total / 2)
                            .Item("18").Exento = (.Item("18").Total / 2)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = ExentoMax - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = ExentoMax - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If

                        ' When the earlier concepts used up the cap, the remainder is zero or
                        ' negative, and EX18 is then set to 0.01. Only EX18 changes here, so
                        ' concept 18's own Exento and Gravado keep the values computed above.
                        If (.Item("EX18").Total <= 0) Then
                            .Item("EX18").Total = 0.01
                        End If
                    End If

                End If

            End With


        Catch Ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & Ex.Message)
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Sets concept 32 from manual capture. If it is not captured, the value comes from the
    ''' settlement record, checked in the order amount, months, days. On the manual path Cap1 is a
    ''' count multiplied by SueldoDiario, and Cap2 or Cap3 is an amount. On the record path Cap1 is
    ''' filled with the day equivalent, counting a month as 30 days. For example, IndemnizacionMeses
    ''' 3 and SueldoDiario 400 give Cap1 90 and Total 36000.
    ''' </summary>
    Public Function p_32_GratificacionRetiro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            With mCONCEPTOS.Item("32")
                If (.Capturado) Then

                    If (.Cap1 <> 0) Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf (.Cap2 <> 0) Then
                        .Total = .Cap2
                    ElseIf (.Cap3 <> 0) Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else

                    ' If all three record fields are zero, none of these branches runs and Total
                    ' keeps whatever it held before.
                    If (mFINIQUITO.IndemnizacionMonto <> 0) Then
                        .Cap1 = mFINIQUITO.IndemnizacionMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.IndemnizacionMonto
                    ElseIf (mFINIQUITO.IndemnizacionMeses <> 0) Then
                        .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf (mFINIQUITO.IndeminizacionDias <> 0) Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    End If

                    ' Only the record path sets Exento and Gravado, and it makes the whole Total
                    ' taxable. The manual path leaves both as they were. c_EXENTOS_INDEMNIZACION_
                    ' runs after this in ProcesarCalculoFiniquito.
                    .Exento = 0
                    .Gravado = .Total

                End If
            End With

        Catch Ex As Exception

            MessageBox.Show("p_32_GratificacionRetiro : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same scheme as p_32_GratificacionRetiro, but for concept 32A, drawing on the
    ''' Antiguedad amount, months and days of the settlement record.
    ''' </summary>
    Public Function p_32A_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            With mCONCEPTOS.Item("32A")
                If (.Capturado) Then

                    If (.Cap1 <> 0) Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf (.Cap2 <> 0) Then
                        .Total = .Cap2
                    ElseIf (.Cap3 <> 0) Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else

                    If (mFINIQUITO.AntiguedadMonto <> 0) Then
                        .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf (mFINIQUITO.AntiguedadMeses <> 0) Then
                        .Cap1 = mFINIQUITO.AntiguedadMeses * 30
                        .Total = (mFINIQUITO.AntiguedadMeses * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf (mFINIQUITO.AntiguedadDias <> 0) Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If

                    .Exento = 0
                    .Gravado = .Total

                End If
            End With

        Catch Ex As Exception

            MessageBox.Show("p_32A_Indemnizacion : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 33 with the daily base capped at twice the value from GetSalarioMinimo_.
    ''' Manual Cap1 is multiplied by that capped base. Without capture, Total is the capped base
    ''' times the record's PrimaAntiguedad times the worker's Antiguedad. For example, a minimum of
    ''' 100 and SueldoDiario 350 (above 200), with PrimaAntiguedad 12 and Antiguedad 5, give 200 *
    ''' 12 * 5 = 12000.
    ''' </summary>
    Public Function p_33_PrimaAntiguedad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            With mCONCEPTOS.Item("33")

                Dim sueldoMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                If (.Capturado) Then

                    If (.Cap1 <> 0) Then

                        If (mTRABAJADOR.SueldoDiario > (sueldoMinimo * 2)) Then
                            .Total = .Cap1 * (sueldoMinimo * 2)
                        Else
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        End If

                    ElseIf (.Cap2 <> 0) Then
                        .Total = .Cap2
                    ElseIf (.Cap3 <> 0) Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                    ' Both paths make the whole Total taxable. Exento is never written by this
                    ' method.
                    .Gravado = .Total
                Else
                    If (mTRABAJADOR.SueldoDiario > (sueldoMinimo * 2)) Then
                        .Cap1 = mFINIQUITO.PrimaAntiguedad
                        .Total = ((sueldoMinimo * 2) * mFINIQUITO.PrimaAntiguedad) * mTRABAJADOR.Antiguedad
                    Else
                        .Cap1 = mFINIQUITO.PrimaAntiguedad
                        .Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * mTRABAJADOR.Antiguedad
                    End If
                    .Gravado = .Total
                End If
            End With

        Catch Ex As Exception

            MessageBox.Show("p_33_PrimaAntiguedad : " & Ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Manual capture wins, trying Cap1, Cap2 and then Cap3. Otherwise Total becomes the Saldo of
    ''' balance 64 when that entry exists, and keeps its prior value when it does not. Exento and
    ''' Gravado are not touched.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("49Y")

                If (.Capturado = True) Then
                    If (.Cap1 <> 0) Then
                        .Total = .Cap1
                    ElseIf (.Cap2 <> 0) Then
                        .Total = .Cap2
                    ElseIf (.Cap3 <> 0) Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If (mSALDOS.Item("64") IsNot Nothing) Then
                        .Total = mSALDOS.Item("64").Saldo
                    End If
                End If
            End With

        Catch Ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This method has only the manual path. When 49Z is not captured, its Total is left exactly as
    ''' it was.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS.Item("49Z")

                If (.Capturado = True) Then
                    If (.Cap1 <> 0) Then
                        .Total = .Cap1
                    ElseIf (.Cap2 <> 0) Then
                        .Total = .Cap2
                    ElseIf (.Cap3 <> 0) Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If

            End With

        Catch Ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes settlement income tax. The base is PGR1 plus the month's accumulated PGR1 from
    ''' mANUALES. If PGR1 carries a nonzero Cap, that Cap becomes PGR1 and the base becomes its
    ''' daily average over DiasImp times 30.4166. Tax is (base - LimiteInferior) * Excedente% +
    ''' CuotaFija from table 113, and the credit is the CuotaFija of table 115. Tax minus credit
    ''' lands in 51 when positive and in 51A otherwise.
    ''' </summary>
    Public Overridable Function d_51_ISPT_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim DiasImp As Double
        Dim Trabajador As CLS_TRABAJADORc
        Try

            Trabajador = mTRABAJADOR

            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Conceptos = mCONCEPTOS
            ' DiasImp adds the DVIG, DVAC and DPEND totals left by earlier steps. When it is 0,
            ' the override branches below set the base to 0 instead of dividing.
            DiasImp = Conceptos.Item("DVIG").Total + Conceptos.Item("DVAC").Total + Conceptos.Item("DPEND").Total

            Dim ConceptosManuales As CLS_COLLECTION_CONCEPTOS
            ConceptosManuales = mANUALES

            Dim miIngresoGravadoChase As Double = Conceptos.Item("PGR1").Total + ConceptosManuales("PGR1").AcumuladoMensual

            If (Conceptos.Item("PGR1").Cap1 <> 0) Then
                Conceptos.Item("PGR1").Total = Conceptos.Item("PGR1").Cap1
                ' For example, Cap1 9000 with DiasImp 15 gives 9000 / 15 * 30.4166 = 18249.96. In
                ' this case the accumulated PGR1 from mANUALES is no longer added.
                miIngresoGravadoChase = If(DiasImp > 0, (Conceptos.Item("PGR1").Total / DiasImp) * 30.4166, 0)
            ElseIf (Conceptos.Item("PGR1").Cap2 <> 0) Then
                Conceptos.Item("PGR1").Total = Conceptos.Item("PGR1").Cap2
                miIngresoGravadoChase = If(DiasImp > 0, (Conceptos.Item("PGR1").Total / DiasImp) * 30.4166, 0)
            ElseIf (Conceptos.Item("PGR1").Cap3 <> 0) Then
                Conceptos.Item("PGR1").Total = Conceptos.Item("PGR1").Cap3
                miIngresoGravadoChase = If(DiasImp > 0, (Conceptos.Item("PGR1").Total / DiasImp) * 30.4166, 0)
            End If

            Dim oTabla113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(miIngresoGravadoChase)
            CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(miIngresoGravadoChase)
            Dim oTabla115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(miIngresoGravadoChase)

            Dim miLimiteInferior As Double = oTabla113.LimiteInferior
            Dim miCuota As Double = oTabla113.CuotaFija
            Dim miExcedente As Double = oTabla113.Excedente / 100

            ' For example, base 18249.96, LimiteInferior 15000, Excedente 20 and CuotaFija 1200
            ' give 3249.96 * 0.20 + 1200 = 1849.992.
            Dim miImpuestoConexcedente As Double = ((miIngresoGravadoChase - miLimiteInferior) * miExcedente) + miCuota

            Conceptos.Item("IMP1").Total = miImpuestoConexcedente

            ' A captured IMP1 replaces the computed tax. Because a zero Cap counts as not given, a
            ' manual tax of exactly 0 cannot be entered this way.
            If (Conceptos.Item("IMP1").Capturado) Then
                If (Conceptos.Item("IMP1").Cap1 <> 0) Then
                    Conceptos.Item("IMP1").Total = Conceptos.Item("IMP1").Cap1
                ElseIf (Conceptos.Item("IMP1").Cap2 <> 0) Then
                    Conceptos.Item("IMP1").Total = Conceptos.Item("IMP1").Cap2
                ElseIf (Conceptos.Item("IMP1").Cap3 <> 0) Then
                    Conceptos.Item("IMP1").Total = Conceptos.Item("IMP1").Cap3
                End If
            End If

            ' SUBS and SUBN are zeroed on every run, so no subsidy enters the settlement tax.
            Conceptos.Item("SUBS").Total = 0
            Conceptos.Item("SUBN").Total = 0

            Dim creditoPlazo As Double = oTabla115.CuotaFija
            Conceptos.Item("CRED").Total = creditoPlazo

            ' Unlike IMP1, CRED is overridden without checking Capturado: any nonzero Cap replaces
            ' the table value.
            If (Conceptos.Item("CRED").Cap1 <> 0) Then
                Conceptos.Item("CRED").Total = Conceptos.Item("CRED").Cap1
            ElseIf (Conceptos.Item("CRED").Cap2 <> 0) Then
                Conceptos.Item("CRED").Total = Conceptos.Item("CRED").Cap2
            ElseIf (Conceptos.Item("CRED").Cap3 <> 0) Then
                Conceptos.Item("CRED").Total = Conceptos.Item("CRED").Cap3
            End If


            ' For example, IMP1 1849.99 and CRED 400 give 1449.99 in 51 and 0 in 51A. IMP1 300 and
            ' CRED 400 give 0 in 51 and -100 in 51A.
            Dim miImpuestoFinal As Double = (Conceptos.Item("IMP1").Total) - (Conceptos.Item("CRED").Total)

            If (miImpuestoFinal > 0) Then
                Conceptos.Item("51").Total = miImpuestoFinal
                Conceptos.Item("51A").Total = 0
            Else
                Conceptos.Item("51").Total = 0
                Conceptos.Item("51A").Total = miImpuestoFinal
            End If

            ' A negative IMP1 takes precedence over the split above. Its absolute value goes to
            ' 800, and both 51 and 51A are zeroed. 800 is written only on this path, so otherwise
            ' it keeps its earlier value.
            If (Conceptos.Item("IMP1").Total < 0) Then
                Conceptos.Item("800").Total = (Conceptos.Item("IMP1").Total) * -1
                Conceptos.Item("51").Total = 0
                Conceptos.Item("51A").Total = 0
            End If

            ' Manual 51 is applied after the sign split and after the negative-tax reset, so it
            ' wins over both. The 51A override that follows does not check Capturado, the same as
            ' CRED.
            If (Conceptos.Item("51").Capturado) Then
                If (Conceptos.Item("51").Cap1 <> 0) Then
                    Conceptos.Item("51").Total = Conceptos.Item("51").Cap1
                ElseIf (Conceptos.Item("51").Cap2 <> 0) Then
                    Conceptos.Item("51").Total = Conceptos.Item("51").Cap2
                ElseIf (Conceptos.Item("51").Cap3 <> 0) Then
                    Conceptos.Item("51").Total = Conceptos.Item("51").Cap3
                End If
            End If

            If (Conceptos.Item("51A").Cap1 <> 0) Then
                Conceptos.Item("51A").Total = Conceptos.Item("51A").Cap1
            ElseIf (Conceptos.Item("51A").Cap2 <> 0) Then
                Conceptos.Item("51A").Total = Conceptos.Item("51A").Cap2
            ElseIf (Conceptos.Item("51A").Cap3 <> 0) Then
                Conceptos.Item("51A").Total = Conceptos.Item("51A").Cap3
            End If

        Catch Ex As Exception
            MessageBox.Show("d_51_ISR_ (" & Trabajador.Clave.Trim & "): " & Ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Wraps EXENTOS_INDEMNIZACION_G_ so that a failure there is reported under this method's name
    ''' and does not stop ProcesarCalculoFiniquito.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch Ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs a full settlement over the shared collections in a fixed order: day counters, ordinary
    ''' payments, settlement payments from mFINIQUITO, totals of perceptions, exempt and taxable
    ''' income, balances and deductions, savings liquidation, taxes, remaining deductions,
    ''' provisions, final totals and rounding. The order matters because later steps read totals
    ''' written by earlier ones; for example, d_51_ISPT_FIN reads PGR1, DVIG, DVAC and DPEND as the
    ''' preceding steps left them. The steps defined in this class catch their own errors, so one
    ''' failed step leaves its concepts unchanged and the rest still run.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        mSALDOS As CLS_SALDOS_COLLECTION,
                                        mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As FINIQUITOS.CLS_FINIQUITO, LiqPrestamos As Boolean)
        Try

            'variables auxiliares para calculo
            c_DIAS_DiasVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c_DAUS_DiasAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c_DDESC_DiasDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c_DINCAP_DiasIncapacidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'Aplica los conceptos del menu de Pagos
            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_03_BonificacionAnual(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_06_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

            p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_OTRAS_PERCEPCIONES_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Settlement-specific payments read mFINIQUITO. They come after the ordinary payments
            ' and run before c_EXENTOS_INDEMNIZACION_, so 32, 32A and 33 already hold their Totals
            ' when it is called.
            p_32_GratificacionRetiro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_33_PrimaAntiguedad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Perceptions are totalled here before taxes and again near the end, after all
            ' deductions. The final totals therefore reflect anything changed in between.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' LiqPrestamos is passed straight through to fnAplicaSaldoSyDeducciones together with
            ' the literal "F". This is the only place this method uses it.
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' Savings liquidation runs after balances and deductions are applied and before tax,
            ' so 49Y reads balance 64 in mSALDOS as it stands at this point.
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            ' Tax steps follow every income step above, so d_51_ISPT_FIN sees the final PGR1 of
            ' the payment phase. The remaining tax adjustments run after it.
            d_51_ISPT_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56B_INFONAVIT_PENDIENTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56C_CREDITO_INFONAVIT(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_57_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_65_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_65B_GAFETES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_68_DESC_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_69_OTROS_DESCUENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_79_HorasNoLaboradas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' Provisions come after all deductions. Perceptions and deductions are then totalled,
            ' and the net payment and rounding are computed last from those totals.
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_REDO_REDONDEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch Ex As Exception
            MessageBox.Show("CLS_FENDAZO_fin.ProcesarCalculoFiniquito : " & Ex.Message)
        End Try
    End Sub

End Class
