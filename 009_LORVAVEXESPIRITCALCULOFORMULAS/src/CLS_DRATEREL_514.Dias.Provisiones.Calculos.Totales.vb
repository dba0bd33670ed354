' Computes payroll concept totals for one worker and period, each method writing its result into
' the Total of a named entry in the concepts collection it receives. Day counts come from the
' worker's absence table, captured values or worker properties. Provisions multiply salary figures
' by day counts and by rates looked up in global tables: dated rate rows, employer registrations
' keyed by worker, and integration types keyed by worker type and seniority. Several methods read
' totals that other methods write (DAUS, DINCAP, DNOM, DPEND, PERC, DEDU), so those must be
' computed first, for example PERC and DEDU before either payment-channel method. Each method
' catches any exception and shows it in a message box instead of rethrowing, so totals already
' written before the failure keep their values.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Partial Public Class CLS_DRATEREL_514 : Implements I_FORMULARIO

#Region " Conceptos "
    
    ''' <summary>
    ''' Counts the worker's absence rows of type 'PE' dated inside the period and stores the count
    ''' in DPE. mANUALES, mSALDOS and mTIEMPoEXTRA are not read. When GetAusentismos returns
    ''' Nothing, nDias stays 0.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim cFiltro As String, nDias As Integer
            With mTRABAJADOR
                Dim dtLastDate As DataTable = .GetAusentismos

                If Not dtLastDate Is Nothing Then
                    ' Both bounds are inclusive. Example: for a period from the 1st to the 15th,
                    ' absences on the 1st, the 15th and the 16th give a count of 2.
                    cFiltro = "(fecha_ausentismo>=#" & Format(oPERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(oPERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                    ' Only the number of matching rows is kept, so two rows on the same date count
                    ' as two days.
                    nDias = dtLastDate.Select(cFiltro).Length
                End If
            End With
            ' This runs after the With block whether or not a table came back, so DPE is
            ' overwritten with 0 when there is no absence table.
            oCONCEPTOS.Item("DPE").Total = nDias
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function
    
    ''' <summary>
    ''' Copies the worker's rest-day figure into DDESC as it is. No filtering by period happens
    ''' here.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            mCONCEPTOS.Item("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try

    End Function
    
    ''' <summary>
    ''' Sets DINCAP from a captured value when there is one, otherwise from the worker's own
    ''' disability-day count. PIMSP reads DINCAP, so this must run before it.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                ' A captured entry wins even when Cap1 is zero. Example: Capturado True with Cap1
                ' 0 gives Total 0, not the worker's count.
                If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado = True Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the social-security provision from eight components, stores their sum in PIMSP and
    ''' also stores two of them in PROIV and PROCV. It reads the DAUS and DINCAP totals, so those
    ''' must already be set.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim SMM As Double
        Dim SMM25 As Double
        Dim SMM3 As Double
        Dim somentaje As Double
        Dim nDias As Integer
        Dim DP, CP, PDP, CPRP, EY, RT, IV As Double
        Dim CV As Double
        Dim TOTAL1 As Double
        Dim TOTAL2 As Double
        Dim TOTAL3 As Double
        Dim TOTAL4 As Double
        Dim TOTAL5 As Double
        Dim TOTAL6 As Double
        Dim TOTAL7 As Double
        Dim TOTAL8 As Double
        Dim TareaIMSS As Double
        Dim RiesosTrabajo As Double
        Dim PorcentajIVSt As Double
        Try

            With mPERIODO
                ' The base daily amount is the UMA daily value when the concept's AplicaUma is
                ' "SI", otherwise the minimum wage from gPARAMS02. The thresholds below are 3 and
                ' 25 times this base.
                SMM = IIf(mCONCEPTOS.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                SMM25 = SMM * 25
                SMM3 = SMM * 3

                nDias = DateTime.DaysInMonth(DateAndTime.Year(.FechaInicial), DateAndTime.Month(.FechaInicial))

                ' Fixed at 0 in this method, so every "+ nSomentaje" term below adds nothing.
                Dim nSomentaje As Integer = 0

                Dim foundRows As DataRow()

                ' Takes the newest rate row dated on or before the period's end. If no row matches, every rate
                ' read here stays zero.
                foundRows = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                If foundRows.Length > 0 Then
                    Dim nRow As DataRow = foundRows(0)
                    ' The first seven rates are read without a null check, so a DBNull in any of
                    ' them raises an exception that is caught below. retiro, cvp and APINF fall
                    ' back to 0 when null.
                    DP = nRow("cfp")
                    CP = nRow("cpp")
                    PDP = nRow("pdp")
                    CPRP = nRow("crpp")
                    IV = nRow("ivp")
                    EY = nRow("guard")
                    PorcentajIVSt = nRow("ivst")
                    RT = IIf(Not IsDBNull(nRow("retiro")), nRow("retiro"), 0)
                    CV = IIf(Not IsDBNull(nRow("cvp")), nRow("cvp"), 0)
                    somentaje = IIf(Not IsDBNull(nRow("APINF")), nRow("APINF"), 0)
                End If
                ' Absence days excluding disability days, so the two are not deducted twice.
                ' Example: DAUS 3 and DINCAP 1 give 2 here, and components that deduct both
                ' subtract 1 + 2 = 3 days.
                Dim nDiasAusentismos As Integer = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DINCAP").Total
                Dim nDiasIncapacidad As Integer = mCONCEPTOS.Item("DINCAP").Total

                ' Takes the work-risk percentage from the first registration row for the worker.
                ' With no row, Nothing sets the Double to 0, which makes TOTAL5 zero.
                foundRows = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
                If foundRows.Length > 0 Then
                    Dim nRow As DataRow = foundRows(0)
                    RiesosTrabajo = nRow("RIESGO_TRABAJO")
                Else
                    RiesosTrabajo = Nothing
                End If
                ' TOTAL1 to TOTAL4 deduct only disability days. TOTAL5, TOTAL7, TOTAL8 and the
                ' lower branch of TOTAL6 also deduct absences. TOTAL1 uses the base amount, not
                ' the worker's salary. Example: base 100, 15 days, 1 disability day and DP 20 give
                ' 100 × 14 × 0.20 = 280.
                TOTAL1 = SMM * (.Dias + nSomentaje - nDiasIncapacidad) * (DP / 100)
                ' TOTAL2 applies only to the part of the integrated salary above three times the
                ' base. At or below that point, Nothing makes it 0. Example: base 100, salary 450,
                ' 14 days and CP 1 give 150 × 14 × 0.01 = 21.
                If mTRABAJADOR.SueldoIntegrado > SMM3 Then
                    TOTAL2 = (mTRABAJADOR.SueldoIntegrado - SMM3) * (.Dias + nSomentaje - nDiasIncapacidad) * (CP / 100)
                Else
                    TOTAL2 = Nothing
                End If
                TOTAL3 = mTRABAJADOR.SueldoIntegrado * (.Dias + nSomentaje - nDiasIncapacidad) * (PDP / 100)
                TOTAL4 = mTRABAJADOR.SueldoIntegrado * (.Dias + nSomentaje - nDiasIncapacidad) * (CPRP / 100)
                TOTAL5 = mTRABAJADOR.SueldoIntegrado * (.Dias + nSomentaje - (nDiasIncapacidad + nDiasAusentismos)) * (RiesosTrabajo / 100)

                ' At or above 25 times the base, TOTAL6 is computed from the base multiplied by
                ' the ivst factor instead of from the worker's salary. Below that, the salary is
                ' used.
                If mTRABAJADOR.SueldoIntegrado >= SMM25 Then
                    TOTAL6 = SMM * (PorcentajIVSt) * (.Dias - (nDiasIncapacidad + nDiasAusentismos)) * (IV / 100)
                Else
                    TOTAL6 = mTRABAJADOR.SueldoIntegrado * (.Dias + nSomentaje - (nDiasIncapacidad + nDiasAusentismos)) * (IV / 100)
                End If
                TOTAL7 = mTRABAJADOR.SueldoIntegrado * (.Dias + nSomentaje - (nDiasIncapacidad + nDiasAusentismos)) * (EY / 100)

                ' The same 25-times threshold chooses the salary basis for TOTAL8.
                If mTRABAJADOR.SueldoIntegrado >= SMM25 Then
                    TOTAL8 = SMM * (PorcentajIVSt) * (.Dias + nSomentaje - (nDiasIncapacidad + nDiasAusentismos)) * (CV / 100)
                    TareaIMSS = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total
                    RiesosTrabajo = somentaje / 100
                Else
                    TOTAL8 = mTRABAJADOR.SueldoIntegrado * (.Dias + nSomentaje - (nDiasIncapacidad + nDiasAusentismos)) * (CV / 100)
                    TareaIMSS = mTRABAJADOR.SueldoIntegrado
                    TareaIMSS = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total
                    RiesosTrabajo = somentaje / 100
                End If

                ' PROIV and PROCV hold components that are already included in the PIMSP sum. They
                ' are parts of PIMSP, not additions to it.
                mCONCEPTOS.Item("PROIV").Total = TOTAL6
                mCONCEPTOS.Item("PROCV").Total = TOTAL8
                mCONCEPTOS.Item("PIMSP").Total = TOTAL1 + TOTAL2 + TOTAL3 + TOTAL4 + TOTAL5 + TOTAL6 + TOTAL7 + TOTAL8
                
            End With
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The housing provision is 5% of the integrated salary times the period's days, plus any extra
    ''' day, minus the DAUS days. Example: salary 300, 15 days, 1 extra day and DAUS 2 give 300 × 14
    ''' × 0.05 = 210.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim xDAUS As Integer
            Dim xDiasDelMes As Integer = DateTime.DaysInMonth(DateAndTime.Year(oPERIODO.FechaInicial), DateAndTime.Month(oPERIODO.FechaInicial))
            Dim nSomentaje As Integer = 0
            ' The extra day applies only when all of these hold: the month of the period start has
            ' 31 days, the category starts with "Q", the period closes the month, the worker type
            ' starts with "C" and PagoConfianza is on. `And` does not short-circuit, so every
            ' operand is evaluated.
            If xDiasDelMes = 31 And Mid(oPERIODO.Categoria, 1, 1) = "Q" And oPERIODO.IsMesFin And Mid(oTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                nSomentaje = 1
            End If
            xDAUS = oCONCEPTOS.Item("DAUS").Total
            oCONCEPTOS.Item("PINFP").Total = oTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + nSomentaje - xDAUS) * 0.05
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prorates the worker's yearly bonus days over 365 by the DNOM plus DPEND days, then
    ''' multiplies by the daily salary. Example: 15 bonus days, 15 paid days and daily salary 200
    ''' give 15/365 × 15 × 200 ≈ 123.29.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' The year of service: completed years plus one. Example: hired in December with the
            ' period ending in January of the next year gives 0 + 1 = 1.
            Dim nAntiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim row As DataRow(), iDiasAguinaldo As Integer
            Dim dSolutionMathMultiple As Double
            Dim nTotal As Double

            ' Needs an exact match on both worker type and year of service, and the first matching
            ' row is used. With no match, nTotal stays 0.
            row = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & nAntiguedad & "'")

            If row.Length > 0 Then
                iDiasAguinaldo = row(0)("dias_aguinaldo")
                dSolutionMathMultiple = (iDiasAguinaldo / 365)
                nTotal = dSolutionMathMultiple * (oCONCEPTOS.Item("DNOM").Total + oCONCEPTOS.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            ' Runs outside the If, so PROAG is set to 0 when the lookup finds nothing.
            oCONCEPTOS.Item("PROAG").Total = nTotal
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same proration as PROAG, but adds the extra day to the paid-day count and writes to AGUI.
    ''' Example: 15 bonus days, 15 paid days plus 1 extra day and daily salary 200 give 15/365 × 16
    ''' × 200 ≈ 131.51.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim nDiasDelMes As Integer = DateTime.DaysInMonth(DateAndTime.Year(oPERIODO.FechaInicial), DateAndTime.Month(oPERIODO.FechaInicial))
            Dim nSomentaje As Integer = 0
            'Si el mes es de 31 dias y el parámetro de pago de confianza esta activado y el trabajador es de confianza entonces siempre cobraran un extra
            If nDiasDelMes = 31 And Mid(oPERIODO.Categoria, 1, 1) = "Q" And oPERIODO.IsMesFin And Mid(oTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                nSomentaje = 1
            End If


            Dim nAntiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim row As DataRow(), iDiasAguinaldo As Integer
            Dim dSolutionMathMultiple As Double
            Dim nTotal As Double
            row = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & nAntiguedad & "'")
            If row.Length > 0 Then
                iDiasAguinaldo = row(0)("dias_aguinaldo")
                dSolutionMathMultiple = (iDiasAguinaldo / 365)
                nTotal = dSolutionMathMultiple * (oCONCEPTOS.Item("DNOM").Total + oCONCEPTOS.Item("DPEND").Total + nSomentaje) * mTRABAJADOR.SueldoDiario
            End If

            oCONCEPTOS.Item("AGUI").Total = nTotal
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same structure as AGUI, but uses the vacation days from the integration row and writes to
    ''' PVAC. When no row matches, PVAC is set to 0.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim nDiasDelMes As Integer = DateTime.DaysInMonth(DateAndTime.Year(oPERIODO.FechaInicial), DateAndTime.Month(oPERIODO.FechaInicial))
            Dim nSomentaje As Integer = 0
            'Si el mes es de 31 dias y el parámetro de pago de confianza esta activado y el trabajador es de confianza entonces siempre cobraran un extra
            If nDiasDelMes = 31 And Mid(oPERIODO.Categoria, 1, 1) = "Q" And oPERIODO.IsMesFin And Mid(oTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                nSomentaje = 1
            End If


            Dim nAntiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim row As DataRow(), iDiasVacaciones As Integer
            Dim dSolutionMathMultiple As Double
            Dim nTotal As Double
            row = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & nAntiguedad & "'")
            If row.Length > 0 Then
                iDiasVacaciones = row(0)("dias_vacaciones")
                dSolutionMathMultiple = (iDiasVacaciones / 365)
                nTotal = dSolutionMathMultiple * (oCONCEPTOS.Item("DNOM").Total + oCONCEPTOS.Item("DPEND").Total + nSomentaje) * mTRABAJADOR.SueldoDiario
            End If
            oCONCEPTOS.Item("PVAC").Total = nTotal
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prorates vacation days over 365 by the paid days, times the daily salary, times the premium
    ''' percentage. No extra day is added. Example: 12 vacation days, 15 paid days, daily salary 200
    ''' and 25% give 12/365 × 15 × 200 × 0.25 ≈ 24.66.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim nAntiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim row As DataRow(), iDiasVacaciones As Integer, dPorcentajePrima As Double
            Dim dSolutionMathMultiple As Double
            Dim nTotal As Double

            row = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & nAntiguedad & "'")
            If row.Length > 0 Then
                iDiasVacaciones = row(0)("dias_vacaciones")
                dPorcentajePrima = row(0)("porcentaje_prima")
                dSolutionMathMultiple = (iDiasVacaciones / 365)
                nTotal = dSolutionMathMultiple * (oCONCEPTOS.Item("DNOM").Total + oCONCEPTOS.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (dPorcentajePrima / 100)
            End If
            oCONCEPTOS.Item("PROPV").Total = nTotal
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Retirement provision at 2% of the integrated salary over the period's days, plus the extra
    ''' day, minus DAUS days. Example: salary 300, 15 days, 1 extra day and DAUS 2 give 300 × 14 ×
    ''' 0.02 = 84.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim nDiasDelMes As Integer = DateTime.DaysInMonth(DateAndTime.Year(oPERIODO.FechaInicial), DateAndTime.Month(oPERIODO.FechaInicial))
            Dim nSomentaje As Integer = 0
            'Si el mes es de 31 dias y el parámetro de pago de confianza esta activado y el trabajador es de confianza entonces siempre cobraran un extra
            If nDiasDelMes = 31 And Mid(oPERIODO.Categoria, 1, 1) = "Q" And oPERIODO.IsMesFin And Mid(oTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                nSomentaje = 1
            End If


            Dim dTotal As Double
            Dim nDAUS As Integer
            nDAUS = oCONCEPTOS.Item("DAUS").Total
            dTotal = mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + nSomentaje - nDAUS) * 0.02

            oCONCEPTOS.Item("SAR").Total = dTotal
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets a fixed 210 only for active workers of type SAB in company 003, branch 043. For anyone
    ''' else AYDE is left untouched and keeps its earlier value.
    ''' </summary>
    Public Function c_AYDE_Deportes_( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            'SOLO APLICA PARA SAB
            If oTRABAJADOR.Activo = True AndAlso oTRABAJADOR.TipoTrabajador.Trim = "SAB" AndAlso (oTRABAJADOR.ClaveCompania.Trim = "003" And oTRABAJADOR.ClaveSucursal.Trim = "043") Then
                oCONCEPTOS.Item("AYDE").Total = 210
            End If
        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Resets PERC and NOGR to 0 before summing, so running it again does not accumulate. A type-P
    ''' concept adds to PERC when it totalizes, and to NOGR when its class is AJUSTE. A concept that
    ''' meets both conditions adds to both.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim oCONCEPTO As CLS_CONCEPTO
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0

            For Each oCONCEPTO In mCONCEPTOS
                If oCONCEPTO.TipoConcepto.Trim = "P" And oCONCEPTO.Totaliza = True Then
                    With mCONCEPTOS.Item("PERC")
                        .Total += oCONCEPTO.Total
                    End With
                End If

                If oCONCEPTO.TipoConcepto.Trim = "P" And oCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    With mCONCEPTOS.Item("NOGR")
                        .Total += oCONCEPTO.Total
                    End With
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Resets DEDU, then adds every type-D concept marked Totaliza. Both payment-channel methods
    ''' read the result.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim oCONCEPTO As CLS_CONCEPTO

            mCONCEPTOS.Item("DEDU").Total = 0

            For Each oCONCEPTO In mCONCEPTOS
                If oCONCEPTO.TipoConcepto.Trim = "D" And oCONCEPTO.Totaliza = True Then

                    With mCONCEPTOS.Item("DEDU")
                        .Total += oCONCEPTO.Total
                    End With
                End If

            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Routes the net of PERC minus DEDU to one channel by payment type, compared
    ''' case-insensitively after trimming. All three channels are zeroed first, so an unknown type
    ''' leaves all of them at 0. A negative net is stored as it is.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim dTotal As Double = oCONCEPTOS.Item("PERC").Total - oCONCEPTOS.Item("DEDU").Total
            oCONCEPTOS.Item("CHEQ").Total = 0
            oCONCEPTOS.Item("TOTA").Total = 0
            oCONCEPTOS.Item("TARJ").Total = 0

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                oCONCEPTOS.Item("TARJ").Total = dTotal
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                oCONCEPTOS.Item("CHEQ").Total = dTotal
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                oCONCEPTOS.Item("TOTA").Total = dTotal
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Variant of the channel routing that first records a shortfall. SGIRO is written only when
    ''' DEDU is nonzero. When DEDU is zero, SGIRO keeps whatever value it had.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim dTotal As Double = oCONCEPTOS.Item("PERC").Total - oCONCEPTOS.Item("DEDU").Total
            'GENERAR EL SOBRE GIRO ANTES DE MODIFICAR EL TOTAL
            If oCONCEPTOS.Item("DEDU").Total <> 0 Then
                ' Receives the net before clamping, so it sees a negative amount when deductions
                ' exceed perceptions.
                CLS_CONCEPTO.CreaSobreGiro(oTRABAJADOR.Clave.Trim, oPERIODO.SecuenciaActual, dTotal, oPERIODO.Clave.Trim)
                ' A negative net is stored as a positive shortfall. Example: PERC 1000 and DEDU
                ' 1200 give SGIRO 200, and the payment channel receives 0.
                If dTotal < 0 Then
                    Dim nImporteFaltante As Double = dTotal * -1
                    oCONCEPTOS.Item("SGIRO").Total = nImporteFaltante
                    dTotal = 0
                Else
                    oCONCEPTOS.Item("SGIRO").Total = 0
                End If
            End If


            ' Runs after the clamp, so when DEDU is nonzero the chosen channel never receives a
            ' negative amount.
            oCONCEPTOS.Item("CHEQ").Total = 0
            oCONCEPTOS.Item("TOTA").Total = 0
            oCONCEPTOS.Item("TARJ").Total = 0

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                oCONCEPTOS.Item("TARJ").Total = dTotal
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                oCONCEPTOS.Item("CHEQ").Total = dTotal
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                oCONCEPTOS.Item("TOTA").Total = dTotal
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

#End Region


End Class
