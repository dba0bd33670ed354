' Computes one payroll perception concept per method for one worker and one period, working on the
' concept collection by key. Each method reads the captured inputs Cap1 to Cap3 and the worker's
' SueldoDiario, then writes the concept's Total, Exento and Gravado. Most methods also add into
' shared running totals such as PGR1, EXEN and the EX-prefixed items, so each method should run
' once per calculation. Order matters: 20 and 20A must run before proportional 21, and DNOM must
' be filled before 23. No method returns a value, and any exception is shown in a message box and
' swallowed, so earlier writes stay in place.
Option Strict Off
Option Explicit On

Imports MINETRA.ADMINISTRADOR.SISTEMA
Imports MINETRA.ADMINISTRADOR.DATA.SISTEMA
Imports MINETRA.ADMINISTRADOR.LOGICA.SISTEMA
Imports MINETRA.ADMP.LOGICA
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.LOGICA.Conceptos

Partial Public Class CLS_ALMEVEL
    Implements I_FORMULARIO

    ''' <summary>
    ''' Concept 16 is paid in days times SueldoDiario, plus a captured amount in Cap2. When Cap1 is
    ''' zero, Total is not reset first, so Cap2 is added to whatever Total already holds.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Skipping this when Cap1 is zero lets a Total set elsewhere survive. For
                    ' example, Cap1 3 with SueldoDiario 400 gives 1200, and then Cap2 is added on
                    ' top.
                    If .Item("16").Cap1 <> 0 Then
                        .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                    .Item("16").Total += .Item("16").Cap2
                    .Item("PGR1").Total += .Item("16").Total

                    ' Fully taxable: Exento is forced to zero, so Gravado always equals Total.
                    .Item("16").Exento = 0
                    .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
                End With
            End With
        Catch mEX As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & mEX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 16A is a plain captured amount taken from Cap1, fully taxable, and added in full to
    ''' PGR1.
    ''' </summary>
    Public Function p_16A_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS

                .Item("16A").Total = .Item("16A").Cap1

                .Item("PGR1").Total += .Item("16A").Total

                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento

            End With
        Catch mEX As Exception
            MessageBox.Show("p_16A_EVENTOS_() : " & mEX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 16B works the same way as 16A: Cap1 is the amount, it is fully taxable, and it is
    ''' added in full to PGR1.
    ''' </summary>
    Public Function p_16B_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS

                .Item("16B").Total = .Item("16B").Cap1

                .Item("PGR1").Total += .Item("16B").Total

                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento

            End With
        Catch mEX As Exception
            MessageBox.Show("p_16B_PMOMES_() : " & mEX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 17 pays double salary per day in Cap1, plus a captured amount in Cap2. Half of Total
    ''' is exempt, capped at 5 minimum wages when Cap1 is below 2 and at 10 otherwise.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mdSMG As Double
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' GetSalarioMinimo_ supplies the daily minimum wage used to build the
                    ' exemption cap.
                    mdSMG = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    .Item("17").Total = (.Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("17").Cap2
                    ' PGR1 receives the full Total, including the exempt part worked out below.
                    .Item("PGR1").Total += .Item("17").Total

                    .Item("17").Exento = 0
                    ' Example: Cap1 1, SueldoDiario 300 and Cap2 0 give Total 600 and a half of
                    ' 300. With a minimum wage of 250, the cap is 1250, so Exento is 300 and
                    ' Gravado is 300.
                    If .Item("17").Cap1 < 2 Then
                        If .Item("17").Total / 2 > mdSMG * 5 Then
                            .Item("17").Exento = mdSMG * 5
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    Else
                        If .Item("17").Total / 2 > mdSMG * 10 Then
                            .Item("17").Exento = mdSMG * 10
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    End If
                    ' EX17 mirrors the exempt amount, but unlike concept 21 it is not added into
                    ' EXEN here.
                    .Item("EX17").Total = .Item("17").Exento

                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                End With
            End With
        Catch mEX As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & mEX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 18 uses exactly the same rule as 17: double pay per day plus Cap2, with half exempt
    ''' up to 5 or 10 minimum wages depending on whether Cap1 is below 2.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mdSMG As Double
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    mdSMG = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    .Item("18").Total = (.Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("18").Cap2
                    .Item("PGR1").Total += .Item("18").Total

                    .Item("18").Exento = 0

                    ' The day threshold compares Cap1 only. Fractional day counts below 2, such as
                    ' 1.5, take the lower 5-wage cap.
                    If .Item("18").Cap1 < 2 Then
                        If .Item("18").Total / 2 > mdSMG * 5 Then
                            .Item("18").Exento = mdSMG * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    Else
                        If .Item("18").Total / 2 > mdSMG * 10 Then
                            .Item("18").Exento = mdSMG * 10
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    End If
                    .Item("EX18").Total = .Item("18").Exento

                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                End With
            End With
        Catch mEX As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & mEX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 19 pays Sunday days times SueldoDiario times gPARAMS02.PrimaDominical. One UMA or
    ''' minimum wage per Sunday is exempt, chosen by the concept's Exento_UMA flag.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mdExento_ As Double
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Or does not short-circuit here, so all three tests are evaluated. A concept
                    ' marked Capturado but with Cap1 and Cap2 both zero passes this test yet
                    ' matches neither branch below, so nothing is written.
                    If (.Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado) = True Then
                        ' Cap2 takes priority over Cap1, and the Cap2 path skips every exclusion
                        ' check that the Cap1 path applies.
                        If .Item("19").Cap2 <> 0 Then
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            ' Both IIf arguments are evaluated. The chosen daily amount times the
                            ' day count is the exempt ceiling.
                            mdExento_ = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' Example: Cap2 2, SueldoDiario 400 and a factor of 0.25 give Total
                            ' 200. With a daily amount of 250 the ceiling is 500, so the whole 200
                            ' is exempt and Gravado is 0.
                            If .Item("19").Total > (mdExento_ * .Item("19").Cap2) Then
                                .Item("EX19").Total = (mdExento_ * .Item("19").Cap2)
                                .Item("19").Exento = (mdExento_ * .Item("19").Cap2)
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        ElseIf .Item("19").Cap1 <> 0 Then
                            ' The exclusion lists are comma-delimited strings matched against
                            ' ",key,", so the first and last entries only match if the list also
                            ' starts and ends with a comma. InStr returns a position, and any
                            ' nonzero position counts as a match.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," + mTRABAJADOR.TipoTrabajador.Trim + ",") Then
                                ' On exclusion, Capturado is cleared and the method leaves early.
                                ' Total, Exento and EX19 keep whatever values they already had.
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," + mTRABAJADOR.ClaveDepartamento.Trim + ",") Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," + mTRABAJADOR.ClavePuesto.Trim + ",") Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            ' Workers whose rest day 1 or rest day 2 is DOMINGO get no Sunday
                            ' premium through the Cap1 path.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            ' Neither path adds concept 19 to PGR1 or EXEN.
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            mdExento_ = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > (mdExento_ * .Item("19").Cap1) Then
                                .Item("EX19").Total = (mdExento_ * .Item("19").Cap1)
                                .Item("19").Exento = (mdExento_ * .Item("19").Cap1)
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        End If
                    End If
                End With
            End With
        Catch mEX As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & mEX.Message)

        End Try
    End Function

    ''' <summary>
    ''' Concept 20 is vacation pay as days times SueldoDiario. The day count comes from the first
    ''' nonzero of Cap1, Cap2 and Cap3, or else from DVAC.Total when that is positive. If none
    ''' applies, Total is left unchanged.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20").Cap1 <> 0 Then
                        .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                        ' Only a Cap1 day count is copied into DVAC.Cap1; Cap2 and Cap3 amounts
                        ' are not copied.
                        .Item("DVAC").Cap1 = .Item("20").Cap1
                    ElseIf .Item("20").Cap2 <> 0 Then
                        .Item("20").Total = .Item("20").Cap2 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("20").Cap3 <> 0 Then
                        .Item("20").Total = .Item("20").Cap3 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("DVAC").Total > 0 Then
                        .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                        ' When the days come from DVAC, they are written back into Cap1. The
                        ' proportional premium for concept 21 then adds this Cap1 as its own day
                        ' count.
                        .Item("20").Cap1 = .Item("DVAC").Total
                    End If

                    .Item("PGR1").Total += .Item("20").Total

                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With
        Catch mEX As Exception
            MessageBox.Show("p_20_VACACIONES_: " & mEX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 20A pays days times SueldoDiario. A captured concept uses Cap1, and an uncaptured
    ''' one takes its days from DVAC.Total and stores them in Cap1.
    ''' </summary>
    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("20A").Capturado Then
                    ' Under Option Strict Off a numeric Cap1 is used as a Boolean, so any nonzero
                    ' value, negative ones included, takes the first branch.
                    If .Item("20A").Cap1 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    Else
                        .Item("20A").Total = 0
                        ' DVAC.Cap1 is overwritten with Cap1 here too, so after a captured 20A it
                        ' holds a zero day count.
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    End If
                Else
                    .Item("20A").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                    .Item("20A").Cap1 = .Item("DVAC").Total
                End If

                .Item("PGR1").Total += .Item("20A").Total

                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
            End With
        Catch mEX As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & mEX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 21 is the vacation premium. A captured concept is priced directly from Cap1 days and
    ''' the worker's percentage f_pvaca. Otherwise one of three methods is chosen by
    ''' gPARAMS02.TipoPrimaVacacional ("P", "A" or "C"), and any other value computes nothing.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("21").Capturado Then
                    ' In this captured branch, only Total and EX21 are written. Exento, Gravado,
                    ' PGR1 and EXEN are left as they are.
                    .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    .Item("EX21").Total = .Item("21").Total
                Else
                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                        p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    End If
                End If
            End With
        Catch mEX As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & mEX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional premium: the percentage f_pvaca applied to the vacation pay of 20 plus 20A.
    ''' Exemption is capped at 15 minimum wages per year, reduced by EX21 already accumulated in the
    ''' annual collection.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        Dim mdExento_ As Double
        Dim mcAC_ As CLS_CONCEPTO
        Dim mdEXENTO_TOPE As Double

        Try

            With mCONCEPTOS
                mdEXENTO_TOPE = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                ' When reached from p_21_PRIMA_VACACIONAL_, Capturado is false, so the Else branch
                ' runs. The captured branch applies only to direct calls.
                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    ElseIf .Item("21").Cap3 <> 0 Then
                        ' Cap3 is a percentage applied to the vacation pay already computed for 20
                        ' and 20A in this calculation.
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                    Else
                        .Item("21").Total = 0
                    End If
                Else
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                    ' Cap1 records the combined day count behind the premium for later use.
                    .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                End If
                ' With annual data, the yearly exemption left is the cap minus the EX21
                ' accumulated so far, except in a year-start period, where the full cap applies. A
                ' negative remainder becomes zero.
                If Not mCONCEPTOSANUALES Is Nothing Then
                    mcAC_ = mCONCEPTOSANUALES.Item("EX21")
                    If mPERIODO.IsAnioInicio Then
                        mdExento_ = mdEXENTO_TOPE
                    Else
                        mdExento_ = mdEXENTO_TOPE - mcAC_.AcumuladoAnual
                    End If
                    If mdExento_ < 0 Then mdExento_ = 0
                    ' Example: a cap of 1500 with 600 accumulated leaves 900. A Total of 2000 then
                    ' gives EX21 900, Gravado 1100, and PGR1 increased by 1100.
                    If mdExento_ > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = mdExento_
                        ' Only the taxable excess goes to PGR1. A fully exempt premium adds
                        ' nothing to it.
                        .Item("PGR1").Total += .Item("21").Total - mdExento_
                        .Item("21").Exento = mdExento_
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                ElseIf mdEXENTO_TOPE < .Item("21").Total And .Item("21").Total > 0 Then
                    .Item("EX21").Total = mdEXENTO_TOPE
                    .Item("PGR1").Total += .Item("21").Total - mdEXENTO_TOPE
                    .Item("21").Exento = mdEXENTO_TOPE
                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                Else
                    .Item("EX21").Total = .Item("21").Total
                    .Item("21").Exento = .Item("21").Total
                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                End If
                ' EXEN accumulates the exempt premium. This happens once per call, so a repeated
                ' call counts it twice.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch mEX As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & mEX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Anniversary premium: pays f_vaca days at f_pvaca percent of SueldoDiario, but only in the
    ''' period that contains the worker's latest anniversary. It then applies the same yearly
    ''' exemption cap as the proportional method.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        Dim mdExento_ As Double
        Dim mcAC_ As CLS_CONCEPTO
        Dim mdEXENTO_TOPE As Double
        Dim mdFechaAlta As Date
        Dim miVacaciones As Integer = 0
        Dim miPorcentaje_ As Integer = 0

        Try

            mdEXENTO_TOPE = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
            ' #12:00:00 AM# is the default Date value, so an unset FechaIngreso falls back to
            ' FechaAlta.
            mdFechaAlta = IIf(mTRABAJADOR.FechaIngreso = #12:00:00 AM#, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)

            miVacaciones = mTRABAJADOR.f_vaca
            ' Stored as an Integer, so a fractional f_pvaca is rounded to a whole percent before
            ' use.
            miPorcentaje_ = mTRABAJADOR.f_pvaca

            With mCONCEPTOS

                ' The anniversary checked is the last one on or before the period's end, taken
                ' from the period's dates. A 29 February hire date falls on 28 February in a
                ' non-leap year.
                Dim mdAniversario As Date = mdFechaAlta.AddYears(mPERIODO.FechaFinal.Year - mdFechaAlta.Year)
                ' Stepping back one year keeps the anniversary on or before FechaFinal. For
                ' example, a hire late in the year with a period ending earlier in the year looks
                ' at the previous year's anniversary.
                If mdAniversario > mPERIODO.FechaFinal Then mdAniversario = mdAniversario.AddYears(-1)
                ' Pays only when the hire date precedes the period and the anniversary falls
                ' between FechaInicial and FechaFinal inclusive. A hire inside the current period
                ' therefore never pays.
                If mdFechaAlta < mPERIODO.FechaInicial And mPERIODO.FechaInicial <= mdAniversario And mPERIODO.FechaFinal >= mdAniversario Then

                    .Item("21").Total = miVacaciones * mTRABAJADOR.SueldoDiario * (miPorcentaje_ / 100)
                    .Item("21").Cap1 = miVacaciones

                    If Not mCONCEPTOSANUALES Is Nothing Then
                        mcAC_ = mCONCEPTOSANUALES.Item("EX21")
                        If mPERIODO.IsAnioInicio Then
                            mdExento_ = mdEXENTO_TOPE
                        Else
                            mdExento_ = mdEXENTO_TOPE - mcAC_.AcumuladoAnual
                        End If
                        If mdExento_ < 0 Then mdExento_ = 0
                        If mdExento_ > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = mdExento_
                            .Item("PGR1").Total += .Item("21").Total - mdExento_
                            .Item("21").Exento = mdExento_
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    ElseIf mdEXENTO_TOPE < .Item("21").Total And .Item("21").Total > 0 Then
                        .Item("EX21").Total = mdEXENTO_TOPE
                        .Item("PGR1").Total += .Item("21").Total - mdEXENTO_TOPE
                        .Item("21").Exento = mdEXENTO_TOPE
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If
                ' This line is outside the anniversary test, so EX21's current Total is added to
                ' EXEN even in periods that pay no premium.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch mEX As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & mEX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured premium: Cap1 days at Cap2 percent of SueldoDiario, or else a fixed amount in Cap3.
    ''' The yearly exemption cap is then applied to whatever Total concept 21 holds.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mdExento_ As Double

        Dim mdEXENTO_TOPE As Double
        Try

            With mCONCEPTOS

                mdEXENTO_TOPE = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                If .Item("21").Capturado Then

                    ' Both Cap1 and Cap2 must be nonzero for the day-based formula. Otherwise a
                    ' nonzero Cap3 is taken as the amount, and with neither, Total is unchanged.
                    If .Item("21").Cap1 <> 0 AndAlso .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                    ElseIf .Item("21").Cap3 <> 0 Then
                        .Item("21").Total = (.Item("21").Cap3)
                    End If

                End If
                ' The exemption split runs even when the concept is not captured, and uses the
                ' Total already stored.
                If Not mCONCEPTOSANUALES Is Nothing Then
                    Dim mcAC_ As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                    If mPERIODO.IsAnioInicio Then
                        mdExento_ = mdEXENTO_TOPE
                    Else
                        mdExento_ = mdEXENTO_TOPE - mcAC_.AcumuladoAnual
                    End If
                    If mdExento_ < 0 Then mdExento_ = 0
                    If mdExento_ > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = mdExento_
                        .Item("PGR1").Total += .Item("21").Total - mdExento_
                        .Item("21").Exento = mdExento_
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                ElseIf mdEXENTO_TOPE < .Item("21").Total And .Item("21").Total > 0 Then
                    .Item("EX21").Total = mdEXENTO_TOPE
                    .Item("PGR1").Total += .Item("21").Total - mdEXENTO_TOPE
                    .Item("21").Exento = mdEXENTO_TOPE
                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                Else
                    .Item("EX21").Total = .Item("21").Total
                    .Item("21").Exento = .Item("21").Total
                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                End If
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch mEX As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & mEX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 21A is a captured amount in Cap1. When not captured, the stored Total is kept as is.
    ''' It is fully taxable and added in full to PGR1.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("21A").Capturado Then
                    .Item("21A").Total = .Item("21A").Cap1
                End If
                .Item("PGR1").Total += .Item("21A").Total

                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento
            End With
        Catch mEX As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & mEX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 22 takes the first nonzero of Cap1, Cap2 and Cap3 as an amount. If all three are
    ''' zero, the existing Total is kept and still added to PGR1.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS

                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If
                .Item("PGR1").Total += .Item("22").Total

                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch mEX As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & mEX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 23 uses Cap1 as a fixed amount, or else treats Cap2 as a 30-day amount prorated by
    ''' the days in DNOM.Total.
    ''' </summary>
    Public Function p_23_COMPENSACION_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("23").Cap1 <> 0 Then
                    .Item("23").Total = .Item("23").Cap1
                ElseIf .Item("23").Cap2 <> 0 Then
                    ' Example: Cap2 3000 with DNOM.Total 15 gives 3000 / 30 × 15 = 1500. DNOM must
                    ' already be computed, or the result is based on its current value.
                    .Item("23").Total = (.Item("23").Cap2 / 30) * .Item("DNOM").Total
                End If
                .Item("PGR1").Total += .Item("23").Total

                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With
        Catch mEX As Exception
            MessageBox.Show("p_23_COMPENSACION_F_() : " & mEX.Message)
        End Try
    End Function

End Class
