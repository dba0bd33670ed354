' Computes one worker's payroll day counts and employer provisions for one period, writing each
' result into the Total, and sometimes the Cap1, of named entries in a concept collection that all
' the methods share. Most day methods first check whether the concept was captured by hand, and if
' so copy Cap1 instead of computing. Later methods read totals that earlier ones wrote, so call
' order decides the results. For example, DVAC and the absence concepts feed DNOM and DVIG, DAUS
' and DINCAP feed the IMSS and INFONAVIT provisions, and DNOM plus DPEND feed the 49 and aguinaldo
' calculations. Settings in gPARAMS02 switch between modes, mainly PagoVigencia "SI" or "NO". Each
' method catches its own exceptions and shows a message box, so a failure leaves any earlier
' writes in place and the caller goes on.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_LANRANIA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets DIASX to the number of type 'X' rows in gdtAUSENTISMOSc for this worker inside the
    ''' period window, one row per day. When PagoVigencia is "SI" and DIASX was not captured, DIASX
    ''' is left untouched.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim DIASDESCANSOXVACACIONES As Integer = 0

            If CONCEPTOS("DIASX").Capturado Then
                CONCEPTOS("DIASX").Total = CONCEPTOS("DIASX").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim SQL As String
                    Dim dateINICIAL As Date
                    Dim dateFINAL As Date
                    ' "A" takes the period's cut dates as the window; any other value takes the
                    ' period's own start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dateINICIAL = PERIODO.FechaCorteInicial
                        dateFINAL = PERIODO.FechaCorteFinal
                    Else
                        dateINICIAL = PERIODO.FechaInicial
                        dateFINAL = PERIODO.FechaFinal
                    End If
                    ' A last movement date inside the window moves the window start up to it.
                    ' Example: window 01/03–15/03 and FechaUltimoMov 08/03 gives a count over
                    ' 08/03–15/03. A date outside the window leaves it unchanged.
                    If TRABAJADOR.FechaUltimoMov >= dateINICIAL And TRABAJADOR.FechaUltimoMov <= dateFINAL Then
                        dateINICIAL = TRABAJADOR.FechaUltimoMov
                    End If

                    ' Dates are written into the filter as quoted dd/MM/yyyy text, and the worker
                    ' key is trimmed before being quoted.
                    SQL = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(dateINICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(dateFINAL, "dd/MM/yyyy") & "') and (tipo ='X')"

                    ' No matching rows gives a Total of 0.
                    DIASDESCANSOXVACACIONES = gdtAUSENTISMOSc.Select(SQL).Length

                    CONCEPTOS("DIASX").Total = DIASDESCANSOXVACACIONES
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works the same way as DIASX, but counts 'V' rows in gdtVACACIONES, follows
    ''' TipoCorteVacaciones, and runs whatever PagoVigencia says.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim DIASVACACIONES As Integer = 0

            If CONCEPTOS("DVAC").Capturado Then
                CONCEPTOS("DVAC").Total = CONCEPTOS("DVAC").Cap1
            Else
                Dim SQL As String
                Dim dateINICIAL As Date
                Dim dateFINAL As Date

                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    dateINICIAL = PERIODO.FechaCorteInicial
                    dateFINAL = PERIODO.FechaCorteFinal
                Else
                    dateINICIAL = PERIODO.FechaInicial
                    dateFINAL = PERIODO.FechaFinal
                End If
                If TRABAJADOR.FechaUltimoMov >= dateINICIAL And TRABAJADOR.FechaUltimoMov <= dateFINAL Then
                    dateINICIAL = TRABAJADOR.FechaUltimoMov
                End If

                SQL = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(dateINICIAL, "dd/MM/yyyy") & "' and FECHA<='" & Format(dateFINAL, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"

                DIASVACACIONES = gdtVACACIONES.Select(SQL).Length

                CONCEPTOS("DVAC").Total = DIASVACACIONES
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets DNOM, the days to pay, in priority order: a captured DNOM (also copied into DVIG), then
    ''' DVIG's Total when DVIG is captured, then a value computed for the PagoVigencia mode. DVAC,
    ''' SEPD and the absence concepts must already hold their totals.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS


        Dim DX As Double = 0
        Dim DA As Double = 0
        Dim DIASTRAB As Double = 0


        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS

            'DNOM
            If CONCEPTOS("DNOM").Capturado Then
                CONCEPTOS("DNOM").Total = CONCEPTOS("DNOM").Cap1
                CONCEPTOS("DVIG").Total = CONCEPTOS("DNOM").Cap1
            Else
                If CONCEPTOS("DVIG").Capturado Then
                    ' Copies DVIG.Total rather than DVIG.Cap1, so this assumes c_DVIG has already
                    ' moved the captured value into Total.
                    CONCEPTOS("DNOM").Total = CONCEPTOS("DVIG").Total
                Else
                    ' DX and DA are still 0 in this branch, so the result is worked days minus
                    ' vacation plus SEPD. Example: 15 worked, DVAC 2, SEPD 2.5 gives 15.5.
                    If gPARAMS02.PagoVigencia = "SI" Then
                        CONCEPTOS("DNOM").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS("DVAC").Total
                        DIASTRAB = CONCEPTOS("DNOM").Total
                        CONCEPTOS("DNOM").Total = DIASTRAB - (DX + DA) + CONCEPTOS("SEPD").Total
                    Else

                        ' Worked days plus SEPD, minus vacation and DIASC, then minus the absence
                        ' sum. Example: 15 worked, SEPD 0, DVAC 2, DIASC 0 gives 13. With DIASF 1
                        ' and DINCAP 2, DAUS is 3 and DNOM ends at 10.
                        DIASTRAB = TRABAJADOR.DiasTrabajados + CONCEPTOS("SEPD").Total
                        DX = CONCEPTOS("DVAC").Total + CONCEPTOS("DIASC").Total
                        DA = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total

                        CONCEPTOS("DNOM").Total = DIASTRAB - DX

                        ' Clamps at zero before the absences are taken off; the check at the end
                        ' clamps again after.
                        If CONCEPTOS("DNOM").Total < 0 Then
                            CONCEPTOS("DNOM").Total = 0
                        End If

                        ' Overwrites each absence concept's Cap1 with its Total. c_DINCAP and
                        ' c_DAUS treat a nonzero Cap1 as a capture, so if they run after this they
                        ' keep these values.
                        CONCEPTOS("DIASF").Cap1 = CONCEPTOS("DIASF").Total
                        CONCEPTOS("DINCAP").Cap1 = CONCEPTOS("DINCAP").Total
                        CONCEPTOS("DIASM").Cap1 = CONCEPTOS("DIASM").Total
                        CONCEPTOS("DIAST").Cap1 = CONCEPTOS("DIAST").Total
                        CONCEPTOS("DIASO").Cap1 = CONCEPTOS("DIASO").Total
                        CONCEPTOS("DIASP").Cap1 = CONCEPTOS("DIASP").Total
                        CONCEPTOS("DIASR").Cap1 = CONCEPTOS("DIASR").Total
                        CONCEPTOS("DIASS").Cap1 = CONCEPTOS("DIASS").Total

                        'DAUS
                        CONCEPTOS("DAUS").Cap1 = CONCEPTOS("DINCAP").Cap1 + CONCEPTOS("DIASM").Cap1 + CONCEPTOS("DIAST").Cap1 + CONCEPTOS("DIASF").Cap1 + CONCEPTOS("DIASO").Cap1 + CONCEPTOS("DIASP").Cap1 + CONCEPTOS("DIASR").Cap1 + CONCEPTOS("DIASS").Cap1
                        ' DAUS.Total becomes the sum of the eight absence totals, and that sum is
                        ' what is taken off DNOM.
                        CONCEPTOS("DAUS").Total = CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASF").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
                        CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total

                        'DNOM
                        CONCEPTOS("DNOM").Total = CONCEPTOS("DNOM").Total - CONCEPTOS("DAUS").Total

                    End If

                End If
            End If

            ' Applies in every branch, so a negative captured value also ends as 0.
            If CONCEPTOS("DNOM").Total < 0 Then
                CONCEPTOS("DNOM").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the Total of every type "P" concept listed in ConceptosPrevisionSocial onto 49, then
    ''' sets EX49. The cap is days paid (DNOM + DPEND, converted to Integer) times the UMA or
    ''' minimum wage, with the fraction dropped. The loop uses += on 49's existing Total, so a
    ''' second call adds the same amounts again.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DIASTRAB As Integer = CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total

            ' AplicaUma "SI" takes the daily UMA; any other value takes SalarioMinimoDf.
            Dim UMAGLOBAL As Double = IIf(CONCEPTOS("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim PROVISION As Double
            Dim U As String
            Dim CON As CLS_CONCEPTO
            Dim UMAMULT As Decimal

            ' Example: daily UMA 100.5 and 15 days give 1507.5, and Fix makes the cap 1507.
            UMAMULT = (UMAGLOBAL * DIASTRAB)

            PROVISION = CDbl(Fix(UMAMULT))

            For Each CON In mCONCEPTOS
                ' Putting commas around the key stops, for example, "1" matching inside "10". Only
                ' keys followed by a comma in the configured list can match, since the list gets
                ' only a leading comma.
                U = "," & CON.Clave.Trim & ","

                ' InStr returns the match position; any nonzero position counts as a match. Spaces
                ' are removed from the list first.
                If InStr("," & gPARAMS02.ConceptosPrevisionSocial.Replace(" ", ""), U) And CON.TipoConcepto.Trim = "P" Then
                    CONCEPTOS("49").Total += CON.Total
                End If
            Next

            ' EX49 is the 49 total capped at the UMA times days limit.
            CONCEPTOS("EX49").Total = Math.Min(CDbl(CONCEPTOS("49").Total), PROVISION)

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVAC from the worker's DiasVacaciones. A captured DVAC is copied only when its Cap1 is
    ''' nonzero. A captured zero, or a computed value of 0 or less, leaves DVAC's Total as it was.
    ''' c_DVAC also writes DVAC, so whichever method runs last decides its value.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim DIASVACACIONES As Integer
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("DVAC").Capturado Then
                If CONCEPTOS("DVAC").Cap1 <> 0 Then
                    CONCEPTOS("DVAC").Total = CONCEPTOS("DVAC").Cap1
                End If
            Else
                DIASVACACIONES = TRABAJADOR.DiasVacaciones
                If DIASVACACIONES > 0 Then
                    CONCEPTOS("DVAC").Total = DIASVACACIONES
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVIG to worked days minus DVAC, DIASC and DPXP, clamped at 0. Example: 15 worked and DX
    ''' 3 give 12.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc, PERIODO As CLS_PERIODO, CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DX As Double = 0
        Dim DIASD As Double = 0
        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("DVIG").Capturado Then
                CONCEPTOS("DVIG").Total = CONCEPTOS("DVIG").Cap1
            Else
                DX = CONCEPTOS("DVAC").Total + CONCEPTOS("DIASC").Total + CONCEPTOS("DPXP").Total
                DIASD = CONCEPTOS("DIASF").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total

                CONCEPTOS("DVIG").Total = TRABAJADOR.DiasTrabajados - DX
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' In "NO" mode for a period whose category starts with "Q", absences DIASF
                    ' through DIASS that exceed worked days reset DVIG to the full worked days.
                    ' Example: DIASD 16 against 15 worked gives 15.
                    If Mid(PERIODO.Categoria, 1, 1) = "Q" And DIASD > TRABAJADOR.DiasTrabajados Then CONCEPTOS("DVIG").Total = TRABAJADOR.DiasTrabajados
                End If


                If CONCEPTOS("DVIG").Total < 0 Then
                    CONCEPTOS("DVIG").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes SEPD as one sixth of the paid days: Cap1 from DNOM and Total from DVIG. Example: DVIG
    ''' 12 gives SEPD 2. c_DNOM reads SEPD.Total while this method reads DNOM, so whichever runs
    ''' first sees the other's earlier value. This method also rewrites DAUS.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc, PERIODO As CLS_PERIODO, CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim SEP As Double = CONCEPTOS("DNOM").Total / 6
            Else
                Dim SEP As Double = CONCEPTOS("DVIG").Total / 6
            End If

            'SEPTIMO
            CONCEPTOS("SEPD").Cap1 = CONCEPTOS("DNOM").Total / 6
            CONCEPTOS("SEPD").Total = CONCEPTOS("DVIG").Total / 6

            ' Seven-day periods get no SEPD at all.
            If PERIODO.Dias = 7 Then
                CONCEPTOS("SEPD").Cap1 = 0
                CONCEPTOS("SEPD").Total = 0
            End If

            'DIAS DE SEPTIMO 

            If gPARAMS02.PagoVigencia = "NO" Then
                CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
            Else
                ' In "SI" mode DAUS is always set to 7, replacing any earlier value.
                CONCEPTOS("DAUS").Total = 7
            End If
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DAUS from Cap1 when Cap1 is nonzero or the concept was captured, otherwise from the
    ''' worker's DiasAusentismo. If c_DNOM ran first, its Cap1 sum is kept here.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("DAUS").Cap1 <> 0 Or CONCEPTOS("DAUS").Capturado Then
                CONCEPTOS("DAUS").Total = CONCEPTOS("DAUS").Cap1
            Else
                CONCEPTOS("DAUS").Total = TRABAJADOR.DiasAusentismo

            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the worker's 'PE' absence rows within the period's own dates, never the cut dates.
    ''' DPE is 0 when GetAusentismos returns Nothing.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim DIASPERMISOESPECIAL As Integer

            Dim DT As DataTable = TRABAJADOR.GetAusentismos
            If DT IsNot Nothing Then
                'FILTRA LA TABLA
                Dim FILTRO As String = "(fecha_ausentismo>=#" & Format(PERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(PERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                DIASPERMISOESPECIAL = DT.Select(FILTRO).Length
            End If
            CONCEPTOS("DPE").Total = DIASPERMISOESPECIAL

        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies DiasDescanso directly, with no capture check.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            mCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same rule as DAUS: a nonzero or captured Cap1 wins, otherwise the worker's
    ''' DiasIncapacidad.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("DINCAP").Cap1 <> 0 Or CONCEPTOS("DINCAP").Capturado Then
                CONCEPTOS("DINCAP").Total = CONCEPTOS("DINCAP").Cap1
            Else
                CONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad

            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the employer IMSS provision from the newest rate row dated up to now. Rates are
    ''' percentages divided by 100. Incapacity days are removed from the days for the fixed, excess,
    ''' cash and in-kind parts. Other absences are also removed for work risk, IV, daycare and CV.
    ''' The results are stored in PROIV, PROCV and PIMSP.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim UMAGLOBAL As Double = IIf(CONCEPTOS("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim UMAExedente As Double = UMAGLOBAL * 25
            Dim UMACAsta As Double = UMAGLOBAL * 3

            Dim DD As Integer = Date.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))

            Dim DR As DataRow()
            Dim DROW As DataRow

            Dim CUOTAFIJAPATRON As Double
            Dim CUOTAEXCEDENTE As Double
            Dim PATRONALDINERO As Double
            Dim PATRONALESPECIE As Double
            Dim RTRABAJO As Double
            Dim IVEXCEDENTE As Double
            Dim X1 As Double
            Dim IVGUARDER As Double
            Dim IDIASP As Integer = 0
            Dim RETIRO As Double
            Dim CVP As Double
            Dim APINF As Double


            Dim DAUS As Integer
            Dim DIASP As Integer

            'CARGA LAS CUOTAS DEL IMSS PARA EL MES ACTUAL
            DR = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            ' With no rate row, every rate stays 0, so PIMSP ends as 0.
            If DR.Length > 0 Then
                DROW = DR(0)
                CUOTAFIJAPATRON = DROW("cfp")
                CUOTAEXCEDENTE = DROW("cpp")
                PATRONALDINERO = DROW("pdp")
                PATRONALESPECIE = DROW("crpp")
                IVEXCEDENTE = DROW("ivp")
                IVGUARDER = DROW("guard")
                X1 = DROW("ivst") 'INVALIDEZ DE SUELDO
                ' retiro, cvp and APINF fall back to 0 when DBNull; the other columns are
                ' converted directly.
                RETIRO = IIf(Not IsDBNull(DROW("retiro")), DROW("retiro"), 0)
                CVP = IIf(Not IsDBNull(DROW("cvp")), DROW("cvp"), 0)
                APINF = IIf(Not IsDBNull(DROW("APINF")), DROW("APINF"), 0)
            End If

            ' DAUS already includes DINCAP, because both sums shown in this class add DINCAP in,
            ' so incapacity is taken out here to avoid counting it twice in DIASP + DAUS.
            DAUS = CONCEPTOS("DAUS").Total - CONCEPTOS("DINCAP").Total
            DIASP = CONCEPTOS("DINCAP").Total

            ' The work-risk rate comes from the worker's first employer-registration row, or 0
            ' when there is none.
            DR = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If DR.Length > 0 Then
                DROW = DR(0)
                RTRABAJO = DROW("RIESGO_TRABAJO")
            Else
                RTRABAJO = 0
            End If

            ' "- +DIASP" is simply minus DIASP, and IDIASP is always 0. Example: UMA 100, 15 days,
            ' 2 incapacity days and a 20.4 rate give 100 × 13 × 0.204 = 265.2.
            CUOTAFIJAPATRON = UMAGLOBAL * (PERIODO.Dias + IDIASP - +DIASP) * (CUOTAFIJAPATRON / 100)

            ' Only the part of integrated salary above 3 UMA is charged. Example: salary 400 and
            ' UMA 100 give a base of 100 per day.
            If mTRABAJADOR.SueldoIntegrado > UMACAsta Then
                CUOTAEXCEDENTE = (mTRABAJADOR.SueldoIntegrado - UMACAsta) * (PERIODO.Dias + IDIASP - DIASP) * (CUOTAEXCEDENTE / 100)
            Else
                CUOTAEXCEDENTE = 0
            End If

            PATRONALDINERO = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + IDIASP - DIASP) * (PATRONALDINERO / 100)
            PATRONALESPECIE = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + IDIASP - DIASP) * (PATRONALESPECIE / 100)
            RTRABAJO = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + IDIASP - (DIASP + DAUS)) * (RTRABAJO / 100)

            ' At 25 UMA or more, the base becomes UMAGLOBAL times the ivst value instead of the
            ' salary. CVP below uses the same test.
            If mTRABAJADOR.SueldoIntegrado >= UMAExedente Then
                IVEXCEDENTE = UMAGLOBAL * X1 * (PERIODO.Dias - (DIASP + DAUS)) * (IVEXCEDENTE / 100)
            Else
                IVEXCEDENTE = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + IDIASP - (DIASP + DAUS)) * (IVEXCEDENTE / 100)
            End If
            IVGUARDER = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + IDIASP - (DIASP + DAUS)) * (IVGUARDER / 100)

            If mTRABAJADOR.SueldoIntegrado >= UMAExedente Then
                CVP = UMAGLOBAL * X1 * (PERIODO.Dias + IDIASP - (DIASP + DAUS)) * (CVP / 100)
                Dim TOTALPERCE As Double = CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total
                Dim PORCCVP As Double = APINF / 100
            Else
                CVP = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + IDIASP - (DIASP + DAUS)) * (CVP / 100)
                Dim TOTALPERCE As Double = mTRABAJADOR.SueldoIntegrado
                Dim DIASPAGO As Double = CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total
                Dim PORCCVP As Double = APINF / 100
            End If


            CONCEPTOS("PROIV").Total = IVEXCEDENTE
            CONCEPTOS("PROCV").Total = CVP
            ' PIMSP is the sum of eight parts: fixed, excess, cash, in-kind, work risk, IV,
            ' daycare and CV.
            CONCEPTOS("PIMSP").Total = CUOTAFIJAPATRON + CUOTAEXCEDENTE + PATRONALDINERO + PATRONALESPECIE + RTRABAJO + IVEXCEDENTE + IVGUARDER + CVP

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets PINFP to integrated salary × (period days + DA − DAUS) × 0.05, so DAUS must already be
    ''' set. Example: salary 500, 15 days, DA 1 and DAUS 2 give 500 × 14 × 0.05 = 350.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO


            Dim DD As Integer = Date.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
            Dim DA As Integer = 0
            Dim DAUS As Integer
            Dim PINFONAVIT As Double

            ' The single extra day needs all five conditions: the start month has 31 days, the
            ' category starts with "Q", the period ends the month, the worker type starts with
            ' "C", and PagoConfianza is True.
            If DD = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" And PERIODO.IsMesFin And Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                DA = 1
            End If

            DAUS = CONCEPTOS("DAUS").Total
            PINFONAVIT = (TRABAJADOR.SueldoIntegrado * (PERIODO.Dias + DA - DAUS) * 0.05)
            CONCEPTOS("PINFP").Total = PINFONAVIT

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets PROAG from the aguinaldo days in dbTIPOSINTEGRACION for the worker type and seniority:
    ''' days/365 × (DNOM + DPEND) × SueldoDiario. Example: 15 days, 15 paid days and a daily salary
    ''' of 300 give about 184.93.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            ' Completed years of service plus one; a year counts only once its anniversary
            ' is reached.
            Dim ANTIGUEDAD As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' Seniority is matched as quoted text against the antiguedad column.
            Dim DR As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANTIGUEDAD & "'")
            Dim DROW As DataRow
            Dim DIASAGUINALDO As Integer
            Dim PROVISION As Double

            If DR.Length > 0 Then
                'SI ENCONTRO
                DROW = DR(0)
                DIASAGUINALDO = DROW("dias_aguinaldo")
                PROVISION = (DIASAGUINALDO / 365) * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            ' With no matching row, PROVISION stays 0 and PROAG is set to 0.
            CONCEPTOS("PROAG").Total = PROVISION

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

End Class
