' Computes per-worker payroll concepts for one period: absence, rest and disability days; IMSS,
' INFONAVIT, SAR, Christmas-bonus and vacation provisions; perception and deduction totals; and
' the net amount split by payment method. Each formula takes the worker, the period and the shared
' concept collection, writes its result into that collection, often reading other concepts' totals
' from it, and returns no value. The order of calls therefore matters. DAUS and DINCAP feed the
' IMSS, INFONAVIT and SAR provisions and may reduce DVIG, which the bonus and vacation provisions
' read. PERC and DEDU must be summed before any net formula runs. An exception is shown in a
' message box, and the rest of that formula is skipped.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_CONCEPTOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FORMULAS

Partial Public Class CLS_ROYAL
    Implements I_FORMULARIO

#Region "MÉTODOS DE FÓRMULA"

    ' Esta fórmula calcula los días de ausentismo  : DAUS
    Public Overridable Function c_DAUS_DIAS_AUSENTISMO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cTRABAJADOR = mTRABAJADOR
            Dim cCONCEPTOS = mCONCEPTOS
            Dim cPERIODO = mPERIODO
            Dim impdd, enepsc, numfa As Double
            Dim numrows As Integer = 0
            ' enepsc and numfa come from two helpers evaluated over the period's cut-off dates,
            ' not its payroll dates, and both are added into DAUS.
            enepsc = fnGetFaltasPremioPuntualidadAsistencia_WELDETEC2(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal)
            numfa = fnGetFaltasPremioPuntualidadAsistencia_WELDETEC21(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal)
            ' Counts the worker's gdtFALTAS rows of tipo 'O' whose fha194 falls within the cut-off
            ' range, and each matching row adds one day to DAUS.
            Dim criterio As String = "(cve146='" & cTRABAJADOR.Clave & "') and (fha194>='" & Format(cPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(cPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='O')"
            numrows = gdtFALTAS.Select(criterio).Length
            ' Only when enepsc is at least 1 is an extra 0.1666 per unit taken from DVIG and added
            ' to DAUS. Example: enepsc 3, numfa 1 and 2 matching rows give impdd 0.4998, so DVIG
            ' falls by 0.4998 and DAUS becomes 6.4998. Because DVIG is decreased in place, this
            ' should run once per calculation, before anything that reads DVIG.
            If enepsc >= 1 Then
                impdd = enepsc * 0.1666
                cCONCEPTOS("DVIG").Total -= impdd
                cCONCEPTOS("DAUS").Total = numfa + enepsc + impdd + numrows
            Else
                ' With enepsc below 1, DVIG is left unchanged.
                cCONCEPTOS("DAUS").Total = numfa + enepsc + numrows
            End If
        Catch ex As Exception
            ' A failure only shows a message, and totals already written, such as a reduced DVIG,
            ' stay as they are.
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ' Esta fórmula calcula los días de descanso    : DDESC
    Public Function c_DDESC_DIAS_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cTRABAJADOR = mTRABAJADOR
            Dim cPERIODO = mPERIODO
            Dim cCONCEPTOS = mCONCEPTOS
            ' Copied straight from the worker, with no capture override, unlike DINCAP.
            cCONCEPTOS("DDESC").Total = cTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    ' Esta fórmula calcula los días de incapacidad : DINC
    Public Function c_DINC_DIAS_INCAPACIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cTRABAJADOR = mTRABAJADOR
            Dim cPERIODO = mPERIODO
            Dim cCONCEPTOS = mCONCEPTOS
            With cCONCEPTOS
                ' A nonzero Cap1 or a captured concept overrides the worker's own value. Only this
                ' branch reduces DVIG, by the captured days, so this must also run once and before
                ' the DVIG readers.
                If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado = True Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1 ' Cap1 : Dias de Incapacidad
                    .Item("DVIG").Total -= .Item("DINCAP").Cap1
                Else
                    .Item("DINCAP").Total = cTRABAJADOR.DiasIncapacidad
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINC_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    ' Esta fórmula calcula la PROVISION IMSS : PIMSP
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cPERIODO = mPERIODO
            Dim cCONCEPTOS = mCONCEPTOS
            Dim _UMA, _UMA25, _UMA3 As Double
            ' IIf picks the daily UMA when the PIMSP concept has AplicaUma "SI" and the minimum
            ' wage otherwise. Its 25x and 3x multiples are the thresholds used below.
            _UMA = IIf(cCONCEPTOS.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            _UMA25 = _UMA * 25
            _UMA3 = _UMA * 3
            Dim dr As DataRow
            Dim DRR() As DataRow
            Dim IMSS_Pagar, GASTO_MEDICO, EXCEDENTE, INVALIDES, Prestaciones_dinero, GUARDERIAS, RIESGO_TRABAJO As Double

            ' PORCENTAJES IMSS
            Dim cfo As Double
            Dim cep As Double
            Dim cir As Double
            Dim cep21 As Double
            Dim ivp As Double
            Dim retiro As Double
            Dim cvp As Double
            Dim ivst As Double
            Dim guard21, infonavit21, APINF As Double

            ' The rate row is the newest with FECHA up to the period's final date. With no row
            ' every percentage stays 0, and so does every part of the provision.
            DRR = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
            If DRR.Length > 0 Then
                dr = DRR(0)
                ' These columns are read without a DBNull check, so a null here raises an
                ' exception and skips every total below. Only retiro, cvp and APINF fall back to
                ' 0.
                cfo = dr("cfp") 'GASTO_MEDICO
                cep = dr("cpp") 'EXCEDENTE
                cir = dr("pdp") 'INVALIDES
                cep21 = dr("crpp") 'PRESTACIONES DE DINERO
                ivp = dr("ivp") 'INVALIDEZ Y VIDA
                guard21 = dr("guard") 'GUARDERIAS
                ivst = dr("ivst")
                ' IIf evaluates both branches, but reading a DBNull field does not throw, so a
                ' null simply becomes 0.
                retiro = IIf(IsDBNull(dr("retiro")) = False, dr("retiro"), 0)
                cvp = IIf(IsDBNull(dr("cvp")) = False, dr("cvp"), 0)
                APINF = IIf(IsDBNull(dr("APINF")) = False, dr("APINF"), 0) 'Porcentaje de Infonavit de aportacion Patronal
            End If

            ' Assigning the Double totals to Integer rounds them to the nearest whole number, with
            ' halves going to even, so a DAUS of 6.4998 counts as 6 days here.
            Dim dcic As Integer = cCONCEPTOS("DAUS").Total
            Dim dinc As Integer = cCONCEPTOS("DINCAP").Total

            ' PORCENTAJE DE RIESGO DE TRABAJO
            DRR = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If DRR.Length > 0 Then
                dr = DRR(0)
                RIESGO_TRABAJO = dr("RIESGO_TRABAJO")
            Else
                RIESGO_TRABAJO = 0
            End If

            'ENFERMEDAD Y MATERNIDAD - CUOTA FIJA
            GASTO_MEDICO = _UMA * (cPERIODO.Dias - dinc) * (cfo / 100)
            'ENFERMEDAD Y MATERNIDAD - CUOTA OBRERO-PATRONAL EXCEDENTE
            If mTRABAJADOR.SueldoIntegrado > _UMA3 Then
                EXCEDENTE = (mTRABAJADOR.SueldoIntegrado - _UMA3) * (cPERIODO.Dias - dinc) * (cep / 100)
            Else
                EXCEDENTE = 0
            End If
            'ENFERMEDAD Y MATERNIDAD - PRESTACIONES EN ESPECIE PENSIONADOS
            INVALIDES = mTRABAJADOR.SueldoIntegrado * (cPERIODO.Dias - dinc) * (cir / 100)
            'ENFERMEDAD Y MATERNIDAD - PRESTACIONES EN DINERO
            Prestaciones_dinero = mTRABAJADOR.SueldoIntegrado * (cPERIODO.Dias - dinc) * (cep21 / 100)
            'RIESGOS DE TRABAJO
            RIESGO_TRABAJO = mTRABAJADOR.SueldoIntegrado * (cPERIODO.Dias - (dinc + dcic)) * (RIESGO_TRABAJO / 100)

            'INVALIDEZ Y VIDA --> PATRONES
            If mTRABAJADOR.SueldoIntegrado >= _UMA25 Then
                IMSS_Pagar = _UMA * ivst * (cPERIODO.Dias - (dinc + dcic)) * (ivp / 100)
            Else
                IMSS_Pagar = mTRABAJADOR.SueldoIntegrado * (cPERIODO.Dias - (dinc + dcic)) * (ivp / 100)
            End If

            'GUARDERIAS --> PATRONES - CUOTA FIJA
            GUARDERIAS = mTRABAJADOR.SueldoIntegrado * (cPERIODO.Dias - (dinc + dcic)) * (guard21 / 100)

            'CESANTIA Y VEJEZ --> PATRONES
            If mTRABAJADOR.SueldoIntegrado >= _UMA25 Then
                infonavit21 = _UMA * CDbl(ivst) * (cPERIODO.Dias - (dinc + dcic)) * (CDbl(cvp) / 100)

                Dim xdvig As Double = cCONCEPTOS("DVIG").Total
                Dim xdvac As Double = cCONCEPTOS("DVAC").Total
                Dim xdpend As Double = cCONCEPTOS("DPEND").Total
                Dim xinfo As Double = (APINF / 100)
            Else
                infonavit21 = mTRABAJADOR.SueldoIntegrado * (cPERIODO.Dias - (dinc + dcic)) * (CDbl(cvp) / 100)

                Dim xsuel As Double = mTRABAJADOR.SueldoIntegrado
                Dim xdvig As Double = cCONCEPTOS("DVIG").Total
                Dim xdvac As Double = cCONCEPTOS("DVAC").Total
                Dim xdpend As Double = cCONCEPTOS("DPEND").Total
                Dim xinfo As Double = (APINF / 100)

            End If
            ' PROIV and PROCV receive two of the parts separately, and PIMSP is the sum of all
            ' eight. All three are written only if nothing above threw.
            cCONCEPTOS("PROIV").Total = IMSS_Pagar
            cCONCEPTOS("PROCV").Total = infonavit21
            cCONCEPTOS("PIMSP").Total = GASTO_MEDICO + EXCEDENTE + INVALIDES + Prestaciones_dinero + RIESGO_TRABAJO + IMSS_Pagar + GUARDERIAS + infonavit21
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ' Esta fórmula calcula la PROVISIÓN INFONAVIT : PINFP
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cTRABAJADOR = mTRABAJADOR
            Dim cCONCEPTOS = mCONCEPTOS
            Dim cAUS As Integer
            ' DAUS is rounded to a whole day count. Example: integrated salary 400, 15 period days
            ' and DAUS 2 give 400*13*0.05 = 260.
            cAUS = cCONCEPTOS("DAUS").Total
            cCONCEPTOS("PINFP").Total = cTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - cAUS) * 0.05
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ' Esta fórmula calcula la PROVISION DE AGUINALDO : PROAG
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTOS = mCONCEPTOS
            Dim salario As Double
            ' Completed years of service plus 1. A hire in the last month of one year with period
            ' end in the first month of the next gives 1, as does a period within the hire year.
            Dim antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' The lookup key is the trimmed worker type plus the seniority, compared as text, and
            ' only the first matching row is used.
            Dim filas() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" &
                                                                mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & antiguedad & "'")
            If filas.Length > 0 Then
                ' / is floating division, so 15/365 keeps its fraction. Example: dias_aguinaldo
                ' 15, DVIG+DVAC+DPEND of 15 and daily salary 300 give about 184.93. With no
                ' matching row, salario stays 0 and PROAG is set to 0.
                salario = ((CInt(filas(0)("dias_aguinaldo")) / 365) * (cCONCEPTOS("DVIG").Total +
                                                                cCONCEPTOS("DVAC").Total +
                                                                cCONCEPTOS("DPEND").Total)) * mTRABAJADOR.SueldoDiario
            End If
            cCONCEPTOS("PROAG").Total = salario
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ' Esta fórmula calcula el AGUINALDO DEVENGADO : AGUI
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTOS = mCONCEPTOS
            Dim numrows As Integer = 0
            Dim criterio As String
            ' Unlike DAUS, this counts tipo 'O' absences over the period's own dates rather than
            ' the cut-off dates, and adds them to the day base.
            criterio = "(cve146='" & mTRABAJADOR.Clave & "') and (fha194>='" & Format(mPERIODO.FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo='O')"
            Dim filas() As DataRow
            filas = gdtFALTAS.Select(criterio)
            numrows = filas.Length
            Dim salario As Double
            ' Same seniority rule and integration-table lookup as the PROAG formula.
            Dim antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            filas = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" &
                                              mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & antiguedad & "'")
            If filas.Length > 0 Then
                ' Example: the PROAG numbers plus 2 such absences give a base of 17 days, so
                ' 15/365*17*300 is about 209.59.
                salario = ((CInt(filas(0)("dias_aguinaldo")) / 365) * (cCONCEPTOS("DVIG").Total +
                                                                cCONCEPTOS("DVAC").Total +
                                                                cCONCEPTOS("DPEND").Total + numrows)) * mTRABAJADOR.SueldoDiario
            End If
            cCONCEPTOS("AGUI").Total = salario
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ' Esta fórmula calcula la PROVISION DE VACACIONES : PVAC
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTOS = mCONCEPTOS
            Dim salario As Double
            ' Same lookup as the bonus provisions, but the dias_vacaciones column is read later.
            ' Example: 12 vacation days over 15 counted days at salary 300 give about 147.95.
            Dim antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim filas() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" &
                                                               mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & antiguedad & "'")
            If filas.Length > 0 Then
                salario = ((CInt(filas(0)("dias_vacaciones")) / 365) * (cCONCEPTOS("DVIG").Total +
                                                                 cCONCEPTOS("DVAC").Total +
                                                                 cCONCEPTOS("DPEND").Total)) * mTRABAJADOR.SueldoDiario
            End If
            cCONCEPTOS("PVAC").Total = salario
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ' Esta fórmula calcula la PROVISION PRIMA DE VACACIONES : PROPV
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTOS = mCONCEPTOS
            Dim salario As Double
            Dim antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim filas() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" &
                                                               mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & antiguedad & "'")
            If filas.Length > 0 Then
                ' The premium percentage scales the vacation amount, so the 147.95 example with
                ' porcentaje_prima 25 gives about 36.99. With no matching row, PROPV becomes 0.
                Dim dias_vacaciones As Integer = CInt(filas(0)("dias_vacaciones"))
                Dim porc_prima As Double = CDbl(filas(0)("porcentaje_prima"))
                salario = ((dias_vacaciones / 365) * (cCONCEPTOS("DVIG").Total +
                                                      cCONCEPTOS("DVAC").Total +
                                                      cCONCEPTOS("DPEND").Total)) * mTRABAJADOR.SueldoDiario * (porc_prima / 100)
            End If
            cCONCEPTOS("PROPV").Total = salario
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ' Esta fórmula calcula la PROVISION DE SAR : SAR
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cTRABAJADOR = mTRABAJADOR
            Dim cCONCEPTOS = mCONCEPTOS
            Dim cPERIODO = mPERIODO
            Dim SumaSAR As Double
            Dim cAUS As Integer
            cAUS = cCONCEPTOS("DAUS").Total
            ' Same base as the INFONAVIT provision at 2 percent. Example: 400*13*0.02 = 104.
            SumaSAR = cTRABAJADOR.SueldoIntegrado * (cPERIODO.Dias - cAUS) * 0.02
            cCONCEPTOS("SAR").Total = SumaSAR
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ' Esta fórmula calcula las percepciones        : PERC
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTOS = mCONCEPTOS
            ' Both totals are reset first so that recalculating does not add onto a previous
            ' result.
            cCONCEPTOS("PERC").Total = 0
            cCONCEPTOS("NOGR").Total = 0
            Dim obj As CLS_CONCEPTO
            For Each obj In cCONCEPTOS
                ' Only perceptions flagged to totalize count toward PERC. NOGR takes every nonzero
                ' perception of class AJUSTE whether or not it totalizes, so one concept can add
                ' to both.
                If obj.TipoConcepto.Trim = "P" And obj.Totaliza = True And obj.Total <> 0 Then
                    With cCONCEPTOS("PERC")
                        .Total += obj.Total
                    End With
                End If
                If obj.TipoConcepto.Trim = "P" And obj.ClaseCon.Trim = "AJUSTE" And obj.Total <> 0 Then
                    With cCONCEPTOS("NOGR")
                        .Total += obj.Total
                    End With
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    ' Esta fórmula resta la percepción de previsión social : RPGR1
    Public Function c_RPGR1_RestaPGR1_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTOS = mCONCEPTOS
            ' Without a capture, RPGR1 keeps whatever Total it already has.
            If cCONCEPTOS("RPGR1").Capturado = True Then
                cCONCEPTOS("RPGR1").Total = cCONCEPTOS("RPGR1").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("c_RPGR1_RestaPGR1_ : " & ex.Message)
        End Try
    End Function

    ' Esta fórmula calcula las deducciones         : DEDU
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTOS = mCONCEPTOS
            ' Reset, then every totalizing deduction is added. There is no nonzero filter as in
            ' PERC, but adding zeros leaves the sum unchanged.
            cCONCEPTOS("DEDU").Total = 0
            Dim obj As CLS_CONCEPTO
            For Each obj In cCONCEPTOS
                If obj.TipoConcepto.Trim = "D" And obj.Totaliza = True Then
                    With cCONCEPTOS("DEDU")
                        .Total += obj.Total
                    End With
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ' Esta fórmula calcula el neto con capturas especiales : CHEQ
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim sSQL As String
        Dim sqlcnn As SqlConnection = Nothing
        Dim sqlcmd As SqlCommand
        Dim dt As New DataTable
        Try
            cCONCEPTOS = mCONCEPTOS
            ' A capture wins in the order Cap1, Cap2, Cap3, and the first nonzero one becomes the
            ' total. If all three are 0, the last branch sets the total to 0.
            If cCONCEPTOS("CHEQ").Capturado Then
                If cCONCEPTOS("CHEQ").Cap1 <> 0 Then
                    cCONCEPTOS("CHEQ").Total = cCONCEPTOS("CHEQ").Cap1 'TARJETA
                ElseIf cCONCEPTOS("CHEQ").Cap2 <> 0 Then
                    cCONCEPTOS("CHEQ").Total = cCONCEPTOS("CHEQ").Cap2 'NOMINA EN EFECTIVO
                ElseIf cCONCEPTOS("CHEQ").Cap3 <> 0 Then
                    cCONCEPTOS("CHEQ").Total = cCONCEPTOS("CHEQ").Cap3 'CHEQUE
                ElseIf cCONCEPTOS("CHEQ").Cap1 = 0 Then
                    cCONCEPTOS("CHEQ").Total = cCONCEPTOS("CHEQ").Cap1
                End If
            Else
                ' Without a capture, only TARJETA or CHEQUE workers, compared trimmed and
                ' upper-cased, get a computed net. For any other pay type, CHEQ is left unchanged.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    If mPERIODO.IsPtu Then
                        ' In a PTU period, the worker's dbENC77 row with cve343 'NO' is looked up
                        ' through a parameterized query. Exactly one such row sends the net to
                        ' TOTA instead of CHEQ.
                        sSQL = "SELECT RTRIM(T.cve343) FROM dbENC77 T WHERE(T.cve107 = @clave) and (T.cve343 = 'NO')"
                        sqlcnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                        sqlcnn.Open()
                        sqlcmd = New SqlCommand
                        sqlcmd.Connection = sqlcnn
                        sqlcmd.CommandTimeout = 180
                        sqlcmd.CommandType = CommandType.Text
                        sqlcmd.CommandText = sSQL
                        sqlcmd.Parameters.AddWithValue("@clave", mTRABAJADOR.Clave.Trim)
                        Dim da As New SqlDataAdapter(sqlcmd)
                        da.Fill(dt)
                        If dt.Rows.Count = 1 Then
                            cCONCEPTOS("TOTA").Total = (cCONCEPTOS("PERC").Total - cCONCEPTOS("DEDU").Total)

                        Else
                            ' Both zero matching rows and several matching rows lead here.
                            cCONCEPTOS("CHEQ").Total = (cCONCEPTOS("PERC").Total - cCONCEPTOS("DEDU").Total)
                        End If

                        sqlcnn.Close()
                        sqlcmd.Dispose()
                        dt.Dispose()
                        da.Dispose()
                        sqlcnn.Dispose()
                    Else
                        cCONCEPTOS("CHEQ").Total = (cCONCEPTOS("PERC").Total - cCONCEPTOS("DEDU").Total)
                    End If
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        Finally
            ' Releases the connection even when an exception occurs after Open, before the
            ' explicit Close and Dispose above have run.
            If sqlcnn IsNot Nothing Then sqlcnn.Dispose()
        End Try
    End Function

    ' Esta fórmula calcula el neto con capturas especiales : CHEQ1 : EXTRANJERA
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    ' This net subtracts only concepts 51, 59, 65 and REDO from PERC, not DEDU.
                    ' Other pay types leave CHEQ1 unchanged.
                    .Item("CHEQ1").Total = (.Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total))
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    ' Esta fórmula calcula el total a pagar en efectivo total : TOTA
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTOS = mCONCEPTOS
            ' Same capture precedence as CHEQ.
            If cCONCEPTOS("TOTA").Capturado Then
                If cCONCEPTOS("TOTA").Cap1 <> 0 Then
                    cCONCEPTOS("TOTA").Total = cCONCEPTOS("TOTA").Cap1 'TARJETA
                ElseIf cCONCEPTOS("TOTA").Cap2 <> 0 Then
                    cCONCEPTOS("TOTA").Total = cCONCEPTOS("TOTA").Cap2 'NOMINA EN EFECTIVO
                ElseIf cCONCEPTOS("TOTA").Cap3 <> 0 Then
                    cCONCEPTOS("TOTA").Total = cCONCEPTOS("TOTA").Cap3 'CHEQUE
                ElseIf cCONCEPTOS("TOTA").Cap1 = 0 Then
                    cCONCEPTOS("TOTA").Total = cCONCEPTOS("TOTA").Cap1
                End If
            Else
                ' Only EFECTIVO workers get a computed TOTA here. For other pay types, TOTA keeps
                ' its value, including one written by the CHEQ formula in a PTU period if that
                ' formula ran earlier.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    With mCONCEPTOS
                        .Item("TOTA").Total = (.Item("PERC").Total - .Item("DEDU").Total)
                    End With
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' All three payment totals are cleared, then PERC minus DEDU goes to exactly one of TARJ, CHEQ
    ''' or TOTA according to pay type, with no capture override. An unrecognized pay type leaves all
    ''' three at 0.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim neto As Double
                neto = (.Item("PERC").Total - .Item("DEDU").Total)
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                'TARJETA  PROV ->
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = neto
                    'CHEQUE PROV ->
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = neto
                    'NOMINA EN EFECTIVO PROV ->
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = neto
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
