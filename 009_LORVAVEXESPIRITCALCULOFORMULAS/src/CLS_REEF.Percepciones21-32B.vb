' Computes payroll earning concepts 21 through 32B for one worker and one period by reading and
' writing entries of a concept collection keyed by code. Each method takes the entry's captured
' inputs (Capturado, Cap1, Cap2, Cap3), fills Total, splits it into Exento and Gravado, and adds
' its share into shared accumulator entries such as PGR1, PGR2, PGR3, EXEN and EX44. Exempt caps
' are a number of days of either the daily UMA or the minimum wage from gPARAMS02, chosen by the
' concept's Exento_UMA flag, and sometimes reduced by what the annual collection has already
' accumulated. Because the accumulators are increased with +=, each method should run once per
' worker and period, and any concept one method reads from another, such as DVIG and DVAC, must
' already be computed. Exceptions are shown in a message box and swallowed, so assignments made
' before the failing step stay in the collection.
Imports System.Data.SqlClient
Imports MinetraCore.UI.AG_Grid
Imports Espirit.Consotline.Collections
Imports Espirit.library
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_REEF
    Implements I_FORMULARIO
    ''' <summary>
    ''' Pays the vacation premium automatically when the worker's hiring anniversary falls inside
    ''' the current window. Days of vacation and premium percentage come from the integration table
    ''' by worker type and seniority, and the result is split against a 15-day exempt cap.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim nDiasVac As Integer = 0
        Dim nPorcPrima As Integer = 0
        Dim nANtig As Double
        Dim datFechaIngreso As Date
        Dim ano As String
        Dim nException As Double
        Dim dtMesInicio As Date
        Dim dtMesFin As Date
        Dim bActualiza As Boolean = False
        Dim nExento As Double

        Try

            Dim k_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim k_TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim k_PERIODO As CLS_PERIODO = mPERIODO
            Dim k_CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            ' Exempt cap of 15 days: for example, a daily UMA of 100 with Exento_UMA set gives
            ' 1500.
            nException = IIf(k_CONCEPTOS.Item("21").Exento_UMA, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.UMA_Diario * 15, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf * 15)

            ' A hire date equal to the default date (midnight, no day set) is treated as missing,
            ' and the registration date is used instead.
            datFechaIngreso = IIf(k_TRABAJADOR.FechaIngreso = #12:00:00 AM#, k_TRABAJADOR.FechaAlta, k_TRABAJADOR.FechaIngreso)
            ' A 29 February hire date is moved to 28 February in non-leap fiscal years, so the
            ' anniversary string built below is a real date.
            If k_PERIODO.IsBisiesto = False And datFechaIngreso.Day.ToString = "29" And datFechaIngreso.Month.ToString = "2" Then
                datFechaIngreso = datFechaIngreso.AddDays(-1)
            End If

            ' The anniversary in the fiscal year is built as day/month/year text and parsed with
            ' CDate below, so it is read in the current culture's date order.
            ano = datFechaIngreso.Day.ToString & "/" & datFechaIngreso.Month.ToString & "/" & k_PERIODO.Ejercicio.ToString.Trim

            ' "PA" uses the period's own dates as the window, and the premium may be paid in any
            ' period.
            If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                dtMesInicio = k_PERIODO.FechaInicial
                dtMesFin = k_PERIODO.FechaFinal
                bActualiza = True
            End If

            ' "IM" and "FM" use the whole accumulation month as the window, from day 1 to
            ' Dias_Mes. Payment is allowed only in the first period of that month for IM, or only
            ' in the last period for FM.
            If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                dtMesInicio = CDate("1" & "/" & k_PERIODO.MesAcumula & "/" & k_PERIODO.Ejercicio)
                dtMesFin = CDate(k_PERIODO.Dias_Mes & "/" & k_PERIODO.MesAcumula & "/" & k_PERIODO.Ejercicio)

                If k_PERIODO.IsMesInicio And LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                    bActualiza = True
                End If

                If k_PERIODO.IsMesFin And LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    bActualiza = True
                End If
            End If

            ' Pays only if the worker was hired before the window starts and the anniversary date
            ' lies within the window, both ends included.
            If bActualiza And datFechaIngreso < dtMesInicio And dtMesInicio <= CDate(ano) And dtMesFin >= CDate(ano) Then
                ' Seniority is the number of whole years from hire to two months before the period
                ' start, plus one. For example, a hire on 15/6/2015 and a period starting 1/6/2020
                ' give 1752 days, which is 4.8 years, truncated to 4, so the seniority is 5.
                nANtig = DateDiff(DateInterval.Day, datFechaIngreso, k_PERIODO.FechaInicial.AddMonths(-2)) / 365
                nANtig = CType(System.Decimal.Truncate(nANtig), Double)
                nANtig += 1

                ' Quotes in the worker type are doubled so that they do not break the DataTable
                ' filter. If no row matches, days and percentage stay 0 and the total becomes 0.
                Dim dtrOBJETO = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & nANtig & "'")
                If dtrOBJETO.Length > 0 Then
                    nDiasVac = CType(dtrOBJETO(0).Item("dias_vacaciones"), Integer)
                    nPorcPrima = CType(dtrOBJETO(0).Item("porcentaje_prima"), Integer)
                End If
                ' Total is days times daily salary times the percentage. For example, 12 days at
                ' 500 with 25 % gives 1500. Cap1 keeps the days for display.
                k_CONCEPTOS.Item("21").Total = nDiasVac * k_TRABAJADOR.SueldoDiario * (nPorcPrima / 100)
                k_CONCEPTOS.Item("21").Cap1 = nDiasVac

                ' With annual totals, the exempt amount left for the year is the cap minus the
                ' EX21 already accumulated, except in the year's first period, where the full cap
                ' applies. The result is floored at 0.
                If k_CONCEPTOSANUALES IsNot Nothing Then
                    With k_CONCEPTOSANUALES.Item("EX21")
                        If k_PERIODO.IsAnioInicio Then
                            nExento = nException
                        Else
                            nExento = nException - .AcumuladoAnual
                        End If
                        If nExento < 0 Then
                            nExento = 0
                        End If
                    End With
                    ' For example, a cap of 1500 with 600 already used leaves 900. A total of 1500
                    ' then gives 900 exempt and 600 taxed, while a total of 500 would be fully
                    ' exempt.
                    If nExento > k_CONCEPTOS.Item("21").Total Then
                        k_CONCEPTOS.Item("EX21").Total = k_CONCEPTOS.Item("21").Total
                        k_CONCEPTOS.Item("21").Exento = k_CONCEPTOS.Item("21").Total
                        k_CONCEPTOS.Item("21").Gravado = k_CONCEPTOS.Item("21").Total - k_CONCEPTOS.Item("21").Exento
                    Else
                        If nExento > 0 Then
                            k_CONCEPTOS.Item("EX21").Total = nExento
                            k_CONCEPTOS.Item("21").Exento = nExento
                            k_CONCEPTOS.Item("21").Gravado = k_CONCEPTOS.Item("21").Total - k_CONCEPTOS.Item("21").Exento
                        Else
                            k_CONCEPTOS.Item("EX21").Total = 0
                            k_CONCEPTOS.Item("21").Exento = 0
                            k_CONCEPTOS.Item("21").Gravado = k_CONCEPTOS.Item("21").Total - k_CONCEPTOS.Item("21").Exento
                        End If
                    End If
                Else
                    ' Without annual totals, the cap is applied to this payment alone, and the
                    ' taxed excess over the cap is added to PGR1. A zero or negative total falls
                    ' to the branch where the whole amount is exempt.
                    If k_CONCEPTOS.Item("21").Total > nException And k_CONCEPTOS.Item("21").Total > 0 Then
                        k_CONCEPTOS.Item("EX21").Total = nException
                        k_CONCEPTOS.Item("PGR1").Total += k_CONCEPTOS.Item("21").Total - nException
                        k_CONCEPTOS.Item("21").Exento = nException
                        k_CONCEPTOS.Item("21").Gravado = k_CONCEPTOS.Item("21").Total - k_CONCEPTOS.Item("21").Exento
                    Else
                        k_CONCEPTOS.Item("EX21").Total = k_CONCEPTOS.Item("21").Total
                        k_CONCEPTOS.Item("21").Exento = k_CONCEPTOS.Item("21").Total
                        k_CONCEPTOS.Item("21").Gravado = k_CONCEPTOS.Item("21").Total - k_CONCEPTOS.Item("21").Exento
                    End If
                End If
            End If
            ' Runs whether or not the anniversary branch ran, adding EX21's Total as it stands at
            ' this point to the overall exempt total.
            k_CONCEPTOS.Item("EXEN").Total += k_CONCEPTOS.Item("EX21").Total

        Catch ex As Exception
            ' The message names the method, because errors are only reported to the user and not
            ' rethrown.
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes a manually captured vacation premium, then applies the same 15-day exempt cap,
    ''' reduced by the annual EX21 accumulation when annual totals are given.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim nException As Double

        Try
            Dim k_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim k_TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim k_PERIODO As CLS_PERIODO = mPERIODO
            Dim k_CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim nExento As Double

            nException = IIf(k_CONCEPTOS.Item("21").Exento_UMA, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.UMA_Diario * 15, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf * 15)

            ' When the concept is not captured, Total keeps the value it already holds, and only
            ' the exempt split is recomputed.
            If k_CONCEPTOS.Item("21").Capturado Then
                ' Cap1 holds the days and Cap2 the percentage, as in the automatic version. For
                ' example, 10 days × 400 × 25/100 gives 1000.
                If k_CONCEPTOS.Item("21").Cap1 <> 0 AndAlso k_CONCEPTOS.Item("21").Cap2 <> 0 Then
                    k_CONCEPTOS.Item("21").Total = k_CONCEPTOS.Item("21").Cap1 * k_TRABAJADOR.SueldoDiario * (k_CONCEPTOS.Item("21").Cap2 / 100)
                ElseIf (Not k_CONCEPTOS.Item("21").Cap3 = 0 Or k_CONCEPTOS.Item("21").Cap3 = 0) Then
                    k_CONCEPTOS.Item("21").Total = k_CONCEPTOS.Item("21").Cap3
                End If
            End If

            ' The exempt amount left for the year is the cap minus the EX21 already accumulated,
            ' or the full cap in the year's first period, and it is never below 0.
            If k_CONCEPTOSANUALES IsNot Nothing Then
                With k_CONCEPTOSANUALES.Item("EX21")
                    If k_PERIODO.IsAnioInicio Then
                        nExento = nException
                    Else
                        nExento = nException - .AcumuladoAnual
                    End If
                    If nExento < 0 Then
                        nExento = 0
                    End If
                End With
                ' If what is left exceeds the total, everything is exempt. Otherwise the remaining
                ' exemption is used up and the excess is added to PGR1. For example, 900 left
                ' against 1500 gives 900 exempt and adds 600 to PGR1.
                If nExento > k_CONCEPTOS.Item("21").Total Then
                    k_CONCEPTOS.Item("EX21").Total = k_CONCEPTOS.Item("21").Total
                    k_CONCEPTOS.Item("21").Exento = k_CONCEPTOS.Item("21").Total
                    k_CONCEPTOS.Item("21").Gravado = k_CONCEPTOS.Item("21").Total - k_CONCEPTOS.Item("21").Exento
                Else
                    k_CONCEPTOS.Item("EX21").Total = nExento
                    k_CONCEPTOS.Item("PGR1").Total += k_CONCEPTOS.Item("21").Total - nExento
                    k_CONCEPTOS.Item("21").Exento = nExento
                    k_CONCEPTOS.Item("21").Gravado = k_CONCEPTOS.Item("21").Total - k_CONCEPTOS.Item("21").Exento
                End If
            Else
                ' Without annual totals, the cap applies to this payment alone, with the same
                ' split as in the automatic version.
                If k_CONCEPTOS.Item("21").Total > nException And k_CONCEPTOS.Item("21").Total > 0 Then
                    k_CONCEPTOS.Item("EX21").Total = nException
                    k_CONCEPTOS.Item("PGR1").Total += k_CONCEPTOS.Item("21").Total - nException
                    k_CONCEPTOS.Item("21").Exento = nException
                    k_CONCEPTOS.Item("21").Gravado = k_CONCEPTOS.Item("21").Total - k_CONCEPTOS.Item("21").Exento
                Else
                    k_CONCEPTOS.Item("EX21").Total = k_CONCEPTOS.Item("21").Total
                    k_CONCEPTOS.Item("21").Exento = k_CONCEPTOS.Item("21").Total
                    k_CONCEPTOS.Item("21").Gravado = k_CONCEPTOS.Item("21").Total - k_CONCEPTOS.Item("21").Exento
                End If
            End If

            ' Adds this concept's exempt part into the overall exempt total, EXEN.
            k_CONCEPTOS.Item("EXEN").Total += k_CONCEPTOS.Item("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes an additional captured vacation premium that is fully taxed and added to PGR1.
    ''' </summary>
    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim k_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim k_TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            ' Unlike concept 21, Cap3 is used only when it is nonzero. If no input applies, Total
            ' is left as it was.
            If k_CONCEPTOS.Item("21A").Capturado Then
                If k_CONCEPTOS.Item("21A").Cap1 <> 0 AndAlso k_CONCEPTOS.Item("21A").Cap2 <> 0 Then
                    k_CONCEPTOS.Item("21A").Total = k_CONCEPTOS.Item("21A").Cap1 * k_TRABAJADOR.SueldoDiario * (k_CONCEPTOS.Item("21A").Cap2 / 100)
                ElseIf k_CONCEPTOS.Item("21A").Cap3 <> 0 Then
                    k_CONCEPTOS.Item("21A").Total = k_CONCEPTOS.Item("21A").Cap3
                End If
            End If

            ' The whole amount counts as taxable, so Exento is forced to 0 and Gravado equals
            ' Total.
            k_CONCEPTOS.Item("PGR1").Total += k_CONCEPTOS.Item("21A").Total
            k_CONCEPTOS.Item("21A").Exento = 0
            k_CONCEPTOS.Item("21A").Gravado = k_CONCEPTOS.Item("21A").Total - k_CONCEPTOS.Item("21A").Exento

        Catch ex As Exception
            MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 as a fully taxed amount, whether or not the
    ''' concept is flagged as captured.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim k_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' If all three inputs are zero, Total keeps its previous value and that value is still
            ' added to PGR1.
            If k_CONCEPTOS.Item("22").Cap1 <> 0 Then
                k_CONCEPTOS.Item("22").Total = k_CONCEPTOS.Item("22").Cap1
            ElseIf k_CONCEPTOS.Item("22").Cap2 <> 0 Then
                k_CONCEPTOS.Item("22").Total = k_CONCEPTOS.Item("22").Cap2
            ElseIf k_CONCEPTOS.Item("22").Cap3 <> 0 Then
                k_CONCEPTOS.Item("22").Total = k_CONCEPTOS.Item("22").Cap3
            End If

            k_CONCEPTOS.Item("PGR1").Total += k_CONCEPTOS.Item("22").Total
            k_CONCEPTOS.Item("22").Exento = 0
            k_CONCEPTOS.Item("22").Gravado = k_CONCEPTOS.Item("22").Total - k_CONCEPTOS.Item("22").Exento
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes a compensation either as a fixed amount or as a monthly amount prorated by paid
    ''' days. It is fully taxed and added to PGR1.
    ''' </summary>
    Public Function p_23_COMPENSACION_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim k_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If k_CONCEPTOS.Item("23").Cap1 <> 0 Then
                k_CONCEPTOS.Item("23").Total = k_CONCEPTOS.Item("23").Cap1
            ElseIf k_CONCEPTOS.Item("23").Cap2 <> 0 Then
                ' Cap2 is a 30-day amount scaled by worked plus vacation days, so DVIG and DVAC
                ' must already be filled. For example, 3000/30 × (14 + 1) gives 1500.
                k_CONCEPTOS.Item("23").Total = (k_CONCEPTOS.Item("23").Cap2 / 30) * (k_CONCEPTOS.Item("DVIG").Total + k_CONCEPTOS.Item("DVAC").Total)
            End If

            k_CONCEPTOS.Item("PGR1").Total += k_CONCEPTOS.Item("23").Total
            k_CONCEPTOS.Item("23").Exento = 0
            k_CONCEPTOS.Item("23").Gravado = k_CONCEPTOS.Item("23").Total - k_CONCEPTOS.Item("23").Exento
        Catch ex As Exception
            MessageBox.Show("p_23_COMPENSACION_F_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes Cap1 as the amount only when the concept is captured. It is fully taxed, and no
    ''' accumulator such as PGR1 is changed here.
    ''' </summary>
    Public Function p_24_COMPENSACION_ANUAL(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim k_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If k_CONCEPTOS.Item("24").Capturado Then
                k_CONCEPTOS.Item("24").Total = k_CONCEPTOS.Item("24").Cap1
            End If

            k_CONCEPTOS.Item("24").Exento = 0
            k_CONCEPTOS.Item("24").Gravado = k_CONCEPTOS.Item("24").Total - k_CONCEPTOS.Item("24").Exento
        Catch ex As Exception
            MessageBox.Show("p_24_COMPENSACION_ANUAL : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 as a fully taxed amount added to PGR1.
    ''' All-zero inputs leave Total unchanged.
    ''' </summary>
    Public Function p_24A_LIDER_DE_CALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim k_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If k_CONCEPTOS.Item("24A").Cap1 <> 0 Then
                k_CONCEPTOS.Item("24A").Total = k_CONCEPTOS.Item("24A").Cap1
            ElseIf k_CONCEPTOS.Item("24A").Cap2 <> 0 Then
                k_CONCEPTOS.Item("24A").Total = k_CONCEPTOS.Item("24A").Cap2
            ElseIf k_CONCEPTOS.Item("24A").Cap3 <> 0 Then
                k_CONCEPTOS.Item("24A").Total = k_CONCEPTOS.Item("24A").Cap3
            End If

            k_CONCEPTOS.Item("PGR1").Total += k_CONCEPTOS.Item("24A").Total
            k_CONCEPTOS.Item("24A").Exento = 0
            k_CONCEPTOS.Item("24A").Gravado = k_CONCEPTOS.Item("24A").Total - k_CONCEPTOS.Item("24A").Exento
        Catch ex As Exception
            MessageBox.Show("p_24A_LIDER_DE_CALIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 as a fully taxed amount added to PGR1.
    ''' All-zero inputs leave Total unchanged.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim k_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If k_CONCEPTOS.Item("27").Cap1 <> 0 Then
                k_CONCEPTOS.Item("27").Total = k_CONCEPTOS.Item("27").Cap1
            ElseIf k_CONCEPTOS.Item("27").Cap2 <> 0 Then
                k_CONCEPTOS.Item("27").Total = k_CONCEPTOS.Item("27").Cap2
            ElseIf k_CONCEPTOS.Item("27").Cap3 <> 0 Then
                k_CONCEPTOS.Item("27").Total = k_CONCEPTOS.Item("27").Cap3
            End If

            k_CONCEPTOS.Item("PGR1").Total += k_CONCEPTOS.Item("27").Total
            k_CONCEPTOS.Item("27").Exento = 0
            k_CONCEPTOS.Item("27").Gravado = k_CONCEPTOS.Item("27").Total - k_CONCEPTOS.Item("27").Exento
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Records savings-fund interest as a fully exempt amount and adds it to EX44. The annual,
    ''' balance and overtime collections are accepted but not read here.
    ''' </summary>
    Public Function p_28_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lcConcepto = mCONCEPTOS.Item("28")
            With lcConcepto
                ' A captured concept takes the first nonzero input, or 0 when all are zero.
                ' Otherwise the existing Total is kept.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
                ' The whole amount is exempt, so Gravado is always 0 here.
                .Exento = .Total
                .Gravado = .Total - .Exento
            End With
            mCONCEPTOS("EX44").Total += lcConcepto.Exento
        Catch ex As Exception
            MessageBox.Show("p_28_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 as a fully taxed amount added to PGR1.
    ''' All-zero inputs leave Total unchanged.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim k_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If k_CONCEPTOS.Item("29").Cap1 <> 0 Then
                k_CONCEPTOS.Item("29").Total = k_CONCEPTOS.Item("29").Cap1
            ElseIf k_CONCEPTOS.Item("29").Cap2 <> 0 Then
                k_CONCEPTOS.Item("29").Total = k_CONCEPTOS.Item("29").Cap2
            ElseIf k_CONCEPTOS.Item("29").Cap3 <> 0 Then
                k_CONCEPTOS.Item("29").Total = k_CONCEPTOS.Item("29").Cap3
            End If

            k_CONCEPTOS.Item("PGR1").Total += k_CONCEPTOS.Item("29").Total
            k_CONCEPTOS.Item("29").Exento = 0
            k_CONCEPTOS.Item("29").Gravado = k_CONCEPTOS.Item("29").Total - k_CONCEPTOS.Item("29").Exento
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the Christmas bonus and splits it against a 30-day exempt cap, reduced by the
    ''' year's accumulated EX30, with the taxed excess added to PGR2. Derived classes may override
    ''' it.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim nException As Double

            ' A captured concept uses Cap1 as days of daily salary, else Cap2 as an amount, else
            ' 0. An uncaptured one always uses Cap1 days.
            If mCONCEPTOS.Item("30").Capturado Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            ' Cap of 30 days: for example, a daily UMA of 100 gives 3000.
            nException = IIf(mCONCEPTOS.Item("30").Exento_UMA, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.UMA_Diario * 30, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf * 30)

            ' The cap and the annual accumulation are compared as text, so only an identical
            ' rendering of the two Doubles zeroes the cap here. Any other case subtracts, and the
            ' step below floors the result at 0. The annual collection is read without a Nothing
            ' check, so it must be supplied.
            If CStr(nException) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                nException = 0
            Else
                nException -= mANUALES.Item("EX30").AcumuladoAnual
            End If

            nException = IIf(nException <= 0, 0, nException)

            ' For example, 3000 − 1000 already used leaves 2000. A bonus of 5000 gives 2000 exempt
            ' and adds 3000 to PGR2, while a bonus at or below the cap adds 0.
            If mCONCEPTOS.Item("30").Total > nException Then
                mCONCEPTOS.Item("EX30").Total = nException
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = nException
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes a profit-sharing payment and splits it against a 15-day exempt cap applied to this
    ''' payment alone, with the taxed excess added to PGR3.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim k_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' A captured concept takes the first nonzero input, or 0 when all are zero. Otherwise
            ' the existing Total is kept.
            If k_CONCEPTOS.Item("31").Capturado Then
                If k_CONCEPTOS.Item("31").Cap1 <> 0 Then
                    k_CONCEPTOS.Item("31").Total = k_CONCEPTOS.Item("31").Cap1
                ElseIf k_CONCEPTOS.Item("31").Cap2 <> 0 Then
                    k_CONCEPTOS.Item("31").Total = k_CONCEPTOS.Item("31").Cap2
                ElseIf k_CONCEPTOS.Item("31").Cap3 <> 0 Then
                    k_CONCEPTOS.Item("31").Total = k_CONCEPTOS.Item("31").Cap3
                Else
                    k_CONCEPTOS.Item("31").Total = 0
                End If
            End If
            ' No annual accumulation is subtracted here. For example, a cap of 1500 against a
            ' payment of 4000 gives 1500 exempt and adds 2500 to PGR3.
            Dim nException As Double = IIf(k_CONCEPTOS.Item("31").Exento_UMA, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.UMA_Diario * 15, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf * 15)
            If k_CONCEPTOS.Item("31").Total > nException Then
                k_CONCEPTOS.Item("EX31").Total = nException
                k_CONCEPTOS.Item("PGR3").Total += k_CONCEPTOS.Item("31").Total - k_CONCEPTOS.Item("EX31").Total
                k_CONCEPTOS.Item("31").Exento = nException
                k_CONCEPTOS.Item("31").Gravado = k_CONCEPTOS.Item("31").Total - k_CONCEPTOS.Item("31").Exento
            Else
                k_CONCEPTOS.Item("EX31").Total = k_CONCEPTOS.Item("31").Total
                k_CONCEPTOS.Item("PGR3").Total += k_CONCEPTOS.Item("31").Total - k_CONCEPTOS.Item("EX31").Total
                k_CONCEPTOS.Item("31").Exento = k_CONCEPTOS.Item("31").Total
                k_CONCEPTOS.Item("31").Gravado = k_CONCEPTOS.Item("31").Total - k_CONCEPTOS.Item("31").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 as a fully taxed amount added to PGR1.
    ''' All-zero inputs leave Total unchanged.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim k_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If k_CONCEPTOS.Item("31A").Cap1 <> 0 Then
                k_CONCEPTOS.Item("31A").Total = k_CONCEPTOS.Item("31A").Cap1
            ElseIf k_CONCEPTOS.Item("31A").Cap2 <> 0 Then
                k_CONCEPTOS.Item("31A").Total = k_CONCEPTOS.Item("31A").Cap2
            ElseIf k_CONCEPTOS.Item("31A").Cap3 <> 0 Then
                k_CONCEPTOS.Item("31A").Total = k_CONCEPTOS.Item("31A").Cap3
            End If

            k_CONCEPTOS.Item("PGR1").Total += k_CONCEPTOS.Item("31A").Total
            k_CONCEPTOS.Item("31A").Exento = 0
            k_CONCEPTOS.Item("31A").Gravado = k_CONCEPTOS.Item("31A").Total - k_CONCEPTOS.Item("31A").Exento
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 as a fully taxed amount added to PGR1.
    ''' All-zero inputs leave Total unchanged.
    ''' </summary>
    Public Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim k_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If k_CONCEPTOS.Item("31B").Cap1 <> 0 Then
                k_CONCEPTOS.Item("31B").Total = k_CONCEPTOS.Item("31B").Cap1
            ElseIf k_CONCEPTOS.Item("31B").Cap2 <> 0 Then
                k_CONCEPTOS.Item("31B").Total = k_CONCEPTOS.Item("31B").Cap2
            ElseIf k_CONCEPTOS.Item("31B").Cap3 <> 0 Then
                k_CONCEPTOS.Item("31B").Total = k_CONCEPTOS.Item("31B").Cap3
            End If

            k_CONCEPTOS.Item("PGR1").Total += k_CONCEPTOS.Item("31B").Total
            k_CONCEPTOS.Item("31B").Exento = 0
            k_CONCEPTOS.Item("31B").Gravado = k_CONCEPTOS.Item("31B").Total - k_CONCEPTOS.Item("31B").Exento
        Catch ex As Exception
            MessageBox.Show("p_31B_GARANTIA_PTU_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the amount from Cap1 only when the concept is captured.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim k_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Exento, Gravado and the accumulators are not touched, so they keep whatever values
            ' the entry already had.
            If k_CONCEPTOS.Item("32B").Capturado Then
                k_CONCEPTOS.Item("32B").Total = k_CONCEPTOS.Item("32B").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try

    End Function

End Class
