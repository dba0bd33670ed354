' Each function computes one payroll earning concept, codes 21 through 32B, on a shared concept
' collection. It reads the captured inputs (Capturado, Cap1 to Cap3) and writes Total, Exento and
' Gravado. Most functions also add their taxable part into the aggregate concepts PGR1, PGR2 or
' PGR3, or add their exempt part into EXEN, always with +=, so running a function twice on the
' same collection counts it twice. Exempt caps for concepts 21, 30 and 31 are a number of days of
' gPARAMS02.UMA_Diario or SalarioMinimoDf, chosen by the concept's Exento_UMA flag. For 21 and 30
' the cap is reduced by what the annual collection has already accumulated.
Imports LORVAVEX.ESPIRIT.CALCULO.ENCRIPTAR
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.NOMINA.ENTIDAD
Imports LORVAVEX.ESPIRIT.PROCNASA.ENTIDADES
Imports System.Math
Imports System.Windows.Forms
Partial Public Class CLS_FLAMENCO
    Implements I_FORMULARIO

    'AL USAR MESSAGEBOX DENTRO DE LOS CALCULOS SE PRODUCE UN ENCICLAMIENTO
    'ENTRE APLICACIONES CALCULOS MUY LENTO TENER EN CUENTA ESTA CONSIDERACION

