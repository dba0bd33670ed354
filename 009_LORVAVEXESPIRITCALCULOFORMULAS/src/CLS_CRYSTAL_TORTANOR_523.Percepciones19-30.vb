' Computes the pay and the exempt and taxable split for perception concepts 19 through 30, working
' on entries of the concept collection looked up by code strings such as "19", "21" or "EX21".
' Each method sets an entry's Total, then sets Exento and derives Gravado as Total minus Exento,
' and some also copy the exempt amount into a companion entry (EX19, EX21, EX30). The exemption
' base is gPARAMS02.UMA_Diario when the entry's Exento_UMA is true and gPARAMS02.SalarioMinimoDf
' otherwise. Several methods add into shared running totals (EXEN, PGR1, PGR2) with +=, so those
' entries must be reset before a run and each method called once per run. The proportional
' vacation-premium method reads 20.Total and 20A.Total, so concept 20 must be computed before it.
' Exceptions are shown in a message box and swallowed, leaving any values already written in
' place.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports Espirit_INVERT.LORVAVEX.PROCNASA.MOD_GLOBALES
Imports LORVAVEX.ESPIRIT.CALCULO.VARIABLES

Partial Public Class CLS_CRYSTAL_TORTANOR_523 : Implements I_FORMULARIO

    ''' <summary>
    ''' Runs only when Cap1 or Cap2 is nonzero or the entry is marked Capturado. Cap2 wins over Cap1
    ''' and skips the worker-type, department, position and Sunday-rest exclusions, which apply only
    ''' to the Cap1 path. In both paths Total is the count times SueldoDiario times
    ''' gPARAMS02.PrimaDominical, and the exempt part is capped at one exemption base per counted
    ''' unit.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '------------------------------------------------------------------
        'JULIO 3 DE 2008
        '******************************************************************
        'FECHA : 02 DE ABRIL DE 2012
        '******************************************************************
        'QUEDAN EN DESUSO LOS CONCEPTOS DE
        'PRIMA DOMINICAL AUTOMATICA      24FD
        'PRIMA DOMINICAL AUTOMATICA X FALTA
        '******************************************************************

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Or evaluates all three tests. An entry marked Capturado with Cap1 and Cap2
                    ' both zero passes this test but matches neither inner branch, so its values
                    ' are left unchanged.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado = True Then
                        Dim mExento As Double

                        If .Item("19").Cap2 <> 0 Then
                            ' Example: Cap2 = 2, SueldoDiario = 300 and PrimaDominical = 0.25 give
                            ' Total = 2 × 300 × 0.25 = 150.
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            ' IIf evaluates both arguments and returns Object, hence the CDbl.
                            mExento = CDbl(IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                            ' The cap scales with the count. With a base of 100 and Cap2 = 2 the
                            ' cap is 200: a Total of 150 is fully exempt with Gravado 0, while a
                            ' Total of 450 splits into 200 exempt and 250 taxable.
                            If .Item("19").Total > (mExento * .Item("19").Cap2) Then
                                .Item("EX19").Total = mExento * .Item("19").Cap2
                                .Item("19").Exento = mExento * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If

                        ' Each exclusion list is searched for the worker's trimmed key wrapped in
                        ' commas, so "1" does not match "12". An entry at the very start or end of
                        ' a list matches only if the list text itself begins and ends with a
                        ' comma.
                        ElseIf .Item("19").Cap1 <> 0 Then
                            'VECES EL SUELDO DIARIO
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim() & ",") <> 0 Then
                                ' Clearing Capturado and leaving early writes no Total, Exento or
                                ' Gravado, so any earlier values on the entry stay as they were.
                                ' Exit Function inside Try returns normally without reaching the
                                ' Catch.
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' Same comma-wrapped lookup, against the department exclusion list.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim() & ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' Same comma-wrapped lookup, against the position exclusion list.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim() & ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' A worker whose first or second rest day is the exact trimmed text
                            ' "DOMINGO" gets no premium through the Cap1 path.
                            If mTRABAJADOR.Descanso1.Trim() = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim() = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' Same formula as the Cap2 path, with Cap1 as the count.
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            mExento = CDbl(IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                            ' Same per-unit cap as the Cap2 path, scaled by Cap1.
                            If .Item("19").Total > (mExento * .Item("19").Cap1) Then
                                .Item("EX19").Total = mExento * .Item("19").Cap1
                                .Item("19").Exento = mExento * .Item("19").Cap1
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
        Catch ex As Exception
            ' The error is only displayed; the caller cannot tell the calculation failed.
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Concept "20". When Capturado, Cap1 is read as days times SueldoDiario, or Cap2 as a direct
    ''' amount. Otherwise the days come from DVAC.Total. The result is always fully taxable. Like
    ''' the other methods here, it is declared without a return type and returns no value.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'JULIO4 DE 2008
            'VACACIONES
            With mTRABAJADOR
                With mCONCEPTOS


                    If .Item("20").Capturado = True Then
                        'Conocemos el total a pagar y la cantidad de dias
                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            ' Records the captured days on DVAC so that DVAC's Cap1 agrees with
                            ' the days paid here.
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            ' With Cap1 zero, Cap2 is taken as the money amount; if both are zero
                            ' the Total becomes 0.
                            .Item("20").Total = .Item("20").Cap2
                        End If

                    Else
                        ' When DVAC.Total is 0 or negative, Total and Cap1 are not touched, but
                        ' Exento and Gravado below are still recomputed from whatever Total the
                        ' entry already holds. Example: DVAC.Total = 6 and SueldoDiario = 300 give
                        ' Total 1800 and Cap1 6.
                        If .Item("DVAC").Total > 0 Then
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                            ' Storing the days in Cap1 lets the proportional vacation premium sum
                            ' 20.Cap1 and 20A.Cap1 as its day count.
                            .Item("20").Cap1 = .Item("DVAC").Total
                        End If
                    End If

                    ' Vacation pay gets no exemption here, so Gravado always equals Total.
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "20F" follows the same rules as concept 20, with DVAA in place of DVAC as the source
    ''' and target of the day count. It is always fully taxable.
    ''' </summary>
    Public Function p_20F_VACACIONES_ANTICIPADAS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'JULIO4 DE 2008
            'VACACIONES
            With mTRABAJADOR
                With mCONCEPTOS


                    If .Item("20F").Capturado = True Then
                        'Conocemos el total a pagar y la cantidad de dias
                        If .Item("20F").Cap1 <> 0 Then
                            .Item("20F").Total = .Item("20F").Cap1 * mTRABAJADOR.SueldoDiario
                            ' Mirrors the captured days onto DVAA.Cap1.
                            .Item("DVAA").Cap1 = .Item("20F").Cap1
                        Else
                            .Item("20F").Total = .Item("20F").Cap2
                        End If

                    Else
                        ' Leaves Total and Cap1 untouched when DVAA.Total is not positive, while
                        ' still re-deriving the taxable split.
                        If .Item("DVAA").Total > 0 Then
                            .Item("20F").Total = mTRABAJADOR.SueldoDiario * .Item("DVAA").Total
                            .Item("20F").Cap1 = .Item("DVAA").Total
                        End If
                    End If

                    .Item("20F").Exento = 0
                    .Item("20F").Gravado = .Item("20F").Total - .Item("20F").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20F_VACACIONES_ANTICIPADAS: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "20C". The captured and computed paths treat Cap1 differently: a captured Cap1 is
    ''' itself the money amount, while the computed path uses SEPVA.Total as a day count and stores
    ''' it in Cap1.
    ''' </summary>
    Public Function p_20C_VACACIONSEPTIMODIA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            'Obtener el saldo de dias de septimo dia
            'ACTUALIZAR EL CONCEPTO CON SU TOTAL
            With mCONCEPTOS

                If .Item("20C").Capturado = True Then
                    ' Unlike concepts 20 and 30, a captured Cap1 here is not multiplied by
                    ' SueldoDiario.
                    .Item("20C").Total = .Item("20C").Cap1
                Else
                    ' Example: SEPVA.Total = 2 and SueldoDiario = 300 give Cap1 = 2 and Total =
                    ' 600.
                    Dim mDiasSeptimo As Double = .Item("SEPVA").Total
                    .Item("20C").Cap1 = mDiasSeptimo
                    .Item("20C").Total = mDiasSeptimo * mTRABAJADOR.SueldoDiario
                End If

                ' Always fully taxable.
                .Item("20C").Exento = 0
                .Item("20C").Gravado = .Item("20C").Total - .Item("20C").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_20C_VACACIONSEPTIMODIA : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation premium, concept "21". A captured entry is computed here with a flat 15-day
    ''' exemption cap, no year-to-date control and no addition to EXEN. A non-captured entry is
    ''' handed to one of three methods chosen by gPARAMS02.TipoPrimaVacacional: "P", "A" or "C". Any
    ''' other value leaves concept 21 untouched.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        'JULIO 4 DE 2008
        'Prima Vacacional
        '******************************************************************
        'FECHA : 02 DE ENERO DE 2009
        '******************************************************************
        '* EXENTO EN EL MONTO DE 15 DIAS DE SALARIO MINIMO.
        '******************************************************************
        'FECHA : 23 DE ENERO DE 2009
        '******************************************************************
        'LA PRIMA VACACIONAL SE PAGA SOBRE LAS VACACIONES PAGADAS EL PERIODO ACTUAL
        '******************************************************************
        'RETOMADO EN EL MES DE JUNIO DE 2011
        'FECHA : 28 DE JUNIO DE 2011
        '******************************************************************
        'RETOMADO EN EL MES DE SEPTIEMBRE DE 2011
        'FECHA : 22 DE SEPTIEMBRE DE 2011
        '******************************************************************
        'RETOMADO EN EL MES DE JULIO DE 2014 PARA DAR OPCION A LAS EMPRESAS
        '******************************************************************
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS


                        ' The 15-day cap. Example: a daily base of 100 gives mExento = 1500.
                        Dim mExento As Double = CDbl(IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15))

                        If .Item("21").Capturado = True Then
                            If .Item("21").Cap1 <> 0 Then
                                ' Cap1 is days and f_pvaca is a percentage. Example: 6 days × 300
                                ' × 25 / 100 = 450.
                                .Item("21").Total = ((.Item("21").Cap1 * mTRABAJADOR.SueldoDiario) * (mTRABAJADOR.f_pvaca / 100))

                            ElseIf .Item("21").Cap2 <> 0 Then
                                .Item("21").Total = .Item("21").Cap2
                            Else
                                .Item("21").Total = 0
                            End If

                            ' EX21 is cleared first, so a zero Total leaves EX21 at 0, but then
                            ' 21.Exento and 21.Gravado keep their earlier values.
                            .Item("EX21").Total = 0
                            If .Item("21").Total <> 0 Then
                                ' Example with mExento = 1500: a Total of 450 is fully exempt, and
                                ' a Total of 2000 splits into 1500 exempt and 500 taxable. A Total
                                ' equal to the cap takes the else branch with the same result.
                                If mExento > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = mExento
                                    .Item("21").Exento = mExento
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If

                        ElseIf gPARAMS02.TipoPrimaVacacional = "P" Then
                            'Proporcional
                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                        ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                            'Aniversario
                            p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                        ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                            'Capturada
                            p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional premium. When not captured, it is f_pvaca percent of vacation pay already
    ''' computed this run (20.Total + 20A.Total). The exemption is the 15-day cap, reduced by the
    ''' year-to-date EX21 when an annual collection is supplied. When called from
    ''' p_21_PRIMA_VACACIONAL_, Capturado is false, so the non-captured branch runs.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        Dim mEx_Real As Double
                        Dim mExento As Double = CDbl(IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15))

                        If .Item("21").Capturado = True Then
                            If .Item("21").Cap1 <> 0 Then
                                .Item("21").Total = ((.Item("21").Cap1 * mTRABAJADOR.SueldoDiario) * (mTRABAJADOR.f_pvaca / 100))

                            ElseIf .Item("21").Cap2 <> 0 Then
                                .Item("21").Total = .Item("21").Cap2

                            ElseIf .Item("21").Cap3 <> 0 Then
                                ' Cap3 is read as a percentage applied to the vacation pay of
                                ' concepts 20 and 20A.
                                .Item("21").Total = ((.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100))

                            Else
                                .Item("21").Total = 0
                            End If

                        Else 'NO CAPTURADA
                            ' Example: 20.Total = 1800, 20A.Total = 0 and f_pvaca = 25 give Total
                            ' 450. Cap1 receives the summed day counts of both concepts.
                            .Item("21").Total = ((.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100))
                            .Item("21").Cap1 = (.Item("20").Cap1 + .Item("20A").Cap1)
                        End If

                        'EXENCION REAL
                        If mCONCEPTOSANUALES IsNot Nothing Then
                            'USA CONTROL ANUAL
                            Dim mCX As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")

                            ' At the first period of the year the full cap is available. Later
                            ' periods get the cap minus EX21's AcumuladoAnual from the annual
                            ' collection.
                            If mPERIODO.IsAnioInicio Then
                                mEx_Real = mExento
                            Else
                                ' When the cap and the accumulated amount print the same text, the
                                ' remaining exemption is set to exactly zero instead of taking the
                                ' subtraction.
                                If mExento.ToString = mCX.AcumuladoAnual.ToString Then
                                    mEx_Real = 0
                                Else
                                    mEx_Real = mExento - mCX.AcumuladoAnual
                                End If
                            End If

                            ' If the accumulated amount already exceeds the cap, the remaining
                            ' exemption is clamped to zero rather than going negative.
                            If mEx_Real < 0 Then mEx_Real = 0

                            ' Example: with 1500 remaining and Total 450 the whole 450 is exempt.
                            ' With 300 remaining, 300 is exempt and 150 taxable. With 0 remaining,
                            ' all of it is taxable.
                            If mEx_Real > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                            ElseIf mEx_Real > 0 Then

                                .Item("EX21").Total = mEx_Real
                                .Item("21").Exento = mEx_Real
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = 0
                                .Item("21").Exento = 0
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        Else
                            'NO USA CONTROL ANUAL
                            If mExento > .Item("21").Total Then
                                ' Without an annual collection, each call gets the full 15-day cap
                                ' with no year-to-date tracking.
                                .Item("EX21").Total = .Item("21").Total
                                .Item("PGR1").Total += (.Item("21").Total - mExento)
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = mExento
                                .Item("21").Exento = mExento
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If

                        ' Adds to the running EXEN total, so EXEN must start from zero each run
                        ' and this method must run once per run.
                        .Item("EXEN").Total += .Item("EX21").Total

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays the premium only in the period whose date window contains the worker's anniversary,
    ''' meaning the entry day and month placed in the period's Ejercicio. The amount is f_vaca days
    ''' × SueldoDiario × f_pvaca percent. gPARAMS02.Frecuencia_PrimaVac chooses the window: "PA"
    ''' uses the period's own dates, while "IM" and "FM" use the whole accumulation month but fire
    ''' only in its first or last period.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        '======================================================
        'CALCULAR PRIMA VACACIONAL POR ANIVERSARIO '01/2014
        '======================================================
        Dim mVacaciones As Integer = 0
        ' Declared Integer, so fractional values from f_vaca or f_pvaca, if any, are rounded when
        ' stored here.
        Dim mPvacaciones As Integer = 0
        Dim mEx_Real As Double
        Dim mFechaEntrada As Date

        Dim mFec_Ini As String
        Dim mIniPeriodoVacacional As Date
        Dim mFinPeriodoVacacional As Date

        ' Stays False unless the frequency setting allows payment in this period, which blocks the
        ' calculation below.
        Dim mBand_IniPeriodoVacacional As Boolean = False

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        Dim mExento As Double = CDbl(IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15))

                        ' Falls back to FechaAlta when FechaIngreso holds the default date.
                        mFechaEntrada = CDate(IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso))

                        'AJUSTE PARA CUADRAR LAS FECHAS CUANDOO LA FECHA DE INGRESO ES EL 29 DE FEBRERO POR POSIBLES
                        'AÑOS BISIESTOS
                        If mPERIODO.IsBisiesto = False And mFechaEntrada.Day.ToString = "29" And mFechaEntrada.Month.ToString = "2" Then
                            ' In a non-leap period, an entry date of 29 February is moved back one
                            ' day so the anniversary text built next parses as a valid date.
                            mFechaEntrada = mFechaEntrada.AddDays(-1)
                        End If

                        ' Builds day/month/year text that CDate parses with the current culture,
                        ' so the day-first order depends on a culture that reads day before month.
                        ' Example: day 15, month 3 gives "15/3/" followed by the Ejercicio.
                        mFec_Ini = mFechaEntrada.Day.ToString & "/" & mFechaEntrada.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim

                        ' "PA": the window is the payroll period itself, and payment is always
                        ' allowed.
                        If gPARAMS02.Frecuencia_PrimaVac.Trim() = "PA" Then
                            mIniPeriodoVacacional = mPERIODO.FechaInicial
                            mFinPeriodoVacacional = mPERIODO.FechaFinal
                            mBand_IniPeriodoVacacional = True

                        ElseIf gPARAMS02.Frecuencia_PrimaVac.Trim() = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim() = "FM" Then
                            ' "IM" and "FM": the window runs from day 1 of MesAcumula to Dias_Mes,
                            ' taken as that month's last day.
                            mIniPeriodoVacacional = CDate("1" & "/" & CStr(mPERIODO.MesAcumula) & "/" & CStr(mPERIODO.Ejercicio))
                            mFinPeriodoVacacional = CDate(CStr(mPERIODO.Dias_Mes) & "/" & CStr(mPERIODO.MesAcumula) & "/" & CStr(mPERIODO.Ejercicio))

                            ' "IM" pays only in the first period of the month and "FM" only in the
                            ' last, so the month's anniversaries are paid once.
                            If mPERIODO.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim() = "IM" Then
                                mBand_IniPeriodoVacacional = True
                            End If
                            If mPERIODO.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim() = "FM" Then
                                mBand_IniPeriodoVacacional = True
                            End If

                        End If

                        mVacaciones = mTRABAJADOR.f_vaca
                        mPvacaciones = mTRABAJADOR.f_pvaca

                        ' All three must hold: payment is allowed this period, the worker entered
                        ' before the window starts, and the anniversary falls inside the window.
                        ' Otherwise concept 21 is not written, but the later EXEN addition still
                        ' adds whatever EX21 already holds. Example: f_vaca = 12, SueldoDiario =
                        ' 300 and f_pvaca = 25 give 12 × 300 × 25 / 100 = 900.
                        If (mBand_IniPeriodoVacacional = True And mFechaEntrada < mIniPeriodoVacacional) And mIniPeriodoVacacional <= CDate(mFec_Ini) And mFinPeriodoVacacional >= CDate(mFec_Ini) Then

                            'Calcular las vacaciones
                            .Item("21").Total = ((mVacaciones * mTRABAJADOR.SueldoDiario) * (mPvacaciones / 100))
                            ' Cap1 records the vacation days the premium was based on.
                            .Item("21").Cap1 = mVacaciones

                            If mCONCEPTOSANUALES IsNot Nothing Then
                                'USA CONTROL ANUAL
                                Dim mCX As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")

                                ' Same year-to-date reduction as the proportional method, except
                                ' the text comparison trims both sides.
                                If mPERIODO.IsAnioInicio Then
                                    mEx_Real = mExento
                                Else
                                    If mExento.ToString.Trim = mCX.AcumuladoAnual.ToString.Trim Then
                                        mEx_Real = 0
                                    Else
                                        mEx_Real = mExento - mCX.AcumuladoAnual
                                    End If
                                End If

                                ' Clamps a negative remaining exemption to zero when the
                                ' year-to-date amount is above the cap.
                                If mEx_Real < 0 Then mEx_Real = 0

                                ' Same three-way split: fully exempt, partly exempt up to the
                                ' remaining amount, or fully taxable.
                                If mEx_Real > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                                ElseIf mEx_Real > 0 Then

                                    .Item("EX21").Total = mEx_Real
                                    .Item("21").Exento = mEx_Real
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = 0
                                    .Item("21").Exento = 0
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            Else
                                'NO USA CONTROL
                                If .Item("21").Total > mExento Then
                                    ' Without annual control, the excess over the full cap is also
                                    ' added to PGR1. Example: Total 2000 and cap 1500 give EX21 =
                                    ' 1500 and PGR1 += 500.
                                    .Item("EX21").Total = mExento
                                    .Item("PGR1").Total += (.Item("21").Total - mExento)
                                    .Item("21").Exento = mExento
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    ' A Total at or below the cap is fully exempt, so nothing is
                                    ' added to PGR1.
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If
                        End If

                        ' Adds EX21 to the running EXEN total, including on periods where no
                        ' premium was computed.
                        .Item("EXEN").Total += .Item("EX21").Total

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' "Captured" premium. It computes a Total when Capturado is set or Cap3 is nonzero. Cap1 days
    ''' and a Cap2 percentage, both nonzero, give days × SueldoDiario × Cap2 percent; otherwise Cap3
    ''' is the amount. Called from p_21_PRIMA_VACACIONAL_, Capturado is false, so only a nonzero
    ''' Cap3 triggers the calculation there. If neither condition holds, Total keeps its prior value
    ''' but the exemption is still recomputed from it.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)


        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        Dim mEx_Real As Double
                        Dim mExento As Double = CDbl(IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15))

                        If .Item("21").Capturado = True Or .Item("21").Cap3 <> 0 Then
                            If .Item("21").Cap1 <> 0 AndAlso .Item("21").Cap2 <> 0 Then
                                ' Example: Cap1 = 6, Cap2 = 25 and SueldoDiario = 300 give 6 × 300
                                ' × 25 / 100 = 450.
                                .Item("21").Total = ((.Item("21").Cap1 * mTRABAJADOR.SueldoDiario) * (.Item("21").Cap2 / 100))
                            Else
                                .Item("21").Total = .Item("21").Cap3
                            End If
                        End If

                        If mCONCEPTOSANUALES IsNot Nothing Then
                            'USA CONTROL ANUAL
                            Dim mCX As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")

                            If mPERIODO.IsAnioInicio Then
                                mEx_Real = mExento
                            Else
                                ' Plain subtraction with no text-equality shortcut, unlike the
                                ' other two premium methods.
                                mEx_Real = mExento - mCX.AcumuladoAnual
                            End If

                            ' Clamps the remaining exemption at zero.
                            If mEx_Real < 0 Then mEx_Real = 0

                            ' Same three-way split between the remaining exemption and Total.
                            If mEx_Real > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            ElseIf mEx_Real > 0 Then

                                .Item("EX21").Total = mEx_Real
                                .Item("21").Exento = mEx_Real
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = 0
                                .Item("21").Exento = 0
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        Else
                            'NO USA CONTROL ANUAL
                            If mExento > .Item("21").Total Then
                                ' Without annual control, the full 15-day cap applies, and unlike
                                ' the other premium methods nothing is added to PGR1.
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = mExento
                                .Item("21").Exento = mExento
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If

                        ' Adds to the running EXEN total, as in the other premium methods.
                        .Item("EXEN").Total += .Item("EX21").Total
                    End With
                End With
            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured entry takes Cap1 as its amount. An uncaptured entry keeps whatever Total it
    ''' already has. The result is always fully taxable.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("22").Capturado = True Then
                    .Item("22").Total = .Item("22").Cap1
                End If
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as concept 22: a captured Cap1 is the amount, otherwise the existing Total is
    ''' kept, and the whole Total is taxable.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("29").Capturado = True Then
                    .Item("29").Total = .Item("29").Cap1
                End If
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Year-end bonus, concept "30"; Overridable lets a derived formula class replace it. A
    ''' captured entry uses Cap1 days × SueldoDiario, or Cap2 as an amount, or 0. An uncaptured
    ''' entry still uses Cap1 as days. The exemption is 30 days of base minus EX30's year-to-date
    ''' amount. The excess over it is added to PGR2. mANUALES is dereferenced without a Nothing
    ''' check, so it must be supplied.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            If mCONCEPTOS.Item("30").Capturado = True Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario

                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                ' Cap1 must already hold the day count; when it is 0 the Total is 0.
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            'OBTENER EXENTO
            Dim mExento As Double
            ' The 30-day cap. Example: a daily base of 100 gives 3000 before the year-to-date
            ' reduction.
            mExento = CDbl(IIf(mCONCEPTOS.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30))

            ' When the cap and EX30's accumulated amount print the same text, no exemption
            ' remains.
            If CStr(mExento) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                mExento = 0
            Else
                mExento -= mANUALES.Item("EX30").AcumuladoAnual
            End If

            ' Clamps a negative remainder to zero when earlier periods already used more than the
            ' cap.
            mExento = CDbl(IIf(mExento <= 0, 0, mExento))

            'Comparar monto del aguinaldo contra el exento
            If mCONCEPTOS.Item("30").Total > mExento Then
                'Gravado
                mCONCEPTOS.Item("EX30").Total = mExento
                ' Example: Total 4500 with 3000 remaining gives EX30 = 3000, PGR2 += 1500 and
                ' Gravado 1500.
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = mExento
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                'Total Exento
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                ' In this branch EX30 equals Total, so PGR2 gains zero.
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If

        Catch ex As Exception
            ' Shown and swallowed like the other methods, so a missing entry or a Nothing mANUALES
            ' surfaces only as this message.
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

End Class
