' Computes the vacation-related pay concepts 20, 20A, 20B, 20C, 21 (with three automatic
' variants), 22, 23, 23A, 24 and 25 for one worker. Every method reads and writes entries of a
' shared concept collection keyed by code, sets Total, Exento and Gravado, and in most cases adds
' the Total to the PGR1 accumulator. Data flows between methods through that collection: DVAC
' carries pending vacation days between 20 and 20A, 20C and the proportional 21 read the day
' counts left in 20 and 20A, and 23 reads DNOM, so those entries must already hold this period's
' values. p_21_PRIMA_VACACIONAL_ handles captured values itself and otherwise dispatches by
' gPARAMS02.TipoPrimaVacacional to one of the three variants, which cap the exempt part at fifteen
' daily UMA or minimum-wage amounts less what the year has already used. Each method catches its
' own exceptions, shows them in a message box and returns normally, so later steps still run on
' whatever was written before the failure.
Imports System.Windows.Forms
Imports VB = Microsoft.VisualBasic
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_VALRERO
    Implements I_FORMULARIO

#Region "vacaciones"

    ''' <summary>
    ''' Pays vacation days for concept 20 from captured days, a captured amount or the pending days
    ''' in DVAC, and keeps DVAC in step. For example, Cap1 = 3 with SueldoDiario = 500 gives Total
    ''' 1500, and DVAC Cap1 and Total both become 3. The Function has no return value; its result
    ''' lives in the collection entries it writes.
    ''' </summary>
    Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                       , ByVal mPERIODO As CLS_PERIODO _
                                       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                       )
        ' ****************************************************************************************
        ' Calculo de 20 VACACIONES 
        ' ****************************************************************************************
        Try

            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            Dim vacaciones As Double
            Dim vacaciones_proporcionales As Double = 0

            vacaciones = 0

            ' Capturado decides between honouring what was typed for this period and deriving the
            ' payment from the pending days.
            If C("20").Capturado Then
                ' A captured zero in both Cap1 and Cap2 removes the vacation from this period and
                ' clears the pending days in DVAC.
                If C("20").Cap1 = 0 And C("20").Cap2 = 0 Then
                    'Se la estan quitando de este periodo al trabajador
                    C("20").Total = 0
                    C("DVAC").Cap1 = 0
                    C("DVAC").Total = 0
                ElseIf C("20").Cap1 <> 0 Then
                    ' Cap1 is days, so the amount is days times the daily salary, and those days
                    ' replace whatever DVAC held.
                    C("20").Total = C("20").Cap1 * T.SueldoDiario
                    C("DVAC").Cap1 = C("20").Cap1
                    C("DVAC").Total = C("20").Cap1
                ElseIf C("20").Cap2 <> 0 Then
                    ' Cap2 is taken as a ready amount and DVAC is left untouched.
                    C("20").Total = C("20").Cap2
                End If
            Else
                ' Without a capture, DVAC.Total is the count of pending days; when it is zero or
                ' negative all three fields of 20 are reset to zero.
                If C("DVAC").Total > 0 Then
                    vacaciones = C("DVAC").Total 'vacaciones por disfrutar pendientes por disfrutar
                    ' Both branches pay SueldoDiario times the pending days, store the days in
                    ' Cap1 and write vacaciones_proporcionales, which is 0 here, into Cap2.
                    If Mid(P.Categoria, 1, 1) = "S" Then
                        C("20").Total = T.SueldoDiario * vacaciones
                        C("20").Cap1 = vacaciones
                        C("20").Cap2 = vacaciones_proporcionales
                    Else
                        vacaciones_proporcionales = 0
                        C("20").Total = T.SueldoDiario * vacaciones
                        C("20").Cap1 = vacaciones
                        C("20").Cap2 = vacaciones_proporcionales
                    End If
                Else
                    C("20").Total = 0
                    C("20").Cap1 = 0
                    C("20").Cap2 = 0
                End If
            End If

            ' PGR1 receives the full Total, which is wholly taxable since Exento is fixed at zero.
            C("PGR1").Total += C("20").Total
            C("20").Exento = 0
            C("20").Gravado = C("20").Total - C("20").Exento


        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pays the days held in DVAC for concept 20A, or captured days, updating DVAC with captured
    ''' values. It reads DVAC as earlier steps left it, including p_20_VACACIONES_ when that runs
    ''' before it.
    ''' </summary>
    Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                              , ByVal mPERIODO As CLS_PERIODO _
                              , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                              )

        Try

            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If C("20A").Capturado Then
                ' A captured zero removes the payment and clears the pending days in DVAC.
                If C("20A").Cap1 = 0 Then
                    'Se la estan quitando de este periodo al trabajador
                    C("20A").Total = 0
                    C("DVAC").Cap1 = 0
                    C("DVAC").Total = 0
                ElseIf C("20A").Cap1 <> 0 Then
                    ' Captured days are paid at the daily salary and added on top of DVAC.Total
                    ' rather than replacing it, so DVAC grows by Cap1.
                    C("20A").Total = C("20A").Cap1 * mTRABAJADOR.SueldoDiario
                    C("DVAC").Total += C("20A").Cap1
                Else
                    C("20A").Total = 0
                    C("DVAC").Total += C("20A").Cap1
                End If
            Else
                'Calculo automatico
                C("20A").Total = mTRABAJADOR.SueldoDiario * C("DVAC").Total
                ' On the automatic path Cap1 mirrors the days paid, e.g. DVAC.Total 4 with
                ' SueldoDiario 500 gives Cap1 4 and Total 2000.
                C("20A").Cap1 = C("DVAC").Total
            End If

            C("PGR1").Total += C("20A").Total
            C("20A").Exento = 0
            C("20A").Gravado = C("20A").Total - C("20A").Exento

        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pays concept 20B only as a captured amount in Cap1; the extra collection parameters are not
    ''' read.
    ''' </summary>
    Function p_20B_GRATIF_X_VACACIONES(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                      , ByVal mPERIODO As CLS_PERIODO _
                                      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                      , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                      , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                      , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                    )
        Try

            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Total is reset first, so a non-captured 20B always adds zero to PGR1.
            C("20B").Total = 0

            If C("20B").Capturado Then
                C("20B").Total = C("20B").Cap1
            End If

            C("PGR1").Total += C("20B").Total
            C("20B").Exento = 0
            C("20B").Gravado = C("20B").Total - C("20B").Exento

        Catch ex As Exception
            MessageBox.Show("p_20B_GRATIF_X_VACACIONES : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' For periods whose category starts with "S", pays concept 20C as a captured amount or as the
    ''' same number of days already in 20.Cap1 at the daily salary. For any other category no entry
    ''' is touched.
    ''' </summary>
    Function p_20C_VACACIONSEPTIMODIA(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                      , ByVal mPERIODO As CLS_PERIODO _
                                      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                      , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                      , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                      , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                    )
        Try

            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim T As CLS_TRABAJADORc = mTRABAJADOR

            If Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                If C("20C").Capturado Then
                    C("20C").Total = C("20C").Cap1
                Else
                    ' Reads 20.Cap1, so p_20_VACACIONES_ must have run for this period, e.g. 2
                    ' days at 500 give 1000.
                    Dim vacaciones As Double = C("20").Cap1

                    C("20C").Cap1 = vacaciones
                    C("20C").Total = vacaciones * T.SueldoDiario
                    ' The same day count is added to SEPD.Total, so SEPD accumulates across every
                    ' call that reaches this line.
                    C("SEPD").Total += vacaciones
                End If

                C("PGR1").Total += C("20C").Total
                C("20C").Exento = 0
                C("20C").Gravado = C("20C").Total - C("20C").Exento

            End If
        Catch ex As Exception
            MessageBox.Show("p_20C_VACACIONSEPTIMODIA : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the vacation premium, concept 21, and splits it into exempt and taxable parts.
    ''' Captured values are handled here; otherwise gPARAMS02.TipoPrimaVacacional "P", "A" or "C"
    ''' selects a variant, and any other value leaves 21 as it was.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                          , ByVal mPERIODO As CLS_PERIODO _
                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                          , ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS _
                                     )

        Try

            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim P As CLS_PERIODO = mPERIODO
            Dim CA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES


            ' Captured precedence: Cap1 and Cap3 both zero gives 0; Cap1 with Cap2 zero uses the
            ' worker's f_pvaca percent; Cap1 with Cap2 uses Cap2 as the percent; otherwise Cap3 is
            ' the amount. Example: Cap1 6, Cap2 0, f_pvaca 25, SueldoDiario 400 gives 6 × 400 ×
            ' 0.25 = 600.
            If C("21").Capturado Then
                If C("21").Cap1 = 0 And C("21").Cap3 = 0 Then
                    C("21").Total = 0
                ElseIf C("21").Cap1 <> 0 And C("21").Cap2 = 0 Then
                    C("21").Total = C("21").Cap1 * T.SueldoDiario * (T.f_pvaca / 100)
                ElseIf C("21").Cap1 <> 0 Then
                    C("21").Total = C("21").Cap1 * T.SueldoDiario * (C("21").Cap2 / 100)
                Else
                    C("21").Total = C("21").Cap3
                End If

                'validar si se necesita exento-------------------------------------
                Dim EXAnual As CLS_CONCEPTO
                ' The annual exemption cap is fifteen daily UMA when Exento_UMA is set, else
                ' fifteen daily minimum wages; with UMA_Diario 100 the cap is 1500.
                Dim ExentoPrima_Vac As Double = IIf(C("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                C("EX21").Total = 0

                If C("21").Total > 0 Then

                    ' With annual balances available, the cap is reduced by the exemption already
                    ' used this year, read from EX21.AcumuladoAnual in the annual collection.
                    If Not CA Is Nothing Then
                        EXAnual = CA("EX21")

                        Dim ExentoTotal As Double
                        ' In the first period of the year nothing has been used yet, so the whole
                        ' cap is available.
                        If P.IsAnioInicio = True Then
                            ExentoTotal = ExentoPrima_Vac
                        Else
                            'quitar al exento lo que ya ha aprovechado
                            If ExentoPrima_Vac.ToString = EXAnual.AcumuladoAnual.ToString Then
                                ' When the accumulated amount prints the same as the cap, nothing
                                ' remains; otherwise the remainder is cap minus accumulated, e.g.
                                ' 1500 − 1000 = 500.
                                ExentoTotal = 0
                            Else
                                ExentoTotal = ExentoPrima_Vac - EXAnual.AcumuladoAnual
                            End If
                        End If

                        ' A negative remainder means the cap is already exceeded and is clamped to
                        ' zero.
                        If ExentoTotal < 0 Then ExentoTotal = 0

                        ' A remainder larger than the premium exempts it all; with remainder 500
                        ' and Total 600 the next branch gives Exento 500 and Gravado 100.
                        If ExentoTotal > C("21").Total Then
                            C("EX21").Total = C("21").Total
                            C("21").Exento = C("21").Total
                            C("21").Gravado = C("21").Total - C("21").Exento
                        ElseIf ExentoTotal > 0 Then
                            C("EX21").Total = ExentoTotal
                            ' In this branch only the part above the exemption is added to PGR1.
                            C("PGR1").Total += C("21").Total - ExentoTotal
                            C("21").Exento = ExentoTotal
                            C("21").Gravado = C("21").Total - C("21").Exento
                        Else
                            C("EX21").Total = 0
                            C("21").Exento = 0
                            C("21").Gravado = C("21").Total - C("21").Exento
                        End If

                    Else

                        'NO TIENE DATOS DE SALDOS ANUALES
                        If C("21").Total > ExentoPrima_Vac And C("21").Total > 0 Then
                            ' Without annual balances the full cap is applied to this payment
                            ' alone.
                            C("EX21").Total = ExentoPrima_Vac
                            C("PGR1").Total += C("21").Total - ExentoPrima_Vac
                            C("21").Total = C("21").Total
                            C("21").Exento = ExentoPrima_Vac
                            C("21").Gravado = C("21").Total - C("21").Exento
                        Else
                            C("EX21").Total = C("21").Total
                            C("21").Exento = C("21").Total
                            C("21").Gravado = C("21").Total - C("21").Exento
                        End If
                    End If
                End If

            ElseIf gPARAMS02.TipoPrimaVacacional = "P" Then
                ' The variants receive the same collections and write 21 and EX21 themselves.
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(T, P, C, CA)
            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                p_21_PRIMA_VACACIONAL_ANIVERSARIO_(T, P, C, CA)
            ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                p_21_PRIMA_VACACIONAL_CAPTURADA_(T, P, C, CA)
            End If


            ' DPVA records the days behind the premium; when the premium came from amounts, Cap1
            ' is 0 and so is DPVA.
            If C("21").Total <> 0 Then
                C("DPVA").Total = C("21").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Derives the premium from the vacation paid in this period: days from 20 and 20A times the
    ''' daily salary and f_pvaca, or, when no days were captured, f_pvaca percent of their combined
    ''' amounts. It must run after both 20 and 20A are computed.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                               , ByVal mPERIODO As CLS_PERIODO _
                                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                               , ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS
                                               )

        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim P As CLS_PERIODO = mPERIODO
            Dim CA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            'criterio de exencion
            Dim ExentoPrima_Vac As Double = IIf(C("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            ' The Cap fields are overwritten so later steps see how the premium was derived.
            Dim EXAnual As CLS_CONCEPTO

            Dim Dias_vaca As Double

            'revisar primero 20 y 20A
            Dias_vaca = C("20").Cap1 + C("20A").Cap1

            ' Example with days: 20.Cap1 3 plus 20A.Cap1 2, SueldoDiario 400 and f_pvaca 25 gives
            ' 5 × 400 × 0.25 = 500.
            If Dias_vaca <> 0 Then
                C("21").Total = Dias_vaca * T.SueldoDiario * (T.f_pvaca / 100)
                C("21").Cap1 = Dias_vaca
                C("21").Cap2 = T.f_pvaca
                C("21").Cap3 = 0
            Else
                ' Example with amounts only: 20.Total 1500 and 20A.Total 0 at 25 percent give 375,
                ' with Cap3 holding the 1500 base.
                C("21").Total = (C("20").Total + C("20A").Total) * (T.f_pvaca / 100)
                C("21").Cap1 = 0
                C("21").Cap2 = T.f_pvaca
                C("21").Cap3 = C("20").Total + C("20A").Total
            End If

            'verificar si hay porcentaje de exento

            If Not CA Is Nothing Then
                ' The remainder is the cap minus the annual accumulated exemption, or the full cap
                ' in the first period of the year, clamped at zero.
                EXAnual = CA("EX21")

                Dim ExentoTotal As Double
                If P.IsAnioInicio = True Then
                    ExentoTotal = ExentoPrima_Vac
                Else
                    'quitar al exento lo que ya ha aprovechado
                    ExentoTotal = ExentoPrima_Vac - EXAnual.AcumuladoAnual
                End If

                If ExentoTotal < 0 Then ExentoTotal = 0

                If ExentoTotal > C("21").Total Then
                    C("EX21").Total = C("21").Total
                    C("21").Exento = C("21").Total
                    C("21").Gravado = C("21").Total - C("21").Exento
                ElseIf ExentoTotal > 0 Then
                    C("EX21").Total = ExentoTotal
                    C("21").Exento = ExentoTotal
                    C("21").Gravado = C("21").Total - C("21").Exento
                Else
                    C("EX21").Total = 0
                    C("21").Exento = 0
                    C("21").Gravado = C("21").Total - C("21").Exento
                End If

            Else

                'NO TIENE DATOS DE SALDOS ANUALES
                If C("21").Total > ExentoPrima_Vac And C("21").Total > 0 Then
                    C("EX21").Total = ExentoPrima_Vac
                    C("21").Exento = ExentoPrima_Vac
                    C("21").Gravado = C("21").Total - C("21").Exento
                Else
                    C("EX21").Total = C("21").Total
                    C("21").Exento = C("21").Total
                    C("21").Gravado = C("21").Total - C("21").Exento
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pays the premium once in the window that contains the worker's hire anniversary, with days
    ''' and percent taken from dbTIPOSINTEGRACION for the worker type and years of service. Outside
    ''' that window 21 is not set, but EXEN still receives the current EX21.Total.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                      , ByVal mPERIODO As CLS_PERIODO _
                                                      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                      , ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS
                                                      )

        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim P As CLS_PERIODO = mPERIODO
            Dim CA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            ' Both stay 0 when no table row matches, which makes the premium zero.
            Dim Dias_vaca As Integer = 0
            Dim Porc_prim As Integer = 0

            Dim Ingreso As DateTime

            Dim ExentoPrima_Vac As Double = IIf(C("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            Dim EXAnual As CLS_CONCEPTO

            Dim rows() As DataRow
            ' A FechaIngreso equal to the empty date literal #12:00:00 AM# (1 January of year 1)
            ' falls back to FechaAlta.
            Ingreso = IIf(T.FechaIngreso = #12:00:00 AM#, T.FechaAlta, T.FechaIngreso)

            ' A 29 February hire date becomes 28 February in a non-leap year, so the anniversary
            ' date below stays valid.
            If P.IsBisiesto = False And Ingreso.Day.ToString = "29" And Ingreso.Month.ToString = "2" Then Ingreso = Ingreso.AddDays(-1)


            ' The anniversary is built from its year, month and day parts, so it does not
            ' depend on the current culture.
            Dim Aniver As Date = DateSerial(CInt(P.Ejercicio.ToString.Trim), Ingreso.Month, Ingreso.Day)  'aniversario

            Dim Desde As Date
            Dim Hasta As Date

            Dim isMesInicio As Boolean = False

            ' With "PA" the window is the period's own dates and the check is always enabled.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                Desde = P.FechaInicial
                Hasta = P.FechaFinal
                isMesInicio = True
            End If

            ' With "IM" or "FM" the window is the whole month MesAcumula of Ejercicio, day 1 to
            ' Dias_Mes, and the check is enabled only in a period flagged as month start ("IM") or
            ' month end ("FM"). Any other setting leaves the check disabled.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                Desde = DateSerial(CInt(P.Ejercicio), CInt(P.MesAcumula), 1)
                Hasta = DateSerial(CInt(P.Ejercicio), CInt(P.MesAcumula), CInt(P.Dias_Mes))

                If P.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                    isMesInicio = True
                End If

                If P.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    isMesInicio = True
                End If
            End If


            ' The premium is paid only when the hire date precedes the window and the anniversary
            ' falls inside it, both ends inclusive.
            If isMesInicio = True And Ingreso < Desde And Desde <= CDate(Aniver) And Hasta >= CDate(Aniver) Then
                Dim at As Double
                ' Seniority is counted from the hire date to two months before the period start,
                ' in whole 365-day years plus one; 800 days gives 2.19, truncated to 2, then 3.
                at = DateDiff(DateInterval.Day, Ingreso, P.FechaInicial.AddMonths(-2)) / 365
                at = Decimal.Truncate(CDec(at))
                at += 1

                ' Only the first matching row is used; seniority is compared as text against the
                ' antiguedad column.
                rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & T.TipoTrabajador.Trim & "' AND antiguedad = '" & at & "'")
                If rows.Length > 0 Then
                    Dias_vaca = rows(0)("dias_vacaciones")
                    Porc_prim = rows(0)("porcentaje_prima")
                End If

                ' Example: 12 days at SueldoDiario 400 and 25 percent give 1200, with Cap1 12.
                C("21").Total = Dias_vaca * T.SueldoDiario * (Porc_prim / 100)
                C("21").Cap1 = Dias_vaca

                If Not CA Is Nothing Then
                    EXAnual = CA("EX21")
                    Dim ExentoTotal As Double
                    If P.IsAnioInicio = True Then
                        ExentoTotal = ExentoPrima_Vac
                    Else
                        'quitar al exento lo que ya ha aprovechado
                        If ExentoPrima_Vac.ToString.Trim = EXAnual.AcumuladoAnual.ToString.Trim Then
                            ExentoTotal = 0
                        Else
                            ExentoTotal = ExentoPrima_Vac - EXAnual.AcumuladoAnual
                        End If
                    End If

                    If ExentoTotal < 0 Then ExentoTotal = 0

                    If ExentoTotal > C("21").Total Then
                        C("EX21").Total = C("21").Total
                        C("21").Exento = C("21").Total
                        C("21").Gravado = C("21").Total - C("21").Exento
                    ElseIf ExentoTotal > 0 Then
                        C("EX21").Total = ExentoTotal
                        C("21").Exento = ExentoTotal
                        C("21").Gravado = C("21").Total - C("21").Exento
                    ElseIf ExentoTotal = 0 Then
                        C("EX21").Total = 0
                        C("21").Exento = 0
                        C("21").Gravado = C("21").Total - C("21").Exento
                    End If

                Else

                    'NO TIENE DATOS DE SALDOS ANUALES
                    If C("21").Total > ExentoPrima_Vac And C("21").Total > 0 Then
                        C("EX21").Total = ExentoPrima_Vac
                        C("PGR1").Total += C("21").Total - ExentoPrima_Vac
                        C("21").Exento = ExentoPrima_Vac
                        C("21").Gravado = C("21").Total - C("21").Exento
                    Else
                        C("EX21").Total = C("21").Total
                        C("21").Exento = C("21").Total
                        C("21").Gravado = C("21").Total - C("21").Exento
                    End If
                End If
            End If

            ' EXEN sums exemptions across concepts, so this adds on every call, even when the
            ' anniversary check fails.
            C("EXEN").Total += C("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Splits an already present 21.Total into exempt and taxable parts without recomputing it,
    ''' then adds the exempt part to EXEN.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                      , ByVal mPERIODO As CLS_PERIODO _
                                                      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                      , ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS
                                                      )

        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            Dim CA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            'criterio de exencion
            Dim ExentoPrima_Vac As Double = IIf(C("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            Dim EXAnual As CLS_CONCEPTO

            ' The remainder of the annual cap is applied in full or up to Total; when it is zero
            ' the same Else branch yields Exento 0 and a fully taxable premium.
            If Not CA Is Nothing Then
                EXAnual = CA("EX21")

                Dim ExentoTotal As Double
                If P.IsAnioInicio = True Then
                    ExentoTotal = ExentoPrima_Vac
                Else
                    'quitar al exento lo que ya ha aprovechado
                    ExentoTotal = ExentoPrima_Vac - EXAnual.AcumuladoAnual
                End If

                If ExentoTotal < 0 Then ExentoTotal = 0

                If ExentoTotal > C("21").Total Then
                    C("EX21").Total = C("21").Total
                    C("21").Exento = C("21").Total
                    C("21").Gravado = C("21").Total - C("21").Exento
                Else
                    C("EX21").Total = ExentoTotal
                    C("21").Exento = ExentoTotal
                    C("21").Gravado = C("21").Total - C("21").Exento
                End If

            Else

                'NO TIENE DATOS DE SALDOS ANUALES
                If C("21").Total > ExentoPrima_Vac And C("21").Total > 0 Then
                    C("EX21").Total = ExentoPrima_Vac
                    C("21").Exento = ExentoPrima_Vac
                    C("21").Gravado = C("21").Total - C("21").Exento
                Else
                    C("EX21").Total = C("21").Total
                    C("21").Exento = C("21").Total
                    C("21").Gravado = C("21").Total - C("21").Exento
                End If
            End If

            C("EXEN").Total += C("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 as Total; Total is not reset, so when all
    ''' three are zero it keeps whatever it held before and that value still goes into PGR1.
    ''' </summary>
    Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                             , ByVal mPERIODO As CLS_PERIODO _
                                             , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                             )

        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If C("22").Cap1 <> 0 Then
                C("22").Total = C("22").Cap1
            ElseIf C("22").Cap2 <> 0 Then
                C("22").Total = C("22").Cap2
            ElseIf C("22").Cap3 <> 0 Then
                C("22").Total = C("22").Cap3
            End If

            C("PGR1").Total += C("22").Total
            C("22").Exento = 0
            C("22").Gravado = C("22").Total - C("22").Exento

        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pays concept 23 as a fixed amount from Cap1, or prorates Cap2 as a 30-day amount by the days
    ''' in DNOM.Total, which must already be set.
    ''' </summary>
    Function p_23_COMPENSACION_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                            , ByVal mPERIODO As CLS_PERIODO _
                                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                            )

        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If C("23").Cap1 <> 0 Then
                C("23").Total = C("23").Cap1
            ElseIf C("23").Cap2 <> 0 Then
                ' Example: Cap2 3000 and DNOM.Total 15 give 3000 / 30 × 15 = 1500.
                C("23").Total = C("23").Cap2 / 30 * C("DNOM").Total
            End If

            C("PGR1").Total += C("23").Total
            C("23").Exento = 0
            C("23").Gravado = C("23").Total - C("23").Exento

        Catch ex As Exception
            MessageBox.Show("p_23_COMPENSACION_F_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pays concept 23A as the captured Cap1; when not captured, Total keeps its prior value and is
    ''' still added to PGR1.
    ''' </summary>
    Function p_23A_SEGURO_DE_VIDA(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                         , ByVal mPERIODO As CLS_PERIODO _
                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                         , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                         , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                         , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                         )

        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If C("23A").Capturado Then
                C("23A").Total = C("23A").Cap1
            End If

            C("PGR1").Total += C("23A").Total
            C("23A").Exento = 0
            C("23A").Gravado = C("23A").Total - C("23A").Exento

        Catch ex As Exception
            MessageBox.Show("p_23A_SEGURO_DE_VIDA : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Takes the first nonzero capture as Total but adds nothing to PGR1 and leaves both Exento and
    ''' Gravado at zero, so the amount counts as neither exempt nor taxable.
    ''' </summary>
    Function p_24_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                          , ByVal mPERIODO As CLS_PERIODO _
                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                          )

        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If C("24").Cap1 <> 0 Then
                C("24").Total = C("24").Cap1
            ElseIf C("24").Cap2 <> 0 Then
                C("24").Total = C("24").Cap2
            ElseIf C("24").Cap3 <> 0 Then
                C("24").Total = C("24").Cap3
            End If

            C("24").Exento = 0
            C("24").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_24_FONDO_FIJO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pays concept 25 only when captured, as Cap1 days at the daily salary or otherwise the Cap2
    ''' amount; when not captured nothing is written and PGR1 is unchanged.
    ''' </summary>
    Function p_25_VACACIONES_NO_DISPONIBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                     , ByVal mPERIODO As CLS_PERIODO _
                                     , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                     )

        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If C("25").Capturado Then
                If C("25").Cap1 <> 0 Then
                    ' Example: Cap1 2 at SueldoDiario 500 gives 1000, fully taxable.
                    C("25").Total = C("25").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf C("25").Cap2 <> 0 Then
                    C("25").Total = C("25").Cap2
                End If

                C("PGR1").Total += C("25").Total
                C("25").Exento = 0
                C("25").Gravado = C("25").Total - C("25").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_25_VACACIONES_NO_DISPONIBLES_ : " & ex.Message)
        End Try

    End Function

#End Region

End Class