#Region "PROCESAMIENTO DE PERCEPCIONES"


    ''' <summary>
    ''' Anniversary vacation premium. A captured Cap2 wins outright. Otherwise the premium is paid
    ''' only when this year's anniversary of the entry date falls inside the comparison window set
    ''' by gPARAMS02.Frecuencia_PrimaVac. The amount is vacation days times daily salary times the
    ''' premium percent, taken from dbTIPOSINTEGRACION. The exempt part is then capped against the
    ''' annual accumulation in EX21, and that is added to EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                           , ByVal mPERIODO As CLS_PERIODO _
                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                           , ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Both start at zero, so if no integration row matches, the computed total becomes 0.
            Dim gen_dias_vaca As Integer = 0
            Dim gen_dias_porc As Integer = 0

            With mCONCEPTOS
                Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS ' PAso la collecion a conectos temporal
                Dim miTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR ' Paso el trabajador a una variable temporal
                Dim miPERIODO As CLS_PERIODO = mPERIODO 'PASo el periodo a una varible temporal 
                Dim miCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES 'Pso al conceptos anuales a una variable temporal

                ' The cap is 15 days of UMA when the concept is flagged Exento_UMA, otherwise 15
                ' days of minimum wage; with UMA_Diario = 100 the cap is 1500.
                Dim UMA_temporal As Double = IIf(Conceptos("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                Dim AntDias As Double
                ' An entry date equal to CDate("00:00:00"), the default Date, is treated as unset,
                ' and the hire date FechaAlta is used instead.
                Dim dtFechasIngreso As Date = IIf(miTRABAJADOR.FechaIngreso = CDate("00:00:00"), miTRABAJADOR.FechaAlta, miTRABAJADOR.FechaIngreso)
                'Fecha para Año no bisiesto
                If miPERIODO.IsBisiesto = False And dtFechasIngreso.Day.ToString = "29" And dtFechasIngreso.Month.ToString = "2" Then dtFechasIngreso = dtFechasIngreso.AddDays(-1)
                ' Builds the anniversary in the period's fiscal year, e.g. entry 15/03/2010 with
                ' Ejercicio 2024 gives "15/3/2024". CDate later parses it with the current
                ' culture, so the day-first order depends on that culture.
                Dim strFechasIngreso As String = dtFechasIngreso.Day.ToString & "/" & dtFechasIngreso.Month.ToString & "/" & miPERIODO.Ejercicio.ToString.Trim
                Dim drCONFPERCEPCION As DataRow()
                Dim Dfecha_inicio As Date, Dfecha_fin As Date

                Dim ComparaRegistros As Boolean = False

                ' With "PA" the window is the period itself, and the anniversary check runs on
                ' every period.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                    Dfecha_inicio = miPERIODO.FechaInicial
                    Dfecha_fin = miPERIODO.FechaFinal
                    ComparaRegistros = True
                End If

                ' With "IM" or "FM" the window is the whole accumulation month from day 1 to
                ' Dias_Mes. The check runs only on the month's first period (IM) or last period
                ' (FM). For any other frequency value ComparaRegistros stays False, so only a
                ' captured amount can produce a total.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or
                gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    Dfecha_inicio = CDate("1/" & miPERIODO.MesAcumula & "/" & miPERIODO.Ejercicio)
                    Dfecha_fin = CDate(miPERIODO.Dias_Mes & "/" & miPERIODO.MesAcumula & "/" & miPERIODO.Ejercicio)

                    If miPERIODO.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then ComparaRegistros = True
                    If miPERIODO.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then ComparaRegistros = True
                End If
                ' A captured amount replaces the calculation entirely; Cap2 holds the amount for
                ' this concept.
                If Conceptos("21").Capturado Then
                    Conceptos("21").Total = Conceptos("21").Cap2
                ElseIf ComparaRegistros = True And
                dtFechasIngreso < Dfecha_inicio And
                Dfecha_inicio <= CDate(strFechasIngreso) And
                Dfecha_fin >= CDate(strFechasIngreso) Then

                    ' Reached only when the entry date precedes the window and the anniversary
                    ' lies inside it, so a hire dated within the window itself is not paid. Years
                    ' of service are counted to two months before the period start, truncated,
                    ' plus one. Example: entry 15/03/2010, FechaInicial 01/03/2024 gives 5040 days
                    ' to 01/01/2024, 5040/365 = 13.8, truncated to 13, plus 1 = 14.
                    AntDias = DateDiff(DateInterval.Day, dtFechasIngreso, miPERIODO.FechaInicial.AddMonths(-2)) / 365
                    AntDias = Decimal.Truncate(AntDias)

                    AntDias += 1
                    ' Matches on worker type and the years value written as quoted text, so the
                    ' antiguedad column must hold the same text (e.g. '14'); only the first
                    ' matching row is used.
                    drCONFPERCEPCION = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & AntDias & "'")

                    If drCONFPERCEPCION.Length > 0 Then
                        gen_dias_vaca = drCONFPERCEPCION(0).Item("dias_vacaciones")
                        gen_dias_porc = drCONFPERCEPCION(0).Item("porcentaje_prima")
                    End If
                    ' Example: 12 vacation days, SueldoDiario 500 and 25 percent give 12 * 500 *
                    ' 0.25 = 1500.
                    Conceptos("21").Total = gen_dias_vaca * miTRABAJADOR.SueldoDiario * (gen_dias_porc / 100)
                End If
                ' A zero total skips the split, leaving EX21 with whatever it already held, and
                ' that value is still added to EXEN at the end.
                If Conceptos("21").Total <> 0.0 Then
                    If miCONCEPTOSANUALES IsNot Nothing Then
                        ' EX21's AcumuladoAnual in the annual collection is the exempt amount
                        ' already granted earlier in the year.
                        Dim conc As CLS_CONCEPTO = miCONCEPTOSANUALES("EX21")
                        Dim DiferenciaUMA As Double
                        'Se reinicia el acumulado anual si estamos en la Enero del siguiente año.
                        If miPERIODO.IsAnioInicio Then
                            ' In the year's first period the accumulation is ignored, so the full
                            ' cap is available.
                            DiferenciaUMA = UMA_temporal
                        Else
                            ' Comparing the trimmed string forms makes an accumulation exactly
                            ' equal to the cap leave no exempt room.
                            If UMA_temporal.ToString.Trim = conc.AcumuladoAnual.ToString.Trim Then
                                DiferenciaUMA = 0.0
                            Else
                                ' Remaining room, e.g. cap 1500 with 1000 already accumulated
                                ' leaves 500.
                                DiferenciaUMA = UMA_temporal - conc.AcumuladoAnual
                            End If
                        End If
                        ' An accumulation above the cap would give negative room, so it is clamped
                        ' to zero.
                        If DiferenciaUMA < 0.0 Then DiferenciaUMA = 0.0
                        ' With more room than the premium, the whole premium is exempt and Gravado
                        ' ends at 0.
                        If DiferenciaUMA > Conceptos("21").Total Then
                            Conceptos("EX21").Total = Conceptos("21").Total
                            Conceptos("21").Exento = Conceptos("21").Total
                            Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                        ElseIf DiferenciaUMA > 0.0 Then
                            Conceptos("EX21").Total = DiferenciaUMA
                            Conceptos("21").Exento = DiferenciaUMA
                            Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                        ElseIf DiferenciaUMA = 0.0 Then
                            Conceptos("EX21").Total = 0.0
                            Conceptos("21").Exento = 0.0
                            Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                        End If
                    Else
                        ' Without annual data the cap applies to this period alone. A zero or
                        ' negative total falls to the Else branch and is copied as exempt.
                        If UMA_temporal < Conceptos("21").Total And Conceptos("21").Total > 0.0 Then
                            Conceptos("EX21").Total = UMA_temporal
                            Conceptos("21").Exento = UMA_temporal
                            Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                        Else
                            Conceptos("EX21").Total = Conceptos("21").Total
                            Conceptos("21").Exento = Conceptos("21").Total
                            Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                        End If
                    End If
                End If
                ' EXEN accumulates the exempt amount, so this must run only once per calculation
                ' of the collection.
                Conceptos("EXEN").Total += Conceptos("EX21").Total
            End With
        Catch ex As Exception
            ' Errors are shown and then passed on to the caller, so the calculation does not go on
            ' with totals left part set.
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
            ' Rethrowing keeps the original stack trace and stops the caller, unlike the other
            ' functions here, which only show the message.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Captured vacation premium, fully taxable and added to PGR1. With Cap1 and Cap2 both set, the
    ''' total is Cap1 days times daily salary times Cap2 percent (6 days * 400 * 25/100 = 600);
    ''' otherwise Cap3 is a flat amount.
    ''' </summary>
    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                       , ByVal mPERIODO As CLS_PERIODO _
                                                       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS ' PAso la collecion a conectos temporal
                Dim miTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR ' Paso el trabajador a una variable temporal

                ' If the concept is not captured, or is captured with all inputs zero, Total keeps
                ' its incoming value, and that value is still added to PGR1 below.
                If Conceptos("21A").Capturado Then
                    If Conceptos("21A").Cap1 <> 0.0 AndAlso
                Conceptos("21A").Cap2 <> 0.0 Then
                        Conceptos("21A").Total = Conceptos("21A").Cap1 * miTRABAJADOR.SueldoDiario * (Conceptos("21A").Cap2 / 100)
                    ElseIf Conceptos("21A").Cap3 <> 0.0 Then
                        Conceptos("21A").Total = Conceptos("21A").Cap3
                    End If
                End If
                ' The total is added to PGR1 even when nothing was captured, so a stale Total is
                ' counted again.
                Conceptos("PGR1").Total += Conceptos("21A").Total
                Conceptos("21A").Exento = 0.0
                Conceptos("21A").Gravado = Conceptos("21A").Total - Conceptos("21A").Exento
            End With
        Catch ex As Exception
            ' The exception is shown and swallowed, so the caller goes on with whatever totals
            ' were already set before the failure.
            MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first nonzero of Cap1, Cap2, Cap3 becomes the total, checked in that order; if all are
    ''' zero, Total keeps its prior value. The total is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                           , ByVal mPERIODO As CLS_PERIODO _
                                                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS ' PAso la collecion a conectos temporal

                If Conceptos("22").Cap1 <> 0.0 Then
                    Conceptos("22").Total = Conceptos("22").Cap1
                ElseIf Conceptos("22").Cap2 <> 0.0 Then
                    Conceptos("22").Total = Conceptos("22").Cap2
                ElseIf Conceptos("22").Cap3 <> 0.0 Then
                    Conceptos("22").Total = Conceptos("22").Cap3
                End If
                Conceptos("PGR1").Total += Conceptos("22").Total
                Conceptos("22").Exento = 0.0
                Conceptos("22").Gravado = Conceptos("22").Total - Conceptos("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same first-nonzero capture rule as concept 22, fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_23_OTRAS_PERCEPCIONES_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                             , ByVal mPERIODO As CLS_PERIODO _
                                                             , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS ' PAso la collecion a conectos temporal

                If Conceptos("23").Cap1 <> 0.0 Then
                    Conceptos("23").Total = Conceptos("23").Cap1
                ElseIf Conceptos("23").Cap2 <> 0.0 Then
                    Conceptos("23").Total = Conceptos("23").Cap2
                ElseIf Conceptos("23").Cap3 <> 0.0 Then
                    Conceptos("23").Total = Conceptos("23").Cap3
                End If
                Conceptos("PGR1").Total += Conceptos("23").Total
                Conceptos("23").Exento = 0.0
                Conceptos("23").Gravado = Conceptos("23").Total - Conceptos("23").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_OTRAS_PERCEPCIONES_F_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same first-nonzero capture rule, fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_24_LIDER_DE_SERVICIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                         , ByVal mPERIODO As CLS_PERIODO _
                                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS ' PAso la collecion a conectos temporal

                If Conceptos("24").Cap1 <> 0.0 Then
                    Conceptos("24").Total = Conceptos("24").Cap1
                ElseIf Conceptos("24").Cap2 <> 0.0 Then
                    Conceptos("24").Total = Conceptos("24").Cap2
                ElseIf Conceptos("24").Cap3 <> 0.0 Then
                    Conceptos("24").Total = Conceptos("24").Cap3
                End If
                Conceptos("PGR1").Total += Conceptos("24").Total
                Conceptos("24").Exento = 0.0
                Conceptos("24").Gravado = Conceptos("24").Total - Conceptos("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_LIDER_DE_SERVICIO_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Uses the same first-nonzero capture rule, fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_24A_LIDER_DE_CALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                         , ByVal mPERIODO As CLS_PERIODO _
                                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS ' PAso la collecion a conectos temporal

                If Conceptos("24A").Cap1 <> 0.0 Then
                    Conceptos("24A").Total = Conceptos("24A").Cap1
                ElseIf Conceptos("24A").Cap2 <> 0.0 Then
                    Conceptos("24A").Total = Conceptos("24A").Cap2
                ElseIf Conceptos("24A").Cap3 <> 0.0 Then
                    Conceptos("24A").Total = Conceptos("24A").Cap3
                End If
                Conceptos("PGR1").Total += Conceptos("24A").Total
                Conceptos("24A").Exento = 0.0
                Conceptos("24A").Gravado = Conceptos("24A").Total - Conceptos("24A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24A_LIDER_DE_CALIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fully exempt concept. A captured Cap1 sets the total, which is mirrored into EX25. Neither
    ''' is added to PGR1 or EXEN here.
    ''' </summary>
    Public Function p_25_AYUDA_FUNERARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                         , ByVal mPERIODO As CLS_PERIODO _
                                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS ' PAso la collecion a conectos temporal

                If Conceptos("25").Capturado Then
                    Conceptos("25").Total = Conceptos("25").Cap1
                End If
                Conceptos("25").Exento = Conceptos("25").Total
                Conceptos("25").Gravado = 0.0
                Conceptos("EX25").Total = Conceptos("25").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_25_AYUDA_FUNERARIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same first-nonzero capture rule, fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                 , ByVal mPERIODO As CLS_PERIODO _
                                                 , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS ' PAso la collecion a conectos temporal
                If Conceptos("27").Cap1 <> 0.0 Then
                    Conceptos("27").Total = Conceptos("27").Cap1
                ElseIf Conceptos("27").Cap2 <> 0.0 Then
                    Conceptos("27").Total = Conceptos("27").Cap2
                ElseIf Conceptos("27").Cap3 <> 0.0 Then
                    Conceptos("27").Total = Conceptos("27").Cap3
                End If
                Conceptos("PGR1").Total += Conceptos("27").Total
                Conceptos("27").Exento = 0.0
                Conceptos("27").Gravado = Conceptos("27").Total - Conceptos("27").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fully exempt concept taken from a captured Cap1. It has no EX counterpart and no aggregate
    ''' is updated.
    ''' </summary>
    Public Function p_28I_Concepto28I_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                 , ByVal mPERIODO As CLS_PERIODO _
                                                 , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS ' PAso la collecion a conectos temporal

                If Conceptos("28I").Capturado Then
                    Conceptos("28I").Total = Conceptos("28I").Cap1
                End If
                Conceptos("28I").Exento = Conceptos("28I").Total
                Conceptos("28I").Gravado = 0.0
            End With
        Catch ex As Exception
            MessageBox.Show("p_28I_Concepto28I_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same first-nonzero capture rule, fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                               , ByVal mPERIODO As CLS_PERIODO _
                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS ' PAso la collecion a conectos temporal

                If Conceptos("29").Cap1 <> 0.0 Then
                    Conceptos("29").Total = Conceptos("29").Cap1
                ElseIf Conceptos("29").Cap2 <> 0.0 Then
                    Conceptos("29").Total = Conceptos("29").Cap2
                ElseIf Conceptos("29").Cap3 <> 0.0 Then
                    Conceptos("29").Total = Conceptos("29").Cap3
                End If
                Conceptos("PGR1").Total += Conceptos("29").Total
                Conceptos("29").Exento = 0.0
                Conceptos("29").Gravado = Conceptos("29").Total - Conceptos("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

    'Parametro nuevo se agrega el mANUALES
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                             , ByVal mPERIODO As CLS_PERIODO _
                             , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                             , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Year-end bonus. Cap1 is a number of days times daily salary, with Cap2 as a flat amount
        ' when captured. The exempt cap of 30 days is reduced by EX30's annual accumulation, and
        ' the excess goes to PGR2. mANUALES is read without a Nothing check, so a missing annual
        ' collection raises an error that is caught and shown.
        Try
            ' Captured: Cap1 days times salary, else Cap2 flat, else zero. Not captured: Cap1
            ' times salary is still used, so Cap1 must hold the days.
            If mCONCEPTOS("30").Capturado Then
                If mCONCEPTOS("30").Cap1 <> 0.0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS("30").Cap2 <> 0.0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                Else
                    mCONCEPTOS("30").Total = 0.0
                End If
            Else
                mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If


            ' The cap is 30 days of UMA or minimum wage, e.g. UMA_Diario 100 gives 3000.
            Dim AccountforEXEN30 As Double = IIf(mCONCEPTOS("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            'PROGAMADO EL JUEVES 29 DE MARZO DE 2018

            If CStr(AccountforEXEN30) = CStr(mANUALES("EX30").AcumuladoAnual) Then
                ' Equal string forms mean the annual exempt amount has already reached the cap.
                AccountforEXEN30 = 0.0
            Else
                ' Remaining room, e.g. 3000 - 1000 = 2000. Unlike concept 21, there is no reset
                ' for the first period of the year.
                AccountforEXEN30 = AccountforEXEN30 - mANUALES("EX30").AcumuladoAnual
            End If
            ' A negative room, from an accumulation above the cap, becomes zero.
            AccountforEXEN30 = IIf(AccountforEXEN30 <= 0.0, 0, AccountforEXEN30)

            ' Example: total 5000 with room 2000 gives EX30 2000, Gravado 3000, and 3000 added to
            ' PGR2.
            If mCONCEPTOS("30").Total > AccountforEXEN30 Then
                mCONCEPTOS("EX30").Total = AccountforEXEN30
                mCONCEPTOS("PGR2").Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total
                mCONCEPTOS("30").Exento = AccountforEXEN30
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            Else
                ' A total within the room is wholly exempt, and PGR2 receives zero.
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                mCONCEPTOS("PGR2").Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total
                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Profit-sharing payment. A captured concept takes the first nonzero Cap, or zero; an
    ''' uncaptured concept keeps its incoming Total. The exempt part is capped at 15 days per call
    ''' with no annual accumulation, and the excess is added to PGR3.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                 , ByVal mPERIODO As CLS_PERIODO _
                                 , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS ' PAso la collecion a conectos temporal

                If Conceptos("31").Capturado Then
                    If Conceptos("31").Cap1 <> 0.0 Then
                        Conceptos("31").Total = Conceptos("31").Cap1
                    ElseIf Conceptos("31").Cap2 <> 0.0 Then
                        Conceptos("31").Total = Conceptos("31").Cap2
                    ElseIf Conceptos("31").Cap3 <> 0.0 Then
                        Conceptos("31").Total = Conceptos("31").Cap3
                    Else
                        Conceptos("31").Total = 0.0
                    End If
                End If

                ' Cap of 15 days of UMA or minimum wage, e.g. 1500 with UMA_Diario 100.
                Dim AccountforEXEN31 As Double = IIf(Conceptos("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                ' Se pasa a config de conceptos el setup de la uma.

                If Conceptos("31").Total > AccountforEXEN31 Then
                    Conceptos("EX31").Total = AccountforEXEN31
                    ' Example: total 2000 with cap 1500 gives 1500 exempt and 500 added to PGR3.
                    Conceptos("PGR3").Total += Conceptos("31").Total - Conceptos("EX31").Total
                    Conceptos("31").Exento = AccountforEXEN31
                    Conceptos("31").Gravado = Conceptos("31").Total - Conceptos("31").Exento
                Else
                    ' A total at or under the cap is fully exempt, and PGR3 receives zero.
                    Conceptos("EX31").Total = Conceptos("31").Total
                    Conceptos("PGR3").Total += Conceptos("31").Total - Conceptos("EX31").Total
                    Conceptos("31").Exento = Conceptos("31").Total
                    Conceptos("31").Gravado = Conceptos("31").Total - Conceptos("31").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same first-nonzero capture rule, fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                          , ByVal mPERIODO As CLS_PERIODO _
                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS ' PAso la collecion a conectos temporal
                If Conceptos("31A").Cap1 <> 0.0 Then
                    Conceptos("31A").Total = Conceptos("31A").Cap1
                ElseIf Conceptos("31A").Cap2 <> 0.0 Then
                    Conceptos("31A").Total = Conceptos("31A").Cap2
                ElseIf Conceptos("31A").Cap3 <> 0.0 Then
                    Conceptos("31A").Total = Conceptos("31A").Cap3
                End If
                Conceptos("PGR1").Total += Conceptos("31A").Total
                Conceptos("31A").Exento = 0.0
                Conceptos("31A").Gravado = Conceptos("31A").Total - Conceptos("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Uses the same first-nonzero capture rule, fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                             , ByVal mPERIODO As CLS_PERIODO _
                                             , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS ' PAso la collecion a conectos temporal

                If Conceptos("31B").Cap1 <> 0.0 Then
                    Conceptos("31B").Total = Conceptos("31B").Cap1
                ElseIf Conceptos("31B").Cap2 <> 0.0 Then
                    Conceptos("31B").Total = Conceptos("31B").Cap2
                ElseIf Conceptos("31B").Cap3 <> 0.0 Then
                    Conceptos("31B").Total = Conceptos("31B").Cap3
                End If
                Conceptos("PGR1").Total += Conceptos("31B").Total
                Conceptos("31B").Exento = 0.0
                Conceptos("31B").Gravado = Conceptos("31B").Total - Conceptos("31B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31B_GARANTIA_PTU_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured Cap1 becomes the total, fully taxable, but it is not added to any aggregate
    ''' concept.
    ''' </summary>
    Public Function p_31C_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                               , ByVal mPERIODO As CLS_PERIODO _
                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS ' PAso la collecion a conectos temporal
                'CONCEPTO 31C CAPTURADO PARA EL UNICO TOTAL
                If Conceptos("31C").Capturado Then Conceptos("31C").Total = Conceptos("31C").Cap1

                Conceptos("31C").Exento = 0.0
                Conceptos("31C").Gravado = Conceptos("31C").Total - Conceptos("31C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31C_COMPENSACION_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only sets Total from a captured Cap1; Exento, Gravado and the aggregates are left as they
    ''' were.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                          , ByVal mPERIODO As CLS_PERIODO _
                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS ' PAso la collecion a conectos temporal
                'CONCEPTO 32B CAPTURADO PARA EL UNICO TOTAL
                If Conceptos("32B").Capturado Then Conceptos("32B").Total = Conceptos("32B").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function


#End Region

End Class
