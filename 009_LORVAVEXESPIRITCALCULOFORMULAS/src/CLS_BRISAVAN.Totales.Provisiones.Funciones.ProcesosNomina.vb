' Computes one worker's payroll and the employer provisions for IMSS, INFONAVIT, the year-end
' bonus, vacations and vacation premium. Every step reads and writes totals of keyed concepts in
' one shared CLS_COLLECTION_CONCEPTOS, so the order of calls decides which values a step can see.
' ProcesarCalculoNomina drives the full run: day counts first, then perceptions, the exempt and
' taxed split, deductions and tax, the receipt sums, and finally the provisions. Each provision
' reads totals such as DINCAP, DVIG, DIAS and DPEND left by earlier steps. Rates come from
' in-memory DataTables, and one value comes from a stored procedure.
Imports System.Data.SqlClient

Partial Public Class CLS_BRISAVAN
    Implements I_FORMULARIO

    ''' <summary>
    ''' Walks every concept and tests its trimmed key with InStr against the configured list. This
    ''' is a substring test, so a key "1" is found inside a list that contains "10".
    ''' </summary>
    Public Function c_IETU(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim()) <> 0 Then
                End If
            Next
        Catch ex As Exception
            ' The error is shown and swallowed, so the calling pipeline goes on to the next step.
            MessageBox.Show("c_IETU() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Estimates the employer IMSS cost for the period from the latest rate row, the worker's risk
    ''' premium and SueldoIntegrado. It stores the IV and CV parts in PROIV and PROCV and the sum of
    ''' eight parts in PIMSP. It needs DINCAP to be filled before it runs.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim dbIMSSROW() As DataRow
        Dim dbIMS As DataRow
        Dim SM As Double
        Dim [TO] As Double
        Dim CuotaF As Double
        Dim GravC As Double
        Dim ApoI As Double
        Dim DiasEnt As Integer
        Dim DiasAus As Integer
        Dim DiasVig As Double
        Dim DiasProp As Integer
        Dim pcfp As Double
        Dim pcpp As Double
        Dim pdp As Double
        Dim pcrpp As Double
        Dim pRP As Double
        Dim pivp As Double
        Dim pguard As Double
        Dim pivst As Double
        Dim pcvp As Double
        Dim papinf As Double

        Dim mfin As Double
        Dim mpf As Double
        Dim mdf As Double
        Dim mcrf As Double
        Dim mcvf As Double
        Dim miv As Double
        Dim mivf As Double
        Dim mpivf As Double
        Dim mguaf As Double
        Dim mpguarf As Double
        Dim mcvpf As Double
        Dim mRP As Double
        Try
            mCON = mCONCEPTOS
            SM = gPARAMS02.SalarioMinimoDf
            ' Two wage thresholds derive from the minimum wage: 25 times for the upper cap and 3
            ' times for the surplus quota. With SM = 100, [TO] = 2500 and GravC = 300.
            [TO] = SM * 25
            GravC = SM * 3
            DiasEnt = mPERIODO.Dias
            'Asignamos porcentajes del IMSS
            dbIMSSROW = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            If dbIMSSROW.Length > 0 Then
                dbIMS = dbIMSSROW(0)
                pcfp = dbIMS.Item("cfp")
                pcpp = dbIMS.Item("cpp")
                pdp = dbIMS.Item("pdp")
                pcrpp = dbIMS.Item("crpp")
                pivp = dbIMS.Item("ivp")
                pguard = dbIMS.Item("guard")
                pivst = dbIMS.Item("ivst")
                ' Only retiro, cvp and APINF are guarded against DBNull and fall back to 0. A
                ' DBNull in the other columns throws, the catch runs, and PIMSP keeps its prior
                ' value.
                Dim pretiro As Double = IIf(IsDBNull(dbIMS.Item("retiro")) = False,
                                        dbIMS.Item("retiro"), 0)
                pcvp = IIf(IsDBNull(dbIMS.Item("cvp")) = False,
                                        dbIMS.Item("cvp"), 0)
                papinf = IIf(IsDBNull(dbIMS.Item("APINF")) = False,
                                        dbIMS.Item("APINF"), 0)
            End If

            ' DiasProp stays 0, so every (DiasAus + DiasProp) below equals DiasAus.
            DiasProp = 0
            ' Only incapacity days from the DINCAP concept are subtracted from the period days.
            ' DAUS absence days are not used here.
            DiasAus = mCON("DINCAP").Total
            ' The risk-of-work percentage is looked up per worker. A worker with no row gets 0,
            ' which zeroes mcvf.
            dbIMSSROW = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If dbIMSSROW.Length > 0 Then
                dbIMS = dbIMSSROW(0)
                pRP = dbIMS.Item("RIESGO_TRABAJO")
            Else
                pRP = 0
            End If

            ' The fixed quota is on the minimum wage, not the worker's salary. SM 100, 15 period
            ' days, 2 incapacity days and cfp 20.4 give 100 * 13 * 0.204 = 265.2.
            mfin = SM * (DiasEnt - DiasAus) * (pcfp / 100)

            ' Only the part of the integrated salary above 3 minimum wages is charged. SDI 500
            ' with GravC 300, 13 days and cpp 1.1 gives 200 * 13 * 0.011 = 28.6.
            If mTRABAJADOR.SueldoIntegrado > GravC Then
                mpf = (mTRABAJADOR.SueldoIntegrado - GravC) * (DiasEnt - DiasAus) * (pcpp / 100)
            Else
                mpf = 0
            End If

            mdf = mTRABAJADOR.SueldoIntegrado * (DiasEnt - DiasAus) * (pdp / 100)
            mcrf = mTRABAJADOR.SueldoIntegrado * (DiasEnt - DiasAus) * (pcrpp / 100)
            mcvf = mTRABAJADOR.SueldoIntegrado * (DiasEnt - (DiasAus + DiasProp)) * (pRP / 100)

            ' At or above 25 minimum wages the base becomes SM * pivst rather than the salary. For
            ' example, SM 100 and pivst 25 give a base of 2500 even when SDI is 3000.
            If mTRABAJADOR.SueldoIntegrado >= [TO] Then
                mivf = SM * pivst * (DiasEnt - (DiasAus + DiasProp)) * (pivp / 100)
            Else
                mivf = mTRABAJADOR.SueldoIntegrado * (DiasEnt - (DiasAus + DiasProp)) * (pivp / 100)
            End If
            mguaf = mTRABAJADOR.SueldoIntegrado * (DiasEnt - (DiasAus + DiasProp)) * (pguard / 100)
            ' The same cap test is applied to the cvp and APINF parts.
            If mTRABAJADOR.SueldoIntegrado >= [TO] Then
                mpivf = SM * pivst * (DiasEnt - (DiasAus + DiasProp)) * (pcvp / 100)
                ' This part counts days as DVIG + DIAS + DPEND instead of period days minus
                ' incapacity.
                mpguarf = SM * pivst * (mCON("DVIG").Total + mCON("DIAS").Total + mCON("DPEND").Total) * (papinf / 100)
            Else
                mpivf = (mTRABAJADOR.SueldoIntegrado) * (DiasEnt - (DiasAus + DiasProp)) * (pcvp / 100)
                mpguarf = (mTRABAJADOR.SueldoIntegrado) * (mCON("DVIG").Total + mCON("DIAS").Total + mCON("DPEND").Total) * (papinf / 100)
            End If

            ' PROIV and PROCV hold their subtotals apart from the combined PIMSP figure.
            mCON("PROIV").Total = mivf
            mCON("PROCV").Total = mpivf

            mCON("PIMSP").Total = mfin + mpf + mdf + mcrf + mcvf + mivf + mguaf + mpivf
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " + ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' The INFONAVIT provision is 5% of SueldoIntegrado over all period days. Because DiasAus is
    ''' fixed at 0, no days are deducted: SDI 400 for 15 days gives 400 * 15 * 0.05 = 300.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim DiasEnt As Integer
            Dim DiasAus As Integer

            mCON = mCONCEPTOS
            DiasEnt = mPERIODO.Dias
            DiasAus = 0
            mCON("PINFP").Total = (mTRABAJADOR.SueldoIntegrado) * (DiasEnt - (DiasAus)) * 0.05
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Provisions the year-end bonus as the share of that bonus earned by the days paid in this
    ''' period.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim dbFACTOR() As DataRow
            Dim mfact As DataRow
            Dim mANOS As Integer
            Dim maguia As Double = 0
            Dim maguiad, pagaguia As Double
            Dim mcredito As String
            Dim mpropdom As Double
            Dim direccionimss As String
            Dim SM As Double
            Dim diasperiodo As Double

            mCON = mCONCEPTOS
            ' Seniority counts completed anniversaries up to the period end, and the +1 makes the
            ' first year 1. A hire in December with a period ending the next January counts as 1.
            mANOS = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' Looks up the integration factor by worker type and seniority, with antiguedad
            ' compared as a quoted literal. Only the first match is used.
            dbFACTOR = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANOS & "'")

            If dbFACTOR.Length > 0 Then
                mfact = dbFACTOR(0)
                ' Bonus days per year are spread over 365 and applied to the paid days DVIG + DIAS
                ' + DPEND at SueldoDiario. With 15 bonus days, 15 paid days and SD 200, this gives
                ' 15 / 365 * 15 * 200 ≈ 123.29.
                maguia = (CInt(mfact.Item("dias_aguinaldo")) / 365) * (mCON("DVIG").Total + mCON("DIAS").Total + mCON("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            ' PROAG is written even when no factor row matched, which resets it to 0.
            mCON("PROAG").Total = maguia
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Provisions the vacation premium from the factor row's vacation days and premium percentage,
    ''' pro-rated over the paid days.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim dbFACTOR() As DataRow
            Dim mfact As DataRow
            Dim mANOS As Integer
            Dim maguia As Double = 0
            Dim maguiad As Double, pagaguia As Integer, pprima As Double
            Dim mcredito As String
            Dim mpropdom As Double
            Dim direccionimss As String
            Dim SM As Double
            Dim diasperiodo As Double

            mCON = mCONCEPTOS
            ' Uses the same seniority count and factor lookup as the bonus provision. Without a
            ' row for that exact seniority, the result is 0.
            mANOS = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            dbFACTOR = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANOS & "'")
            If dbFACTOR.Length > 0 Then
                mfact = dbFACTOR(0)
                ' pagaguia is an Integer here, so a fractional dias_vacaciones value is rounded on
                ' assignment.
                pagaguia = mfact.Item("dias_vacaciones")
                pprima = mfact.Item("porcentaje_prima")
                ' With 12 vacation days, 15 paid days, SD 200 and a 25% premium, this gives 12 /
                ' 365 * 15 * 200 * 0.25 ≈ 24.66.
                maguia = (pagaguia / 365) * (mCON("DVIG").Total + mCON("DIAS").Total + mCON("DPEND").Total) * mTRABAJADOR.SueldoDiario * (pprima / 100)
            End If
            mCON("PROPV").Total = maguia
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Provisions vacation pay itself: the premium formula without the percentage.
    ''' </summary>
    Public Function c_PROVAC_PROVISION_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim dbFACTOR() As DataRow
            Dim mfact As DataRow
            Dim mANOS As Integer
            Dim maguia As Double = 0
            Dim maguiad As Double, pagaguia As Integer
            Dim mcredito As String
            Dim mpropdom As Double
            Dim direccionimss As String
            Dim SM As Double
            Dim diasperiodo As Double

            mCON = mCONCEPTOS
            mANOS = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            dbFACTOR = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANOS & "'")
            If dbFACTOR.Length > 0 Then
                mfact = dbFACTOR(0)
                pagaguia = mfact.Item("dias_vacaciones")
                ' With the same figures as the premium example, this gives 12 / 365 * 15 * 200 ≈
                ' 98.63.
                maguia = (pagaguia / 365) * (mCON("DVIG").Total + mCON("DIAS").Total + mCON("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            mCON("PROVAC").Total = maguia
        Catch ex As Exception
            MessageBox.Show("c_PROVAC_PROVISION_VACACIONES_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds a concept's taxable part (Total minus Exento) to bucket PGR1, PGR2 or PGR3 according to
    ''' its regulation code 80, 86 or 79. Other codes add nothing. The buckets accumulate with +=,
    ''' so each concept should pass through once per calculation.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(mCONCEPTO As CLS_CONCEPTO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86
                    mCONCEPTOS("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79
                    mCONCEPTOS("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sets deduction totals before tax is computed. A captured deduction takes the first nonzero
    ''' of Cap1, Cap2 and Cap3, so Cap1 0, Cap2 50 and Cap3 80 yield 50, and all zero yields 0. An
    ''' uncaptured deduction that carries a balance is handed to fnCALCULaSALDoCONCEPTo only when
    ''' AplicaSaldos is True.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                             AplicaSaldos As Boolean, Operacion As String)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            For Each mCONCEPTO In mCONCEPTOS
                ' Trimming and upper-casing make " d" and "D " match as deductions. Concepts of
                ' other types are left untouched.
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    If mCONCEPTO.Capturado = True Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    Else
                        If AplicaSaldos Then
                            If mCONCEPTO.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Deductions carry no exempt or taxed split, so both are reset whichever
                    ' branch ran.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs sp_CAL_Get_No_Prima_ for the worker and returns cap1 from the first row. If there are
    ''' no rows it returns 0, and after an error it returns Nothing because the return value is
    ''' never assigned.
    ''' </summary>
    Public Function Get_No_Primas_(clave_trabajador As String)
        Dim dtTRIESGOS As New DataTable
        Dim mNoPrimas As Double
        Try
            ' The Using block disposes the connection even when Fill throws.
            Using cnnSIST As New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnnSIST.Open()
            Dim cmdSIST As New SqlCommand
            cmdSIST.Connection = cnnSIST
            cmdSIST.CommandTimeout = 30000
            cmdSIST.CommandType = CommandType.StoredProcedure
            cmdSIST.CommandText = "sp_CAL_Get_No_Prima_"
            cmdSIST.Parameters.Add("@clave_trabajador", clave_trabajador)
            Dim DA As New SqlDataAdapter(cmdSIST)
            DA.Fill(dtTRIESGOS)
            If (dtTRIESGOS.Rows.Count > 0) Then
                mNoPrimas = dtTRIESGOS.Rows(0)("cap1")
            End If
            Get_No_Primas_ = mNoPrimas
            End Using
        Catch ex As Exception
            MessageBox.Show("Get_No_Primas_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the full pay calculation for a worker flagged CalcularNomina. Other workers go to
    ''' c_NO_CALCULADO_INCAPACITADO. The provision steps at the end read DINCAP, DVIG, DIAS and
    ''' DPEND, so the day-count steps must stay ahead of them.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
                                     mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try
            If (mTRABAJADOR.CalcularNomina = True) Then

                'Procesamos percepciones
                c_DIAS_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DINCAP_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Each perception routine sets its own concept total in the shared collection.
                p_01_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_03_COMISIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_04_BONO_COEJ_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_05_DIAS_PENDIENTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                p_12_CUARTOS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_13_INCENTIVOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_16A_COMPENSACION_POR_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_22_RECONOCIMIENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_24_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_25_GARANTIA_COMPENSAT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                p_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The perception sum is computed here, before the exempt and taxed split. It is
                ' computed again after the deductions so the receipt reflects any later changes.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'Procesamos exentos
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'Reglamento grv
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Captured deductions and balance-driven deductions are settled here, with
                ' operation "N", before the tax steps below.
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                ' Tax table code "99" selects d_51_ISPT_, which also receives the annual concepts.
                ' Any other code uses the table-based routine.
                If mPERIODO.Tabla_Ispt.Trim = "99" Then d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES) _
                    Else d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_51C_ISR_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The annual tax adjustment runs after the period tax, so it sees this period's
                ' ISPT.
                d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                d_52_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_53_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_54_COMEDOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_56_CUOTA_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_60_PRESTAMO_CAJA_CHICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_61_SEGURO_DE_VIDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_62_CAJA_DE_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                d_63_PRESTAMO_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_64_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_65_CREDITO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65A_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                d_65B_AJUSTE_CREDITO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_69_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_70_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_72_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_73_TARJETA_SALUD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_74_AJUSTE_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_75_AJUSTE_CRED_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_76_SEGURO_VIDA_ZURICH_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_77_GASTOS_FUNERARIOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_80_FINIQUITOS_PAGADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                'Calculamos la suma de percepciones
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'Calculamos la suma de deducciones
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'Asignamos volumenes al recibo
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The provisions run after the perception and deduction sums, so they are not
                ' counted in those totals.
                c_IETU(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PROAG_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PROVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                ' For a worker not flagged for calculation, only the not-calculated routine runs.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.ProcesarCalculo : " + ex.Message)
            ' The rethrow passes the failure to the caller after it is shown, unlike the single
            ' steps, which swallow their errors.
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Computes only the year-end bonus: it sums, splits and taxes that bonus through the
    ''' regulation-86 routine, then applies the annual adjustment and builds the receipt totals.
    ''' None of the provisions run in this path.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
                                     mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try
            If (mTRABAJADOR.CalcularNomina = True) Then

                'Percepciones
                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'Procesamos exentos
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'Procesamos gravados
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'Deducciones
                d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                'Calculamos la suma de percepciones
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'Calculamos la suma de deducciones
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'Asignamos volumenes al recibo
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_BRISAVAN.ProcesarCalculoAguinaldo : " + ex.Message)
            Throw
        End Try
    End Sub

    Public Sub ProcesarCalculoFondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
                                     mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro

    End Sub
End Class
