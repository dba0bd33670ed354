' Computes one worker's payroll concepts for one period. It covers employer provisions (the
' components summed into PIMSP, PINFP, SAR, year-end bonus, vacation and vacation premium), the
' PERC and DEDU totals, net pay routed by payment type, exempt amounts and a percentage over
' listed concepts. Every method reads from and writes into the shared CLS_COLLECTION_CONCEPTOS by
' key, so earlier results feed later ones: PERC and DEDU must be filled before the net-pay
' methods, and EXEN before c_EXEN_DEDUCIBLE_. Rates come from the global tables dbPORCIMSS,
' gdtREgPATRONALES and dbTIPOSINTEGRACION and from gPARAMS02. Each method catches its own
' exceptions and shows them in a message box, keeping whatever totals it had already written.
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_VELNENEX_CV
    Implements I_FORMULARIO

    ''' <summary>
    ''' Builds PIMSP as the sum of eight components, each a daily base times a day count times a
    ''' percentage rate. Some components subtract only incapacity days (DINCAP) from the period's
    ''' days, while others subtract incapacity plus absence days (DAUS). It also writes PROIV and
    ''' PROCV. The concepts PIMSP, DAUS, DINCAP, PROIV, PROCV, DVIG, DVAC and DPEND must exist in
    ''' the collection; a missing key goes to the catch.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mPeriodoActivo As CLS_PERIODO
            Dim vConceptos As CLS_COLLECTION_CONCEPTOS

            Dim CotiMxSalarioMinimo As Double
            Dim LimiteCuotaPat_excedente As Double
            Dim LimiteCuotaPat_PrestDinero As Double


            Dim CotiMxSalarioMinimo_Excedente As Double
            Dim CotiMxSalarioMinimo_PrestDinero As Double
            Dim CotiMxSalarioMinimo_GastosMedicos As Double
            Dim CotiMxSalarioMinimo_InvalidezyVida As Double
            Dim CotiMxSalarioMinimo_CesantiaVejez As Double
            Dim ImssPatronalRiesgo_Terceros As Double
            Dim Guarderias As Double

            Dim dbRegPatronal As System.Data.DataRow()
            Dim dbRow As System.Data.DataRow
            Dim RiesgoTrabajo As Double
            Dim vRiesgoTrabajo As Double
            Dim vExcedente As Double
            Dim RETIRADO As Double

            Dim DIASAUS As Integer = 0
            Dim DIASINC As Integer = 0
            Dim ivp_SalMin As Double
            Dim Riesgo_prima As Double
            Dim APINF As Double

            mPeriodoActivo = mPERIODO
            vConceptos = mCONCEPTOS

            ' The daily base is the UMA when the PIMSP concept's AplicaUma is "SI", otherwise the
            ' minimum wage. Both limits below are multiples of it; for example, a base of 100
            ' gives limits of 2500 and 300.
            CotiMxSalarioMinimo = IIf(vConceptos.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            LimiteCuotaPat_excedente = CotiMxSalarioMinimo * 25
            LimiteCuotaPat_PrestDinero = CotiMxSalarioMinimo * 3

            ' The newest rate row dated on or before the period's final date is used. If no
            ' row qualifies, every rate stays 0 and all components except the
            ' worker's risk come out 0.
            dbRegPatronal = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")  'POR UN BUG EN EL IMSS
            If dbRegPatronal.Length > 0 Then
                dbRow = dbRegPatronal(0)
                CotiMxSalarioMinimo_Excedente = dbRow.Item("cfp")
                CotiMxSalarioMinimo_PrestDinero = dbRow.Item("cpp")

                ImssPatronalRiesgo_Terceros = dbRow.Item("pdp")
                CotiMxSalarioMinimo_GastosMedicos = dbRow.Item("crpp")
                CotiMxSalarioMinimo_InvalidezyVida = dbRow.Item("ivp")
                Guarderias = dbRow.Item("guard")

                ivp_SalMin = dbRow.Item("ivst")
                ' Only retiro, cvp and APINF are checked for DBNull and turned into 0. A null in
                ' any other rate column fails the conversion and ends in the catch.
                RETIRADO = IIf(IsDBNull(dbRow.Item("retiro")) = False, dbRow.Item("retiro"), 0)
                Riesgo_prima = IIf(IsDBNull(dbRow.Item("cvp")) = False, dbRow.Item("cvp"), 0)
                APINF = IIf(IsDBNull(dbRow.Item("APINF")) = False, dbRow.Item("APINF"), 0)
            End If

            DIASAUS = vConceptos.Item("DAUS").Total
            DIASINC = vConceptos.Item("DINCAP").Total

            ' The work-risk rate comes from the first row found for the worker's key. With no row
            ' it is 0, so that component adds nothing to PIMSP.
            dbRegPatronal = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If dbRegPatronal.Length > 0 Then
                dbRow = dbRegPatronal(0)
                RiesgoTrabajo = dbRow.Item("RIESGO_TRABAJO")
            Else
                RiesgoTrabajo = 0
            End If

            ' This component uses the daily base, not the worker's salary. For example, a base of
            ' 100, 15 period days, 2 incapacity days and a cfp of 20 give 100 * 13 * 0.20 = 260.
            vRiesgoTrabajo = CotiMxSalarioMinimo * (mPeriodoActivo.Dias - DIASINC) * (CotiMxSalarioMinimo_Excedente / 100)

            ' Only the part of the integrated salary above three times the base is charged. A
            ' salary of 500 against a limit of 300, with 13 days and a cpp of 1, gives 200 * 13 *
            ' 0.01 = 26; a salary at or below the limit gives 0.
            If (mTRABAJADOR.SueldoIntegrado > LimiteCuotaPat_PrestDinero) Then
                vExcedente = (mTRABAJADOR.SueldoIntegrado - LimiteCuotaPat_PrestDinero) * (mPeriodoActivo.Dias - DIASINC) * (CotiMxSalarioMinimo_PrestDinero / 100)
            Else
                vExcedente = 0
            End If

            ' These two lines overwrite the variable that held the rate with the amount, so the
            ' rate is gone afterwards. Nothing that needs the rate may be moved below them.
            ImssPatronalRiesgo_Terceros = (mTRABAJADOR.SueldoIntegrado * (mPeriodoActivo.Dias - DIASINC) * (ImssPatronalRiesgo_Terceros / 100))
            CotiMxSalarioMinimo_GastosMedicos = (mTRABAJADOR.SueldoIntegrado * (mPeriodoActivo.Dias - DIASINC) * (CotiMxSalarioMinimo_GastosMedicos / 100))
            ' Calculo de riesgo de trabajo, prima y ajuste negativo
            RiesgoTrabajo = (mTRABAJADOR.SueldoIntegrado * (mPeriodoActivo.Dias - (DIASINC + DIASAUS)) * (RiesgoTrabajo / 100))

            ' At or above 25 times the base, the salary is replaced by base * ivst, which caps the
            ' amount charged. Below that limit, the actual integrated salary is used.
            If (mTRABAJADOR.SueldoIntegrado >= LimiteCuotaPat_excedente) Then
                CotiMxSalarioMinimo_InvalidezyVida = CotiMxSalarioMinimo * ivp_SalMin * (mPeriodoActivo.Dias - (DIASINC + DIASAUS)) * (CotiMxSalarioMinimo_InvalidezyVida / 100)
            Else
                CotiMxSalarioMinimo_InvalidezyVida = (mTRABAJADOR.SueldoIntegrado * (mPeriodoActivo.Dias - (DIASINC + DIASAUS))) * (CotiMxSalarioMinimo_InvalidezyVida / 100)
            End If

            Guarderias = mTRABAJADOR.SueldoIntegrado * (mPeriodoActivo.Dias - (DIASINC + DIASAUS)) * (Guarderias / 100)

            ' The same 25-times-base cap as in the branch above applies here, but the rate is cvp
            ' (Riesgo_prima) instead of ivp.
            If (mTRABAJADOR.SueldoIntegrado >= LimiteCuotaPat_excedente) Then
                CotiMxSalarioMinimo_CesantiaVejez = CotiMxSalarioMinimo * ivp_SalMin * (mPeriodoActivo.Dias - (DIASINC + DIASAUS)) * (Riesgo_prima / 100)

                Dim vVIGENTES = vConceptos.Item("DVIG").Total
                Dim vVACACIONES = vConceptos.Item("DVAC").Total
                Dim vPENDIENTES = vConceptos.Item("DPEND").Total

                Dim ivp_AP As Double
                ivp_AP = APINF / 100
            Else
                CotiMxSalarioMinimo_CesantiaVejez = mTRABAJADOR.SueldoIntegrado * (mPeriodoActivo.Dias - (DIASINC + DIASAUS)) * (Riesgo_prima / 100)

                Dim vSueldo = mTRABAJADOR.SueldoIntegrado
                Dim vVIGENTES = vConceptos.Item("DVIG").Total
                Dim vVACACIONES = vConceptos.Item("DVAC").Total
                Dim vPENDIENTES = vConceptos.Item("DPEND").Total

                Dim ivp_AP As Double
                ivp_AP = APINF / 100
            End If

            ' PROIV and PROCV receive these two amounts on their own, and the same amounts are
            ' also part of the PIMSP sum below.
            vConceptos.Item("PROIV").Total = CotiMxSalarioMinimo_InvalidezyVida
            vConceptos.Item("PROCV").Total = CotiMxSalarioMinimo_CesantiaVejez

            ' By this point RiesgoTrabajo holds the amount computed with absences and incapacity
            ' removed, not the rate read from gdtREgPATRONALES.
            vConceptos.Item("PIMSP").Total = vRiesgoTrabajo + vExcedente + ImssPatronalRiesgo_Terceros + CotiMxSalarioMinimo_GastosMedicos + RiesgoTrabajo + _
                                                CotiMxSalarioMinimo_InvalidezyVida + Guarderias + CotiMxSalarioMinimo_CesantiaVejez


        Catch ex As Exception
            ' The message names the method; any totals not yet reached keep the values they had
            ' before the call.
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' PINFP is the integrated salary times the period days less absences, times 0.05. Incapacity
    ''' days are not subtracted here. For example, 400 * (15 - 1) * 0.05 = 280.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim DIASAUS As Integer = 0
            DIASAUS = mCONCEPTOS.Item("DAUS").Total

            mCONCEPTOS.Item("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - DIASAUS) * 0.05

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The year-end bonus provision looks up bonus days by worker type and seniority year. With no
    ''' matching row, PROAG is written as 0 rather than left at its previous value.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim PROAG As Double
            Dim mPeriodoActivo As CLS_PERIODO
            Dim vConceptos As CLS_COLLECTION_CONCEPTOS
            Dim dbROW() As System.Data.DataRow
            Dim diasaguinaldo As Integer
            Dim ANIO_COMP As Integer

            mPeriodoActivo = mPERIODO
            vConceptos = mCONCEPTOS

            PROAG = 0
            ' Completed years count, so someone hired in December, with a period ending the
            ' next January, gets 0 + 1 = 1.
            ANIO_COMP = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPeriodoActivo.FechaFinal) + 1
            ' The seniority year is compared as a quoted string in the filter, and the trimmed
            ' worker type must equal CLAVE_FACTOR exactly.
            dbROW = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & ANIO_COMP & "'")

            If dbROW.Length > 0 Then
                diasaguinaldo = dbROW(0).Item("dias_aguinaldo")

                ' The bonus days are prorated over 365 and multiplied by the counted days (DVIG +
                ' DVAC + DPEND) and the daily salary, not the integrated one. For example, 15
                ' bonus days, 15 counted days and a salary of 365 give 15 / 365 * 15 * 365 = 225.
                PROAG = (diasaguinaldo / 365.0) * _
                            (vConceptos.Item("DVIG").Total + vConceptos.Item("DVAC").Total + vConceptos.Item("DPEND").Total) * _
                             mTRABAJADOR.SueldoDiario

            End If
            vConceptos.Item("PROAG").Total = PROAG

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same lookup and formula as c_PROAG_PROVISION_AGUINALDO_ but writes the result to
    ''' AGUI. Any change to one of the two must be made to the other to keep them equal.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim aguinal As Double
            Dim mPeriodoActivo As CLS_PERIODO
            Dim vConceptos As CLS_COLLECTION_CONCEPTOS
            Dim dbROW() As System.Data.DataRow
            Dim diasaguinaldo As Integer
            Dim ANIO_COMP As Integer

            mPeriodoActivo = mPERIODO
            vConceptos = mCONCEPTOS

            aguinal = 0
            ANIO_COMP = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPeriodoActivo.FechaFinal) + 1
            dbROW = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & ANIO_COMP & "'")

            If dbROW.Length > 0 Then
                diasaguinaldo = dbROW(0).Item("dias_aguinaldo")

                aguinal = (diasaguinaldo / 365.0) * _
                            (vConceptos.Item("DVIG").Total + vConceptos.Item("DVAC").Total + vConceptos.Item("DPEND").Total) * _
                             mTRABAJADOR.SueldoDiario
            End If
            vConceptos.Item("AGUI").Total = aguinal

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same seniority lookup as the bonus provision, but it uses dias_vacaciones. For example, 12
    ''' vacation days, 15 counted days and a daily salary of 365 give 12 / 365 * 15 * 365 = 180.
    ''' With no matching row, PVAC becomes 0.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim PROV As Double
            Dim mPeriodoActivo As CLS_PERIODO
            Dim vConceptos As CLS_COLLECTION_CONCEPTOS
            Dim dbROW() As System.Data.DataRow
            Dim diasvacaciones As Integer
            Dim ANIO_COMP As Integer

            mPeriodoActivo = mPERIODO
            vConceptos = mCONCEPTOS

            PROV = 0
            ANIO_COMP = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPeriodoActivo.FechaFinal) + 1
            dbROW = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & ANIO_COMP & "'")

            If dbROW.Length > 0 Then
                diasvacaciones = dbROW(0).Item("dias_vacaciones")

                PROV = (diasvacaciones / 365.0) * _
                            (vConceptos.Item("DVIG").Total +
                             vConceptos.Item("DVAC").Total +
                             vConceptos.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            vConceptos.Item("PVAC").Total = PROV


        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)

        End Try
    End Function


    ''' <summary>
    ''' The vacation provision is scaled by the row's porcentaje_prima. With the numbers used for
    ''' PVAC and a 25 percent premium, the result is 180 * 0.25 = 45.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim PROPV As Double
            Dim mPeriodoActivo As CLS_PERIODO
            Dim vConceptos As CLS_COLLECTION_CONCEPTOS
            Dim dbROW() As System.Data.DataRow
            Dim diasvacaciones As Integer
            Dim porcentaje As Double
            Dim ANIO_COMP As Integer

            mPeriodoActivo = mPERIODO
            vConceptos = mCONCEPTOS

            PROPV = 0
            ANIO_COMP = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPeriodoActivo.FechaFinal) + 1
            dbROW = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & ANIO_COMP & "'")

            If dbROW.Length > 0 Then
                diasvacaciones = dbROW(0).Item("dias_vacaciones")
                porcentaje = dbROW(0).Item("porcentaje_prima")

                PROPV = (diasvacaciones / 365.0) * _
                            (vConceptos.Item("DVIG").Total +
                             vConceptos.Item("DVAC").Total +
                             vConceptos.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (porcentaje / 100)

            End If

            vConceptos.Item("PROPV").Total = PROPV

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)

        End Try
    End Function


    ''' <summary>
    ''' SAR is the integrated salary times the period days less absences, times 0.02. Incapacity
    ''' days are not subtracted. For example, 400 * 14 * 0.02 = 112.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Total As Double

            Dim DIASAUS As Integer = 0
            DIASAUS = mCONCEPTOS.Item("DAUS").Total

            Total = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - DIASAUS) * 0.02

            mCONCEPTOS.Item("SAR").Total = Total

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' PERC and NOGR are reset first, so running this method again over the same collection does
    ''' not add the totals twice.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mConcepto As CLS_CONCEPTO

            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0

            ' PERC adds the Total of every "P" concept flagged Totaliza.
            For Each mConcepto In mCONCEPTOS
                If mConcepto.TipoConcepto.Trim() = "P" And mConcepto.Totaliza = True Then
                    mCONCEPTOS.Item("PERC").Total += mConcepto.Total
                End If

                ' NOGR adds "P" concepts whose ClaseCon is AJUSTE, whether or not they are flagged
                ' Totaliza. A concept can therefore be counted in both PERC and NOGR.
                If mConcepto.TipoConcepto.Trim() = "P" And mConcepto.ClaseCon.Trim() = "AJUSTE" Then
                    mCONCEPTOS.Item("NOGR").Total += mConcepto.Total
                End If

            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' DEDU is reset to 0 and then adds the Total of every "D" concept flagged Totaliza, so
    ''' repeated runs give the same result.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mConcepto As CLS_CONCEPTO

            mCONCEPTOS.Item("DEDU").Total = 0

            For Each mConcepto In mCONCEPTOS
                If mConcepto.TipoConcepto.Trim() = "D" And mConcepto.Totaliza = True Then
                    mCONCEPTOS.Item("DEDU").Total += mConcepto.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' When CHEQ was entered by hand, its Total becomes the first non-zero of Cap1, Cap2 and Cap3,
    ''' or 0 if all three are zero. Otherwise the net (PERC minus DEDU) goes to CHEQ only for the
    ''' TARJETA or CHEQUE payment types; any other payment type leaves CHEQ unchanged.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dtManager = New Data.DataTable
        Try
            Dim vConceptos As CLS_COLLECTION_CONCEPTOS
            Dim Sql As String
            Dim cnn As SqlClient.SqlConnection
            Dim cmd As SqlClient.SqlCommand

            vConceptos = mCONCEPTOS

            If vConceptos("CHEQ").Capturado Then
                If vConceptos("CHEQ").Cap1 <> 0 Then
                    vConceptos("CHEQ").Total = vConceptos("CHEQ").Cap1
                ElseIf vConceptos("CHEQ").Cap2 <> 0 Then
                    vConceptos("CHEQ").Total = vConceptos("CHEQ").Cap2
                ElseIf vConceptos("CHEQ").Cap3 <> 0 Then
                    vConceptos("CHEQ").Total = vConceptos("CHEQ").Cap3
                ElseIf vConceptos("CHEQ").Cap1 = 0 Then
                    vConceptos("CHEQ").Total = vConceptos("CHEQ").Cap1
                End If

            Else
                If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then

                    ' In a PTU period, the worker's key is looked up in dbENC77 with cve343 equal
                    ' to 'NO'. Exactly one matching row sends the net to TOTA; zero or several
                    ' rows send it to CHEQ.
                    If mPERIODO.IsPtu Then

                        Sql = "SELECT RTRIM(T.cve343) FROM dbENC77 T WHERE(T.cve107 = @CLAVE) and (T.cve343 = '" & "NO" & "')"
                        cnn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                        cnn.Open()

                        cmd = New SqlClient.SqlCommand
                        cmd.Connection = cnn
                        cmd.CommandTimeout = 180
                        cmd.CommandType = CommandType.Text
                        cmd.CommandText = Sql
                        ' The worker key is trimmed and passed as the @CLAVE parameter instead of
                        ' being joined into the SQL text.
                        cmd.Parameters.AddWithValue("@CLAVE", mTRABAJADOR.Clave.Trim())

                        Dim datAdapter As New SqlClient.SqlDataAdapter(cmd)
                        datAdapter.Fill(dtManager)

                        If dtManager.Rows.Count = 1 Then
                            vConceptos("TOTA").Total = vConceptos("PERC").Total - vConceptos("DEDU").Total
                        Else
                            vConceptos("CHEQ").Total = vConceptos("PERC").Total - vConceptos("DEDU").Total
                        End If

                        cnn.Close()
                        cmd.Dispose()
                        dtManager.Dispose()
                        datAdapter.Dispose()
                        cnn.Dispose()

                    Else
                        vConceptos("CHEQ").Total = vConceptos("PERC").Total - vConceptos("DEDU").Total
                    End If

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' CHEQ1 is PERC minus the sum of the concepts 51, 59, 65 and REDO. It is written only for the
    ''' TARJETA or CHEQUE payment types and is left unchanged for any other type.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vConceptos As CLS_COLLECTION_CONCEPTOS

            vConceptos = mCONCEPTOS

            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                vConceptos("CHEQ1").Total = vConceptos("PERC").Total - (vConceptos("51").Total + vConceptos("59").Total + vConceptos("65").Total + vConceptos("REDO").Total)
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors the manual-capture rule used for CHEQ: the first non-zero of Cap1, Cap2 and Cap3
    ''' wins, and 0 when all are zero. Without a capture, TOTA gets PERC minus DEDU only when the
    ''' payment type is EFECTIVO.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vConceptos As CLS_COLLECTION_CONCEPTOS

            vConceptos = mCONCEPTOS

            If vConceptos("TOTA").Capturado Then
                If vConceptos("TOTA").Cap1 <> 0 Then
                    vConceptos("TOTA").Total = vConceptos("TOTA").Cap1
                ElseIf vConceptos("TOTA").Cap2 <> 0 Then
                    vConceptos("TOTA").Total = vConceptos("TOTA").Cap2
                ElseIf vConceptos("TOTA").Cap3 <> 0 Then
                    vConceptos("TOTA").Total = vConceptos("TOTA").Cap3
                ElseIf vConceptos("TOTA").Cap1 = 0 Then
                    vConceptos("TOTA").Total = vConceptos("TOTA").Cap1
                End If
            Else
                If UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                    vConceptos = mCONCEPTOS
                    vConceptos("TOTA").Total = vConceptos("PERC").Total - vConceptos("DEDU").Total
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' All three net concepts are zeroed first, so after the call at most one of them holds the
    ''' net. For example, PERC 1000 and DEDU 200 with payment type TARJETA give TARJ = 800 and CHEQ
    ''' = TOTA = 0. An unrecognised payment type leaves all three at 0.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vConceptos As CLS_COLLECTION_CONCEPTOS

            vConceptos = mCONCEPTOS
            Dim total As Double

            ' This method reads PERC and DEDU as they stand, so the methods that total them must
            ' have run earlier in the same pass.
            total = vConceptos("PERC").Total - vConceptos("DEDU").Total

            vConceptos("CHEQ").Total = 0.0
            vConceptos("TOTA").Total = 0.0
            vConceptos("TARJ").Total = 0.0

            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Then
                vConceptos("TARJ").Total = total
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                vConceptos("CHEQ").Total = total
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                vConceptos("TOTA").Total = total
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Adds the Exento part of every "P" concept with a non-zero Total; Totaliza is not checked
    ''' here. EXEN is overwritten, not added to.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mConcepto As CLS_CONCEPTO
            Dim mExento As Double

            mExento = 0.0
            For Each mConcepto In mCONCEPTOS
                If mConcepto.TipoConcepto.Trim() = "P" And mConcepto.Total <> 0 Then
                    mExento += mConcepto.Exento
                End If
            Next
            mCONCEPTOS.Item("EXEN").Total = mExento

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits EXEN using FactorSubcidio as a percentage. For example, a factor of 30 and EXEN of
    ''' 1000 give EXDED 300 and EXNDE 700. With a factor of 0, EXDED and EXNDE keep their previous
    ''' values.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vConceptos As CLS_COLLECTION_CONCEPTOS
            vConceptos = mCONCEPTOS

            If gPARAMS02.FactorSubcidio <> 0 Then
                Dim mPorcentaje As Double
                Dim mDeducible As Double
                Dim mNoDeducible As Double

                mPorcentaje = gPARAMS02.FactorSubcidio / 100
                mDeducible = vConceptos("EXEN").Total * mPorcentaje
                mNoDeducible = vConceptos("EXEN").Total - mDeducible

                vConceptos("EXDED").Total = mDeducible
                vConceptos("EXNDE").Total = mNoDeducible
            End If
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The calculation is done in MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_ with the same
            ' three arguments; this method only adds the message-box error handling.
            MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 2%SN is reset and then adds Total times _2PorcientoSobreNomina for each listed "P" concept
    ''' that is non-zero and flagged Totaliza. For example, a concept B2 with Total 1000, a factor
    ''' of 0.03 and the list "A1, B2," adds 30.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mConcepto As CLS_CONCEPTO

            mCONCEPTOS.Item("2%SN").Total = 0

            For Each mConcepto In mCONCEPTOS
                Dim cadena As String
                ' The trailing comma added here, together with the leading comma in the search,
                ' stops a key such as A1 from matching inside A10 or XA1.
                cadena = mConcepto.Clave.Trim() & ","

                ' Each key is searched as ",key," inside Conceptos2pSn with a leading comma
                ' added and spaces taken out, so the list needs a comma after every key, the
                ' last one included. Any non-zero position counts as found.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & cadena) And mConcepto.TipoConcepto.Trim() = "P" And mConcepto.Total <> 0 And mConcepto.Totaliza Then
                    mCONCEPTOS.Item("2%SN").Total += (mConcepto.Total * gPARAMS02._2PorcientoSobreNomina)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function
End Class
