' Computes payroll provisions and totals for one worker and period. Each function reads figures
' from the concept collection and writes its result back into named entries of that same
' collection rather than returning it. The IMSS, INFONAVIT, year-end bonus and SAR provisions each
' add to the shared COSO total and set their own COS1 to COS4 slot, while the vacation and
' vacation-premium provisions write only their own entries. Rates and seniority-based day counts
' come from global tables, looked up by date or by worker type and seniority. PERC and DEDU must
' be totalled before the net-pay function, which splits their difference by payment type. Any
' exception is shown in a message box and ends the function, and whatever it had already written
' stays in place.
Imports System.Windows.Forms
Imports MINETRA.BASE_DE_DATOS
Imports MINETRA.TABLAS


Partial Public Class CLS_PM_NF
    Implements I_FORMULARIO
    '==================================================================================================================
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        ' Computes the IMSS provision as the sum of eight quotas, each a daily amount times a
        ' count of days times a rate from the newest applicable row of dbPORCIMSS. Writes PROIV,
        ' PROCV and PIMSP, adds PIMSP to COSO and copies it into COS1.
        Try
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim lRows() As DataRow
            Dim lRow As DataRow
            Dim lUMASalariosIMSS As Double
            Dim lTopeCuotaFija As Double
            Dim lTopeGuarderia As Double
            Dim lPorcentajeCuotaFija As Double
            Dim lPorcentajeCuotEyM As Double
            Dim lPorcentajePrestaEyM As Double
            Dim lPorcentajePensionado As Double
            Dim lPorcentajeRetiro As Double
            Dim lPorcentajeRiesgoTrabajo As Double
            Dim lPorcentajeInvalidez As Double
            Dim lPorcentajeFideicomiso As Double
            Dim lPorcentajeCesantiaVejez As Double
            Dim lPorcentajeGuarderia As Double

            Dim lCuotaFija As Double
            Dim lEyM As Double
            Dim lEyPyE As Double
            Dim lGp As Double
            Dim lPrestamo As Double
            Dim lRt As Double
            Dim lRv As Double
            Dim lInv As Double
            Dim lGua As Double
            Dim lCv As Double

            Dim lBimestre As Boolean
            Dim lMesesBimestre As Integer
            Dim lDiasFaltantes As Integer
            Dim lQuincena As Integer
            Dim lMesConTreintaYUno As Integer
            Dim lDiasEnElMes As Integer
            Dim lDiasAusentismoSindical As Integer
            Dim lDiasIncapacidad As Integer
            Dim lCmp As String
            Dim lImssRT As Double
            Dim lTotal As Double
            Dim lNetoImss As Double


            ' Concepts with AplicaUma "SI" use the daily UMA as base, and all others use the daily
            ' minimum wage. The two caps are 25 and 3 times that base, so a base of 100 gives 2500
            ' and 300.
            lUMASalariosIMSS = IIf(lCONCEPTOS("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            lTopeCuotaFija = lUMASalariosIMSS * 25
            lTopeGuarderia = lUMASalariosIMSS * 3


            ' Categories starting with "S" count one extra day in every day factor below.
            lQuincena = IIf(Strings.Mid(lPERIODO.Categoria, 1, 1) = "S", 1, 0)
            lDiasEnElMes = DateTime.DaysInMonth(Year(lPERIODO.FechaInicial), Month(lPERIODO.FechaInicial))
            lMesConTreintaYUno = 0

            ' Takes the rate row dated at or before the period's final date, newest first. With
            ' no row every percentage stays 0, and every quota built on a percentage comes out
            ' 0.
            lRows = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
            If lRows.Length > 0 Then
                lRow = lRows(0)

                lPorcentajeCuotaFija = lRow.Item("cfp")
                lPorcentajeCuotEyM = lRow.Item("cpp")
                lPorcentajePrestaEyM = lRow.Item("pdp")
                lPorcentajePensionado = lRow.Item("crpp")
                lPorcentajeRetiro = lRow.Item("ivp")
                lPorcentajeInvalidez = lRow.Item("guard")
                lPorcentajeFideicomiso = lRow.Item("ivst")

                ' Null columns become 0 for these three rates, while the other columns are read
                ' directly.
                lPorcentajeRiesgoTrabajo = IIf(Not IsDBNull(lRow.Item("retiro")), lRow.Item("retiro"), 0)
                lPorcentajeCesantiaVejez = IIf(Not IsDBNull(lRow.Item("cvp")), lRow.Item("cvp"), 0)
                lPorcentajeGuarderia = IIf(Not IsDBNull(lRow.Item("APINF")), lRow.Item("APINF"), 0)

            End If

            ' Absences other than incapacity are DAUS minus DINCAP. Factors that subtract
            ' incapacity plus these absences therefore take off the whole DAUS total: DAUS 3 and
            ' DINCAP 1 give 1 + 2 = 3.
            lDiasAusentismoSindical = lCONCEPTOS("DAUS").Total - lCONCEPTOS("DINCAP").Total
            lDiasIncapacidad = lCONCEPTOS("DINCAP").Total

            ' The worker's row in the employer-register table sets the work-risk rate, replacing
            ' the value read from the rate row. Doubling quotes keeps a key that contains an
            ' apostrophe valid in the filter. With no row the rate is 0, so lRt comes out 0.
            lRows = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & Replace(mTRABAJADOR.Clave, "'", "''") & "'")
            If lRows.Length > 0 Then
                lRow = lRows(0)
                lPorcentajeRiesgoTrabajo = lRow("RIESGO_TRABAJO")
            Else
                lPorcentajeRiesgoTrabajo = 0
            End If

            ' Example: base 100, 15 period days, no extra day, 2 incapacity days and a rate of
            ' 20.4 give 100 × 13 × 0.204 = 265.2.
            lCuotaFija = lUMASalariosIMSS * (lPERIODO.Dias + lQuincena + lMesConTreintaYUno - lDiasIncapacidad) * (lPorcentajeCuotaFija / 100)

            ' Only the part of the integrated salary above three times the base is charged. A
            ' salary of 500 with base 100 gives (500 − 300) × days × rate, and at or below 300 the
            ' quota is 0.
            If mTRABAJADOR.SueldoIntegrado > lTopeGuarderia Then
                lEyM = (mTRABAJADOR.SueldoIntegrado - lTopeGuarderia) * (lPERIODO.Dias + lQuincena + lMesConTreintaYUno - lDiasIncapacidad) * (lPorcentajeCuotEyM / 100)
            Else
                lEyM = 0
            End If

            lEyPyE = mTRABAJADOR.SueldoIntegrado * (lPERIODO.Dias + lQuincena + lMesConTreintaYUno - lDiasIncapacidad) * (lPorcentajePrestaEyM / 100)
            lGp = mTRABAJADOR.SueldoIntegrado * (lPERIODO.Dias + lQuincena + lMesConTreintaYUno - lDiasIncapacidad) * (lPorcentajePensionado / 100)

            ' From here the day factors subtract incapacity plus other absences, not incapacity
            ' alone.
            lRt = mTRABAJADOR.SueldoIntegrado * (lPERIODO.Dias + lQuincena + lMesConTreintaYUno - (lDiasIncapacidad + lDiasAusentismoSindical)) * (lPorcentajeRiesgoTrabajo / 100)

            ' At or above 25 times the base, the quota is computed on the base times
            ' lPorcentajeFideicomiso instead of on the integrated salary.
            If mTRABAJADOR.SueldoIntegrado >= lTopeCuotaFija Then
                lRv = lUMASalariosIMSS * lPorcentajeFideicomiso * (lPERIODO.Dias + lQuincena - (lDiasIncapacidad + lDiasAusentismoSindical)) * (lPorcentajeRetiro / 100)
            Else
                lRv = mTRABAJADOR.SueldoIntegrado * (lPERIODO.Dias + lQuincena + lMesConTreintaYUno - (lDiasIncapacidad + lDiasAusentismoSindical)) * (lPorcentajeRetiro / 100)
            End If

            lInv = mTRABAJADOR.SueldoIntegrado * (lPERIODO.Dias + lQuincena + lMesConTreintaYUno - (lDiasIncapacidad + lDiasAusentismoSindical)) * (lPorcentajeInvalidez / 100)

            If mTRABAJADOR.SueldoIntegrado >= lTopeCuotaFija Then
                lCv = lUMASalariosIMSS * lPorcentajeFideicomiso * (lPERIODO.Dias + lQuincena + lMesConTreintaYUno - (lDiasIncapacidad + lDiasAusentismoSindical)) * (lPorcentajeCesantiaVejez / 100)

                'lGua tomado de codigo maldito
                lGua = (lCONCEPTOS("DNOM").Total + lCONCEPTOS("SEPD").Total + lCONCEPTOS("DPEND").Total) * (lPorcentajeGuarderia / 100)

            Else

                lCv = mTRABAJADOR.SueldoIntegrado * (lPERIODO.Dias + lQuincena + lMesConTreintaYUno - (lDiasIncapacidad + lDiasAusentismoSindical)) * (lPorcentajeCesantiaVejez / 100)

                'lGua tomado de codigo maldito
                lGua = mTRABAJADOR.SueldoIntegrado * (lCONCEPTOS("DNOM").Total + lCONCEPTOS("SEPD").Total + lCONCEPTOS("DPEND").Total) * (lPorcentajeGuarderia / 100)
            End If

            ' PROIV and PROCV keep these two quotas separately, while PIMSP below also includes
            ' them in its sum.
            lCONCEPTOS("PROIV").Total = lRv


            lCONCEPTOS("PROCV").Total = lCv


            lCONCEPTOS("PIMSP").Total = lCuotaFija + lEyM + lEyPyE + lGp + lRt + lRv + lInv + lCv


            ' COSO is accumulated rather than assigned, so each run of this function adds another
            ' PIMSP amount to it. COS1 holds only this provision.
            lCONCEPTOS("COSO").Total += lCONCEPTOS("PIMSP").Total
            lCONCEPTOS("COS1").Total = lCONCEPTOS("PIMSP").Total


        Catch ex As Exception
            ' An exception skips the remaining writes, and entries already assigned keep their new
            ' values.
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes the INFONAVIT provision as 5% of the integrated salary over the period's days. The
    ''' day count adds the extra day for "S" categories and the 31st-day rule and subtracts the
    ''' whole DAUS total. The result is added to COSO and copied into COS2.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO

            Dim lQuincena As Integer
            Dim lMesConTreintaYUno As Integer
            Dim lDiasEnElMes As Integer
            Dim lAusentismoSindical As Integer

            lQuincena = IIf(Strings.Mid(lPERIODO.Categoria, 1, 1) = "S", 1, 0)
            lDiasEnElMes = DateTime.DaysInMonth(Year(lPERIODO.FechaInicial), Month(lPERIODO.FechaInicial))

            lMesConTreintaYUno = 0
            ' An extra 31st day counts only when the starting month has 31 days, the category
            ' starts with "Q", the period ends the month, the worker type starts with "C" and
            ' PagoConfianza is on.
            If lDiasEnElMes = 31 And Strings.Mid(lPERIODO.Categoria, 1, 1) = "Q" And lPERIODO.IsMesFin And Strings.Mid(lTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                lMesConTreintaYUno = 1
            End If
            lAusentismoSindical = lCONCEPTOS("DAUS").Total

            ' Example: salary 400, 15 days, an extra day and 2 absence days give 400 × 14 × 0.05 =
            ' 280.
            lCONCEPTOS("PINFP").Total = lTRABAJADOR.SueldoIntegrado * (lPERIODO.Dias + lQuincena + lMesConTreintaYUno - lAusentismoSindical) * 0.05

            lCONCEPTOS("COSO").Total += lCONCEPTOS("PINFP").Total
            lCONCEPTOS("COS2").Total = lCONCEPTOS("PINFP").Total


        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes the year-end bonus provision from the days granted for the worker type and
    ''' seniority, prorated over 365 by the days paid. The result is added to COSO and copied into
    ''' COS3.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPERIODO As CLS_PERIODO = mPERIODO

            Dim lRows() As DataRow
            Dim lRow As DataRow
            Dim lAntiguedadCalculo As Integer
            Dim lAguinaldo As Double
            Dim lFactorEmpresa As Double
            Dim lQuincena As Integer
            Dim lMesConTreintaYUno As Integer
            Dim lDiasEnElMes As Integer

            lQuincena = IIf(Strings.Mid(lPERIODO.Categoria, 1, 1) = "S", 1, 0)
            lDiasEnElMes = DateTime.DaysInMonth(Year(lPERIODO.FechaInicial), Month(lPERIODO.FechaInicial))
            lMesConTreintaYUno = 0
            If lDiasEnElMes = 31 And Strings.Mid(lPERIODO.Categoria, 1, 1) = "Q" And lPERIODO.IsMesFin And Strings.Mid(lTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                lMesConTreintaYUno = 1
            End If

            ' Completed years plus one: hiring in December with a period ending the next
            ' January gives 0 + 1 = 1.
            lAntiguedadCalculo = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' Seniority is compared as a quoted string. With no row for this type and year, the
            ' provision is 0.
            lRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & lAntiguedadCalculo & "'")
            If lRows.Length > 0 Then
                lRow = lRows(0)
                ' VB's / is floating division, so 15 days gives 15 / 365 ≈ 0.0411. With 15 paid
                ' days in DNOM + SEPD + DPEND, no extra day and a daily salary of 300, the result
                ' is 0.0411 × 15 × 300 ≈ 184.93.
                lAguinaldo = CInt(lRow("dias_aguinaldo")) / 365 * (lCONCEPTOS("DNOM").Total + lCONCEPTOS("SEPD").Total + lCONCEPTOS("DPEND").Total + lMesConTreintaYUno) * (mTRABAJADOR.SueldoDiario)
            Else
                lAguinaldo = 0
            End If

            lCONCEPTOS("AGUI").Total = lAguinaldo

            lCONCEPTOS("COSO").Total += lCONCEPTOS("AGUI").Total
            lCONCEPTOS("COS3").Total = lCONCEPTOS("AGUI").Total

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the vacation provision the same way as the bonus but from dias_vacaciones. It
    ''' writes only PVAC, so it feeds neither COSO nor a COS slot.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPERIODO As CLS_PERIODO = mPERIODO

            Dim lRows() As DataRow
            Dim lRow As DataRow
            Dim lAntiguedadCalculo As Integer


            Dim lVacaciones As Double
            Dim lTotalDiasVac As Integer

            Dim lQuincena As Integer
            Dim lMesConTreintaYUno As Integer
            Dim lDiasEnElMes As Integer

            lQuincena = IIf(Strings.Mid(lPERIODO.Categoria, 1, 1) = "S", 1, 0)
            lDiasEnElMes = DateTime.DaysInMonth(Year(lPERIODO.FechaInicial), Month(lPERIODO.FechaInicial))
            lMesConTreintaYUno = 0
            If lDiasEnElMes = 31 And Strings.Mid(lPERIODO.Categoria, 1, 1) = "Q" And lPERIODO.IsMesFin And Strings.Mid(lTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                lMesConTreintaYUno = 1
            End If

            lAntiguedadCalculo = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            lRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & lAntiguedadCalculo & "'")
            If lRows.Length > 0 Then
                lRow = lRows(0)
                lTotalDiasVac = CInt(lRow("dias_vacaciones"))
                ' Example: 12 vacation days, 15 paid days, the extra 31st day and a daily salary
                ' of 300 give 12 / 365 × 16 × 300 ≈ 157.81.
                lVacaciones = (lTotalDiasVac / 365) * (lCONCEPTOS("DNOM").Total + lCONCEPTOS("SEPD").Total + lCONCEPTOS("DPEND").Total + lMesConTreintaYUno) * (mTRABAJADOR.SueldoDiario)
            Else
                lVacaciones = 0
            End If

            lCONCEPTOS("PVAC").Total = lVacaciones



        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes the SAR provision as 2% of the integrated salary over the period's days plus the
    ''' 31st-day rule, minus DAUS. Unlike the others it adds no extra day for "S" categories. The
    ''' result is added to COSO and copied into COS4.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPERIODO As CLS_PERIODO = mPERIODO

            Dim lSAR As Double
            Dim lRetirosTotales As Double
            Dim lQuincena As Integer
            Dim lMesConTreintaYUno As Integer
            Dim lDias As Integer
            Dim lDiasEnElMes As Integer

            lDiasEnElMes = DateTime.DaysInMonth(Year(lPERIODO.FechaInicial), Month(lPERIODO.FechaInicial))
            lMesConTreintaYUno = 0
            If lDiasEnElMes = 31 And Strings.Mid(lPERIODO.Categoria, 1, 1) = "Q" And lPERIODO.IsMesFin And Strings.Mid(lTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                lMesConTreintaYUno = 1
            End If
            lDias = lCONCEPTOS("DAUS").Total
            ' Example: salary 400, 15 days, no extra day and 1 absence day give 400 × 14 × 0.02 =
            ' 112.
            lSAR = mTRABAJADOR.SueldoIntegrado * (lPERIODO.Dias + lMesConTreintaYUno - lDias) * 0.02

            lCONCEPTOS("SAR").Total = lSAR


            lCONCEPTOS("COSO").Total += lCONCEPTOS("SAR").Total
            lCONCEPTOS("COS4").Total = lCONCEPTOS("SAR").Total
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes each period's share of the monthly salary, less the concepts 01 and 02, and splits it
    ''' into a pension-fund amount up to a cap and an ASIM remainder above it. This runs only for
    ''' workers with EsPagadora set; for others nothing changes.
    ''' </summary>
    Public Function c_FPEN_FONDO_PENSION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPERIODO As CLS_PERIODO = mPERIODO

            Dim lFondoPension As Double
            Dim lBaseSinExentoAcumuladas As Double

            Dim lRetirosTotales As Double
            Dim lPorcentajeFP As Double
            Dim lExentoIsr As Double
            Dim lBaseGravada As Double
            Dim lInteres As Double
            Dim lPromedioSuledoM As Double
            Dim lTopeExento As Double
            Dim lSueldoMensual As Double
            Dim lUmaMensual As Double


            If lTRABAJADOR.EsPagadora Then

                ' The cap is 15 monthly UMAs (daily UMA × 30.4) divided by the number of periods
                ' in the month, matching the per-period salary share.
                lUmaMensual = gPARAMS02.UMA_Diario * 30.4
                lTopeExento = lUmaMensual * 15 'Tope 15 UMAS

                lTopeExento = lTopeExento / lPERIODO.SecuenciasMes 'dividido entre la secuencia del mes

                lSueldoMensual = lTRABAJADOR.SueldoMensual / lPERIODO.SecuenciasMes
                lExentoIsr = lCONCEPTOS("01").Total + lCONCEPTOS("02").Total
                ' A captured FPEN takes its Cap1 value as is and bypasses the cap, so ASIM is not
                ' written in that case.
                If lCONCEPTOS("FPEN").Capturado Then

                    lCONCEPTOS("FPEN").Total = lCONCEPTOS("FPEN").Cap1
                Else
                    ' Example: a daily UMA of 100 with two periods a month gives a cap of 3040 ×
                    ' 15 / 2 = 22800. A monthly salary of 60000 gives 30000 per period, and with
                    ' 1000 in 01 and 02 the 29000 remainder exceeds the cap, so FPEN is 22800 and
                    ' ASIM is 6200. Below the cap, ASIM keeps its earlier value.
                    If lSueldoMensual - lExentoIsr <= lTopeExento Then
                        lCONCEPTOS("FPEN").Total = lSueldoMensual - lExentoIsr

                    Else
                        lCONCEPTOS("FPEN").Total = lTopeExento
                        lCONCEPTOS("ASIM").Total = lSueldoMensual - lExentoIsr - lTopeExento
                    End If


                End If

                ' A positive FPEN is wholly exempt and mirrored into EXFP. A zero or negative FPEN
                ' leaves Exento and EXFP untouched.
                If lCONCEPTOS("FPEN").Total > 0 Then
                    lCONCEPTOS("FPEN").Exento = lCONCEPTOS("FPEN").Total
                    lCONCEPTOS("EXFP").Total = lCONCEPTOS("FPEN").Total
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("c_FPEN_FONDO_PENSION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the vacation-premium provision as the vacation provision scaled by
    ''' porcentaje_prima, with no 31st-day term. It writes only PROPV.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim lRows() As DataRow
            Dim lRow As DataRow
            Dim lAntiguedadCalculo As Integer
            Dim lProvisionPrimaVac As Double


            Dim lQuincena As Integer
            Dim lTotalDiasVac As Integer
            Dim lPorcentajePrimaVac As Double
            Dim lPrimaVacaciones As Double

            lQuincena = IIf(Strings.Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0)


            lAntiguedadCalculo = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            lRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & lAntiguedadCalculo & "'")
            If lRows.Length > 0 Then
                lRow = lRows(0)
                lTotalDiasVac = CInt(lRow("dias_vacaciones"))
                lPorcentajePrimaVac = lRow("porcentaje_prima")
                ' Example: 12 vacation days, 15 paid days, a daily salary of 300 and a 25% premium
                ' give 12 / 365 × 15 × 300 × 0.25 ≈ 36.99.
                lProvisionPrimaVac = (lTotalDiasVac / 365) * (lCONCEPTOS("DNOM").Total + lCONCEPTOS("SEPD").Total + lCONCEPTOS("DPEND").Total) * (mTRABAJADOR.SueldoDiario) * (lPorcentajePrimaVac / 100)
            Else
                lProvisionPrimaVac = 0
            End If

            lCONCEPTOS("PROPV").Total = lProvisionPrimaVac


        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds the payroll-tax total, its base and the IETU base from scratch by scanning every
    ''' concept. It therefore has to run after the concepts it sums have their totals.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim lConcepto As CLS_CONCEPTO
        Dim lClave As String
        Try

            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0

            For Each lConcepto In mCONCEPTOS
                ' The key between commas matches only a whole entry of the comma-separated
                ' Conceptos2pSn list.
                lClave = lConcepto.Clave.Trim & ","
                ' para calcular el gravado sobre nomina (perceociones totalizables no grabadas)
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & lClave) And lConcepto.TipoConcepto.Trim = "P" And lConcepto.Total <> 0 And lConcepto.Totaliza Then
                    ' InStr returns a position, and And combines that Integer bitwise with each
                    ' Boolean (True is −1), so this is reached only when the key is found and
                    ' every other test holds. Example: the list "A1, B2," becomes ",A1,B2," and
                    ' the key "B2," matches at position 4.
                    mCONCEPTOS("2%SN").Total += (lConcepto.Total * gPARAMS02._2PorcientoSobreNomina)
                    mCONCEPTOS("B2%N").Total += lConcepto.Total
                End If

                ' para calcular la base ietu
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & lConcepto.Clave.Trim & ",") > 0 Then
                    ' The IETU list gets commas at both ends, so every entry matches whole.
                    ' Concepts of any type are added, including those with zero totals.
                    mCONCEPTOS("BIETU").Total += lConcepto.Total
                End If
            Next


        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds PERC from perceptions marked Totaliza and NOGR from perceptions of class AJUSTE,
    ''' the latter whether or not they totalize. Both are reset first so a rerun does not double
    ''' them.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim lConcepto As CLS_CONCEPTO
        Try

            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0

            For Each lConcepto In mCONCEPTOS
                'Si se totaliza y es percepcion
                If lConcepto.TipoConcepto.Trim = "P" And lConcepto.Totaliza Then mCONCEPTOS("PERC").Total += lConcepto.Total

                'solo para los productos pnd 16 al 22 sep 2017
                If lConcepto.TipoConcepto.Trim = "P" And lConcepto.ClaseCon.Trim = "AJUSTE" Then mCONCEPTOS("NOGR").Total += lConcepto.Total
            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds DEDU as the sum of deductions marked Totaliza, after resetting it to 0.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim lConcepto As CLS_CONCEPTO
        Try
            mCONCEPTOS("DEDU").Total = 0
            For Each lConcepto In mCONCEPTOS
                If lConcepto.TipoConcepto.Trim = "D" And lConcepto.Totaliza Then mCONCEPTOS("DEDU").Total += lConcepto.Total
            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Derives net pay as PERC minus DEDU, so those two totals must be computed first. It records
    ''' any overdraft in SGIRO and places the net in the bucket that matches the worker's payment
    ''' type.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPERIODO As CLS_PERIODO = mPERIODO

            Dim lNeto As Double
            Dim lSobreGiro As Double


            lNeto = lCONCEPTOS("PERC").Total - lCONCEPTOS("DEDU").Total

            ' The CreaSobreGiro call and the SGIRO update run only when there are deductions; with
            ' DEDU at 0, SGIRO keeps its earlier value. Example: PERC 5000 and DEDU 5600 give a
            ' net of −600 and SGIRO 600.
            If lCONCEPTOS("DEDU").Total <> 0 Then
                'SOBREGIRO
                CLS_CONCEPTO.CreaSobreGiro(lTRABAJADOR.Clave.Trim, lPERIODO.SecuenciaActual, lNeto, lPERIODO.Clave.Trim)
                If lNeto < 0 Then
                    lSobreGiro = lNeto * -1
                    lCONCEPTOS("SGIRO").Total = lSobreGiro
                Else
                    lCONCEPTOS("SGIRO").Total = 0
                End If
            End If

            ' A captured SGIRO overrides both cases above.
            If lCONCEPTOS("SGIRO").Capturado Then lCONCEPTOS("SGIRO").Total = lCONCEPTOS("SGIRO").Cap1


            ' All three buckets are cleared so that only one ends up holding the net. A payment
            ' type other than the three listed leaves all of them at 0, and a negative net is
            ' placed as is.
            lCONCEPTOS("CHEQ").Total = 0
            lCONCEPTOS("TOTA").Total = 0
            lCONCEPTOS("TARJ").Total = 0

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                lCONCEPTOS("TARJ").Total = lNeto
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                lCONCEPTOS("CHEQ").Total = lNeto
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                lCONCEPTOS("TOTA").Total = lNeto
            End If


        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Clears the three payment buckets, so a worker handled here gets no payout amount.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            mCONCEPTOS("CHEQ").Total = 0
            mCONCEPTOS("TOTA").Total = 0
            mCONCEPTOS("TARJ").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds the taxable part of one concept, Total minus Exento, to PGR1, PGR2 or PGR3 according to
    ''' its Reglamento value of 80, 86 or 79; any other value adds nothing. Example: Total 1000,
    ''' Exento 300 and Reglamento 86 add 700 to PGR2.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lReglamento As Integer
        Try
            lReglamento = mCONCEPTO.Reglamento
            Select Case lReglamento
                Case 80
                    mCONCEPTOS("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86
                    mCONCEPTOS("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79
                    mCONCEPTOS("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub


End Class
