' Calculates, for one worker and one period, the amounts of earning concepts 21 through 29A held
' in a concepts collection keyed by code, writing each concept's Total and its Exento/Gravado
' split. Concept 21 either uses its own captured values or hands off by
' gPARAMS02.TipoPrimaVacacional to a proportional, anniversary or captured variant. These variants
' share one exemption rule: a cap of 15 times a daily value, reduced by the EX21 annual
' accumulation outside the first period of the year. The other concepts are fully taxable. Several
' methods add into the shared PGR1, EXEN and EX21 entries of the same collection, so each method
' is expected to run once per calculation, and concept 20 must be totalled before concept 21 reads
' it. Any exception is shown in a MessageBox and leaves the collection as far as it was updated.
Imports System.Windows.Forms
Imports ESPIRIT = LORVAVEX.ESPIRIT.CALCULO
Imports PROCNASA = LORVAVEX.GUI.COMPONENTES
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.CALCULO.ESTRUCTURAS
Imports LORVAVEX.ESPIRIT.CALCULO.COLLECTIONS
Imports LORVAVEX.ESPIRIT.CALCULO.CONSTANTES
Imports LORVAVEX.ESPIRIT.CALCULO.MODULOS

Partial Public Class CLS_IXBEFEN
    Implements I_FORMULARIO

    ''' <summary>
    ''' When concept 21 was captured, its total comes from the first non-zero field. Cap1 is read as
    ''' a number of days: 6 days × SueldoDiario 300 × f_pvaca 25% = 450. Cap2 is a percentage of
    ''' concept 20's Total. Cap3 is a fixed amount. This captured path writes EX21, Exento and
    ''' Gravado but adds nothing to PGR1 or EXEN, unlike the three variants. When 21 was not
    ''' captured, a TipoPrimaVacacional other than "P", "A" or "C" leaves every concept unchanged.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) 'Prima vacacional
        Try

            With mCONCEPTOS
                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    ElseIf .Item("21").Cap2 <> 0 Then
                        ' Reads concept 20's Total as already computed, so this result depends on
                        ' concept 20 having been calculated earlier in the same run.
                        .Item("21").Total = .Item("20").Total * (.Item("21").Cap2 / 100)
                    Else
                        .Item("21").Total = .Item("21").Cap3
                    End If
                    ' EX21 is cleared first so a zero or negative total never leaves an exempt
                    ' amount from an earlier calculation.
                    .Item("EX21").Total = 0
                    If .Item("21").Total > 0 Then
                        ' The cap is 15 days of either UMA_Diario or SalarioMinimoDf, chosen per
                        ' concept by Exento_UMA. With a daily value of 100 the cap is 1500.
                        Dim dbSDM_EXENTO As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                        Dim dbSE_ACUMULADO As Double = 0
                        Dim mCONCEPTOAUXANUAL As CLS_CONCEPTO

                        If mCONCEPTOSANUALES IsNot Nothing Then
                            mCONCEPTOAUXANUAL = mCONCEPTOSANUALES.Item("EX21")
                            ' In the first period of the year the whole cap is available, whatever
                            ' the annual accumulation holds.
                            If mPERIODO.IsAnioInicio Then
                                dbSE_ACUMULADO = dbSDM_EXENTO
                            Else
                                ' The cap and the accumulated exempt amount are compared by their
                                ' string forms. Equal means the cap is used up. Otherwise the
                                ' remainder is the difference: a cap of 1500 with 1000 accumulated
                                ' leaves 500.
                                If dbSDM_EXENTO.ToString = mCONCEPTOAUXANUAL.AcumuladoAnual.ToString Then
                                    dbSE_ACUMULADO = 0
                                Else
                                    dbSE_ACUMULADO = dbSDM_EXENTO - mCONCEPTOAUXANUAL.AcumuladoAnual
                                End If
                            End If
                            ' An accumulation above the cap gives a negative difference, which is
                            ' clamped to zero so the whole total falls to Gravado.
                            If dbSE_ACUMULADO < 0 Then dbSE_ACUMULADO = 0

                            ' The remainder covers the whole positive total. With a total of 400
                            ' and 500 remaining, Exento is 400 and Gravado is 0.
                            If dbSE_ACUMULADO > .Item("21").Total And .Item("21").Total > 0 Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            ElseIf dbSE_ACUMULADO > .Item("21").Total And .Item("21").Total < 0 Then
                                .Item("EX21").Total = 0
                                .Item("21").Exento = 0
                                .Item("21").Gravado = .Item("21").Total
                            ElseIf dbSE_ACUMULADO > 0 Then
                                .Item("EX21").Total = dbSE_ACUMULADO
                                .Item("21").Exento = dbSE_ACUMULADO
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = 0
                                .Item("21").Exento = 0
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        Else
                            ' With no annual collection, the full cap applies to this period
                            ' alone. A total of 2000 against a cap of 1500 gives 1500 exempt and
                            ' 500 taxable.
                            If .Item("21").Total > dbSDM_EXENTO And .Item("21").Total > 0 Then
                                .Item("EX21").Total = dbSDM_EXENTO
                                .Item("21").Exento = dbSDM_EXENTO
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If
                    Else
                        ' A total of zero or less gets no exemption, and Gravado carries the total
                        ' as is.
                        .Item("EX21").Total = 0
                        .Item("21").Exento = 0
                        .Item("21").Gravado = .Item("21").Total
                    End If
                Else
                    ' The codes are compared as exact strings. Each variant adds EX21 to EXEN
                    ' itself, so this method must not add it again.
                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                        p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the vacation days from concept 20's Cap1 plus 20A's Cap1, adds 20A's Cap2 as an
    ''' amount, and applies the worker's f_pvaca percentage. With 10 + 2 days, SueldoDiario 200,
    ''' 20A.Cap2 100 and f_pvaca 25, the total is (12 × 200 + 100) × 0.25 = 625. The days and the
    ''' percentage are written back into 21's Cap1 and Cap2, so the concept shows the figures that
    ''' produced its total.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                   , ByVal mPERIODO As CLS_PERIODO _
                                                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                   , ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) 'Prima vacacional
        Try

            With mCONCEPTOS
                Dim mCONCEPTOAUXANUAL As CLS_CONCEPTO
                Dim dbSDM_EXENTO As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                Dim pva_sindexcento As Double = 0
                Dim sdexcento As Double
                ' Both concept 20 and concept 20A must exist in the collection, because every Item
                ' lookup here reads them directly.
                pva_sindexcento = .Item("20").Cap1 + .Item("20A").Cap1

                .Item("21").Total = ((pva_sindexcento * mTRABAJADOR.SueldoDiario) + .Item("20A").Cap2) * (mTRABAJADOR.f_pvaca / 100)
                .Item("21").Cap1 = pva_sindexcento
                .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                If mCONCEPTOSANUALES IsNot Nothing Then
                    mCONCEPTOAUXANUAL = mCONCEPTOSANUALES.Item("EX21")
                    If mPERIODO.IsAnioInicio Then
                        sdexcento = dbSDM_EXENTO
                    Else
                        If dbSDM_EXENTO.ToString = mCONCEPTOAUXANUAL.AcumuladoAnual.ToString Then
                            sdexcento = 0
                        Else
                            sdexcento = dbSDM_EXENTO - mCONCEPTOAUXANUAL.AcumuladoAnual
                        End If
                    End If
                    If sdexcento < 0 Then sdexcento = 0


                    ' Here a remainder above the total makes the whole total exempt, including a
                    ' total of zero. That is why the zero-total case needs no branch of its own
                    ' before this one.
                    If sdexcento > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    ElseIf sdexcento > 0 Then
                        .Item("EX21").Total = sdexcento
                        .Item("PGR1").Total += (.Item("21").Total - sdexcento)
                        .Item("21").Exento = sdexcento
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    ' With no remainder left, a positive total is entirely taxable.
                    ElseIf .Item("21").Total > 0 Then
                        .Item("EX21").Total = 0
                        .Item("21").Exento = 0
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                    Else
                        ' A total of zero or less clears all three split fields instead of
                        ' carrying a negative Gravado.
                        .Item("EX21").Total = 0
                        .Item("21").Exento = 0
                        .Item("21").Gravado = 0
                    End If
                Else
                    If .Item("21").Total > dbSDM_EXENTO Then
                        .Item("EX21").Total = dbSDM_EXENTO
                        .Item("PGR1").Total += (.Item("21").Total - dbSDM_EXENTO)
                        .Item("21").Exento = dbSDM_EXENTO
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If
                ' EXEN is accumulated with +=, so a second call in the same calculation would
                ' count EX21 twice.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the prima only in the period that contains the worker's anniversary. Days and
    ''' percentage come from the dbTIPOSINTEGRACION row matching the worker type and seniority in
    ''' years. The exemption is then split with the same annual-cap rule as the other variants.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                    , ByVal mPERIODO As CLS_PERIODO _
                                                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                    , ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) 'Prima vacacional

        Dim mCONCEPTOAUXANUAL As CLS_CONCEPTO
        Dim mRowsTIPOSINTEGRACION() As DataRow
        Dim mFECHAALTA As Date
        Dim mANTIGUEDAD As Double
        Dim mDIASVACACIONALES As Integer = 0
        Dim mPORCENTAJEPRIMAVACACIONAL As Integer = 0
        Dim dbSDM_EXENTO As Double
        Dim sdexcento As Double

        Dim fechaaniv As String
        Dim finicial As Date
        Dim ffinal As Date
        Dim existe_acumulado_prima As Boolean = False

        Try
            With mCONCEPTOS
                dbSDM_EXENTO = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                ' FechaIngreso is used when it is set. Otherwise the hire date falls back to
                ' FechaAlta.
                mFECHAALTA = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                ' In a non-leap period, a 29 February hire date is moved to 28 February so that
                ' the anniversary string built next is a real date.
                If Not mPERIODO.IsBisiesto And mFECHAALTA.Day.ToString = "29" And mFECHAALTA.Month.ToString = "2" Then
                    mFECHAALTA = mFECHAALTA.AddDays(-1)
                End If
                ' The anniversary is built as day/month/year text in the period's Ejercicio. CDate
                ' below parses it under the current culture, so that culture must read the day
                ' first.
                fechaaniv = mFECHAALTA.Day.ToString + "/" + mFECHAALTA.Month.ToString + "/" + mPERIODO.Ejercicio.ToString.Trim

                ' Under "PA", the window is the period itself and every period qualifies.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                    finicial = mPERIODO.FechaInicial
                    ffinal = mPERIODO.FechaFinal
                    existe_acumulado_prima = True
                End If
                ' Under "IM" or "FM", the window is the whole calendar month MesAcumula, ending on
                ' day Dias_Mes. Only the month's first period qualifies for "IM", and only its
                ' last for "FM". Any other frequency code leaves existe_acumulado_prima False, so
                ' no prima is calculated.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    finicial = CDate("1/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
                    ffinal = CDate(mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
                    If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                        existe_acumulado_prima = True
                    End If
                    If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        existe_acumulado_prima = True
                    End If
                End If
                ' The worker must have been hired before the window starts, and the anniversary
                ' must fall inside the window, both ends included.
                If existe_acumulado_prima = True And mFECHAALTA < finicial And finicial <= CDate(fechaaniv) And ffinal >= CDate(fechaaniv) Then
                    ' Seniority counts whole 365-day years from hire to two months before the
                    ' period start, plus one. A hire on 15/3/2018 with a period starting 1/3/2024
                    ' gives 2118 days to 1/1/2024. That is 5.80 years, truncated to 5 and raised
                    ' to 6.
                    mANTIGUEDAD = DateDiff(DateInterval.Day, mFECHAALTA, mPERIODO.FechaInicial.AddMonths(-2), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) / 365
                    mANTIGUEDAD = Decimal.Truncate(mANTIGUEDAD)
                    mANTIGUEDAD += 1
                    ' Single quotes in the worker type are doubled so the DataTable filter stays a
                    ' valid string literal. Seniority is matched as text against the antiguedad
                    ' column.
                    mRowsTIPOSINTEGRACION = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" + mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") + "' AND antiguedad = '" + CStr(mANTIGUEDAD) + "'")
                    ' When no row matches, days and percentage stay at 0 and the prima total
                    ' becomes 0.
                    If mRowsTIPOSINTEGRACION.Length > 0 Then
                        mDIASVACACIONALES = mRowsTIPOSINTEGRACION(0).Item("dias_vacaciones")
                        mPORCENTAJEPRIMAVACACIONAL = mRowsTIPOSINTEGRACION(0).Item("porcentaje_prima")
                    End If

                    ' With 14 days, SueldoDiario 300 and a 25% prima, the total is 14 × 300 × 0.25
                    ' = 1050.
                    .Item("21").Total = (mDIASVACACIONALES * mTRABAJADOR.SueldoDiario) * (mPORCENTAJEPRIMAVACACIONAL / 100)
                    .Item("21").Cap1 = mDIASVACACIONALES

                    If mCONCEPTOSANUALES IsNot Nothing Then
                        mCONCEPTOAUXANUAL = mCONCEPTOSANUALES.Item("EX21")
                        If mPERIODO.IsAnioInicio Then
                            sdexcento = dbSDM_EXENTO
                        Else
                            ' Same string comparison as the other variants, except both sides are
                            ' trimmed.
                            If dbSDM_EXENTO.ToString.Trim = mCONCEPTOAUXANUAL.AcumuladoAnual.ToString.Trim Then
                                sdexcento = 0
                            Else
                                sdexcento = dbSDM_EXENTO - mCONCEPTOAUXANUAL.AcumuladoAnual
                            End If
                        End If
                        If sdexcento < 0 Then sdexcento = 0

                        If sdexcento > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf sdexcento > 0 Then
                            .Item("EX21").Total = sdexcento
                            .Item("21").Exento = sdexcento
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf sdexcento = 0 Then
                            .Item("EX21").Total = 0
                            .Item("21").Exento = 0
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                        End If
                    Else
                        If .Item("21").Total > dbSDM_EXENTO Then
                            .Item("EX21").Total = dbSDM_EXENTO
                            .Item("PGR1").Total += (.Item("21").Total - dbSDM_EXENTO)
                            .Item("21").Exento = dbSDM_EXENTO
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                End If
                ' This runs even when no anniversary calculation took place. In that case it adds
                ' whatever EX21's Total already holds.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses concept 21's Total exactly as it already stands in the collection and only splits it
    ''' into exempt and taxable parts. Unlike the other variants, the remainder is a plain
    ''' subtraction with no string-equality check before the clamp at zero.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) 'Prima vacacional
        Try

            With mCONCEPTOS
                Dim mCONCEPTOAUXANUAL As CLS_CONCEPTO
                Dim dbSDM_EXENTO As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                Dim sdexcento As Double
                If mCONCEPTOSANUALES IsNot Nothing Then
                    mCONCEPTOAUXANUAL = mCONCEPTOSANUALES.Item("EX21")
                    If mPERIODO.IsAnioInicio Then
                        sdexcento = dbSDM_EXENTO
                    Else
                        sdexcento = dbSDM_EXENTO - mCONCEPTOAUXANUAL.AcumuladoAnual
                    End If
                    If sdexcento < 0 Then sdexcento = 0
                    ' A remainder above the total makes the total fully exempt. The remainder then
                    ' clamps the exemption, and a zero remainder leaves everything taxable.
                    If sdexcento > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    ElseIf sdexcento > 0 Then
                        .Item("EX21").Total = sdexcento
                        .Item("21").Exento = sdexcento
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = 0
                        .Item("21").Exento = 0
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                Else
                    ' Without an annual collection, only an excess over the cap reaches PGR1.
                    If .Item("21").Total > dbSDM_EXENTO Then
                        .Item("EX21").Total = dbSDM_EXENTO
                        .Item("PGR1").Total += (.Item("21").Total - dbSDM_EXENTO)
                        .Item("21").Exento = dbSDM_EXENTO
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If
                ' Each call adds again to EXEN, so this variant relies on a single call per
                ' calculation.
                .Item("EXEN").Total += .Item("EX21").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Takes the first non-zero of Cap1, Cap2 and Cap3 as the amount. If all three are zero, Total
    ''' keeps its prior value, and that value is still added to PGR1. The concept is never exempt.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is a direct amount. Cap2 is a 30-day amount prorated by the DNOM total: Cap2 3000 with
    ''' DNOM 15 gives 1500. Cap3 is not read. When both fields are zero, the existing Total is kept.
    ''' </summary>
    Public Function p_23_COMPENSACION_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("23").Cap1 <> 0 Then
                    .Item("23").Total = .Item("23").Cap1
                ElseIf .Item("23").Cap2 <> 0 Then
                    ' DNOM must already hold this period's days, so it has to be computed before
                    ' this concept.
                    .Item("23").Total = .Item("23").Cap2 / 30 * .Item("DNOM").Total
                End If
                .Item("PGR1").Total += .Item("23").Total
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_23_COMPENSACION_F_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only when the concept was captured is Total replaced by Cap1. Otherwise the existing Total
    ''' is kept, and it is still added to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_23A_SEGURO_DE_VIDA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                            , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("23A").Capturado Then
                    .Item("23A").Total = .Item("23A").Cap1
                End If
                .Item("PGR1").Total += .Item("23A").Total
                .Item("23A").Exento = 0
                .Item("23A").Gravado = .Item("23A").Total - .Item("23A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23A_SEGURO_DE_VIDA : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same first-non-zero rule as concept 22. An all-zero capture keeps the previous
    ''' Total, and that Total is added to PGR1.
    ''' </summary>
    Public Function p_24_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                     , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("24").Cap1 <> 0 Then
                    .Item("24").Total = .Item("24").Cap1
                ElseIf .Item("24").Cap2 <> 0 Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf .Item("24").Cap3 <> 0 Then
                    .Item("24").Total = .Item("24").Cap3
                End If
                .Item("PGR1").Total += .Item("24").Total
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_FONDO_FIJO_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same first-non-zero, fully taxable pattern. An all-zero capture leaves Total as
    ''' it was.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("25").Cap1 <> 0 Then
                    .Item("25").Total = .Item("25").Cap1
                ElseIf .Item("25").Cap2 <> 0 Then
                    .Item("25").Total = .Item("25").Cap2
                ElseIf .Item("25").Cap3 <> 0 Then
                    .Item("25").Total = .Item("25").Cap3
                End If
                .Item("PGR1").Total += .Item("25").Total
                .Item("25").Exento = 0
                .Item("25").Gravado = .Item("25").Total - .Item("25").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is reset to 0 before the month-end check, so this concept pays only in the period
    ''' flagged IsMesFin. Every other period adds 0 to PGR1.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mPer As CLS_PERIODO = mPERIODO
                .Item("27").Total = 0
                If mPer.IsMesFin Then
                    If .Item("27").Cap1 <> 0 Then
                        .Item("27").Total = .Item("27").Cap1
                    ElseIf .Item("27").Cap2 <> 0 Then
                        .Item("27").Total = .Item("27").Cap2
                    ElseIf .Item("27").Cap3 <> 0 Then
                        .Item("27").Total = .Item("27").Cap3
                    End If
                End If

                .Item("PGR1").Total += .Item("27").Total
                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same first-non-zero rule. The whole total is taxable and accumulated into PGR1.
    ''' </summary>
    Public Function p_28_INTERESES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("28").Cap1 <> 0 Then
                    .Item("28").Total = .Item("28").Cap1
                ElseIf .Item("28").Cap2 <> 0 Then
                    .Item("28").Total = .Item("28").Cap2
                ElseIf .Item("28").Cap3 <> 0 Then
                    .Item("28").Total = .Item("28").Cap3
                End If
                .Item("PGR1").Total += .Item("28").Total
                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_28_INTERESES_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same first-non-zero rule. With no capture, the existing Total is kept and still
    ''' added to PGR1.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If
                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' As with concept 23A, Cap1 replaces Total only when Capturado is set. The kept or new Total
    ''' is then added to PGR1 in full, with nothing exempt.
    ''' </summary>
    Public Function p_29A_DIF_DE_SALARIO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                         , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
            MessageBox.Show("p_29A_DIF_DE_SALARIO : " + ex.Message)
        End Try
    End Function


End Class
