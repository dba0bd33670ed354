' Computes per-worker payroll totals and employer provisions by reading and writing the Total of
' concepts in a CLS_COLLECTION_CONCEPTOS, each method of the partial CLS_VELNENEX taking the same
' worker, period and concepts arguments. The provision methods combine the worker's salaries and
' the period's days with rates from the global tables dbPORCIMSS, gdtREgPATRONALES and
' dbTIPOSINTEGRACION, reading day concepts such as DAUS, DINCAP, DVIG, DVAC and DPEND that must
' already be totaled. The summary methods build PERC, NOGR and DEDU from the other concepts, and
' the payment methods split the net PERC minus DEDU into CHEQ, TARJ, TOTA or CHEQ1 by payment
' type, so they must run after PERC and DEDU. EXEN must be summed before c_EXEN_DEDUCIBLE_ splits
' it. Every method catches its own exceptions and shows them in a message box, and none returns a
' value, so results exist only in the concept totals.
Imports System.Data
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_CALCULO
Imports LORVAVEX.ESPIRIT.MOD_FORMULAS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_CRI
Imports System.Resources

Partial Public Class CLS_VELNENEX
    Implements I_FORMULARIO


#Region "PLANTILLAS_TOTALES_NOMINA"
    'AGREGADA 28 JULIO 2014
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS

                    Dim SMG As Double
                    ' The base wage is UMA_Diario when PIMSP's AplicaUma is exactly "SI" and
                    ' SalarioMinimoDf otherwise; both caps scale from it, so a base of 100 gives
                    ' Tope3 300 and Tope25 2500.
                    SMG = IIf(mCONCEPTOS.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim Tope3 As Double
                    Dim Tope25 As Double
                    Tope25 = SMG * 25.0
                    Tope3 = SMG * 3.0


                    Dim mCFP As Double 'CUOTA FIJA PATRONAL
                    Dim mCPP As Double 'CUOTA PORCENTUAL PATRONAL
                    Dim mPDP As Double 'PRESTAMOS EN DINERO PATRONAL
                    Dim mCRPP As Double 'CESANTE Y VEJ. PATRONAL
                    Dim mRP As Double 'RIESGOS DE TRABAJO PATRONAL
                    Dim mIVP As Double 'INVALIDEZ Y VIDA PATRONAL
                    Dim mGuard As Double 'GUARDERIAS PATRONAL
                    Dim mIVST As Double 'INFONAVIT
                    Dim mRetiro As Double 'RETIRO
                    Dim mCEV As Double 'CUOTA ENFERMEDAD MATERNIDAD 1 VEZ
                    Dim mAPINF As Double 'APORTACION PATRONAL INFONAVIT

                    'Obtener conceptos
                    Dim dr() As DataRow
                    Dim dr1 As DataRow
                    ' Rates come from the latest dbPORCIMSS row dated on or before the period's
                    ' final date, so recalculating an old period uses the rates valid for it.
                    ' With no row, every rate stays 0 and all IMSS provisions are 0.
                    dr = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")

                    ' Only the first row of the date-descending selection is used. cfp through
                    ' ivst are read without a null check, so a null there throws and leaves every
                    ' IMSS total unchanged, while retiro, cvp and APINF fall back to 0.
                    If dr.Length > 0 Then
                        dr1 = dr(0)

                        mCFP = dr1.Item("cfp")
                        mCPP = dr1.Item("cpp")
                        mPDP = dr1.Item("pdp")
                        mCRPP = dr1.Item("crpp")
                        mIVP = dr1.Item("ivp")
                        mGuard = dr1.Item("guard")
                        mIVST = dr1.Item("ivst")
                        mRetiro = IIf(Not IsDBNull(dr1.Item("retiro")), dr1.Item("retiro"), 0)
                        mCEV = IIf(Not IsDBNull(dr1.Item("cvp")), dr1.Item("cvp"), 0)
                        mAPINF = IIf(Not IsDBNull(dr1.Item("APINF")), dr1.Item("APINF"), 0)
                    End If

                    ' Both day counts are concept totals computed earlier; assigning them to
                    ' Integer rounds any fractional total to a whole day. DINCAP is subtracted
                    ' from every component below, DAUS only from the risk, invalidity, nursery and
                    ' EVM components.
                    Dim mDiasAusentismoIncapacidad As Integer = .Item("DAUS").Total 'DIAS CON FALTA(DCF) O DIAS FALTA
                    Dim mDiasIncapacidad As Integer = .Item("DINCAP").Total 'DFJ

                    '****************RIESGOS POR TRABAJO PATRONALES*************************
                    'Buscar el porcentaje de factor de riesgo de la empresa
                    Dim mFactorRiesgoTrbajo As Double
                    ' The first row matching the worker's key gives the work-risk percentage; a
                    ' worker with no row gets 0 and so a zero risk provision.
                    dr = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTrabajador.Clave & "'")
                    If dr.Length > 0 Then
                        dr1 = dr(0)

                        mFactorRiesgoTrbajo = dr1.Item("RIESGO_TRABAJO")

                    Else
                        mFactorRiesgoTrbajo = 0
                    End If
                    'Estas percepciones se devengan de lunes a sábado. 
                    'Por lo que los días serán iguales a los días de duración del periodo
                    'multiplico por el SMG
                    'resta los días con falta y con falta justificada
                    Dim PROVISION_CUOTA_FIJA_CF As Double = SMG * (mPERIODO.Dias - mDiasIncapacidad) * (mCFP / 100)

                    ' Only the part of SueldoIntegrado above Tope3 is charged, and only when
                    ' strictly above it: SueldoIntegrado 500, Tope3 300, 15 period days, 2
                    ' incapacity days and cpp 1.1 give 200 × 13 × 0.011 = 28.6. The fixed fee
                    ' above uses the same 13 days on the base wage instead.
                    Dim PROVISION_EXEDENTE_CE As Double
                    If mTrabajador.SueldoIntegrado > Tope3 Then
                        PROVISION_EXEDENTE_CE = (mTrabajador.SueldoIntegrado - Tope3) * (mPERIODO.Dias - mDiasIncapacidad) * (mCPP / 100)
                    Else
                        PROVISION_EXEDENTE_CE = 0
                    End If

                    ' The loan and cesantía components take the full SueldoIntegrado, uncapped,
                    ' over the days net of incapacity only.
                    Dim PROVISION_PRESTANMOS_PD As Double = mTrabajador.SueldoIntegrado * (mPERIODO.Dias - mDiasIncapacidad) * (mPDP / 100)

                    Dim PROVISION_CESANTIA_VEJEZ_CP As Double = mTrabajador.SueldoIntegrado * (mPERIODO.Dias - mDiasIncapacidad) * (mCRPP / 100)


                    ' From here the days drop both incapacity and absence: 15 period days with 2
                    ' DINCAP and 1 DAUS leave 12. When the two together exceed Dias the day
                    ' factor, and so the component, is negative.
                    Dim PROVISION_RIESGO_TRABAJO_RP As Double = mTrabajador.SueldoIntegrado * (mPERIODO.Dias - (mDiasIncapacidad + mDiasAusentismoIncapacidad)) * (mFactorRiesgoTrbajo / 100)

                    Dim PROVISION_INVALIDEZ_VIDA_IV As Double
                    ' Unlike the excess test this uses >=, so a salary exactly equal to Tope25
                    ' already takes this branch, whose base is SMG multiplied by the ivst rate
                    ' value instead of the worker's salary.
                    If mTrabajador.SueldoIntegrado >= Tope25 Then
                        PROVISION_INVALIDEZ_VIDA_IV = SMG * mIVST * (mPERIODO.Dias - (mDiasIncapacidad + mDiasAusentismoIncapacidad)) * (mIVP / 100)
                    Else
                        PROVISION_INVALIDEZ_VIDA_IV = ((mTrabajador.SueldoIntegrado) * (mPERIODO.Dias - (mDiasIncapacidad + mDiasAusentismoIncapacidad)) * (mIVP / 100))
                    End If

                    Dim PROVISION_GUARDERIA_RS As Double = mTrabajador.SueldoIntegrado * (mPERIODO.Dias - (mDiasIncapacidad + mDiasAusentismoIncapacidad)) * (mGuard / 100)

                    ' EVM follows the same Tope25 test and base switch as invalidity, using the
                    ' cvp rate.
                    Dim PROVISION_CUOTA_EVM As Double
                    If mTrabajador.SueldoIntegrado >= Tope25 Then
                        PROVISION_CUOTA_EVM = SMG * mIVST * (mPERIODO.Dias - (mDiasIncapacidad + mDiasAusentismoIncapacidad)) * (mCEV / 100)
                        Dim VIG As Double = .Item("DVIG").Total
                        Dim VAC As Double = .Item("DVAC").Total
                        Dim PEN As Double = .Item("DPEND").Total
                        Dim VALIMSS As Double = (mAPINF / 100)
                    Else
                        PROVISION_CUOTA_EVM = mTrabajador.SueldoIntegrado * (mPERIODO.Dias - (mDiasIncapacidad + mDiasAusentismoIncapacidad)) * (mCEV / 100)
                        Dim AEV2 As Double = mTrabajador.SueldoIntegrado
                        Dim AEV3 As Double = .Item("DVIG").Total
                        Dim AEV4 As Double = .Item("DVAC").Total
                        Dim AEV5 As Double = .Item("DPEND").Total
                        Dim AEV6 As Double = (mAPINF / 100)
                    End If

                    'Guardar en los conceptos correspondientes
                    .Item("PROIV").Total = PROVISION_INVALIDEZ_VIDA_IV
                    ' PROIV and PROCV keep their own components, and PIMSP receives the sum of all
                    ' eight, so those two amounts appear both separately and inside PIMSP.
                    .Item("PROCV").Total = PROVISION_CUOTA_EVM
                    .Item("PIMSP").Total = PROVISION_CUOTA_FIJA_CF + PROVISION_EXEDENTE_CE + _
                                                  PROVISION_PRESTANMOS_PD + PROVISION_CESANTIA_VEJEZ_CP + _
                                                  PROVISION_RIESGO_TRABAJO_RP + PROVISION_INVALIDEZ_VIDA_IV + _
                                                  PROVISION_GUARDERIA_RS + PROVISION_CUOTA_EVM

                End With
            End With
        Catch ex As Exception
            ' The three writes come last, so any earlier failure, such as a missing concept key,
            ' shows the message and leaves PROIV, PROCV and PIMSP at their previous values.
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    'AGREGADO 28 JULIO 2014
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    Dim DiasAusentismoInc As Integer = .Item("DAUS").Total
                    ' Five percent of SueldoIntegrado over the period days net of DAUS, with
                    ' incapacity days not subtracted: 500 × (15 − 1) × 0.05 = 350. The unqualified
                    ' .Item calls bind to the inner With, the concept collection.
                    .Item("PINFP").Total = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - DiasAusentismoInc)) * 0.05
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prorates the yearly bonus days from the worker-type and seniority row over 365 and charges
    ''' them for the period's DVIG, DVAC and DPEND days at SueldoDiario.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim DiasPrimerAno As Integer = 365
                ' Completed years of service are counted, and the +1 gives the current year of
                ' service. A first-year worker looks up antiguedad 1.
                Dim anos As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal)
                anos = anos + 1
                Dim aguiProv As Double


                Dim dr() As DataRow
                ' The row is matched on the trimmed worker type and on antiguedad compared with
                ' the year number as quoted text; if several rows match, the first is used.
                dr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & anos & "'")
                If dr.Length > 0 Then

                    ' With 15 bonus days, 15 counted days and SueldoDiario 300: 15 / 365 × 15 ×
                    ' 300 ≈ 184.93. The division is floating-point, so the proration is not
                    ' truncated.
                    aguiProv = (CInt(dr(0).Item("dias_aguinaldo")) / DiasPrimerAno) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * (mTRABAJADOR.SueldoDiario)

                End If
                ' With no matching row aguiProv keeps its default 0, so PROAG is overwritten with
                ' 0 rather than left as it was.
                .Item("PROAG").Total = aguiProv

            End With

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same lookup and formula as c_PROAG_PROVISION_AGUINALDO_, written into AGUI instead of PROAG,
    ''' so running both puts equal amounts in the two concepts.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim DiasPrimerAno As Integer = 365
                Dim anos As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal)
                anos = anos + 1
                Dim aguiProv As Double

                Dim dr() As DataRow
                dr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & anos & "'")
                If dr.Length > 0 Then
                    aguiProv = (CInt(dr(0).Item("dias_aguinaldo")) / DiasPrimerAno) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * (mTRABAJADOR.SueldoDiario)
                End If

                .Item("AGUI").Total = aguiProv

            End With

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prorates dias_vacaciones the same way as the aguinaldo provision; a missing seniority row
    ''' writes 0 to PVAC.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim DiasPrimerAno As Integer = 365
                Dim anos As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal)
                anos = anos + 1
                Dim vacaProv As Double

                Dim dr() As DataRow
                dr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & anos & "'")
                If dr.Length > 0 Then
                    vacaProv = (CInt(dr(0).Item("dias_vacaciones")) / DiasPrimerAno) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * (mTRABAJADOR.SueldoDiario)
                End If

                .Item("PVAC").Total = vacaProv

            End With

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try

    End Function

    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim DiasPrimerAno As Integer = 365
                Dim anos As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal)
                anos = anos + 1
                Dim provPV As Double
                Dim dr() As DataRow
                dr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & anos & "'")
                If dr.Length > 0 Then
                    ' dias_vacaciones is held as an Integer, so a fractional table value is
                    ' rounded before the proration.
                    Dim DiasVac As Integer = dr(0).Item("dias_vacaciones")
                    Dim PPV As Double = dr(0).Item("porcentaje_prima")
                    ' The vacation provision is scaled by porcentaje_prima as a percentage: 12
                    ' vacation days, 15 counted days, SueldoDiario 300 and a prima of 25 give 12 /
                    ' 365 × 15 × 300 × 0.25 ≈ 36.99.
                    provPV = ((DiasVac / DiasPrimerAno) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * (mTRABAJADOR.SueldoDiario)) * (PPV / 100)
                End If
                .Item("PROPV").Total = provPV

            End With
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try

    End Function


    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim DiasAusentismoInc As Integer = .Item("DAUS").Total
                ' Two percent of SueldoIntegrado over the days net of DAUS only: 500 × 14 × 0.02 =
                ' 140.
                .Item("SAR").Total = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - DiasAusentismoInc)) * 0.02

            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' Both sums are reset first because they are built with +=; without this a second run
            ' in the same calculation would add onto the previous totals.
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0
            For Each Concepto As CLS_CONCEPTO In mCONCEPTOS
                ' PERC takes every perception flagged Totaliza, while NOGR takes adjustment-class
                ' perceptions whether or not they totalize, so an adjustment can count in both.
                ' Type and class comparisons are case-sensitive after trimming.
                If Concepto.TipoConcepto.Trim = "P" And Concepto.Totaliza Then mCONCEPTOS.Item("PERC").Total += Concepto.Total
                If Concepto.TipoConcepto.Trim = "P" And Concepto.ClaseCon.Trim = "AJUSTE" Then mCONCEPTOS.Item("NOGR").Total += Concepto.Total

            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try

    End Function

    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Reset before summing so repeated runs do not accumulate; only deductions flagged
            ' Totaliza count.
            mCONCEPTOS.Item("DEDU").Total = 0
            For Each Concepto As CLS_CONCEPTO In mCONCEPTOS
                If Concepto.TipoConcepto.Trim = "D" And Concepto.Totaliza Then mCONCEPTOS.Item("DEDU").Total += Concepto.Total
            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try

    End Function


    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim dt As New DataTable
            With mCONCEPTOS
                ' A captured CHEQ takes the first nonzero of Cap1, Cap2 and Cap3; when all three
                ' are 0 the last branch writes Cap1, so the total becomes 0.
                If .Item("CHEQ").Capturado Then
                    'set 1
                    If .Item("CHEQ").Cap1 <> 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap1
                        'Set 2
                    ElseIf .Item("CHEQ").Cap2 <> 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap2
                        'Set 3
                    ElseIf .Item("CHEQ").Cap3 <> 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap3
                        'inicializando 
                    ElseIf .Item("CHEQ").Cap1 = 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap1

                    End If
                Else
                    ' Without a captured amount only card and check payers are computed, matched
                    ' case-insensitively after trimming; any other payment type leaves CHEQ as it
                    ' was.
                    If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                        If mPERIODO.IsPtu Then

                            Dim QUERY As String
                            ' In a PTU period the worker's dbENC77 row with cve343 equal to 'NO'
                            ' is looked up, the worker key being passed as the @CLAVE parameter.
                            QUERY = "SELECT RTRIM(" + "T." + "cve343" + ") FROM dbENC77 T WHERE(T.cve107 =" + "@CLAVE" + ")" + " and " + "(T.cve343 = 'NO')"
                            Dim CON As New SqlConnection(gCONFIG.CONN_STRING_SIST)
                            Dim CMD As New SqlCommand
                            Dim da As New SqlDataAdapter(CMD)
                            Try
                                CON.Open()

                                CMD.Connection = CON
                                CMD.CommandTimeout = 180
                                CMD.CommandType = CommandType.Text
                                CMD.CommandText = QUERY
                                CMD.Parameters.AddWithValue("@CLAVE", mTRABAJADOR.Clave.Trim)

                                da.Fill(dt)
                                ' Exactly one matching row sends the net PERC minus DEDU to TOTA
                                ' and leaves CHEQ untouched; no row, or more than one, puts it in
                                ' CHEQ. PERC 5000 and DEDU 1200 give a net of 3800.
                                If dt.Rows.Count = 1 Then
                                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                                Else
                                    .Item("CHEQ").Total = .Item("PERC").Total - .Item("DEDU").Total
                                End If
                            Finally
                                ' The Finally closes and disposes the connection and command even
                                ' when the query throws; the exception still reaches the outer
                                ' Catch, so CHEQ and TOTA keep their prior values.
                                CON.Close()
                                CMD.Dispose()
                                dt.Dispose()
                                da.Dispose()
                                CON.Dispose()
                            End Try
                        Else
                            ' Outside PTU periods card and check payers get the net in CHEQ.
                            .Item("CHEQ").Total = .Item("PERC").Total - .Item("DEDU").Total
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            ' For card and check payers CHEQ1 is PERC minus concepts 51, 59, 65 and REDO, not
            ' minus DEDU; other payment types leave CHEQ1 unchanged, and a missing key among those
            ' five throws to the Catch.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then mCONCEPTOS.Item("CHEQ1").Total = mCONCEPTOS.Item("PERC").Total - (mCONCEPTOS.Item("51").Total + mCONCEPTOS.Item("59").Total + mCONCEPTOS.Item("65").Total + mCONCEPTOS.Item("REDO").Total)
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' A captured TOTA wins, with the same first-nonzero rule as CHEQ.
                If .Item("TOTA").Capturado Then
                    'set 1
                    If .Item("TOTA").Cap1 <> 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap1
                        'Set 2
                    ElseIf .Item("TOTA").Cap2 <> 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap2
                        'Set 3
                    ElseIf .Item("TOTA").Cap3 <> 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap3
                        'inicializando 
                    ElseIf .Item("TOTA").Cap1 = 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap1

                    End If
                Else
                    ' Only cash payers get the net here; for card or check payers TOTA keeps
                    ' whatever c_CHEQ_NOMINA_ELECTRONICA_ put there in a PTU period.
                    If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then mCONCEPTOS.Item("TOTA").Total = mCONCEPTOS.Item("PERC").Total - mCONCEPTOS.Item("DEDU").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' This split ignores captured amounts: all three outputs are zeroed and the net goes into
    ''' exactly one, TARJ for card, CHEQ for check, TOTA for cash; an unrecognized payment type
    ''' leaves all three at 0.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                Dim NETA As Double = .Item("PERC").Total - .Item("DEDU").Total
                .Item("CHEQ").Total = 0.0#
                .Item("TOTA").Total = 0.0#
                .Item("TARJ").Total = 0.0#
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = NETA
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = NETA
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = NETA
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conc As CLS_CONCEPTO
            Dim ExeT As Double = 0

            For Each Conc In mCONCEPTOS
                ' Exempt amounts are summed from every perception with a nonzero total, regardless
                ' of Totaliza, so EXEN can include perceptions that PERC leaves out.
                If Conc.TipoConcepto.Trim = "P" And Conc.Total <> 0 Then
                    ExeT += Conc.Exento
                End If
            Next
            mCONCEPTOS.Item("EXEN").Total = ExeT

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' With a zero factor EXDED and EXNDE are not written and keep earlier values.
                ' Otherwise the factor is a percentage: EXEN 1000 with factor 53 gives EXDED 530
                ' and EXNDE 470, which add back to EXEN.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim FactorS As Double = gPARAMS02.FactorSubcidio / 100
                    Dim EXED As Double = .Item("EXEN").Total * FactorS
                    Dim EXNODE As Double = .Item("EXEN").Total - EXED
                    .Item("EXDED").Total = EXED
                    .Item("EXNDE").Total = EXNODE

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try

    End Function

    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The taxable-perception work is done by GENERA_PERCEPCION_GRAVADA_; this wrapper only
            ' turns its exceptions into a message.
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conc As CLS_CONCEPTO
            ' Reset before the += loop so reruns do not accumulate.
            mCONCEPTOS.Item("2%SN").Total = 0
            Dim Texto As String

            For Each Conc In mCONCEPTOS
                ' With Conceptos2pSn "1, 2,10," the spaces are removed and the search string is
                ' ",1,2,10,"; concept 1 looks for ",1," and matches, while concept 0 looks for
                ' ",0," and does not. The four tests use And, so all are evaluated, and InStr's
                ' position combined bitwise with the Booleans stays nonzero only when every test
                ' holds.
                Texto = Conc.Clave.Trim & ","
                ' This is a substring search for the key followed by a comma, so every key in the
                ' list needs a trailing comma. A leading comma is added to both, so only whole
                ' keys match. InStr's position is nonzero on a match.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & Texto) And Conc.TipoConcepto.Trim = "P" And Conc.Total <> 0 And Conc.Totaliza Then
                    ' _2PorcientoSobreNomina is multiplied directly, not divided by 100 like the
                    ' rates elsewhere in this file: a parameter of 0.02 adds 20 for a 1000
                    ' perception.
                    mCONCEPTOS.Item("2%SN").Total += (Conc.Total * gPARAMS02._2PorcientoSobreNomina)
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try

    End Function

#End Region


End Class
