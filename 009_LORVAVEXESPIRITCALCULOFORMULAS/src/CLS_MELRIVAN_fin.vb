' Computes a worker's final-settlement payroll by filling Total, Exento and Gravado on entries of
' a shared concept collection, keyed by codes such as "10", "17", "20B", "32", "32A" and "33".
' ProcesarCalculoFiniquito runs the whole chain in a fixed order, and each step reads values that
' earlier steps wrote into the same collection. The shown calculators take the worker's
' SueldoDiario, minimum-wage or UMA values from gPARAMS02 or GetSalarioMinimo_, and figures from
' the settlement object. The taxed part of overtime is added straight into PGR1. Each calculator
' catches its own errors and shows them in a message box, so a failed step leaves its entries only
' partly updated.
Option Explicit On

Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT


''' <summary>
''' Derives from CLS_MELRIVAN and calls many inherited steps. The Overridable members here can
''' themselves be replaced by a further subclass, and ProcesarCalculoFiniquito will then run that
''' replacement.
''' </summary>
Public Class CLS_MELRIVAN_fin
    Inherits CLS_MELRIVAN

    ''' <summary>
    ''' Sets no return value; it works only by changing mCONCEPTOS. Concepts 10, 17 and 18 share one
    ''' exempt cap, and 17 and 18 only get what 10 and the earlier ones have not used. Concept 11 is
    ''' always fully taxed. mPERIODO and mCONCEPTOSHrs are not read.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Only 10, 11 and EX10 are zeroed on entry. Totals of 17 and 18, and EX17 and
                ' EX18, keep whatever they held unless their own block runs.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0
                ' The multiplier comes from concept 10's Cap1 alone and is reused for 17 and 18.
                ' For example, Cap1 = 6 gives 1, and Cap1 = 10 gives 2, which doubles every cap
                ' below.
                Dim porCobrar As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)
                Dim exentoTope As Double
                Dim concepto As CLS_CONCEPTO
                If .Item("10").Capturado Then
                    ''DOBLES
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        ' Cap1 is used only when Cap2 is zero, and Cap2 only when Cap1 is zero. If
                        ' both are set or both are zero, Total stays 0. Example: SueldoDiario 400
                        ' and Cap1 3 give 400/8 = 50, then ×2 = 100, then ×3 = 300.
                        .Item("10").Total = (mTRABAJADOR.SueldoDiario / 8) * 2 * .Item("10").Cap1
                    End If
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    ' The cap is the daily UMA or the minimum wage, chosen by the concept's
                    ' Exento_UMA flag, times 5, times the multiplier. For example, a base of 100
                    ' with multiplier 2 gives 1000.
                    exentoTope = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * porCobrar
                    ' A worker at or below the minimum wage gets the whole amount exempt and
                    ' nothing added to PGR1.
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Otherwise half the amount is exempt, up to the cap. Example: Total 1200
                        ' and cap 1000 give half 600, which fits, so 600 is exempt and 600 goes to
                        ' PGR1. With Total 3000 the half is 1500, so exempt is 1000 and 2000 goes
                        ' to PGR1.
                        If (.Item("10").Total / 2) <= exentoTope Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = exentoTope
                            .Item("PGR1").Total += (.Item("10").Total - (exentoTope))
                            .Item("10").Exento = exentoTope
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If

                If .Item("11").Capturado Then
                    ' Same base as concept 10 but times 3. There is no Cap2 path and no exemption,
                    ' and the whole amount goes to PGR1.
                    .Item("11").Total = (mTRABAJADOR.SueldoDiario / 8) * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                ''DOBLES POR PRIMA DOMINICAL
                If .Item("17").Capturado Then
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        ' Cap1 counts whole days here, not eighths of a day. SueldoDiario 400 and
                        ' Cap1 2 give 400 × 2 × 2 = 1600.
                        .Item("17").Total = (mTRABAJADOR.SueldoDiario * 1) * 2 * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If
                    exentoTope = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * porCobrar
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The exemption already given to EX10 counts against this cap, so 10 and
                        ' 17 share it. Example: cap 1000, EX10 600 and Total 1000 give 500 + 600 =
                        ' 1100, which is over the cap, so the else branch runs.
                        If ((.Item("17").Total / 2) + .Item("EX10").Total) <= exentoTope Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += (.Item("17").Total / 2)
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            ' Only what is left of the cap is exempt, and it never goes below
                            ' zero. Continuing the example, EX17 = 1000 − 600 = 400, and PGR1 gets
                            ' 1000 − 400 = 600.
                            .Item("EX17").Total = Math.Max(exentoTope - .Item("EX10").Total, 0)
                            .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = .Item("EX17").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If
                ''dobles x desc 
                If .Item("18").Capturado Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = (mTRABAJADOR.SueldoDiario * 1) * 2 * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If
                    exentoTope = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * porCobrar
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Both EX10 and EX17 are subtracted, so all three concepts draw on one
                        ' cap. EX17 is read as it stands, even when concept 17 was not captured in
                        ' this call.
                        If ((.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total) <= exentoTope Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = Math.Max(exentoTope - .Item("EX10").Total - .Item("EX17").Total, 0)
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = .Item("EX18").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                        ' EX18.Total is never below zero here; 18.Exento and the amount added to
                        ' PGR1 use that floored value.
                        If .Item("EX18").Total <= 0 Then .Item("EX18").Total = 0

                    End If

                End If

            End With

        Catch ex As Exception
            ' Swallows the error after showing it. The caller goes on with whatever totals were
            ' written before the failure.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns an array of four values: index 0 is the total, index 1 the exempt part, index 2 the
    ''' taxed part, and index 3 is never set. With Dias of zero or less, all four stay 0. If an
    ''' error is caught before the assignment at the end, the function returns Nothing.
    ''' MontoAnterior is not read.
    ''' </summary>
    Private Function SUB_DESCANSO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        With mTRABAJADOR
            Dim SalMin As Double
            Dim ExentoTope As Double
            Dim vResp(3) As Double

            Try
                If Dias > 0 Then
                    SalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' nExentos is taken as given and scales the cap. SalMin 200 and nExentos 1
                    ' give a cap of 1000.
                    ExentoTope = SalMin * 5 * nExentos
                    ' Example: SueldoDiario 300 and Dias 2 give 1200. With SalMin 200 the half,
                    ' 600, is within the cap of 1000, so exempt is 600 and taxed is 600.
                    vResp(0) = .SueldoDiario * 2 * Dias
                    If .SueldoDiario <= SalMin Then
                        ' At or below the minimum wage, everything is exempt and index 2 stays 0.
                        vResp(1) = vResp(0)
                    Else
                        If (vResp(0) / 2) <= ExentoTope Then
                            vResp(1) = vResp(0) / 2
                            vResp(2) = vResp(0) / 2
                        Else
                            vResp(1) = ExentoTope
                            vResp(2) = (vResp(0) - (ExentoTope))
                        End If
                    End If
                End If
                SUB_DESCANSO_FIN_ = vResp
            Catch ex As Exception
                MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
            End Try

        End With
    End Function


    ''' <summary>
    ''' Same array layout and split as SUB_DESCANSO_FIN_. The difference is that the nExentos
    ''' argument is ignored and replaced by a value worked out from Dias.
    ''' </summary>
    Private Function SUB_FESTIVO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        With mTRABAJADOR
            Dim SalMin As Double
            Dim ExentoTope As Double
            Dim vResp(3) As Double

            Try
                If Dias > 0 Then
                    SalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' Rounds Dias up to a whole count. 2.5 gives 3 and 2 stays 2, so a part day
                    ' earns a full extra share of the cap. With SalMin 200, 2.5 days give a cap of
                    ' 200 × 5 × 3 = 3000.
                    nExentos = IIf((Dias - Decimal.Truncate(Dias) > 0), Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                    ExentoTope = SalMin * 5 * nExentos
                    vResp(0) = .SueldoDiario * 2 * Dias
                    If .SueldoDiario <= SalMin Then
                        vResp(1) = vResp(0)
                    Else
                        If (vResp(0) / 2) <= ExentoTope Then
                            vResp(1) = vResp(0) / 2
                            vResp(2) = vResp(0) / 2
                        Else
                            vResp(1) = ExentoTope
                            vResp(2) = (vResp(0) - (ExentoTope))
                        End If
                    End If
                End If
                SUB_FESTIVO_FIN_ = vResp
            Catch ex As Exception
                MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
            End Try

        End With
    End Function

    ''' <summary>
    ''' Returns the same four-slot layout, but the exempt slot stays 0, so the whole amount is
    ''' taxed. Example: SueldoDiario 400 and Horas 2 give 50 × 3 × 2 = 300 in both index 0 and index
    ''' 2.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        With mTRABAJADOR
            Dim vResp(3) As Double
            Try
                If Horas > 0 Then
                    vResp(0) = ((.SueldoDiario / 8) * 3) * Horas
                    vResp(2) = vResp(0)
                    vResp(2) = vResp(0)
                End If
                SUB_HORAS_EXTRAS_TRIPLES_01_FIN_ = vResp
            Catch ex As Exception
                MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
            End Try
        End With
    End Function


    ''' <summary>
    ''' Hour-based version of the double split. The base is SueldoDiario / 8 × 2 × Horas, and the
    ''' cap is SalMin × 5 × nExentos. Example: 400/8 × 2 × 4 = 400, whose half of 200 fits a cap of
    ''' 1000, so exempt is 200 and taxed is 200.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer) As Double()
        With mTRABAJADOR
            Dim SalMin As Double
            Dim ExentoTope As Double
            Dim vResp(3) As Double

            Try
                If Horas > 0 Then
                    SalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ExentoTope = SalMin * 5 * nExentos
                    vResp(0) = ((.SueldoDiario / 8) * 2) * Horas
                    If .SueldoDiario <= SalMin Then
                        vResp(1) = vResp(0)
                    Else
                        If (vResp(0) / 2) <= ExentoTope Then
                            vResp(1) = vResp(0) / 2
                            vResp(2) = vResp(0) / 2
                        Else
                            vResp(1) = ExentoTope
                            vResp(2) = (vResp(0) - (ExentoTope))
                        End If
                    End If
                End If
                SUB_HORAS_EXTRAS_DOBLES_P_FIN_ = vResp
            Catch ex As Exception
                MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
            End Try

        End With
    End Function

    ''' <summary>
    ''' Pays the remaining vacation balance at the daily wage, fully taxed. The day count comes from
    ''' a captured Cap1 or, when PagaVac is exactly "SI", from the balances table. Otherwise it is 0
    ''' and Total is 0.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                ' Dias is Double so fractional days from Cap1 or the table are kept, e.g. 2.5
                ' stays 2.5.
                Dim Dias As Double, Prestacion, Antiguedad As Integer
                If .Item("20B").Capturado Then
                    Dias = .Item("20B").Cap1
                Else
                    If mFINIQUITO.PagaVac = "SI" Then
                        Dim drSaldos As DataRow()
                        ' Apostrophes in the key are doubled so the DataTable filter string stays
                        ' well formed. Only the first matching row is used.
                        drSaldos = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(mFINIQUITO.ClaveTrabajador, "'", "''") & "'")
                        If drSaldos.Length > 0 Then
                            Dias = drSaldos(0).Item("SALDO")
                            ' Prestacion and Antiguedad are Integer, so any fractional table value
                            ' is converted to a whole number when assigned.
                            Prestacion = drSaldos(0).Item("PRESTACION")
                            Antiguedad = drSaldos(0).Item("DURACION")
                            .Item("20B").Cap1 = Dias
                            .Item("20B").Cap2 = Prestacion
                            .Item("20B").Cap3 = Antiguedad
                        End If
                    End If
                End If

                ' Runs on every path. In the captured case Prestacion and Antiguedad were never
                ' set, so Cap2 and Cap3 are overwritten with 0.
                .Item("20B").Cap1 = Dias
                .Item("20B").Cap2 = Prestacion
                .Item("20B").Cap3 = Antiguedad
                ' Example: Dias 7.5 and SueldoDiario 400 give 3000, all of it taxed.
                .Item("20B").Total = Dias * mTRABAJADOR.SueldoDiario
                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Captured input has priority: Cap1 as days times the daily wage, else Cap2 or Cap3 as a fixed
    ''' amount, else 0. Without capture, the settlement amount, months and days are tried in that
    ''' order. Only Cap1 and Total are written; Exento and Gravado are left as they are.
    ''' </summary>
    Public Function p_32_GratificacionRetiro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS.Item("32")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else

                    If mFINIQUITO.IndemnizacionMonto <> 0 Then
                        ' Cap1 is back-filled as the equivalent number of days, for example 6000 /
                        ' 400 = 15. A daily wage of zero makes this a floating-point division by
                        ' zero, not an exception.
                        .Cap1 = mFINIQUITO.IndemnizacionMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.IndemnizacionMonto

                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ''Meses
                        .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        ' Each month counts as 30 days. For example, 3 months give Cap1 90 and
                        ' Total 90 × SueldoDiario.
                        .Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario

                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        ''dias
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        ' If the amount, months and days are all zero, neither Cap1 nor Total is
                        ' touched and any earlier value stays.
                        .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32_GratificacionRetiro : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same priority order and 30-day month rule as p_32_GratificacionRetiro, but it reads the
    ''' Antiguedad fields of the settlement and writes concept "32A".
    ''' </summary>
    Public Function p_32A_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS.Item("32A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else

                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' Cap1 again holds the day equivalent of the entered amount.
                        .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.AntiguedadMonto

                    ElseIf mFINIQUITO.AntiguedadMeses <> 0 Then
                        ''Meses
                        .Cap1 = mFINIQUITO.AntiguedadMeses * 30
                        .Total = (mFINIQUITO.AntiguedadMeses * 30) * mTRABAJADOR.SueldoDiario

                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        ''dias
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_Indemnizacion : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' The wage used is capped at twice the minimum wage, in both the captured and the derived
    ''' path. A wage exactly equal to twice the minimum is used as is, which gives the same value.
    ''' </summary>
    Public Function p_33_PrimaAntiguedad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS.Item("33")
                Dim SalMin As Double
                SalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        If mTRABAJADOR.SueldoDiario > (SalMin * 2) Then
                            ' Example: SalMin 200 and SueldoDiario 500 exceed 400, so Cap1 × 400
                            ' is used instead of Cap1 × 500.
                            .Total = .Cap1 * (SalMin * 2)
                        Else
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else

                    If mTRABAJADOR.SueldoDiario > (SalMin * 2) Then
                        .Cap1 = mFINIQUITO.PrimaAntiguedad
                        ' Days per period come from the settlement and the period count from the
                        ' worker's Antiguedad. Example: 400 × 12 × 5 = 24000. Cap1 records only
                        ' the days per period.
                        .Total = ((SalMin * 2) * (mFINIQUITO.PrimaAntiguedad)) * mTRABAJADOR.Antiguedad
                    Else
                        .Cap1 = mFINIQUITO.PrimaAntiguedad
                        .Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * mTRABAJADOR.Antiguedad

                    End If


                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_33_PrimaAntiguedad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Wraps the inherited settlement tax routine so a subclass can override it. AplicaPagoSubs is
    ''' passed through unchanged.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, AplicaPagoSubs As Boolean)
        Try
            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Order matters: day counts come first, then every perception. The indemnity exemption runs
    ''' only after 32, 32A, 32B and 33 are set, and the perception, exempt and PGR1 totals come
    ''' before the tax step and the deductions. Provisions follow, then the totals and the final net
    ''' amount. LiqPrestamos reaches only fnAplicaSaldoSyDeducciones.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try

            ' These day-count steps run before any perception, so the amounts computed afterwards
            ' can use the day figures they write.
            c_DIAS_DiasVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c_DAUS_DiasAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c_DDESC_DiasDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            c_DINCAP_DiasIncapacidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_03_BonificacionAnual(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_06_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' Must run before c_PGR1_PERCEPCION_GRAVADA_, because it adds the taxed overtime
            ' straight into PGR1's Total.
            p_10_HORAS_EXTRAS_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_10A_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The settlement-specific calculators p_20B, p_32, p_32A and p_33 get mFINIQUITO,
            ' while most other steps see only the worker, the period and the concepts.
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_OTRAS_PERCEPCIONES_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_32_GratificacionRetiro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PrimaAntiguedad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' Comes right after all four retirement-related concepts, so it sees their final
            ' Totals.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The perception total is worked out here for the tax step and again after the
            ' provisions, before deductions are totalled.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            ' The tax step follows the PGR1 total and the balance and deduction step, and uses the
            ' settlement's AplicaPagoSubs flag.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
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

            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Recomputed so any perception changed by the later steps is included before
            ' deductions and the net amount are totalled.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            ' A single outer handler: an exception that escapes any step stops every later step in
            ' the chain, leaving the concepts partly computed.
            MessageBox.Show("CLS_MELRIVAN_fin.ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

End Class
