' Computes one worker's day counts and cost provisions for a payroll period, plus the perception,
' deduction and net-pay totals, by writing the Total of concepts in the CLS_COLLECTION_CONCEPTOS
' passed in; no method returns a value. Data flows through that collection: DIAS and DPXP feed
' DVIG, DAUS and DINCAP may then reduce DVIG, and the provisions read DVIG, DIAS, DPEND, DAUS and
' DINCAP back from it. Rates and entitlements come from shared settings and tables such as
' gPARAMS02, gdtAUSENTISMOSc, dbPORCIMSS, gdtREgPATRONALES and dbTIPOSINTEGRACION. PERC and DEDU
' sum whatever totals exist when they run, and the net-pay method subtracts them. Each method
' catches its own exceptions and only shows a message box, so a failure leaves the remaining
' totals as they stood.
Option Strict Off
Option Explicit On
Imports MinetraCore.v5._2._5._2

Imports System.Data.SqlClient

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_CONSTANTES

Imports System.Math
Imports Microsoft.VisualBasic

Partial Public Class CLS_FLAMENCO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets the DIAS total, the vacation-day count that c_DVIG_DIAS_TRABAJADOR_ and the provision
    ''' formulas read later.
    ''' </summary>
    Public Function c_DIAS_DIAS_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim fhVacacionesInicial As Date
            Dim fhVacacionesFinal As Date
            Dim diasVacaciones As Integer
            '*************************************************************************
            With mTRABAJADOR
                With mCONCEPTOS
                    ' When DIAS is captured, Total takes Cap1 only if Cap1 is nonzero; a captured
                    ' zero keeps the existing Total as it is.
                    If (.Item("DIAS").Capturado) Then
                        If (.Item("DIAS").Cap1) Then       ' 13/04/2012 SE AGREGA  PRIMERA CAPTURA
                            .Item("DIAS").Total = .Item("DIAS").Cap1
                        End If
                    Else
                        ' Without a capture, the worker's own vacation-day count is used; a zero
                        ' or negative count leaves Total unchanged.
                        diasVacaciones = mTRABAJADOR.DiasVacaciones
                        If (diasVacaciones > 0) Then
                            .Item("DIAS").Total = diasVacaciones
                        End If
                    End If
                End With
            End With
            '*************************************************************************
        Catch ex As Exception

            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Counts paternity-leave days as the number of PP absence rows for this worker inside the
    ''' period window, storing the count in both Cap1 and Total.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                          ByVal mPERIODO As CLS_PERIODO,
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        '*************************************************************************
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    Dim intValor As Integer
                    Dim strSQL As String
                    Dim mFECHAINICIO As Date
                    Dim mFECHAFINAL As Date
                    Dim cRow() As DataRow

                    ' A capture wins outright: Total copies Cap1, even when Cap1 is zero.
                    If .Item("DPXP").Capturado Then
                        .Item("DPXP").Total = .Item("DPXP").Cap1
                    Else

                        ' TipoCorteAusentismo "A" selects the period's cut-off dates as the
                        ' window; any other value uses the period's own start and end dates.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFECHAINICIO = CType(mPERIODO, CLS_PERIODO).FechaCorteInicial
                            mFECHAFINAL = CType(mPERIODO, CLS_PERIODO).FechaCorteFinal
                        Else
                            mFECHAINICIO = CType(mPERIODO, CLS_PERIODO).FechaInicial
                            mFECHAFINAL = CType(mPERIODO, CLS_PERIODO).FechaFinal
                        End If

                        ' VALIDA SI EL TRABAJADOR ES NUEVO
                        If (CType(mTRABAJADOR, CLS_TRABAJADORc).FechaUltimoMov >= mFECHAINICIO) And
                           (CType(mTRABAJADOR, CLS_TRABAJADORc).FechaUltimoMov <= mFECHAFINAL) Then
                            ' A worker whose last movement falls inside the window only counts
                            ' absences from that date on. For example, a window from the 1st to
                            ' the 15th with a movement on the 10th searches the 10th to the 15th.
                            mFECHAINICIO = CType(mTRABAJADOR, CLS_TRABAJADORc).FechaUltimoMov
                        End If
                        ' The DataTable.Select filter compares fha194 against dates written as
                        ' dd/MM/yyyy text. Both ends of the range are inclusive, and Clave is
                        ' trimmed so padded keys still match.
                        strSQL = "(cve146='" & CType(mTRABAJADOR, CLS_TRABAJADORc).Clave.Trim & "') and " &
                                 "(fha194>='" & Format(mFECHAINICIO, "dd/MM/yyyy") & "' and " &
                                 "fha194<='" & Format(mFECHAFINAL, "dd/MM/yyyy") & "') and " &
                                 "(tipo ='PP')"
                        cRow = gdtAUSENTISMOSc.Select(strSQL)

                        ' Each matching row counts as one day, so three PP rows give 3. No rows
                        ' give 0, which also overwrites any earlier Cap1.
                        intValor = cRow.Length
                        .Item("DPXP").Cap1 = intValor 'PERMISO PATERNIDAD
                        .Item("DPXP").Total = intValor 'PERMISO PATERNIDAD

                    End If

                End With
            End With

        Catch ex As Exception

            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Computes DVIG, the days worked in the period, by a fixed order of precedence. It reads the
    ''' DIAS and DPXP totals, so those must already hold this period's values.
    ''' c_DAUS_DIAS_AUSENTISMO_ and c_DINCAP_DIAS_INCAPACIDAD_ may later subtract from the result.
    ''' </summary>
    Public Function c_DVIG_DIAS_TRABAJADOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vTRABAJADOR As CLS_TRABAJADORc

        Try

            vTRABAJADOR = mTRABAJADOR
            With CType(mPERIODO, CLS_PERIODO)

                With CType(mCONCEPTOS, CLS_COLLECTION_CONCEPTOS)
                    ' First rule: a nonzero Cap1, or any capture even of zero, is taken as is.
                    If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                        .Item("DVIG").Total = .Item("DVIG").Cap1
                    ElseIf (.Item("50").Capturado) Then
                        .Item("DVIG").Total = 15
                    ElseIf gPARAMS02.PagoConfianza Then
                        If (vTRABAJADOR.TipoTrabajador.Trim = "CA" Or vTRABAJADOR.TipoTrabajador.Trim = "CAA") And _
                           mPERIODO.IsMesFin = True Then
                            'MARZO 10 / 2022
                            If (CType(mPERIODO, CLS_PERIODO).Dias >= 15 And vTRABAJADOR.DiasTrabajados > 15) Then
                                .Item("DVIG").Total = vTRABAJADOR.DiasTrabajados - (.Item("DIAS").Total +
                                                                                .Item("DPXP").Total)
                            Else
                                .Item("DVIG").Total = vTRABAJADOR.DiasTrabajados - (.Item("DIAS").Total +
                                                                                    .Item("DPXP").Total)
                            End If

                        Else
                            .Item("DVIG").Total = vTRABAJADOR.DiasTrabajados - (.Item("DIAS").Total +
                                                                                .Item("DPXP").Total)
                        End If

                        'DICIEMBRE 18 / 2023
                        If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                            .Item("DVIG").Total = vTRABAJADOR.DiasTrabajados - vTRABAJADOR.DiasAusentismo
                        End If

                    Else
                        'DICIEMBRE 18 / 2023
                        .Item("DVIG").Total = vTRABAJADOR.DiasTrabajados - (.Item("DIAS").Total + .Item("DPXP").Total)


                        ' Without PagoConfianza the same two formulas apply: worked days less DIAS
                        ' and DPXP, replaced by worked days less absences for a hire inside the
                        ' period.
                        If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                            .Item("DVIG").Total = vTRABAJADOR.DiasTrabajados - vTRABAJADOR.DiasAusentismo
                        End If

                    End If

                    ' Negative results, such as 2 worked days against 3 vacation days, become 0
                    ' before other methods read DVIG.
                    If .Item("DVIG").Total < 0 Then
                        .Item("DVIG").Total = 0
                    End If
                End With
            End With

        Catch ex As Exception

            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & vTRABAJADOR.Clave.Trim & "): " & ex.Message)

        End Try


    End Function

    ''' <summary>
    ''' Sets DAUS, the absence days that the IMSS, INFONAVIT and SAR provisions subtract from the
    ''' period days.
    ''' </summary>
    Public Function c_DAUS_DIAS_AUSENTISMO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With CType(mTRABAJADOR, CLS_TRABAJADORc)
                With CType(mCONCEPTOS, CLS_COLLECTION_CONCEPTOS)
                    'MARZO 10 / 2022
                    If .Item("DAUS").Cap1 <> 0 Or .Item("DAUS").Capturado Then
                        ' With a capture, the captured days are added to the worker's recorded
                        ' absences and also taken off DVIG. For example, Cap1 2 with 1 recorded
                        ' absence gives DAUS 3 and turns a DVIG of 12 into 10. DVIG is not clamped
                        ' here, so it can fall below zero.
                        .Item("DAUS").Total = .Item("DAUS").Cap1 + mTRABAJADOR.DiasAusentismo
                        .Item("DVIG").Total -= .Item("DAUS").Cap1
                    Else
                        ' Without a capture, only the recorded absences count and DVIG is left
                        ' alone.
                        .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                    End If

                End With
            End With

        Catch ex As Exception


            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Copies the worker's rest-day count into DDESC, with no capture override.
    ''' </summary>
    Public Function c_DDESC_DIAS_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try

            mCONCEPTOS.Item("DDESC").Total = mTRABAJADOR.DiasDescanso


        Catch ex As Exception

            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Sets DINCAP, the disability days, and may reduce DVIG, so it must run after
    ''' c_DVIG_DIAS_TRABAJADOR_.
    ''' </summary>
    Public Function c_DINCAP_DIAS_INCAPACIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With CType(mCONCEPTOS, CLS_COLLECTION_CONCEPTOS)
                ' A nonzero or captured Cap1 becomes the total and is taken off DVIG without
                ' clamping.
                If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                    .Item("DVIG").Total -= .Item("DINCAP").Cap1
                Else
                    ' Without a capture, DVIG only loses the disability days when the hire date
                    ' falls inside the period. It is then clamped at 0, e.g. 9 − 12 becomes 0.
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                    'DICIEMBRE 18 / 2023
                    If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                        .Item("DVIG").Total -= mTRABAJADOR.DiasIncapacidad
                        If .Item("DVIG").Total <= 0 Then
                            .Item("DVIG").Total = 0
                        End If
                    End If
                End If
            End With

        Catch ex As Exception

            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Computes the IMSS employer provision as the sum of eight contributions. Each is a daily
    ''' amount times a day count times a rate from the newest row of dbPORCIMSS. The IV and CV parts
    ''' are also stored separately in PROIV and PROCV. The method reads DAUS, DINCAP, DVIG, DIAS and
    ''' DPEND, so those must be computed first.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mPERIODO2 As CLS_PERIODO
            Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS


            Dim rDatos As DataSet
            Dim cRow() As DataRow

            Dim mSMD_DIARIO As Double
            Dim SBC_GYP As Double

            Dim mImssCFP As Double
            Dim mImssCPP As Double
            Dim mImssPDP As Double
            Dim mImssCRPP As Double
            Dim mRiesgo As Double
            Dim mINFP As Double
            Dim mEYM As Double
            Dim mIVSTR As Double
            Dim mCGSTR As Double
            Dim mCVSTR As Double
            Dim mCesAcumulado As Double
            Dim mCVP As Double
            Dim mAPINF As Double

            Dim EYMPR As Double
            Dim IVSPR As Double

            Dim IMSS_CFPTR As Double
            Dim IMSS_CPPCTR As Double
            Dim IMSS_PDPTR As Double
            Dim IMSS_CRPPTR As Double
            Dim IMSS_IVPTR As Double
            Dim IMSS_RTR As Double
            Dim IMSS_GTR As Double
            Dim IMSS_CVSTR As Double

            Dim intDiasAusentismo As Integer
            Dim intDiasIncapacidad As Integer


            ' The base is the UMA daily value when PIMSP has AplicaUma "SI", otherwise the minimum
            ' wage. A base of 100 gives SBC_GYP 2500 and EYMPR 300.
            mSMD_DIARIO = IIf(mCONCEPTOS.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            SBC_GYP = mSMD_DIARIO * 25
            EYMPR = mSMD_DIARIO * 3
            ' Sorting by FECHA descending and taking row 0 picks the latest rate set dated no
            ' later than now, compared against text built from Now(). If no row matches, every
            ' rate stays 0 and only the work-risk term can be nonzero.
            cRow = dbPORCIMSS.Select("FECHA<='" & Now() & "'", "FECHA DESC")

            If cRow.Length > 0 Then

                mImssCFP = cRow(0).Item("cfp")
                mImssCPP = cRow(0).Item("cpp")
                mImssPDP = cRow(0).Item("pdp")
                mImssCRPP = cRow(0).Item("crpp")
                mIVSTR = cRow(0).Item("ivp")

                mCGSTR = cRow(0).Item("guard")
                mCVSTR = cRow(0).Item("ivst")
                ' retiro, cvp and APINF may be DBNull and default to 0; the other columns are read
                ' without that check.
                mCesAcumulado = IIf(IsDBNull(cRow(0).Item("retiro")) = False, cRow(0).Item("retiro"), 0)
                mCVP = IIf(IsDBNull(cRow(0).Item("cvp")) = False, cRow(0).Item("cvp"), 0)
                mAPINF = IIf(IsDBNull(cRow(0).Item("APINF")) = False, cRow(0).Item("APINF"), 0)
            End If

            Dim CUODIAIVP As Double

            Dim MINDIAGNO As Integer
            Dim MINUSBGYP As Integer

            Dim mINF As Double


            Dim vDiasAusentismo As Integer
            Dim vDiasIncapacidad As Integer

            ' The day counts come from the concept totals rather than the worker, so captured
            ' absences and disabilities are included.
            vDiasAusentismo = CType(mCONCEPTOS, CLS_COLLECTION_CONCEPTOS).Item("DAUS").Total
            vDiasIncapacidad = CType(mCONCEPTOS, CLS_COLLECTION_CONCEPTOS).Item("DINCAP").Total


            'TOTAL DE IMSS -------------------------------------------------------------------

            cRow = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")

            ' TOTAL DE IMSS ---------------------------------------------------------------------

            If (cRow.Length > 0) Then
                ' The work-risk percentage comes from the worker's employer-register row, and is 0
                ' when no row exists.
                mRiesgo = cRow(0).Item("RIESGO_TRABAJO")
            Else
                mRiesgo = 0
            End If

            ' This is a fixed quota on the base over the days not on disability. For example, base
            ' 100, 15 days, 1 disability day and a cfp of 10 give 100 × 14 × 0.10 = 140.
            IMSS_CFPTR = mSMD_DIARIO * (mPERIODO.Dias - vDiasIncapacidad) * (mImssCFP / 100)

            ' Only the part of the integrated salary above three times the base is charged. A
            ' salary of 400 against 300 gives 100 × 14 days × cpp / 100; salaries at or below 300
            ' pay 0.
            If (mTRABAJADOR.SueldoIntegrado > EYMPR) Then
                IMSS_CPPCTR = (mTRABAJADOR.SueldoIntegrado - EYMPR) * (mPERIODO.Dias - vDiasIncapacidad) * (mImssCPP / 100)
            Else
                IMSS_CPPCTR = 0
            End If

            IMSS_PDPTR = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - vDiasIncapacidad) * (mImssPDP / 100)
            IMSS_CRPPTR = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - vDiasIncapacidad) * (mImssCRPP / 100)
            ' From the work-risk term on, both disability and absence days are removed, e.g. 15 −
            ' (1 + 1) = 13 days.
            IMSS_RTR = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (vDiasIncapacidad + vDiasAusentismo)) * (mRiesgo / 100)

            ' At or above SBC_GYP, the salary is replaced by the base times the ivst value held in
            ' mCVSTR. Below it, the integrated salary itself is used.
            If (mTRABAJADOR.SueldoIntegrado >= SBC_GYP) Then
                IMSS_IVPTR = mSMD_DIARIO * mCVSTR * (mPERIODO.Dias - (vDiasIncapacidad + vDiasAusentismo)) * (mIVSTR / 100)
            Else
                IMSS_IVPTR = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (vDiasIncapacidad + vDiasAusentismo)) * (mIVSTR / 100)
            End If

            IMSS_GTR = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (vDiasIncapacidad + vDiasAusentismo)) * (mCGSTR / 100)

            ' The CV term applies the same cap as the IV term, with the cvp rate instead of ivp.
            If (mTRABAJADOR.SueldoIntegrado >= SBC_GYP) Then
                IMSS_CVSTR = mSMD_DIARIO * mCVSTR * (mPERIODO.Dias - (vDiasIncapacidad + vDiasAusentismo)) * (mCVP / 100)
                MINDIAGNO = CType(mCONCEPTOS, CLS_COLLECTION_CONCEPTOS).Item("DVIG").Total + CType(mCONCEPTOS, CLS_COLLECTION_CONCEPTOS).Item("DIAS").Total _
                                + CType(mCONCEPTOS, CLS_COLLECTION_CONCEPTOS).Item("DPEND").Total
                MINUSBGYP = mAPINF / 100
            Else
                IMSS_CVSTR = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (vDiasIncapacidad + vDiasAusentismo)) * (mCVP / 100)
                MINDIAGNO = mTRABAJADOR.SueldoIntegrado
                MINUSBGYP = CType(mCONCEPTOS, CLS_COLLECTION_CONCEPTOS).Item("DVIG").Total + CType(mCONCEPTOS, CLS_COLLECTION_CONCEPTOS).Item("DIAS").Total _
                                + CType(mCONCEPTOS, CLS_COLLECTION_CONCEPTOS).Item("DPEND").Total
                CUODIAIVP = mAPINF / 100
            End If


            ' PROIV and PROCV receive only the IV and CV parts, while PIMSP gets all eight summed.
            ' An exception before this point leaves all three unchanged.
            mCONCEPTOS.Item("PROIV").Total = IMSS_IVPTR
            mCONCEPTOS.Item("PROCV").Total = IMSS_CVSTR

            mCONCEPTOS.Item("PIMSP").Total = IMSS_CFPTR + IMSS_CPPCTR + IMSS_PDPTR + IMSS_CRPPTR + _
                                             IMSS_RTR + IMSS_IVPTR + IMSS_GTR + IMSS_CVSTR


        Catch ex As Exception

            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' INFONAVIT provision: integrated salary times the days not absent times 0.05, e.g. 400 × (15
    ''' − 1) × 0.05 = 280. Disability days are not removed here.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim intDiasAusentismo As Integer
            With CType(mTRABAJADOR, CLS_TRABAJADORc)
                With CType(mCONCEPTOS, CLS_COLLECTION_CONCEPTOS)
                    intDiasAusentismo = .Item("DAUS").Total
                    .Item("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - intDiasAusentismo) * 0.05
                End With
            End With
        Catch ex As Exception

            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Aguinaldo provision: a day entitlement looked up by worker type and seniority is prorated
    ''' over 365 for the days in DVIG, DIAS and DPEND, then multiplied by the daily salary.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Sin prima Dominical
        Try

            Dim AGUINALDO As Double

            Dim DIASAGUINALDO09 As Integer
            Dim AntFecha As Integer
            Dim cRow() As DataRow


            With CType(mCONCEPTOS, CLS_COLLECTION_CONCEPTOS)

                ' Seniority is DateDiff in years, which counts calendar-year changes, plus one. A
                ' hire in November with a period ending the next January gives 1 + 1 = 2.
                AntFecha = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, CType(mPERIODO, CLS_PERIODO).FechaFinal) + 1
                ' Seniority is matched as text against antiguedad, so a seniority with no row in
                ' dbTIPOSINTEGRACION gets no entitlement.
                cRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" + mTRABAJADOR.TipoTrabajador.Trim + "' AND antiguedad = '" & AntFecha & "'")

                If (cRow.Length > 0) Then
                    DIASAGUINALDO09 = cRow(0).Item("dias_aguinaldo")

                    ' For example, 15 entitlement days, 15 paid days and a daily salary of 300
                    ' give 15 / 365 × 15 × 300 ≈ 184.93.
                    AGUINALDO = (DIASAGUINALDO09 / 365) * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total) * (mTRABAJADOR.SueldoDiario)
                End If
                ' This runs whether or not a row was found, so a missing entitlement writes 0
                ' rather than keeping an older total.
                .Item("PROAG").Total = AGUINALDO

            End With
        Catch ex As Exception


            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Same computation as c_PROAG_PROVISION_AGUINALDO_, but the result goes to AGUI, the figure
    ''' totalled into the annual payroll.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Sin prima Dominical
        Try


            Dim AGUINALDO As Double

            Dim DIASAGUINALDO09 As Integer
            Dim AntFecha As Integer
            Dim cRow() As DataRow


            With CType(mCONCEPTOS, CLS_COLLECTION_CONCEPTOS)

                AntFecha = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, CType(mPERIODO, CLS_PERIODO).FechaFinal) + 1
                cRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" + mTRABAJADOR.TipoTrabajador.Trim + "' AND antiguedad = '" & AntFecha & "'")

                If (cRow.Length > 0) Then
                    DIASAGUINALDO09 = cRow(0).Item("dias_aguinaldo")

                    AGUINALDO = (DIASAGUINALDO09 / 365) * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total) * (mTRABAJADOR.SueldoDiario)

                End If

                .Item("AGUI").Total = AGUINALDO 'AGUINALDO A TOTALIZAR NÓMINA ANUAL
            End With


        Catch ex As Exception

            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)

        End Try

    End Function


    ''' <summary>
    ''' Vacation provision, computed like the aguinaldo provision but from dias_vacaciones, e.g. 12
    ''' / 365 × 15 × 300 ≈ 147.95. With no matching row, PVAC is written as 0.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim VACACIONES As Double

            Dim DIASVACACIONES09 As Integer
            Dim AntFecha As Integer
            Dim cRow() As DataRow


            With CType(mCONCEPTOS, CLS_COLLECTION_CONCEPTOS)

                AntFecha = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, CType(mPERIODO, CLS_PERIODO).FechaFinal) + 1
                cRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" + mTRABAJADOR.TipoTrabajador.Trim + "' AND antiguedad = '" & AntFecha & "'")

                If (cRow.Length > 0) Then

                    DIASVACACIONES09 = cRow(0).Item("dias_vacaciones")

                    VACACIONES = (DIASVACACIONES09 / 365) * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total) * (mTRABAJADOR.SueldoDiario)
                End If
                .Item("PVAC").Total = VACACIONES

            End With


        Catch ex As Exception

            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Vacation premium provision: the vacation provision scaled by porcentaje_prima from the same
    ''' row, e.g. 147.95 × 25 / 100 ≈ 36.99.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim VACACIONES As Double

            Dim DIASVACACIONES09 As Integer
            Dim AntFecha As Integer
            Dim cRow() As DataRow
            Dim pPRIMADOMINICAL As Double


            With CType(mCONCEPTOS, CLS_COLLECTION_CONCEPTOS)

                AntFecha = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, CType(mPERIODO, CLS_PERIODO).FechaFinal) + 1
                cRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" + mTRABAJADOR.TipoTrabajador.Trim + "' AND antiguedad = '" & AntFecha & "'")


                If (cRow.Length > 0) Then

                    DIASVACACIONES09 = cRow(0).Item("dias_vacaciones")

                    pPRIMADOMINICAL = cRow(0).Item("porcentaje_prima")

                    VACACIONES = (DIASVACACIONES09 / 365) * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total) * (mTRABAJADOR.SueldoDiario) *
                                (pPRIMADOMINICAL / 100)
                End If
                .Item("PROPV").Total = VACACIONES

            End With


        Catch ex As Exception

            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' SAR provision: integrated salary times the days not absent times 0.02, e.g. 400 × 14 × 0.02
    ''' = 112. DAUS must be computed first.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mIMPORTE As Double

        Dim mDIASAUSENTISMO As Integer
        Dim mRetenAnterior As Double


        Try

            With mCONCEPTOS

                mDIASAUSENTISMO = .Item("DAUS").Total

                mIMPORTE = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - mDIASAUSENTISMO) * 0.02

                .Item("SAR").Total = mIMPORTE

            End With


        Catch ex As Exception

            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)

        End Try

    End Function
    ''' <summary>
    ''' Rebuilds PERC and NOGR from every concept in the collection, so it must run after all
    ''' perceptions have their totals; c_CHEQ_NOMINA_ELECTRONICA_ then reads PERC.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            ' Both sums restart from zero so that repeated calls in one run do not accumulate.
            mCONCEPTOS.Item("PERC").Total = 0.0R
            mCONCEPTOS.Item("NOGR").Total = 0.0R
            With mCONCEPTOS

                For Each mCONCEPTO In mCONCEPTOS
                    ' PERC counts perceptions marked Totaliza. NOGR counts perceptions of class
                    ' AJUSTE whether or not they totalise, so one concept can add to both.
                    If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Totaliza = True Then
                        .Item("PERC").Total += mCONCEPTO.Total
                    End If
                    If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                        .Item("NOGR").Total += mCONCEPTO.Total
                    End If
                Next
            End With

        Catch ex As Exception

            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Rebuilds DEDU from every deduction marked Totaliza, starting from zero on each call.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            Dim mCONCEPTO As CLS_CONCEPTO

            mCONCEPTOS.Item("DEDU").Total = 0.0R

            With mCONCEPTOS
                For Each mCONCEPTO In mCONCEPTOS
                    If mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza = True Then
                        .Item("DEDU").Total += mCONCEPTO.Total
                    End If
                Next

            End With
        Catch ex As Exception

            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)

        End Try

    End Function


    ''' <summary>
    ''' Writes the net amount to pay, PERC less DEDU, into CHEQ, or into TOTA for some PTU periods.
    ''' PERC and DEDU must already be current.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
       ByVal mPERIODO As CLS_PERIODO,
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim sSQL As String
        Dim oCnxA As SqlConnection
        Dim oCmd As SqlCommand
        Dim tabpl As New DataTable
        Dim adpt As SqlDataAdapter

        Try


            With CType(mCONCEPTOS, CLS_COLLECTION_CONCEPTOS)

                ' A captured CHEQ takes the first nonzero of Cap1, Cap2 and Cap3; with all three
                ' zero it takes Cap1, that is 0.
                If .Item("CHEQ").Capturado = True Then
                    If .Item("CHEQ").Cap1 <> 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap1
                    ElseIf .Item("CHEQ").Cap2 <> 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap2
                    ElseIf .Item("CHEQ").Cap3 <> 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap3
                    ElseIf .Item("CHEQ").Cap1 = 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap1
                    End If
                Else
                    ' Without a capture, only workers paid by TARJETA or CHEQUE, compared in upper
                    ' case, get a net amount. Other payment types leave CHEQ untouched.
                    If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                        If mPERIODO.IsPtu Then

                            ' In a PTU period, the worker's key is looked up in dbENC77 with
                            ' cve343 = 'NO'. The key is passed as a parameter rather than
                            ' concatenated into the text.
                            sSQL = "SELECT RTRIM(T.cve343) FROM dbENC77 T WHERE(T.cve107 = @clave) and (T.cve343 = 'NO')"

                            oCnxA = New SqlConnection(gCONFIG.CONN_STRING_SIST)

                            oCnxA.Open()

                            oCmd = New SqlCommand()
                            oCmd.Connection = oCnxA
                            oCmd.CommandTimeout = 180
                            oCmd.CommandType = CommandType.Text
                            oCmd.CommandText = sSQL
                            oCmd.Parameters.AddWithValue("@clave", mTRABAJADOR.Clave.Trim)

                            adpt = New SqlDataAdapter(oCmd)
                            adpt.Fill(tabpl)

                            ' Exactly one matching row sends the net amount to TOTA and leaves
                            ' CHEQ unchanged; zero or several rows put it in CHEQ. For example,
                            ' PERC 5000 and DEDU 800 give 4200 in one or the other.
                            If tabpl.Rows.Count = 1 Then
                                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                            Else
                                .Item("CHEQ").Total = .Item("PERC").Total - .Item("DEDU").Total
                            End If

                            oCnxA.Close()

                            oCmd.Dispose()
                            tabpl.Dispose()
                            adpt.Dispose()
                            oCnxA.Dispose()

                        Else
                            .Item("CHEQ").Total = .Item("PERC").Total - .Item("DEDU").Total
                        End If
                    End If
                End If
            End With

        Catch ex As Exception

            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)

        Finally
            ' The Finally block releases the adapter, command and connection even when the query
            ' throws, and skips any that were never created.
            If adpt IsNot Nothing Then adpt.Dispose()
            If oCmd IsNot Nothing Then oCmd.Dispose()
            If oCnxA IsNot Nothing Then oCnxA.Dispose()

        End Try

    End Function
End Class
