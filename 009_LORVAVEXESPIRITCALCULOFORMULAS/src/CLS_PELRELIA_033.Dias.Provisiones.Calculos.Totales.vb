' Calculates the day counts and employer provisions for one worker's payroll period, as methods of
' the partial class CLS_PELRELIA_033. Each method gets the worker, the period and the concept
' collection, and writes its result into the Total (and sometimes Cap1) of concepts keyed by code;
' the return value is never set. Later methods read totals written earlier, such as DVIG, DAUS,
' DINCAP, DNOM and DPEND, so whatever those entries hold at call time feeds the result. Settings
' come from the shared gPARAMS02 object, and lookup tables come from dbPORCIMSS, gdtREgPATRONALES
' and dbTIPOSINTEGRACION. Every method catches its own exceptions, shows them in a MessageBox and
' returns, so totals written before the failure stay in place.
Imports LORVAVEX.ESPIRIT.MINETRA.LOGIC
Imports System.Windows.Forms
Imports System.Data
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_NOMINA_NEW
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_PELRELIA_033
    Implements I_FORMULARIO
#Region "NOMINA"

    ''' <summary>
    ''' Fills DVIG with the worker's paid days. A captured DVIG keeps its typed Cap1 value.
    ''' Otherwise it subtracts the days already covered by DVAC, DIASC and DPXP from the worker's
    ''' DiasTrabajados, and the result is never negative.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim gTRABAJADOR As CLS_TRABAJADORc
        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim gPERIODO As CLS_PERIODO
        Dim gDiasCapturados As Double = 0
        Dim gDiasPorPagarAdicionado As Double = 0

        Try

            gTRABAJADOR = mTRABAJADOR
            gPERIODO = mPERIODO
            gCONCEPTOS = mCONCEPTOS


            ' Capturado marks a manually entered concept, so the typed value in Cap1 replaces any
            ' calculated value.
            If gCONCEPTOS("DVIG").Capturado Then
                gCONCEPTOS("DVIG").Total = gCONCEPTOS("DVIG").Cap1
            Else
                ' Example: DiasTrabajados 15 with DVAC 2, DIASC 0 and DPXP 1 gives 3 captured
                ' days, so DVIG becomes 12.
                gDiasCapturados = gCONCEPTOS("DVAC").Total + gCONCEPTOS("DIASC").Total + gCONCEPTOS("DPXP").Total
                ' Sums five further day concepts. This sum is only used by the quincenal check
                ' below and is never subtracted from DVIG.
                gDiasPorPagarAdicionado = gCONCEPTOS("DIASF").Total + gCONCEPTOS("DIASO").Total + gCONCEPTOS("DIASP").Total + gCONCEPTOS("DIASR").Total + gCONCEPTOS("DIASS").Total
                gCONCEPTOS("DVIG").Total = gTRABAJADOR.DiasTrabajados - gDiasCapturados

                If gPARAMS02.PagoVigencia = "NO" Then
                    ' When PagoVigencia is "NO", the period category starts with "Q", and the
                    ' added days exceed DiasTrabajados, the subtraction is discarded. DVIG is
                    ' reset to the full DiasTrabajados, e.g. 15 instead of 12.
                    If Mid(gPERIODO.Categoria, 1, 1) = "Q" And gDiasPorPagarAdicionado > gTRABAJADOR.DiasTrabajados Then
                        gCONCEPTOS("DVIG").Total = gTRABAJADOR.DiasTrabajados
                    End If
                End If

                ' Clamps to zero when the captured days exceed the worked days, e.g. 15 worked
                ' minus 17 captured gives 0.
                If gCONCEPTOS("DVIG").Total < 0 Then
                    gCONCEPTOS("DVIG").Total = 0
                End If
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & gTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Splits the day counts into a sixth for the SEPD concept. It also overwrites DAUS, either
    ''' with the sum of eight absence-type day concepts or with the fixed value 7.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim gTRABAJADOR As CLS_TRABAJADORc
        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim gPERIODO As CLS_PERIODO
        Dim gPAGO_SEPTIMO_DIA As Object

        Try

            gTRABAJADOR = mTRABAJADOR
            gPERIODO = mPERIODO
            gCONCEPTOS = mCONCEPTOS


            If gPARAMS02.PagoVigencia = "NO" Then
                gPAGO_SEPTIMO_DIA = gCONCEPTOS("DNOM").Total / 6
            Else
                gPAGO_SEPTIMO_DIA = gCONCEPTOS("DVIG").Total / 6
            End If

            ' Cap1 holds DNOM/6 and Total holds DVIG/6 in every case. Example: DNOM 12 and DVIG 12
            ' give 2 in both. The PagoVigencia branch above only affects a local value that is not
            ' stored.
            gCONCEPTOS("SEPD").Cap1 = gCONCEPTOS("DNOM").Total / 6
            gCONCEPTOS("SEPD").Total = gCONCEPTOS("DVIG").Total / 6

            ' A seven-day period gets no SEPD at all, so both fields are zeroed after being set.
            If gPERIODO.Dias = 7 Then
                gCONCEPTOS("SEPD").Cap1 = 0
                gCONCEPTOS("SEPD").Total = 0
            End If

            ' This DAUS value is the one later read by the provisions, unless
            ' c_DAUS_DiasAusentismos runs afterwards and replaces it.
            If gPARAMS02.PagoVigencia = "NO" Then
                gCONCEPTOS("DAUS").Total = gCONCEPTOS("DIASF").Total + gCONCEPTOS("DINCAP").Total + gCONCEPTOS("DIASM").Total + gCONCEPTOS("DIAST").Total + gCONCEPTOS("DIASO").Total + gCONCEPTOS("DIASP").Total + gCONCEPTOS("DIASR").Total + gCONCEPTOS("DIASS").Total
            Else
                ' When PagoVigencia is not "NO", DAUS is forced to 7 whatever absences exist.
                gCONCEPTOS("DAUS").Total = 7
            End If


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_SEPD_SeptimoDia (" & gTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Sets DAUS from a manual value or from the worker's DiasAusentismo. This replaces whatever
    ''' c_SEPD_SeptimoDia stored there if it runs later.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim gTRABAJADOR As CLS_TRABAJADORc
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            gTRABAJADOR = mTRABAJADOR
            gCONCEPTOS = mCONCEPTOS

            ' A nonzero Cap1 counts as manual even when Capturado is False. A captured zero also
            ' wins, because Capturado alone is enough.
            If gCONCEPTOS("DAUS").Cap1 <> 0 Or gCONCEPTOS("DAUS").Capturado Then
                gCONCEPTOS("DAUS").Total = gCONCEPTOS("DAUS").Cap1
            Else
                gCONCEPTOS("DAUS").Total = gTRABAJADOR.DiasAusentismo
            End If


        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the worker's special-permission absences that fall inside the period and stores the
    ''' count in DPE.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim gTRABAJADOR As CLS_TRABAJADORc
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim gTablaAusentismos As DataTable
            Dim gStringSelect As String
            Dim gDiasPermisoEspecial As Integer
            gTRABAJADOR = mTRABAJADOR
            gCONCEPTOS = mCONCEPTOS

            ' When GetAusentismos returns Nothing, the count stays at its default 0, and DPE is
            ' still written as 0.
            gTablaAusentismos = gTRABAJADOR.GetAusentismos()

            If gTablaAusentismos IsNot Nothing Then

                ' Builds a DataTable filter with #-delimited dates in MM/dd/yyyy form, so both
                ' period ends are inclusive. Only rows whose tipo_ausentismo is 'PE' qualify.
                gStringSelect = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                ' Each matching row counts as one day, so two rows on the same date count as 2.
                gDiasPermisoEspecial = gTablaAusentismos.Select(gStringSelect).Length
            End If

            gCONCEPTOS("DPE").Total = gDiasPermisoEspecial

        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's DiasDescanso into DDESC without checking any manual capture.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object


        Try

            mCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Same rule as DAUS: a captured or nonzero Cap1 wins, and otherwise the worker's
    ''' DiasIncapacidad is used.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS
                If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try

    End Function

