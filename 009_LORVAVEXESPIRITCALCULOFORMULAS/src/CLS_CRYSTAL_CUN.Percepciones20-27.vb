' Computes a group of payroll concepts, keyed "20" through "27", for one worker and period by
' reading and writing entries of a shared CLS_COLLECTION_CONCEPTOS looked up by concept code. Each
' method fills a concept's Total and then splits it into Exento and Gravado, and several also add
' the Total into the running "PGR1" concept. Order matters: the proportional prima vacacional
' reads the Totals of "20" and "20A", and p_20A flags "21" as captured, which steers later "21"
' calls into their captured branches. The "21" entry point picks a proportional, anniversary or
' captured variant from company code and gPARAMS02.TipoPrimaVacacional. Those variants cap the
' exempt part at fifteen daily units less what the annual "EX21" has accumulated, then add "EX21"
' into "EXEN"; every method catches its own errors and shows them in a message box instead of
' propagating them.
Imports System.Data.OleDb
Imports LORVAVEX.Data
Imports LORVAVEX.SysInfo.Business
Imports System.Windows.Forms
Imports System.Drawing.Printing

Imports LORVAVEX.BO.CALCULO.CONCEP
Imports LORVAVEX.BO.CALCULO.FORMULA
Imports System.Data.SqlClient
Imports ESPIRIT.BASE.text
Imports ESPIRIT.BASE

Imports System.Net.Mail
Imports Procnasa.BO

