' Computes one worker's payroll concepts for a period. These are day counts (days in force,
' seventh day, absences, special permits, rest days, incapacity), employer provisions (IMSS,
' INFONAVIT, aguinaldo, vacations, vacation premium, SAR), a fixed sports allowance and the
' perceptions total. Every method reads and writes the Total or Cap1 of entries in the shared
' concept collection, keyed by concept code, so later results depend on earlier ones. PIMSP, PINFP
' and SAR read DAUS and DINCAP, the provisions read DNOM and DPEND, and PERC sums whatever is
' already there. DAUS is written by both c_SEPD_SeptimoDia and c_DAUS_DiasAusentismos, so
' whichever runs last decides its value. Each method catches its own errors and shows them in a
' message box, keeping any totals it wrote before the failure.
Option Strict Off
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.BASE_DE_DATOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS


Partial Public Class CLS_CRYSTAL_SFO_028
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets DVIG, the days in force. A captured value is taken as is. Otherwise it is the worked
    ''' days minus vacation-type days, with a fallback for fortnightly periods with heavy absence
    ''' and a floor of zero.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc _
        , ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
        )
        Dim mTRAB As CLS_TRABAJADORc
        Dim mPER As CLS_PERIODO
        Dim mCON As CLS_COLLECTION_CONCEPTOS

        Dim mDIAS_VAC As Double = 0
        Dim mOTROS_DIAS As Double = 0

        Try
            mTRAB = mTRABAJADOR
            mPER = mPERIODO
            mCON = mCONCEPTOS

            ' A captured DVIG copies its Cap1 into Total and leaves the function at Exit Function.
            ' Only an uncaptured DVIG reaches the Calc label.
            If mCON.Item("DVIG").Capturado Then mCON.Item("DVIG").Total = mCON.Item("DVIG").Cap1 Else GoTo Calc

            Exit Function
