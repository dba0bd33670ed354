' Computes the per-period payroll concepts 17 to 22 for one worker, and splits each Total into an
' exempt part (Exento) and a taxable part (Gravado). Each method reads its captured inputs
' (Capturado, Cap1, Cap2, Cap3) from the concepts collection. It computes Total, caps the exempt
' part with a daily UMA or minimum-wage figure taken from gPARAMS02, and copies the exempt amount
' into a companion "EX" concept. Some methods also add into the shared accumulators PGR1 and EXEN,
' so each should run only once per calculation. Concept 20 (and 20A) must be computed before the
' proportional holiday-bonus variant, which reads their totals. Any exception is shown in a
' message box and swallowed, so values written before the failure stay in the collection.
Imports System.Data
Imports ESPIRIT = LORVAVEX.ESPIRIT
Imports SERIALIZACION = LORVAVEX.ESPIRIT.SERIALIZACION

Imports Microsoft.VisualBasic

Partial Public Class CLS_DISENO
    Implements I_FORMULARIO

#Region "Funciones"

    ''' <summary>
    ''' Total is Cap1 days × SueldoDiario × 2 plus the Cap2 amount, and it is computed whether or
    ''' not the concept was captured. The exempt part is half the Total, capped at 5×SM or 10×SM.
    ''' Example: SueldoDiario 300, Cap1 1, Cap2 0, SM 100 gives Total 600; half is 300, which is
    ''' under the 500 cap, so Exento 300 and Gravado 300.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mTRABAJADOR
                With mCONCEPTOS

                    ' The UMA daily value is used only when AplicaUma is exactly the string "SI";
                    ' any other value falls back to the minimum wage.
                    Dim SM As Double = IIf(.Item("17").AplicaUma = "SI", ESPIRIT.MOD_GLOBAL.gPARAMS02.UMA_Diario, ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                    .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2
                        ' Total is added into the PGR1 accumulator, so running this method twice
                        ' in one calculation counts it twice.
                        .Item("PGR1").Total += .Item("17").Total
                        .Item("17").Exento = 0
                        ' Cap1 picks the cap tier: fewer than 2 days gives 5×SM, 2 or more gives
                        ' 10×SM. Example: Cap1 3, SueldoDiario 300, SM 100 gives Total 1800; half
                        ' is 900, which is under 1000, so all 900 is exempt.
                        If .Item("17").Cap1 < 2 Then
                            If .Item("17").Total / 2 > SM * 5 Then
                                .Item("17").Exento = SM * 5
                            Else
                                .Item("17").Exento = .Item("17").Total / 2
                            End If
                        Else
                            If .Item("17").Total / 2 > SM * 10 Then
                                .Item("17").Exento = SM * 10
                            Else
                                .Item("17").Exento = .Item("17").Total / 2
                            End If
                        End If

                        ' EX17 mirrors the exempt amount so it can be read as a concept of its
                        ' own.
                        .Item("EX17").Total = .Item("17").Exento
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same half-exempt rule as concept 17, but Total is rebuilt only when the concept is captured.
    ''' Otherwise the existing Total is kept and re-split. Nothing is added to PGR1 here.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    Dim SM As Double = IIf(.Item("18").AplicaUma = "SI", ESPIRIT.MOD_GLOBAL.gPARAMS02.UMA_Diario, ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)

                    ' Cap1 days take priority over a Cap2 amount, and Cap2 is not added on top as
                    ' it is in concept 17. If both are zero, Total becomes 0.
                    If .Item("18").Capturado Then
                        If .Item("18").Cap1 <> 0 Then
                            .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2
                        ElseIf .Item("18").Cap2 <> 0 Then
                            .Item("18").Total = .Item("18").Cap2
                        Else
                            .Item("18").Total = 0
                        End If
                    End If
                    .Item("18").Exento = 0
                    ' The tier is chosen by Cap1 even when Total came from Cap2; in that case Cap1
                    ' is 0, so the 5×SM cap applies.
                    If .Item("18").Cap1 < 2 Then
                        If .Item("18").Total / 2 > SM * 5 Then
                            .Item("18").Exento = SM * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    Else
                        If .Item("18").Total / 2 > SM * 10 Then
                            .Item("18").Exento = SM * 10
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    End If

                    .Item("EX18").Total = .Item("18").Exento
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sunday premium: Total is the number of Sundays × SueldoDiario × the PrimaDominical factor.
    ''' The exempt part is capped at one SM per Sunday. Nothing is written when there is no capture
    ''' at all.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("19").Cap1 = 0 And .Item("19").Cap2 = 0 And .Item("19").Capturado = False Then
                        Exit Function
                    End If
                    ' Cap2 takes priority as the Sunday count and skips the exclusion checks used
                    ' on the Cap1 path. Example: Cap2 2, SueldoDiario 600, factor 0.25, cap 100
                    ' gives Total 300 against a cap of 200, so Exento 200 and Gravado 100.
                    If .Item("19").Cap2 <> 0 Then
                        .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        ' The cap choice here uses the boolean Exento_UMA, not the AplicaUma
                        ' string used by concepts 17 and 18.
                        Dim Topeprimadominical As Double = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If .Item("19").Total > Topeprimadominical * .Item("19").Cap2 Then
                            .Item("EX19").Total = Topeprimadominical * .Item("19").Cap2
                            .Item("19").Exento = Topeprimadominical * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ' When only Cap1 is given, the worker can be excluded by type, department,
                    ' position or a Sunday rest day. An excluded worker gets Capturado set to
                    ' False and no amounts are written.
                    ElseIf .Item("19").Cap1 <> 0 Then
                        ' Each parameter list is matched as a substring ",value,", so the lists
                        ' must be comma-separated and carry leading and trailing commas, for
                        ' example ",A,B,".
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then .Item("19").Capturado = False : Exit Function
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then .Item("19").Capturado = False : Exit Function
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then .Item("19").Capturado = False : Exit Function
                        ' A worker whose first or second rest day is exactly "DOMINGO" after
                        ' trimming gets no Sunday premium.
                        If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then .Item("19").Capturado = False : Exit Function
                        .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim Topeprimadominical As Double = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If .Item("19").Total > Topeprimadominical * .Item("19").Cap1 Then
                            .Item("EX19").Total = Topeprimadominical * .Item("19").Cap1
                            .Item("19").Exento = Topeprimadominical * .Item("19").Cap1
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation pay is always fully taxable. A captured Cap1 is taken as days × SueldoDiario and
    ''' copied into DVAC.Cap1; otherwise the Cap2 amount is used.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20").Capturado Then
                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    Else
                        ' Without a capture, DVAC.Total is used as the day count. Example: 6 days
                        ' at SueldoDiario 300 gives Total 1800 and Cap1 6. When DVAC.Total is not
                        ' positive, the previous Total is kept.
                        If .Item("DVAC").Total > 0 Then
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                            .Item("20").Cap1 = .Item("DVAC").Total
                        End If
                    End If
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Holiday bonus. A captured value is computed here; otherwise one of three variants is chosen
    ''' by TipoPrimaVacacional. SM is the yearly exemption cap, equal to 15 days of UMA or minimum
    ''' wage.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim SM As Double = IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                If .Item("21").Capturado Then
                    ' A Cap1 value is taken as days × SueldoDiario × the worker's f_pvaca
                    ' percentage; otherwise the Cap2 amount is used; if both are zero, Total is 0.
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    Else
                        .Item("21").Total = 0
                    End If
                    ' EX21, Exento and Gravado are reset first. When Total is zero, or positive
                    ' with no annual collection, EX21 ends at 0 and the whole Total is taxable.
                    .Item("EX21").Total = 0
                    .Item("21").Exento = 0
                    .Item("21").Gravado = .Item("21").Total
                    If .Item("21").Total > 0 Then
                        ' When the annual collection is given, the exemption left for the year is
                        ' SM minus the EX21 amount already accumulated. In the first period of the
                        ' year the full SM is used.
                        If mCONCEPTOSANUALES IsNot Nothing Then
                            Dim EXE As Double
                            With mCONCEPTOSANUALES.Item("EX21")
                                If mPERIODO.IsAnioInicio Then
                                    EXE = SM
                                Else
                                    ' The string comparison gives zero only on an exact match. Any
                                    ' other difference goes through the subtraction, and a
                                    ' negative result is clamped to zero below.
                                    If SM.ToString = .AcumuladoAnual.ToString Then
                                        EXE = 0
                                    Else
                                        EXE = SM - .AcumuladoAnual
                                    End If
                                End If
                            End With
                            If EXE < 0 Then EXE = 0

                            ' Example: SM 1500 and AcumuladoAnual 1000 give EXE 500. A Total of
                            ' 800 then gives Exento 500 and Gravado 300, while a Total of 400 is
                            ' fully exempt.
                            If EXE > .Item("21").Total And .Item("21").Total > 0 Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            ElseIf EXE > .Item("21").Total And .Item("21").Total < 0 Then
                                .Item("EX21").Total = 0
                                .Item("21").Exento = 0
                                .Item("21").Gravado = .Item("21").Total
                            ElseIf EXE > 0 Then
                                .Item("EX21").Total = EXE
                                .Item("21").Exento = EXE
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = 0
                                .Item("21").Exento = 0
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If
                    ElseIf .Item("21").Total <> 0 Then
                        If SM > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = SM
                            .Item("21").Exento = SM
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                ElseIf gPARAMS02.TipoPrimaVacacional = "P" Then
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Proportional variant. Without a capture, the bonus is the f_pvaca percentage of the vacation
    ''' totals 20 plus 20A, so those concepts must already be computed. Example: 20 Total 1800, 20A
    ''' 0, f_pvaca 25 gives Total 450.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim SM As Double = IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    ' Cap3 is read as a percentage applied to the vacation totals 20 plus 20A, and
                    ' is used only when Cap1 and Cap2 are zero.
                    ElseIf .Item("21").Cap3 <> 0 Then
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                    Else
                        .Item("21").Total = 0
                    End If
                Else
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                    ' Cap1 records the combined vacation days that the bonus was based on.
                    .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                End If
                Dim EXE As Double
                ' The remaining yearly exemption is worked out the same way as in
                ' p_21_PRIMA_VACACIONAL_. When EXE is larger than Total, the whole Total is
                ' exempt.
                If mCONCEPTOSANUALES IsNot Nothing Then
                    With mCONCEPTOSANUALES.Item("EX21")
                        If mPERIODO.IsAnioInicio Then
                            EXE = SM
                        Else
                            If SM.ToString = .AcumuladoAnual.ToString Then
                                EXE = 0
                            Else
                                EXE = SM - .AcumuladoAnual
                            End If
                        End If
                    End With
                    If EXE < 0 Then EXE = 0
                    If EXE > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    ElseIf EXE > 0 Then
                        .Item("EX21").Total = EXE
                        ' In this branch the taxable excess over the remaining exemption is added
                        ' into PGR1.
                        .Item("PGR1").Total += .Item("21").Total - EXE
                        .Item("21").Exento = EXE
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = 0
                        .Item("21").Exento = 0
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                ElseIf SM > .Item("21").Total Then
                    .Item("EX21").Total = .Item("21").Total
                    .Item("PGR1").Total += .Item("21").Total - SM
                    .Item("21").Exento = .Item("21").Total
                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                Else
                    .Item("EX21").Total = SM
                    .Item("21").Exento = SM
                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                End If
                ' EX21 is added into the EXEN accumulator whichever path ran.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Anniversary variant: the bonus is paid only when this year's anniversary of the reference
    ''' date falls inside the payment window. The days and percentage come from dbTIPOSINTEGRACION,
    ''' matched by worker type and years of service.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim SM As Double = IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                ' FechaIngreso is used unless it holds the default midnight date value; in that
                ' case FechaAlta is the reference.
                Dim FECHA_REFERENCIA As Date = IIf(mTRABAJADOR.FechaIngreso = #12:00:00 AM#, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)

                ' In a non-leap year a 29 February reference moves back one day, so the
                ' anniversary string built below is a valid date.
                If mPERIODO.IsBisiesto = False And FECHA_REFERENCIA.Day.ToString = "29" And FECHA_REFERENCIA.Month.ToString = "2" Then
                    FECHA_REFERENCIA = FECHA_REFERENCIA.AddDays(-1)
                End If
                ' The anniversary is built as a day/month/year string and later parsed with CDate,
                ' so it relies on a culture that reads the day first. The month window below
                ' relies on the same thing.
                Dim CUMPLE_ANIVERSARIO As String = FECHA_REFERENCIA.Day.ToString + "/" + FECHA_REFERENCIA.Month.ToString + "/" + mPERIODO.Ejercicio.ToString.Trim
                Dim EN_PERIODO_DE_PAGO As Boolean = False
                Dim Inicio_Periodo As Date, Termino_Periodo As Date
                ' "PA" uses the pay period itself as the window, and every period qualifies.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                    Inicio_Periodo = mPERIODO.FechaInicial
                    Termino_Periodo = mPERIODO.FechaFinal
                    EN_PERIODO_DE_PAGO = True
                End If

                ' "IM" and "FM" use the whole calendar month of MesAcumula as the window. They
                ' qualify only in the first ("IM") or last ("FM") period of that month.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or (gPARAMS02.Frecuencia_PrimaVac.Trim = "FM") Then
                    Inicio_Periodo = CDate("1/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
                    Termino_Periodo = CDate(mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
                    If (mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM") Then
                        EN_PERIODO_DE_PAGO = True
                    End If
                    If (mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM") Then
                        EN_PERIODO_DE_PAGO = True
                    End If
                End If

                ' The reference date must also be earlier than the window start, so a worker whose
                ' reference date falls inside the window is not paid.
                If EN_PERIODO_DE_PAGO = True And FECHA_REFERENCIA < Inicio_Periodo And Inicio_Periodo <= CDate(CUMPLE_ANIVERSARIO) And Termino_Periodo >= CDate(CUMPLE_ANIVERSARIO) Then
                    ' Years of service are counted from the reference date to two months before
                    ' the period start, divided by 365, truncated, plus one. Example: 1100 days
                    ' gives 3.01, then 3, then year 4.
                    Dim AÑOS_TRABAJANDO As Double = DateDiff(DateInterval.Day, FECHA_REFERENCIA, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                    AÑOS_TRABAJANDO = Decimal.Truncate(AÑOS_TRABAJANDO)
                    AÑOS_TRABAJANDO = AÑOS_TRABAJANDO + 1
                    ' If no row matches, both days and percentage stay 0, so Total becomes 0.
                    Dim ROW() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & AÑOS_TRABAJANDO & "'")
                    Dim NUmeroDias As Integer = 0
                    Dim NumeroPorcentaje As Integer = 0
                    If ROW.Length > 0 Then
                        NUmeroDias = ROW(0).Item("dias_vacaciones")
                        NumeroPorcentaje = ROW(0).Item("porcentaje_prima")
                    End If

                    ' Example: 12 days, SueldoDiario 300 and a 25 percentage give Total 900, with
                    ' Cap1 set to 12.
                    .Item("21").Total = NUmeroDias * mTRABAJADOR.SueldoDiario * (NumeroPorcentaje / 100)
                    .Item("21").Cap1 = NUmeroDias
                    If mTRABAJADOR.ClaveCompania.Trim = "009" Then    'Para esta compañía las prestaciones se calculan en base a los días laborados
                        .Item("21").Cap3 = .Item("21").Total / 365
                        Dim NumeroDias_ As Integer = DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(FECHA_REFERENCIA.Day.ToString + "/" + FECHA_REFERENCIA.Month.ToString + "/" & mPERIODO.Ejercicio.ToString.Trim)) And (mPERIODO.FechaFinal >= CDate(FECHA_REFERENCIA.Day.ToString + "/" + FECHA_REFERENCIA.Month.ToString + "/" & mPERIODO.Ejercicio.ToString.Trim))
                        .Item("21").Total = .Item("21").Cap3 * NumeroDias_
                    End If

                    ' The same remaining-exemption rule as the other variants, except that both
                    ' strings are trimmed before they are compared.
                    If mCONCEPTOSANUALES IsNot Nothing Then
                        Dim EXE As Double
                        With mCONCEPTOSANUALES.Item("EX21")
                            If mPERIODO.IsAnioInicio Then
                                EXE = SM
                            Else
                                If SM.ToString.Trim = .AcumuladoAnual.ToString.Trim Then
                                    EXE = 0
                                Else
                                    EXE = SM - .AcumuladoAnual
                                End If
                            End If
                        End With
                        If EXE < 0 Then EXE = 0

                        If EXE > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf EXE > 0 Then
                            .Item("EX21").Total = EXE
                            .Item("21").Exento = EXE
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf EXE = 0 Then
                            .Item("EX21").Total = 0
                            .Item("21").Exento = 0
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    ' Without an annual collection, the amount above SM is added into PGR1 as
                    ' taxable income.
                    ElseIf .Item("21").Total > SM Then
                        .Item("EX21").Total = SM
                        .Item("PGR1").Total += .Item("21").Total - SM
                        .Item("21").Exento = SM
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If
                ' This runs even when the anniversary test fails, so EXEN then receives whatever
                ' EX21.Total already holds.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured variant: it recomputes when Capturado is set or Cap3 is nonzero. Cap1 days ×
    ''' SueldoDiario × a Cap2 percentage is used when both are nonzero, otherwise the Cap3 amount.
    ''' Example: Cap1 10, Cap2 25, SueldoDiario 200 gives Total 500.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim SM As Double = IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                If .Item("21").Capturado Or .Item("21").Cap3 <> 0 Then
                    If .Item("21").Cap1 <> 0 AndAlso .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                    Else
                        .Item("21").Total = .Item("21").Cap3
                    End If
                End If

                Dim EXE As Double
                If mCONCEPTOSANUALES IsNot Nothing Then
                    With mCONCEPTOSANUALES.Item("EX21")
                        If mPERIODO.IsAnioInicio Then
                            EXE = SM
                        Else
                            ' There is no equality shortcut here; an over-used yearly cap gives a
                            ' negative result, which is clamped to zero on the next line.
                            EXE = SM - .AcumuladoAnual
                        End If
                    End With
                    If EXE < 0 Then EXE = 0

                    ' When EXE equals Total, the else branch gives the same result: the whole
                    ' Total is exempt.
                    If EXE > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = EXE
                        .Item("21").Exento = EXE
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                ElseIf SM > .Item("21").Total Then
                    .Item("EX21").Total = .Item("21").Total
                    .Item("21").Exento = .Item("21").Total
                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                Else
                    .Item("EX21").Total = SM
                    .Item("21").Exento = SM
                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                End If
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The productivity prize is always fully taxable. Its amount is Cap1 when captured; otherwise
    ''' the existing Total is kept.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("22").Capturado Then
                    .Item("22").Total = .Item("22").Cap1
                End If
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
