' Calculates individual payroll concepts for one worker and one period. Each function reads the
' worker, the period and totals already stored in the concept collection, then writes one or more
' results back as a concept's Total. The caller must run them in a fixed order: the day counts
' (DAUS, DINCAP, DNOM, DPEND) must be set before the provisions, every perception and deduction
' must be set before PERC and DEDU, and PERC and DEDU must be set before the net-pay split. Rates
' and factors come from shared tables (dbPORCIMSS, gdtREgPATRONALES, dbTIPOSINTEGRACION) and from
' gPARAMS02. Any exception is shown in a message box and swallowed, and no function ever assigns
' its return value, so each returns Nothing.
Imports MINETRA
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.MOD_ESPIRIT

Partial Public Class CLS_CRYSTAL_B2B
    Implements I_FORMULARIO


    ''' <summary>
    ''' Counts the worker's absence rows of type 'PE' whose date falls inside the period, including
    ''' both end dates, and stores that count in DPE. Each matching row counts as one day, so two
    ''' rows on the same date count as two.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(mTRABAJADOR As CLS_TRABAJADORc,
                                       mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       mSALDOS As CLS_SALDOS_COLLECTION,
                                       mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mTRABAJADOR
                Dim mCo As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mPer As CLS_PERIODO = mPERIODO
                Dim mTablaAusentismos As DataTable = .GetAusentismos()
                Dim mFilter As String
                Dim mAusentismos As Integer
                If mTablaAusentismos IsNot Nothing Then
                    ' The # delimiters make each value a date literal in the DataTable expression,
                    ' read in month/day/year order, which is why the dates are formatted that way
                    ' and not in the user's local order.
                    mFilter = "(fecha_ausentismo>=#" & Format(mPer.FechaInicial, "MM/dd/yyyy") & "#) AND " &
                        "(fecha_ausentismo<=#" & Format(mPer.FechaFinal, "MM/dd/yyyy") & "#) AND " &
                               "(tipo_ausentismo IN ('PE'))"
                    ' Select returns the matching rows, so the array length is the number of days.
                    mAusentismos = mTablaAusentismos.Select(mFilter).Length
                End If
                ' Runs even when GetAusentismos returned Nothing; mAusentismos then keeps its
                ' Integer default and DPE becomes 0.
                mCo("DPE").Total = mAusentismos
            End With
        Catch ex As Exception
            ' The error is shown and swallowed, so DPE keeps whatever total it had before this
            ' call.
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's rest-day count into DDESC without any period filtering.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(mTRABAJADOR As CLS_TRABAJADORc,
                                         mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         mSALDOS As CLS_SALDOS_COLLECTION,
                                         mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        'c_DDESC_DiasDescanso  
        Try

            mCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' A captured value takes priority over the worker's computed incapacity days. The Capturado
    ''' flag lets a deliberately captured zero win: with Cap1 = 0, Capturado = True and
    ''' DiasIncapacidad = 3, DINCAP becomes 0. When nothing was captured it falls back to
    ''' DiasIncapacidad.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(mTRABAJADOR As CLS_TRABAJADORc,
                                         mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         mSALDOS As CLS_SALDOS_COLLECTION,
                                         mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado = True Then 'agregado 25072017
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
    ''' Builds the employer provision from eight parts, each being a base (the base rate, the
    ''' salary, or the salary capped at a multiple of the base) times the days worked times a
    ''' percentage from the newest rate row. The first four parts deduct only incapacity days; the
    ''' remaining parts deduct incapacity plus other absences. mAjuste stays 0 here, so it never
    ''' changes the day counts. Writes PROIV, PROCV and PIMSP.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mPERIODO
                ' IIf evaluates both arguments, so both parameters are read whichever one is
                ' chosen. The thresholds below scale from whichever base is picked.
                Dim mUMA As Double = IIf(mCONCEPTOS.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mVeinticincoVecesUMA As Double = mUMA * 25
                Dim mTresVecesUMA As Double = mUMA * 3
                Dim mDiasPeriodo As Integer = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                Dim mCFP, mCPP, mPDP, mCRRP, mIVP, mGUARD, mIVST, mRETI, mAPINF, PRIMAR As Double
                Dim mCuotaFija As Double
                Dim mExcedente As Double
                Dim mPrestacionesEnDinero As Double
                Dim mGastosMedicosPension As Double
                Dim mRiesgoDeTrabajo As Double
                Dim mInvalidezVida As Double
                Dim mGuarPrestSocial As Double
                Dim mCesanVejez As Double
                Dim PVALOR As Double
                Dim mIMSS_UMA4 As Double
                Dim CVP14_4 As Double
                Dim mDiasAusentismo As Integer
                Dim mDiasIncapacidad As Integer
                Dim mAjuste As Integer = 0
                Dim mRow As DataRow
                Dim mRows As DataRow()
                ' Takes the newest rate row with FECHA not after the period's closing date. If
                ' there is no row, every rate stays 0 and every part of the provision is 0.
                mRows = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                If mRows.Length > 0 Then
                    mRow = mRows(0)
                    ' Only retiro, cvp and APINF are guarded against DBNull. A null in any of
                    ' these other columns raises an error, and the handler then writes none of the
                    ' three totals.
                    mCFP = mRow("cfp")
                    mCPP = mRow("cpp")
                    mPDP = mRow("pdp")
                    mCRRP = mRow("crpp")
                    mIVP = mRow("ivp")
                    mGUARD = mRow("guard")
                    mIVST = mRow("ivst")
                    mRETI = IIf(Not IsDBNull(mRow("retiro")), mRow("retiro"), 0)
                    CVP14_4 = IIf(Not IsDBNull(mRow("cvp")), mRow("cvp"), 0)
                    mAPINF = IIf(Not IsDBNull(mRow("APINF")), mRow("APINF"), 0)
                End If
                ' Later formulas subtract mDiasIncapacidad + mDiasAusentismo, and that sum equals
                ' the DAUS total. For example, DAUS 4 and DINCAP 1 give 3 here, and 4 days are
                ' deducted in total.
                mDiasAusentismo = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DINCAP").Total
                mDiasIncapacidad = mCONCEPTOS.Item("DINCAP").Total
                ' The risk premium comes from the first employer-registration row for the worker's
                ' key. With no row the risk part is 0.
                mRows = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
                If mRows.Length > 0 Then
                    mRow = mRows(0)
                    PRIMAR = mRow("RIESGO_TRABAJO")
                Else
                    PRIMAR = 0
                End If
                ' Example: base 100, Dias 15, one incapacity day and cfp 20 give 100 × 14 × 0.20 =
                ' 280.
                mCuotaFija = mUMA * (.Dias + mAjuste - mDiasIncapacidad) * (mCFP / 100)
                ' Only the part of the integrated salary above three times the base is charged.
                ' Example: a salary of 400 and a base of 100 leave 100 per day, times 14 days,
                ' times cpp/100.
                If mTRABAJADOR.SueldoIntegrado > (mTresVecesUMA) Then
                    mExcedente = (mTRABAJADOR.SueldoIntegrado - mTresVecesUMA) * (.Dias + mAjuste - mDiasIncapacidad) * (mCPP / 100)
                Else
                    mExcedente = 0
                End If
                ' These two parts use the full integrated salary with no cap.
                mPrestacionesEnDinero = mTRABAJADOR.SueldoIntegrado * (.Dias + mAjuste - mDiasIncapacidad) * (mPDP / 100)
                mGastosMedicosPension = mTRABAJADOR.SueldoIntegrado * (.Dias + mAjuste - mDiasIncapacidad) * (mCRRP / 100)
                ' The risk part deducts absences as well as incapacity, unlike the four parts
                ' above.
                mRiesgoDeTrabajo = mTRABAJADOR.SueldoIntegrado * (.Dias + mAjuste - (mDiasIncapacidad + mDiasAusentismo)) * (PRIMAR / 100)

                ' At or above 25 times the base, the salary is replaced by base × ivst, which caps
                ' the amount. Below that, the full integrated salary is used.
                If mTRABAJADOR.SueldoIntegrado >= mVeinticincoVecesUMA Then
                    mIMSS_UMA4 = mUMA * mIVST * (.Dias - (mDiasIncapacidad + mDiasAusentismo)) * (mIVP / 100)
                    mInvalidezVida = mIMSS_UMA4
                Else
                    mInvalidezVida = mTRABAJADOR.SueldoIntegrado * (.Dias + mAjuste - (mDiasIncapacidad + mDiasAusentismo)) * (mIVP / 100)
                End If

                ' The guard part applies no cap and deducts both incapacity and absences.
                mGuarPrestSocial = mTRABAJADOR.SueldoIntegrado * (.Dias + mAjuste - (mDiasIncapacidad + mDiasAusentismo)) * (mGUARD / 100)

                ' Uses the same 25-times threshold and capped base as the invalidity part, but
                ' with the cvp rate.
                If mTRABAJADOR.SueldoIntegrado >= mVeinticincoVecesUMA Then
                    mCesanVejez = mUMA * mIVST * (.Dias + mAjuste - (mDiasIncapacidad + mDiasAusentismo)) * (CVP14_4 / 100)
                    PVALOR = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total
                Else
                    mCesanVejez = mTRABAJADOR.SueldoIntegrado * (.Dias + mAjuste - (mDiasIncapacidad + mDiasAusentismo)) * (CVP14_4 / 100)
                    PVALOR = mTRABAJADOR.SueldoIntegrado
                    Dim glNOMINAS As Double = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total
                End If

                'Provisión IMSS
                mCONCEPTOS.Item("PROIV").Total = mInvalidezVida
                ' Besides being part of the PIMSP sum, the invalidity and cv parts are stored as
                ' concepts of their own.
                mCONCEPTOS.Item("PROCV").Total = mCesanVejez
                mCONCEPTOS.Item("PIMSP").Total = mCuotaFija + mExcedente + mPrestacionesEnDinero +
                                mGastosMedicosPension + mRiesgoDeTrabajo + mInvalidezVida + mGuarPrestSocial + mCesanVejez
            End With
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets PINFP to 5% of the integrated salary times the period days, plus the adjustment day,
    ''' minus every DAUS day. Example: salary 500, Dias 15, adjustment 1 and DAUS 2 give 500 × 14 ×
    ''' 0.05 = 350.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mDirectoMeToca As CLS_PERIODO = mPERIODO
                    Dim mDiasPeriodo As Integer = Date.DaysInMonth(Year(mDirectoMeToca.FechaInicial), Month(mDirectoMeToca.FechaInicial))
                    Dim mAjuste As Integer = 0
                    Dim mDiasAusentismo As Integer
                    ' Adds one day only when all of these hold: the month of the start date has 31
                    ' days, the period category starts with Q, the period is flagged as month end,
                    ' the worker type starts with C, and PagoConfianza is on. And does not
                    ' short-circuit, so every condition is evaluated, and a worker type of Nothing
                    ' raises an error.
                    If mDiasPeriodo = 31 And
                        Mid(mDirectoMeToca.Categoria, 1, 1) = "Q" And
                        mDirectoMeToca.IsMesFin = True And
                        Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And
                        gPARAMS02.PagoConfianza Then
                        mAjuste = 1
                    End If
                    mDiasAusentismo = mCONCEPTOS.Item("DAUS").Total
                    mCONCEPTOS.Item("PINFP").Total = (mTRABAJADOR.SueldoIntegrado * (mDirectoMeToca.Dias + mAjuste - mDiasAusentismo) * 0.05)
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Seniority here is DateDiff in years plus one. DateDiff counts calendar-year boundaries
    ''' crossed, not completed years, so a worker hired in December is in year 2 by the following
    ''' January. The factor row is looked up by worker type and that seniority. When no row matches,
    ''' mVAG stays 0 and PROAG is set to 0.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim mAntiguedad As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim mRows As DataRow()
                Dim mRow As DataRow
                Dim mVAG As Double
                mRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mAntiguedad & "'")
                If mRows.Length > 0 Then
                    mRow = mRows(0)
                    ' Example: 15 bonus days, DNOM 15, DPEND 0 and a daily salary of 365 give
                    ' 15/365 × 15 × 365 = 225.
                    mVAG = (CInt(mRow("dias_aguinaldo")) / 365) * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If
                .Item("PROAG").Total = mVAG
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same as PROAG, but seniority counts completed years, and the extra 31-day adjustment day
    ''' is added to the paid days before the ratio is applied.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim mDirectoMeToca As CLS_PERIODO = mPERIODO
                        Dim mDiasPeriodo As Integer = Date.DaysInMonth(Year(mDirectoMeToca.FechaInicial), Month(mDirectoMeToca.FechaInicial))
                        Dim mAjuste As Integer = 0
                        If mDiasPeriodo = 31 And
                            Mid(mDirectoMeToca.Categoria, 1, 1) = "Q" And
                            mDirectoMeToca.IsMesFin = True And
                            Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And
                            gPARAMS02.PagoConfianza Then
                            mAjuste = 1
                        End If

                        ' The seniority used for the lookup is the year currently in progress, one
                        ' more than the count of completed years.
                        Dim mAntiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        Dim mRows As DataRow()
                        Dim mRow As DataRow
                        Dim mVAG As Double
                        mRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mAntiguedad & "'")
                        If mRows.Length > 0 Then
                            mRow = mRows(0)
                            ' Example: 15 bonus days, DNOM 15 plus the adjustment day and a daily
                            ' salary of 365 give 15/365 × 16 × 365 = 240. When no row matches,
                            ' AGUI becomes 0.
                            mVAG = (CInt(mRow("dias_aguinaldo")) / 365) * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + mAjuste) * mTRABAJADOR.SueldoDiario
                        End If
                        mCONCEPTOS.Item("AGUI").Total = mVAG
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same structure as AGUI, including the adjustment day and completed-year seniority, but it
    ''' uses the dias_vacaciones factor and writes PVAC.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim mDirectoMeToca As CLS_PERIODO = mPERIODO
                        Dim mDiasPeriodo As Integer = Date.DaysInMonth(Year(mDirectoMeToca.FechaInicial), Month(mDirectoMeToca.FechaInicial))
                        Dim mAjuste As Integer = 0
                        If mDiasPeriodo = 31 And
                            Mid(mDirectoMeToca.Categoria, 1, 1) = "Q" And
                            mDirectoMeToca.IsMesFin = True And
                            Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And
                            gPARAMS02.PagoConfianza Then
                            mAjuste = 1
                        End If
                        Dim mAntiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        Dim mRows As DataRow()
                        Dim mRow As DataRow
                        Dim mVAC As Double
                        mRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mAntiguedad & "'")
                        If mRows.Length > 0 Then
                            mRow = mRows(0)
                            ' Example: 12 vacation days, 16 paid days and a daily salary of 365
                            ' give 12/365 × 16 × 365 = 192.
                            mVAC = (CInt(mRow("dias_vacaciones")) / 365) * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + mAjuste) * mTRABAJADOR.SueldoDiario
                        End If

                        mCONCEPTOS.Item("PVAC").Total = mVAC
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Provisions the vacation premium as the vacation accrual times the premium percentage. Unlike
    ''' PVAC, it adds no adjustment day. PROPV is 0 when no factor row matches.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                        ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim mAntiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim mRows As DataRow()
                Dim mPV As Double
                mRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mAntiguedad & "'")
                If mRows.Length > 0 Then
                    Dim pVacaciones As Integer = mRows(0)("dias_vacaciones")
                    Dim pPorcPrima As Double = mRows(0)("porcentaje_prima")
                    ' Example: 12 vacation days, DNOM 15, a daily salary of 365 and a 25% premium
                    ' give (12/365 × 15 × 365) × 0.25 = 45.
                    mPV = ((pVacaciones / 365) * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario) * (pPorcPrima / 100)
                End If
                .Item("PROPV").Total = mPV
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets SAR to 2% of the integrated salary times the period days, plus the adjustment day,
    ''' minus every DAUS day. Example: salary 500 and 14 net days give 140.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim mDirectoMeToca As CLS_PERIODO = mPERIODO
                        Dim mDiasPeriodo As Integer = Date.DaysInMonth(Year(mDirectoMeToca.FechaInicial), Month(mDirectoMeToca.FechaInicial))
                        Dim mAjuste As Integer = 0
                        Dim mDiasAusentismo As Integer
                        Dim mSAR As Double
                        If mDiasPeriodo = 31 And
                            Mid(mDirectoMeToca.Categoria, 1, 1) = "Q" And
                            mDirectoMeToca.IsMesFin = True And
                            Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And
                            gPARAMS02.PagoConfianza Then
                            mAjuste = 1
                        End If
                        mDiasAusentismo = mCONCEPTOS.Item("DAUS").Total
                        mSAR = mTRABAJADOR.SueldoIntegrado * (.Dias + mAjuste - mDiasAusentismo) * 0.02
                        mCONCEPTOS.Item("SAR").Total = mSAR
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets AYDE to a fixed 210 only for an active worker of type SAB in company 003, branch 043.
    ''' For every other worker AYDE is not written, so it keeps whatever total it already had.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If .Activo = True Then
                        If .TipoTrabajador.Trim = "SAB" Then
                            If .ClaveCompania.Trim = "003" And .ClaveSucursal.Trim = "043" Then
                                mCONCEPTOS.Item("AYDE").Total = 210
                            End If
                        End If
                    End If
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums perceptions into PERC and adjustment perceptions into NOGR. This must run after every
    ''' perception concept has been calculated.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            ' Both totals are reset first because the loop adds with +=. Without the reset,
            ' running the function again would double the totals.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0

            For Each mCON As CLS_CONCEPTO In mCONCEPTOS

                If mCON.TipoConcepto.Trim = "P" And mCON.Totaliza = True Then
                    mCONCEPTOS("PERC").Total += mCON.Total
                End If

                ' Totaliza is not checked here, so an AJUSTE perception that also totals is
                ' counted in both PERC and NOGR.
                If mCON.TipoConcepto.Trim = "P" And mCON.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += mCON.Total
                End If

            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums every deduction concept marked Totaliza into DEDU, after resetting it to 0 so that
    ''' repeated runs do not accumulate.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            mCONCEPTOS("DEDU").Total = 0

            For Each mCON As CLS_CONCEPTO In mCONCEPTOS

                If mCON.TipoConcepto.Trim = "D" And mCON.Totaliza = True Then
                    mCONCEPTOS("DEDU").Total += mCON.Total
                End If

            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Places net pay, PERC minus DEDU, into exactly one payment concept, chosen by the worker's
    ''' payment type regardless of letter case. With any other payment type, all three stay 0.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                Dim mNP = .Item("PERC").Total - .Item("DEDU").Total
                '------------------------------------------------------------------------------------ golpe crystal
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = mNP
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = mNP
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = mNP
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like the net-pay split above, but also records an overdraft whenever DEDU is nonzero.
    ''' Inside the innermost With, .SecuenciaActual and .Clave belong to the period. SGIRO holds the
    ''' shortfall as a positive amount: PERC 1000 and DEDU 1200 give SGIRO 200, while TARJ, CHEQ or
    ''' TOTA still receives -200. When DEDU is 0, SGIRO is not written.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim mNP = mCONCEPTOS.Item("PERC").Total - mCONCEPTOS.Item("DEDU").Total
                        If mCONCEPTOS.Item("DEDU").Total <> 0 Then
                            CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, .SecuenciaActual, mNP, .Clave.Trim)
                            If mNP < 0 Then
                                Dim mSobregiro As Double = (mNP * -1)
                                mCONCEPTOS.Item("SGIRO").Total = mSobregiro
                            Else
                                mCONCEPTOS.Item("SGIRO").Total = 0
                            End If
                        End If

                        '------------------------------------------------------------------------------------ golpe crystal
                        mCONCEPTOS.Item("CHEQ").Total = 0
                        mCONCEPTOS.Item("TOTA").Total = 0
                        mCONCEPTOS.Item("TARJ").Total = 0
                        If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                            mCONCEPTOS.Item("TARJ").Total = mNP
                        ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                            mCONCEPTOS.Item("CHEQ").Total = mNP
                        ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                            mCONCEPTOS.Item("TOTA").Total = mNP
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

End Class