Calc:
            ' Vacation-type days are subtracted from worked days below. The other absence days are
            ' only used in the test that follows. Example: 15 worked days with DVAC 3 and no DIASC
            ' or DPXP give a DVIG of 12.
            mDIAS_VAC = mCON.Item("DVAC").Total + mCON.Item("DIASC").Total + mCON.Item("DPXP").Total
            mOTROS_DIAS = mCON.Item("DIASF").Total + mCON.Item("DIASO").Total + mCON.Item("DIASP").Total + mCON.Item("DIASR").Total + mCON.Item("DIASS").Total
            mCON.Item("DVIG").Total = mTRAB.DiasTrabajados - mDIAS_VAC


            ' With PagoVigencia "NO", a period whose category starts with "Q" and whose other
            ' absence days exceed the worked days gets DVIG reset to the full worked days. This
            ' discards the vacation subtraction.
            If gPARAMS02.PagoVigencia = "NO" Then
                If Mid(mPER.Categoria, 1, 1) = "Q" And mOTROS_DIAS > mTRAB.DiasTrabajados Then
                    mCON.Item("DVIG").Total = mTRAB.DiasTrabajados
                End If
            End If

            ' The floor runs after the override above. Example: 15 worked days and 16
            ' vacation-type days give -1, which is stored as 0.
            If mCON.Item("DVIG").Total < 0 Then mCON.Item("DVIG").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRAB.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the seventh-day concept SEPD from the nominal and in-force days, then overwrites DAUS
    ''' according to PagoVigencia.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc _
        , ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
        )
        Dim mTRAB As CLS_TRABAJADORc
        Dim mPER As CLS_PERIODO
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim mValor As Object

        Try
            mTRAB = mTRABAJADOR
            mPER = mPERIODO
            mCON = mCONCEPTOS

            If gPARAMS02.PagoVigencia = "NO" Then
                mValor = mCON.Item("DNOM").Total / 6
            Else
                mValor = mCON.Item("DVIG").Total / 6
            End If

            ' Both values are stored whatever PagoVigencia says: Cap1 gets one sixth of DNOM and
            ' Total gets one sixth of DVIG. Example: a DVIG of 12 gives a Total of 2.
            mCON.Item("SEPD").Cap1 = mCON.Item("DNOM").Total / 6
            mCON.Item("SEPD").Total = mCON.Item("DVIG").Total / 6


            ' Periods of exactly 7 days carry no separate seventh day, so both values are zeroed.
            If mPER.Dias = 7 Then
                mCON.Item("SEPD").Cap1 = 0
                mCON.Item("SEPD").Total = 0
            End If

            ' With PagoVigencia "NO", DAUS becomes the sum of eight absence concepts, incapacity
            ' included. Any other setting stores a flat 7.
            If gPARAMS02.PagoVigencia = "NO" Then
                mCON.Item("DAUS").Total = mCON.Item("DIASF").Total + mCON.Item("DINCAP").Total + mCON.Item("DIASM").Total + mCON.Item("DIAST").Total + mCON.Item("DIASO").Total + mCON.Item("DIASP").Total + mCON.Item("DIASR").Total + mCON.Item("DIASS").Total
            Else
                mCON.Item("DAUS").Total = 7
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mTRAB.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' DAUS takes Cap1 when it is nonzero or was captured; otherwise it takes the worker's absence
    ''' days. This replaces whatever c_SEPD_SeptimoDia stored in DAUS.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc _
        , ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
        , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
        , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
        )
        Dim mTRAB As CLS_TRABAJADORc
        Dim mCON As CLS_COLLECTION_CONCEPTOS

        Try
            mTRAB = mTRABAJADOR
            mCON = mCONCEPTOS

            If mCON.Item("DAUS").Cap1 <> 0 Or mCON.Item("DAUS").Capturado Then
                mCON.Item("DAUS").Total = mCON.Item("DAUS").Cap1
            Else
                mCON.Item("DAUS").Total = mTRAB.DiasAusentismo
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts the worker's absence records of type 'PE' dated inside the period, ends inclusive,
    ''' and stores that count in DPE, one day per record.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial( _
         ByVal mTRABAJADOR As CLS_TRABAJADORc _
         , ByVal mPERIODO As CLS_PERIODO _
         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
         , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
         , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
         , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
         )
        Dim mTRAB As CLS_TRABAJADORc
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim mPER As CLS_PERIODO

        Dim dta As DataTable
        Dim strFiltro As String
        Dim intRegistros As Integer

        Try
            mTRAB = mTRABAJADOR
            mCON = mCONCEPTOS
            mPER = mPERIODO

            dta = mTRAB.GetAusentismos()
            If Not dta Is Nothing Then
                ' DataTable.Select needs date literals wrapped in # in month/day/year order. The
                ' format string produces that whatever the machine's culture.
                strFiltro = "(fecha_ausentismo>=#" & Format(mPER.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPER.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                intRegistros = dta.Select(strFiltro).Length
            End If
            ' When GetAusentismos returns Nothing, intRegistros keeps its default of 0, so DPE
            ' becomes 0 instead of keeping an older value.
            mCON.Item("DPE").Total = intRegistros

        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Copies the worker's rest days into DDESC without checking for a captured value.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc _
        , ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
        , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
        , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
        )
        Try
            mCONCEPTOS.Item("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same rule as DAUS: a nonzero or captured Cap1 wins, otherwise the worker's incapacity days
    ''' are used.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc _
        , ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
        , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
        , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
        )
        Dim mCON As CLS_COLLECTION_CONCEPTOS

        Try

            mCON = mCONCEPTOS

            If mCON.Item("DINCAP").Cap1 <> 0 Or mCON.Item("DINCAP").Capturado Then
                mCON.Item("DINCAP").Total = mCON.Item("DINCAP").Cap1
            Else
                mCON.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Builds the employer IMSS provision PIMSP from eight parts. It uses the latest rate row, the
    ''' worker's risk premium, the integrated daily wage and the paid days, less incapacity and
    ''' other absences.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc _
        , ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
        )

        Dim mPER As CLS_PERIODO
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim mDataRows() As DataRow
        Dim mDataRow As DataRow

        Dim mUMA As Double
        Dim mUMA_base As Double

        Dim mPrimaGeneral As Double         'Prima general de la Enfermedad General
        Dim mCuotaFija As Double            'Cuota Fija
        Dim mPrestacionesDinero As Double   'Prestaciones en dinero
        Dim mGastosMedicos As Double        'Gastos medicos pensiones
        Dim mRiesgoTrabajo As Double        'Prima de riesgo de trabajo (Variable)
        Dim mAjusteCrema As Double
        Dim mInvalidez As Double            'Invalidez y Vida
        Dim mPorcGuarderias As Double
        Dim mSalario As Double

        Dim mCancelNoIMSS As Integer
        Dim mDiasIncapacidad As Integer

        Dim mCUOTA_FIJA As Double
        Dim mEXCEDENTE As Double
        Dim mPRESTACIONES_DINERO As Double
        Dim mGASTOS_MEDICOS As Double
        Dim mRIESGO_TRABAJO As Double
        Dim mINVALIDEZ_VIDA As Double
        Dim mGUARDERIAS As Double
        Dim mIMSS_15_50 As Double
        Dim RetiroDB As Double
        Dim CvDB As Double
        Dim APINF As Double


        Try
            mPER = mPERIODO
            mCON = mCONCEPTOS

            ' The daily base is the UMA when the PIMSP concept has AplicaUma "SI", otherwise the
            ' minimum wage parameter. IIf evaluates both arguments before choosing.
            mUMA = IIf(mCON.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Twenty-five times the base is the wage at and above which the invalidity and
            ' retirement parts use a capped base instead of the integrated wage.
            mUMA_base = mUMA * 25
            ' Three times the base is the threshold above which the excess part is charged.
            mSalario = mUMA * 3

            Dim intDiaMes As Integer = System.DateTime.DaysInMonth(DateAndTime.Year(mPER.FechaInicial), DateAndTime.Month(mPER.FechaInicial))
            Dim intDias31 As Integer = 0

            ' Sorting by FECHA descending and taking the first row selects the most recent rate
            ' set dated on or before now. If no row matches, every rate stays 0.
            mDataRows = dbPORCIMSS.Select("FECHA<='" & Now() & "'", "FECHA DESC")

            If mDataRows.Length > 0 Then
                mDataRow = mDataRows(0)

                ' Column cfp feeds the fixed-fee part and column cpp feeds the excess part,
                ' whatever the variable names suggest.
                mPrimaGeneral = mDataRow("cfp")
                mCuotaFija = mDataRow("cpp")
                mPrestacionesDinero = mDataRow("pdp")
                mGastosMedicos = mDataRow("crpp")
                mInvalidez = mDataRow("ivp")
                mPorcGuarderias = mDataRow("guard")
                mAjusteCrema = mDataRow("ivst")

                ' Only these three columns are checked for DBNull. A null in any column read above
                ' raises an exception and ends the calculation before PIMSP is written.
                If Not IsDBNull(mDataRow("retiro")) Then RetiroDB = mDataRow("retiro") Else RetiroDB = 0
                If Not IsDBNull(mDataRow("cvp")) Then CvDB = mDataRow("cvp") Else CvDB = 0
                If Not IsDBNull(mDataRow("APINF")) Then APINF = mDataRow("APINF") Else APINF = 0

            End If

            ' Absence days not due to incapacity. Example: DAUS 3 and DINCAP 1 give 2. Assigning a
            ' Double to an Integer rounds any fraction.
            mCancelNoIMSS = mCON.Item("DAUS").Total - mCON.Item("DINCAP").Total
            mDiasIncapacidad = mCON.Item("DINCAP").Total

            'Obtener % de Riesgo de la tabla
            mDataRows = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            ' The work-risk percentage comes from the first employer-registration row for the
            ' worker's key. It is 0 when the worker has none.
            If mDataRows.Length > 0 Then
                mDataRow = mDataRows(0)
                mRiesgoTrabajo = mDataRow("RIESGO_TRABAJO")
            Else
                mRiesgoTrabajo = 0
            End If

            ' The fixed fee is charged on the base itself, not on the wage. Example: base 100, 15
            ' period days, 1 incapacity day and a rate of R give 100 × 14 × R / 100.
            mCUOTA_FIJA = (mUMA * (mPER.Dias + intDias31 - mDiasIncapacidad)) * (mPrimaGeneral / 100)

            ' Only the part of the integrated wage above three bases is charged. Example: wage 400
            ' and base 100 give 100 per day, times the days and the rate.
            If mTRABAJADOR.SueldoIntegrado > mSalario Then
                mEXCEDENTE = (mTRABAJADOR.SueldoIntegrado - mSalario) * (mPER.Dias + intDias31 - mDiasIncapacidad) * (mCuotaFija / 100)
            Else
                mEXCEDENTE = 0
            End If

            mPRESTACIONES_DINERO = mTRABAJADOR.SueldoIntegrado * (mPER.Dias + intDias31 - mDiasIncapacidad) * (mPrestacionesDinero / 100)
            mGASTOS_MEDICOS = mTRABAJADOR.SueldoIntegrado * (mPER.Dias + intDias31 - mDiasIncapacidad) * (mGastosMedicos / 100)
            ' The risk, invalidity, nursery and retirement parts subtract other absences as well
            ' as incapacity. The cash-benefit and medical parts above subtract only incapacity.
            mRIESGO_TRABAJO = mTRABAJADOR.SueldoIntegrado * (mPER.Dias + intDias31 - (mDiasIncapacidad + mCancelNoIMSS)) * (mRiesgoTrabajo / 100)

            ' At or above twenty-five bases, the wage is replaced by the base times the ivst
            ' factor read from the rate row.
            If mTRABAJADOR.SueldoIntegrado >= mUMA_base Then
                mINVALIDEZ_VIDA = mUMA * mAjusteCrema * (mPER.Dias - (mDiasIncapacidad + mCancelNoIMSS)) * (mInvalidez / 100)
            Else
                mINVALIDEZ_VIDA = mTRABAJADOR.SueldoIntegrado * (mPER.Dias + intDias31 - (mDiasIncapacidad + mCancelNoIMSS)) * (mInvalidez / 100)
            End If

            mGUARDERIAS = mTRABAJADOR.SueldoIntegrado * (mPER.Dias + intDias31 - (mDiasIncapacidad + mCancelNoIMSS)) * (mPorcGuarderias / 100)

            ' The retirement part (PROCV) follows the same cap rule and uses the cvp rate.
            If mTRABAJADOR.SueldoIntegrado >= mUMA_base Then
                mIMSS_15_50 = mUMA * mAjusteCrema * (mPER.Dias + intDias31 - (mDiasIncapacidad + mCancelNoIMSS)) * (CvDB / 100)
                Dim Ret As Double = mCON.Item("DNOM").Total + mCON.Item("DPEND").Total
                Dim aport As Double = APINF / 100
            Else
                mIMSS_15_50 = mTRABAJADOR.SueldoIntegrado * (mPER.Dias + intDias31 - (mDiasIncapacidad + mCancelNoIMSS)) * (CvDB / 100)
                Dim Ret As Double = mTRABAJADOR.SueldoIntegrado
                Dim RetPer As Double = mCON.Item("DNOM").Total + mCON.Item("DPEND").Total
                Dim aport As Double = APINF / 100
            End If

            ' The invalidity and retirement parts are also stored on their own, in PROIV and
            ' PROCV, besides being included in PIMSP.
            mCON.Item("PROIV").Total = mINVALIDEZ_VIDA
            mCON.Item("PROCV").Total = mIMSS_15_50

            mCON.Item("PIMSP").Total = mCUOTA_FIJA + mEXCEDENTE + mPRESTACIONES_DINERO + mGASTOS_MEDICOS + mRIESGO_TRABAJO + mINVALIDEZ_VIDA + mGUARDERIAS + mIMSS_15_50

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' INFONAVIT provision: 5% of the integrated wage times the period days plus an optional extra
    ''' day, minus DAUS.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc _
        , ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
        )
        Dim mTRAB As CLS_TRABAJADORc
        Dim mPER As CLS_PERIODO
        Dim mCON As CLS_COLLECTION_CONCEPTOS

        Dim mNoIMSS As Integer
        Dim intDiaMes As Integer
        Dim intSumaDia As Integer = 0

        Try
            mTRAB = mTRABAJADOR
            mPER = mPERIODO
            mCON = mCONCEPTOS

            intDiaMes = System.DateTime.DaysInMonth(DateAndTime.Year(mPER.FechaInicial), DateAndTime.Month(mPER.FechaInicial))

            ' An extra day is added only when all of these hold: the period's month has 31 days,
            ' the category starts with "Q", the period closes the month, the worker type starts
            ' with "C", and PagoConfianza is set.
            If intDiaMes = 31 And Mid(mPER.Categoria, 1, 1) = "Q" And mPER.IsMesFin And Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                intSumaDia = 1
            End If

            mNoIMSS = mCON.Item("DAUS").Total

            ' Example: wage 500, 15 days, the extra day and a DAUS of 2 give 500 × 14 × 0.05 =
            ' 350. DAUS already includes incapacity, so nothing else is subtracted.
            mCON.Item("PINFP").Total = mTRAB.SueldoIntegrado * (mPER.Dias + intSumaDia - mNoIMSS) * (5 / 100)

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Aguinaldo provision: annual aguinaldo days for the worker type and seniority, prorated over
    ''' the nominal plus pending days at the daily salary.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc _
        , ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
        )

        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim mDataRows() As DataRow

        Dim mANTIGUEDAD As Integer
        Dim mAguinaldo As Double

        Try
            mCON = mCONCEPTOS

            ' DateDiff by year counts calendar-year boundaries crossed, not completed years.
            ' Someone hired in late December with a period ending in early January gets 1, so
            ' seniority 2.
            mANTIGUEDAD = (DateAndTime.DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) + 1

            ' The lookup matches worker type and seniority exactly. With no matching row,
            ' mAguinaldo keeps its default and PROAG is set to 0.
            mDataRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'")
            If mDataRows.Length > 0 Then
                ' Example: 15 aguinaldo days, 15 nominal plus pending days and a salary of 300
                ' give 15 / 365 × 15 × 300 ≈ 184.93.
                mAguinaldo = CInt(mDataRows(0).Item("dias_aguinaldo")) / 365 * (mCON.Item("DNOM").Total + mCON.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            mCON.Item("PROAG").Total = mAguinaldo

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same as PROAG except for the extra 31st day under the same conditions as the housing
    ''' provision, and for the seniority, taken here in completed years plus one.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc _
        , ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
        )

        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim mTRAB As CLS_TRABAJADORc
        Dim mPER As CLS_PERIODO
        Dim mDataRows() As DataRow

        Dim mANTIGUEDAD As Integer
        Dim mAguinaldo As Double

        Try
            mCON = mCONCEPTOS
            mTRAB = mTRABAJADOR
            mPER = mPERIODO

            Dim intDiaMes As Integer = System.DateTime.DaysInMonth(DateAndTime.Year(mPER.FechaInicial), DateAndTime.Month(mPER.FechaInicial))
            Dim intDias31 As Integer = 0

            If intDiaMes = 31 And Mid(mPER.Categoria, 1, 1) = "Q" And mPER.IsMesFin And Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                intDias31 = 1
            End If

            mANTIGUEDAD = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            mDataRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'")
            If mDataRows.Length > 0 Then
                ' With the extra day, the same example becomes 15 / 365 × 16 × 300 ≈ 197.26.
                mAguinaldo = CInt(mDataRows(0).Item("dias_aguinaldo")) / 365 * (mCON.Item("DNOM").Total + mCON.Item("DPEND").Total + intDias31) * mTRABAJADOR.SueldoDiario
            End If

            mCON.Item("AGUI").Total = mAguinaldo

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Vacation provision: the same proration as AGUI, including the extra 31st day and seniority
    ''' in completed years plus one, but using dias_vacaciones.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc _
        , ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
        )

        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim mTRAB As CLS_TRABAJADORc
        Dim mPER As CLS_PERIODO
        Dim mDataRows() As DataRow

        Dim mANTIGUEDAD As Integer
        Dim mVacaciones As Double

        Try
            mCON = mCONCEPTOS
            mTRAB = mTRABAJADOR
            mPER = mPERIODO

            Dim intDiaMes As Integer = System.DateTime.DaysInMonth(DateAndTime.Year(mPER.FechaInicial), DateAndTime.Month(mPER.FechaInicial))
            Dim intDias31 As Integer = 0

            If intDiaMes = 31 And Mid(mPER.Categoria, 1, 1) = "Q" And mPER.IsMesFin And Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                intDias31 = 1
            End If

            mANTIGUEDAD = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            mDataRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'")
            If mDataRows.Length > 0 Then
                ' Example: 12 vacation days, 15 days and a salary of 300 give 12 / 365 × 15 × 300
                ' ≈ 147.95. With no matching row, PVAC is 0.
                mVacaciones = CInt(mDataRows(0).Item("dias_vacaciones")) / 365 * (mCON.Item("DNOM").Total + mCON.Item("DPEND").Total + intDias31) * mTRABAJADOR.SueldoDiario
            End If
            mCON.Item("PVAC").Total = mVacaciones


        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation-premium provision: the prorated vacation amount, without any extra day, times the
    ''' premium percentage from the same integration row.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc _
        , ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
        )

        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim mDataRows() As DataRow

        Dim mANTIGUEDAD As Integer
        Dim mPRIMA_DE_VACACIONES As Double

        Try
            mCON = mCONCEPTOS

            mANTIGUEDAD = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            mDataRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'")
            If mDataRows.Length > 0 Then
                ' Converting dias_vacaciones to Integer rounds any fraction before the proration.
                Dim diasVacaASignar As Integer = mDataRows(0).Item("dias_vacaciones")
                Dim mPOR_AGUI_PRIM As Double = mDataRows(0).Item("porcentaje_prima")
                ' Example: 12 days, 15 days worked, salary 300 and a 25% premium give 147.95 ×
                ' 0.25 ≈ 36.99.
                mPRIMA_DE_VACACIONES = (diasVacaASignar / 365) * (mCON.Item("DNOM").Total + mCON.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (mPOR_AGUI_PRIM / 100)
            End If
            mCON.Item("PROPV").Total = mPRIMA_DE_VACACIONES

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' SAR provision: 2% of the integrated wage over the period days plus the same extra day, minus
    ''' DAUS.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc _
        , ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
        )

        Dim mPER As CLS_PERIODO
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim mSAR As Double

        Dim mNoIMSS As Integer

        Try

            mCON = mCONCEPTOS
            mPER = mPERIODO

            Dim intDiaMes As Integer = System.DateTime.DaysInMonth(DateAndTime.Year(mPER.FechaInicial), DateAndTime.Month(mPER.FechaInicial))
            Dim intDias31 As Integer = 0

            If intDiaMes = 31 And Mid(mPER.Categoria, 1, 1) = "Q" And mPER.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                intDias31 = 1
            End If

            mNoIMSS = mCON.Item("DAUS").Total
            ' Example: wage 500, 15 days, no extra day and no absences give 500 × 15 × 0.02 = 150.
            mSAR = mTRABAJADOR.SueldoIntegrado * (mPER.Dias + intDias31 - mNoIMSS) * (2 / 100)
            mCON.Item("SAR").Total = mSAR


        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets AYDE to a fixed 210 for active workers of type "SAB" in company "003", branch "043".
    ''' </summary>
    Public Function c_AYDE_Deportes_( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc _
        , ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
        )

        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim mTRAB As CLS_TRABAJADORc

        Try

            mCON = mCONCEPTOS
            mTRAB = mTRABAJADOR

            With mTRAB
                ' When the worker does not match, AYDE is left as it was, not set to zero.
                If .Activo = True AndAlso .TipoTrabajador.Trim = "SAB" AndAlso (.ClaveCompania.Trim = "003" And .ClaveSucursal.Trim = "043") Then
                    mCON.Item("AYDE").Total = 210
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Totals the perceptions. PERC sums every type-"P" concept flagged Totaliza, and NOGR sums
    ''' every type-"P" concept of class "AJUSTE". The two tests are separate, so one concept can
    ''' count in both.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc _
        , ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
        )

        Dim mCONCEPTO As CLS_CONCEPTO

        Try

            ' Both totals are zeroed before the loop. Without this, each run would add on top of
            ' the previous result, since they are accumulated with +=.
            mCONCEPTOS.Item("PERC").Total() = 0
            mCONCEPTOS.Item("NOGR").Total() = 0

            ' The loop reads the Total each concept holds at this moment. Concepts calculated
            ' after this method are not included.
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS.Item("PERC").Total() += mCONCEPTO.Total
                End If

                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS.Item("NOGR").Total() += mCONCEPTO.Total
                End If

            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function


End Class
