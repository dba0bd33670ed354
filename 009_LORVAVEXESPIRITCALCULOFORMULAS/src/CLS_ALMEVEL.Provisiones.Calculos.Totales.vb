' Computes per-worker payroll provisions and totals. Each routine reads and writes the Total of
' named entries in the shared concept collection instead of returning a value. Provision routines
' combine worker wages with day counts already stored in concepts such as DNOM, DPEND, DAUS and
' DINCAP, and with rates from global tables and gPARAMS02. Totaling routines then sum the
' collection, so PERC and DEDU must be filled before the net-pay routines, and EXEN before
' c_EXEN_DEDUCIBLE_. Every routine traps its own exceptions and shows a message box, so an error
' keeps the writes made before it and skips the writes after it.
Imports System.Windows.Forms
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_TABLAS
Imports MINETRA.FUNCIONES_DE_LIBRERIA.cls_SINCRONIZACION
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_DECLARACION_DATOS
Partial Public Class CLS_ALMEVEL
    Implements I_FORMULARIO


  
    ''' <summary>
    ''' Builds the IMSS provision from the latest rate row and the worker's risk rate. PROIV and
    ''' PROCV each receive one component, and PIMSP receives the sum of eight. Every percent column
    ''' is divided by 100 before use.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim I As Integer
            Dim DAUS As Integer, DINCAP As Integer
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            'VARIABLES DE TRABAJO

            Dim SM, SMX25, SMX3 As Double


            ' SM is the daily base here, and its 3x and 25x multiples below act as thresholds for
            ' the excess fee and for the wage cap.
            SM = gPARAMS02.SalarioMinimoDf

            SMX25 = SM * 25

            SMX3 = SM * 3

            'PORCIMSS
            Dim rporcimss As DataRow, rtimss() As DataRow
            Dim CFP, CPP, PDP, CRPP, RTP As Double
            Dim IVP, GUARD, IVST, retiro As Double, CVP As Double, along As Double, APINF As Double
            ' Takes the row with the latest FECHA not after now. If no row qualifies, every rate
            ' stays at 0 and every component below computes to 0.
            rtimss = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            If rtimss.Length > 0 Then
                rporcimss = rtimss(0)
                ' These columns are converted without a null check. A DBNull here fails the
                ' conversion, lands in the Catch and leaves all three concepts unwritten.
                CFP = rporcimss("cfp")
                CPP = rporcimss("cpp")
                PDP = rporcimss("pdp")
                CRPP = rporcimss("crpp")
                IVP = rporcimss("ivp")
                GUARD = rporcimss("guard")
                IVST = rporcimss("ivst")
                ' Only retiro, cvp and APINF fall back to 0 when null.
                retiro = IIf(Not IsDBNull(rporcimss("retiro")), rporcimss("retiro"), 0)
                CVP = IIf(Not IsDBNull(rporcimss("cvp")), rporcimss("cvp"), 0)
                APINF = IIf(Not IsDBNull(rporcimss("APINF")), rporcimss("APINF"), 0)
            End If


            Dim RtABAJO As Double
            Dim ImssTrabajo, Invalidez, Retiro2, CuotaEspecial As Double
            Dim EnfermedadMaterni, V6, V7, V8 As Double


            ' Day counts come from concept totals computed earlier, so those concepts must already
            ' hold this period's values. Assigning a Double total to an Integer rounds it.
            DAUS = CONCEPTOS("DAUS").Total
            DINCAP = CONCEPTOS("DINCAP").Total

            ' Quotes are doubled so that a key containing an apostrophe stays a valid filter
            ' literal. A worker with no employer-registry row gets a risk rate of 0, which makes
            ' CuotaEspecial 0.
            rtimss = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & Replace(mTRABAJADOR.Clave, "'", "''") & "'")
            If rtimss.Length > 0 Then
                rporcimss = rtimss(0)
                RtABAJO = rporcimss("RIESGO_TRABAJO")
            Else
                RtABAJO = 0
            End If

            ' The fixed fee is charged on the minimum, not on the worker's wage, for every day not
            ' on incapacity.
            ImssTrabajo = SM * (Periodo.Dias - DINCAP) * (CFP / 100)
            ' Only the part of the integrated wage above three minimums is charged. Example: SM
            ' 100, wage 450, 15 days, no incapacity and CPP 1.1 give (450 - 300) * 15 * 0.011 =
            ' 24.75. A wage of 300 or less gives 0.
            If mTRABAJADOR.SueldoIntegrado > SMX3 Then
                EnfermedadMaterni = (mTRABAJADOR.SueldoIntegrado - SMX3) * (Periodo.Dias - DINCAP) * (CPP / 100)
            Else
                EnfermedadMaterni = 0
            End If
            Invalidez = mTRABAJADOR.SueldoIntegrado * (Periodo.Dias - DINCAP) * (PDP / 100)
            Retiro2 = mTRABAJADOR.SueldoIntegrado * (Periodo.Dias - DINCAP) * (CRPP / 100)
            ' From here on, absence days (DAUS) are excluded together with incapacity days, while
            ' the three lines above exclude incapacity only.
            CuotaEspecial = mTRABAJADOR.SueldoIntegrado * (Periodo.Dias - (DINCAP + DAUS)) * (RtABAJO / 100)
            ' At or above 25 minimums, the base is capped to SM * IVST instead of the wage.
            ' Because the test is >=, a wage of exactly 25 * SM falls in the capped branch.
            If mTRABAJADOR.SueldoIntegrado >= SMX25 Then
                V6 = SM * IVST * (Periodo.Dias - (DINCAP + DAUS)) * (IVP / 100)
            Else
                V6 = mTRABAJADOR.SueldoIntegrado * (Periodo.Dias - (DINCAP + DAUS)) * (IVP / 100)
            End If
            V7 = mTRABAJADOR.SueldoIntegrado * (Periodo.Dias - (DINCAP + DAUS)) * (GUARD / 100)
            ' The same cap applies to the CVP share and to along. The day base for along is DNOM
            ' plus DPEND instead of the period's days.
            If mTRABAJADOR.SueldoIntegrado >= SMX25 Then
                V8 = SM * IVST * (Periodo.Dias - (DINCAP + DAUS)) * (CVP / 100)
                along = SM * IVST * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total) * (APINF / 100)
            Else
                V8 = mTRABAJADOR.SueldoIntegrado * (Periodo.Dias - (DINCAP + DAUS)) * (CVP / 100)
                along = mTRABAJADOR.SueldoIntegrado * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total) * (APINF / 100)
            End If

            ' V7 is included in PIMSP but gets no concept of its own.
            CONCEPTOS("PROIV").Total = V6
            CONCEPTOS("PROCV").Total = V8
            CONCEPTOS("PIMSP").Total = ImssTrabajo + EnfermedadMaterni + Invalidez + Retiro2 + CuotaEspecial + V6 + V7 + V8
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Charges a fixed 5% of the integrated wage for each period day not absent; incapacity days
    ''' are not excluded here. Example: wage 300, 15 days and 1 absence give 300 * 14 * 0.05 = 210.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DAUS As Integer = CONCEPTOS("DAUS").Total
            Dim ProvInfonavit As Double = 0.05
            CONCEPTOS("PINFP").Total = Trabajador.SueldoIntegrado * (Periodo.Dias - DAUS) * ProvInfonavit
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Provisions the year-end bonus share for the days paid. Bonus days come from the integration
    ''' table row for the worker's type and seniority.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Trabajador As CLS_TRABAJADORc
        Dim Periodo As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim totagui As Double
        Dim antiguedad As Integer
        Try
            Periodo = mPERIODO
            CONCEPTOS = mCONCEPTOS
            ' Seniority counts completed years up to the period end. The
            ' +1 makes the first year 1. For example, hired in December with a period ending the
            ' next January gives 0 + 1 = 1.
            antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim rtipotrabajador As DataRow, rts() As DataRow
            Dim dvac As Integer, pprima As Double
            Dim strQuery As String
            ' Both keys must match exactly. With no matching row, totagui keeps its default of 0,
            ' so PROAG is set to 0 rather than left as it was.
            strQuery = "CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & antiguedad & "'"
            rts = dbTIPOSINTEGRACION.Select(strQuery)
            If rts.Length > 0 Then
                rtipotrabajador = rts(0)
                dvac = rtipotrabajador("dias_aguinaldo")
                ' Annual bonus days are prorated over the paid days. Example: 15 bonus days, DNOM
                ' + DPEND of 15 and a daily wage of 200 give 15 / 365 * 15 * 200 = 123.29.
                totagui = ((dvac / 365) * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total)) * mTRABAJADOR.SueldoDiario
            Else
            End If

            CONCEPTOS("PROAG").Total = totagui
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try

    End Function
