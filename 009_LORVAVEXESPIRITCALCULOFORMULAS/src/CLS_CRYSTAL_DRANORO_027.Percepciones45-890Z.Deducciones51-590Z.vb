' Computes one worker's amounts for payroll concepts 45, 45A, 46, 50, 56B, 890Z, 590Z, 51B and 51,
' reading and writing entries of the shared concepts collection by code. The annual collection
' supplies month-to-date accumulations through AcumuladoMensual, and the period supplies dates,
' Dias and IsMesFin. p_45_ValesDespensa adds a taxable excess to PSGR, and p_50 and p_56B add
' their totals to PGR1; d_51_ISPT_ reads both as its taxable base, so it has to run after them.
' Captured values (Capturado, Cap1 to Cap3) usually override what the code computes. Errors are
' shown in a message box; only p_45, d_51_ISPT_SegunTabla and d_51_ISPT_ rethrow them.
Imports MinetraLogic._CLS_LOGIC_NOMINA
Imports MinetraLogic._MOD_FUNCIONES_NOMINA

Partial Public Class CLS_CRYSTAL_DRANORO_027
    Implements I_FORMULARIO


    ''' <summary>
    ''' Splits the concept 45 amount into a capped exempt part and a taxable remainder, then writes
    ''' the result to 45, 49, EX49 and PSGR. mSALDOS and mTIEMPoEXTRA are accepted but not read
    ''' here.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim C_T As CLS_TRABAJADORc

        Try
            Dim C_PE As CLS_PERIODO = mPERIODO
            C_T = mTRABAJADOR
            Dim C_C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim C_A As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim DiasPagados As Double
            Dim CALCULO_DIVSM As Double
            Dim CALCULO_DI45 As Double
            Dim CALCULO_DV45 As Double
            Dim DV45 As Double
            Dim ValeDespensa As Double
            Dim Suman45 As Double

            Dim CompVales As Double

            Dim DiasMes As Integer
            Dim FactorCompVales As Double

            ' Counts the days paid in the current period. Because the second line subtracts the
            ' difference DAUS minus DIASO, DAUS is taken away and DIASO is added back. Example:
            ' DVIG 15, DAUS 2, DIASO 1 gives 14.
            Suman45 = C_C("DVIG").Total + C_C("DVAC").Total + C_C("SEPD").Total + C_C("DPEND").Total
            Suman45 -= C_C("DAUS").Total - C_C("DIASO").Total

            ' A worker hired inside the period is counted from the hire date instead. Example:
            ' hired on day 10 of a period ending on day 15 gives DateDiff 5 plus 1, so 6 days.
            If C_T.FechaIngreso >= C_PE.FechaInicial And C_T.FechaIngreso <= C_PE.FechaFinal Then
                Suman45 = DateDiff(DateInterval.Day, C_T.FechaIngreso, C_PE.FechaFinal) + 1  'Se le suma uno para tomar en cuenta el dia de ingreso
            End If

            Dim SV45 As Double
            ' Builds the month-to-date day count from earlier periods with the same DAUS/DIASO
            ' arithmetic, then adds this period's days. Several month-end company rules below
            ' prorate with it.
            SV45 = C_A("DVIG").AcumuladoMensual + C_A("DVAC").AcumuladoMensual + C_A("SEPD").AcumuladoMensual + C_A("DPEND").AcumuladoMensual

            SV45 -= C_A("DAUS").AcumuladoMensual - C_A("DIASO").AcumuladoMensual

            SV45 = SV45 + Suman45

            Dim DiasDelMes As Integer

            DiasDelMes = Date.DaysInMonth(Year(C_PE.FechaInicial), Month(C_PE.FechaInicial))

            ' CALCULO_DIVSM is chosen by the concept's AplicaUma text. ValeDespensa is chosen by
            ' the separate boolean Exento_UMA. Each selects between the same two daily parameters.
            CALCULO_DIVSM = IIf(C_C("45").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf) ' UMA diario

            ValeDespensa = IIf(mCONCEPTOS("45").Exento_UMA = True, MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)

            ' First ceiling: the daily base times 15 plus the DPEND days. The computed amount is
            ' clamped to it at the end.
            CALCULO_DI45 = CALCULO_DIVSM * (15 + C_C("DPEND").Total)
            ' Second ceiling: the monthly exempt limit is 30 times the daily base, minus the
            ' exempt EX49 already granted earlier this month, floored at 0. Example: base 100
            ' gives 3000; with 1200 accumulated the limit is 1800. Because EX49 is written below,
            ' each period uses up part of the month's limit.
            CALCULO_DV45 = ValeDespensa * 30

            CALCULO_DV45 -= C_A("EX49").AcumuladoMensual

            CALCULO_DV45 = IIf(CALCULO_DV45 <= 0, 0, CALCULO_DV45)

            DV45 = 0
            ' With a manual capture, the captured amount is used as the total and only the monthly
            ' exempt ceiling limits the exempt part. The jump skips the company rules and the
            ' CALCULO_DI45 clamp.
            If C_C("45").Capturado = True Then
                If C_C("45").Cap1 <> 0 Then
                    DV45 = C_C("45").Cap1
                Else
                    DV45 = 0
                End If
                If DV45 > CALCULO_DV45 Then
                    CompVales = CALCULO_DV45
                Else
                    CompVales = DV45
                End If
                GoTo SALIR
            End If

            ' Workers with factor category "S" follow the company-specific rules. All other
            ' workers use the formula in the Else branch below.
            If C_T.CategoriaFactor.Trim = "S" Then

                'General

                If C_T.ClaveCompania.Trim <> "009" And C_T.ClaveCompania.Trim <> "012" And C_T.ClaveCompania.Trim <> "002" _
                    And C_T.ClaveCompania.Trim <> "003" And C_T.ClaveCompania.Trim <> "006" Then

                    ' 006-2015 el calculo se aplicara todo el mes, la captura se liga con IMSS

                    FactorCompVales = (MOD_GLOBAL.gPARAMS02.ValesDespensaSp)
                    ' Companies outside the listed five get the daily wage times the days paid
                    ' times the ValesDespensaSp parameter.
                    DV45 = C_T.SueldoDiario * Suman45 * FactorCompVales
                Else

                    If C_T.ClaveCompania.Trim = "009" And C_T.TipoFactor.Trim = "SPB" Then
                        ' For company 009 the monthly amount depends on TipoFactor and is prorated
                        ' by calendar days. Example: 135 over a 30-day month for 15 days gives
                        ' 67.5. Other TipoFactor values leave DV45 at 0.
                        DV45 = (135 / DiasDelMes) * Suman45
                    End If

                    If C_T.ClaveCompania.Trim = "009" And C_T.TipoFactor.Trim = "SNB" Then
                        DV45 = (350 / DiasDelMes) * Suman45
                    End If

                    'CALCULO COMPLEMENTO DE VALES  FECHA : 01/02/2014

                    If C_T.ClaveCompania.Trim = "012" Then

                        ' Company 012 prorates the ValesDespensaSc parameter by the period's Dias.
                        ' The DIASO days are added once more on top of Suman45 here.
                        DV45 = ((MOD_GLOBAL.gPARAMS02.ValesDespensaSc / C_PE.Dias) * (Suman45 + C_C("DIASO").Total))

                    End If

                    'CALCULO COMPLEMENTO DE VALES

                    If C_T.ClaveCompania.Trim = "006" And C_PE.IsMesFin Then

                        ' Company 006 is computed only on the month-end period. It takes what
                        ' remains of 250 after the concept 45 accumulated this month, prorates it
                        ' by the month-to-date days, and then adds the DIASO days as a plain
                        ' amount.
                        DV45 = ((250 - C_A("45").AcumuladoMensual) / DiasDelMes * SV45) + (C_C("DIASO").Total + C_A("DIASO").AcumuladoMensual)

                    End If

                    'CALCULO COMPLEMENTO DE VALES  FECHA 01/02/2013

                    If C_T.ClaveCompania.Trim = "002" And C_PE.IsMesFin = True And C_T.TipoFactor.Trim = "SPA" And SV45 >= 21 Then

                        ' For company 002 at month end, a flat 440 is paid with SPA when at least
                        ' 21 month days are reached. With SNA the amount is 470 and the condition
                        ' is strictly more than 21, so 21 days pays nothing under SNA.
                        DV45 = 220 * 2

                    End If

                    If C_T.ClaveCompania.Trim = "002" And C_PE.IsMesFin = True And C_T.TipoFactor.Trim = "SNA" And SV45 > 21 Then

                        DV45 = 235 * 2

                    End If

                    'CALCULO COMPLEMENTO DE VALES  FECHA 01/01/2014
                    If C_T.ClaveCompania.Trim = "003" And C_PE.IsMesFin = True Then

                        ' Company 003 prorates 530 by calendar days over the month-to-date count,
                        ' and only on the month-end period.
                        DV45 = (530 / DiasDelMes) * SV45

                    End If

                End If

            Else
                'CALCULO VALES DE DESPENSA COMPLEMENTO	PERIODOS NO MENSUALES
                If C_T.ClaveCompania.Trim <> "009" Then

                    ' In the Else branch, companies other than 009 use the daily wage times the
                    ' days paid plus DIASO, times the ValesDespensaCp parameter.
                    FactorCompVales = (MOD_GLOBAL.gPARAMS02.ValesDespensaCp)

                    DV45 = (C_T.SueldoDiario * (Suman45 + C_C("DIASO").Total)) * FactorCompVales
                ElseIf C_T.ClaveCompania.Trim = "009" Then
                    'El calculo se realizo en base a la captura manual
                    DV45 = (C_T.SueldoDiario * 0.08) * Suman45
                End If

            End If

            ' The amount is clamped to the first ceiling. The exempt part is then the smaller of
            ' the amount and the monthly exempt ceiling. Example: DV45 2000 with a ceiling of 1800
            ' gives an exempt part of 1800 and a taxable part of 200.
            If DV45 > CALCULO_DI45 Then
                DV45 = CALCULO_DI45
            End If

            If DV45 > CALCULO_DV45 Then
                CompVales = CALCULO_DV45
            Else
                CompVales = DV45
            End If
