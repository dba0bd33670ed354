' Computes the day counts, employer provisions, category totals and net-pay concepts for one
' worker and one period, as part of a partial class that implements I_FORMULARIO. Each method
' takes the worker, the period and the shared concept collection, and writes its result into the
' Total of one or more concepts rather than returning it. Later formulas read the Totals of
' earlier ones: the day concepts (DVIG, DVAC, DPEND, DAUS, DINCAP) feed the provisions, and PERC
' and DEDU feed CHEQ, CHEQ1, TOTA and TARJ, so the caller must run them in that order. Rate and
' seniority tables come from class-level DataTables, and any exception is shown in a message box
' while the concept keeps its earlier Total.
Imports CALCULO
Imports CONSTANTES
Imports TABLAS_LORVADEX
Imports System.Data.SqlClient
Imports System.Math
Partial Public Class CLS_LORVADEX
    Implements I_FORMULARIO

#Region "CALCULO DE LA NOMINA"

#Region "CATEGORIA: SECCION DE EMPLEADOS"

#Region "TABLA DE CONCEPTOS"

    ''' <summary>
    ''' Sets DVIG, the worked-days base that the provision formulas add to DVAC and DPEND. A
    ''' captured value replaces the worker's own count entirely, even when that captured value is
    ''' zero.
    ''' </summary>
    Public Overridable Function c_DVIG_DiasTrabajadosContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                                , ByVal mPERIODO As CLS_PERIODO _
                                                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim ColConceptos As CLS_COLLECTION_CONCEPTOS
            Dim cTRABAJADOR As CLS_TRABAJADORc
            Dim cPERIODO As CLS_PERIODO
            Dim cCONCEPTO As CLS_CONCEPTO
            cTRABAJADOR = mTRABAJADOR
            cPERIODO = mPERIODO
            ColConceptos = mCONCEPTOS

            cCONCEPTO = ColConceptos("DVIG")
            ' Only the Capturado flag decides here, unlike DAUS and DINCAP, which also treat a
            ' non-zero Cap1 as captured.
            If (cCONCEPTO.Capturado) Then
                cCONCEPTO.Total = cCONCEPTO.Cap1
            Else
                Dim DIas_trabajados As Double
                DIas_trabajados = cTRABAJADOR.DiasTrabajados
                cCONCEPTO.Total = DIas_trabajados

            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DiasTrabajadosContingencia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DAUS, the absence days that PINFP and SAR subtract from the period's days.
    ''' </summary>
    Public Overridable Function c_DAUS_DIAS_AUSENTISMO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                    , ByVal mPERIODO As CLS_PERIODO _
                                                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim cTRABAJADOR As CLS_TRABAJADORc
        Dim cPERIODO As CLS_PERIODO
        Dim ColConceptos As CLS_COLLECTION_CONCEPTOS
        cTRABAJADOR = mTRABAJADOR
        cPERIODO = mPERIODO
        ColConceptos = mCONCEPTOS

        ' ********************** Desarrollo de la formula **********************

        Try
            ' A captured amount is added to the worker's absences instead of replacing them. For
            ' example, Cap1 = 2 with 1 recorded absence day gives a Total of 3.
            If ColConceptos("DAUS").Cap1 <> 0 Or ColConceptos("DAUS").Capturado = True Then
                ColConceptos("DAUS").Total = ColConceptos("DAUS").Cap1 + cTRABAJADOR.DiasAusentismo
            Else
                ColConceptos("DAUS").Total = cTRABAJADOR.DiasAusentismo
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Copies the worker's rest days into DDESC with no check for captured values, so any captured
    ''' amount on DDESC is ignored.
    ''' </summary>
    Public Overridable Function c_DDESC_DIAS_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                    , ByVal mPERIODO As CLS_PERIODO _
                                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '   FUNCION DE CALCULO GENERICA CALCULO
        '   _______________________________________________________________________________
        '  |  GENERICO DE LA SECCION DE EMPLEADOS
        '  |______________________________________________________________________________

        Try
            mCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the disability-days concept, stored under the key DINCAP. When a value is captured, it
    ''' also reduces DVIG, so this must run after DVIG has been set, and running it twice would
    ''' subtract twice.
    ''' </summary>
    Public Function c_DINC_DIAS_INCAPACIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim ColConceptos As CLS_COLLECTION_CONCEPTOS
            ColConceptos = mCONCEPTOS
            ' Either a non-zero Cap1 or the Capturado flag selects the captured path. For example,
            ' DVIG = 15 and Cap1 = 3 give DINCAP = 3 and DVIG = 12.
            If ColConceptos("DINCAP").Cap1 <> 0 Or ColConceptos("DINCAP").Capturado = True Then
                ColConceptos("DINCAP").Total = ColConceptos("DINCAP").Cap1
                ' Only the captured path touches DVIG. The worker's own disability days go into
                ' DINCAP alone and leave DVIG as it was.
                ColConceptos("DVIG").Total -= ColConceptos("DINCAP").Cap1
            Else
                ColConceptos("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINC_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try

    End Function

    '-------------------------------------------------------------------------------
    '--------------------CATEGORIA DE PROVISIONES------------------------------------
    '-------------------------------------------------------------------------------

    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '   FUNCION DE CALCULO PROVISION IMSS
        '   _______________________________________________________________________________
        '  |  PROVISION DE CUOTAS PATRONALES IMSS
        '  |______________________________________________________________________________

        ' \******************************************************************************************************************************/
        Try


            Dim ColConceptos As CLS_COLLECTION_CONCEPTOS
            ColConceptos = mCONCEPTOS

            ' ********************** Desarrollo para el concepto PIMSP Privision de Imss **********************
            '   _____________________________________________________________________________
            '   |                   GRUPO DE EVALUACION                                        |
            '   |_____________________________________________________________________________|

            Dim porcentaje_cap As Double
            Dim Dias_trabajados As Double
            Dim sueldo_integrado As Double
            Dim Dias_de_ausentismo As Integer
            Dim dias_incapacidad As Integer
            Dim ultimo_dato_insertado As DataRow
            Dim UMA As Double
            Dim UMA_25 As Double
            Dim UMA_3 As Double
            Dim cfp As Double
            Dim cpp As Double
            Dim pdp As Double
            Dim crpp As Double
            Dim cvp As Double
            Dim ivp As Double
            Dim retiro As Double
            Dim guard As Double
            Dim ivst As Double
            Dim APINF As Double
            Dim ImssCuotaFija As Double
            Dim ImssExcedente1 As Double
            Dim ImssPrestacionesDinero As Double
            Dim ImssPrestacionesEspecie As Double
            Dim ImssRiesgoTrabajo As Double
            Dim ImssInvalidezVida As Double
            Dim ImssGuarderias As Double
            Dim ImssProvCV As Double

            ' The contribution base counts worked, vacation and pending days from concepts
            ' computed earlier. For example, 12 + 2 + 1 gives 15 days.
            Dias_trabajados = ColConceptos("DVIG").Total + ColConceptos("DVAC").Total + ColConceptos("DPEND").Total

            'Inicializacion de Variables del Calculo
            UMA = IIf(ColConceptos("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Both thresholds are derived from the base chosen just above: gPARAMS02.UMA_Diario
            ' when the PIMSP concept's AplicaUma is "SI", otherwise gPARAMS02.SalarioMinimoDf.
            ' With a base of 100, UMA_3 = 300 and UMA_25 = 2500.
            UMA_25 = UMA * 25
            UMA_3 = UMA * 3

            Dim row() As DataRow
            ' This takes the most recent rate row whose date is not after the period's end. With no such row
            ' every rate stays 0, and only work risk can produce an amount.
            row = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
            If row.Length > 0 Then
                ultimo_dato_insertado = row(0)
                cfp = ultimo_dato_insertado("cfp")
                cpp = ultimo_dato_insertado("cpp")
                pdp = ultimo_dato_insertado("pdp")
                crpp = ultimo_dato_insertado("crpp")
                ivp = ultimo_dato_insertado("ivp")
                guard = ultimo_dato_insertado("guard")
                ivst = ultimo_dato_insertado("ivst")
                ' These three columns fall back to 0 when null. The seven columns above are read
                ' straight into Double, so a null in any of them raises an exception and PIMSP
                ' keeps its previous Total.
                retiro = IIf(IsDBNull(ultimo_dato_insertado("retiro")) = False, ultimo_dato_insertado("retiro"), 0)
                cvp = IIf(IsDBNull(ultimo_dato_insertado("cvp")) = False, ultimo_dato_insertado("cvp"), 0)
                APINF = IIf(IsDBNull(ultimo_dato_insertado("APINF")) = False, ultimo_dato_insertado("APINF"), 0)

            End If

            Dias_de_ausentismo = ColConceptos("DAUS").Total
            dias_incapacidad = ColConceptos("DINCAP").Total

            ' The work-risk percentage comes from the first registry row whose worker key matches.
            ' With no match it is 0, so the work-risk part of the sum is 0.
            row = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If row.Length > 0 Then
                ultimo_dato_insertado = row(0)
                porcentaje_cap = ultimo_dato_insertado("RIESGO_TRABAJO")
            Else
                porcentaje_cap = 0
            End If

            sueldo_integrado = mTRABAJADOR.SueldoIntegrado

            ' Se calcula la cuota fija
            ImssCuotaFija = (UMA * Dias_trabajados) * (cfp / 100)

            ' Excedente1
            If (sueldo_integrado > (UMA_3)) Then
                ' Only salary above three times the base is charged. For example, sueldo 400,
                ' UMA_3 300, 15 days and cpp 1.1 give (100 * 15) * 0.011 = 16.5.
                ImssExcedente1 = ((sueldo_integrado - UMA_3) * Dias_trabajados) * (cpp / 100)
            Else
                ImssExcedente1 = 0
            End If

            ' Excedente2 o Prestaciones en dinero
            ImssPrestacionesDinero = (sueldo_integrado * Dias_trabajados) * (pdp / 100)

            ' Prestaciones en especie
            ImssPrestacionesEspecie = (sueldo_integrado * Dias_trabajados) * (crpp / 100)

            ' Riesgo de trabajo
            ImssRiesgoTrabajo = (sueldo_integrado * Dias_trabajados) * (porcentaje_cap / 100)

            ' Invalidez y vida
            If sueldo_integrado >= UMA_25 Then
                ' At or above 25 times the base, the salary is replaced by UMA * ivst. For
                ' example, UMA 100, ivst 25, 15 days and ivp 0.625 give 2500 * 15 * 0.00625 =
                ' 234.375, whatever the actual salary.
                ImssInvalidezVida = UMA * ivst * Dias_trabajados * (ivp / 100)
            Else
                ImssInvalidezVida = (sueldo_integrado * Dias_trabajados) * (ivp / 100)
            End If


            ' Guarderias
            ImssGuarderias = (sueldo_integrado * Dias_trabajados) * (guard / 100)


            If sueldo_integrado >= UMA_25 Then
                ' The same threshold and the same UMA * ivst replacement apply to the cvp rate, so
                ' a salary capped for invalidez is also capped here.
                ImssProvCV = UMA * ivst * Dias_trabajados * (cvp / 100)  ' CV Cesantia y vejez
                APINF = (APINF / 100) ' Infonavit
            Else
                ImssProvCV = ((sueldo_integrado * Dias_trabajados) * (cvp / 100)) ' CV Cesantia y vejez
                APINF = (APINF / 100)  ' Infonavit
            End If


            ' The invalidez and cesantia parts are also published separately in PROIV and PROCV,
            ' and both are also included in the PIMSP sum below.
            ColConceptos("PROIV").Total = ImssInvalidezVida
            ColConceptos("PROCV").Total = ImssProvCV
            ' PIMSP is the sum of the eight computed parts. APINF is scaled above, but it is not
            ' part of this sum.
            ColConceptos("PIMSP").Total = ImssCuotaFija + ImssExcedente1 + ImssPrestacionesDinero + ImssPrestacionesEspecie + ImssRiesgoTrabajo + ImssInvalidezVida + ImssGuarderias + ImssProvCV
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Sets PINFP at a fixed 5% of the integrated salary over the period's days minus the absence
    ''' days from DAUS. DAUS must already be computed.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim cTRABAJADOR As CLS_TRABAJADORc
            Dim cPERIODO As CLS_PERIODO
            Dim ColConceptos As CLS_COLLECTION_CONCEPTOS

            cTRABAJADOR = mTRABAJADOR
            cPERIODO = mPERIODO
            ColConceptos = mCONCEPTOS

            ' ********************** Desarrollo para el concepto PINFP Provision apo Infonavit **********************
            '   _____________________________________________________________________________
            '   |                   GRUPO DE EVALUACION                                        |
            '   |_____________________________________________________________________________|

            Dim dias_ausentismo As Integer
            ' CInt rounds to the nearest integer, with halves going to the even number, so 2.5
            ' absence days count as 2 and 3.5 count as 4.
            dias_ausentismo = CInt(ColConceptos("DAUS").Total)
            ' For example, SueldoIntegrado 500, a 15-day period and 2 absence days give 500 * 13 *
            ' 0.05 = 325.
            ColConceptos("PINFP").Total = cTRABAJADOR.SueldoIntegrado * ((cPERIODO.Dias - dias_ausentismo)) * 0.05
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets PROAG as a share of the yearly bonus days from the worker-type and seniority table,
    ''' prorated by the days worked this period and paid at the daily salary.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '   FUNCION PROVISION DE AGUINALDO
        '   _______________________________________________________________________________
        '  |  PROVISION INTERVALO AGUINALDO
        '  |______________________________________________________________________________

        ' \******************************************************************************************************************************/
        Try
            Dim ColConceptos As CLS_COLLECTION_CONCEPTOS
            ColConceptos = mCONCEPTOS

            Dim Provision_Aguinaldo As Double
            Dim Dias_antiguedad As Integer

            ' ********************** Desarrollo del concepto PROAG Provision de aginaldo**********************
            '   _____________________________________________________________________________
            '   |                   GRUPO DE EVALUACION                                        |
            '   |_____________________________________________________________________________|
            Dim cvar_1 As Double
            Dim row() As DataRow
            Dim ultimo_dato_insertado As DataRow

            ' Completed years of service; the +1 makes the first year 1. Someone hired in December
            ' with a period ending the next January gets 1.
            Dias_antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' Matches on the trimmed worker type and the seniority year, quoted in the filter
            ' expression. Only the first matching row is used.
            row = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & Dias_antiguedad & "'")

            If row.Length > 0 Then
                ultimo_dato_insertado = row(0)
                ' For example, 15 bonus days, DVIG + DVAC + DPEND = 15 and SueldoDiario 300 give
                ' 15 / 365 * 15 * 300 ≈ 184.93.
                cvar_1 = CInt(ultimo_dato_insertado("dias_aguinaldo")) / 365 * (ColConceptos("DVIG").Total + ColConceptos("DVAC").Total + ColConceptos("DPEND").Total) * mTRABAJADOR.SueldoDiario
                Provision_Aguinaldo = cvar_1
            End If

            ' With no matching table row, Provision_Aguinaldo is still its default of 0, so PROAG
            ' is set to 0 rather than left as it was.
            ColConceptos("PROAG").Total = Provision_Aguinaldo

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same lookup and formula as PROAG, but writes the result into AGUI. The two concepts
    ''' therefore get equal Totals for the same inputs.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '   FUNCION PROVISION DE AGUINALDO
        '   _______________________________________________________________________________
        '  |  PROVISION INTERVALO AGUINALDO
        '  |______________________________________________________________________________

        ' \******************************************************************************************************************************/


        Try
            Dim ColConceptos As CLS_COLLECTION_CONCEPTOS
            ColConceptos = mCONCEPTOS

            Dim Provision_Aguinaldo As Double
            Dim Dias_antiguedad As Integer

            ' ********************** Desarrollo del concepto AGUI Provision de aginaldo**********************
            '   _____________________________________________________________________________
            '   |                   GRUPO DE EVALUACION                                        |
            '   |_____________________________________________________________________________|
            Dim cvar_1 As Double
            Dim row() As DataRow
            Dim ultimo_dato_insertado As DataRow


            Dias_antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            row = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & Dias_antiguedad & "'")
            If row.Length > 0 Then
                ultimo_dato_insertado = row(0)
                cvar_1 = CInt(ultimo_dato_insertado("dias_aguinaldo")) / 365 * (ColConceptos("DVIG").Total + ColConceptos("DVAC").Total + ColConceptos("DPEND").Total) * mTRABAJADOR.SueldoDiario
                Provision_Aguinaldo = cvar_1
            End If
            ' As with PROAG, a missing table row sets AGUI to 0.
            ColConceptos("AGUI").Total = Provision_Aguinaldo

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try

    End Function

    ''''''''''''''''''''''''''' VACACIONES ''''''''''''''''''''''''''''''''
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '   FUNCION PROVISION DE VACACIONES
        '   _______________________________________________________________________________
        '  |  PROVISION INTERVALO VACACIONES
        '  |______________________________________________________________________________

        ' \******************************************************************************************************************************/

        Try
            Dim ColConceptos As CLS_COLLECTION_CONCEPTOS
            ColConceptos = mCONCEPTOS

            Dim Provision_Vacaciones As Double
            Dim Dias_antiguedad As Integer

            ' ********************** Desarrollo del concepto PVAC Provision de vacaciones**********************
            '   _____________________________________________________________________________
            '   |                   GRUPO DE EVALUACION                                        |
            '   |_____________________________________________________________________________|
            Dim cvar_1 As Double
            Dim row() As DataRow
            Dim ultimo_dato_insertado As DataRow

            ' A captured PVAC takes the first non-zero value among Cap1, Cap2 and Cap3, in that
            ' order. When all three are zero, the Total is 0 and no table lookup is made.
            If CBool(ColConceptos("PVAC").Capturado) = True Then

                If ColConceptos("PVAC").Cap1 <> 0 Then  ' Esta condicion rige sobre cualquier otra para todos los conceptos en general
                    ColConceptos("PVAC").Total = ColConceptos("PVAC").Cap1
                ElseIf ColConceptos("PVAC").Cap2 <> 0 Then
                    ColConceptos("PVAC").Total = ColConceptos("PVAC").Cap2
                ElseIf ColConceptos("PVAC").Cap3 <> 0 Then
                    ColConceptos("PVAC").Total = ColConceptos("PVAC").Cap3
                ElseIf ColConceptos("PVAC").Cap1 = 0 Then
                    ' This branch and the Else below both give 0, so a captured concept with all
                    ' three values at zero always ends at 0.
                    ColConceptos("PVAC").Total = 0
                Else
                    ColConceptos("PVAC").Total = 0
                End If
            Else
                ' Seniority here is counted the same way as for the year-end bonus: completed
                ' years plus one.
                Dias_antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                row = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & Dias_antiguedad & "'")
                If row.Length > 0 Then
                    ultimo_dato_insertado = row(0)

                    ' Uses the dias_vacaciones column in place of dias_aguinaldo. For example, 12
                    ' vacation days, 15 base days and SueldoDiario 300 give 12 / 365 * 15 * 300 ≈
                    ' 147.95.
                    cvar_1 = CInt(ultimo_dato_insertado("dias_vacaciones")) / 365 * (ColConceptos("DVIG").Total + ColConceptos("DVAC").Total + ColConceptos("DPEND").Total) * mTRABAJADOR.SueldoDiario
                    Provision_Vacaciones = cvar_1
                End If
                ColConceptos("PVAC").Total = Provision_Vacaciones

            End If


        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets PROPV as the vacation provision scaled by the premium percentage from the same
    ''' seniority row. Unlike PVAC, it has no captured-value path.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '   FUNCION PROVISION DE PRIMA VACACIONES
        '   _______________________________________________________________________________
        '  |  PROVISION INTERVALO PRIMA VACACIONES
        '  |______________________________________________________________________________

        ' \******************************************************************************************************************************/

        Try
            Dim ColConceptos As CLS_COLLECTION_CONCEPTOS
            ColConceptos = mCONCEPTOS

            Dim Provision_Prima_Vacaciones As Double
            Dim Dias_antiguedad As Integer

            ' ********************** Desarrollo del concepto PROPV Provision de prima vacacional**********************
            '   _____________________________________________________________________________
            '   |                   GRUPO DE EVALUACION                                        |
            '   |_____________________________________________________________________________|
            Dim cvar_1 As Double
            Dim row() As DataRow
            Dim ultimo_dato_insertado As DataRow

            Dias_antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            row = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & Dias_antiguedad & "'")
            Dim porcentaje_prima As Double
            If row.Length > 0 Then
                ultimo_dato_insertado = row(0)
                Dim dias_vacaciones As Integer
                ' Assigning to an Integer converts the column value, so a fractional day count is
                ' rounded before use.
                dias_vacaciones = ultimo_dato_insertado("dias_vacaciones")
                porcentaje_prima = ultimo_dato_insertado("porcentaje_prima")
                ' For example, 12 days, 15 base days, SueldoDiario 300 and porcentaje_prima 25
                ' give 147.95 * 0.25 ≈ 36.99. With no matching row, PROPV is 0.
                cvar_1 = dias_vacaciones / 365 * (ColConceptos("DVIG").Total + ColConceptos("DVAC").Total + ColConceptos("DPEND").Total) * mTRABAJADOR.SueldoDiario * (porcentaje_prima / 100)
                Provision_Prima_Vacaciones = cvar_1
            End If

            ColConceptos("PROPV").Total = Provision_Prima_Vacaciones
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets SAR at a fixed 2% of the integrated salary over the period's days minus DAUS, the same
    ''' base that PINFP uses.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try

            Dim SAR As Double
            Dim Dias_de_ausentismo As Integer


            Dim ColConceptos As CLS_COLLECTION_CONCEPTOS
            ColConceptos = mCONCEPTOS

            ' ********************** Desarrollo para el concepto SAR Sar Gobierno **********************
            '   _____________________________________________________________________________
            '   |                   GRUPO DE EVALUACION                                        |
            '   |_____________________________________________________________________________|

            Dias_de_ausentismo = ColConceptos("DAUS").Total
            ' For example, SueldoIntegrado 500, 15 days and 2 absence days give 500 * 13 * 0.02 =
            ' 130. Assigning DAUS to an Integer rounds a fractional absence count first.
            SAR = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - Dias_de_ausentismo) * 0.02

            ColConceptos("SAR").Total = SAR

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try


    End Function

    '-------------------------------------------------------------------------------
    '-----------------------------------TOTALIZADORES DE CATEGORIA 
    '-------------------------------------------------------------------------------

#Region "CATEGORIA PERCEPCIONES Y DEDUCCIONES"

    ''' <summary>
    ''' Totals perceptions into PERC and the adjustment-class perceptions into NOGR. It must run
    ''' after every perception concept is computed and before the net-pay formulas that read PERC.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim ColConceptos As CLS_COLLECTION_CONCEPTOS
            Dim cCONCEPTO As CLS_CONCEPTO
            ColConceptos = mCONCEPTOS

            ' Both accumulators start at zero, so running the formula again recomputes the totals
            ' instead of adding to the old ones.
            ColConceptos("PERC").Total = 0
            ColConceptos("NOGR").Total = 0
            For Each cCONCEPTO In mCONCEPTOS
                If cCONCEPTO.TipoConcepto.Trim() = "P" And cCONCEPTO.Totaliza Then
                    ColConceptos("PERC").Total += cCONCEPTO.Total
                End If
                ' NOGR takes every perception of class AJUSTE, whether or not its Totaliza flag is
                ' set.
                If cCONCEPTO.TipoConcepto.Trim() = "P" And cCONCEPTO.ClaseCon.Trim() = "AJUSTE" Then
                    ColConceptos("NOGR").Total += cCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Totals every deduction concept that has Totaliza set into DEDU, starting from zero. The
    ''' net-pay formulas read the result.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                , ByVal mPERIODO As CLS_PERIODO _
                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'esta funcion totaliza las deducciones     
        Try
            Dim ColConceptos As CLS_COLLECTION_CONCEPTOS
            Dim cCONCEPTO As CLS_CONCEPTO
            ColConceptos = mCONCEPTOS

            ColConceptos("DEDU").Total = 0
            For Each cCONCEPTO In mCONCEPTOS
                If cCONCEPTO.TipoConcepto.Trim() = "D" And cCONCEPTO.Totaliza Then
                    ColConceptos("DEDU").Total += cCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
   
   
    ''' <summary>
    ''' Places the net amount (PERC minus DEDU) in CHEQ for card or cheque payments, unless a value
    ''' was captured. In PTU periods, a database check can send the amount to TOTA instead.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                            , ByVal mPERIODO As CLS_PERIODO _
                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' \******************************************************************************************************************************/
        ' ********************** Desarrollo de la formula CHEQ Nómina electr¢nica **********************
        '   _____________________________________________________________________________
        '   |                   GRUPO DE EVALUACION                                        |
        '   |_____________________________________________________________________________|
        Try
            Dim ColConceptos As CLS_COLLECTION_CONCEPTOS
            ColConceptos = mCONCEPTOS

            ' A captured CHEQ takes the first non-zero value among Cap1, Cap2 and Cap3. If all are
            ' zero, the last branch assigns Cap1, which is zero.
            If ColConceptos("CHEQ").Capturado Then
                If ColConceptos("CHEQ").Cap1 <> 0 Then
                    ColConceptos("CHEQ").Total = ColConceptos("CHEQ").Cap1
                ElseIf ColConceptos("CHEQ").Cap2 <> 0 Then
                    ColConceptos("CHEQ").Total = ColConceptos("CHEQ").Cap2
                ElseIf ColConceptos("CHEQ").Cap3 <> 0 Then
                    ColConceptos("CHEQ").Total = ColConceptos("CHEQ").Cap3
                ElseIf ColConceptos("CHEQ").Cap1 = 0 Then
                    ColConceptos("CHEQ").Total = ColConceptos("CHEQ").Cap1
                End If
            Else
                ' Payment type is compared after trimming and upper-casing. Any other type leaves
                ' CHEQ untouched.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    If mPERIODO.IsPtu Then
                        ' Counts the worker's rows in dbENC77 whose cve343 is 'NO'. The worker key
                        ' is passed as a parameter rather than joined into the SQL text.
                        Dim cvar_cadsql = "SELECT RTRIM(T.cve343) FROM dbENC77 T WHERE(T.cve107 = @clave) and (T.cve343 = 'NO')"

                        Using cvar_ConHuma As New SqlConnection(gCONFIG.CONN_STRING_SIST)
                        cvar_ConHuma.Open()
                        Using cvar_CmdSql As New SqlCommand
                        cvar_CmdSql.Connection = cvar_ConHuma
                        cvar_CmdSql.CommandTimeout = 180
                        cvar_CmdSql.CommandType = CommandType.Text
                        cvar_CmdSql.CommandText = cvar_cadsql
                        cvar_CmdSql.Parameters.AddWithValue("@clave", mTRABAJADOR.Clave.Trim)
                        Using cvar_DaHumano As New SqlDataAdapter(cvar_CmdSql)
                        Dim cvar_DtHumano As New DataTable
                        cvar_DaHumano.Fill(cvar_DtHumano)
                        ' Exactly one matching row sends the net amount to TOTA and leaves CHEQ as
                        ' it was. Zero rows, or more than one, put it in CHEQ.
                        If cvar_DtHumano.Rows.Count = 1 Then
                            ColConceptos("TOTA").Total = ColConceptos("PERC").Total - ColConceptos("DEDU").Total
                        Else
                            ColConceptos("CHEQ").Total = ColConceptos("PERC").Total - ColConceptos("DEDU").Total
                        End If
                        cvar_ConHuma.Close()
                        cvar_CmdSql.Dispose()
                        cvar_DtHumano.Dispose()
                        cvar_DaHumano.Dispose()
                        cvar_ConHuma.Dispose()
                        End Using
                        End Using
                        End Using
                    Else
                        ' Outside PTU periods there is no database check, and the net amount
                        ' always goes to CHEQ.
                        ColConceptos("CHEQ").Total = ColConceptos("PERC").Total - ColConceptos("DEDU").Total
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function
   
    ''' <summary>
    ''' For card or cheque payments, sets CHEQ1 to PERC minus the Totals of the concepts keyed 51,
    ''' 59, 65 and REDO. All four keys must exist in the collection, or the lookup fails and is
    ''' reported in the catch.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                        , ByVal mPERIODO As CLS_PERIODO _
                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' \******************************************************************************************************************************/
        'Cheques por moneda extranjera, tipo de Pago = Tarjeta o Tipo de Pago = Cheque
        ' ********************** Desarrollo de la formula CHEQ1 Nómina electr¢nica **********************
        '   _____________________________________________________________________________
        '   |                   GRUPO DE EVALUACION                                        |
        '   |_____________________________________________________________________________|
        Try
            Dim ColConceptos As CLS_COLLECTION_CONCEPTOS
            Dim cCONCEPTO As CLS_CONCEPTO
            ColConceptos = mCONCEPTOS


            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                ' For example, PERC 5000 with those four Totals at 300, 200, 100 and 50 gives
                ' CHEQ1 = 4350. DEDU is not used here.
                ColConceptos("CHEQ1").Total = ColConceptos("PERC").Total - (ColConceptos("51").Total + ColConceptos("59").Total + ColConceptos("65").Total + ColConceptos("REDO").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets TOTA to a captured value, or to PERC minus DEDU for cash payments. Any other payment
    ''' type leaves TOTA unchanged, including a value the PTU branch of CHEQ may have set.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                    , ByVal mPERIODO As CLS_PERIODO _
                                                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim ColConceptos As CLS_COLLECTION_CONCEPTOS
            Dim cCONCEPTO As CLS_CONCEPTO
            ColConceptos = mCONCEPTOS
            ' The captured rule matches CHEQ and PVAC: the first non-zero Cap value wins, and
            ' otherwise the Total is 0.
            If ColConceptos("TOTA").Capturado Then
                If ColConceptos("TOTA").Cap1 <> 0 Then
                    ColConceptos("TOTA").Total = ColConceptos("TOTA").Cap1
                ElseIf ColConceptos("TOTA").Cap2 <> 0 Then
                    ColConceptos("TOTA").Total = ColConceptos("TOTA").Cap2
                ElseIf ColConceptos("TOTA").Cap3 <> 0 Then
                    ColConceptos("TOTA").Total = ColConceptos("TOTA").Cap3
                ElseIf ColConceptos("TOTA").Cap1 = 0 Then
                    ColConceptos("TOTA").Total = ColConceptos("TOTA").Cap1
                Else
                    ColConceptos("TOTA").Total = 0
                End If
            Else
                ' Only the EFECTIVO payment type computes a value when nothing was captured.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ColConceptos = mCONCEPTOS
                    ColConceptos("TOTA").Total = ColConceptos("PERC").Total - ColConceptos("DEDU").Total
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function
    '---------------------------------------------------------------------------------------------------------------
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                            , ByVal mPERIODO As CLS_PERIODO _
                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' \******************************************************************************************************************************/
        ' ********************** Desarrollo de la formula CHEQ Nómina electr¢nica **********************
        '   _____________________________________________________________________________
        '   |                   GRUPO DE EVALUACION                                        |
        '   |_____________________________________________________________________________|
        Try
            Dim ColConceptos As CLS_COLLECTION_CONCEPTOS
            ColConceptos = mCONCEPTOS
            Dim quincena As Double

            ' Unlike the first CHEQ formula, this one ignores captured values and PTU periods and
            ' routes the net amount by payment type alone.
            quincena = ColConceptos("PERC").Total - ColConceptos("DEDU").Total
            ' All three payment concepts are cleared first, so exactly one of them holds the net
            ' amount. With an unrecognized payment type, all three stay at 0.
            ColConceptos("CHEQ").Total = 0
            ColConceptos("TOTA").Total = 0
            ColConceptos("TARJ").Total = 0

            ' For example, PERC 5000 and DEDU 1200 put 3800 in TARJ for TARJETA, in CHEQ for
            ' CHEQUE, or in TOTA for EFECTIVO.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                ColConceptos("TARJ").Total = quincena
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                ColConceptos("CHEQ").Total = quincena
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                ColConceptos("TOTA").Total = quincena
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function
#End Region

#End Region

#End Region

#End Region


End Class
