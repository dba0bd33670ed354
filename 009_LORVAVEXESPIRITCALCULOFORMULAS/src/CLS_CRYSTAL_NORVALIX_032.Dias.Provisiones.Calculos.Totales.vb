' Computes day counts, employer provisions and perception totals for one worker in one payroll
' period. Each function handles one concept code and writes its result into that concept's Total,
' sometimes also its Cap1, inside the shared CLS_COLLECTION_CONCEPTOS. Many functions read totals
' that other functions write, so call order matters: DAUS, DINCAP, DVIG, DNOM and DPEND must be
' filled before the provisions that read them, and PERC sums whatever perception totals exist when
' it runs. Rates, thresholds and seniority-based day counts come from gPARAMS02 and the tables
' dbPORCIMSS, gdtREgPATRONALES and dbTIPOSINTEGRACION. No function returns a value, and errors are
' shown in a message box while totals already written stay in place.
Imports LORVAVEX.ESPIRIT.Reportes
Imports MinetraLogic
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_VARIABLES


Partial Public Class CLS_CRYSTAL_NORVALIX_032
    Implements I_FORMULARIO




    ''' <summary>
    ''' Sets DVIG from a captured value if there is one. Otherwise it takes the worker's worked days
    ''' minus the DVAC, DIASC and DPXP totals. Example: 15 worked days minus DVAC 2, DIASC 1 and
    ''' DPXP 0 gives 12.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ''CONCEPTO DVIG (DVIG_DiasTrabajados)
        Dim _TRABAJADOR As CLS_TRABAJADORc
        Dim _PERIODO As CLS_PERIODO
        Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim _DVAC As Double = 0.0
        Dim _DAUS As Double = 0.0    '' DIAS DE AUSENTISMO NO DESCONTADOS
        Try
            _TRABAJADOR = mTRABAJADOR
            _PERIODO = mPERIODO
            _CONCEPTOS = mCONCEPTOS

            ' A captured concept takes Cap1 as its total and skips every calculation and clamp
            ' below.
            If _CONCEPTOS.Item("DVIG").Capturado Then
                _CONCEPTOS.Item("DVIG").Total = _CONCEPTOS.Item("DVIG").Cap1
            Else
                _DVAC = _CONCEPTOS.Item("DVAC").Total + _CONCEPTOS.Item("DIASC").Total + _CONCEPTOS.Item("DPXP").Total
                ' This sum of absence totals is used only for the override test that follows; it
                ' is never subtracted from DVIG.
                _DAUS = _CONCEPTOS.Item("DIASF").Total + _CONCEPTOS.Item("DIASO").Total + _CONCEPTOS.Item("DIASP").Total +
                        _CONCEPTOS.Item("DIASR").Total + _CONCEPTOS.Item("DIASS").Total
                _CONCEPTOS.Item("DVIG").Total = _TRABAJADOR.DiasTrabajados - _DVAC
                ' With PagoVigencia "NO" and a period category starting with "Q", absences above
                ' the worked days restore DVIG to the full worked days. Example: absences of 16
                ' against 15 worked days give DVIG 15 instead of 12.
                If gPARAMS02.PagoVigencia = "NO" AndAlso (Mid(_PERIODO.Categoria, 1, 1) = "Q" And (_DAUS > _TRABAJADOR.DiasTrabajados)) Then
                    _CONCEPTOS.Item("DVIG").Total = _TRABAJADOR.DiasTrabajados
                End If

                ' Clamps the result so DVIG never goes below zero when DVAC, DIASC and DPXP
                ' together exceed the worked days.
                If _CONCEPTOS.Item("DVIG").Total < 0 Then
                    _CONCEPTOS.Item("DVIG").Total = 0
                End If

            End If

        Catch ex As Exception
            ' The exception message includes the worker key so the user can tell which worker
            ' failed.
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & _TRABAJADOR.Clave.Trim & "): " & ex.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Fills SEPD.Cap1 from DNOM / 6 and SEPD.Total from DVIG / 6, so it must run after both.
    ''' Example: DNOM 12 and DVIG 6 give Cap1 2 and Total 1. It also overwrites DAUS.Total, so
    ''' whichever of this function and c_DAUS_DiasAusentismos runs later sets the DAUS value that
    ''' the provisions read.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ''FORMULA SEPD (SEPD_SeptimoDia)
        Dim _TRABAJADOR As CLS_TRABAJADORc
        Dim _PERIODO As CLS_PERIODO
        Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim _SEPD As Object
        Try
            _TRABAJADOR = mTRABAJADOR
            _PERIODO = mPERIODO
            _CONCEPTOS = mCONCEPTOS

            If gPARAMS02.PagoVigencia = "NO" Then
                _SEPD = _CONCEPTOS.Item("DNOM").Total / 6
            Else
                _SEPD = _CONCEPTOS.Item("DVIG").Total / 6
            End If

            ' Both fields are set whatever PagoVigencia is. Cap1 holds the DNOM-based value and
            ' Total holds the DVIG-based value.
            _CONCEPTOS.Item("SEPD").Cap1 = _CONCEPTOS.Item("DNOM").Total / 6
            _CONCEPTOS.Item("SEPD").Total = _CONCEPTOS.Item("DVIG").Total / 6

            ' In a 7-day period both values drop to zero, so no seventh-day portion is added.
            If _PERIODO.Dias = 7 Then
                _CONCEPTOS.Item("SEPD").Cap1 = 0
                _CONCEPTOS.Item("SEPD").Total = 0
            End If
            ' With PagoVigencia "NO", DAUS becomes the sum of eight absence totals, including
            ' DINCAP, DIASM and DIAST, which DVIG's own absence test leaves out.
            If gPARAMS02.PagoVigencia = "NO" Then
                _CONCEPTOS.Item("DAUS").Total = _CONCEPTOS.Item("DIASF").Total +
                                                _CONCEPTOS.Item("DINCAP").Total +
                                                _CONCEPTOS.Item("DIASM").Total +
                                                _CONCEPTOS.Item("DIAST").Total +
                                                _CONCEPTOS.Item("DIASO").Total +
                                                _CONCEPTOS.Item("DIASP").Total +
                                                _CONCEPTOS.Item("DIASR").Total +
                                                _CONCEPTOS.Item("DIASS").Total
            Else
                ' In every other case DAUS is set to a flat 7 days.
                _CONCEPTOS.Item("DAUS").Total = 7
            End If


        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & _TRABAJADOR.Clave.Trim & "): " & ex.Message)
        Finally

        End Try
    End Function


    ''' <summary>
    ''' Copies the worker's absence days into DAUS unless DAUS has a manual value. A non-zero Cap1
    ''' counts as manual even when Capturado is false.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ''FORMULA DAUS (DAUS_DiasAusentismos)
        Try
            Dim _TRABAJADOR As CLS_TRABAJADORc
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            _TRABAJADOR = mTRABAJADOR
            _CONCEPTOS = mCONCEPTOS


            If _CONCEPTOS.Item("DAUS").Cap1 <> 0 Or _CONCEPTOS.Item("DAUS").Capturado Then
                _CONCEPTOS.Item("DAUS").Total = _CONCEPTOS.Item("DAUS").Cap1
            Else
                _CONCEPTOS.Item("DAUS").Total = _TRABAJADOR.DiasAusentismo
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Counts the worker's absence rows of type 'PE' dated within the period, both ends included,
    ''' and stores that count in DPE.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ''FORMULA DPE (DPE_DiasPermisoEspecial)
        Try
            Dim _TRABAJADOR As CLS_TRABAJADORc
            Dim _PERIODO As CLS_PERIODO
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim _TABLA_AUSENTISMOS As DataTable
            Dim _FILTRO_AUS As String
            Dim _REGISTROS_AUS As Integer
            _TRABAJADOR = mTRABAJADOR
            _CONCEPTOS = mCONCEPTOS
            _PERIODO = mPERIODO
            ' When the worker has no absence table, the Integer count keeps its default of 0, so
            ' DPE ends up 0 rather than failing.
            _TABLA_AUSENTISMOS = _TRABAJADOR.GetAusentismos

            If _TABLA_AUSENTISMOS IsNot Nothing Then
                ' DataTable filter date literals between # signs are read month first, which is
                ' why the dates are formatted as MM/dd/yyyy whatever the machine's culture.
                _FILTRO_AUS = "(fecha_ausentismo>=#" & Format(_PERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(_PERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                _REGISTROS_AUS = _TABLA_AUSENTISMOS.Select(_FILTRO_AUS).Length
            End If

            _CONCEPTOS.Item("DPE").Total = _REGISTROS_AUS

        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's rest days into DDESC unconditionally, so any captured DDESC value is
    ''' overwritten.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ''FORMULA DDESC (DDESC_DiasDescanso)
        Try
            mCONCEPTOS.Item("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Follows the same rule as DAUS: a non-zero Cap1 or a captured flag wins, and otherwise the
    ''' worker's incapacity days are used.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ''FORMULA DINCAP (DINCAP_DiasIncapacidad)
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
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Builds the employer social-security provision PIMSP as the sum of eight parts. Each part is
    ''' a base wage times a day count times a percentage rate. It also stores two of the parts
    ''' separately in PROIV and PROCV. It needs DAUS, DINCAP and the worker's SueldoIntegrado to be
    ''' current before it runs.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ''FORMULA PIMSP (PIMSP_PROVISION_IMSS_)
        Try
            Dim _PERIODO As CLS_PERIODO
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim _DIAS_MES As Integer
            Dim _TABLA_PORCIMSS As DataRow()
            Dim _REG_PORCIMSS As DataRow

            '''SUELDOS Y SALARIOS

            Dim _SALARIO_ZONA_A As Double
            Dim _SALARIO_ZONA_B As Double

            '''PORCENTAJES PATRONALES
            Dim _CFP_PORCIMSS As Double
            Dim _CPP_PORCIMSS As Double
            Dim _PDP_PORCIMSS As Double
            Dim _CRPP_PORCIMSS As Double
            Dim _RETIRO_PORCIMSS As Double
            Dim _CVP_PORCIMSS As Double
            Dim _IVP_PORCIMSS As Double
            Dim _GUARDERIA As Double
            Dim _IVST_PORCIMSS As Double

            '''PORCENTAJES PATRONALES POR TRABAJADOR
            Dim _RIESGO_TRABAJO As Double

            ''PROVISIONES
            Dim _PROVISION_CUOTA_FIJA As Double
            Dim _PROVISION_EXC3 As Double
            Dim _PROVISION_PRESTACIONES As Double
            Dim _PROVISION_GAS_MEDICOS As Double
            Dim _PROVISION_INVALIDEZ_VIDA As Double
            Dim _PROVISION_CESANTIA_VEJEZ As Double
            Dim _PROVISION_GUARDERIA_PRESTAMOS As Double

            ''PATRON
            Dim _DIAS_AUSENTISMO As Integer
            Dim _DIAS_INCAPACIDAD_DESCONTADOS As Integer
            Dim APINF As Double
            Dim _APINF As Double
            ' Nothing in this function changes this value, so it adds no days here, unlike the
            ' same variable in PINFP, AGUI, PVAC and SAR.
            Dim CONTROL_INFONAVIT As Integer = 0

            Dim npx As Double

            ''CONCEPTOS 
            Dim _DNOM As Double
            Dim _PEND As Double
            Dim _PRINF As Double

            _PERIODO = mPERIODO
            _CONCEPTOS = mCONCEPTOS

            ''OBTENER SUELDO MINIMO GENERAL VIGENTE PARA NOMINA (DIARIO)

            _SALARIO_ZONA_A = IIf(_CONCEPTOS.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' The base wage is UMA_Diario when PIMSP has AplicaUma "SI" and SalarioMinimoDf
            ' otherwise. The cap is 25 times that base and the excess threshold is 3 times it.
            ' Example: a base of 100 gives a cap of 2500 and a threshold of 300.
            _SALARIO_ZONA_B = _SALARIO_ZONA_A * 25
            _PROVISION_EXC3 = _SALARIO_ZONA_A * 3
            ' Days in the month are computed here but none of the formulas below use them.
            _DIAS_MES = DateTime.DaysInMonth(Year(_PERIODO.FechaInicial), Month(_PERIODO.FechaInicial))


            ''PORCENTAJES PATRONALES''
            _TABLA_PORCIMSS = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            ' The rate row is the first one after sorting by FECHA descending, which is the latest
            ' row dated up to now. If no row matches, every rate stays 0 and all rate-based parts
            ' come out 0.
            If _TABLA_PORCIMSS.Length > 0 Then
                _REG_PORCIMSS = _TABLA_PORCIMSS(0)
                _CFP_PORCIMSS = _REG_PORCIMSS.Item("cfp")
                _CPP_PORCIMSS = _REG_PORCIMSS.Item("cpp")
                _PDP_PORCIMSS = _REG_PORCIMSS.Item("pdp")
                _CRPP_PORCIMSS = _REG_PORCIMSS.Item("crpp")
                _IVP_PORCIMSS = _REG_PORCIMSS.Item("ivp")
                _GUARDERIA = _REG_PORCIMSS.Item("guard")
                _IVST_PORCIMSS = _REG_PORCIMSS.Item("ivst")
                ' The retiro, cvp and APINF columns may be null and then default to 0. The other
                ' columns are read directly, so a null in them raises an error that the catch
                ' block reports.
                _RETIRO_PORCIMSS = IIf(Not IsDBNull(_REG_PORCIMSS.Item("retiro")), _REG_PORCIMSS.Item("retiro"), 0)
                _CVP_PORCIMSS = IIf(Not IsDBNull(_REG_PORCIMSS.Item("cvp")), _REG_PORCIMSS.Item("cvp"), 0)
                APINF = IIf(Not IsDBNull(_REG_PORCIMSS.Item("APINF")), _REG_PORCIMSS.Item("APINF"), 0)
            End If
            ' Absence days not caused by incapacity are DAUS minus DINCAP. Example: DAUS 5 and
            ' DINCAP 2 give 3. The Double totals are converted to Integer here.
            _DIAS_AUSENTISMO = _CONCEPTOS.Item("DAUS").Total - _CONCEPTOS.Item("DINCAP").Total
            _DIAS_INCAPACIDAD_DESCONTADOS = _CONCEPTOS.Item("DINCAP").Total

            ' Looks up the work-risk percentage by worker key. A worker with no row gets a rate of
            ' 0, so that part of the provision adds nothing.
            _TABLA_PORCIMSS = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")

            If _TABLA_PORCIMSS.Length > 0 Then
                _REG_PORCIMSS = _TABLA_PORCIMSS(0)
                _RIESGO_TRABAJO = _REG_PORCIMSS.Item("RIESGO_TRABAJO")
            Else
                _RIESGO_TRABAJO = 0
            End If

            ''PROVISIONES 
            _PROVISION_CUOTA_FIJA = _SALARIO_ZONA_A * (_PERIODO.Dias + CONTROL_INFONAVIT - _DIAS_INCAPACIDAD_DESCONTADOS) * (_CFP_PORCIMSS / 100)
            ' Only the part of SueldoIntegrado above three base wages is charged. Example: with a
            ' threshold of 300, a wage of 500, 15 period days and 2 incapacity days, this gives
            ' 200 × 13 × cpp / 100. A wage at or below the threshold gives 0.
            If mTRABAJADOR.SueldoIntegrado > _PROVISION_EXC3 Then
                _PROVISION_EXC3 = (mTRABAJADOR.SueldoIntegrado - _PROVISION_EXC3) * (_PERIODO.Dias + CONTROL_INFONAVIT - _DIAS_INCAPACIDAD_DESCONTADOS) * (_CPP_PORCIMSS / 100)
            Else
                _PROVISION_EXC3 = 0
            End If

            ' These parts use the period days minus incapacity days only, so absences that are not
            ' incapacity still count toward them.
            _PROVISION_PRESTACIONES = mTRABAJADOR.SueldoIntegrado * (_PERIODO.Dias + CONTROL_INFONAVIT - _DIAS_INCAPACIDAD_DESCONTADOS) * (_PDP_PORCIMSS / 100)
            _PROVISION_GAS_MEDICOS = (mTRABAJADOR.SueldoIntegrado * (_PERIODO.Dias + CONTROL_INFONAVIT - _DIAS_INCAPACIDAD_DESCONTADOS) * (_CRPP_PORCIMSS / 100))
            ' This part uses the work-risk rate and removes all DAUS days, because incapacity days
            ' plus the other absences equal DAUS.
            _PROVISION_CESANTIA_VEJEZ = ((mTRABAJADOR.SueldoIntegrado * (_PERIODO.Dias + CONTROL_INFONAVIT - (_DIAS_INCAPACIDAD_DESCONTADOS + _DIAS_AUSENTISMO)) * (_RIESGO_TRABAJO / 100)))


            ' At or above 25 base wages, the wage base becomes the base wage times the ivst column
            ' instead of SueldoIntegrado, which caps this part and npx below. This capped formula
            ' has no CONTROL_INFONAVIT term, but that value is 0 here anyway.
            If mTRABAJADOR.SueldoIntegrado >= _SALARIO_ZONA_B Then
                _PROVISION_INVALIDEZ_VIDA = _SALARIO_ZONA_A * _IVST_PORCIMSS * (_PERIODO.Dias - (_DIAS_INCAPACIDAD_DESCONTADOS + _DIAS_AUSENTISMO)) * (_IVP_PORCIMSS / 100)
            Else
                _PROVISION_INVALIDEZ_VIDA = mTRABAJADOR.SueldoIntegrado * (_PERIODO.Dias + CONTROL_INFONAVIT - (_DIAS_INCAPACIDAD_DESCONTADOS + _DIAS_AUSENTISMO)) * (_IVP_PORCIMSS / 100)
            End If

            ' The guard rate is applied to SueldoIntegrado with no cap, over the period days minus
            ' all DAUS days.
            _PROVISION_GUARDERIA_PRESTAMOS = mTRABAJADOR.SueldoIntegrado * (_PERIODO.Dias + CONTROL_INFONAVIT - (_DIAS_INCAPACIDAD_DESCONTADOS + _DIAS_AUSENTISMO)) * (_GUARDERIA / 100)


            ' npx uses the same capped or uncapped base as the invalidez part but with the cvp
            ' rate. The variables assigned alongside it in each branch are not read afterward.
            If mTRABAJADOR.SueldoIntegrado >= _SALARIO_ZONA_B Then
                npx = _SALARIO_ZONA_A * _IVST_PORCIMSS * (_PERIODO.Dias + CONTROL_INFONAVIT - (_DIAS_INCAPACIDAD_DESCONTADOS + _DIAS_AUSENTISMO)) * (_CVP_PORCIMSS / 100)
                _DNOM = _CONCEPTOS.Item("DNOM").Total
                _PEND = _CONCEPTOS.Item("DPEND").Total
                _PRINF = APINF / 100
            Else
                npx = mTRABAJADOR.SueldoIntegrado * (_PERIODO.Dias + CONTROL_INFONAVIT - (_DIAS_INCAPACIDAD_DESCONTADOS + _DIAS_AUSENTISMO)) * (_CVP_PORCIMSS / 100)
                _DNOM = mTRABAJADOR.SueldoIntegrado
                _PEND = _CONCEPTOS.Item("DNOM").Total
                _PRINF = _CONCEPTOS.Item("DPEND").Total
                _APINF = APINF / 100
            End If


            ' PROIV and PROCV expose two of the parts on their own, and those parts are still
            ' included in the PIMSP sum below.
            _CONCEPTOS.Item("PROIV").Total = _PROVISION_INVALIDEZ_VIDA
            _CONCEPTOS.Item("PROCV").Total = npx

            ' PIMSP is the sum of all eight computed parts.
            _CONCEPTOS.Item("PIMSP").Total = _PROVISION_CUOTA_FIJA + _PROVISION_EXC3 + _PROVISION_PRESTACIONES + _PROVISION_GAS_MEDICOS + _PROVISION_CESANTIA_VEJEZ + _PROVISION_INVALIDEZ_VIDA + _PROVISION_GUARDERIA_PRESTAMOS + npx

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        Finally

        End Try
    End Function


    ''' <summary>
    ''' Computes PINFP as 5% of SueldoIntegrado over the period days minus DAUS, plus one extra day
    ''' in the case tested below. Example: wage 400, 15 days, the extra day and DAUS 2 give 400 × 14
    ''' × 0.05 = 280.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ''FORMULA PINFP (PINFP_PROVISION_INFONAVIT_)
        Try
            Dim _TRABAJADOR As CLS_TRABAJADORc
            Dim _PERIODO As CLS_PERIODO
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim _DIAS_MES As Integer
            Dim _DIAS_AUSENTISMO As Integer
            Dim CONTROL_INFONAVIT As Integer = 0

            _TRABAJADOR = mTRABAJADOR
            _CONCEPTOS = mCONCEPTOS
            _PERIODO = mPERIODO

            _DIAS_MES = DateTime.DaysInMonth(Year(_PERIODO.FechaInicial), Month(_PERIODO.FechaInicial))

            ' The extra day applies only when all of these hold: the month has 31 days, the
            ' category starts with "Q", it is the month's closing period, the worker type starts
            ' with "C" and PagoConfianza is on. VB's And evaluates every operand even after one is
            ' false.
            If _DIAS_MES = 31 And Mid(_PERIODO.Categoria, 1, 1) = "Q" And _PERIODO.IsMesFin And Mid(_TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                CONTROL_INFONAVIT = 1
            End If

            ' DAUS is read as it stands, so the result depends on whether the SEPD or DAUS
            ' function ran last.
            _DIAS_AUSENTISMO = _CONCEPTOS.Item("DAUS").Total

            ''FORMULA PINFP
            _CONCEPTOS.Item("PINFP").Total = _TRABAJADOR.SueldoIntegrado * (_PERIODO.Dias + CONTROL_INFONAVIT - (_DIAS_AUSENTISMO)) * 0.05

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        Finally

        End Try

    End Function


    ''' <summary>
    ''' Computes PROAG as a proportional Christmas bonus: dias_aguinaldo / 365 × (DNOM + DPEND) ×
    ''' SueldoDiario. The day count comes from the integration table for the worker type and
    ''' seniority year.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ''FORMULA PROAG (PROAG_PROVISION_AGUINALDO_)
        Try
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim _ANTIGUEDAD As Integer
            Dim _TABLA_AGUINALDOS As DataRow()


            Dim _DIAS_AGUINALDO As Integer
            Dim _PERCEPCIONES_GRAVABLES As Double
            Dim _AGUINALDO As Double

            _CONCEPTOS = mCONCEPTOS
            ' Completed years of service are counted, not calendar-year boundaries crossed.
            ' Adding 1 makes the first year 1. A hire in December with a period ending the
            ' next January gives 1.
            _ANTIGUEDAD = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' The seniority year is matched as text, and the table needs one row per worker type
            ' and year. If no row matches, the bonus stays 0 and PROAG is written as 0.
            _TABLA_AGUINALDOS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & _ANTIGUEDAD & "'")
            ''
            If _TABLA_AGUINALDOS.Length > 0 Then
                ' Example: 15 bonus days, DNOM 15, DPEND 0 and a daily wage of 200 give 15 / 365 ×
                ' 15 × 200 ≈ 123.29.
                _DIAS_AGUINALDO = _TABLA_AGUINALDOS(0).Item("dias_aguinaldo")
                _PERCEPCIONES_GRAVABLES = _CONCEPTOS.Item("DNOM").Total + _CONCEPTOS.Item("DPEND").Total
                _AGUINALDO = (_DIAS_AGUINALDO / 365) * _PERCEPCIONES_GRAVABLES * mTRABAJADOR.SueldoDiario
            End If

            _CONCEPTOS.Item("PROAG").Total = _AGUINALDO


        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Uses the same formula as PROAG but writes to AGUI and adds the extra day from the
    ''' 31-day-month rule to the DNOM + DPEND days.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ''FORMULA AGUI (AGUI_PROVISION_AGUINALDO_)
        Try
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim _TRABAJADOR As CLS_TRABAJADORc
            Dim _PERIODO As CLS_PERIODO

            Dim _ANTIGUEDAD As Integer
            Dim _TABLA_AGUINALDOS As DataRow()


            Dim _DIAS_AGUINALDO As Integer
            Dim _AGUINALDO As Double

            Dim _DIAS_MES As Integer

            Dim CONTROL_INFONAVIT As Integer = 0
            _CONCEPTOS = mCONCEPTOS
            _TRABAJADOR = mTRABAJADOR
            _PERIODO = mPERIODO

            _DIAS_MES = DateTime.DaysInMonth(Year(_PERIODO.FechaInicial), Month(_PERIODO.FechaInicial))


            ' This is the same extra-day test used by PINFP, PVAC and SAR, so a change to the rule
            ' has to be copied to each of them.
            If _DIAS_MES = 31 And Mid(_PERIODO.Categoria, 1, 1) = "Q" And _PERIODO.IsMesFin And Mid(_TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                CONTROL_INFONAVIT = 1
            End If


            _ANTIGUEDAD = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            _TABLA_AGUINALDOS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & _ANTIGUEDAD & "'")

            If _TABLA_AGUINALDOS.Length > 0 Then
                _DIAS_AGUINALDO = _TABLA_AGUINALDOS(0).Item("dias_aguinaldo")
                ' Example: 15 bonus days, DNOM 15, DPEND 0, the extra day and a daily wage of 200
                ' give 15 / 365 × 16 × 200 ≈ 131.51.
                _AGUINALDO = (_DIAS_AGUINALDO / 365) * (_CONCEPTOS.Item("DNOM").Total + _CONCEPTOS.Item("DPEND").Total + CONTROL_INFONAVIT) * mTRABAJADOR.SueldoDiario
            End If

            _CONCEPTOS.Item("AGUI").Total = _AGUINALDO


        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        Finally

        End Try
    End Function


    ''' <summary>
    ''' Computes PVAC from dias_vacaciones / 365 × (DNOM + DPEND + extra day) × SueldoDiario. It
    ''' uses the same seniority lookup and the same extra-day rule as AGUI.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ''FORMULA PVAC (PVAC_PROVISION_VACACIONES_)
        Try
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim _TRABAJADOR As CLS_TRABAJADORc
            Dim _PERIODO As CLS_PERIODO

            Dim _ANTIGUEDAD As Integer
            Dim _TABLA_AGUINALDOS As DataRow()


            Dim _DIAS_VACACIONES As Integer
            Dim _VACACIONES As Double
            Dim _DIAS_MES As Integer

            Dim CONTROL_INFONAVIT As Integer = 0
            _CONCEPTOS = mCONCEPTOS
            _TRABAJADOR = mTRABAJADOR
            _PERIODO = mPERIODO

            _DIAS_MES = DateTime.DaysInMonth(Year(_PERIODO.FechaInicial), Month(_PERIODO.FechaInicial))

            If _DIAS_MES = 31 And Mid(_PERIODO.Categoria, 1, 1) = "Q" And _PERIODO.IsMesFin And Mid(_TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                CONTROL_INFONAVIT = 1
            End If


            _ANTIGUEDAD = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            _TABLA_AGUINALDOS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & _ANTIGUEDAD & "'")

            If _TABLA_AGUINALDOS.Length > 0 Then
                _DIAS_VACACIONES = _TABLA_AGUINALDOS(0).Item("dias_vacaciones")
                ' Example: 12 vacation days, 15 days plus the extra day and a daily wage of 300
                ' give 12 / 365 × 16 × 300 ≈ 157.81. With no matching table row the result is 0.
                _VACACIONES = (_DIAS_VACACIONES / 365) * (_CONCEPTOS.Item("DNOM").Total + _CONCEPTOS.Item("DPEND").Total + CONTROL_INFONAVIT) * mTRABAJADOR.SueldoDiario
            End If

            _CONCEPTOS.Item("PVAC").Total = _VACACIONES


        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Computes PROPV as the proportional vacation amount times porcentaje_prima / 100. Unlike
    ''' PVAC, it adds no extra day.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ''FORMULA PROPV (PROPV_PROVISION_PRIMA_VACACIONES_)
        Try
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Dim _ANTIGUEDAD As Integer
            Dim _TABLA_AGUINALDOS As DataRow()


            Dim _DIAS_VACACIONES As Integer
            Dim _PERIODO_VACACIONES As Double
            Dim _PRIMA_VACACIONAL As Double

            _CONCEPTOS = mCONCEPTOS


            _ANTIGUEDAD = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            _TABLA_AGUINALDOS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & _ANTIGUEDAD & "'")

            If _TABLA_AGUINALDOS.Length > 0 Then
                _DIAS_VACACIONES = _TABLA_AGUINALDOS(0).Item("dias_vacaciones")
                _PERIODO_VACACIONES = _TABLA_AGUINALDOS(0).Item("porcentaje_prima")
                ' Example: 12 vacation days, DNOM 15, DPEND 0, a daily wage of 300 and a 25
                ' percent premium give about 147.95 × 0.25 ≈ 36.99.
                _PRIMA_VACACIONAL = ((_DIAS_VACACIONES / 365) * (_CONCEPTOS.Item("DNOM").Total + _CONCEPTOS.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario) * (_PERIODO_VACACIONES / 100)
            End If

            ' With no matching table row the premium stays 0 and PROPV is written as 0.
            _CONCEPTOS.Item("PROPV").Total = _PRIMA_VACACIONAL
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Computes SAR as 2% of SueldoIntegrado over the period days minus DAUS, with the same extra
    ''' day as PINFP. Example: wage 400, 15 days, no extra day and DAUS 0 give 400 × 15 × 0.02 =
    ''' 120.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ''FORMULA SAR (SAR_PROVISION_SAR_)
        Try
            Dim _TRABAJADOR As CLS_TRABAJADORc
            Dim _PERIODO As CLS_PERIODO
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim _DIAS_MES As Integer

            Dim _SAR As Double
            Dim _DAUS As Integer
            Dim CONTROL_INFONAVIT As Integer = 0
            _CONCEPTOS = mCONCEPTOS
            _TRABAJADOR = mTRABAJADOR
            _PERIODO = mPERIODO

            _DIAS_MES = DateTime.DaysInMonth(Year(_PERIODO.FechaInicial), Month(_PERIODO.FechaInicial))

            If _DIAS_MES = 31 And Mid(_PERIODO.Categoria, 1, 1) = "Q" And _PERIODO.IsMesFin And Mid(_TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                CONTROL_INFONAVIT = 1
            End If

            ' The DAUS total is converted to Integer here, so a fractional day count is rounded
            ' before it is subtracted.
            _DAUS = _CONCEPTOS.Item("DAUS").Total

            _SAR = mTRABAJADOR.SueldoIntegrado * (_PERIODO.Dias + CONTROL_INFONAVIT - (_DAUS)) * 0.02
            _CONCEPTOS.Item("SAR").Total = _SAR
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Sets AYDE to a fixed 210 only for an active worker of type "SAB" whose company and branch
    ''' keys match the two codes tested.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim _TRABAJADOR As CLS_TRABAJADORc

            _CONCEPTOS = mCONCEPTOS
            _TRABAJADOR = mTRABAJADOR

            If _TRABAJADOR.Activo = True Then
                If _TRABAJADOR.TipoTrabajador.Trim = "SAB" Then
                    If _TRABAJADOR.ClaveCompania.Trim = "003" And _TRABAJADOR.ClaveSucursal.Trim = "043" Then
                        ' Workers who fail any of these tests keep whatever AYDE total they
                        ' already had, because nothing resets it here.
                        _CONCEPTOS.Item("AYDE").Total = 210.0
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Recomputes PERC and NOGR from scratch over every concept in the collection, so it must run
    ''' after all perception concepts have their final totals.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ''FORMULA PERC (PERC_PERCEPCIONES_)
        Try
            Dim _CONCEPTO As CLS_CONCEPTO
            ' Both totals are zeroed first so that repeated runs do not add up earlier results.
            mCONCEPTOS.Item("PERC").Total = 0



            mCONCEPTOS.Item("NOGR").Total = 0


            For Each _CONCEPTO In mCONCEPTOS

                ' Type "P" concepts with Totaliza set are added to PERC.
                If _CONCEPTO.TipoConcepto.Trim = "P" And _CONCEPTO.Totaliza Then
                    mCONCEPTOS.Item("PERC").Total += _CONCEPTO.Total
                End If

                ' Type "P" concepts of class "AJUSTE" are added to NOGR. A concept that meets both
                ' tests is counted in PERC and in NOGR.
                If _CONCEPTO.TipoConcepto.Trim = "P" And _CONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS.Item("NOGR").Total += _CONCEPTO.Total
                End If

            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        Finally

        End Try
    End Function




End Class
