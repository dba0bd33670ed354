' Calculates a run of payroll perception concepts for one worker and one period, reading the
' captured values (Capturado, Cap1 to Cap3) of each concept from the collection keyed by concept
' code and writing back Total, Exento and Gravado. The taxed amounts are added with += into the
' accumulator items PGR1, PGR2 or PGR3, and the vacation premium also adds its exempt part into
' EXEN, so calling a method twice in one run counts its amount twice. Exemption limits are a
' number of days of gPARAMS02.UMA_Diario or SalarioMinimoDf, chosen by the concept's Exento_UMA
' flag, and are reduced by the year-to-date exempt total when an annual collection is passed.
' Every method catches its own exceptions and shows a message box, so a failure leaves that
' concept partly written and the caller goes on.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System
Imports System.Windows.Forms
Imports System.Data
Imports System.Data.SqlClient


Partial Public Class CLS_TELVEDEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Pays the vacation premium only in the period whose window holds the worker's hire
    ''' anniversary. It derives the years of service, looks up vacation days and premium percent in
    ''' dbTIPOSINTEGRACION, and computes the amount. It then splits that amount into exempt and
    ''' taxed parts against a 15-day limit.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            ' Both stay 0 when the lookup finds no row, which makes Total 0.
            Dim mDiasVa As Integer = 0
            Dim mDiasPrimaVac As Integer = 0
            ' Exemption still available this year once the amount already used is taken off the
            ' limit.
            Dim xACUMULADO_ANUAL_EX As Double


            With mCONCEPTOS
                Dim mBUSCA() As DataRow
                Dim dtALTA As Date
                Dim x As Double
                Dim xEjercicio As String
                Dim FechaInicioPrimaVac As Date
                Dim FechaFinPrimaVac As Date
                Dim mTest As Boolean = False
                Dim xLimiteExencion As Double


                With mCONCEPTOS
                    ' The limit is 15 days of UMA or of minimum wage; for example, a UMA_Diario of
                    ' 100 gives 1500.
                    xLimiteExencion = IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                End With


                ' A FechaIngreso equal to the default Date (midnight, year 1) is taken as unset,
                ' so FechaAlta is used in its place.
                dtALTA = IIf(mTRABAJADOR.FechaIngreso = #12:00:00 AM#, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)

                ' A 29 February hire date is moved to the 28th when the period is not flagged
                ' IsBisiesto, so the anniversary string built next is still a valid date in that
                ' year.
                If (mPERIODO.IsBisiesto = False And dtALTA.Day.ToString = "29" And dtALTA.Month.ToString = "2") Then
                    dtALTA = dtALTA.AddDays(-1)
                End If

                ' Builds the anniversary in the period's year as a day/month/year string. For
                ' example, a hire on 15 March 2015 in Ejercicio 2024 gives "15/3/2024". CDate
                ' parses this string with the current culture, so the text is read day-first.
                xEjercicio = dtALTA.Day.ToString & "/" & dtALTA.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim

                ' With "PA", the window is the payroll period itself, and the test is always
                ' enabled.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                    FechaInicioPrimaVac = mPERIODO.FechaInicial
                    FechaFinPrimaVac = mPERIODO.FechaFinal
                    mTest = True
                End If

                ' With "IM" or "FM", the window is the whole accumulation month, from day 1 to
                ' Dias_Mes. The test is enabled only in the period flagged as the month's start
                ' (IM) or end (FM). Any other frequency value leaves mTest False, and nothing is
                ' paid.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    FechaInicioPrimaVac = CDate("1/" + CStr(mPERIODO.MesAcumula) + "/" + CStr(mPERIODO.Ejercicio))
                    FechaFinPrimaVac = CDate(CStr(mPERIODO.Dias_Mes) + "/" + CStr(mPERIODO.MesAcumula) + "/" + CStr(mPERIODO.Ejercicio))

                    If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then mTest = True
                    If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then mTest = True

                End If

                ' Pays only if the worker was hired before the window opens and the anniversary
                ' falls inside it. And evaluates every operand, so CDate(xEjercicio) runs even
                ' when mTest is False. When the test fails, concept 21 is left untouched.
                If mTest = True And dtALTA < FechaInicioPrimaVac And FechaInicioPrimaVac <= CDate(xEjercicio) And FechaFinPrimaVac >= CDate(xEjercicio) Then

                    ' Counts the days from the hire date to two months before the period start,
                    ' and divides by 365. For a hire on 15/3/2015 and a period starting 1/3/2024,
                    ' that is 3214 days / 365 = 8.8. After truncation and the +1 this gives 9, the
                    ' service year that the anniversary completes.
                    x = (DateDiff(DateInterval.Day, dtALTA, mPERIODO.FechaInicial.AddMonths(-2), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) / 365

                    ' Truncates toward zero to whole years; the +1 then turns completed years into
                    ' the year being reached.
                    x = Decimal.Truncate(x)
                    x += 1

                    'obtiene anios de antiguedad
                    mBUSCA = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & x & "'")
                    'obtener nº de dias
                    If mBUSCA.Length > 0 Then
                        ' Only the first row matching the worker type and service year is used.
                        ' The filter compares antiguedad against the text of x.
                        mDiasVa = mBUSCA(0).Item("dias_vacaciones")
                        mDiasPrimaVac = mBUSCA(0).Item("porcentaje_prima")

                    End If

                    ' Days times daily salary times percent. For example, 12 days, a salary of 500
                    ' and 25 give 12 * 500 * 0.25 = 1500. Cap1 keeps the days used.
                    .Item("21").Total = mDiasVa * mTRABAJADOR.SueldoDiario * (mDiasPrimaVac / 100)
                    .Item("21").Cap1 = mDiasVa

                    ' When annual data exist, the remaining exemption is the limit less EX21's
                    ' annual accumulation. In a period flagged IsAnioInicio, the full limit is
                    ' available instead.
                    If Not mCONCEPTOSANUALES Is Nothing Then
                        Dim xEX21 = mCONCEPTOSANUALES.Item("EX21")

                        'solo exento en el ejercicio de alta

                        If mPERIODO.IsAnioInicio = True Then
                            xACUMULADO_ANUAL_EX = xLimiteExencion
                        Else
                            ' Compares the text forms of the two values. When they print the same,
                            ' the remaining exemption is 0; otherwise it is the difference, and a
                            ' negative difference is floored to 0 below.
                            If CStr(xLimiteExencion.ToString.Trim) = CStr(xEX21.AcumuladoAnual.ToString.Trim) Then
                                xACUMULADO_ANUAL_EX = 0
                            Else
                                xACUMULADO_ANUAL_EX = xLimiteExencion - xEX21.AcumuladoAnual

                            End If

                        End If


                        If xACUMULADO_ANUAL_EX < 0 Then xACUMULADO_ANUAL_EX = 0

                        ' Example: a limit of 1500 with 1000 already used leaves 500. A Total of
                        ' 1500 then gives Exento 500 and Gravado 1000. When the remaining amount
                        ' exceeds Total, the whole premium is exempt.
                        If xACUMULADO_ANUAL_EX > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            If xACUMULADO_ANUAL_EX > 0 Then
                                .Item("EX21").Total = xACUMULADO_ANUAL_EX
                                .Item("21").Exento = xACUMULADO_ANUAL_EX
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                If xACUMULADO_ANUAL_EX = 0 Then
                                    .Item("EX21").Total = 0
                                    .Item("21").Exento = 0
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If

                            End If
                        End If
                    Else

                        ' Without annual data, the full limit applies and the excess goes to PGR1.
                        ' For example, a Total of 2000 against a limit of 1500 gives EX21 1500,
                        ' PGR1 +500 and Gravado 500.
                        If .Item("21").Total > xLimiteExencion And .Item("21").Total > 0 Then

                            .Item("EX21").Total = xLimiteExencion
                            .Item("PGR1").Total += (.Item("21").Total - xLimiteExencion)
                            .Item("21").Exento = xLimiteExencion
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                        End If

                    End If

                End If

                ' Runs whether or not a premium was paid this period, so it adds whatever EX21
                ' currently holds.
                .Item("EXEN").Total += .Item("EX21").Total

            End With
        Catch ex As Exception
            ' The function declares no return type and returns Nothing on both the normal path and
            ' the error path.
            System.Windows.Forms.MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same exemption split as the anniversary premium, but Total is taken as already captured for
    ''' concept 21 and is not computed here.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim xACUMULADO_ANUAL_EX As Double
                Dim xLimiteExencion As Double

                With mCONCEPTOS
                    xLimiteExencion = IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                End With

                If Not mCONCEPTOSANUALES Is Nothing Then
                    Dim xEX21 = mCONCEPTOSANUALES.Item("EX21")

                    If mPERIODO.IsAnioInicio = True Then
                        xACUMULADO_ANUAL_EX = xLimiteExencion
                    Else
                        ' Here the subtraction is used directly, without the text comparison. A
                        ' negative result is floored to 0 on the next step.
                        xACUMULADO_ANUAL_EX = xLimiteExencion - xEX21.AcumuladoAnual
                    End If

                    If xACUMULADO_ANUAL_EX < 0 Then xACUMULADO_ANUAL_EX = 0

                    ' When Total is equal to or above the remaining exemption, the excess goes to
                    ' PGR1. For example, 500 remaining and a Total of 1500 give EX21 500 and PGR1
                    ' +1000.
                    If xACUMULADO_ANUAL_EX > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = xACUMULADO_ANUAL_EX
                        .Item("PGR1").Total += (.Item("21").Total - xACUMULADO_ANUAL_EX)
                        .Item("21").Exento = xACUMULADO_ANUAL_EX
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If

                Else
                    'Primera prima ANUALIZADA

                    If .Item("21").Total > xLimiteExencion And .Item("21").Total > 0 Then

                        .Item("EX21").Total = xLimiteExencion
                        .Item("PGR1").Total += (.Item("21").Total - xLimiteExencion)
                        .Item("21").Exento = xLimiteExencion
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                    End If

                End If

                ' Adds EX21 into EXEN on every call.
                .Item("EXEN").Total += .Item("EX21").Total

            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first nonzero value among Cap1, Cap2 and Cap3 becomes Total. If all three are 0, Total
    ''' keeps its prior value. The amount is fully taxed and added to PGR1.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                Else
                    If .Item("22").Cap2 <> 0 Then
                        .Item("22").Total = .Item("22").Cap2
                    Else
                        If .Item("22").Cap3 <> 0 Then
                            .Item("22").Total = .Item("22").Cap3
                        End If
                    End If
                End If

                .Item("PGR1").Total += .Item("22").Total
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Cap1 is a fixed amount. Otherwise, Cap2 is a monthly amount prorated over 30 days by DNOM's
    ''' Total; for example, 3000 / 30 * 15 = 1500. DNOM's Total is read as it stands, so DNOM must
    ''' be calculated before this method runs.
    ''' </summary>
    Public Function p_23_COMPENSACION_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("23").Cap1 <> 0 Then
                    .Item("23").Total = .Item("23").Cap1
                Else
                    If .Item("23").Cap2 <> 0 Then
                        .Item("23").Total = (.Item("23").Cap2 / 30) * .Item("DNOM").Total
                    End If
                End If

                .Item("PGR1").Total += .Item("23").Total
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_23_COMPENSACION_F_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Takes Cap1 only when the concept is captured; otherwise the existing Total is kept. The
    ''' whole amount is taxed into PGR1.
    ''' </summary>
    Public Function p_23A_SEGURO_DE_VIDA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("23A").Capturado = True Then
                    .Item("23A").Total = .Item("23A").Cap1
                End If

                .Item("PGR1").Total += .Item("23A").Total
                .Item("23A").Exento = 0
                .Item("23A").Gravado = .Item("23A").Total - .Item("23A").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_23A_SEGURO_DE_VIDA : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same first-nonzero choice among Cap1 to Cap3 as concept 22, fully taxed into PGR1.
    ''' </summary>
    Public Function p_24_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("24").Cap1 <> 0 Then
                    .Item("24").Total = .Item("24").Cap1
                Else
                    If .Item("24").Cap2 <> 0 Then
                        .Item("24").Total = .Item("24").Cap2
                    Else
                        If .Item("24").Cap3 <> 0 Then
                            .Item("24").Total = .Item("24").Cap3
                        End If
                    End If
                End If

                .Item("PGR1").Total += .Item("24").Total
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_24_FONDO_FIJO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Acts only when the concept is captured. Cap1 is a number of days paid at SueldoDiario (3
    ''' days at 500 = 1500); otherwise Cap2 is the amount. When the concept is not captured, nothing
    ''' is written and PGR1 is not touched.
    ''' </summary>
    Public Function p_25_VACACIONES_NO_DISPONIBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("25").Capturado = True Then
                    If .Item("25").Cap1 <> 0 Then
                        .Item("25").Total = .Item("25").Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        If .Item("25").Cap2 <> 0 Then
                            .Item("25").Total = .Item("25").Cap2
                        End If
                    End If

                    .Item("PGR1").Total += .Item("25").Total
                    .Item("25").Exento = 0
                    .Item("25").Gravado = .Item("25").Total - .Item("25").Exento

                End If

            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_25_VACACIONES_NO_DISPONIBLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fully exempt, and nothing is added to PGR1; a concept that is not captured keeps its prior
    ''' Total.
    ''' </summary>
    Public Function p_26_RembolsoResponsabilidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("26").Capturado = True Then
                    .Item("26").Total = .Item("26").Cap1
                End If

                .Item("26").Exento = .Item("26").Total
                .Item("26").Gravado = 0
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_26_RembolsoResponsabilidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Total is reset to 0 first, so a concept that is not captured yields 0. The amount is fully
    ''' exempt and kept out of PGR1.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                .Item("27").Total = 0
                If .Item("27").Capturado Then
                    .Item("27").Total = .Item("27").Cap1
                End If

                .Item("27").Exento = .Item("27").Total
                .Item("27").Gravado = 0
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same first-nonzero choice among Cap1 to Cap3, fully taxed into PGR1.
    ''' </summary>
    Public Function p_28_INTERESES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("28").Cap1 <> 0 Then
                    .Item("28").Total = .Item("28").Cap1
                Else
                    If .Item("28").Cap2 <> 0 Then
                        .Item("28").Total = .Item("28").Cap2
                    Else
                        If .Item("28").Cap3 <> 0 Then
                            .Item("28").Total = .Item("28").Cap3
                        End If
                    End If
                End If

                .Item("PGR1").Total += .Item("28").Total
                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_28_INTERESES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same first-nonzero choice among Cap1 to Cap3, fully taxed into PGR1.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                Else
                    If .Item("29").Cap2 <> 0 Then
                        .Item("29").Total = .Item("29").Cap2
                    Else
                        If .Item("29").Cap3 <> 0 Then
                            .Item("29").Total = .Item("29").Cap3
                        End If
                    End If
                End If

                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' When captured, Total is Cap1; otherwise Total keeps its prior value. The whole amount is
    ''' taxed into PGR1.
    ''' </summary>
    Public Function p_29A_DIF_DE_SALARIO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("29A").Capturado Then
                    .Item("29A").Total = .Item("29A").Cap1
                End If

                .Item("PGR1").Total += .Item("29A").Total
                .Item("29A").Exento = 0
                .Item("29A").Gravado = .Item("29A").Total - .Item("29A").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_29A_DIF_DE_SALARIO : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Overridable, so a derived class can replace it. When captured, Cap2 is a total amount and
    ''' takes priority; otherwise Cap1 days are multiplied by SueldoDiario. When not captured, Cap1
    ''' holds the default days. mANUALES is used without a Nothing check, so a null argument throws
    ''' and ends in the message box.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            'Por default el calculo del aguinaldo se hace con la cantidad en dias, esto se 
            'debe de cuidar en las capturas.

            If mCONCEPTOS.Item("30").Capturado Then
                If mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2    'Cap2 = Total Aguinaldos
                Else
                    If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                        mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario     'Cap1 = No. de dias
                    ElseIf mCONCEPTOS.Item("30").Cap1 = 0 Then
                        mCONCEPTOS.Item("30").Total = 0
                    Else
                        mCONCEPTOS.Item("30").Total = 0
                    End If
                End If
            Else
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario     'Cap1 = No. de dias default
            End If

            Dim xLimiteExencion As Double
            With mCONCEPTOS
                xLimiteExencion = IIf(.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            End With

            ' The 30-day limit less EX30's annual accumulation, floored at 0. For example, a UMA
            ' of 100 gives 3000; with 1000 already used, 2000 remains. An aguinaldo of 15 * 500 =
            ' 7500 then gives EX30 2000 and PGR2 +5500.
            If CStr(xLimiteExencion) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                xLimiteExencion = 0
            Else
                xLimiteExencion -= mANUALES.Item("EX30").AcumuladoAnual
            End If

            xLimiteExencion = IIf(xLimiteExencion <= 0, 0, xLimiteExencion)

            If mCONCEPTOS.Item("30").Total > xLimiteExencion Then
                mCONCEPTOS.Item("EX30").Total = xLimiteExencion
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = xLimiteExencion
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                ' In this branch, the amount added to PGR2 is always 0, since the whole Total is
                ' exempt.
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' When captured, Total is the first nonzero value among Cap1 to Cap3, or 0 if all are 0; when
    ''' not captured, Total keeps its prior value. The limit is 15 days, with no annual reduction,
    ''' and the excess goes to PGR3.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'PTU PAGO
        Try
            With mCONCEPTOS
                If .Item("31").Capturado Then
                    If .Item("31").Cap1 <> 0 Then
                        .Item("31").Total = .Item("31").Cap1
                    Else
                        If .Item("31").Cap2 <> 0 Then
                            .Item("31").Total = .Item("31").Cap2
                        Else
                            If .Item("31").Cap3 <> 0 Then
                                .Item("31").Total = .Item("31").Cap3
                            Else
                                .Item("31").Total = 0
                            End If
                        End If
                    End If
                End If

                Dim xLimiteExencion As Double
                With mCONCEPTOS
                    xLimiteExencion = IIf(.Item("31").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                End With

                If .Item("31").Total > xLimiteExencion Then
                    .Item("EX31").Total = xLimiteExencion
                    .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = xLimiteExencion
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' When captured, Cap3 is a total amount that overrides; otherwise Total is Cap1 times Cap2.
    ''' The whole amount is taxed into PGR2.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("31A").Capturado Then
                    If .Item("31A").Cap3 <> 0 Then
                        .Item("31A").Total = .Item("31A").Cap3
                    Else
                        .Item("31A").Total = .Item("31A").Cap1 * .Item("31A").Cap2
                    End If
                End If

                .Item("PGR2").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Writes the same concept 31A as the PTU compensation, but from Cap1 alone and into PGR1.
    ''' Which of the two methods runs decides where the amount is counted, and running both adds it
    ''' twice.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("31A").Capturado Then
                    .Item("31A").Total = .Item("31A").Cap1
                End If

                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL : " & ex.Message)
        End Try

    End Function

End Class
