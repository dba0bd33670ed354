' Computes the perception concepts keyed "20" through "27" for one worker and one period. Each
' function writes Total, Exento and Gravado onto items of a shared concept collection, and most
' also add Total into accumulators such as "PGR1" and "EXEN". Inputs are captured values
' (Capturado, Cap1 to Cap3), worker data (SueldoDiario, f_vaca, f_pvaca) and global settings in
' gPARAMS02. Every function catches its own exceptions and shows them in a message box instead of
' rethrowing. Order matters: 20A writes "21" Cap1 and sets it as captured, and the proportional
' prima reads the "20" and "20A" totals, so the vacation concepts must run before "21".
' p_21_PRIMA_VACACIONAL_ picks the proportional, anniversary or captured variant, and each variant
' splits the amount against a cap of 15 daily UMA or minimum wages.
Partial Public Class CLS_RENBERO_CV
    Implements I_FORMULARIO

#Region "ENTRADAS"
    '  '20	VACACIONES		                      (E)	
    '  '21	PRIMA VACACIONAL	                  (E)	
    ''20	 VACACIONES 	PGR1	EXEN 	Importa directo de captura
    Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Vacation pay. A captured Cap1 is a day count paid at SueldoDiario. A captured zero Cap1
        ' falls back to Cap2 as a fixed amount. With no capture, the days already in DVAC are
        ' used. If there is no capture and DVAC is zero, Total keeps whatever it held before.
        Try
            With mCONCEPTOS
                'si fue capturada 
                If .Item("20").Capturado Then
                    ' Example: Cap1 = 6 days and SueldoDiario = 500 give Total 3000, and DVAC Cap1
                    ' is set to 6 so the vacation-day count follows the captured value.
                    If .Item("20").Cap1 <> 0 Then
                        .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20").Cap1
                    Else
                        .Item("20").Total = .Item("20").Cap2
                    End If
                ' The DVAC day count is copied back into Cap1. The proportional prima later adds
                ' "20" Cap1 to "20A" Cap1 to record the days it paid on.
                ElseIf .Item("DVAC").Total > 0 Then
                    .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                    .Item("20").Cap1 = .Item("DVAC").Total
                End If

                ' PGR1 is accumulated on every call, including when Total is zero. Running this
                ' twice on the same collection adds the amount twice.
                .Item("PGR1").Total += .Item("20").Total
                ' The whole vacation amount is booked as Gravado.
                .Item("20").Exento = 0
                .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''20A	 VACACIONES PROPORCIONAL AL TIEMPO EFECTIVAMENTE LABORADO EN LA NÓMINA......	PGR1	EXEN
    Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '14/09/2019 p_20A_VacacionesProporcionNom
        Dim mDatos As DataRow()
        ' Proportional vacation. The seniority row gives a yearly vacation-day count, which
        ' becomes a daily factor (days / 365). That factor is paid over the nomina and pending
        ' days at SueldoDiario. The same factor is written into "21" Cap1, and "21" is marked
        ' captured.
        Dim mAntig As Integer
        Dim mConcVac As Double
        ' The extra day stays 0 unless every condition tested below holds.
        Dim mFinMesBis As Integer = 0
        Dim mDiasMes As Integer
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' Day count of the month in which the period starts. Only a 31-day month
                        ' can add the extra day.
                        mDiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        ' The extra day applies only when the month has 31 days, the period
                        ' category starts with "Q", the period closes the month, the worker type
                        ' starts with "C", and PagoConfianza is set. VB And evaluates every
                        ' operand, not stopping at the first False.
                        If mDiasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                            mFinMesBis = 1
                        End If
                        ' Completed years of service plus one, so the first year of service is 1.
                        mAntig = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                        ' Matches CLAVE_FACTOR to the trimmed worker type and antiguedad to the
                        ' seniority year. Only the first returned row is read.
                        mDatos = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' " & _
                                                         "AND antiguedad = '" & mAntig & "'")
                        ' With no matching row the factor stays 0, so the 20A total and the "21"
                        ' Cap1 written below are both 0.
                        mConcVac = 0
                        If mDatos.Length > 0 Then
                            Dim Dias_Vac As Integer = mDatos(0)!dias_vacaciones
                            Dim Prima_Dominical As Double = mDatos(0)!porcentaje_prima

                            ' The division yields a Double even though Dias_Vac is Integer.
                            ' Example: 12 days gives a factor of about 0.032877.
                            mConcVac = (Dias_Vac / 365)
                        End If
                    End With
                End With
                ' Marking "21" as captured with Cap1 = factor makes p_21_PRIMA_VACACIONAL_ take
                ' its captured branch. That branch multiplies this factor by SueldoDiario and
                ' f_pvaca / 100.
                .Item("21").Cap1 = mConcVac
                .Item("21").Capturado = True
                .Item("20A").Cap1 = mConcVac
                ' Example: factor 12/365, DNOM 15, DPEND 0, one extra day and SueldoDiario 365
                ' give 12/365 × 16 × 365 = 192.
                .Item("20A").Total = (mConcVac * (.Item("DNOM").Total + .Item("DPEND").Total + mFinMesBis) * mTRABAJADOR.SueldoDiario)

                ' All of 20A is Gravado. Unlike concept 20, nothing is added to PGR1 here.
                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total
            End With


        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function

    '  '21	PRIMA VACACIONAL
    'PRIMA VACACIONAL	20 pct ó 25 pct
    'Es por el numero de años de antiguedad
    Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        '20/09/2023 p_21_PRIMA_VACACIONAL_
        Try
            ' The exemption cap is 15 daily UMA when Exento_UMA is set, otherwise 15 daily
            ' SalarioMinimoDf. IIf evaluates both products before choosing. Example: a daily UMA
            ' of 100 gives a cap of 1500.
            Dim mUMA15 As Double = IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            'si fue capturada 
            If mCONCEPTOS.Item("21").Capturado Then
                '14/09/2019 si fue capturada 
                If mCONCEPTOS.Item("21").Cap1 <> 0 Then
                    ' Captured Cap1 is a day count (or the factor written by 20A). Example: 12 ×
                    ' 500 × 25 / 100 = 1500.
                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                ElseIf mCONCEPTOS.Item("21").Cap2 <> 0 Then
                    ' Cap2 is taken as a ready amount. With neither Cap1 nor Cap2, the prima is
                    ' zero.
                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap2
                Else
                    mCONCEPTOS.Item("21").Total = 0
                End If

                ' EX21 is reset first. When Total is zero only EX21 changes, and the Exento and
                ' Gravado of "21" keep their previous values.
                mCONCEPTOS.Item("EX21").Total = 0
                If mCONCEPTOS.Item("21").Total <> 0 Then
                    ' Below the cap the whole amount is exempt. At or above it the exempt part
                    ' equals the cap and the rest is Gravado. Example: Total 2000 and cap 1500
                    ' give Exento 1500 and Gravado 500.
                    If mUMA15 > mCONCEPTOS.Item("21").Total Then
                        mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                        mCONCEPTOS.Item("PGR1").Total += (mCONCEPTOS.Item("21").Total - mUMA15)
                        mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                    Else
                        mCONCEPTOS.Item("EX21").Total = mUMA15
                        mCONCEPTOS.Item("21").Exento = mUMA15
                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                    End If
                End If
            Else
                ' Not captured: company "003" with CategoriaFactor "C" uses the anniversary
                ' method. Other companies choose by TipoPrimaVacacional: "P" proportional, "A"
                ' anniversary, "C" captured. Any other value, or company "003" with another
                ' category, leaves "21" untouched here.
                If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                End If
                If mTRABAJADOR.ClaveCompania.Trim <> "003" Then
                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                        p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional prima vacacional. The amount comes from a capture or from a percentage of
    ''' vacation pay. The exempt part is limited by the yearly remainder when an annual collection
    ''' is given, otherwise by the per-period cap. EX21 is then added to EXEN.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        '30/09/2014 p_21_PRIMA_VACACIONAL_PROPORCIONAL_
        Try
            Dim mUMA20 As Double = IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            Dim mExentoAnual As Double

            'si fue capturada 
            If mCONCEPTOS.Item("21").Capturado Then
                ' Capture modes in priority order: Cap1 as days at SueldoDiario and f_pvaca, Cap2
                ' as an amount, Cap3 as a percentage of the 20 plus 20A totals. Example: Cap3 25
                ' on 3000 + 192 gives 798.
                If mCONCEPTOS.Item("21").Cap1 <> 0 Then
                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                ElseIf mCONCEPTOS.Item("21").Cap2 <> 0 Then
                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap2
                ElseIf mCONCEPTOS.Item("21").Cap3 <> 0 Then
                    mCONCEPTOS.Item("21").Total = (mCONCEPTOS.Item("20").Total + mCONCEPTOS.Item("20A").Total) * (mCONCEPTOS.Item("21").Cap3 / 100)
                Else
                    mCONCEPTOS.Item("21").Total = 0
                End If
            Else
                ' Not captured: f_pvaca percent of the vacation pay already computed for "20" and
                ' "20A". Both must have run on this collection first. Cap1 records their combined
                ' days or factor.
                mCONCEPTOS.Item("21").Total = (mCONCEPTOS.Item("20").Total + mCONCEPTOS.Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                mCONCEPTOS.Item("21").Cap1 = mCONCEPTOS.Item("20").Cap1 + mCONCEPTOS.Item("20A").Cap1
            End If

            '11/12/2014 R00005 calculo de exento anual
            If Not mCONCEPTOSANUALES Is Nothing Then
                ' Remaining yearly exemption. In the first period of the year it is the full cap.
                ' Otherwise it is the cap minus the EX21 AcumuladoAnual.
                With mPERIODO
                    With mCONCEPTOSANUALES.Item("EX21")
                        If mPERIODO.IsAnioInicio Then
                            mExentoAnual = mUMA20
                        Else
                            'si el exento es igual a lo arrastrado no quiere decir que se utilizo este campo.
                            If mUMA20.ToString = .AcumuladoAnual.ToString Then
                                ' The comparison is on string forms, so only values with identical
                                ' text count as equal. Example: cap 1500 with 600 accumulated
                                ' leaves 900, and an accumulated 1500 leaves 0.
                                mExentoAnual = 0
                            Else
                                mExentoAnual = mUMA20 - .AcumuladoAnual
                            End If
                        End If
                        If mExentoAnual < 0 Then
                            ' Example: an accumulated 1800 against a 1500 cap gives -300, which is
                            ' clamped to 0.
                            mExentoAnual = 0
                        End If
                    End With
                End With

                ' Split against the remainder. With 900 remaining, a total of 700 is fully exempt,
                ' while 1200 gives Exento 900 and Gravado 300. A remainder of 0 makes everything
                ' Gravado.
                If mExentoAnual > mCONCEPTOS.Item("21").Total Then
                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                ElseIf mExentoAnual > 0 Then
                    mCONCEPTOS.Item("EX21").Total = mExentoAnual
                    mCONCEPTOS.Item("21").Exento = mExentoAnual
                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                Else
                    mCONCEPTOS.Item("EX21").Total = 0
                    mCONCEPTOS.Item("21").Exento = 0
                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                End If
            Else
                ' With no annual collection only the per-period cap applies. The whole amount is
                ' exempt only when it is non-negative and below the cap.
                If mUMA20 > mCONCEPTOS.Item("21").Total And mCONCEPTOS.Item("21").Total >= 0 Then
                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                    mCONCEPTOS.Item("PGR1").Total += (mCONCEPTOS.Item("21").Total - mUMA20)
                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                Else
                    mCONCEPTOS.Item("EX21").Total = mUMA20
                    mCONCEPTOS.Item("21").Exento = mUMA20
                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                End If
            End If
            'sumatoria del exento.
            mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Anniversary prima vacacional. The full f_vaca days are paid at SueldoDiario and f_pvaca
    ''' percent, but only in the window that contains the worker's anniversary in the Ejercicio
    ''' year. Outside that window Total is not recomputed, yet EX21 is still added to EXEN.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        '30/09/2014 p_21_PRIMA_VACACIONAL_ANIVERSARIO_
        Try
            Dim mAniversario As Integer = 0
            Dim mAntiguedadAnios As Integer = 0
            Dim mUMA20 As Double
            Dim mExentoAnual As Double
            Dim mExentoMensual As Double
            Dim mFechaIngreso As Date
            Dim mFI As Integer
            Dim mFechaIni As Date, mFechaFin As Date
            Dim mFechaQ As Date
            Dim mVacaciones As Integer = 0
            Dim mPVacaciones As Integer = 0
            Dim mFechaQString As String
            Dim mAplicaVacaFAniv As Boolean = False

            ' Company "003" with CategoriaFactor "S" is handed to the proportional method, which
            ' does its own EXEN accumulation.
            If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor = "S" Then
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
            Else
                '27	CALCULO EXENTO ANUAL
                mUMA20 = IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                'ingreso del trabajador
                mFechaIngreso = IIf(mTRABAJADOR.FechaIngreso = #12:00:00 AM#, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                'Si es febrero resta un dia para calcular a Feb 28 no a Mar 01
                If Not mPERIODO.IsBisiesto And mFechaIngreso.Day.ToString = "29" And mFechaIngreso.Month.ToString = "2" Then
                    ' Without this shift, building and parsing "29/2/year" below would throw for a
                    ' non-leap Ejercicio.
                    mFechaIngreso = mFechaIngreso.AddDays(-1)
                End If
                'Crear fecha de aniversario en el ejercicio
                mFechaQString = mFechaIngreso.Day.ToString & "/" & mFechaIngreso.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim
                'Fecha inicial y final del periodo
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then mFechaIni = mPERIODO.FechaInicial : mFechaFin = mPERIODO.FechaFinal : mAplicaVacaFAniv = True
                'Inicio o fin de mes
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    ' For "IM" and "FM" the window is the whole accumulation month, from day 1 to
                    ' Dias_Mes. "PA" uses the period's own dates and always applies. With any
                    ' other frequency the flag stays False and nothing is paid. Dates here and
                    ' below are built as day/month/year text and parsed by the current culture.
                    mFechaIni = "1/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio : mFechaFin = mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                    ' "IM" pays only in the period that opens the month, and "FM" only in the
                    ' period that closes it.
                    If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then mAplicaVacaFAniv = True
                    If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then mAplicaVacaFAniv = True
                End If
                ' f_vaca is the vacation-day count and f_pvaca the prima percentage. Both are held
                ' as Integer.
                mVacaciones = mTRABAJADOR.f_vaca
                mPVacaciones = mTRABAJADOR.f_pvaca

                ' Pays only when the frequency allows it, the hire date precedes the window start,
                ' and the anniversary falls inside the window. Example with "PA": period 1–15
                ' March, hire 10 March of an earlier year, f_vaca 14, SueldoDiario 500 and f_pvaca
                ' 25 give Total 1750 and Cap1 14.
                If mAplicaVacaFAniv And (mFechaIngreso < mFechaIni) And mFechaIni <= CDate(mFechaQString) And mFechaFin >= CDate(mFechaQString) Then
                    mAntiguedadAnios = CDbl(Decimal.Truncate((DateDiff(DateInterval.Day, mFechaIngreso, mPERIODO.FechaInicial.AddMonths(-2)) / 365)))

                    mCONCEPTOS.Item("21").Total = mVacaciones * mTRABAJADOR.SueldoDiario * (mPVacaciones / 100)
                    mCONCEPTOS.Item("21").Cap1 = mVacaciones

                    'Asignar segundo campo para los casos en que se aplique desde el ingreso
                    If mTRABAJADOR.ClaveCompania.Trim = "009" Then
                        ' For company "009", Cap3 keeps a daily share of the anniversary amount
                        ' (Total / 365), and Total is then rebuilt as that share times Dif_DiasI.
                        mCONCEPTOS.Item("21").Cap3 = mCONCEPTOS.Item("21").Total / 365

                        Dim Dif_DiasI As Integer = DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(mFechaIngreso.Day.ToString & "/" & _
                                                mFechaIngreso.Month.ToString & "/" & Date.Now.Year)) And _
                                                (mPERIODO.FechaFinal >= CDate(mFechaIngreso.Day.ToString & "/" & _
                                                mFechaIngreso.Month.ToString & "/" & Date.Now.Year))
                        mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap3 * Dif_DiasI

                    End If

                    'Revisar aplicar exento anual
                    'si lo arrastrado es igual al campo exentoanual quiere decir que no se uso, ya que el exento anual es fijo y siempre se arrastra el mismo valor actualizado a pesos al tipo de cambio actual.
                    If Not mCONCEPTOSANUALES Is Nothing Then
                        ' The remaining yearly exemption follows the same rules as the
                        ' proportional method: full cap at year start, otherwise the cap minus the
                        ' accumulated EX21, with text-equal values giving 0 and negatives clamped
                        ' to 0.
                        Dim mCONCEPTOEXENTOANUAL As CLS_CONCEPTO

                        mCONCEPTOEXENTOANUAL = mCONCEPTOSANUALES.Item("EX21")
                        With mPERIODO
                            If .IsAnioInicio Then
                                mExentoAnual = mUMA20
                            Else
                                If mUMA20.ToString.Trim = mCONCEPTOEXENTOANUAL.AcumuladoAnual.ToString.Trim Then
                                    mExentoAnual = 0
                                Else
                                    mExentoAnual = mUMA20 - mCONCEPTOEXENTOANUAL.AcumuladoAnual
                                End If
                            End If
                            If mExentoAnual < 0 Then : mExentoAnual = 0 : End If
                        End With

                        ' Split against the remainder. Totals below it are fully exempt, a
                        ' positive remainder caps Exento, and a zero remainder makes everything
                        ' Gravado.
                        If mExentoAnual > mCONCEPTOS.Item("21").Total Then
                            mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                            mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                        ElseIf mExentoAnual > 0 Then
                            mCONCEPTOS.Item("EX21").Total = mExentoAnual
                            mCONCEPTOS.Item("21").Exento = mExentoAnual
                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                        ElseIf mExentoAnual = 0 Then
                            mCONCEPTOS.Item("EX21").Total = 0
                            mCONCEPTOS.Item("21").Exento = 0
                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                        End If
                    Else
                        ' With no annual collection only the per-period cap applies. The whole
                        ' amount is exempt only when it is non-negative and below the cap.
                        If mUMA20 > mCONCEPTOS.Item("21").Total And mCONCEPTOS.Item("21").Total >= 0 Then
                            mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                            mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                        Else
                            mCONCEPTOS.Item("EX21").Total = mUMA20
                            mCONCEPTOS.Item("PGR1").Total += (mCONCEPTOS.Item("21").Total - mUMA20)
                            mCONCEPTOS.Item("21").Exento = mUMA20
                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                        End If
                    End If
                End If
                'sumatoria del exento.
                mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX21").Total

            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured prima vacacional. Total is recomputed only when "21" is captured, so an uncaptured
    ''' concept keeps its prior Total. The exemption split and the EXEN accumulation run in both
    ''' cases.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        '30/09/2014 p_21_PRIMA_VACACIONAL_CAPTURADA_
        Try
            Dim mUMA20 As Double = IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            Dim mExentoAnual As Double

            If mCONCEPTOS.Item("21").Capturado Then
                If mCONCEPTOS.Item("21").Cap1 <> 0 Then
                    ' The rate used is stored in Cap2, replacing any captured Cap2. Example: Cap1
                    ' 10, SueldoDiario 400 and f_pvaca 25 give 1000.
                    mCONCEPTOS.Item("21").Cap2 = mTRABAJADOR.f_pvaca
                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mCONCEPTOS.Item("21").Cap2 / 100)
                Else
                    ' With a zero Cap1, Cap3 is the ready amount.
                    mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap3
                End If
            End If

            ' The remaining yearly exemption is the cap minus the accumulated EX21, or the full
            ' cap in the year's first period. There is no text comparison here, but equal values
            ' still give 0 by subtraction, and negatives are clamped.
            If Not mCONCEPTOSANUALES Is Nothing Then
                With mPERIODO
                    'obtiene saldo anterior de EXENTO ANUAL
                    With mCONCEPTOSANUALES.Item("EX21")
                        If mPERIODO.IsAnioInicio Then
                            mExentoAnual = mUMA20
                        Else
                            mExentoAnual = mUMA20 - .AcumuladoAnual
                        End If
                    End With
                    If mExentoAnual < 0 Then : mExentoAnual = 0 : End If
                End With

                ' Same three-way split as the other variants. Totals below the remainder are fully
                ' exempt, a positive remainder caps Exento, and otherwise all is Gravado.
                If mExentoAnual > mCONCEPTOS.Item("21").Total Then
                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                Else
                    If mExentoAnual > 0 Then
                        mCONCEPTOS.Item("EX21").Total = mExentoAnual
                        mCONCEPTOS.Item("21").Exento = mExentoAnual
                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                    Else
                        mCONCEPTOS.Item("EX21").Total = 0
                        mCONCEPTOS.Item("21").Exento = 0
                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                    End If
                End If
            Else
                ' Without an annual collection, the whole amount is exempt only when it is
                ' strictly positive and below the per-period cap.
                If mUMA20 > mCONCEPTOS.Item("21").Total And mCONCEPTOS.Item("21").Total > 0 Then
                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                    mCONCEPTOS.Item("PGR1").Total += (mCONCEPTOS.Item("21").Total - mUMA20)
                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                Else
                    mCONCEPTOS.Item("EX21").Total = mUMA20
                    mCONCEPTOS.Item("21").Exento = mUMA20
                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                End If
            End If

            'sumatoria del exento.
            mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    '  '21A	P.VACACION.EJER.ANT.	PGR1	EXEN	Importa directo de mCONCEPTOS
    Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '30/09/2014 p_21A_P_VACACION_EJER_ANT_
        Try
            'SI FUE CAPTURADA 
            With mCONCEPTOS
                ' A captured Cap1 is taken as the amount directly. Without capture, Total keeps
                ' its existing value, which is still added to PGR1 and booked entirely as Gravado.
                If .Item("21A").Capturado Then
                    .Item("21A").Total = .Item("21A").Cap1
                End If
                .Item("PGR1").Total += .Item("21A").Total

                .Item("21A").Exento = 0

                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function

    '  '22	PREMIO X PRODUCTIVIDAD	                  PGR1	EXT	Importa directo de captura
    Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '30/09/2014 p_22_PREMIOxPRODUCTIVIDAD_
        Try
            'SI FUE CAPTURADA 
            With mCONCEPTOS
                ' Takes the first non-zero of Cap1, Cap2 and Cap3 without checking Capturado.
                ' Example: Cap1 0 and Cap2 800 give 800. All zeros leave Total unchanged.
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If

                '"FORMULA"	"SALDO"
                .Item("PGR1").Total += .Item("22").Total
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    '  '23	GRATIFICACION_10_MAYO	PGR1	EXEN	Importa directo de captura
    Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '30/09/2014 p_23_GRATIFICACION_10_MAYO_
        Try
            With mCONCEPTOS
                'SI FUE CAPTURADA 
                If .Item("23").Capturado Then
                    ' A captured Cap1 becomes the amount. The rest follows the same PGR1 and
                    ' all-Gravado pattern as 21A.
                    .Item("23").Total = .Item("23").Cap1
                End If

                '"FORMULA"	"SALDO"
                .Item("PGR1").Total += .Item("23").Total
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try
    End Function

    '  '24	DESCUENTO PAGO EN EXCESO
    Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '30/09/2014 p_24_DESCUENTO_PAGO_EN_EXCESO_
        Try
            With mCONCEPTOS
                ' The captured amount is stored negated, so 250 becomes -250. Unlike the other
                ' concepts here, it is not added to PGR1.
                If .Item("24").Capturado Then
                    .Item("24").Total = (.Item("24").Cap1 * -1)
                End If

                '"FORMULA"	"SALDO"
                .Item("24").Exento = 0

                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function

    'INCENTIVO --		25	INCENTIVO	PMD	(E)	
    Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '30/09/2014 p_25_INCENTIVO_
        Try
            With mCONCEPTOS
                ' Same first-non-zero rule as concept 22, also regardless of Capturado.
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
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function

    ' 01/09/2018 b:R00014 : cambio de ayuda para la renta para periodos quincenales o semanales
    '27	AYUDA_RENTA		                    (E)	 
    Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '30/09/2014 p_27_AYUDA_RENTA_
        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        Dim mDiasMes As Integer
                        Dim mDias As Double
                        ' Days in the month the period starts in. This is the divisor for
                        ' companies other than "008" whose category is not "C".
                        mDiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        ' Payable days are DVIG + DVAC + SEPD + DPEND, minus DIASF + DIASP +
                        ' DIASS.
                        mDias = (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total)
                        mDias = mDias - (mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASP").Total + mCONCEPTOS.Item("DIASS").Total)
                        ' The captured Cap1 is prorated by payable days. Company "008" divides by
                        ' 30, category "C" by 15, and others by the month's days. Example: Cap1
                        ' 3000 with 15 days gives 1500 for "008", 3000 for "C" and about 1451.61
                        ' in a 31-day month.
                        If mCONCEPTOS.Item("27").Capturado Then
                            'se cambio la formula 7/01/21
                            If .ClaveCompania.Trim = "008" Then
                                mCONCEPTOS.Item("27").Total = ((mCONCEPTOS.Item("27").Cap1 / 30) * mDias)
                            Else
                                If .CategoriaFactor.Trim = "C" Then
                                    mCONCEPTOS.Item("27").Total = ((mCONCEPTOS.Item("27").Cap1 / 15) * mDias)
                                Else
                                    mCONCEPTOS.Item("27").Total = ((mCONCEPTOS.Item("27").Cap1 / mDiasMes) * mDias)
                                End If
                            End If
                        End If

                        ' PGR1 is accumulated even when nothing was captured, using whatever Total
                        ' the concept already held.
                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("27").Total

                        mCONCEPTOS.Item("27").Exento = 0
                        mCONCEPTOS.Item("27").Gravado = mCONCEPTOS.Item("27").Total - mCONCEPTOS.Item("27").Exento
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function

#End Region
End Class