''' <summary>
''' Performs the same lookup and proration as c_PROAG_PROVISION_AGUINALDO_ but stores the result in
''' AGUI. The two concepts therefore get equal values when both run on the same data.
''' </summary>
Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Trabajador As CLS_TRABAJADORc
        Dim Periodo As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim totagui As Double
        Dim antiguedad As Integer
        Try
            Periodo = mPERIODO
            CONCEPTOS = mCONCEPTOS
            antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim rtipotrabajador As DataRow, rts() As DataRow
            Dim dvac As Integer, pprima As Double
            Dim strQuery As String
            strQuery = "CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & antiguedad & "'"
            rts = dbTIPOSINTEGRACION.Select(strQuery)
            If rts.Length > 0 Then
                rtipotrabajador = rts(0)
                dvac = rtipotrabajador("dias_aguinaldo")
                totagui = ((dvac / 365) * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total)) * mTRABAJADOR.SueldoDiario
            Else
            End If

            CONCEPTOS("AGUI").Total = totagui
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Provisions vacation pay the same way, using dias_vacaciones in place of bonus days, and
    ''' writes the result to PVAC.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Trabajador As CLS_TRABAJADORc
        Dim Periodo As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DAUS As Integer
        Dim PCVAC As Double, PTCC As Double
        Dim nconceptos As String
        Dim ConceptosColeccion() As String
        Dim TConceptos As Double = 0
        Dim dvac As Integer, pprima As Double
        Dim PROPV As Double
        Dim rtipotrabajador As DataRow, rts() As DataRow
        Dim antiguedad As Integer, expo As Integer
        Dim strQuery As String
        Dim totval As Double

        Try
            Periodo = mPERIODO
            CONCEPTOS = mCONCEPTOS
            antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            'BUSCO LOS DIAS DE VACACIONES

            strQuery = "CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & antiguedad & "'"
            rts = dbTIPOSINTEGRACION.Select(strQuery)
            If rts.Length > 0 Then
                rtipotrabajador = rts(0)
                dvac = rtipotrabajador("dias_vacaciones")
                ' Example: 12 vacation days, 15 paid days and a daily wage of 200 give 12 / 365 *
                ' 15 * 200 = 98.63. A missing table row leaves PVAC at 0.
                totval = ((dvac / 365) * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total)) * mTRABAJADOR.SueldoDiario
            Else
            End If

            CONCEPTOS("PVAC").Total = totval

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try

    End Function
''' <summary>
''' Provisions the vacation premium: the vacation proration is multiplied by porcentaje_prima as a
''' percent and written to PROPV.
''' </summary>
Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Trabajador As CLS_TRABAJADORc
        Dim Periodo As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DAUS As Integer
        Dim PCVAC As Double, PTCC As Double
        Dim nconceptos As String
        Dim ConceptosColeccion() As String
        Dim TConceptos As Double = 0
        Dim dvac As Integer, pprima As Double
        Dim PROPV As Double
        Dim rtipotrabajador As DataRow, rts() As DataRow
        Dim antiguedad As Integer, expo As Integer
        Dim strQuery As String
        Dim totpropv As Double
        Try
            Periodo = mPERIODO
            CONCEPTOS = mCONCEPTOS
            antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            'BUSCO LOS DIAS DE VACACIONES

            strQuery = "CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & antiguedad & "'"
            rts = dbTIPOSINTEGRACION.Select(strQuery)
            If rts.Length > 0 Then
                rtipotrabajador = rts(0)
                dvac = rtipotrabajador("dias_vacaciones")
                pprima = rtipotrabajador("porcentaje_prima")
                ' Continuing the 98.63 example with a 25 percent premium gives 98.63 * 0.25 =
                ' 24.66. A missing table row again yields 0.
                totpropv = ((dvac / 365) * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total)) * mTRABAJADOR.SueldoDiario * (pprima / 100)
            Else
            End If

            CONCEPTOS("PROPV").Total = totpropv
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try

    End Function
  
    ''' <summary>
    ''' Provisions SAR at a fixed 2% of the integrated wage for each period day minus absences.
    ''' Example: wage 300, 15 days and 1 absence give 300 * 14 * 0.02 = 84.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PSAR As Double
            Dim DAUS As Integer = CONCEPTOS("DAUS").Total

            PSAR = Trabajador.SueldoIntegrado * (Periodo.Dias - DAUS) * 0.02

            CONCEPTOS("SAR").Total = PSAR

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' For an active worker matching the given type, company and branch keys, overwrites the SAR
    ''' concept with a fixed 210. Other workers keep whatever SAR already holds. If
    ''' c_SAR_PROVISION_SAR_ runs afterwards, it replaces this value.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With mTRABAJADOR

                ' Keys are trimmed before comparison, so padded stored values still match. The
                ' comparison is case-sensitive.
                If (.Activo) AndAlso (.TipoTrabajador.Trim() = "SAB") AndAlso ((.ClaveCompania.Trim() = "003") And (.ClaveSucursal.Trim() = "043")) Then
                    CONCEPTOS("SAR").Total = 210
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes gross earnings. It resets PERC, then adds the total of each concept typed P that
    ''' has Totaliza set. It must run after the concepts it sums and before the net-pay routines.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The reset makes repeated calls in one pass produce the same sum instead of
            ' accumulating.
            mCONCEPTOS("PERC").Total = 0
            Dim cons As CLS_CONCEPTO
            For Each cons In mCONCEPTOS
                With cons
                    If .TipoConcepto.Trim() = "P" And .Totaliza Then
                        mCONCEPTOS("PERC").Total += .Total
                    End If
                End With
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Follows the same pattern for deductions, summing concepts typed D into DEDU after resetting
    ''' it.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("DEDU").Total = 0
            Dim cons As CLS_CONCEPTO
            For Each cons In mCONCEPTOS
                With cons
                    If .TipoConcepto.Trim() = "D" And .Totaliza Then
                        mCONCEPTOS("DEDU").Total += .Total
                    End If
                End With
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net pay is PERC minus DEDU, routed by pay type. Card or cheque goes to CHEQ, cash goes to
    ''' TOTA, and the other concept is zeroed. The comparison ignores case and padding, and any
    ''' other pay type leaves both concepts as they were.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim APAGAR As Double

            APAGAR = CONCEPTOS("PERC").Total - CONCEPTOS("DEDU").Total

            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                CONCEPTOS("CHEQ").Total = APAGAR
                CONCEPTOS("TOTA").Total = 0
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                CONCEPTOS("TOTA").Total = APAGAR
                CONCEPTOS("CHEQ").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same routing as c_CHEQ_NOMINA_ELECTRONICA_, and adds overdraft handling when there
    ''' are deductions.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim APAGAR As Double
            Dim SAGIRO As Double
            APAGAR = CONCEPTOS("PERC").Total - CONCEPTOS("DEDU").Total
            ' With DEDU at 0, no overdraft record is made and SGIRO is not touched. Otherwise
            ' CreaSobreGiro receives the signed net amount, and SGIRO holds its magnitude when it
            ' is negative. Example: PERC 1000 and DEDU 1200 give APAGAR -200, SGIRO 200, and CHEQ
            ' or TOTA of -200.
            If CONCEPTOS("DEDU").Total <> 0 Then
                CLS_CONCEPTO.CreaSobreGiro(TRABAJADOR.Clave.Trim(), PERIODO.SecuenciaActual, APAGAR, PERIODO.Clave.Trim)
                If APAGAR < 0 Then
                    SAGIRO = APAGAR * -1
                    CONCEPTOS("SGIRO").Total = SAGIRO
                Else
                    CONCEPTOS("SGIRO").Total = 0
                End If
            End If
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                CONCEPTOS("CHEQ").Total = APAGAR
                CONCEPTOS("TOTA").Total = 0
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                CONCEPTOS("TOTA").Total = APAGAR
                CONCEPTOS("CHEQ").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Applies to card or cheque workers only. It sets CHEQ1 to gross earnings less concepts 51,
    ''' 59, 65 and REDO, rather than less DEDU. Cash workers keep their existing CHEQ1.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - _
                                            (.Item("51").Total + _
                                            .Item("59").Total + _
                                            .Item("65").Total + _
                                            .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies to cash workers only. It writes PERC minus DEDU to TOTA without zeroing CHEQ.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function
''' <summary>
''' Sums the Exento field of every concept into EXEN, with no filter on type or Totaliza.
''' </summary>
Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cons As CLS_CONCEPTO
            Dim sumatea As Double = 0
            For Each cons In mCONCEPTOS
                With cons
                    sumatea += .Exento
                End With
            Next
            mCONCEPTOS("EXEN").Total = sumatea
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
''' <summary>
''' Splits EXEN by the subsidy factor, read as a percent: EXDED gets that share and EXNDE gets the
''' rest. Example: EXEN 1000 and a factor of 30 give EXDED 300 and EXNDE 700. With a factor of 0,
''' both concepts are left unchanged. c_EXEN_EXENTOS_NOMINA_ must run first.
''' </summary>
Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim factorsubddev As Double = gPARAMS02.FactorSubcidio / 100
                    Dim exendede As Double = .Item("EXEN").Total * factorsubddev
                    Dim exennodede As Double = .Item("EXEN").Total - exendede
                    .Item("EXDED").Total = exendede
                    .Item("EXNDE").Total = exennodede
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Buckets the Gravado field by Reglamento into PGR1, PGR2 and PGR3. Concepts with any other
    ''' Reglamento value are ignored, and all three totals are overwritten even when a bucket is
    ''' empty.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cons As CLS_CONCEPTO
            Dim sumatea1 As Double = 0
            Dim sumatea2 As Double = 0
            Dim sumatea3 As Double = 0
            For Each cons In mCONCEPTOS
                With cons
                    Select Case .Reglamento
                        Case 80 '- "P"
                            sumatea1 += .Gravado
                        Case 86 '- "H"
                            sumatea2 += .Gravado
                        Case 79 '- "O"
                            sumatea3 += .Gravado
                    End Select
                End With
            Next
            mCONCEPTOS("PGR1").Total = sumatea1
            mCONCEPTOS("PGR2").Total = sumatea2
            mCONCEPTOS("PGR3").Total = sumatea3
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
''' <summary>
''' Recomputes 2%SN, its base B2%N and the BIETU base from comma-separated concept lists in
''' gPARAMS02. All three are reset first, so each call starts from zero.
''' </summary>
Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0
            Dim cons As CLS_CONCEPTO
            Dim clave As String
            For Each cons In mCONCEPTOS
                With cons
                    ' Appending a comma to the key and prefixing the list with one makes the
                    ' search match only a whole list entry. For example, key 5 becomes ",5," and
                    ' does not match inside ",15,".
                    clave = .Clave.Trim & ","
                    ' InStr returns a position, which is nonzero when the key is found. The 2%SN
                    ' rate is applied as a plain factor, not divided by 100, while B2%N collects
                    ' the untaxed base.
                    If InStr("," & gPARAMS02.Conceptos2pSn, "," & clave) And .TipoConcepto.Trim() = "P" And .Total <> 0 And .Totaliza Then
                        mCONCEPTOS("2%SN").Total += .Total * gPARAMS02._2PorcientoSobreNomina
                        mCONCEPTOS("B2%N").Total += .Total
                    End If
                    ' Here both sides are wrapped in commas. BIETU takes any listed concept
                    ' regardless of its type, a zero total or Totaliza.
                    If InStr("," & gPARAMS02.ConceptosIETU & ",", "," & .Clave.Trim & ",") Then
                        mCONCEPTOS("BIETU").Total += .Total
                    End If
                End With
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try

    End Function

End Class