#Region "PROVISIONES"

    ''' <summary>
    ''' Builds the employer social-security provision from daily-salary bases and rate rows. It
    ''' stores two parts in PROIV and PROCV and the sum of eight components in PIMSP. Rates are
    ''' percentages divided by 100, and the day count is the period's Dias minus incapacity days
    ''' and, for some parts, minus the other absence days.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim gPERIODO As CLS_PERIODO
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim gUMA As Double
            Dim gUMA_TOPE As Double
            Dim gSDI_TOPE As Double

            Dim dias As Integer
            Dim gFilas As DataRow()
            Dim gRow As DataRow
            Dim gEnf_Mat_Cf As Double
            Dim gEnf_Mat_Cp As Double
            Dim gEnf_Mat_Pd As Double
            Dim gInv_Vida_Cr As Double
            Dim gGuard_Pres_Ps As Double
            Dim gGuarderiaPrestaciones As Double
            Dim gRiesgoTrabajo As Double

            Dim gInvVejez_C1 As Double
            Dim gInvVejez_C7 As Double
            Dim gInvVejez_C8 As Double
            Dim gInvVejez_C9 As Double


            gPERIODO = mPERIODO
            gCONCEPTOS = mCONCEPTOS

            ' The base daily amount is UMA_Diario when the PIMSP concept has AplicaUma "SI", and
            ' SalarioMinimoDf otherwise.
            gUMA = IIf(gCONCEPTOS("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


            ' The two thresholds are fixed multiples of the base. Example: base 100 gives a cap of
            ' 2500 for the capped parts and an excess threshold of 300.
            gUMA_TOPE = gUMA * 25
            gSDI_TOPE = gUMA * 3

            Dim diasdelmes As Double
            diasdelmes = System.DateTime.DaysInMonth(Year(gPERIODO.FechaInicial), Month(gPERIODO.FechaInicial))

            ' Always 0 here, so adding it to the day counts below changes nothing.
            Dim aplicarfijocf_cp As Integer = 0

            'Para la provision del imss seguro cobro rcv y primas de trabajo consultar la siguiente tabla dbo.PorcentajeIMSS 

            gFilas = dbPORCIMSS.Select("FECHA<='" & gPERIODO.FechaFinal & "'", "FECHA DESC")

            ' The rate query sorts rows with FECHA up to the period end newest first, so the first
            ' row is the latest one in effect. With no row, every rate stays 0 and all components
            ' come out 0.
            If gFilas.Length > 0 Then
                gRow = gFilas(0)
                gEnf_Mat_Cf = gRow("cfp")
                gEnf_Mat_Cp = gRow("cpp")
                gEnf_Mat_Pd = gRow("pdp")
                gInv_Vida_Cr = gRow("crpp")

                gGuarderiaPrestaciones = gRow("ivp")
                gGuard_Pres_Ps = gRow("guard")


                gInvVejez_C1 = gRow("ivst")

                ' The last three rate columns may be DBNull in the table and fall back to 0. The
                ' columns read above are converted directly.
                gInvVejez_C7 = IIf(Not IsDBNull(gRow("retiro")), gRow("retiro"), 0)
                gInvVejez_C8 = IIf(Not IsDBNull(gRow("cvp")), gRow("cvp"), 0)
                gInvVejez_C9 = IIf(Not IsDBNull(gRow("APINF")), gRow("APINF"), 0)
            End If

            ' dias is the non-incapacity part of DAUS. Example: DAUS 3 and DINCAP 1 give dias 2.
            ' The parts that subtract DIASINCAPACIDAD + dias then remove all 3 absence days.
            ' Assigning a Double to Integer rounds fractional totals.
            dias = gCONCEPTOS("DAUS").Total - gCONCEPTOS("DINCAP").Total
            Dim DIASINCAPACIDAD As Integer = gCONCEPTOS("DINCAP").Total
            'obtenemos la cuota y los % generales
            gFilas = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            ' Looks up the worker's first row in gdtREgPATRONALES by worker key, and uses its
            ' RIESGO_TRABAJO percentage. A worker without a row gets 0.
            If gFilas.Length > 0 Then
                gRow = gFilas(0)

                gRiesgoTrabajo = gRow("RIESGO_TRABAJO")
            Else
                gRiesgoTrabajo = 0

            End If

            '****INICIA COMPARACION DE SALARIO****
            '********* EMPIEZA ENFERMEDAD Y MATERNIDAD CUOTA FIJA *********
            Dim enmafijo As Double

            ' The fixed part uses the base amount, not the worker's salary. Only incapacity days
            ' reduce its day count. Example: base 100, 15 days, 0 incapacity and rate 20 give 300.
            enmafijo = gUMA * (gPERIODO.Dias + aplicarfijocf_cp - DIASINCAPACIDAD) * (gEnf_Mat_Cf / 100)
            '********* termina ENFERMEDAD Y MATERNIDAD CUOTA FIJA *********

            '********* EMPIEZA ENFERMEDAD Y MATERNIDAD CUOTA PATRONAL *********
            Dim enmacuotapat As Double
            ' Charges only the salary above the excess threshold. Example: SDI 400 over a
            ' threshold of 300 leaves 100, times 15 days times 1% gives 15. At or below the
            ' threshold the part is 0.
            If mTRABAJADOR.SueldoIntegrado > gSDI_TOPE Then
                enmacuotapat = ((mTRABAJADOR.SueldoIntegrado - gSDI_TOPE) * (gPERIODO.Dias + aplicarfijocf_cp - DIASINCAPACIDAD) * (gEnf_Mat_Cp / 100))
            Else
                enmacuotapat = 0
            End If

            '********* termina ENFERMEDAD Y MATERNIDAD EXEDENTE *********

            '********* EMPIEZA ENFERMEDAD Y MATERNIDAD PRESTACIONES EN DINERO *********
            Dim enmaprestadin As Double

            ' This and the next part apply their rates to the full integrated salary over the same
            ' day count as the fixed part.
            enmaprestadin = (mTRABAJADOR.SueldoIntegrado * (gPERIODO.Dias + aplicarfijocf_cp - DIASINCAPACIDAD) * (gEnf_Mat_Pd / 100))
            '********* termina ENFERMEDAD Y MATERNIDAD PRESTACIONES EN DINERO *********

            '********* EMPIEZA ENFERMEDAD Y MATERNIDAD GASTOS ADICIONALES *********
            Dim enmagasadi As Double

            enmagasadi = (mTRABAJADOR.SueldoIntegrado * (gPERIODO.Dias + aplicarfijocf_cp - DIASINCAPACIDAD) * (gInv_Vida_Cr / 100))
            '********* termina ENFERMEDAD Y MATERNIDAD GASTOS ADICIONALES *********

            '********* EMPIEZA RIESGO DE TRABAJO *********
            Dim riesgotrab As Double

            ' From here on, the day count also removes the other absence days. Example: Dias 15,
            ' DINCAP 1 and dias 2 leave 12 days.
            riesgotrab = (mTRABAJADOR.SueldoIntegrado * (gPERIODO.Dias + aplicarfijocf_cp - (DIASINCAPACIDAD + dias)) * (gRiesgoTrabajo / 100))
            '********* termina RIESGO DE TRABAJO *********

            '********* EMPIEZA INVALIDEZ Y VIDA *********
            Dim GUI As Double

            ' At or above the cap, the salary base is replaced by gUMA × the ivst column, so high
            ' salaries are charged on a capped base. Below the cap, the integrated salary is used.
            If mTRABAJADOR.SueldoIntegrado >= gUMA_TOPE Then

                GUI = (gUMA * gInvVejez_C1 * (gPERIODO.Dias - (DIASINCAPACIDAD + dias)) * (gGuarderiaPrestaciones / 100))

            Else

                GUI = (mTRABAJADOR.SueldoIntegrado * (gPERIODO.Dias + aplicarfijocf_cp - (DIASINCAPACIDAD + dias)) * (gGuarderiaPrestaciones / 100))

            End If
            '********* termina INVALIDEZ Y VIDA *********
            '********* EMPIEZA GUARDERIAS Y PRESTACIONES SOCIALES *********
            Dim gps As Double = 0

            ' Uses the guard column's rate over the same absence-reduced day count, with no cap on
            ' the salary.
            gps = (mTRABAJADOR.SueldoIntegrado * (gPERIODO.Dias + aplicarfijocf_cp - (DIASINCAPACIDAD + dias)) * (gGuard_Pres_Ps / 100))

            '********* termina GUARDERIAS Y PRESTACIONES SOCIALES *********

            '********* EMPIEZA CUOTA DE CESANTIA SOBRE INTEGRADO (MAS DE 3 VECES) DE VEJEZ *********
            Dim cv As Double
            Dim APINF As Double

            ' Same cap test as above, applied to the cvp rate. APINF instead multiplies by DNOM +
            ' DPEND days rather than the period's day count.
            If mTRABAJADOR.SueldoIntegrado >= gUMA_TOPE Then
                cv = (gUMA * gInvVejez_C1 * (gPERIODO.Dias + aplicarfijocf_cp - (DIASINCAPACIDAD + dias)) * (gInvVejez_C8 / 100))
                APINF = (gUMA * gInvVejez_C1 * (gCONCEPTOS("DNOM").Total + gCONCEPTOS("DPEND").Total)) * (gInvVejez_C9 / 100)
            Else
                cv = (mTRABAJADOR.SueldoIntegrado * (gPERIODO.Dias + aplicarfijocf_cp - (DIASINCAPACIDAD + dias)) * (gInvVejez_C8 / 100))
                APINF = (mTRABAJADOR.SueldoIntegrado * (gCONCEPTOS("DNOM").Total + gCONCEPTOS("DPEND").Total)) * (gInvVejez_C9 / 100)
            End If
            '********* termina CUOTA DE CESANTIA SOBRE INTEGRADO (MAS DE 3 VECES) DE VEJEZ *********

            './ assiganmos valores
            gCONCEPTOS("PROIV").Total = GUI

            ' PROIV and PROCV receive the capped parts. PIMSP then adds these two to the six other
            ' parts computed above.
            gCONCEPTOS("PROCV").Total = cv


            'suma de proviciones
            gCONCEPTOS("PIMSP").Total = enmafijo + enmacuotapat + enmaprestadin + enmagasadi + riesgotrab + GUI + gps + cv


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Provision equal to integrated salary × (period days + one possible extra day − DAUS) × 0.05.
    ''' Example: SDI 500, 15 days, 1 extra day and DAUS 2 give 500 × 14 × 0.05 = 350.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mCONCEPTOS
                Dim DiasDelMes As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim DescansoInf As Integer = 0
                ' The extra day applies only when all five conditions hold: the month of
                ' FechaInicial has 31 days, the category starts with "Q", the period closes the
                ' month, the worker type starts with "C", and PagoConfianza is set. Because And is
                ' used, every operand is evaluated.
                If DiasDelMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                    DescansoInf = 1
                End If

                Dim gDiasAusentismo As Integer = .Item("DAUS").Total
                ' If DAUS exceeds Dias plus the extra day, the day count goes negative and so does
                ' the provision.
                .Item("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + DescansoInf - gDiasAusentismo) * 0.05
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Provision equal to the dias_aguinaldo for the worker's type and seniority year, divided by
    ''' 365, times DNOM + DPEND days, times the daily salary. Example: 15 days, DNOM 15, DPEND 0 and
    ''' SueldoDiario 365 give 225.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim gFilas As DataRow()
        Dim gRow As DataRow
        Dim gAgui As Double
        Dim gAntiguedad As Integer
        Try
            gCONCEPTOS = mCONCEPTOS
            ' DateDiff by year counts calendar-year boundaries crossed, so one is taken off when
            ' the last anniversary has not been reached by the period end. The +1 makes the
            ' first year of service look up row 1.
            gAntiguedad = CInt(DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1)
            If gAntiguedad > 1 AndAlso DateAdd(DateInterval.Year, gAntiguedad - 1, mTRABAJADOR.FechaIngreso) > mPERIODO.FechaFinal Then gAntiguedad -= 1
            ' The antiguedad value is compared as quoted text in the DataTable filter. Only the
            ' first matching row is used.
            gFilas = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & gAntiguedad & "'")
            If gFilas.Length > 0 Then
                gRow = gFilas(0)
                gAgui = (((CInt(gRow("dias_aguinaldo")) / 365) * (gCONCEPTOS("DNOM").Total + gCONCEPTOS("DPEND").Total)) * mTRABAJADOR.SueldoDiario)
            End If
            ' When no row matches the type and seniority, gAgui keeps its default 0, so PROAG is
            ' written as 0.
            gCONCEPTOS("PROAG").Total = gAgui
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same calculation as c_PROAG_PROVISION_AGUINALDO_, but it writes to AGUI and can add the
    ''' extra month-end day used by the INFONAVIT and SAR provisions.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim gTRABAJADOR As CLS_TRABAJADORc
        Dim gPERIODO As CLS_PERIODO
        Dim gFilas As DataRow()
        Dim gRow As DataRow
        Dim gAgui As Double
        Dim gAntiguedad As Integer
        Try
            gCONCEPTOS = mCONCEPTOS
            gTRABAJADOR = mTRABAJADOR
            gPERIODO = mPERIODO
            Dim DiasDelMes As Integer = System.DateTime.DaysInMonth(Year(gPERIODO.FechaInicial), Month(gPERIODO.FechaInicial))
            Dim DescansoInf As Integer = 0
            ' Same five-condition test as in c_PINFP_PROVISION_INFONAVIT_.
            If DiasDelMes = 31 And Mid(gPERIODO.Categoria, 1, 1) = "Q" And gPERIODO.IsMesFin And Mid(gTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                DescansoInf = 1
            End If

            ' Seniority year is computed the same way as in c_PROAG_PROVISION_AGUINALDO_.
            gAntiguedad = CInt(DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1)
            If gAntiguedad > 1 AndAlso DateAdd(DateInterval.Year, gAntiguedad - 1, mTRABAJADOR.FechaIngreso) > mPERIODO.FechaFinal Then gAntiguedad -= 1
            gFilas = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & gAntiguedad & "'")
            If gFilas.Length > 0 Then
                gRow = gFilas(0)
                ' The extra day joins DNOM + DPEND. Example: 15 days, 15 + 0 + 1 days and salary
                ' 365 give 240 instead of 225.
                gAgui = (((CInt(gRow("dias_aguinaldo")) / 365) * (gCONCEPTOS("DNOM").Total + gCONCEPTOS("DPEND").Total + DescansoInf)) * mTRABAJADOR.SueldoDiario)
            End If
            gCONCEPTOS("AGUI").Total = gAgui
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation provision: dias_vacaciones for the type and seniority year, divided by 365, times
    ''' DNOM + DPEND plus the possible extra day, times the daily salary. Writes 0 when no row
    ''' matches.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim gTRABAJADOR As CLS_TRABAJADORc
        Dim gPERIODO As CLS_PERIODO
        Dim gFilas As DataRow()
        Dim gRow As DataRow
        Dim gPvac As Double
        Dim gAntiguedad As Integer
        Try
            gCONCEPTOS = mCONCEPTOS
            gTRABAJADOR = mTRABAJADOR
            gPERIODO = mPERIODO
            Dim DiasDelMes As Integer = System.DateTime.DaysInMonth(Year(gPERIODO.FechaInicial), Month(gPERIODO.FechaInicial))
            Dim DescansoInf As Integer = 0
            If DiasDelMes = 31 And Mid(gPERIODO.Categoria, 1, 1) = "Q" And gPERIODO.IsMesFin And Mid(gTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                DescansoInf = 1
            End If

            ' Same seniority rule as the other provisions, so all of them pick the same table row
            ' for a worker.
            gAntiguedad = CInt(DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1)
            If gAntiguedad > 1 AndAlso DateAdd(DateInterval.Year, gAntiguedad - 1, mTRABAJADOR.FechaIngreso) > mPERIODO.FechaFinal Then gAntiguedad -= 1
            gFilas = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & gAntiguedad & "'")
            If gFilas.Length > 0 Then
                gRow = gFilas(0)
                gPvac = (((CInt(gRow("dias_vacaciones")) / 365) * (gCONCEPTOS("DNOM").Total + gCONCEPTOS("DPEND").Total + DescansoInf)) * mTRABAJADOR.SueldoDiario)
            End If
            gCONCEPTOS("PVAC").Total = gPvac
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation-premium provision: the vacation-day share of DNOM + DPEND days times the daily
    ''' salary, scaled by porcentaje_prima. It does not add the month-end extra day.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim gFilas As DataRow()
        Dim gRow As DataRow
        Dim gPropv As Double
        Dim gDiasVac As Integer
        Dim gPorcenPrima As Double
        Dim gAntiguedad As Integer
        Try
            gCONCEPTOS = mCONCEPTOS
            gAntiguedad = CInt(DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1)
            If gAntiguedad > 1 AndAlso DateAdd(DateInterval.Year, gAntiguedad - 1, mTRABAJADOR.FechaIngreso) > mPERIODO.FechaFinal Then gAntiguedad -= 1
            gFilas = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & gAntiguedad & "'")
            If gFilas.Length > 0 Then
                gRow = gFilas(0)
                ' Assigning to an Integer rounds a fractional dias_vacaciones. The premium
                ' percentage stays a Double.
                gDiasVac = gRow("dias_vacaciones")
                gPorcenPrima = gRow("porcentaje_prima")
                ' Example: 12 vacation days, DNOM 15, salary 365 and prima 25 give 12/365 × 15 ×
                ' 365 = 180, then × 0.25 = 45.
                gPropv = (((gDiasVac / 365) * (gCONCEPTOS("DNOM").Total + gCONCEPTOS("DPEND").Total)) * mTRABAJADOR.SueldoDiario) * (gPorcenPrima / 100)
            End If
            gCONCEPTOS("PROPV").Total = gPropv
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same formula as c_PINFP_PROVISION_INFONAVIT_, including the month-end extra day and DAUS
    ''' subtraction, but with the factor 0.02.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS

                Dim DiasDelMes As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim DescansoInf As Integer = 0
                If DiasDelMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                    DescansoInf = 1
                End If
                Dim gDiasAusentismo As Integer = .Item("DAUS").Total
                ' Example: SDI 500, 15 days, 0 extra and DAUS 0 give 500 × 15 × 0.02 = 150.
                Dim gSAR As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + DescansoInf - gDiasAusentismo) * 0.02
                .Item("SAR").Total = gSAR
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets AYDE to the fixed amount 210 only for an active worker of type "SAB" in company "003"
    ''' and branch "043".
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim gTRABAJADOR As CLS_TRABAJADORc
            CONCEPTOS = mCONCEPTOS
            gTRABAJADOR = mTRABAJADOR
            With CONCEPTOS
                ' When any condition fails, AYDE is left untouched rather than zeroed, so a value
                ' set earlier survives.
                If gTRABAJADOR.Activo = True Then
                    If gTRABAJADOR.TipoTrabajador.Trim = "SAB" Then
                        If gTRABAJADOR.ClaveCompania.Trim = "003" And gTRABAJADOR.ClaveSucursal.Trim = "043" Then
                            .Item("AYDE").Total = 210
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds two totals over every concept in the collection: PERC sums the perception concepts
    ''' marked Totaliza, and NOGR sums the perception concepts of class "AJUSTE".
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim gCON_ As CLS_CONCEPTO
        Try

            ' Resetting both totals first keeps a repeated call from adding onto the previous
            ' run's sums.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0

            ' The loop reads each concept's current Total, so it has to run after the concepts it
            ' sums have been calculated.
            For Each gCON_ In mCONCEPTOS

                ' TipoConcepto is trimmed, so padded codes such as "P " still count.
                If gCON_.TipoConcepto.Trim = "P" And gCON_.Totaliza Then
                    mCONCEPTOS("PERC").Total += gCON_.Total
                End If

                ' This test is separate from the one above, so a totalizing AJUSTE perception is
                ' added to both PERC and NOGR.
                If gCON_.TipoConcepto.Trim = "P" And gCON_.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += gCON_.Total
                End If

            Next



        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try

    End Function
#End Region

#End Region

End Class
