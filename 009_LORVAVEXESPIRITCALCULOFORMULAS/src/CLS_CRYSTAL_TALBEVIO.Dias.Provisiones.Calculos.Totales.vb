' Fills in payroll concepts for one worker and one period. Each method reads Totals and captured
' Cap1 values from the shared concept collection, along with worker, period and global parameter
' data, and writes its result into one or more concept Totals. The declared Object result is never
' assigned, so callers get Nothing. The day-count methods (DVIG, SEPD, DAUS, DPE, DDESC, DINCAP)
' produce values that the provision methods later read: PIMSP, PINFP and SAR scale the integrated
' salary by period days, and the aguinaldo and vacation methods look up entitlement days by worker
' type and seniority in dbTIPOSINTEGRACION. Because results pass only through the collection, each
' method sees what earlier calls have written, and SEPD and c_DAUS_DiasAusentismos both write
' DAUS, so the later call's value stands. Every method catches its own exceptions and shows them
' in a message box, and any Totals already written before the error stay in place.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports MinetraLogic

Partial Public Class CLS_CRYSTAL_TALBEVIO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes DVIG from the worker's days worked and eight other day concepts, so DVAC, DIASC,
    ''' DPXP and the DIASF/DIASO/DIASP/DIASR/DIASS Totals must already be filled when this runs.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS) As Object 'DIAS DE VIGENCIA ASISTENCIA()
        Dim wTRABAJADOR As CLS_TRABAJADORc
        Dim wPERIODO As CLS_PERIODO
        Dim wCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim Total1 As Double = 0
        Dim Total2 As Double = 0

        Try
            wTRABAJADOR = mTRABAJADOR
            wPERIODO = mPERIODO
            wCONCEPTOS = mCONCEPTOS

            ' A captured DVIG wins outright: Cap1 becomes the Total, and none of the day
            ' arithmetic below runs, including the clamp at zero.
            If wCONCEPTOS.Item("DVIG").Capturado Then
                wCONCEPTOS.Item("DVIG").Total = wCONCEPTOS.Item("DVIG").Cap1
            Else
                ' Total1 holds the days that reduce vigencia directly, while Total2 sums the other
                ' absence types and is used only in the quincenal test below.
                Total1 = wCONCEPTOS.Item("DVAC").Total + wCONCEPTOS.Item("DIASC").Total +
                    wCONCEPTOS.Item("DPXP").Total
                Total2 = wCONCEPTOS.Item("DIASF").Total + wCONCEPTOS.Item("DIASO").Total +
                    wCONCEPTOS.Item("DIASP").Total + wCONCEPTOS.Item("DIASR").Total +
                    wCONCEPTOS.Item("DIASS").Total

                ' Example: DiasTrabajados 15, DVAC 2, DIASC 1 and DPXP 0 give Total1 3 and a DVIG
                ' of 12.
                wCONCEPTOS.Item("DVIG").Total = wTRABAJADOR.DiasTrabajados - Total1

                ' When vigencia is not paid, the category begins with Q and the Total2 absences
                ' exceed the days worked, DVIG becomes the full days worked instead of the
                ' difference, e.g. 15 days worked with Total2 16 gives 15.
                If gPARAMS02.PagoVigencia = "NO" AndAlso Mid(wPERIODO.Categoria, 1, 1) = "Q" And Total2 > wTRABAJADOR.DiasTrabajados Then
                    wCONCEPTOS.Item("DVIG").Total = wTRABAJADOR.DiasTrabajados
                End If

                ' Applies after both the subtraction and the override, so DiasTrabajados 2 with
                ' Total1 5 yields 0 rather than -3.
                If wCONCEPTOS.Item("DVIG").Total < 0 Then wCONCEPTOS.Item("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & wTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS) As Object 'SEPT. DIA CRYSTAL()

        Dim wTRABAJADOR As CLS_TRABAJADORc
        Dim wPERIODO As CLS_PERIODO
        Dim wCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim Septimo As Double


        Try
            wTRABAJADOR = mTRABAJADOR
            wPERIODO = mPERIODO
            wCONCEPTOS = mCONCEPTOS

            If gPARAMS02.PagoVigencia = "NO" Then
                Septimo = wCONCEPTOS.Item("DNOM").Total / 6
            Else
                Septimo = wCONCEPTOS.Item("DVIG").Total / 6
            End If

            ' The seventh-day share is one sixth of a day count, with Cap1 taken from DNOM and
            ' Total from DVIG, e.g. DNOM 12 gives Cap1 2 and DVIG 9 gives Total 1.5.
            wCONCEPTOS.Item("SEPD").Cap1 = wCONCEPTOS.Item("DNOM").Total / 6
            wCONCEPTOS.Item("SEPD").Total = wCONCEPTOS.Item("DVIG").Total / 6

            ' A period of exactly 7 days zeroes both values, so no separate seventh-day amount is
            ' carried for it.
            If wPERIODO.Dias = 7 Then
                wCONCEPTOS.Item("SEPD").Cap1 = 0
                wCONCEPTOS.Item("SEPD").Total = 0
            End If

            ' This method also overwrites DAUS. With vigencia unpaid, DAUS is the sum of eight
            ' absence concepts (DIASF, DINCAP, DIASM, DIAST, DIASO, DIASP, DIASR, DIASS), and
            ' otherwise it is fixed at 7. The provisions later subtract DAUS as absent days.
            If gPARAMS02.PagoVigencia = "NO" Then
                wCONCEPTOS.Item("DAUS").Total = wCONCEPTOS.Item("DIASF").Total + wCONCEPTOS.Item("DINCAP").Total +
                    wCONCEPTOS.Item("DIASM").Total + wCONCEPTOS.Item("DIAST").Total + wCONCEPTOS.Item("DIASO").Total +
                    wCONCEPTOS.Item("DIASP").Total + wCONCEPTOS.Item("DIASR").Total + wCONCEPTOS.Item("DIASS").Total
            Else
                wCONCEPTOS.Item("DAUS").Total = 7
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & wTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As LORVAVEX.ESPIRIT.CALCULO.CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As LORVAVEX.ESPIRIT.CALCULO.CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim wTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim wCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' A nonzero Cap1 or the Capturado flag selects the captured value, so a captured 0
            ' overrides only when Capturado is set. Otherwise the worker's DiasAusentismo is used.
            If wCONCEPTOS.Item("DAUS").Cap1 <> 0 Or wCONCEPTOS.Item("DAUS").Capturado Then
                wCONCEPTOS.Item("DAUS").Total = wCONCEPTOS.Item("DAUS").Cap1
            Else
                wCONCEPTOS.Item("DAUS").Total = wTRABAJADOR.DiasAusentismo
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As LORVAVEX.ESPIRIT.CALCULO.CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As LORVAVEX.ESPIRIT.CALCULO.CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim wTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim wCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim wPERIODO As CLS_PERIODO = mPERIODO
            Dim wAUSENTISMOS As DataTable = wTRABAJADOR.GetAusentismos
            Dim Lineas As DataRow()
            Dim Condicion1 As String = ""
            Dim Condicion2 As String = ""
            Dim Condicion3 As String = ""
            Dim Datos As Integer

            ' Each matching absence row counts as one day, so two PE rows on the same date count
            ' as 2. With no absence table, Datos keeps its Integer default of 0 and DPE is still
            ' written.
            If wAUSENTISMOS IsNot Nothing Then
                ' The dates are written as #MM/dd/yyyy# literals, the format DataTable filter
                ' expressions parse. Both bounds are inclusive of the period's first and last day.
                Condicion1 = "(fecha_ausentismo>=#" & Format(wPERIODO.FechaInicial, "MM/dd/yyyy") & "#)"
                Condicion2 = " AND (fecha_ausentismo<=#" & Format(wPERIODO.FechaFinal, "MM/dd/yyyy") & "#)"
                Condicion3 = " AND (tipo_ausentismo IN ('PE'))"

                Lineas = wAUSENTISMOS.Select(Condicion1 & Condicion2 & Condicion3)
                Datos = Lineas.Length
            End If

            wCONCEPTOS.Item("DPE").Total = Datos

        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As LORVAVEX.ESPIRIT.CALCULO.CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As LORVAVEX.ESPIRIT.CALCULO.CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            ' The worker's rest days are copied with no check for a captured value, unlike DAUS
            ' and DINCAP.
            mCONCEPTOS.Item("DDESC").Total = mTRABAJADOR.DiasDescanso

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As LORVAVEX.ESPIRIT.CALCULO.CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As LORVAVEX.ESPIRIT.CALCULO.CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim wCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Uses the same capture rule as DAUS: a nonzero Cap1 or Capturado keeps Cap1, and
            ' otherwise the worker's DiasIncapacidad is used. PIMSP reads this Total to separate
            ' incapacity days from other absences.
            If wCONCEPTOS.Item("DINCAP").Cap1 <> 0 Or wCONCEPTOS.Item("DINCAP").Capturado Then
                wCONCEPTOS.Item("DINCAP").Total = wCONCEPTOS.Item("DINCAP").Cap1
            Else
                wCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim wPERIODO As CLS_PERIODO = mPERIODO
            Dim wCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim SalarioMinimo As Double
            Dim SalarioMinimo25 As Double
            Dim SalarioMinimo3 As Double
            Dim DiasDelMes As Integer
            Dim DiasMesAnterior As Integer
            Dim wPorcIMSS As DataRow()
            Dim wPorcentaje As DataRow
            Dim dcfp, dcpp, dpdp, dcrpp As Double
            Dim dpdivp As Double
            Dim dcvp As Double
            Dim dguardp As Double
            Dim dctivip As Double
            Dim dretiro As Double
            Dim xAUS As Integer
            Dim xnoAUS As Integer
            Dim dapinfp As Double

            Dim dpibbp As Double 'Provision inicial base bimestral patronal
            Dim dpinbp As Double 'Provision inicial neta bimestral patronal
            Dim dpferbp As Double 'Provision patronal Factor de error pasado
            Dim dpferep As Double 'Provision patronal Factor de error presente
            Dim dpdbp As Double 'Provision patronal deduccion bimestral
            Dim dvicp As Double 'Vejez Infonavit Cesantia o ejercicio de la cesantia Provision
            Dim dqca As Double 'Cuotas por apoyos clandestinos patronal
            Dim dpbc As Double 'pago bimestral Cesantia
            Dim dpbv As Double 'pago bimestral vejez o ejercicio
            Dim dfidtp As Double 'Factor de ingresos y despidos del trabajador bimestre pasado
            Dim dfibtp As Double 'factor de incapacidades del bimestre pasado
            Dim dfidtpp As Double 'Factor de ingresos y despidos del trabajador bimestre presente
            Dim dfibtpp As Double 'factor de incapacidades del bimestre presente
            Dim dpidclp As Double
            Dim dpinclp As Double


            Dim Condicion1 As String = ""
            Dim dProovIMSS As Double
            Dim dProovV As Double

            '**** Control sobre el Salario Mínimo ****
            SalarioMinimo = IIf(wCONCEPTOS.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' The base is the daily UMA when PIMSP's AplicaUma is SI, and otherwise the minimum
            ' wage. Twenty-five times it is the cap tested for dvicp and dProovIMSS, and three
            ' times it is where the excess quota begins, so a base of 100 gives 2500 and 300.
            SalarioMinimo25 = SalarioMinimo * 25
            SalarioMinimo3 = SalarioMinimo * 3   '#### APRA VEJEZ ####


            DiasDelMes = Date.DaysInMonth(Year(wPERIODO.FechaInicial), (Month(wPERIODO.FechaInicial)))

            DiasMesAnterior = 0

            ' Unlike the #date# literals in c_DPE_DiasPermisoEspecial, the final date is
            ' concatenated here as quoted text in the current culture's format.
            Condicion1 = "FECHA<='" & wPERIODO.FechaFinal & "'"
            ' Rates come from the latest dbPORCIMSS row dated up to the period's final date, and
            ' the descending sort puts it at index 0. With no such row every rate stays 0, so all
            ' parts except dpdbp come out 0.
            wPorcIMSS = dbPORCIMSS.Select(Condicion1, "FECHA DESC")

            If wPorcIMSS.Length > 0 Then
                wPorcentaje = wPorcIMSS(0)

                dcfp = wPorcentaje("cfp")
                dcpp = wPorcentaje("cpp")
                dpdp = wPorcentaje("pdp")
                dcrpp = wPorcentaje("crpp")
                dpdivp = wPorcentaje("ivp")
                dguardp = wPorcentaje("guard")
                dctivip = wPorcentaje("ivst")
                ' retiro, cvp and APINF may be DBNull in the rate row and then fall back to 0. The
                ' other rate columns are read directly.
                dretiro = IIf(IsDBNull(wPorcentaje("retiro")) = False, wPorcentaje("retiro"), 0)
                dcvp = IIf(IsDBNull(wPorcentaje("cvp")) = False, wPorcentaje("cvp"), 0)
                dapinfp = IIf(IsDBNull(wPorcentaje("APINF")) = False, wPorcentaje("APINF"), 0)
            End If

            ' xAUS counts absences other than incapacity and xnoAUS counts incapacity alone, so
            ' together they equal DAUS. Both are Integers, so fractional day Totals are rounded on
            ' assignment, with ties to even (2.5 becomes 2).
            xAUS = wCONCEPTOS.Item("DAUS").Total - wCONCEPTOS.Item("DINCAP").Total
            xnoAUS = (wCONCEPTOS.Item("DINCAP").Total)

            Condicion1 = "CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'"
            ' The work-risk rate comes from the first gdtREgPATRONALES row for this worker key.
            ' With no row the rate is 0, which makes dpdbp 0.
            wPorcIMSS = gdtREgPATRONALES.Select(Condicion1)
            If wPorcIMSS.Length > 0 Then
                wPorcentaje = wPorcIMSS(0)
                dProovV = wPorcentaje("RIESGO_TRABAJO")
            Else
                dProovV = 0
            End If

            ' The fixed quota, the excess quota, dpferbp and dpferep deduct only incapacity days,
            ' while dpdbp, dvicp, dqca and dProovIMSS deduct all DAUS days. DiasMesAnterior stays
            ' 0 throughout this method.
            dpibbp = SalarioMinimo * (wPERIODO.Dias + DiasMesAnterior - xnoAUS) * (dcfp / 100)

            If (mTRABAJADOR.SueldoIntegrado > SalarioMinimo3) Then
                ' Only the salary above three times the base is charged. For example,
                ' SueldoIntegrado 450, base 100, 15 days, no incapacity and cpp 1.1 give
                ' (450-300)*15*0.011 = 24.75.
                dpinbp = (mTRABAJADOR.SueldoIntegrado - SalarioMinimo3) * (wPERIODO.Dias + DiasMesAnterior - xnoAUS) * (dcpp / 100)
            Else
                dpinbp = 0
            End If

            dpferbp = mTRABAJADOR.SueldoIntegrado * (wPERIODO.Dias + DiasMesAnterior - xnoAUS) * (dpdp / 100)
            dpferep = mTRABAJADOR.SueldoIntegrado * (wPERIODO.Dias + DiasMesAnterior - xnoAUS) * (dcrpp / 100)
            dpdbp = mTRABAJADOR.SueldoIntegrado * (wPERIODO.Dias + DiasMesAnterior - (xnoAUS + xAUS)) * (dProovV / 100)

            If mTRABAJADOR.SueldoIntegrado >= SalarioMinimo25 Then
                ' At or above 25 times the base, the salary is replaced by SalarioMinimo times the
                ' ivst factor, and below that the integrated salary is used. This branch omits
                ' DiasMesAnterior, which changes nothing while that value is 0.
                dvicp = SalarioMinimo * dctivip * (wPERIODO.Dias - (xnoAUS + xAUS)) * (dpdivp / 100)
            Else
                dvicp = mTRABAJADOR.SueldoIntegrado * (wPERIODO.Dias + DiasMesAnterior - (xnoAUS + xAUS)) * (dpdivp / 100)
            End If

            dqca = mTRABAJADOR.SueldoIntegrado * (wPERIODO.Dias + DiasMesAnterior - (xnoAUS + xAUS)) * (dguardp / 100)

            If (mTRABAJADOR.SueldoIntegrado >= SalarioMinimo25) Then
                ' The cesantía and vejez part uses the same 25-times cap, with the ivst factor
                ' standing in for the salary above it.
                dProovIMSS = SalarioMinimo * dctivip * (wPERIODO.Dias + DiasMesAnterior - (xnoAUS + xAUS)) * (dcvp / 100)
                dpbc = wCONCEPTOS.Item("DNOM").Total + wCONCEPTOS.Item("DPEND").Total
                dpbv = dapinfp / 100
            Else
                dProovIMSS = mTRABAJADOR.SueldoIntegrado * (wPERIODO.Dias + DiasMesAnterior - (xnoAUS + xAUS)) * (dcvp / 100)
                dpbc = mTRABAJADOR.SueldoIntegrado
                dpbc = wCONCEPTOS.Item("DNOM").Total + wCONCEPTOS.Item("DPEND").Total
                dpbv = dapinfp / 100
            End If
            dfidtp = 0
            dfibtp = 0
            dfidtpp = 0
            dfibtpp = 0
            dpidclp = 0
            dpinclp = 0


            ' PROIV and PROCV hold two of the parts separately, and both are also included in the
            ' PIMSP sum below.
            wCONCEPTOS.Item("PROIV").Total = dvicp
            wCONCEPTOS.Item("PROCV").Total = dProovIMSS


            wCONCEPTOS.Item("PIMSP").Total = dpibbp + dpinbp + dpferbp + dpferep + dpdbp + dvicp + dqca + dProovIMSS

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim wTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim wCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim wPERIODO As CLS_PERIODO = mPERIODO
            Dim DiasDelMes As Integer
            Dim DiasMesAnterior As Integer
            Dim xAUS As Integer

            'No consideramos 31 para las comparaciones de los Días ya que de lo contrario NO Calcula el Aguinaldo
            '(dia 365) de Meses de 31 dias
            DiasDelMes = Date.DaysInMonth(Year(wPERIODO.FechaInicial), (Month(wPERIODO.FechaInicial)))

            DiasMesAnterior = 0

            ' One extra day is added only for a 31-day month, a Q-category period flagged as month
            ' end, a worker type starting with C and PagoConfianza on. All five conditions are
            ' evaluated, and the same test appears in the AGUI, PVAC and SAR methods.
            If DiasDelMes = 31 And Mid(wPERIODO.Categoria, 1, 1) = "Q" And wPERIODO.IsMesFin = True And (Mid(wTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C") And gPARAMS02.PagoConfianza = True Then
                DiasMesAnterior = 1
            End If

            xAUS = (wCONCEPTOS.Item("DAUS").Total)

            ' This is 5% of the integrated salary times the net days. For example, SueldoIntegrado
            ' 500, Dias 15, the extra day and DAUS 2 give 500*14*0.05 = 350. Nothing clamps the
            ' day count, so a DAUS above the period days makes the result negative.
            wCONCEPTOS.Item("PINFP").Total = wTRABAJADOR.SueldoIntegrado * (wPERIODO.Dias + DiasMesAnterior - xAUS) * (0.05)

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS) As Object

        Dim wCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim wPorcAguin() As DataRow
        Dim wPorcentaje As DataRow
        Dim DiasAguinaldo As Integer
        Dim Porc As Double

        Try
            wCONCEPTOS = mCONCEPTOS

            ' Seniority counts full years completed up to the period end, and then 1 is added. A
            ' December hire still has seniority 1 in the following January.
            Dim Antigue As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' The entitlement row is matched on the trimmed worker type and on seniority compared
            ' as quoted text, and the first match is used.
            wPorcAguin = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antigue & "'")

            If wPorcAguin.Length > 0 Then
                wPorcentaje = wPorcAguin(0)
                DiasAguinaldo = wPorcentaje("dias_aguinaldo")
                ' The annual days are prorated over 365 and applied to the paid days, DNOM plus
                ' DPEND. For example, 15 aguinaldo days, 15 paid days and SueldoDiario 365 give
                ' 225. With no matching row, Porc stays 0 and PROAG is written as 0.
                Porc = (DiasAguinaldo / 365) * (wCONCEPTOS.Item("DNOM").Total + wCONCEPTOS.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            wCONCEPTOS.Item("PROAG").Total = Porc

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS) As Object

        Dim wCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim wTRABAJADOR As CLS_TRABAJADORc
        Dim wPERIODO As CLS_PERIODO
        Dim wPorcAguin() As DataRow
        Dim wPorcentaje As DataRow
        Dim DiasAguinaldo As Integer
        Dim Porc As Double
        Dim DiasDelMes As Integer
        Dim DiasMesAnterior As Integer
        Dim _suma As Integer = 0

        Try
            wTRABAJADOR = mTRABAJADOR
            wPERIODO = mPERIODO

            wCONCEPTOS = mCONCEPTOS

            'No consideramos 31 para las comparaciones de los Días ya que de lo contrario NO Calcula el Aguinaldo
            '(dia 365) de Meses de 31 dias
            DiasDelMes = Date.DaysInMonth(Year(wPERIODO.FechaInicial), (Month(wPERIODO.FechaInicial)))

            DiasMesAnterior = 0

            ' This is the same five-condition test as PINFP, but here the extra day goes into
            ' _suma and is added to the paid days.
            If DiasDelMes = 31 And Mid(wPERIODO.Categoria, 1, 1) = "Q" And wPERIODO.IsMesFin = True And (Mid(wTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C") And gPARAMS02.PagoConfianza = True Then
                _suma = 1
            End If

            Dim Antigue As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            wPorcAguin = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antigue & "'")

            If wPorcAguin.Length > 0 Then
                wPorcentaje = wPorcAguin(0)
                DiasAguinaldo = wPorcentaje("dias_aguinaldo")
                ' The result differs from PROAG only by the extra day and by the concept it
                ' writes. With 15 aguinaldo days, 15+1 paid days and SueldoDiario 365, the result
                ' is 240.
                Porc = (DiasAguinaldo / 365) * (wCONCEPTOS.Item("DNOM").Total + wCONCEPTOS.Item("DPEND").Total + _suma) * mTRABAJADOR.SueldoDiario
            End If

            wCONCEPTOS.Item("AGUI").Total = Porc

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS) As Object

        Dim wCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim wTRABAJADOR As CLS_TRABAJADORc
        Dim wPERIODO As CLS_PERIODO
        Dim wPORCENTAJES() As DataRow
        Dim wPorcentaje As DataRow
        Dim DiasVacaciones As Integer
        Dim DiasDelMes As Integer
        Dim DiasMesAnterior As Integer
        Dim Porc As Double
        Dim _suma As Integer = 0

        Try
            wCONCEPTOS = mCONCEPTOS
            wTRABAJADOR = mTRABAJADOR
            wPERIODO = mPERIODO


            'No consideramos 31 para las comparaciones de los Días ya que de lo contrario NO Calcula el Aguinaldo
            '(dia 365) de Meses de 31 dias
            DiasDelMes = Date.DaysInMonth(Year(wPERIODO.FechaInicial), (Month(wPERIODO.FechaInicial)))

            DiasMesAnterior = 0

            If DiasDelMes = 31 And Mid(wPERIODO.Categoria, 1, 1) = "Q" And wPERIODO.IsMesFin = True And (Mid(wTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C") And gPARAMS02.PagoConfianza = True Then
                _suma = 1
            End If

            Dim Antigue As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            wPORCENTAJES = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antigue & "'")

            If wPORCENTAJES.Length > 0 Then
                wPorcentaje = wPORCENTAJES(0)
                DiasVacaciones = wPorcentaje("dias_vacaciones")
                ' Uses dias_vacaciones from the same entitlement row and the same extra day. For
                ' example, 12 days, 16 paid days and SueldoDiario 365 give 192, and with no row
                ' PVAC stays 0.
                Porc = (DiasVacaciones / 365) * (wCONCEPTOS.Item("DNOM").Total + wCONCEPTOS.Item("DPEND").Total + _suma) * mTRABAJADOR.SueldoDiario
            End If

            wCONCEPTOS.Item("PVAC").Total = Porc

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS) As Object

        Dim wCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim wTRABAJADOR As CLS_TRABAJADORc
        Dim wPERIODO As CLS_PERIODO
        Dim wPORCENTAJES() As DataRow
        Dim wPorcentaje As DataRow
        Dim DiasVacaciones As Integer
        Dim _porPrima As Double
        Dim Porc As Double

        Try
            wCONCEPTOS = mCONCEPTOS
            wTRABAJADOR = mTRABAJADOR
            wPERIODO = mPERIODO

            Dim Antigue As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            wPORCENTAJES = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antigue & "'")

            If wPORCENTAJES.Length > 0 Then
                wPorcentaje = wPORCENTAJES(0)
                DiasVacaciones = wPorcentaje("dias_vacaciones")
                _porPrima = wPorcentaje("porcentaje_prima")
                ' This is the vacation provision without the extra day, scaled by porcentaje_prima
                ' as a percent. For example, 12 days, 15 paid days, SueldoDiario 365 and 25 give
                ' 180 * 0.25 = 45.
                Porc = (DiasVacaciones / 365) * (wCONCEPTOS.Item("DNOM").Total + wCONCEPTOS.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (_porPrima / 100)
            End If

            wCONCEPTOS.Item("PROPV").Total = Porc

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS) As Object

        Dim wCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim wTRABAJADOR As CLS_TRABAJADORc
        Dim wPERIODO As CLS_PERIODO
        Dim DiasDelMes As Integer
        Dim DiasMesAnterior As Integer
        Dim xAUS As Integer
        Dim Subtotal As Double

        Try
            wCONCEPTOS = mCONCEPTOS
            wTRABAJADOR = mTRABAJADOR
            wPERIODO = mPERIODO

            DiasDelMes = Date.DaysInMonth(Year(wPERIODO.FechaInicial), (Month(wPERIODO.FechaInicial)))
            DiasMesAnterior = 0
            If DiasDelMes = 31 And Mid(wPERIODO.Categoria, 1, 1) = "Q" And wPERIODO.IsMesFin = True And (Mid(wTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C") And gPARAMS02.PagoConfianza = True Then
                DiasMesAnterior = 1
            End If

            xAUS = (wCONCEPTOS.Item("DAUS").Total)
            ' Uses the same day base as PINFP at 2%, so SueldoIntegrado 500 over 14 net days gives
            ' 140.
            Subtotal = mTRABAJADOR.SueldoIntegrado * (wPERIODO.Dias + DiasMesAnterior - xAUS) * (0.02)

            wCONCEPTOS.Item("SAR").Total = Subtotal

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim wCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim wTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            ' The fixed 210 is set only for active SAB workers of company 003, branch 043. For any
            ' other worker the existing AYDE Total is left as it is, not reset to 0.
            If wTRABAJADOR.Activo AndAlso wTRABAJADOR.TipoTrabajador.Trim = "SAB" AndAlso wTRABAJADOR.ClaveCompania.Trim = "003" And wTRABAJADOR.ClaveSucursal.Trim = "043" Then
                wCONCEPTOS.Item("AYDE").Total = 210
            End If
        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim wCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Both accumulators start at 0 so that a repeated run does not add onto the previous
            ' result.
            wCONCEPTOS.Item("PERC").Total = 0    'Inicializamos
            wCONCEPTOS.Item("NOGR").Total = 0    'Inicializamos

            ' The sum uses whatever Totals the collection holds at call time, so any perception
            ' computed after this call is not included.
            For Each wCONCEPTO As CLS_CONCEPTO In wCONCEPTOS
                ' Perceptions flagged Totaliza add into PERC, and perceptions of class AJUSTE add
                ' into NOGR. The two tests are independent, so one concept can add to both.
                If wCONCEPTO.TipoConcepto.Trim = "P" And wCONCEPTO.Totaliza = True Then
                    wCONCEPTOS.Item("PERC").Total += wCONCEPTO.Total
                End If

                If wCONCEPTO.TipoConcepto.Trim = "P" And wCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    wCONCEPTOS.Item("NOGR").Total += wCONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

End Class
