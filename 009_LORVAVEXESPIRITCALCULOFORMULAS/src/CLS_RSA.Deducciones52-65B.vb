' Computes deduction concepts 52 through 65B for one worker and period by writing Total, Cap and
' Saldo values into the concept collection passed as mCONCEPTOS; each function returns Nothing, so
' its result exists only in that collection. Most follow one pattern: when a concept is flagged
' Capturado it takes a manually entered Cap value, otherwise a formula runs over day-count
' concepts, gPARAMS02 parameters and global DataTables of rates, absences and credit ranges.
' Several functions read totals that earlier steps fill (53 reads 45, 54 reads 42, 55 reads 51 and
' 52), so the caller's order matters. Each function catches any exception, shows it in a
' MessageBox and goes on, keeping whatever totals were already written.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Data
Imports System.Windows.Forms
Imports Minetra.PACK.Excepciones
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_RSA
    Implements I_FORMULARIO


    ''' <summary>
    ''' Sets concept 52 from a captured amount or from rate-table percentages applied to the
    ''' integrated salary and the paid days; also zeroes 52A in the computed branch. The rates come
    ''' from the newest dbPORCIMSS row dated on or before the period end.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim C_DEDUCCIONES = mCONCEPTOS
            Dim M_PERIODO = mPERIODO
            Dim M_TRABAJADOR = mTRABAJADOR
            Dim M_ANUALES = mANUALES

            ' Every threshold, cap and excess below is scaled by this global parameter value.
            Dim S_MINIMO As Double = gPARAMS02.SalarioMinimoDf
            Dim SALARIO_MINIMO As Double = GetSalarioMinimo_(M_TRABAJADOR, M_PERIODO)
            ' Days in the month of the period's start date; it only feeds the 31-day test for the
            ' extra day.
            Dim Divisor As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            Dim valorVigenciaIMSS_CV, valorVigenciaIMSS_P, valorVigenciaIMSS_CF As Double
            Dim PatronTotal_I, PatronVG_I, TRABAJADOR_I As Double
            Dim cvt, ivt As Double
            Dim cvst, ivst As Integer
            Dim drTmp As System.Data.DataRow

            ' Counts DAUS days for the month (accumulated plus current) minus the month's DINCAP,
            ' DIASM and DIAST days. For example, 5 accumulated + 4 current − 1 DINCAP = 8, which
            ' is above 7 and triggers the recalculation of paid days further down.
            Dim DIAS_HVacasNoPagadas As Integer = CInt(M_ANUALES("DAUS").AcumuladoMensual + C_DEDUCCIONES("DAUS").Total)
            DIAS_HVacasNoPagadas = CInt(DIAS_HVacasNoPagadas - (M_ANUALES("DINCAP").AcumuladoMensual + M_ANUALES("DIASM").AcumuladoMensual + M_ANUALES("DIAST").AcumuladoMensual))
            DIAS_HVacasNoPagadas = CInt(DIAS_HVacasNoPagadas - (C_DEDUCCIONES("DINCAP").Total + C_DEDUCCIONES("DIASM").Total + C_DEDUCCIONES("DIAST").Total))

            ' Sum of six current day concepts, without the extra day; it is the divisor for
            ' DESCANSO_PORC.
            Dim DIAS_COBRADOS As Integer = CInt(C_DEDUCCIONES("DVIG").Total + C_DEDUCCIONES("DVAC").Total + C_DEDUCCIONES("DPEND").Total + C_DEDUCCIONES("DIASC").Total + C_DEDUCCIONES("SEPD").Total + C_DEDUCCIONES("DPXP").Total)
            Dim INT_PAGO_CONFIANZA As Integer = 0
            ' Adds one paid day only when all five hold: a 31-day month, TipoNomina 2, a month-end
            ' period, a worker type starting with "C", and the PagoConfianza parameter. VB's And
            ' evaluates every operand, so each property is read even when an earlier one is false.
            If Divisor = 31 And M_PERIODO.TipoNomina = 2 And M_PERIODO.IsMesFin And Mid(M_TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then INT_PAGO_CONFIANZA = 1
            Dim DIAS_INCAP_FALTAS As Integer
            Dim DIAS_AUSENTISMOS As Integer

            ' Captured entries take the first nonzero of Cap1, Cap2, Cap3 in that order, or 0.
            ' Only a Cap1 value is also added to DNOM's total.
            Dim C_CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("52")
            If C_CONCEPTO.Capturado Then
                If C_CONCEPTO.Cap1 <> 0 Then
                    C_CONCEPTO.Total = C_CONCEPTO.Cap1
                    mCONCEPTOS("DNOM").Total += C_CONCEPTO.Cap1
                ElseIf C_CONCEPTO.Cap2 <> 0 Then
                    C_CONCEPTO.Total = C_CONCEPTO.Cap2
                ElseIf C_CONCEPTO.Cap3 <> 0 Then
                    C_CONCEPTO.Total = C_CONCEPTO.Cap3
                Else : C_CONCEPTO.Total = 0
                End If

            Else

                'Si el sueldo integrado es menor a la suma del (salario minimo + salario minimo * 0.0452) no se calcula la cuota a pagar
                If M_TRABAJADOR.SueldoIntegrado < S_MINIMO * 1.0452 Then
                    ' Zero is written and the rate lookup is skipped entirely, and 52A is left as
                    ' it was. With S_MINIMO = 100 the cutoff is 104.52.
                    C_DEDUCCIONES("52").Total = 0 'cambio 10.5.2016
                Else
                    Dim vac_porc As Double = (C_DEDUCCIONES("DVAC").Total * C_DEDUCCIONES("21").Total + C_DEDUCCIONES("30").Total) / 365

                    Dim DESCANSO_PORC As Double = (C_DEDUCCIONES("10").Total + C_DEDUCCIONES("19").Total + C_DEDUCCIONES("18").Total + C_DEDUCCIONES("17").Total + C_DEDUCCIONES("45").Total) / DIAS_COBRADOS

                    'evaluar la fecha de entrada vs fecha de vigencia
                    Dim SueldoFinal As Double = M_TRABAJADOR.SueldoIntegrado
                    ' Only the most recent rate row dated on or before the period's final date is
                    ' used. With no row, every rate stays 0 and the computed quota is 0.
                    Dim dr() As DataRow = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")

                    ' IsDBNull checks turn null columns into 0. cvst and ivst are Integer, so the
                    ' caps they hold are converted to whole multiples of S_MINIMO on assignment.
                    If dr.Length > 0 Then
                        drTmp = dr(0)
                        PatronTotal_I = IIf(Not IsDBNull(drTmp("cpt")), drTmp("cpt"), 0)
                        PatronVG_I = IIf(Not IsDBNull(drTmp("pdt")), drTmp("pdt"), 0)
                        TRABAJADOR_I = IIf(Not IsDBNull(drTmp("crpt")), drTmp("crpt"), 0)
                        ivt = IIf(Not IsDBNull(drTmp("ivt")), drTmp("ivt"), 0)
                        cvt = IIf(Not IsDBNull(drTmp("cvt")), drTmp("cvt"), 0)
                        cvst = IIf(Not IsDBNull(drTmp("cvst")), drTmp("cvst"), 0)
                        ivst = IIf(Not IsDBNull(drTmp("ivst")), drTmp("ivst"), 0)

                    End If
                    'Dias Cobrados para precepciones fijas 
                    Dim DIAS_COBRADOS_FIJOS As Integer = C_DEDUCCIONES("DVIG").Total + C_DEDUCCIONES("DVAC").Total + C_DEDUCCIONES("DPEND").Total + C_DEDUCCIONES("DIASC").Total + C_DEDUCCIONES("SEPD").Total + INT_PAGO_CONFIANZA + C_DEDUCCIONES("DPXP").Total
                    'Dias Cobrados solo con INCAPACIDADES 
                    DIAS_INCAP_FALTAS = C_DEDUCCIONES("DINCAP").Total + C_DEDUCCIONES("DIASM").Total + C_DEDUCCIONES("DIAST").Total
                    If mPERIODO.Categoria = "QUINCENAL" And DIAS_INCAP_FALTAS >= 15 Then DIAS_COBRADOS_FIJOS -= INT_PAGO_CONFIANZA
                    ' Absence days are the current DAUS total minus those days. The clamps below
                    ' keep all three counts at 0 or above.
                    DIAS_AUSENTISMOS = C_DEDUCCIONES("DAUS").Total - DIAS_INCAP_FALTAS
                    '---------------------------------------------------------
                    'Obtenemos los dias cobrados para el pago de las cuotas
                    DIAS_COBRADOS_FIJOS = IIf(DIAS_COBRADOS_FIJOS <= 0, 0, DIAS_COBRADOS_FIJOS)
                    DIAS_INCAP_FALTAS = IIf(DIAS_INCAP_FALTAS <= 0, 0, DIAS_INCAP_FALTAS)
                    DIAS_AUSENTISMOS = IIf(DIAS_AUSENTISMOS <= 0, 0, DIAS_AUSENTISMOS)

                    'SOLO AQUI ESTA EN DONDE LOS AUSENTISMOS SE CALCULAN DE ACUERDO A COMO EL 
                    '   SINDICATO DE LA EMPRESA LO TIENE PACTADO
                    'VALIDAREMOS EN EL CASO DE ROLES PORQUE NO ESTA REALIZADO ESTE PROCESO Y
                    '   SI CUMPLIMOS CON LO CAPTURADO EN CRITERIOS DE FALTAS IMPACTA DIRECTAMENTE EN ESTE HABER

                    If DIAS_HVacasNoPagadas > 7 Then
                        DIAS_COBRADOS_FIJOS = DIAS_INCAP_FALTAS + DIAS_AUSENTISMOS
                        DIAS_INCAP_FALTAS = 0
                        DIAS_AUSENTISMOS = 0
                    End If
                    'EN CASO DE TENER COMO SUMA DE FALTAS + AUSENTISMOS > DIAS_COBRADOS_FIJOS
                    '   LOS PONDREMOS EN CERO PARA EFECTO DE CALCULOS
                    If DIAS_COBRADOS_FIJOS < (DIAS_INCAP_FALTAS + DIAS_AUSENTISMOS) Then
                        DIAS_INCAP_FALTAS = 0
                        DIAS_AUSENTISMOS = 0
                    End If

                    ' This part is charged only on the salary above three times S_MINIMO, and a
                    ' negative result becomes 0. For example, a salary of 500, S_MINIMO 100, a
                    ' rate of 1.1 and 15 days give (500 − 300) × 0.011 × 15 = 33.
                    valorVigenciaIMSS_CF = (SueldoFinal - (S_MINIMO * 3)) * (PatronTotal_I / 100) * (DIAS_COBRADOS_FIJOS + DIAS_AUSENTISMOS)
                    If valorVigenciaIMSS_CF < 0 Then valorVigenciaIMSS_CF = 0
                    ' The P and CV parts apply their percentages to the full integrated salary
                    ' over the same paid-plus-absence days.
                    valorVigenciaIMSS_P = (SueldoFinal * (PatronVG_I / 100) * (DIAS_COBRADOS_FIJOS + DIAS_AUSENTISMOS))
                    valorVigenciaIMSS_CV = (SueldoFinal * (TRABAJADOR_I / 100) * (DIAS_COBRADOS_FIJOS + DIAS_AUSENTISMOS))

                    ' The salary base is capped at ivst times S_MINIMO and uses only the fixed
                    ' paid days. For example, with ivst 25 and S_MINIMO 100, a salary of 3000 is
                    ' charged on 2500. cvt uses the same rule with cvst.
                    If M_TRABAJADOR.SueldoIntegrado >= ivst * S_MINIMO Then
                        ivt = (S_MINIMO * ivst) * (ivt / 100) * DIAS_COBRADOS_FIJOS
                    Else
                        ivt = (M_TRABAJADOR.SueldoIntegrado) * (ivt / 100) * DIAS_COBRADOS_FIJOS
                    End If

                    If M_TRABAJADOR.SueldoIntegrado >= cvst * S_MINIMO Then
                        cvt = (S_MINIMO * cvst) * (cvt / 100) * DIAS_COBRADOS_FIJOS
                    Else
                        cvt = (M_TRABAJADOR.SueldoIntegrado) * (cvt / 100) * DIAS_COBRADOS_FIJOS
                    End If

                    If valorVigenciaIMSS_CF < 0 Then valorVigenciaIMSS_CF = 0 'cambio 10.5.2016
                    ' The concept total is the sum of the five parts; 52A is reset so no separate
                    ' amount remains from earlier runs.
                    mCONCEPTOS("52").Total = valorVigenciaIMSS_CF + valorVigenciaIMSS_P + valorVigenciaIMSS_CV + ivt + cvt
                    mCONCEPTOS("52A").Total = 0
                End If
            End If

        Catch ex As Exception
            ' Any failure, such as a missing concept key, only shows a message. Totals written
            ' before the failure are kept.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' A captured nonzero Cap1 sets both 53 and 45. A captured entry with Cap1 = 0 changes nothing.
    ''' Otherwise 53 copies 45's current total, so 45 must already be computed.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim C_DEDUCCIONES = mCONCEPTOS
            Dim C_CONCEPTO As CLS_CONCEPTO = C_DEDUCCIONES("53")
            If C_CONCEPTO.Capturado Then
                If C_CONCEPTO.Cap1 <> 0 Then
                    C_CONCEPTO.Total = C_CONCEPTO.Cap1
                    C_DEDUCCIONES("45").Total = C_CONCEPTO.Cap1
                End If
            Else
                C_CONCEPTO.Total = C_DEDUCCIONES("45").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try

        Return Nothing
    End Function
    ''' <summary>
    ''' A captured nonzero Cap1 goes to both 54 and 54A. Otherwise both copy 42's total and get a
    ''' running Saldo of the annual accumulated amount plus this period's total.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim C_DEDUCCIONES = mCONCEPTOS
            Dim C_CONCEPTO As CLS_CONCEPTO = C_DEDUCCIONES("54")
            If C_CONCEPTO.Capturado Then
                If C_CONCEPTO.Cap1 <> 0 Then
                    C_CONCEPTO.Total = C_CONCEPTO.Cap1
                    C_DEDUCCIONES("54A").Total = C_CONCEPTO.Cap1
                End If
            Else
                C_DEDUCCIONES("54").Total = C_DEDUCCIONES("42").Total
                C_DEDUCCIONES("54A").Total = C_DEDUCCIONES("42").Total
                ' The annual lookup decides between an accumulated balance and a balance equal to
                ' this period's total alone. Only "54" is checked here, though "54A" is read as
                ' well.
                If Not mANUALES("54") Is Nothing Then
                    C_DEDUCCIONES("54").Saldo = mANUALES("54").AcumuladoAnual + C_DEDUCCIONES("54").Total
                    C_DEDUCCIONES("54A").Saldo = mANUALES("54A").AcumuladoAnual + C_DEDUCCIONES("54A").Total
                Else
                    C_DEDUCCIONES("54").Saldo = C_DEDUCCIONES("54").Total
                    C_DEDUCCIONES("54A").Saldo = C_DEDUCCIONES("54A").Total
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' A captured entry takes Cap1 even when it is 0. Otherwise the kardex is loaded first, then
    ''' the shared calculation receives the current totals of PERC, 51, 51A, 52 and NOGR, so those
    ''' must already hold this period's values.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim M_TRABAJADOR = mTRABAJADOR
            Dim C_DEDUCCIONES = mCONCEPTOS
            Dim M_PERIODO = mPERIODO
            If C_DEDUCCIONES("55").Capturado Then
                C_DEDUCCIONES("55").Total = C_DEDUCCIONES("55").Cap1
            Else
                M_TRABAJADOR.LoadKardexBasico()
                C_DEDUCCIONES("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(M_TRABAJADOR.ClaveCompania, M_TRABAJADOR.Clave, M_PERIODO.TipoNomina, M_PERIODO.Clave, C_DEDUCCIONES("PERC").Total, C_DEDUCCIONES("51").Total, C_DEDUCCIONES("51A").Total, C_DEDUCCIONES("52").Total, 0, 0, 0, 0, 0, 0, C_DEDUCCIONES("NOGR").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Sets concept 56 from a captured Cap value or, for workers with AplicaInfonavit, from the
    ''' credit type. Type 1 or 4 is a percentage of the integrated salary, type 2 a monthly amount
    ''' and type 3 a multiple of the minimum wage, each prorated by 30 over the effective days. At
    ''' month end a shortfall against the month's top amount is added.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim valorINFONAVIT, diasMesConIncEfecto_, diasMes_, uDia_, diasTopeInfonavit, ValorSM_Zona, montoSeguro As Double
        ' valor starts at 0, so a type 1/4 lookup that finds no row gives a total of 0.
        Dim valor As Double = 0
        Try
            Dim mP = mPERIODO
            Dim mA = mANUALES
            Dim M_TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            diasMes_ = Date.DaysInMonth(mP.FechaInicial.Year, mP.FechaInicial.Month)
            Dim C_DEDUCCIONES = mCONCEPTOS
            Dim C_CONCEPTO As CLS_CONCEPTO = C_DEDUCCIONES("56")
            If C_CONCEPTO.Capturado Then
                If C_CONCEPTO.Cap1 <> 0 Then
                    C_CONCEPTO.Total = C_CONCEPTO.Cap1
                ElseIf C_CONCEPTO.Cap2 <> 0 Then
                    C_CONCEPTO.Total = C_CONCEPTO.Cap2
                ElseIf C_CONCEPTO.Cap3 <> 0 Then
                    C_CONCEPTO.Total = C_CONCEPTO.Cap3
                Else : C_CONCEPTO.Total = 0
                End If
            Else

                'METODO TRADICIONAL
                If mTRABAJADOR.AplicaInfonavit Then
                    diasMesConIncEfecto_ = 0
                    If mTRABAJADOR.InfonavitProporcional = True Then

                        ' Proportional mode starts from the worker's DiasCalculoInfonavit. Each
                        ' matching absence or incapacity row, from the credit start date to the
                        ' period end, removes one day.
                        diasMesConIncEfecto_ = mTRABAJADOR.DiasCalculoInfonavit
                        'buscar si tuvo faltas , incapacidades en ese mes
                        Dim Condicion As String = "(cve146='" & M_TRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(M_TRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mP.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                        Dim drs() As DataRow = gdtFALTAS.Select(Condicion)
                        Dim cntTotal As Integer = drs.Length
                        Condicion = "(CLAVE_TRABAJADOR='" & M_TRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(M_TRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mP.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                        drs = gdtINCAPACIDADES.Select(Condicion)
                        cntTotal += drs.Length
                        diasMesConIncEfecto_ -= cntTotal
                        If diasMesConIncEfecto_ <= 0 Then diasMesConIncEfecto_ = 0

                    Else

                        ' Non-proportional mode uses the sum of five current day concepts as the
                        ' effective days.
                        diasMesConIncEfecto_ = C_DEDUCCIONES("DVIG").Total + C_DEDUCCIONES("DVAC").Total + C_DEDUCCIONES("DIASC").Total + C_DEDUCCIONES("DPEND").Total + C_DEDUCCIONES("SEPD").Total

                    End If

                    diasTopeInfonavit = M_TRABAJADOR.DiasTopeInfonavit

                    'OBTENER EL VALOR DE INFONAVIT DE ACUERDO AL TIPO DE CREDITO OTORGADO
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then

                        ' Credits granted up to a fixed cutoff date look up a percentage by salary
                        ' range. Later credits use ValorCredito directly as the percentage.
                        If M_TRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998") Then
                            ValorSM_Zona = CDbl(GetSalarioMinimo_(M_TRABAJADOR, mP))
                            ' The ratio of integrated salary to minimum wage selects the range
                            ' row. A row matches when its lower bound is below the ratio and its
                            ' upper bound is at or above it.
                            montoSeguro = M_TRABAJADOR.SueldoIntegrado / ValorSM_Zona 'consultar el porcentaje de credito con el SM y el sueldo integrado 23/06/2008

                            Dim dr() As DataRow = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & montoSeguro & " AND Rango_superior >= " & montoSeguro)
                            If dr.Length > 0 Then
                                'Leer el porcentaje
                                If M_TRABAJADOR.ValorCredito = 20 Then
                                    valor = CDbl(dr(0).Item("20%"))
                                ElseIf M_TRABAJADOR.ValorCredito = 25 Then
                                    valor = CDbl(dr(0).Item("25%"))
                                ElseIf M_TRABAJADOR.ValorCredito = 30 Then
                                    valor = CDbl(dr(0).Item("30%"))
                                Else
                                    valor = M_TRABAJADOR.ValorCredito
                                End If
                            End If
                        Else
                            valor = mTRABAJADOR.ValorCredito
                        End If

                        ' For example, valor 20, a salary of 400 and 15 days give 20 × 6000 / 100
                        ' = 1200. valorINFONAVIT applies the same formula to DiasTopeInfonavit to
                        ' get the month's top amount.
                        C_DEDUCCIONES("56").Total = valor * (mTRABAJADOR.SueldoIntegrado * diasMesConIncEfecto_) / 100
                        valorINFONAVIT = (mTRABAJADOR.SueldoIntegrado * diasTopeInfonavit) * (valor / 100)

                    ElseIf mTRABAJADOR.TipoCredito = 2 Then
                        ' ValorCredito is spread over 30 days. For example, 3000 / 30 × 15 days =
                        ' 1500.
                        C_DEDUCCIONES("56").Total = (mTRABAJADOR.ValorCredito / 30) * diasMesConIncEfecto_

                        valorINFONAVIT = mTRABAJADOR.ValorCredito
                        valorINFONAVIT = (valorINFONAVIT / 30) * diasTopeInfonavit

                    ElseIf mTRABAJADOR.TipoCredito = 3 Then
                        ValorSM_Zona = gPARAMS02.SalarioMinimoDf
                        ' For TipoCredito values other than 1 to 4, neither the total nor
                        ' valorINFONAVIT is set here.
                        C_DEDUCCIONES("56").Total = (ValorSM_Zona * mTRABAJADOR.ValorCredito / 30) * diasMesConIncEfecto_
                        valorINFONAVIT = ValorSM_Zona * mTRABAJADOR.ValorCredito
                        valorINFONAVIT = (valorINFONAVIT / 30) * diasTopeInfonavit
                    End If

                    ' At month end, a positive total is topped up to the month's top amount. For
                    ' example, a top of 3100 with 1500 accumulated and 1500 now adds 100. The
                    ' added amount is also recorded in Cap3.
                    If mP.IsMesFin Then
                        Dim descuento As Double
                        If Not C_DEDUCCIONES("56").Total <= 0 Then

                            descuento = valorINFONAVIT - (mA("56").AcumuladoMensual + C_DEDUCCIONES("56").Total)
                            If descuento > 0 Then
                                C_DEDUCCIONES("56").Cap3 = descuento
                                C_DEDUCCIONES("56").Total += descuento
                            End If

                        End If
                    End If

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try

        Return Nothing
    End Function
    ''' <summary>
    ''' There is no Capturado check: the first nonzero of Cap1, Cap2, Cap3 becomes the total. If all
    ''' three are 0, the existing total is kept.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim C_DEDUCCIONES = mCONCEPTOS
            Dim C_CONCEPTO As CLS_CONCEPTO = C_DEDUCCIONES("56A")
            If C_CONCEPTO.Cap1 <> 0 Then
                C_CONCEPTO.Total = C_CONCEPTO.Cap1
            ElseIf C_CONCEPTO.Cap2 <> 0 Then
                C_CONCEPTO.Total = C_CONCEPTO.Cap2
            ElseIf C_CONCEPTO.Cap3 <> 0 Then
                C_CONCEPTO.Total = C_CONCEPTO.Cap3

            End If

        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Same rule as 56A. When every Cap is 0 the total is left unchanged, not zeroed.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim C_DEDUCCIONES = mCONCEPTOS
            Dim C_CONCEPTO As CLS_CONCEPTO = C_DEDUCCIONES("56C")

            If C_CONCEPTO.Cap1 <> 0 Then
                C_CONCEPTO.Total = C_CONCEPTO.Cap1
            ElseIf C_CONCEPTO.Cap2 <> 0 Then
                C_CONCEPTO.Total = C_CONCEPTO.Cap2
            ElseIf C_CONCEPTO.Cap3 <> 0 Then
                C_CONCEPTO.Total = C_CONCEPTO.Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' A captured entry takes Cap1 or 0. Otherwise the fixed CuotaSindicalMonto is charged only in
    ''' a month-end period, for CategoriaFactor "S" workers with a positive concept 01 total. In
    ''' every other case the total is left untouched.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim C_DEDUCCIONES = mCONCEPTOS
            Dim M_PERIODO = mPERIODO
            Dim C_CONCEPTO As CLS_CONCEPTO = C_DEDUCCIONES("58")

            If C_CONCEPTO.Capturado Then
                If C_CONCEPTO.Cap1 <> 0 Then
                    C_CONCEPTO.Total = C_CONCEPTO.Cap1
                Else
                    C_CONCEPTO.Total = 0
                End If
            Else
                If M_PERIODO.IsMesFin Then
                    'AQUI SE VUELVE EL COBRO DE CUOTA VARIABLE 31/07/2008
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And C_DEDUCCIONES("01").Total > 0 Then C_DEDUCCIONES("58").Total = gPARAMS02.CuotaSindicalMonto

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Outside capture, the InscripcionSindical amount is charged to "S" workers only while their
    ''' annual PERC accumulation is still 0, that is, before any perceptions have been accumulated
    ''' that year.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try


            Dim C_DEDUCCIONES = mCONCEPTOS
            Dim C_CONCEPTO As CLS_CONCEPTO = C_DEDUCCIONES("58A")
            If C_CONCEPTO.Capturado Then
                If C_CONCEPTO.Cap1 <> 0 Then
                    C_CONCEPTO.Total = C_CONCEPTO.Cap1
                Else
                    C_CONCEPTO.Total = 0
                End If
            Else

                If mTRABAJADOR.CategoriaFactor.Trim = "S" And mANUALES("PERC").AcumuladoAnual = 0 Then
                    C_DEDUCCIONES("58A").Total = gPARAMS02.InscripcionSindical
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
        Return Nothing
    End Function

    Public Function d_58B_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            Dim C_DEDUCCIONES = mCONCEPTOS
            Dim C_CONCEPTO As CLS_CONCEPTO = C_DEDUCCIONES("58B")
            ' The reset makes a captured nonzero Cap1 the only way for 58B to be nonzero.
            C_DEDUCCIONES("58B").Total = 0
            If C_CONCEPTO.Capturado Then
                If C_CONCEPTO.Cap1 <> 0 Then
                    C_DEDUCCIONES("58B").Total = C_CONCEPTO.Cap1
                Else
                    C_DEDUCCIONES("58B").Total = 0
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' A captured entry takes Cap1 or 0. Otherwise the meal discount applies when the
    ''' DescuentoComedor parameter is on, PERC is positive and USO_COMEDOR does not start with "N".
    ''' A worker with no extra-data row has an empty value and so is charged.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try                                        'INCORPORADO 10/01/2008

            Dim C_DEDUCCIONES = mCONCEPTOS
            Dim M_TRABAJADOR = mTRABAJADOR
            Dim M_PERIODO = mPERIODO
            Dim ValorSM_Zona As Double = gPARAMS02.SalarioMinimoDf

            If C_DEDUCCIONES("59").Capturado Then
                If C_DEDUCCIONES("59").Cap1 <> 0 Then
                    C_DEDUCCIONES("59").Total = C_DEDUCCIONES("59").Cap1
                Else
                    C_DEDUCCIONES("59").Total = 0
                End If
            Else
                Dim uComedor As String = ""

                Dim dr() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & M_TRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                If dr.Length > 0 Then uComedor = dr(0)("USO_COMEDOR")

                If gPARAMS02.DescuentoComedor And C_DEDUCCIONES("PERC").Total > 0 And Mid(uComedor.Trim.ToUpper, 1, 1) <> "N" Then
                    Dim DIAS_COBRADOS_FIJOS As Integer = C_DEDUCCIONES("DVIG").Total + C_DEDUCCIONES("DPEND").Total + C_DEDUCCIONES("SEPD").Total

                    ' One day is subtracted for TipoNomina 1 and two for any other type. For
                    ' example, 15 days in a type 2 payroll charge 13 × Alimentos, and a count of 0
                    ' or less charges nothing.
                    DIAS_COBRADOS_FIJOS = DIAS_COBRADOS_FIJOS - IIf(M_PERIODO.TipoNomina = 1, 1, 2)
                    C_DEDUCCIONES("59").Total = IIf(DIAS_COBRADOS_FIJOS > 0, gPARAMS02.Alimentos * DIAS_COBRADOS_FIJOS, 0)
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
        Return Nothing
    End Function
    Public Function d_60A_SEGVIDAMONT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim C_DEDUCCIONES = mCONCEPTOS
            Dim C_CONCEPTO As CLS_CONCEPTO = C_DEDUCCIONES("60A")

            Dim M_TRABAJADOR = mTRABAJADOR
            Dim M_PERIODO = mPERIODO

            ' As with 58B, the total is cleared first, so only a captured nonzero Cap1 produces an
            ' amount.
            C_DEDUCCIONES("60A").Total = 0
            If C_CONCEPTO.Capturado Then
                If C_CONCEPTO.Cap1 <> 0 Then
                    C_DEDUCCIONES("60A").Total = C_CONCEPTO.Cap1
                Else : C_DEDUCCIONES("60A").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_60A_SEGVIDAMONT_() : " & ex.Message)
        End Try
        Return Nothing
    End Function
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim C_DEDUCCIONES As CLS_COLLECTION_CONCEPTOS
            Dim M_TRABAJADOR As CLS_TRABAJADORc

            M_TRABAJADOR = mTRABAJADOR
            Dim M_PERIODO = mPERIODO
            C_DEDUCCIONES = mCONCEPTOS

            ' Runs without a Capturado check and always overwrites the total: Cap1 is a number of
            ' days at SueldoDiario plus a fixed Cap2. For example, 2 × 300 + 50 = 650.
            C_DEDUCCIONES("61").Total = (M_TRABAJADOR.SueldoDiario * C_DEDUCCIONES("61").Cap1) + C_DEDUCCIONES("61").Cap2
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
        Return Nothing
    End Function

    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim C_DEDUCCIONES = mCONCEPTOS
            Dim C_CONCEPTO As CLS_CONCEPTO = C_DEDUCCIONES("65")

            ' The first nonzero Cap value wins. If all are 0, the total keeps its previous value.
            If C_CONCEPTO.Cap1 <> 0 Then
                C_CONCEPTO.Total = C_CONCEPTO.Cap1
            ElseIf C_CONCEPTO.Cap2 <> 0 Then
                C_CONCEPTO.Total = C_CONCEPTO.Cap2
            ElseIf C_CONCEPTO.Cap3 <> 0 Then
                C_CONCEPTO.Total = C_CONCEPTO.Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
        Return Nothing
    End Function
    Public Function d_65A_Descuento_Tintoreria_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            Dim C_DEDUCCIONES = mCONCEPTOS
            Dim C_CONCEPTO As CLS_CONCEPTO = C_DEDUCCIONES("65A")

            ' Only captured entries change the total: Cap1, or 0 when Cap1 is 0. Uncaptured ones
            ' are left as they were.
            If C_CONCEPTO.Capturado Then
                If C_CONCEPTO.Cap1 <> 0 Then
                    C_DEDUCCIONES("65A").Total = C_CONCEPTO.Cap1
                Else
                    C_DEDUCCIONES("65A").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_65A_Descuento_Tintoreria_ :  : " & ex.Message)
        End Try
        Return Nothing
    End Function
    Public Function d_65B_Retroactivo_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim C_DEDUCCIONES = mCONCEPTOS

            ' Always recomputed, with the same shape as 61: Cap1 days at SueldoDiario plus Cap2.
            C_DEDUCCIONES("65B").Total = (C_DEDUCCIONES("65B").Cap1 * mTRABAJADOR.SueldoDiario) + C_DEDUCCIONES("65B").Cap2
        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try
        Return Nothing
    End Function
End Class
