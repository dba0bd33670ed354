' Computes a set of payroll earning concepts for one worker and one period. Each public method
' reads captured values (Cap1 to Cap3, Capturado) from a concept collection keyed by code, then
' writes that concept's Total, Exento and Gravado. It adds taxable amounts into the shared "PGR1"
' Total and, for some concepts, exempt amounts into "EXEN", so each method must run only once per
' calculation. Global state comes from gPARAMS02 and dbTIPOSINTEGRACION. The code "21" methods
' read the "20" and "20A" Totals, so the vacation methods must run first. Errors are shown in a
' MessageBox and swallowed, and the public methods return Nothing.
Option Explicit On
Option Infer Off
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Data.SqlClient
Imports System.Math
Imports System.DateTime
Imports System.Convert
Imports System.Windows.Forms

Partial Public Class CLS_GARDARIO

    ''' <summary>
    ''' Splits pay for Dias days, paid at twice the daily wage, into slot 0 (total), slot 1 (exempt)
    ''' and slot 2 (taxable); slot 3 is never written and stays 0. When Dias is zero or negative,
    ''' all slots are zero. The incoming nExentos value is replaced below, so callers cannot affect
    ''' it. If an exception is caught, the function ends without a Return and yields Nothing.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        Dim cExento10D As Double
        Dim maxExento1S As Double
        Dim mTRAB As CLS_TRABAJADORc, mPER As CLS_PERIODO
        Dim mMontoReturn As Double() = New Double(3) {}

        Try
            mTRAB = mTRABAJADOR
            mPER = mPERIODO

            If Dias > 0 Then
                cExento10D = GetSalarioMinimo_(mTRAB, mPER)
                ' Rounds Dias up to a whole count: 2.5 gives 3, and 3 stays 3. This count
                ' multiplies the weekly cap below.
                nExentos = IIf(Dias - ToDouble(Truncate(CDec(Dias))) > 0, Truncate(CDec(Dias)) + 1, Truncate(CDec(Dias)))
                ' Example: a minimum wage of 200 and Dias of 2.5 give a cap of 200 * 5 * 3 =
                ' 3,000, less the exempt amount already given (MontoAnterior). At a daily wage
                ' of 300 the pay is 1,500; half of it, 750, is under the cap, so 750 is exempt
                ' and 750 taxable.
                maxExento1S = cExento10D * 5 * nExentos - MontoAnterior
                ' Once MontoAnterior uses up the cap, nothing more may be exempt, so a negative
                ' remainder becomes zero.
                If maxExento1S < 0 Then maxExento1S = 0

                mMontoReturn(0) = mTRAB.SueldoDiario * 2 * Dias
                ' A daily wage at or below the minimum makes the whole amount exempt, and slot 2
                ' stays 0.
                If mTRAB.SueldoDiario <= cExento10D Then
                    mMontoReturn(1) = mMontoReturn(0)
                Else
                    If ((mMontoReturn(0) / 2 <= maxExento1S)) Then
                        mMontoReturn(1) = mMontoReturn(0) / 2
                        mMontoReturn(2) = mMontoReturn(0) / 2
                    Else
                        ' Here half the pay exceeds the remaining cap. With a cap of 500 and pay
                        ' of 1,500, 500 is exempt and 1,000 taxable.
                        mMontoReturn(1) = maxExento1S
                        mMontoReturn(2) = mMontoReturn(0) - maxExento1S
                    End If
                End If

            End If

            Return mMontoReturn

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Total takes the first nonzero of Cap1, Cap2 and Cap3 in that order. If all three are zero,
    ''' Total keeps whatever value it already had. The whole amount is taxable and is added to
    ''' "PGR1".
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("12").Cap1 <> 0 Then
                    .Item("12").Total = .Item("12").Cap1
                ElseIf .Item("12").Cap2 <> 0 Then
                    .Item("12").Total = .Item("12").Cap2
                ElseIf .Item("12").Cap3 <> 0 Then
                    .Item("12").Total = .Item("12").Cap3
                End If
                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Follows the same first-nonzero capture rule as p_12_ANTICIPO_SUELDO_. The whole amount is
    ''' taxable and added to "PGR1".
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("13").Cap1 <> 0 Then
                    .Item("13").Total = .Item("13").Cap1
                ElseIf .Item("13").Cap2 <> 0 Then
                    .Item("13").Total = .Item("13").Cap2
                ElseIf .Item("13").Cap3 <> 0 Then
                    .Item("13").Total = .Item("13").Cap3
                End If
                .Item("PGR1").Total += .Item("13").Total
                .Item("13").Exento = 0
                .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same capture rule as p_12_ANTICIPO_SUELDO_, applied to concept "13A". The whole
    ''' amount is taxable.
    ''' </summary>
    Public Function p_13A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("13A").Cap1 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap1
                ElseIf .Item("13A").Cap2 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap2
                ElseIf .Item("13A").Cap3 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap3
                End If
                .Item("PGR1").Total += .Item("13A").Total
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13A_GRATIFICACION_ESPECIAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 and Cap2 are read independently, not as alternatives: Cap1 is the taxable part and Cap2
    ''' the exempt part. For example, Cap1 1,000 and Cap2 300 give Total 1,300, "PGR1" +1,000 and
    ''' "EXEN" +300. Because the locals start at 0, uncaptured values reset Total rather than keep
    ''' it.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mdTOTAL As Double, mdEXENTO As Double

                If .Item("14").Cap1 <> 0 Then mdTOTAL = .Item("14").Cap1
                If .Item("14").Cap2 <> 0 Then mdEXENTO = .Item("14").Cap2

                .Item("14").Total = mdTOTAL + mdEXENTO
                .Item("PGR1").Total += mdTOTAL
                .Item("EXEN").Total += mdEXENTO
                .Item("14").Exento = mdEXENTO
                .Item("14").Gravado = mdTOTAL
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' In every branch, Total ends as Cap1 × 2 × daily wage, which is zero when Cap1 is zero. For
    ''' example, 2 shifts at a wage of 400 give 1,600. All of it is taxable.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If Not .Item("15").Capturado Then
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                Else
                    If (.Item("15").Cap1 <> 0) Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                End If
                .Item("PGR1").Total += .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("16").Cap1 <> 0 Then
                    .Item("16").Total = .Item("16").Cap1
                ElseIf .Item("16").Cap2 <> 0 Then
                    .Item("16").Total = .Item("16").Cap2
                ElseIf .Item("16").Cap3 <> 0 Then
                    .Item("16").Total = .Item("16").Cap3
                End If
                .Item("PGR1").Total += .Item("16").Total
                .Item("16").Exento = 0
                .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap2 takes priority over Cap1 and skips the exclusion checks that the Cap1 path applies.
    ''' When Capturado is set but both caps are zero, nothing is changed. The exempt part goes to
    ''' "EX19" and Exento; this method does not add to "PGR1" or "EXEN".
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADORc As CLS_TRABAJADORc
        Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS
        Dim maxExento As Double
        Try
            mTRABAJADORc = mTRABAJADOR
            mCONCEPTOSc = mCONCEPTOS
            If (mCONCEPTOSc("19").Cap1 <> 0 Or mCONCEPTOSc("19").Cap2 <> 0 Or mCONCEPTOSc("19").Capturado) Then

                If mCONCEPTOSc("19").Cap2 <> 0 Then
                    mCONCEPTOSc("19").Total = mCONCEPTOSc("19").Cap2 * mTRABAJADORc.SueldoDiario * gPARAMS02.PrimaDominical
                    ' The per-day exempt limit is UMA_Diario when the concept's Exento_UMA flag is
                    ' set, otherwise SalarioMinimoDf. For example, 2 days × wage 500 × factor 0.25
                    ' gives 250. With a limit of 100, 200 is exempt and 50 taxable.
                    maxExento = IIf(mCONCEPTOSc("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If mCONCEPTOSc("19").Total > maxExento * mCONCEPTOSc("19").Cap2 Then
                        mCONCEPTOSc("EX19").Total = maxExento * mCONCEPTOSc("19").Cap2
                        mCONCEPTOSc("19").Exento = maxExento * mCONCEPTOSc("19").Cap2
                        mCONCEPTOSc("19").Gravado = mCONCEPTOSc("19").Total - mCONCEPTOSc("19").Exento
                    Else
                        mCONCEPTOSc("EX19").Total = mCONCEPTOSc("19").Total
                        mCONCEPTOSc("19").Exento = mCONCEPTOSc("19").Total
                        mCONCEPTOSc("19").Gravado = mCONCEPTOSc("19").Total - mCONCEPTOSc("19").Exento
                    End If
                ElseIf mCONCEPTOSc("19").Cap1 <> 0 Then
                    ' The exclusion lists are comma-delimited, and each key is wrapped in commas
                    ' so "1" cannot match "12". A list therefore needs leading and trailing commas
                    ' for its first and last entries to match. On a match, Capturado is cleared
                    ' and the method exits, leaving Total as it was.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADORc.TipoTrabajador.Trim & ",") Then
                        mCONCEPTOSc("19").Capturado = False : Exit Function
                    End If
                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADORc.ClaveDepartamento.Trim & ",") Then
                        mCONCEPTOSc("19").Capturado = False : Exit Function
                    End If
                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADORc.ClavePuesto.Trim & ",") Then
                        mCONCEPTOSc("19").Capturado = False : Exit Function
                    End If
                    ' A worker whose either rest day is exactly "DOMINGO" after trimming gets no
                    ' payment on the Cap1 path.
                    If mTRABAJADORc.Descanso1.Trim = "DOMINGO" Or mTRABAJADORc.Descanso2.Trim = "DOMINGO" Then
                        mCONCEPTOSc("19").Capturado = False : Exit Function
                    End If

                    mCONCEPTOSc("19").Total = mCONCEPTOSc("19").Cap1 * mTRABAJADORc.SueldoDiario * gPARAMS02.PrimaDominical
                    maxExento = IIf(mCONCEPTOSc("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If mCONCEPTOSc("19").Total > maxExento * mCONCEPTOSc("19").Cap1 Then
                        mCONCEPTOSc("EX19").Total = maxExento * mCONCEPTOSc("19").Cap1
                        mCONCEPTOSc("19").Exento = maxExento * mCONCEPTOSc("19").Cap1
                        mCONCEPTOSc("19").Gravado = mCONCEPTOSc("19").Total - mCONCEPTOSc("19").Exento
                    Else
                        mCONCEPTOSc("EX19").Total = mCONCEPTOSc("19").Total
                        mCONCEPTOSc("19").Exento = mCONCEPTOSc("19").Total
                        mCONCEPTOSc("19").Gravado = mCONCEPTOSc("19").Total - mCONCEPTOSc("19").Exento
                    End If

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is days × daily wage, taking the first nonzero capture. Only Cap1 also records the day
    ''' count in "DVAC". With no captures, it falls back to a "DVAC" Total already set before this
    ''' call. The whole amount is taxable.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORc As CLS_TRABAJADORc
            Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS

            mTRABAJADORc = mTRABAJADOR
            mCONCEPTOSc = mCONCEPTOS

            With mCONCEPTOSc
                If .Item("20").Cap1 <> 0 Then
                    .Item("20").Total = .Item("20").Cap1 * mTRABAJADORc.SueldoDiario
                    .Item("DVAC").Total = .Item("20").Cap1
                ElseIf .Item("20").Cap2 <> 0 Then
                    .Item("20").Total = .Item("20").Cap2 * mTRABAJADOR.SueldoDiario
                ElseIf .Item("20").Cap3 <> 0 Then
                    .Item("20").Total = .Item("20").Cap3 * mTRABAJADOR.SueldoDiario
                ElseIf .Item("DVAC").Total > 0 Then
                    .Item("20").Total = mTRABAJADORc.SueldoDiario * .Item("DVAC").Total
                End If

                '-----------DIVIDIR VACACIONES EN 6
                If .Item("DVAC").Total > 0 Then
                    ' Adds one sixth of the vacation days to concept "02" Cap1. "02" Total then
                    ' grows by the daily wage times the full updated Cap1. For example, starting
                    ' from Cap1 0 with 12 days and a wage of 300: Cap1 becomes 2, Total +600 and
                    ' "SEPD" +2.
                    .Item("02").Cap1 += (.Item("DVAC").Total / 6)
                    .Item("02").Total += mTRABAJADOR.SueldoDiario * .Item("02").Cap1
                    .Item("SEPD").Total += .Item("02").Cap1
                End If
                '/-----------DIVIDIR VACACIONES EN 6

                .Item("PGR1").Total += .Item("20").Total

                .Item("20").Exento = 0
                .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured values win: Cap1 days × wage, else Cap2 as an amount, else 0, and the method exits.
    ''' Otherwise it computes a proportional amount, with every result taxable.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR
        Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try
            If mCONCEPTOSc("20A").Capturado Then
                If mCONCEPTOSc("20A").Cap1 <> 0 Then
                    mCONCEPTOSc("20A").Total = mCONCEPTOSc("20A").Cap1 * mTRABAJADORc.SueldoDiario
                ElseIf mCONCEPTOSc("20A").Cap2 <> 0 Then
                    mCONCEPTOSc("20A").Total = mCONCEPTOSc("20A").Cap2
                Else
                    mCONCEPTOSc("20A").Total = 0
                End If
                mCONCEPTOSc("PGR1").Total += mCONCEPTOSc("20A").Total
                mCONCEPTOSc("20A").Exento = 0
                mCONCEPTOSc("20A").Gravado = mCONCEPTOSc("20A").Total - mCONCEPTOSc("20A").Exento
                Exit Function
            End If

            ' The count runs from the date returned by fnUltimoAniversario for the hire date up to
            ' FechaBaja.
            Dim mFechaBaseVacaciones As DateTime = fnUltimoAniversario(mTRABAJADORc.FechaIngreso)
            ' If FechaBaja falls before that base date, the base moves back one year so the day
            ' count stays positive.
            If mTRABAJADORc.FechaBaja < mFechaBaseVacaciones Then mFechaBaseVacaciones = DateAdd(DateInterval.Year, -1, mFechaBaseVacaciones)
            ' The + 1 counts both end dates, so a FechaBaja equal to the base gives 1 day.
            Dim mDias As Integer = DateDiff(DateInterval.Day, mFechaBaseVacaciones, mTRABAJADORc.FechaBaja) + 1
            ' Scales the yearly vacation entitlement by days over 365. For example, 12 days of
            ' entitlement and 73 days worked give 2.4 days, which at a wage of 500 is 1,200.
            Dim mDiasVacaciones As Double = (mTRABAJADORc.PrestacionVacaciones / 365) * mDias
            Dim mTotalVacaciones As Double = mDiasVacaciones * mTRABAJADORc.SueldoDiario
            Dim mImporteVacaciones As Double = mCONCEPTOSc("20A").Total
            Dim mImportePrima As Double = mTRABAJADORc.PrestacionPrimaVacacional / 100

            ' Cap1 is overwritten with the computed days, but Capturado is not set, so a later run
            ' recomputes it.
            mCONCEPTOSc("20A").Cap1 = mDiasVacaciones
            mCONCEPTOSc("20A").Total = mTotalVacaciones
            mCONCEPTOSc("PGR1").Total += mTotalVacaciones
            mCONCEPTOSc("20A").Exento = 0
            mCONCEPTOSc("20A").Gravado = mCONCEPTOSc("20A").Total - mCONCEPTOSc("20A").Exento

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Dispatches on TipoPrimaVacacional. Any value other than "P" or "A" leaves concept "21" and
    ''' "EXEN" untouched.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            If gPARAMS02.TipoPrimaVacacional = "P" Then
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The yearly exempt cap is 15 × GetSalarioMinimo_. The premium is computed either from
    ''' captured values or as 25% of the "20" + "20A" vacation pay. The untaxed part goes to "EX21"
    ''' and "EXEN", and the taxed part goes to "PGR1".
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODOC As CLS_PERIODO = mPERIODO
            Dim mCONCEPTOSANUALESc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            Dim mCONCEPTO As CLS_CONCEPTO
            Dim mExentoRestante As Double
            Dim maxExentoAnual As Double = GetSalarioMinimo_(mTRABAJADORc, mPERIODOC) * 15

            If mCONCEPTOSc("21").Capturado Then
                If mCONCEPTOSc("21").Cap1 <> 0 Then
                    mCONCEPTOSc("21").Total = mCONCEPTOSc("21").Cap1 * mTRABAJADORc.SueldoDiario * 0.25
                ElseIf mCONCEPTOSc("21").Cap2 <> 0 Then
                    mCONCEPTOSc("21").Total = mCONCEPTOSc("21").Cap2
                ElseIf mCONCEPTOSc("21").Cap3 <> 0 Then
                    ' Cap3 is a percentage of vacation pay, so 20 applied to 4,000 of "20" + "20A"
                    ' gives 800.
                    mCONCEPTOSc("21").Total = (mCONCEPTOSc("20").Total + mCONCEPTOSc("20A").Total) * (mCONCEPTOSc("21").Cap3 / 100)
                Else
                    mCONCEPTOSc("21").Total = 0
                End If
            Else
                mCONCEPTOSc("21").Total = (mCONCEPTOSc("20").Total + mCONCEPTOSc("20A").Total) * 0.25
            End If

            ' When an annual collection is given, the cap is reduced by the year-to-date "EX21"
            ' AcumuladoAnual, except in the year's starting period. For example, a minimum of 200
            ' gives a cap of 3,000; with 2,500 accumulated, 500 remains. A premium of 800 then
            ' gives 500 exempt and "PGR1" +300.
            If Not mCONCEPTOSANUALESc Is Nothing Then   'CALCULADO POR ASOCIADO
                mCONCEPTO = mCONCEPTOSANUALESc("EX21")
                If mPERIODOC.IsAnioInicio Then
                    mExentoRestante = maxExentoAnual
                Else
                    mExentoRestante = maxExentoAnual - CType(mCONCEPTO.AcumuladoAnual, Double)
                End If
                If mExentoRestante < 0 Then mExentoRestante = 0

                ' When the remainder equals Total exactly, the else branch gives the same split:
                ' all exempt and "PGR1" +0.
                If mExentoRestante > mCONCEPTOSc("21").Total Then
                    mCONCEPTOSc("EX21").Total = mCONCEPTOSc("21").Total
                    mCONCEPTOSc("21").Exento = mCONCEPTOSc("21").Total
                    mCONCEPTOSc("21").Gravado = mCONCEPTOSc("21").Total - mCONCEPTOSc("21").Exento
                Else
                    mCONCEPTOSc("EX21").Total = mExentoRestante
                    mCONCEPTOSc("PGR1").Total += (mCONCEPTOSc("21").Total - mExentoRestante)
                    mCONCEPTOSc("21").Exento = mExentoRestante
                    mCONCEPTOSc("21").Gravado = mCONCEPTOSc("21").Total - mCONCEPTOSc("21").Exento
                End If
            Else    'CALCULADO POR EMPRESA
                ' Without an annual collection, the full cap applies to this calculation alone,
                ' with no deduction for earlier payments.
                If mCONCEPTOSc("21").Total > maxExentoAnual And mCONCEPTOSc("21").Total > 0 Then
                    mCONCEPTOSc("EX21").Total = maxExentoAnual
                    mCONCEPTOSc("PGR1").Total += (mCONCEPTOSc("21").Total - maxExentoAnual)
                    mCONCEPTOSc("21").Exento = maxExentoAnual
                    mCONCEPTOSc("21").Gravado = mCONCEPTOSc("21").Total - mCONCEPTOSc("21").Exento
                Else
                    mCONCEPTOSc("EX21").Total = mCONCEPTOSc("21").Total
                    mCONCEPTOSc("21").Exento = mCONCEPTOSc("21").Total
                    mCONCEPTOSc("21").Gravado = mCONCEPTOSc("21").Total - mCONCEPTOSc("21").Exento
                End If
            End If

            mCONCEPTOSc("EXEN").Total += mCONCEPTOSc("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the premium only in the period that contains the worker's anniversary. The amount uses
    ''' vacation days and a percentage looked up by worker type and seniority, and the exemption
    ''' follows the same yearly-cap rules as the proportional method.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim Datos As System.Data.DataRow()
        Dim fecAniv As Date, antig As Double, dias As Integer = 0, prima As Integer = 0

        Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR
        Dim mPERIODOC As CLS_PERIODO = mPERIODO
        Dim mCONCEPTOSANUALESc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
        Dim mCONCEPTO As CLS_CONCEPTO, iExento As Double


        Try

            Dim maxExentoAnual As Double = GetSalarioMinimo_(mTRABAJADORc, mPERIODOC) * 15

            ' An unset FechaIngreso (MinValue) falls back to FechaAlta.
            fecAniv = IIf(mTRABAJADORc.FechaIngreso = Date.MinValue, mTRABAJADORc.FechaAlta, mTRABAJADORc.FechaIngreso)

            ' The anniversary is placed in the period's starting year, or in its ending year
            ' when the period crosses the new year. A leap-day anniversary falls on
            ' 28 February in other years.
            Dim fecAnivPeriodo As Date = DateAdd(DateInterval.Year, mPERIODOC.FechaInicial.Year - fecAniv.Year, fecAniv)
            ' For a period from 28 December to 10 January and an anniversary on 5 January, the
            ' start-year date precedes the period, so the end-year date is used instead.
            If fecAnivPeriodo < mPERIODOC.FechaInicial Then fecAnivPeriodo = DateAdd(DateInterval.Year, CDate(mPERIODOC.FechaFinal).Year - fecAniv.Year, fecAniv)
            ' Pays only when hiring precedes the period and the anniversary lies within the
            ' period, both ends inclusive. This excludes the hiring period itself.
            If fecAniv < mPERIODOC.FechaInicial And mPERIODOC.FechaInicial <= fecAnivPeriodo And CDate(mPERIODOC.FechaFinal) >= fecAnivPeriodo Then
                ' Seniority counts whole 365-day years from hiring to two months before the period
                ' start, plus one. About 4.8 years truncates to 4, giving seniority 5.
                antig = Truncate(CDec(DateDiff(DateInterval.Day, fecAniv, CDate(mPERIODOC.FechaInicial.AddMonths(-2))) / 365))
                antig += 1
                ' Single quotes in the worker type are doubled for the Select filter. When no row
                ' matches, dias and prima stay 0 and Total becomes 0.
                Datos = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & antig & "'")
                If Datos.Length > 0 Then
                    dias = Datos(0).Item("dias_vacaciones")
                    prima = Datos(0).Item("porcentaje_prima")
                End If
                ' For example, 12 days × wage 500 × 25/100 gives 1,500.
                mCONCEPTOSc("21").Total = dias * mTRABAJADOR.SueldoDiario * (prima / 100)
                If Not mCONCEPTOSANUALESc Is Nothing Then   'CALCULADO POR ASOCIADO
                    mCONCEPTO = mCONCEPTOSANUALESc("EX21")
                    If mPERIODOC.IsAnioInicio Then
                        iExento = maxExentoAnual
                    Else
                        iExento = maxExentoAnual - CType(mCONCEPTO.AcumuladoAnual, Double)
                    End If
                    If iExento < 0 Then iExento = 0
                    If iExento > mCONCEPTOSc("21").Total Then
                        mCONCEPTOSc("EX21").Total = mCONCEPTOSc("21").Total
                        mCONCEPTOSc("21").Exento = mCONCEPTOSc("21").Total
                        mCONCEPTOSc("21").Gravado = mCONCEPTOSc("21").Total - mCONCEPTOSc("21").Exento
                    Else
                        mCONCEPTOSc("EX21").Total = iExento
                        mCONCEPTOSc("PGR1").Total += (mCONCEPTOSc("21").Total - iExento)
                        mCONCEPTOSc("21").Exento = iExento
                        mCONCEPTOSc("21").Gravado = mCONCEPTOSc("21").Total - mCONCEPTOSc("21").Exento
                    End If
                Else    'CALCULADO POR EMPRESA
                    If mCONCEPTOSc("21").Total > maxExentoAnual And mCONCEPTOSc("21").Total > 0 Then
                        mCONCEPTOSc("EX21").Total = maxExentoAnual
                        mCONCEPTOSc("PGR1").Total += (mCONCEPTOSc("21").Total - maxExentoAnual)
                        mCONCEPTOSc("21").Exento = maxExentoAnual
                        mCONCEPTOSc("21").Gravado = mCONCEPTOSc("21").Total - mCONCEPTOSc("21").Exento
                    Else
                        mCONCEPTOSc("EX21").Total = mCONCEPTOSc("21").Total
                        mCONCEPTOSc("21").Exento = mCONCEPTOSc("21").Total
                        mCONCEPTOSc("21").Gravado = mCONCEPTOSc("21").Total - mCONCEPTOSc("21").Exento
                    End If
                End If
            End If

            ' Runs whether or not the anniversary fell in the period. When it did not, "EX21"
            ' Total keeps whatever value it held before.
            mCONCEPTOSc("EXEN").Total += mCONCEPTOSc("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, the premium is Cap1 days × wage × Cap2 percent if both are nonzero, otherwise
    ''' Cap3 as an amount. When not captured, or when no capture applies, Total keeps its prior
    ''' value. The whole amount is taxable.
    ''' </summary>
    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR

            If mCONCEPTOSc("21A").Capturado Then
                If mCONCEPTOSc("21A").Cap1 <> 0 AndAlso mCONCEPTOSc("21A").Cap2 <> 0 Then
                    mCONCEPTOSc("21A").Total = mCONCEPTOSc("21A").Cap1 * mTRABAJADORc.SueldoDiario * (mCONCEPTOSc("21A").Cap2 / 100)
                ElseIf mCONCEPTOSc("21A").Cap3 <> 0 Then
                    mCONCEPTOSc("21A").Total = mCONCEPTOSc("21A").Cap3
                End If
            End If
            mCONCEPTOSc("PGR1").Total += mCONCEPTOSc("21A").Total
            mCONCEPTOSc("21A").Exento = 0
            mCONCEPTOSc("21A").Gravado = mCONCEPTOSc("21A").Total - mCONCEPTOSc("21A").Exento
        Catch ex As Exception
            MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same first-nonzero Cap1, Cap2, Cap3 rule as p_12_ANTICIPO_SUELDO_. The whole amount
    ''' is taxable.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

End Class
