' Payroll formula routines that fill day-count concepts for one worker in one period, then derive
' provisions and an exempt/taxed split from those days. Each method takes the worker, the period
' and a collection of concepts keyed by code, and writes its result into the Total (and sometimes
' Cap1) of named concepts instead of returning it. Day counts come from captured values, worker
' properties or row counts in shared DataTables. Provisions multiply those days by salaries and by
' rates from global parameters and lookup tables. Later methods read totals that earlier ones
' write, so the day methods must run before the provisions and the exempt split.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_FORMULARIO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Partial Public Class CLS_REEF
    Implements I_FORMULARIO

    ''' <summary>
    ''' Splits the social-welfare concept "49" into an exempt part and a taxed part. The exempt
    ''' ceiling is a daily base times the paid days. It needs DVIG, DVAC and DPEND to be computed
    ''' first, and it also adds into the shared EXEN and PGR1 accumulators.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim k
                Dim limite_exento As Double
                Dim total_comparar As Double
                Dim num_dias As Integer

                ' Paid days are worked days plus vacation days plus DPEND. Absences and disability
                ' days are left out because DVIG already excludes disability.
                num_dias = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total

                ' When the concept is flagged "SI", the daily UMA is the base; any other value
                ' selects the minimum wage instead.
                limite_exento = IIf(.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * num_dias

                ' Drops the fraction toward zero. For example, a base of 100.5 over 15 days gives
                ' 1507.5, and the ceiling becomes 1507.
                limite_exento = Decimal.Truncate(limite_exento)

                ' Each key listed in the parameters adds its concept's Total onto whatever "49"
                ' already holds. The source concepts must already be computed, and the sum
                ' includes any prior value of "49".
                For Each k In gPARAMS02.ConceptosPrevisionSocial
                    .Item("49").Total += .Item(k).Total
                Next

                ' Takes the smaller of the accumulated total and the ceiling. With a total of 2000
                ' and a ceiling of 1507, the exempt part is 1507 and the taxed part is 493.
                total_comparar = IIf(.Item("49").Total <= limite_exento, .Item("49").Total, limite_exento)

                .Item("EX49").Total = total_comparar
                ' EXEN is a running sum of exempt amounts, so this adds to it instead of
                ' overwriting it.
                .Item("EXEN").Total += .Item("EX49").Total

                ' Only the part above the ceiling is added to PGR1, which is zero when the total
                ' fits under the ceiling.
                .Item("PGR1").Total += .Item("49").Total - .Item("EX49").Total
                .Item("49").Exento = total_comparar
                .Item("49").Gravado = .Item("49").Total - .Item("49").Exento

            End With
        Catch ex As Exception
            ' Every method here catches its own exceptions and shows the message. Totals written
            ' before the failure stay in the collection, and the caller continues.
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVAC from a captured value when one exists, otherwise from the worker's vacation days.
    ''' DVIG subtracts this total, so this method must run first.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' A captured DVAC with a Cap1 of zero leaves Total as it was, so it does not
                    ' overwrite an earlier value.
                    If .Item("DVAC").Capturado Then
                        If .Item("DVAC").Cap1 <> 0 Then
                            .Item("DVAC").Total = .Item("DVAC").Cap1
                        End If
                    Else
                        Dim diasVacaciones As Integer
                        diasVacaciones = mTRABAJADOR.DiasVacaciones
                        ' Zero or negative vacation days also leave Total untouched.
                        If diasVacaciones > 0 Then
                            .Item("DVAC").Total = diasVacaciones
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts paternity-leave rows for the worker inside the cut window unless a value was
    ''' captured. The count is written to both Cap1 and Total, and DVIG later subtracts it.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim num_paterno As Integer = 0
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            Dim FechaInicial, FechaFinal As Date
                            Dim filtro As String

                            ' Parameter "A" uses the period's cut dates; any other value uses the
                            ' period's own start and end dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FechaInicial = .FechaCorteInicial
                                FechaFinal = .FechaCorteFinal
                            Else
                                FechaInicial = mPERIODO.FechaInicial
                                FechaFinal = mPERIODO.FechaFinal
                            End If

                            ' When the worker's last movement falls inside the window, counting
                            ' starts at that date. For example, a window of the 1st to the 15th
                            ' with a movement on the 10th counts only the 10th to the 15th.
                            If (mTRABAJADOR.FechaUltimoMov >= FechaInicial) And (mTRABAJADOR.FechaUltimoMov <= FechaFinal) Then
                                FechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Dates are written as dd/MM/yyyy text and compared against fha194,
                            ' and only rows of type 'PP' for this worker's trimmed key match.
                            filtro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"

                            ' Each matching row adds one to the count, so two rows on the same
                            ' date count as two days.
                            num_paterno = gdtAUSENTISMOSc.Select(filtro).Length
                            ' Cap1 is set as well as Total, which stores the computed count in the
                            ' same field a capture would use.
                            mCONCEPTOS.Item("DPXP").Cap1 = num_paterno
                            mCONCEPTOS.Item("DPXP").Total = num_paterno
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Worked days are the worker's days minus vacation, paternity and disability days. Therefore
    ''' c_DIAS_DiasVacaciones, c_DPXP_DiasPermisoPaternidad and c_DINCAP_DiasIncapacidad must run
    ''' before this, and the provisions read the result afterwards.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim T As CLS_TRABAJADORc
        Try
            T = mTRABAJADOR

            With mCONCEPTOS
                ' A nonzero Cap1 is treated as captured even when the Capturado flag is off. A
                ' captured zero is kept as zero.
                If (.Item("DVIG").Cap1 <> 0) Or .Item("DVIG").Capturado Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else
                    ' For example, 15 days worked minus 3 vacation, 0 paternity and 2 disability
                    ' days gives 10.
                    .Item("DVIG").Total = T.DiasTrabajados - (.Item("DVAC").Total + .Item("DPXP").Total + .Item("DINCAP").Total)
                End If

                ' Floors the total at zero. For example, 15 − (10 + 6 + 2) would be −3 and becomes
                ' 0.
                If .Item("DVIG").Total < 0 Then
                    .Item("DVIG").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & T.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' DAUS is read by the IMSS, INFONAVIT and SAR provisions to shorten their day counts, so this
    ''' method must run before them. A nonzero Cap1 or the Capturado flag takes precedence over the
    ''' worker's absence count.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If (.Item("DAUS").Cap1 <> 0) Or .Item("DAUS").Capturado Then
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
    ''' Counts special-permission absences of type 'PE' from the worker's own absence table within
    ''' the period's start and end dates. There is no captured override and no cut-date option.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim dtAusentismos As DataTable
                        Dim filtro As String
                        Dim cta_dias As Integer

                        dtAusentismos = mTRABAJADOR.GetAusentismos
                        ' When the worker returns no table, cta_dias keeps its default of 0, and
                        ' DPE is set to 0.
                        If Not (dtAusentismos Is Nothing) Then

                            ' This filter uses #MM/dd/yyyy# date literals on fecha_ausentismo,
                            ' unlike the text comparisons in the paternity and disability filters.
                            filtro = "(fecha_ausentismo>=#" & Format(.FechaInicial, "MM/dd/yyyy") & "#) AND " &
                            "(fecha_ausentismo<=#" & Format(.FechaFinal, "MM/dd/yyyy") & "#) AND " &
                            "(tipo_ausentismo IN ('PE'))"
                            cta_dias = dtAusentismos.Select(filtro).Length
                        End If

                        mCONCEPTOS.Item("DPE").Total = cta_dias

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's rest days into DDESC with no capture check.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            mCONCEPTOS.Item("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts disability rows of type 'I' for the worker in the cut window unless a value was
    ''' captured. DVIG and the IMSS provision subtract this total.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim num_incapacidad As Integer = 0
                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            Dim FechaInicial, FechaFinal As Date
                            Dim filtro As String

                            ' The parameter is trimmed here, so a padded "A " still selects the
                            ' cut dates.
                            If gPARAMS02.TipoCorteIncapacidades.Trim = "A" Then
                                FechaInicial = .FechaCorteInicial
                                FechaFinal = .FechaCorteFinal
                            Else
                                FechaInicial = mPERIODO.FechaInicial
                                FechaFinal = mPERIODO.FechaFinal
                            End If

                            If (mTRABAJADOR.FechaUltimoMov >= FechaInicial) And (mTRABAJADOR.FechaUltimoMov <= FechaFinal) Then
                                FechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            filtro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='I')"

                            num_incapacidad = gdtINCAPACIDADES.Select(filtro).Length

                            ' For payroll type "1", the count is capped at 6. For example, 9
                            ' matching rows become 6, and 4 rows stay 4.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And num_incapacidad > 6 Then
                                num_incapacidad = 6
                            End If

                            mCONCEPTOS.Item("DINCAP").Cap1 = num_incapacidad
                            mCONCEPTOS.Item("DINCAP").Total = num_incapacidad
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the employer IMSS provision from eight components computed from a daily base, the
    ''' worker's integrated salary, the period days and rates from the newest rate row. It needs
    ''' DAUS, DINCAP, DVIG, DVAC and DPEND first, and it writes PROIV, PROCV and PIMSP.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                Dim dp As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim uma_salario As Double
                Dim uma_salario25 As Double
                Dim uma_salario3 As Double
                Dim rs As DataRow()
                Dim drow As DataRow

                Dim CFP As Double
                Dim CPP As Double
                Dim PDP As Double
                Dim CRPP As Double
                Dim RTP As Double
                Dim IVP As Double
                Dim GUARD As Double
                Dim IVST As Double
                Dim RETIRO As Double
                Dim CVP As Double
                Dim APINF As Double

                ' A base of 100 gives thresholds of 300 and 2500 for the integrated salary.
                uma_salario = IIf(dp.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                uma_salario25 = uma_salario * 25
                uma_salario3 = uma_salario * 3

                ' Keeps rows dated no later than now, newest first, and uses only the first one.
                ' With no rows, every rate stays 0 and every component comes out 0.
                rs = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")

                If rs.Length > 0 Then
                    drow = rs(0)
                    CFP = drow("cfp")
                    CPP = drow("cpp")
                    PDP = drow("pdp")
                    CRPP = drow("crpp")
                    IVP = drow("ivp")
                    GUARD = drow("guard")
                    IVST = drow("ivst")
                    ' These three columns may be null and fall back to 0. The earlier columns are
                    ' read directly.
                    RETIRO = IIf(Not IsDBNull(drow("retiro")), drow("retiro"), 0)
                    CVP = IIf(Not IsDBNull(drow("cvp")), drow("cvp"), 0)
                    APINF = IIf(Not IsDBNull(drow("APINF")), drow("APINF"), 0)
                End If

                Dim dias_ausentismos As Integer = dp.Item("DAUS").Total
                Dim dias_incapacidad As Integer = dp.Item("DINCAP").Total

                ' The risk rate comes from the worker's employer-registration row. A worker with
                ' no row gets a risk rate of 0.
                rs = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")

                If rs.Length > 0 Then
                    drow = rs(0)
                    RTP = drow("RIESGO_TRABAJO")
                Else
                    RTP = 0
                End If

                Dim eym_patronal As Double
                Dim eym_obrera As Double
                Dim pemp As Double
                Dim iv As Double
                Dim rt As Double
                Dim gd As Double
                Dim rf As Double
                Dim acv As Double

                ' The first four components reduce the period days by disability only. The rest
                ' reduce them by both disability and absences.
                eym_patronal = uma_salario * (mPERIODO.Dias - dias_incapacidad) * (CFP / 100)

                ' Only the salary above three times the base is charged. For example, a salary of
                ' 450 with a base of 100, 15 days and a rate of 0.4 gives (450 − 300) × 15 × 0.004
                ' = 9.
                If mTRABAJADOR.SueldoIntegrado > uma_salario3 Then
                    eym_obrera = (mTRABAJADOR.SueldoIntegrado - uma_salario3) * (mPERIODO.Dias - dias_incapacidad) * (CPP / 100)
                Else
                    eym_obrera = 0
                End If

                pemp = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - dias_incapacidad) * (PDP / 100)
                iv = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - dias_incapacidad) * (CRPP / 100)
                ' For example, a salary of 500, 15 days, 1 disability day and 1 absence day give
                ' 13 chargeable days, multiplied by RTP/100.
                rt = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (dias_incapacidad + dias_ausentismos)) * (RTP / 100)

                ' At or above 25 times the base, the salary is replaced by base × IVST. For
                ' example, with a base of 100, any salary of 2500 or more is charged as 100 ×
                ' IVST.
                If mTRABAJADOR.SueldoIntegrado >= uma_salario25 Then
                    gd = uma_salario * IVST * (mPERIODO.Dias - (dias_incapacidad + dias_ausentismos)) * (IVP / 100)
                Else
                    gd = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (dias_incapacidad + dias_ausentismos)) * (IVP / 100)
                End If

                rf = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (dias_incapacidad + dias_ausentismos)) * (GUARD / 100)

                Dim eventualidad As Double

                ' The same threshold applies to acv. eventualidad is based on the paid days (DVIG
                ' + DVAC + DPEND) rather than on the period days.
                If mTRABAJADOR.SueldoIntegrado >= uma_salario25 Then
                    acv = uma_salario * IVST * (mPERIODO.Dias - (dias_incapacidad + dias_ausentismos)) * (CVP / 100)
                    eventualidad = uma_salario * IVST * (dp.Item("DVIG").Total + dp.Item("DVAC").Total + dp.Item("DPEND").Total) * (APINF / 100)
                Else
                    acv = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (dias_incapacidad + dias_ausentismos)) * (CVP / 100)
                    eventualidad = mTRABAJADOR.SueldoIntegrado * IVST * (dp.Item("DVIG").Total + dp.Item("DVAC").Total + dp.Item("DPEND").Total) * (APINF / 100)
                End If

                ' PROIV and PROCV keep gd and acv separately, and PIMSP is the sum of the eight
                ' components.
                dp.Item("PROIV").Total = gd
                dp.Item("PROCV").Total = acv
                dp.Item("PIMSP").Total = eym_patronal + eym_obrera + pemp + iv + rt + gd + rf + acv

            End With
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Multiplies the integrated salary by the period days minus DAUS and by 0.05. For example, 500
    ''' × (15 − 1) × 0.05 = 350. DAUS must be computed first.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim numero As Integer
                    numero = .Item("DAUS").Total
                    .Item("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - numero) * 0.05
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prorates the yearly bonus days from the integration table for the worker's type and service
    ''' year over the paid days, times the daily salary.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim anios_trabajados As Integer
                Dim drow As DataRow()
                Dim valor As Double
                ' DateDiff by year counts calendar-year boundaries, not anniversaries, so one is
                ' taken off while the anniversary is still after the period end.
                anios_trabajados = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                ' This yields the service year in progress: completed years plus one. If the hire
                ' month falls after the period's end month five calendar years later, the result
                ' is 5. If it falls before, the result is 6.
                If DateAdd(DateInterval.Year, anios_trabajados - 1, mTRABAJADOR.FechaIngreso) > mPERIODO.FechaFinal Then anios_trabajados -= 1
                ' The service year is compared as text. With no matching row, valor stays 0 and
                ' PROAG is set to 0.
                drow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & anios_trabajados & "'")

                If drow.Length > 0 Then
                    ' For example, 15 bonus days, 15 paid days and a daily salary of 300 give 15 /
                    ' 365 × 15 × 300 ≈ 184.93.
                    valor = (CInt(drow(0)("dias_aguinaldo")) / 365) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If
                .Item("PROAG").Total = valor

            End With
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the same prorated bonus figure as c_PROAG_PROVISION_AGUINALDO_ but stores it under
    ''' AGUI. It also needs DVIG, DVAC and DPEND first.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim anios_trabajados As Integer
                Dim drow As DataRow()
                Dim valor As Double
                anios_trabajados = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                If DateAdd(DateInterval.Year, anios_trabajados - 1, mTRABAJADOR.FechaIngreso) > mPERIODO.FechaFinal Then anios_trabajados -= 1
                drow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & anios_trabajados & "'")

                If drow.Length > 0 Then
                    valor = (CInt(drow(0)("dias_aguinaldo")) / 365) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If
                .Item("AGUI").Total = valor

            End With
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prorates the table's vacation days for the worker's type and service year over the paid
    ''' days, times the daily salary, and stores the result in PVAC. With no matching row, PVAC is
    ''' set to 0.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim anios_trabajados As Integer
                Dim drow As DataRow()
                Dim valor As Double
                anios_trabajados = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                If DateAdd(DateInterval.Year, anios_trabajados - 1, mTRABAJADOR.FechaIngreso) > mPERIODO.FechaFinal Then anios_trabajados -= 1
                drow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & anios_trabajados & "'")

                If drow.Length > 0 Then
                    ' For example, 12 vacation days, 15 paid days and a salary of 300 give 12 /
                    ' 365 × 15 × 300 ≈ 147.95.
                    valor = (CInt(drow(0)("dias_vacaciones")) / 365) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) *
                    mTRABAJADOR.SueldoDiario
                End If
                .Item("PVAC").Total = valor
            End With
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same proration as the vacation provision, scaled by the table's premium
    ''' percentage, and stores it in PROPV. With no matching row, PROPV is set to 0.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                       ByVal mPERIODO As CLS_PERIODO,
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim anios_trabajados As Integer
                Dim drow As DataRow()
                Dim dias_vacaciones As Integer
                Dim porcentaje_prima As Double
                Dim valor As Double
                anios_trabajados = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                If DateAdd(DateInterval.Year, anios_trabajados - 1, mTRABAJADOR.FechaIngreso) > mPERIODO.FechaFinal Then anios_trabajados -= 1
                drow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & anios_trabajados & "'")

                If drow.Length > 0 Then
                    dias_vacaciones = drow(0)("dias_vacaciones")
                    porcentaje_prima = drow(0)("porcentaje_prima")
                    ' For example, 12 days, 15 paid days, a salary of 300 and a 25 percent premium
                    ' give about 147.95 × 0.25 ≈ 36.99.
                    valor = (dias_vacaciones / 365) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (porcentaje_prima / 100)
                End If

                .Item("PROPV").Total = valor
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Multiplies the integrated salary by the period days minus DAUS and by 0.02. For example, 500
    ''' × 14 × 0.02 = 140. DAUS must be computed first.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim provision_sar As Double
                Dim dias_ausentismos As Integer
                dias_ausentismos = .Item("DAUS").Total
                provision_sar = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - dias_ausentismos)) * 0.02
                .Item("SAR").Total = provision_sar
            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Totals the perception-type concepts into PERC and the adjustment-class perceptions into
    ''' NOGR. It should run after the concepts it sums have their totals.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim concepto As CLS_CONCEPTO
        Try
            ' Both totals are zeroed first, so calling this again recomputes them instead of
            ' adding on top.
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0
            For Each concepto In mCONCEPTOS
                If concepto.TipoConcepto.Trim = "P" And concepto.Totaliza Then
                    mCONCEPTOS.Item("PERC").Total += concepto.Total
                End If
                ' This test ignores Totaliza, so an adjustment perception counts toward NOGR even
                ' when it is left out of PERC.
                If concepto.TipoConcepto.Trim = "P" And concepto.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS.Item("NOGR").Total += concepto.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
End Class
