' Calculates a worker's day counts and provision amounts for one pay period and writes them as
' Total (and sometimes Cap1, Exento or Gravado) on entries of a concept collection keyed by short
' codes. The day methods fill entries such as DVAC, DAUS, DINCAP, DDESC and DVIG, either from
' captured values or from worker properties. The provision methods read those entries back,
' together with DNOM and DPEND, so their results depend on which day methods ran before them.
' Shared state comes from gPARAMS02 and the lookup tables dbPORCIMSS, dbTIPOSINTEGRACION and
' gdtREgPATRONALES. Every method catches its own exceptions and shows a message box instead of
' rethrowing, so a failure can leave entries partly updated.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.OBJETOS
Imports CLASS_EXPRESSIONS
Imports System.Math

Partial Public Class CLS_LORVINOR
    Implements I_FORMULARIO

    ''' <summary>
    ''' Splits the total of concept 49 into an exempt part, capped at GetSalarioMinimo_ times the
    ''' days in DNOM plus DPEND, and a taxed part. For example, a minimum of 100 and 7 days give a
    ''' cap of 700; a total of 900 then gives EX49 = 700, adds 700 to EXEN and 200 to PGR1, and sets
    ''' Exento 700 and Gravado 200.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mPERIODO
                    ' The innermost With is the concept collection, so every .Item below refers to
                    ' concepts and not to the worker or the period.
                    With mCONCEPTOS
                        Dim mExento As Double
                        Dim mconcepto
                        Dim mTotalTope As Double
                        Dim mDiasTrabajados As Integer
                        mDiasTrabajados = .Item("DNOM").Total + .Item("DPEND").Total

                        mTotalTope = (GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * mDiasTrabajados)
                        ' Truncate drops the fractional part of the cap, so 700.9 becomes 700.
                        mTotalTope = Truncate(CDec(mTotalTope)) '[29/08/2013]

                        ' Each configured concept is added onto whatever 49 already holds, so a
                        ' second run in the same calculation counts those concepts again. EXEN and
                        ' PGR1 are also incremented rather than assigned.
                        For Each mconcepto In gPARAMS02.ConceptosPrevisionSocial
                            .Item("49").Total += .Item(mconcepto).Total
                        Next

                        mExento = IIf(.Item("49").Total <= mTotalTope, .Item("49").Total, mTotalTope)

                        .Item("EX49").Total = mExento
                        .Item("EXEN").Total += .Item("EX49").Total
                        .Item("PGR1").Total += (.Item("49").Total - .Item("EX49").Total)
                        .Item("49").Exento = mExento
                        .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                    End With
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured DVAC keeps its existing Total when Cap1 is zero. Otherwise the worker's
    ''' DiasVacaciones is used only when it is positive, so zero or negative values leave DVAC
    ''' unchanged.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mDias As Integer
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DVAC").Capturado Then
                        If .Item("DVAC").Cap1 <> 0 Then
                            .Item("DVAC").Total = .Item("DVAC").Cap1
                        End If
                    Else
                        mDias = mTRABAJADOR.DiasVacaciones
                        If mDias > 0 Then
                            .Item("DVAC").Total = mDias
                        End If
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVIG from the worker's DiasTrabajados minus the event days. It caps DVIG for type-1
    ''' payrolls and, when PagoVigencia is "NO", also nets out the payment days. The result is
    ''' floored at zero.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mDiasEventos, mDiasPago As Double : mDiasEventos = 0 : mDiasPago = 0
        With mCONCEPTOS
            ' The innermost With is the worker, so .DiasTrabajados and .ClaveTipoNomina are worker
            ' properties; concept entries are reached through mCONCEPTOS explicitly.
            With mTRABAJADOR
                Try
                    If mCONCEPTOS.Item("DVIG").Capturado Then
                        mCONCEPTOS.Item("DVIG").Total = mCONCEPTOS.Item("DVIG").Cap1
                    Else
                        ' These entries are read as they stand, so their values depend on whether
                        ' c_SEPD_SeptimoDia has already scaled them.
                        mDiasEventos = mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DDESC").Total + mCONCEPTOS.Item("DPXP").Total
                        mDiasPago = mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total + mCONCEPTOS.Item("DIASO").Total + mCONCEPTOS.Item("DIASP").Total + mCONCEPTOS.Item("DIASR").Total + mCONCEPTOS.Item("DIASS").Total

                        mCONCEPTOS.Item("DVIG").Total = .DiasTrabajados - mDiasEventos
                        ' For example, 7 worked days with no events give 7, which is reduced to 6
                        ' for payroll type "1".
                        If .ClaveTipoNomina.Trim = "1" And mCONCEPTOS.Item("DVIG").Total > 6 Then
                            mCONCEPTOS.Item("DVIG").Total = 6
                        End If

                        If gPARAMS02.PagoVigencia = "NO" Then
                            ' When the payment days reach a full period (6 for type "1", 15 for
                            ' type "2"), DVIG is set to that full count instead of being reduced.
                            ' Otherwise they are subtracted: 6 - 2 = 4.
                            If .ClaveTipoNomina.Trim = "1" And mDiasPago >= 6 Then
                                mCONCEPTOS.Item("DVIG").Total = 6
                            ElseIf .ClaveTipoNomina.Trim = "2" And mDiasPago >= 15 Then
                                mCONCEPTOS.Item("DVIG").Total = 15
                            Else
                                mCONCEPTOS.Item("DVIG").Total -= mDiasPago
                            End If
                        End If

                        If mCONCEPTOS.Item("DVIG").Total < 0 Then
                            mCONCEPTOS.Item("DVIG").Total = 0
                        End If
                    End If
                Catch ex As Exception
                    MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' Derives SEPD as one sixth of the days (Cap1 from DNOM, Total from DVIG; DVIG 6 gives 1).
    ''' When PagoVigencia is "NO" and DAUS is below 7, it also scales the day entries and recomputes
    ''' DAUS; otherwise DAUS becomes 7.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mBase
        With mTRABAJADOR
            Try
                With mCONCEPTOS
                    If gPARAMS02.PagoVigencia = "NO" Then
                        mBase = .Item("DNOM").Total / 6
                    Else
                        mBase = .Item("DVIG").Total / 6
                    End If

                    .Item("SEPD").Cap1 = .Item("DNOM").Total / 6

                    .Item("SEPD").Total = .Item("DVIG").Total / 6
                    ''22/11/2019
                    If gPARAMS02.PagoVigencia = "NO" And .Item("DAUS").Total < 7 Then
                        ' Each day entry of at least 1 is multiplied by 1.1666 (6 becomes 6.9996),
                        ' and values below 1, fractions included, become 0. A second run scales
                        ' the entries again, and later readers of these entries see the scaled
                        ' values.
                        .Item("DIASF").Total = IIf(.Item("DIASF").Total >= 1, .Item("DIASF").Total * 1.1666, 0)
                        .Item("DIASM").Total = IIf(.Item("DIASM").Total >= 1, .Item("DIASM").Total * 1.1666, 0)
                        .Item("DIAST").Total = IIf(.Item("DIAST").Total >= 1, .Item("DIAST").Total * 1.1666, 0)
                        .Item("DIASO").Total = IIf(.Item("DIASO").Total >= 1, .Item("DIASO").Total * 1.1666, 0)
                        .Item("DIASP").Total = IIf(.Item("DIASP").Total >= 1, .Item("DIASP").Total * 1.1666, 0)
                        .Item("DIASR").Total = IIf(.Item("DIASR").Total >= 1, .Item("DIASR").Total * 1.1666, 0)
                        .Item("DIASS").Total = IIf(.Item("DIASS").Total >= 1, .Item("DIASS").Total * 1.1666, 0)
                        .Item("DIASC").Total = IIf(.Item("DIASC").Total >= 1, .Item("DIASC").Total * 1.1666, 0)
                        .Item("DDESC").Total = IIf(.Item("DDESC").Total >= 1, .Item("DDESC").Total * 1.1666, 0)
                        .Item("DIASX").Total = IIf(.Item("DIASX").Total >= 1, .Item("DIASX").Total * 1.1666, 0)
                        .Item("DVAC").Total = IIf(.Item("DVAC").Total >= 1, .Item("DVAC").Total * 1.1666, 0)

                        ' DINCAP is summed without having been scaled, and DIASC, DDESC, DIASX and
                        ' DVAC are scaled but left out of the new DAUS.
                        .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                    Else
                        .Item("DAUS").Total = 7
                    End If

                End With
            Catch ex As Exception
                MessageBox.Show("c_SEPD_SeptimoDia (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try

        End With
    End Function

    ''' <summary>
    ''' A nonzero Cap1 or the Capturado flag makes Cap1 the total (a captured zero gives 0).
    ''' Otherwise the worker's DiasAusentismo is used.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DAUS").Cap1 <> 0 Or .Item("DAUS").Capturado Then
                        .Item("DAUS").Total = .Item("DAUS").Cap1
                    Else
                        .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts one day per absence row of type 'PE' whose date lies within the period, bounds
    ''' inclusive. If GetAusentismos returns Nothing, the count stays 0 and DPE is set to 0.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' The innermost With is the period, so .FechaInicial and .FechaFinal are the
                    ' period bounds.
                    With mPERIODO
                        System.Diagnostics.Debug.WriteLine("FechaInicial : " & .FechaInicial & "   FechaFinal : " & .FechaFinal)
                        Dim dataAUS As DataTable = mTRABAJADOR.GetAusentismos
                        Dim sSQL As String
                        Dim Numero_Dias As Integer
                        If Not dataAUS Is Nothing Then
                            ' DataTable filter expressions take date literals between # signs in
                            ' month/day/year order, which is why the dates are formatted as
                            ' MM/dd/yyyy.
                            sSQL = "(fecha_ausentismo>=#" + Format(.FechaInicial, "MM/dd/yyyy") + "#) AND (fecha_ausentismo<=#" + Format(.FechaFinal, "MM/dd/yyyy") + "#) AND (tipo_ausentismo IN ('PE'))"
                            Numero_Dias = dataAUS.Select(sSQL).Length
                        End If
                        System.Diagnostics.Debug.WriteLine("FechaInicial : " & .FechaInicial & "   FechaFinal : " & .FechaFinal & "  total: " & Numero_Dias)
                        mCONCEPTOS.Item("DPE").Total = Numero_Dias

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's DiasDescanso unconditionally; unlike the other day methods, there is no
    ''' captured-value branch.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("DDESC").Total = mTRABAJADOR.DiasDescanso
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as DAUS: a nonzero Cap1 or the Capturado flag wins; otherwise the worker's
    ''' DiasIncapacidad is used.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado Then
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
    ''' Sums the employer contribution components into PIMSP, also storing the IV and CyV parts in
    ''' PROIV and PROCV. Rates are percentages taken from the most recent dbPORCIMSS row dated on or
    ''' before the period end.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    'Primer Rango Porcentajes
                    Dim mSalarioMinimo As Double
                    Dim mSalarioMinimo25 As Double
                    Dim mSalarioMinimo3 As Double
                    Dim mCuotaFija As Double
                    Dim mCuotaCrpp As Double
                    Dim mExedente As Double
                    Dim mPrestacionesDinero As Double
                    Dim mInvalidezVida As Double
                    Dim mGuarderias As Double
                    Dim mRiesgoTrabajo As Double
                    Dim mIVSTPatron As Double
                    Dim mRetiro As Double
                    Dim mCesantiaEdadAvanzada As Double
                    Dim mCuotaImssGuarderia As Double
                    Dim mFechasHastaFecha As DataRow()
                    Dim mDR As DataRow
                    Dim mProvisionCyV As Double
                    Dim mProvisionIV As Double


                    ' The cap of 25 minimums and the threshold of 3 minimums both derive from this
                    ' single parameter.
                    mSalarioMinimo = gPARAMS02.SalarioMinimoDf
                    mSalarioMinimo25 = mSalarioMinimo * 25
                    mSalarioMinimo3 = mSalarioMinimo * 3

                    'Se obtiene el primer registro de porcentajesimss
                    mFechasHastaFecha = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                    ' Sorting by FECHA DESC makes element 0 the latest applicable rate row. With
                    ' no row, every rate stays 0 and each rate-based component is 0.
                    If mFechasHastaFecha.Length > 0 Then
                        mDR = mFechasHastaFecha(0)
                        ' These columns are read without a DBNull check, so a null here raises an
                        ' exception that ends in the message box. Only retiro, cvp and APINF
                        ' default to 0.
                        mCuotaFija = mDR("cfp")
                        mExedente = mDR("cpp")
                        mPrestacionesDinero = mDR("pdp")
                        mCuotaCrpp = mDR("crpp")
                        mInvalidezVida = mDR("ivp")
                        mGuarderias = mDR("guard")
                        mIVSTPatron = mDR("ivst")
                        mRetiro = IIf(Not IsDBNull(mDR("retiro")), mDR("retiro"), 0)
                        mCesantiaEdadAvanzada = IIf(Not IsDBNull(mDR("cvp")), mDR("cvp"), 0)
                        mCuotaImssGuarderia = IIf(Not IsDBNull(mDR("APINF")), mDR("APINF"), 0)
                    End If

                    ' CInt rounds to the nearest whole number with ties going to even, which
                    ' matters when DAUS or DINCAP hold fractional values, such as those scaled by
                    ' c_SEPD_SeptimoDia.
                    Dim mAusentismos = CInt(.Item("DAUS").Total)
                    Dim mIncapacidades = CInt(.Item("DINCAP").Total)

                    ' Single quotes in the worker key are doubled so that the filter literal stays
                    ' valid. A worker without a row gets a risk rate of 0.
                    mFechasHastaFecha = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" + Replace(mTRABAJADOR.Clave, "'", "''") + "'")
                    If mFechasHastaFecha.Length > 0 Then
                        mDR = mFechasHastaFecha(0)
                        mRiesgoTrabajo = mDR("RIESGO_TRABAJO")

                    Else
                        mRiesgoTrabajo = 0
                    End If

                    Dim mDiasTrabajados As Integer
                    'BUSCAR DIAS TRABAJADOS PARA EL TOPE
                    mDiasTrabajados = mPERIODO.Dias - mIncapacidades
                    Dim mDiasIV As Integer
                    mDiasIV = mPERIODO.Dias - (mIncapacidades + mAusentismos)
                    Dim mTopeSalarioMinimo1 As Double
                    mTopeSalarioMinimo1 = mSalarioMinimo * mDiasTrabajados * (mCuotaFija / 100)

                    Dim mTopeSalarioMinimo2 As Double

                    ' Only the part of the integrated wage above 3 minimums is charged. For
                    ' example, with a minimum of 100 and a wage of 400, 100 per day is charged at
                    ' the cpp rate over mDiasTrabajados.
                    If mTRABAJADOR.SueldoIntegrado > mSalarioMinimo3 Then
                        mTopeSalarioMinimo2 = (mTRABAJADOR.SueldoIntegrado - mSalarioMinimo3) * mDiasTrabajados * (mExedente / 100)
                    Else
                        mTopeSalarioMinimo2 = 0
                    End If
                    Dim mTopeSalarioMinimo3 As Double
                    mTopeSalarioMinimo3 = (mTRABAJADOR.SueldoIntegrado * mDiasTrabajados) * (mPrestacionesDinero / 100)
                    Dim mTopeSalarioMinimo4 As Double
                    mTopeSalarioMinimo4 = mTRABAJADOR.SueldoIntegrado * mDiasTrabajados * (mCuotaCrpp / 100)

                    Dim mTopeSalarioMinimo6 As Double
                    mTopeSalarioMinimo6 = mTRABAJADOR.SueldoIntegrado * mDiasIV * (mRiesgoTrabajo / 100)

                    ' At or above 25 minimums, the base switches to the minimum times the ivst
                    ' factor, which caps the IV and CyV bases.
                    If mTRABAJADOR.SueldoIntegrado >= mSalarioMinimo25 Then
                        mProvisionIV = mSalarioMinimo * mIVSTPatron * mDiasIV * (mInvalidezVida / 100)
                    Else
                        mProvisionIV = mTRABAJADOR.SueldoIntegrado * mDiasIV * (mInvalidezVida / 100)
                    End If

                    Dim mTopeSalarioMinimo5 As Double
                    mTopeSalarioMinimo5 = mTRABAJADOR.SueldoIntegrado * mDiasIV * (mGuarderias / 100)

                    If mTRABAJADOR.SueldoIntegrado >= mSalarioMinimo25 Then
                        mProvisionCyV = mSalarioMinimo * mIVSTPatron * mDiasIV * (mCesantiaEdadAvanzada / 100)
                    Else
                        mProvisionCyV = mTRABAJADOR.SueldoIntegrado * mDiasIV * (mCesantiaEdadAvanzada / 100)
                    End If

                    .Item("PROIV").Total = mProvisionIV
                    .Item("PROCV").Total = mProvisionCyV
                    ' PIMSP adds all eight components: the four mDiasTrabajados-based ones, risk,
                    ' IV, nursery and CyV.
                    .Item("PIMSP").Total = mTopeSalarioMinimo1 + mTopeSalarioMinimo2 + mTopeSalarioMinimo3 + mTopeSalarioMinimo4 + mTopeSalarioMinimo6 + mProvisionIV + mTopeSalarioMinimo5 + mProvisionCyV
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' PINFP is 5% of the integrated wage over the period days minus DAUS. For example, 500 × (15 -
    ''' 2) × 0.05 = 325. DAUS is rounded when it is assigned to an Integer.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mAusentismos As Integer
                    mAusentismos = .Item("DAUS").Total
                    .Item("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - mAusentismos) * 0.05
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Accrues the yearly bonus days from dbTIPOSINTEGRACION in proportion to DNOM plus DPEND over
    ''' 365. For example, 15 days, 7 paid days and a daily wage of 300 give 15 / 365 × 7 × 300 ≈
    ''' 86.30. With no matching row, PROAG is set to 0.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mAguinaldo As Double

        Try
            With mCONCEPTOS

                ' DateDiff with DateInterval.Year counts calendar-year boundaries crossed, not
                ' completed anniversaries. A hire in December and a period ending the next January
                ' give 1 + 1 = 2.
                Dim mAntiguedad As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                Dim mDatarow As DataRow()


                ' The lookup needs an exact match on the worker type and on that seniority value;
                ' the seniority is compared as a quoted string.
                mDatarow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" + Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") + "' AND antiguedad = '" & mAntiguedad & "'")
                If mDatarow.Length > 0 Then
                    mAguinaldo = CInt(mDatarow(0).Item("dias_aguinaldo")) / 365 * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario

                End If
                .Item("PROAG").Total = mAguinaldo
            End With

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same seniority lookup and formula as c_PROAG_PROVISION_AGUINALDO_, but stores the
    ''' result in AGUI.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mAguinaldo As Double

        Try
            With mCONCEPTOS

                Dim mAntiguedad As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim mDatarow As DataRow()

                mDatarow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" + Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") + "' AND antiguedad = '" & mAntiguedad & "'")
                If mDatarow.Length > 0 Then
                    mAguinaldo = CInt(mDatarow(0).Item("dias_aguinaldo")) / 365 * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario

                End If
                .Item("AGUI").Total = mAguinaldo
            End With

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional vacation accrual using dias_vacaciones. For example, 12 / 365 × 7 × 300 ≈
    ''' 69.04. It is 0 when no seniority row matches.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mVacaciones As Double

        Try
            With mCONCEPTOS
                Dim mAntiguedad As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim mDatarow As DataRow()

                mDatarow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" + Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") + "' AND antiguedad = '" & mAntiguedad & "'")
                If mDatarow.Length > 0 Then
                    mVacaciones = CInt(mDatarow(0).Item("dias_vacaciones")) / 365 * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario

                End If
                .Item("PVAC").Total = mVacaciones
            End With

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the row's porcentaje_prima to the vacation accrual. For example, 12 days, 7 paid
    ''' days, a daily wage of 300 and 25% give about 69.04 × 0.25 ≈ 17.26. With no matching row,
    ''' PROPV is 0.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mPProvisionVaca As Double

        Try
            With mCONCEPTOS
                Dim mVacaciones As Integer
                Dim mPorcentajePv As Double

                Dim mAntiguedad As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim mDatarow As DataRow()

                mDatarow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" + Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") + "' AND antiguedad = '" & mAntiguedad & "'")
                If mDatarow.Length > 0 Then
                    mVacaciones = CInt(mDatarow(0).Item("dias_vacaciones"))
                    mPorcentajePv = CDbl(mDatarow(0).Item("porcentaje_prima"))

                    mPProvisionVaca = (mVacaciones / 365) * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (mPorcentajePv / 100)
                End If

                .Item("PROPV").Total = mPProvisionVaca
            End With

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' SAR is 2% of the integrated wage over the period days minus DAUS, with DAUS rounded to an
    ''' Integer. For example, 500 × (15 - 2) × 0.02 = 130.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim mAusentismos As Integer
                Dim mSARProvision As Double
                mAusentismos = .Item("DAUS").Total
                mSARProvision = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - mAusentismos) * (2 / 100)
                .Item("SAR").Total = mSARProvision
            End With

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

End Class