SALIR:
            ' Results are written only for a positive amount; zero or negative leaves the concepts
            ' as they were. The excess over the exempt part is added to PSGR, which d_51_ISPT_
            ' later reads as taxable base.
            If DV45 > 0 Then
                C_C("45").Total = DV45
                C_C("45").Exento = CompVales
                C_C("49").Total = CompVales
                C_C("EX49").Total = CompVales
                C_C("PSGR").Total += C_C("45").Total - C_C("45").Exento
            End If

        Catch EX As Exception
            ' The exception is shown and then rethrown to the caller.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & C_T.Clave.Trim & "): " & EX.Message)
            ' The exception is shown and then rethrown to the caller.
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Prorates a captured monthly concept 45A amount by the days worked, and computes 45A without
    ''' a capture only for company 006, category "C". The whole result is treated as taxable.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim C_C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim C_T As CLS_TRABAJADORc = mTRABAJADOR
            Dim C_A As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim C_PE As CLS_PERIODO = mPERIODO
            Dim diaspromedio As Double
            Dim SuMa45 As Double
            Dim Suman45A As Double
            Dim DV45A As Double
            Dim DIASDELMES As Integer

            ' 45A is reset first, so any worker who matches no branch ends with a zero total.
            C_C("45A").Total = 0

            C_T.LoadKardexBasico()

            DIASDELMES = Date.DaysInMonth(Year(C_PE.FechaInicial), Month(C_PE.FechaInicial))

            ' The day count here subtracts DAUS and adds DIASO directly. The month-to-date count
            ' below is built the same way.
            SuMa45 = C_C("DVIG").Total + C_C("DVAC").Total + C_C("SEPD").Total + C_C("DPEND").Total
            SuMa45 -= C_C("DAUS").Total
            SuMa45 += C_C("DIASO").Total

            Suman45A = C_A("DVIG").AcumuladoMensual + C_A("DVAC").AcumuladoMensual + C_A("SEPD").AcumuladoMensual + C_A("DPEND").AcumuladoMensual
            Suman45A -= C_A("DAUS").AcumuladoMensual
            Suman45A += C_A("DIASO").AcumuladoMensual

            DV45A = (IIf(C_C("45A").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)) * SuMa45

            If C_C("45A").Capturado = True Then

                'Complemento de vales digital: la captura mensual se prorratea por los dias laborados
                '06-2015

                If C_T.ClaveCompania.Trim = "001" Or C_T.ClaveCompania.Trim = "004" Then

                    ' Category "C" divides the monthly capture by a fixed 30; every other category
                    ' divides by the calendar days of the month. Example: Cap1 600 over 15 days
                    ' gives 300 with "C", and about 290.32 in a 31-day month otherwise.
                    If C_T.CategoriaFactor.Trim = "C" Then
                        C_C("45A").Total = (C_C("45A").Cap1 / 30) * SuMa45
                    Else
                        C_C("45A").Total = (C_C("45A").Cap1 / DIASDELMES) * SuMa45
                    End If

                End If

                'Complemento de vales digital

                If C_T.ClaveCompania.Trim = "005" And C_T.ClaveSucursal.Trim = "005" Then

                    If C_T.CategoriaFactor.Trim = "C" Then
                        C_C("45A").Total = (C_C("45A").Cap1 / 30) * SuMa45
                    Else
                        C_C("45A").Total = (C_C("45A").Cap1 / DIASDELMES) * SuMa45
                    End If

                End If

                'Complemento de vales digital

                If C_T.ClaveCompania.Trim = "005" And C_T.ClaveSucursal.Trim = "012" Then

                    If C_T.CategoriaFactor.Trim = "C" Then
                        C_C("45A").Total = (C_C("45A").Cap1 / 30) * SuMa45
                    Else
                        C_C("45A").Total = (C_C("45A").Cap1 / DIASDELMES) * SuMa45
                    End If

                End If

                If C_T.ClaveCompania.Trim = "002" Or C_T.ClaveCompania.Trim = "003" Then
                    If C_T.CategoriaFactor.Trim = "C" Then
                        C_C("45A").Total = (C_C("45A").Cap1 / 30) * SuMa45
                    Else
                        C_C("45A").Total = (C_C("45A").Cap1 / DIASDELMES) * SuMa45
                    End If

                End If

                ' Company 006 prorates a capture only for category "S". Other categories of 006
                ' keep the zero set above.
                If C_T.ClaveCompania.Trim = "006" Then
                    If C_T.CategoriaFactor.Trim = "S" Then
                        C_C("45A").Total = (C_C("45A").Cap1 / DIASDELMES) * SuMa45
                    End If

                End If


            Else

                'CASO ESPECIAL COMPLEMENTO DE VALES DE DESPENSA DIGITALES

                If C_T.ClaveCompania.Trim = "006" Then
                    ' Without a capture, company 006 category "C" pays 10% of the daily wage per
                    ' day, capped at the daily base times the days, rounded to whole units.
                    ' Example: wage 500 over 15 days gives 750, which is kept under a cap of 1500.
                    If C_T.CategoriaFactor.Trim = "C" Then

                        DV45A = (IIf(C_C("45A").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)) * SuMa45
                        DV45A = Math.Round(DV45A, 0)

                        C_C("45A").Total = (C_T.SueldoDiario * 0.1) * SuMa45
                        If C_C("45A").Total > DV45A Then
                            C_C("45A").Total = DV45A
                        End If

                    End If
                End If

            End If

            ' No exemption applies, so Gravado equals the full total.
            C_C("45A").Exento = 0
            C_C("45A").Gravado = C_C("45A").Total - C_C("45A").Exento

        Catch EX As Exception
            ' Exceptions here are only displayed and are not rethrown, so the run continues with
            ' whatever 45A held.
            MessageBox.Show("p_45A_ComplementoVales : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' The global Subsidio_Incap parameter acts as a switch. 0 skips the concept, 1 makes it fully
    ''' taxable and 2 fully exempt; other values compute the total but leave Exento and Gravado
    ''' untouched.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim C_C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim C_T As CLS_TRABAJADORc = mTRABAJADOR

            If MOD_GLOBAL.gPARAMS02.Subsidio_Incap = 0 Then
                GoTo SALIR
            End If

            ' The first non-zero capture wins. Cap1 is days paid at 40% of the daily wage (for
            ' example, 400 times 0.4 times 3 gives 480). Cap2 is days at the full daily wage, and
            ' Cap3 is a fixed amount. If all three are zero, the total keeps its prior value.
            If C_C("46").Cap1 <> 0 Then
                C_C("46").Total = C_T.SueldoDiario * 0.4 * C_C("46").Cap1
            ElseIf C_C("46").Cap2 <> 0 Then
                C_C("46").Total = C_T.SueldoDiario * C_C("46").Cap2
            ElseIf C_C("46").Cap3 <> 0 Then
                C_C("46").Total = C_C("46").Cap3
            End If

            If MOD_GLOBAL.gPARAMS02.Subsidio_Incap = 1 Then
                C_C("46").Exento = 0
                C_C("46").Gravado = C_C("46").Total
            End If

            If MOD_GLOBAL.gPARAMS02.Subsidio_Incap = 2 Then
                C_C("46").Exento = C_C("46").Total
                C_C("46").Gravado = 0
            End If

SALIR:

        Catch EX As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the first non-zero capture into concept 50 and adds it to the PGR1 taxable base as
    ''' fully taxable.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim C_C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If C_C("50").Cap1 <> 0 Then
                C_C("50").Total = C_C("50").Cap1
            ElseIf C_C("50").Cap2 <> 0 Then
                C_C("50").Total = C_C("50").Cap2
            ElseIf C_C("50").Cap3 <> 0 Then
                C_C("50").Total = C_C("50").Cap3
            End If

            ' The total is added even when no capture was found, in which case the prior value of
            ' 50 is used. Calling this twice in one run adds it twice.
            C_C("PGR1").Total += C_C("50").Total

            C_C("50").Exento = 0
            C_C("50").Gravado = C_C("50").Total - C_C("50").Exento

        Catch EX As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like p_50_AJUSTE_SUELDOS_NETOS_ for concept 56B: the first non-zero capture becomes
    ''' the total and is added to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim C_C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If C_C("56B").Cap1 <> 0 Then
                C_C("56B").Total = C_C("56B").Cap1
            ElseIf C_C("56B").Cap2 <> 0 Then
                C_C("56B").Total = C_C("56B").Cap2
            ElseIf C_C("56B").Cap3 <> 0 Then
                C_C("56B").Total = C_C("56B").Cap3
            End If

            C_C("PGR1").Total += C_C("56B").Total

            C_C("56B").Exento = 0
            C_C("56B").Gravado = C_C("56B").Total - C_C("56B").Exento

        Catch EX As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 890Z takes Cap1 only when captured; otherwise its total is not changed.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim C_C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If C_C("890Z").Capturado = True Then
                C_C("890Z").Total = C_C("890Z").Cap1
            End If

        Catch EX As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 590Z takes Cap1 only when captured; otherwise its total is not changed.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim C_C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If C_C("590Z").Capturado = True Then
                C_C("590Z").Total = C_C("590Z").Cap1
            End If

        Catch EX As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the 51B tax on the amounts of concepts 08A, 31 and 31A that are flagged Reglamento
    ''' 86. Each amount is taxed at an effective rate found by spreading it over a month and
    ''' comparing table results with and without it.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim C_C As CLS_COLLECTION_CONCEPTOS
        Dim SueldoMensual As Double
        Dim ConceptoGRGR As Double
        Dim ConceptoPGT1 As Double
        Dim ConceptoBIBI As Double
        Dim ConceptoISPT As Double
        Dim ConceptoBIBP As Double
        Dim ISPTReal86 As Double
        Dim ISPTReal114 As Double
        Dim DiasDelMes As Integer
        Dim LCALCULO_1 As New CLS_IMPUESTOS
        Dim LCALCULO_2 As New CLS_IMPUESTOS
        Dim LCALCULO_3 As New CLS_IMPUESTOS

        Try
            C_C = mCONCEPTOS

            DiasDelMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            ' The monthly wage always uses 30 days, whatever the actual length of the month. The
            ' tax on that wage alone becomes the reference for every comparison below.
            SueldoMensual = mTRABAJADOR.SueldoDiario * 30

            ISPTReal86 = 0
            ISPTReal114 = 0

            LCALCULO_1.CalculoReglamento113SinSubsEmp_(SueldoMensual)

            ' A captured 51B replaces the whole calculation.
            If C_C("51B").Capturado = True Then
                C_C("51B").Total = C_C("51B").Cap1
                GoTo SALIR
            End If

            ' Each qualifying amount is turned into a monthly equivalent with amount/365*30.4. The
            ' extra tax it causes over the wage alone, divided by that equivalent, gives a rate
            ' that is applied to the full amount. Example: 36500 becomes 3040 per month; if the
            ' extra tax is 304, the rate is 0.1 and the tax is 3650.
            If C_C("08A").Reglamento = 86 Then
                ConceptoBIBP = C_C("08A").Total
                ConceptoPGT1 = ConceptoBIBP / 365 * 30.4
                ConceptoGRGR = SueldoMensual + ConceptoPGT1
                LCALCULO_2.CalculoReglamento113SinSubsEmp_(ConceptoGRGR)
                ConceptoISPT = LCALCULO_2.ISPT - LCALCULO_1.ISPT
                If ConceptoPGT1 <> 0 Then
                    ConceptoBIBI = ConceptoISPT / ConceptoPGT1
                    ISPTReal114 = ConceptoBIBP * ConceptoBIBI
                Else
                    ISPTReal114 = 0
                End If
            Else
                ISPTReal114 = 0
            End If

            If C_C("31").Reglamento = 86 Then
                ' For concept 31 only the part above its exempt counterpart EX31 is taxed.
                ConceptoBIBP = C_C("31").Total - C_C("EX31").Total
                ConceptoPGT1 = ConceptoBIBP / 365 * 30.4
                ConceptoGRGR = SueldoMensual + ConceptoPGT1
                ' LCALCULO_2 is reused for each item, so its ISPT reflects only the latest call.
                ' Each item is therefore measured alone against the wage, not stacked on the
                ' others.
                LCALCULO_2.CalculoReglamento113SinSubsEmp_(ConceptoGRGR)
                ConceptoISPT = LCALCULO_2.ISPT - LCALCULO_1.ISPT
                If ConceptoPGT1 <> 0 Then
                    ConceptoBIBI = ConceptoISPT / ConceptoPGT1
                    ISPTReal86 += ConceptoBIBP * ConceptoBIBI
                Else
                    ISPTReal86 += 0
                End If
            Else
                ISPTReal86 += 0
            End If


            If C_C("31A").Reglamento = 86 Then
                ConceptoBIBP = C_C("31A").Total
                ConceptoPGT1 = ConceptoBIBP / 365 * 30.4
                ConceptoGRGR = SueldoMensual + ConceptoPGT1
                LCALCULO_2.CalculoReglamento113SinSubsEmp_(ConceptoGRGR)
                ConceptoISPT = LCALCULO_2.ISPT - LCALCULO_1.ISPT
                If ConceptoPGT1 <> 0 Then
                    ConceptoBIBI = ConceptoISPT / ConceptoPGT1
                    ISPTReal86 += ConceptoBIBP * ConceptoBIBI
                Else
                    ISPTReal86 += 0
                End If
            Else
                ISPTReal86 += 0
            End If

            ' The 08A result and the 31/31A results are summed and floored at zero.
            C_C("51B").Total = ISPTReal86 + ISPTReal114

            If C_C("51B").Total < 0 Then C_C("51B").Total = 0

SALIR:

        Catch EX As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates the whole calculation to the shared CalculaISRNominaSegunTabla routine and
    ''' rethrows any error after showing it.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch EX As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & EX.Message)
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Computes the period's tax from bracket tables on a monthly base. In non-final periods the
    ''' base is projected from the days worked; on the month-end period it is the actual month total
    ''' less what was already withheld. The net result of tax minus credit is placed in 51 or 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim C_T As CLS_TRABAJADORc

        Try
            C_T = mTRABAJADOR
            Dim C_C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim C_PE As CLS_PERIODO = mPERIODO
            Dim C_A As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim BaseGravableMensual As Double
            Dim LimiteInferior As Double
            Dim CuotaFija As Double
            Dim Porcentaje As Double
            Dim Subsidio As Double
            Dim ISR As Double
            Dim Creditos As Double
            Dim ISRdelMes As Double
            Dim ISRPeriodoAjuste As Double
            Dim DiasProyecta As Double
            Dim SUMAN25 As Double
            Dim ACUM_MEN As Double
            Dim DiasDelMes As Integer

            DiasProyecta = MOD_GLOBAL.gPARAMS02.DiasProyecta
            ' Days worked in this period. It includes DIASC and excludes DIASO, unlike the day
            ' counts in the voucher methods. ACUM_MEN holds the same count for earlier periods of
            ' the month.
            SUMAN25 = C_C("DVIG").Total + C_C("SEPD").Total + C_C("DPEND").Total + C_C("DVAC").Total + C_C("DIASC").Total - C_C("DAUS").Total
            ACUM_MEN = C_A("DVIG").AcumuladoMensual + C_A("SEPD").AcumuladoMensual + C_A("DPEND").AcumuladoMensual + C_A("DVAC").AcumuladoMensual + C_A("DIASC").AcumuladoMensual
            ACUM_MEN -= C_A("DAUS").AcumuladoMensual   'Se pasaron valores a positivos 03-2016

            ' Only this period's taxable totals decide whether tax is computed. With none, IMP1,
            ' SUBS and CRED are zeroed.
            If (C_C("PGR1").Total + C_C("PSGR").Total) > 0 Then
                If C_PE.IsMesFin = True Then
                    ' At month end the base is the actual month's taxable income. In other
                    ' periods, income to date is divided by the days to date and scaled to
                    ' DiasProyecta. Example: 10000 over 15 days with DiasProyecta 30.4 gives
                    ' 20266.67. Zero or negative SUMAN25 gives a base of 0.
                    BaseGravableMensual = IIf(SUMAN25 > 0, C_A("PGR1").AcumuladoMensual + C_C("PGR1").Total + C_A("PSGR").AcumuladoMensual + C_C("PSGR").Total, 0)

                Else
                    BaseGravableMensual = IIf(SUMAN25 > 0, (C_A("PGR1").AcumuladoMensual + C_C("PGR1").Total + C_A("PSGR").AcumuladoMensual + C_C("PSGR").Total) / (SUMAN25 + ACUM_MEN) * DiasProyecta, 0)
                End If

                ' A captured PGR1 replaces both the period total and the monthly base, bypassing
                ' the projection.
                If C_C("PGR1").Cap1 <> 0 Then
                    C_C("PGR1").Total = C_C("PGR1").Cap1
                    BaseGravableMensual = C_C("PGR1").Total
                ElseIf C_C("PGR1").Cap2 <> 0 Then
                    C_C("PGR1").Total = C_C("PGR1").Cap2
                    BaseGravableMensual = C_C("PGR1").Total
                ElseIf C_C("PGR1").Cap3 <> 0 Then
                    C_C("PGR1").Total = C_C("PGR1").Cap3
                    BaseGravableMensual = C_C("PGR1").Total
                End If

                Dim IMPUESTO113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseGravableMensual)

                Dim IMPUESTO114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseGravableMensual)

                Dim SUBSIDIO_EMPLEO As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseGravableMensual)

                LimiteInferior = IMPUESTO113.LimiteInferior
                CuotaFija = IMPUESTO113.CuotaFija
                Porcentaje = IMPUESTO113.Excedente / 100

                ' Tax from the bracket table: the excess over the lower limit times the
                ' percentage, plus the fixed quota. Example: base 20000, limit 15000, 20% and
                ' quota 1000 give 2000.
                ISRdelMes = ((BaseGravableMensual - LimiteInferior) * Porcentaje) + CuotaFija

                ' At month end the month's tax minus what IMP1 already took earlier in the month
                ' leaves this period's share. Otherwise the projected monthly tax is prorated to
                ' this period's days.
                If C_PE.IsMesFin = True Then
                    ISRdelMes -= C_A("IMP1").AcumuladoMensual
                Else
                    ISRdelMes = ISRdelMes / DiasProyecta * SUMAN25
                End If

                C_C("IMP1").Total = ISRdelMes

                If C_C("IMP1").Capturado Then C_C("IMP1").Total = C_C("IMP1").Cap1

                C_C("SUBS").Total = 0
                ' The credit is the fixed quota of the table 115 bracket for the same base. At
                ' month end the credit already given is subtracted, and the rest is prorated by
                ' SUMAN25 over the period's Dias. Otherwise it is prorated by DiasProyecta.
                Creditos = SUBSIDIO_EMPLEO.CuotaFija

                If C_PE.IsMesFin = True Then
                    Creditos -= C_A("CRED").AcumuladoMensual
                    Creditos = (Creditos / C_PE.Dias * SUMAN25)
                Else
                    Creditos = (Creditos / DiasProyecta * SUMAN25)
                End If


                C_C("CRED").Total = Creditos

                If C_C("CRED").Capturado Then
                    C_C("CRED").Total = C_C("CRED").Cap1
                End If

            Else

                'SI NO HAY PERC. GRAV.
                C_C("IMP1").Total = 0
                C_C("SUBS").Total = 0
                C_C("CRED").Total = 0

            End If

            ' A positive net goes to 51; a negative net goes to 51A as a negative amount. Exactly
            ' zero writes neither, so both keep their earlier values.
            ISRPeriodoAjuste = C_C("IMP1").Total - C_C("CRED").Total

            If ISRPeriodoAjuste > 0 Then
                C_C("51").Total = ISRPeriodoAjuste
                C_C("51A").Total = 0
            ElseIf ISRPeriodoAjuste < 0 Then
                C_C("51").Total = 0
                C_C("51A").Total = ISRPeriodoAjuste
            End If

            'ISPT DEVOLUCIONES Y AJUSTES POR AUSENTISMO, etc.
            If C_PE.IsMesFin = True And C_C("PERC").Total > 0 Then

                Dim DiasMes As Integer
                Dim DiasTrabajados As Double

                DiasMes = Date.DaysInMonth(Year(C_PE.FechaInicial), Month(C_PE.FechaInicial))

                DiasTrabajados = 0

                DiasTrabajados += C_C("DVIG").Total + C_C("SEPD").Total + C_C("DPEND").Total + C_C("DVAC").Total

                'Quitamos ausencias y faltas.

                DiasTrabajados = DiasTrabajados - (C_C("DAUS").Total + IIf(C_C("DINCAP").Total < 0, C_C("DINCAP").Total * -1, C_C("DINCAP").Total))

                DiasTrabajados += C_A("DVIG").AcumuladoMensual + C_A("SEPD").AcumuladoMensual + C_A("DPEND").AcumuladoMensual + C_A("DVAC").AcumuladoMensual

                'Quitamos ausencias y faltas.
                DiasTrabajados = DiasTrabajados - (C_A("DAUS").AcumuladoMensual + IIf(C_A("DINCAP").AcumuladoMensual < 0, C_A("DINCAP").AcumuladoMensual * -1, C_A("DINCAP").AcumuladoMensual))

                If C_T.Aplica_Dev_ISR = True And C_C("IMP1").Total < 0 Then

                    C_C("800").Total = C_C("IMP1").Total * -1
                    C_C("51").Total = 0
                    ' The credit is prorated by the month's calendar days over the days worked in
                    ' the whole month, and stored as a negative 51A.
                    C_C("51A").Total = (C_C("CRED").Total / DiasMes) * DiasTrabajados * -1

                    If C_C("PERC").Total <= 0 Then
                        C_C("IMP1").Total = 0
                        C_C("CRED").Total = 0
                        C_C("800").Total = 0
                    End If

                Else

                    If C_T.Aplica_Dev_ISR = False And C_C("IMP1").Total < 0 Then
                        C_C("IMP1").Total = 0
                        C_C("CRED").Total = 0
                        C_C("51").Total = 0
                        C_C("51A").Total = 0
                    End If

                End If

            End If

            ' Captures are applied last, so they override everything above. If both 51 and 51A are
            ' captured, 51A is checked second: 51 ends at zero and 51A takes its capture.
            If C_C("51").Capturado = True Then

                C_C("51").Total = C_C("51").Cap1
                C_C("51A").Total = 0
            End If

            If C_C("51A").Capturado = True Then
                C_C("51").Total = 0
                C_C("51A").Total = C_C("51A").Cap1
            End If


        Catch EX As Exception
            MessageBox.Show("d_51_ISR_ (" & C_T.Clave.Trim & "): " & EX.Message)
            ' The exception is shown and then rethrown to the caller.
            Throw
        End Try

    End Function

End Class