Partial Public Class CLS_CRYSTAL_CUN
    Implements I_FORMULARIO


    ''' <summary>
    ''' Vacation pay "20". When captured, Cap1 is a day count paid at SueldoDiario and copied into
    ''' "DVAC".Cap1; with Cap1 zero, Cap2 is the amount itself. When not captured, the days come
    ''' from "DVAC".Total, so 6 days at a SueldoDiario of 400 gives 2400 with Cap1 = 6. The result
    ''' is fully taxable and is added to "PGR1".
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            If lCONCEPTOS.Item("20").Capturado = True Then
                ' Cap1 is used as a Boolean here, so any nonzero day count selects the day-based
                ' path and zero falls to Cap2.
                If lCONCEPTOS.Item("20").Cap1 Then
                    lCONCEPTOS.Item("20").Total = lCONCEPTOS.Item("20").Cap1 * lTRABAJADOR.SueldoDiario
                    lCONCEPTOS.Item("DVAC").Cap1 = lCONCEPTOS.Item("20").Cap1
                Else
                    lCONCEPTOS.Item("20").Total = lCONCEPTOS.Item("20").Cap2
                End If

            Else
                ' With no capture and zero or negative "DVAC" days, neither branch assigns, so the
                ' Total the concept already had is what gets split and added to "PGR1".
                If lCONCEPTOS.Item("DVAC").Total > 0 Then
                    lCONCEPTOS.Item("20").Total = lTRABAJADOR.SueldoDiario * lCONCEPTOS.Item("DVAC").Total
                    lCONCEPTOS.Item("20").Cap1 = lCONCEPTOS.Item("DVAC").Total
                End If

            End If

            ' "PGR1" is accumulated with +=, so calling this method twice for the same worker and
            ' collection counts the amount twice.
            lCONCEPTOS.Item("PGR1").Total += lCONCEPTOS.Item("20").Total
            lCONCEPTOS.Item("20").Exento = 0
            lCONCEPTOS.Item("20").Gravado = lCONCEPTOS.Item("20").Total - lCONCEPTOS.Item("20").Exento


        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Proportional vacation accrual. It looks up the vacation days for the worker's type and
    ''' seniority year in dbTIPOSINTEGRACION and turns them into a fraction of a year. That fraction
    ''' is paid on the days of this period and is also stored as the captured Cap1 of "21", so later
    ''' "21" calls take their captured branch.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim nDiasMes As Integer
            nDiasMes = Date.DaysInMonth(Year(lPERIODO.FechaInicial), Month(lPERIODO.FechaInicial))
            Dim bQuincena31 As Integer = 0
            ' Adds one extra day only when all of these hold: the period's category starts with
            ' "Q", the period closes the month, FechaInicial's month has 31 days, the worker type
            ' starts with "C", and gPARAMS02.PagoConfianza is on. In that case the day base
            ' becomes DNOM + DPEND + 1.
            If nDiasMes = 31 And Mid(lPERIODO.Categoria, 1, 1) = "Q" And lPERIODO.IsMesFin = True And Mid(lTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                bQuincena31 = 1
            End If
            Dim drArray_ As DataRow()
            Dim aniosant As Integer
            ' Seniority counts full anniversaries reached by the end of the period. An ingress
            ' in December and a period ending the next January gives 0, so aniosant is 1.
            aniosant = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' Apostrophes in the worker type are doubled so DataTable.Select reads it as one
            ' literal; antiguedad is compared as quoted text.
            drArray_ = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & aniosant & "'")
            Dim porc_vaca As Double
            porc_vaca = 0
            ' With no matching row, porc_vaca stays 0, so "20A" pays 0 and "21" is still flagged
            ' captured, with Cap1 = 0.
            If drArray_.Length > 0 Then

                Dim dias_vacaciones As Integer = CType(drArray_(0).Item("dias_vacaciones"), Integer)
                Dim porc_prima As Double = CType(drArray_(0).Item("porcentaje_prima"), Double)
                ' Example: 12 vacation days gives 12 / 365 ≈ 0.03288 per day of the period.
                porc_vaca = dias_vacaciones / 365
            End If


            lCONCEPTOS.Item("21").Cap1 = porc_vaca
            lCONCEPTOS.Item("21").Capturado = True

            lCONCEPTOS.Item("20A").Cap1 = porc_vaca
            ' Example: porc_vaca 0.03288, DNOM + DPEND = 15, no extra day and SueldoDiario 400
            ' give about 197.26.
            lCONCEPTOS.Item("20A").Total = porc_vaca * (lCONCEPTOS.Item("DNOM").Total + lCONCEPTOS.Item("DPEND").Total + bQuincena31) * lTRABAJADOR.SueldoDiario
            lCONCEPTOS.Item("20A").Exento = 0
            ' Fully taxable; unlike "20", this amount is not added to "PGR1" here.
            lCONCEPTOS.Item("20A").Gravado = lCONCEPTOS.Item("20A").Total

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prima vacacional "21" entry point. A captured Cap1 is a day count paid at SueldoDiario times
    ''' the worker's f_pvaca percent; otherwise a nonzero Cap2 is the amount. Captured amounts get
    ''' at most the fifteen-unit exempt per call, with no annual accumulation. Uncaptured, the work
    ''' is delegated: company "003" goes to the anniversary variant only for CategoriaFactor "C".
    ''' Other companies go by TipoPrimaVacacional, and an unrecognised type leaves "21" untouched.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim m15_dfsmin As Double
            ' The cap is fifteen daily UMA when "21" is flagged Exento_UMA, otherwise fifteen
            ' daily minimum wages; a daily unit of 100 gives a cap of 1500.
            m15_dfsmin = IIf(lCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            If lCONCEPTOS.Item("21").Capturado = True Then
                If lCONCEPTOS.Item("21").Cap1 <> 0 Then
                    ' Example: Cap1 10 days, SueldoDiario 400 and f_pvaca 25 give 10 × 400 × 0.25
                    ' = 1000.
                    lCONCEPTOS.Item("21").Total = (lCONCEPTOS.Item("21").Cap1 * lTRABAJADOR.SueldoDiario) * (lTRABAJADOR.f_pvaca / 100)
                ElseIf lCONCEPTOS.Item("21").Cap2 Then
                    lCONCEPTOS.Item("21").Total = lCONCEPTOS.Item("21").Cap2

                Else
                    lCONCEPTOS.Item("21").Total = 0
                End If
                lCONCEPTOS.Item("EX21").Total = 0
                If lCONCEPTOS.Item("21").Total <> 0 Then
                    ' Below the cap the whole premium is exempt; at or above it exactly the cap is
                    ' exempt and the rest is Gravado. With a cap of 1500 and Total 2000 this gives
                    ' Exento 1500 and Gravado 500.
                    If m15_dfsmin > lCONCEPTOS.Item("21").Total Then
                        lCONCEPTOS.Item("EX21").Total = lCONCEPTOS.Item("21").Total
                        lCONCEPTOS.Item("PGR1").Total += lCONCEPTOS.Item("21").Total - m15_dfsmin
                        lCONCEPTOS.Item("21").Exento = lCONCEPTOS.Item("21").Total
                        lCONCEPTOS.Item("21").Gravado = lCONCEPTOS.Item("21").Total - lCONCEPTOS.Item("21").Exento
                    Else
                        lCONCEPTOS.Item("EX21").Total = m15_dfsmin
                        lCONCEPTOS.Item("21").Exento = m15_dfsmin
                        lCONCEPTOS.Item("21").Gravado = lCONCEPTOS.Item("21").Total - lCONCEPTOS.Item("21").Exento
                    End If
                End If
            Else

                ' Company "003" with any other CategoriaFactor does nothing here, because the next
                ' test excludes "003".
                If lTRABAJADOR.ClaveCompania.Trim = "003" And lTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(lTRABAJADOR, lPERIODO, lCONCEPTOS, lCONCEPTOSANUALES)
                End If

                If lTRABAJADOR.ClaveCompania.Trim <> "003" Then ' Todas las compañías excepto la 003
                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(lTRABAJADOR, lPERIODO, lCONCEPTOS, lCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(lTRABAJADOR, lPERIODO, lCONCEPTOS, lCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                        p_21_PRIMA_VACACIONAL_CAPTURADA_(lTRABAJADOR, lPERIODO, lCONCEPTOS, lCONCEPTOSANUALES)
                    End If
                End If


            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional premium. Uncaptured, it is f_pvaca percent of the vacation pay already computed
    ''' in "20" and "20A". Captured inputs are tried in order: Cap1 as days, Cap2 as an amount, Cap3
    ''' as a percent of "20" + "20A". The exempt part is the fifteen-unit cap less what "EX21" has
    ''' accumulated in the year, or the plain cap when no annual collection is passed.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim lCONCEPTOThisEX21 As CLS_CONCEPTO
            Dim mEXENTO_15_DFSG_GV As Double
            Dim m15_dfsmin As Double

            'Buscamos si el DF está exento de UMA
            m15_dfsmin = IIf(lCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            If lCONCEPTOS.Item("21").Capturado = True Then
                If lCONCEPTOS.Item("21").Cap1 <> 0 Then
                    lCONCEPTOS.Item("21").Total = (lCONCEPTOS.Item("21").Cap1 * lTRABAJADOR.SueldoDiario) * (lTRABAJADOR.f_pvaca / 100)
                ElseIf lCONCEPTOS.Item("21").Cap2 Then
                    lCONCEPTOS.Item("21").Total = lCONCEPTOS.Item("21").Cap2
                ElseIf lCONCEPTOS.Item("21").Cap3 Then
                    ' Example: "20" 2400 plus "20A" 197.26 with Cap3 25 gives 2597.26 × 0.25 ≈
                    ' 649.32.
                    lCONCEPTOS.Item("21").Total = (lCONCEPTOS.Item("20").Total + lCONCEPTOS.Item("20A").Total) * (lCONCEPTOS.Item("21").Cap3 / 100)
                Else
                    lCONCEPTOS.Item("21").Total = 0
                End If
            Else
                lCONCEPTOS.Item("21").Total = (lCONCEPTOS.Item("20").Total + lCONCEPTOS.Item("20A").Total) * (lTRABAJADOR.f_pvaca / 100)
                lCONCEPTOS.Item("21").Cap1 = lCONCEPTOS.Item("20").Cap1 + lCONCEPTOS.Item("20A").Cap1

            End If

            ' AcumuladoAnual of the annual "EX21" is the exempt already granted this year; the
            ' remaining allowance is the cap minus it, floored at 0. Example: cap 1500 and 1000
            ' accumulated leave 500, so a Total of 649.32 splits into Exento 500 and Gravado
            ' 149.32.
            If lCONCEPTOSANUALES IsNot Nothing Then
                lCONCEPTOThisEX21 = lCONCEPTOSANUALES.Item("EX21")
                If lPERIODO.IsAnioInicio = True Then 'Aplica Todo el Exento de 15 dias del primer mes del ejercicio
                    mEXENTO_15_DFSG_GV = m15_dfsmin
                ElseIf m15_dfsmin.ToString = lCONCEPTOThisEX21.AcumuladoAnual.ToString Then 'Se acabo el Exento Anual
                    mEXENTO_15_DFSG_GV = 0
                Else
                    mEXENTO_15_DFSG_GV = m15_dfsmin - lCONCEPTOThisEX21.AcumuladoAnual 'Calculo normal
                End If
                If mEXENTO_15_DFSG_GV < 0 Then
                    mEXENTO_15_DFSG_GV = 0
                End If
                ' An allowance larger than the premium makes all of it exempt; a positive but
                ' smaller allowance is exempt in full, with the rest Gravado; a zero allowance
                ' leaves the whole premium taxable.
                If mEXENTO_15_DFSG_GV > lCONCEPTOS.Item("21").Total Then
                    lCONCEPTOS.Item("EX21").Total = lCONCEPTOS.Item("21").Total
                    lCONCEPTOS.Item("21").Exento = lCONCEPTOS.Item("21").Total
                    lCONCEPTOS.Item("21").Gravado = lCONCEPTOS.Item("21").Total - lCONCEPTOS.Item("21").Exento
                ElseIf mEXENTO_15_DFSG_GV > 0 Then
                    lCONCEPTOS.Item("EX21").Total = mEXENTO_15_DFSG_GV
                    lCONCEPTOS.Item("21").Exento = mEXENTO_15_DFSG_GV
                    lCONCEPTOS.Item("21").Gravado = lCONCEPTOS.Item("21").Total - lCONCEPTOS.Item("21").Exento
                Else
                    lCONCEPTOS.Item("EX21").Total = 0
                    lCONCEPTOS.Item("21").Exento = 0
                    lCONCEPTOS.Item("21").Gravado = lCONCEPTOS.Item("21").Total - lCONCEPTOS.Item("21").Exento
                End If
            Else
                ' Without annual data the cap is applied per call, as in the entry point's
                ' captured path.
                If m15_dfsmin > lCONCEPTOS.Item("21").Total Then
                    lCONCEPTOS.Item("EX21").Total = lCONCEPTOS.Item("21").Total
                    lCONCEPTOS.Item("PGR1").Total += lCONCEPTOS.Item("21").Total - m15_dfsmin
                    lCONCEPTOS.Item("21").Exento = lCONCEPTOS.Item("21").Total
                    lCONCEPTOS.Item("21").Gravado = lCONCEPTOS.Item("21").Total - lCONCEPTOS.Item("21").Exento
                Else
                    lCONCEPTOS.Item("EX21").Total = m15_dfsmin
                    lCONCEPTOS.Item("21").Exento = m15_dfsmin
                    lCONCEPTOS.Item("21").Gravado = lCONCEPTOS.Item("21").Total - lCONCEPTOS.Item("21").Exento
                End If
            End If
            ' "EXEN" accumulates exempt amounts. Every path above assigns "EX21".Total, so this
            ' adds exactly the exempt set in this call.
            lCONCEPTOS.Item("EXEN").Total += lCONCEPTOS.Item("EX21").Total


        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Anniversary premium. It pays f_vaca days × SueldoDiario × f_pvaca percent only when the
    ''' worker's anniversary in the period's Ejercicio falls inside the window that
    ''' gPARAMS02.Frecuencia_PrimaVac selects. Company "003" with CategoriaFactor "S" goes to the
    ''' proportional variant instead. When the window test fails, "21" and "EX21" keep their prior
    ''' values.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim lCONCEPTOThisEX21 As CLS_CONCEPTO
            Dim f_ing As Date
            Dim f_liq_mas As String

            Dim mEXENTO_15_DFSG_GV As Double
            Dim m15_dfsmin As Double
            Dim f_liq_mas_2 As Date
            Dim f_liq_mas_1 As Date
            Dim PARA_LIQUIDAR As Boolean = False
            If lTRABAJADOR.ClaveCompania.Trim = "003" And lTRABAJADOR.CategoriaFactor = "S" Then
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(lTRABAJADOR, lPERIODO, lCONCEPTOS, lCONCEPTOSANUALES)
            Else
                'Buscamos si el DF está exento de UMA
                m15_dfsmin = IIf(lCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                ' Comparing a Date with Nothing tests for the default value, so FechaAlta is used
                ' when FechaIngreso was never set.
                f_ing = IIf(lTRABAJADOR.FechaIngreso = Nothing, CType(lTRABAJADOR.FechaAlta, Date), lTRABAJADOR.FechaIngreso)
                ' An ingress on 29 February moves to 28 February when the period's year is not a
                ' leap year, so the anniversary text built next still converts to a valid date.
                If lPERIODO.IsBisiesto = False And f_ing.Day.ToString = "29" And f_ing.Month.ToString = "2" Then
                    f_ing = f_ing.AddDays(-1)
                End If
                'Fecha Final Seleccionada 
                f_liq_mas = f_ing.Day.ToString & "/" & f_ing.Month.ToString & "/" & lPERIODO.Ejercicio.ToString.Trim

                'Debe existir antes de final de mes
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                    ' Frequency "PA" uses the period's own dates as the window and allows payment
                    ' in every period.
                    f_liq_mas_1 = lPERIODO.FechaInicial
                    f_liq_mas_2 = lPERIODO.FechaFinal
                    PARA_LIQUIDAR = True
                End If

                ' For "IM" and "FM" the window is the whole MesAcumula month, built as
                ' day/month/year text and converted with CType, so the current culture must read
                ' the day first. Payment is allowed only in the month's first period for "IM" or
                ' its last period for "FM".
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    f_liq_mas_1 = CType("1/" & lPERIODO.MesAcumula & "/" & lPERIODO.Ejercicio, Date)
                    f_liq_mas_2 = CType(lPERIODO.Dias_Mes & "/" & lPERIODO.MesAcumula & "/" & lPERIODO.Ejercicio, Date)
                    If lPERIODO.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then PARA_LIQUIDAR = True
                    If lPERIODO.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then PARA_LIQUIDAR = True
                End If

                Dim porc_pvacas As Integer
                Dim dias_vac As Integer
                dias_vac = CInt(lTRABAJADOR.f_vaca)
                porc_pvacas = CInt(lTRABAJADOR.f_pvaca)

                'Ya Cumplio el Primer Año
                If PARA_LIQUIDAR = True And f_ing < f_liq_mas_1 And f_liq_mas_1 <= CType(f_liq_mas, Date) And f_liq_mas_2 >= CType(f_liq_mas, Date) Then

                    ' The premium is paid only if the ingress is before the window start and the
                    ' anniversary f_liq_mas lies within the window. With "PA" and a period
                    ' covering days 1–15 of the anniversary month, an ingress on day 10 of an
                    ' earlier year pays now; an ingress on day 20 pays in the next period.
                    Dim i_anios_a_liq As Double = Decimal.Truncate(CDec(DateDiff(DateInterval.Day, f_ing, lPERIODO.FechaInicial.AddMonths(-2)) / 365))

                    ' Example: f_vaca 12, SueldoDiario 400 and f_pvaca 25 give 12 × 400 × 0.25 =
                    ' 1200. Both factors were converted with CInt, so a fractional f_pvaca such as
                    ' 25.5 becomes 26.
                    lCONCEPTOS.Item("21").Total = (dias_vac * lTRABAJADOR.SueldoDiario) * (porc_pvacas / 100)
                    lCONCEPTOS.Item("21").Cap1 = dias_vac

                    'Calculo de Dias Laborados
                    If lTRABAJADOR.ClaveCompania.Trim = "009" Then
                        Dim tot_dias_vac As Integer
                        lCONCEPTOS.Item("21").Cap3 = lCONCEPTOS.Item("21").Total / 365
                        tot_dias_vac = DateDiff(DateInterval.Day, CDate("16/01/2014"), CType(f_liq_mas, Date)) And (lPERIODO.FechaFinal >= CType(f_liq_mas, Date))
                        lCONCEPTOS.Item("21").Total = lCONCEPTOS.Item("21").Cap3 * tot_dias_vac
                    End If

                    ' Uses the same remaining-annual-allowance rule as the proportional variant,
                    ' but both string forms are trimmed before the equality test.
                    If lCONCEPTOSANUALES IsNot Nothing Then
                        lCONCEPTOThisEX21 = lCONCEPTOSANUALES.Item("EX21")
                        If lPERIODO.IsAnioInicio = True Then 'Aplica Todo el Exento de 15 dias del primer mes del ejercicio
                            mEXENTO_15_DFSG_GV = m15_dfsmin
                        ElseIf m15_dfsmin.ToString.Trim = lCONCEPTOThisEX21.AcumuladoAnual.ToString.Trim Then
                            mEXENTO_15_DFSG_GV = 0
                        Else
                            mEXENTO_15_DFSG_GV = m15_dfsmin - lCONCEPTOThisEX21.AcumuladoAnual 'Calculo normal
                        End If
                        If mEXENTO_15_DFSG_GV < 0 Then
                            mEXENTO_15_DFSG_GV = 0
                        End If
                        If mEXENTO_15_DFSG_GV > lCONCEPTOS.Item("21").Total Then
                            lCONCEPTOS.Item("EX21").Total = lCONCEPTOS.Item("21").Total
                            lCONCEPTOS.Item("21").Exento = lCONCEPTOS.Item("21").Total
                            lCONCEPTOS.Item("21").Gravado = lCONCEPTOS.Item("21").Total - lCONCEPTOS.Item("21").Exento
                        ElseIf mEXENTO_15_DFSG_GV > 0 Then
                            lCONCEPTOS.Item("EX21").Total = mEXENTO_15_DFSG_GV
                            lCONCEPTOS.Item("21").Exento = mEXENTO_15_DFSG_GV
                            lCONCEPTOS.Item("21").Gravado = lCONCEPTOS.Item("21").Total - lCONCEPTOS.Item("21").Exento
                        ElseIf mEXENTO_15_DFSG_GV = 0 Then
                            lCONCEPTOS.Item("EX21").Total = 0
                            lCONCEPTOS.Item("21").Exento = 0
                            lCONCEPTOS.Item("21").Gravado = lCONCEPTOS.Item("21").Total - lCONCEPTOS.Item("21").Exento
                        End If
                    Else
                        ' Without annual data, any excess over the cap is also added to "PGR1",
                        ' while the cap itself is exempt.
                        If lCONCEPTOS.Item("21").Total > m15_dfsmin Then
                            lCONCEPTOS.Item("EX21").Total = m15_dfsmin
                            lCONCEPTOS.Item("PGR1").Total += lCONCEPTOS.Item("21").Total - m15_dfsmin
                            lCONCEPTOS.Item("21").Exento = m15_dfsmin
                            lCONCEPTOS.Item("21").Gravado = lCONCEPTOS.Item("21").Total - lCONCEPTOS.Item("21").Exento
                        Else
                            lCONCEPTOS.Item("EX21").Total = lCONCEPTOS.Item("21").Total
                            lCONCEPTOS.Item("21").Exento = lCONCEPTOS.Item("21").Total
                            lCONCEPTOS.Item("21").Gravado = lCONCEPTOS.Item("21").Total - lCONCEPTOS.Item("21").Exento
                        End If
                    End If

                End If
                ' This runs even when the window test failed, adding whatever "EX21".Total already
                ' held.
                lCONCEPTOS.Item("EXEN").Total += lCONCEPTOS.Item("EX21").Total

            End If


        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured premium. With Cap1 days, it stores the worker's f_pvaca in Cap2 and pays Cap1 ×
    ''' SueldoDiario × Cap2 percent; otherwise Cap3 is the amount. When "21" is not captured, Total
    ''' keeps its prior value and only the exempt split runs.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim lCONCEPTOThisEX21 As CLS_CONCEPTO
            Dim m15_dfsmin As Double
            'Buscamos si el DF está exento de UMA
            m15_dfsmin = IIf(lCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)


            If lCONCEPTOS.Item("21").Capturado = True Then
                If lCONCEPTOS.Item("21").Cap1 <> 0 Then
                    lCONCEPTOS.Item("21").Cap2 = lTRABAJADOR.f_pvaca
                    lCONCEPTOS.Item("21").Total = (lCONCEPTOS.Item("21").Cap1 * lTRABAJADOR.SueldoDiario) * (lCONCEPTOS.Item("21").Cap2 / 100)
                Else
                    lCONCEPTOS.Item("21").Total = lCONCEPTOS.Item("21").Cap3
                End If
            End If

            Dim mEXENTO_15_DFSG_GV As Double
            ' There is no equality shortcut here: an exhausted allowance gives a negative
            ' difference, which is clamped to 0 below.
            If lCONCEPTOSANUALES IsNot Nothing Then
                lCONCEPTOThisEX21 = lCONCEPTOSANUALES.Item("EX21")
                If lPERIODO.IsAnioInicio = True Then 'Aplica Todo el Exento de 15 dias del primer mes del ejercicio
                    mEXENTO_15_DFSG_GV = m15_dfsmin
                Else
                    mEXENTO_15_DFSG_GV = m15_dfsmin - lCONCEPTOThisEX21.AcumuladoAnual
                End If
                If mEXENTO_15_DFSG_GV < 0 Then
                    mEXENTO_15_DFSG_GV = 0
                End If
                If mEXENTO_15_DFSG_GV > lCONCEPTOS.Item("21").Total Then
                    lCONCEPTOS.Item("EX21").Total = lCONCEPTOS.Item("21").Total
                    lCONCEPTOS.Item("21").Exento = lCONCEPTOS.Item("21").Total
                    lCONCEPTOS.Item("21").Gravado = lCONCEPTOS.Item("21").Total - lCONCEPTOS.Item("21").Exento
                ElseIf mEXENTO_15_DFSG_GV > 0 Then
                    lCONCEPTOS.Item("EX21").Total = mEXENTO_15_DFSG_GV
                    lCONCEPTOS.Item("21").Exento = mEXENTO_15_DFSG_GV
                    lCONCEPTOS.Item("21").Gravado = lCONCEPTOS.Item("21").Total - lCONCEPTOS.Item("21").Exento
                Else
                    lCONCEPTOS.Item("EX21").Total = 0
                    lCONCEPTOS.Item("21").Exento = 0
                    lCONCEPTOS.Item("21").Gravado = lCONCEPTOS.Item("21").Total - lCONCEPTOS.Item("21").Exento
                End If
            Else
                If m15_dfsmin > lCONCEPTOS.Item("21").Total Then
                    lCONCEPTOS.Item("EX21").Total = lCONCEPTOS.Item("21").Total
                    lCONCEPTOS.Item("PGR1").Total += lCONCEPTOS.Item("21").Total - m15_dfsmin
                    lCONCEPTOS.Item("21").Exento = lCONCEPTOS.Item("21").Total
                    lCONCEPTOS.Item("21").Gravado = lCONCEPTOS.Item("21").Total - lCONCEPTOS.Item("21").Exento
                Else
                    lCONCEPTOS.Item("EX21").Total = m15_dfsmin
                    lCONCEPTOS.Item("21").Exento = m15_dfsmin
                    lCONCEPTOS.Item("21").Gravado = lCONCEPTOS.Item("21").Total - lCONCEPTOS.Item("21").Exento
                End If
            End If
            lCONCEPTOS.Item("EXEN").Total += lCONCEPTOS.Item("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prior-year premium "21A": a captured Cap1 is the amount. Uncaptured, the existing Total is
    ''' reused; either way it is fully taxable and added to "PGR1".
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If lCONCEPTOS.Item("21A").Capturado = True Then
                lCONCEPTOS.Item("21A").Total = lCONCEPTOS.Item("21A").Cap1
            End If

            lCONCEPTOS.Item("PGR1").Total += lCONCEPTOS.Item("21A").Total
            lCONCEPTOS.Item("21A").Exento = 0
            lCONCEPTOS.Item("21A").Gravado = lCONCEPTOS.Item("21A").Total - lCONCEPTOS.Item("21A").Exento


        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Productivity premium "22": the first nonzero of Cap1, Cap2 and Cap3 becomes Total regardless
    ''' of Capturado; if all are zero, Total is left unchanged. The amount is fully taxable and
    ''' added to "PGR1".
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If lCONCEPTOS.Item("22").Cap1 <> 0 Then
                lCONCEPTOS.Item("22").Total = lCONCEPTOS.Item("22").Cap1
            ElseIf lCONCEPTOS.Item("22").Cap2 <> 0 Then
                lCONCEPTOS.Item("22").Total = lCONCEPTOS.Item("22").Cap2
            ElseIf lCONCEPTOS.Item("22").Cap3 <> 0 Then
                lCONCEPTOS.Item("22").Total = lCONCEPTOS.Item("22").Cap3
            End If

            lCONCEPTOS.Item("PGR1").Total += lCONCEPTOS.Item("22").Total
            lCONCEPTOS.Item("22").Exento = 0
            lCONCEPTOS.Item("22").Gravado = lCONCEPTOS.Item("22").Total - lCONCEPTOS.Item("22").Exento
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Gratification "23": a captured Cap1 is the amount, which is fully taxable and added to
    ''' "PGR1"; uncaptured, the existing Total is used.
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If lCONCEPTOS.Item("23").Capturado = True Then
                lCONCEPTOS.Item("23").Total = lCONCEPTOS.Item("23").Cap1
            End If

            lCONCEPTOS.Item("PGR1").Total += lCONCEPTOS.Item("23").Total
            lCONCEPTOS.Item("23").Exento = 0
            lCONCEPTOS.Item("23").Gravado = lCONCEPTOS.Item("23").Total - lCONCEPTOS.Item("23").Exento
        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Deduction "24": a captured Cap1 becomes Total and is marked fully Gravado, but unlike the
    ''' perceptions above it is not added to "PGR1".
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If lCONCEPTOS.Item("24").Capturado = True Then
                lCONCEPTOS.Item("24").Total = lCONCEPTOS.Item("24").Cap1
            End If


            lCONCEPTOS.Item("24").Exento = 0
            lCONCEPTOS.Item("24").Gravado = lCONCEPTOS.Item("24").Total - lCONCEPTOS.Item("24").Exento
        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Incentive "25" follows the same first-nonzero rule over Cap1, Cap2 and Cap3 as "22", and is
    ''' fully taxable and added to "PGR1".
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If lCONCEPTOS.Item("25").Cap1 <> 0 Then
                lCONCEPTOS.Item("25").Total = lCONCEPTOS.Item("25").Cap1
            ElseIf lCONCEPTOS.Item("25").Cap2 <> 0 Then
                lCONCEPTOS.Item("25").Total = lCONCEPTOS.Item("25").Cap2
            ElseIf lCONCEPTOS.Item("25").Cap3 <> 0 Then
                lCONCEPTOS.Item("25").Total = lCONCEPTOS.Item("25").Cap3
            End If

            lCONCEPTOS.Item("PGR1").Total += lCONCEPTOS.Item("25").Total
            lCONCEPTOS.Item("25").Exento = 0
            lCONCEPTOS.Item("25").Gravado = lCONCEPTOS.Item("25").Total - lCONCEPTOS.Item("25").Exento
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try

    End Function

    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim nDiasMes As Integer
            Dim Dias_Laborados_27 As Double

            nDiasMes = Date.DaysInMonth(Year(lPERIODO.FechaInicial), Month(lPERIODO.FechaInicial))
            ' Days worked = "DVIG" + "DVAC" + "SEPD" + "DPEND" minus "DIASF" + "DIASP" + "DIASS";
            ' e.g. 15 + 0 + 0 + 0 − (1 + 0 + 0) = 14.
            Dias_Laborados_27 = lCONCEPTOS.Item("DVIG").Total + lCONCEPTOS.Item("DVAC").Total + lCONCEPTOS.Item("SEPD").Total + lCONCEPTOS.Item("DPEND").Total

            Dias_Laborados_27 -= lCONCEPTOS.Item("DIASF").Total + lCONCEPTOS.Item("DIASP").Total + lCONCEPTOS.Item("DIASS").Total

            ' A captured Cap1 is a base amount prorated by days worked. The divisor is 30 for
            ' company "008", checked first, then 15 for CategoriaFactor "C", otherwise the days in
            ' FechaInicial's month. Cap1 3000 with 15 days gives 1500 with divisor 30 and 3000
            ' with divisor 15.
            If lCONCEPTOS.Item("27").Capturado = True Then
                If lTRABAJADOR.ClaveCompania.Trim = "008" Then
                    lCONCEPTOS.Item("27").Total = (lCONCEPTOS.Item("27").Cap1 / 30) * Dias_Laborados_27
                ElseIf lTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    lCONCEPTOS.Item("27").Total = (lCONCEPTOS.Item("27").Cap1 / 15) * Dias_Laborados_27
                Else
                    lCONCEPTOS.Item("27").Total = (lCONCEPTOS.Item("27").Cap1 / nDiasMes) * Dias_Laborados_27
                End If

            End If

            ' When uncaptured, the existing Total still enters "PGR1" and is treated as fully
            ' taxable.
            lCONCEPTOS.Item("PGR1").Total += lCONCEPTOS.Item("27").Total
            lCONCEPTOS.Item("27").Exento = 0
            lCONCEPTOS.Item("27").Gravado = lCONCEPTOS.Item("27").Total - lCONCEPTOS.Item("27").Exento
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try

    End Function

End Class
