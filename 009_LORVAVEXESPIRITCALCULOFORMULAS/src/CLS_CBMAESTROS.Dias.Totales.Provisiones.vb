' Payroll formulas for one worker and one period. They count vacation, in-force, payroll and
' seventh-day days, then compute the social-welfare exemption, the exempt totals and their
' deductible split, and employer provisions for IMSS, INFONAVIT, year-end bonus and vacations.
' Each function takes the worker, the period and the concept collection, writes Totals (and
' sometimes Cap1) into that collection, and returns no value. Later formulas read Totals stored by
' earlier ones (DVAC, DNOM, DVIG, SEPD, DAUS), and DNOM and SEPD each read the other, so call
' order decides every result. Any exception is shown in a message box and stops that one function,
' leaving later concepts unwritten.
Imports System.Data
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CLS_CALCULO
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_CBMAESTROS : Implements I_FORMULARIO

    ''' <summary>
    ''' Counts vacation days for the period from the global vacations table, unless the user
    ''' captured DVAC directly.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    Dim DiasV As Integer = 0
                    ' A captured concept overrides the calculation: its Cap1 becomes the Total as
                    ' entered.
                    If .Item("DVAC").Capturado Then
                        .Item("DVAC").Total = .Item("DVAC").Cap1
                    Else
                        Dim whr As String
                        Dim fInicial As Date
                        Dim fFinal As Date
                        ' TipoCorteVacaciones "A" counts over the period's cutoff window; any
                        ' other value uses the period's own start and end dates.
                        If gPARAMS02.TipoCorteVacaciones = "A" Then
                            fInicial = mPERIODO.FechaCorteInicial
                            fFinal = mPERIODO.FechaCorteFinal
                        Else
                            fInicial = mPERIODO.FechaInicial
                            fFinal = mPERIODO.FechaFinal
                        End If
                        ' A last movement inside the window (for example a hire or re-entry) moves
                        ' the start date up to it, so earlier vacation rows are not counted.
                        If (mTRABAJADOR.FechaUltimoMov >= fInicial And mTRABAJADOR.FechaUltimoMov <= fFinal) Then
                            fInicial = mTRABAJADOR.FechaUltimoMov
                        End If
                        whr = "(CLAVE_TRABAJADOR='" + mTRABAJADOR.Clave.Trim + "') and " &
                              "(FECHA>='" & Format(fInicial, "dd/MM/yyyy") & "' and " &
                              "FECHA<='" & Format(fFinal, "dd/MM/yyyy") & "') and " &
                              "(CLAVE_AUSENTISMO ='V')"
                        ' Each matching row counts as one day, so two 'V' rows on the same date
                        ' count as two days.
                        DiasV = gdtVACACIONES.Select(whr).Length
                        .Item("DVAC").Total = DiasV
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Days in force are the worker's worked days minus paid-leave days (DVAC + DIASC + DPXP), read
    ''' from Totals already stored in the collection.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim aT As CLS_TRABAJADORc
        Dim aP As CLS_PERIODO
        Dim aC As CLS_COLLECTION_CONCEPTOS

        Dim VACACIONES As Double = 0
        Dim INCAPACIDAD As Double = 0
        Dim AUSENTISMO As Double = 0

        Try
            aT = mTRABAJADOR
            aP = mPERIODO
            aC = mCONCEPTOS

            With aC
                If .Item("DVIG").Capturado Then
                    aC.Item("DVIG").Total = aC.Item("DVIG").Cap1
                Else
                    VACACIONES = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPXP").Total
                    ' Sum of the absence concepts, used only for the fortnightly rule below.
                    AUSENTISMO = .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                    'Calculando los Dias de vigencia
                    .Item("DVIG").Total = aT.DiasTrabajados - VACACIONES

                    'Calculando los Dias de vigencia
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' With PagoVigencia "NO", a period whose category starts with "Q" and that
                        ' has 15 or more absence days gets exactly 15 in-force days, replacing the
                        ' subtraction above.
                        If Mid(aP.Categoria, 1, 1) = "Q" And AUSENTISMO >= 15 Then
                            .Item("DVIG").Total = 15
                        End If
                    End If
                    ' Clamping keeps paid-leave days above DiasTrabajados from giving negative
                    ' days.
                    If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" + aT.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Payroll days, with three paths: a captured DNOM is used directly, a captured DVIG is copied,
    ''' and otherwise the days are calculated according to PagoVigencia.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim aT As CLS_TRABAJADORc
        Dim aC As CLS_COLLECTION_CONCEPTOS

        Dim VACACIONES As Double = 0
        Dim INCAPACIDAD As Double = 0
        Dim AUSENTISMO As Double = 0
        Dim CONTRATOS As Double = 0
        Dim DnomA As Double = 0

        Try
            aT = mTRABAJADOR
            aC = mCONCEPTOS

            With aC
                ' The captured value is also written to DVIG, so both concepts agree for later
                ' formulas.
                If .Item("DNOM").Capturado Then
                    aC.Item("DNOM").Total = aC.Item("DNOM").Cap1
                    aC.Item("DVIG").Total = aC.Item("DNOM").Cap1
                Else
                    ' Copies the DVIG Total, which c_DVIG_DiasTrabajados set from its Cap1 if that
                    ' function has already run.
                    If .Item("DVIG").Capturado Then
                        aC.Item("DNOM").Total = aC.Item("DVIG").Total
                    Else
                        If gPARAMS02.PagoVigencia = "SI" Then
                            .Item("DNOM").Total = aT.DiasTrabajados - .Item("DVAC").Total
                            DnomA = .Item("DNOM").Total
                            ' Both locals are still 0 at this point, so this amounts to
                            ' DiasTrabajados - DVAC + SEPD.
                            .Item("DNOM").Total = DnomA - (VACACIONES + AUSENTISMO) + .Item("SEPD").Total
                        Else
                            'Calculando los dias trabajados para sueldo grabable: dias trabajados - pago =(-)sueldos a integrantes (-)incapacidades (-)ausentismo
                            'DIASTRABAJADOS + SEPTIMO DIA
                            CONTRATOS = aT.DiasTrabajados + .Item("SEPD").Total
                            'DIASVACACION + DIASAGUINALDO
                            VACACIONES = .Item("DVAC").Total + .Item("DIASC").Total
                            AUSENTISMO = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total

                            ' Example: DiasTrabajados 15, SEPD 0, DVAC 2 and DIASC 0 give 13. With
                            ' DIASF 1 and DINCAP 3, DAUS becomes 4 and DNOM ends at 9.
                            .Item("DNOM").Total = CONTRATOS - VACACIONES
                            If .Item("DNOM").Total < 0 Then .Item("DNOM").Total = 0
                            'SETEO para todos los movimientos de ausentismo
                            .Item("DIASF").Cap1 = .Item("DIASF").Total
                            .Item("DINCAP").Cap1 = .Item("DINCAP").Total
                            .Item("DIASM").Cap1 = .Item("DIASM").Total
                            .Item("DIAST").Cap1 = .Item("DIAST").Total
                            .Item("DIASO").Cap1 = .Item("DIASO").Total
                            .Item("DIASP").Cap1 = .Item("DIASP").Total
                            .Item("DIASR").Cap1 = .Item("DIASR").Total
                            .Item("DIASS").Cap1 = .Item("DIASS").Total
                            ' Each absence Total is copied into its Cap1 above, so DAUS Cap1 and
                            ' DAUS Total hold the same sum of the eight absence concepts.
                            .Item("DAUS").Cap1 = .Item("DINCAP").Cap1 + .Item("DIASM").Cap1 + .Item("DIAST").Cap1 + .Item("DIASF").Cap1 + .Item("DIASO").Cap1 + .Item("DIASP").Cap1 + .Item("DIASR").Cap1 + .Item("DIASS").Cap1
                            .Item("DAUS").Total = .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                            .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                            ' The clamp above ran before this subtraction, so the result can go
                            ' negative again until the final clamp.
                            .Item("DNOM").Total = .Item("DNOM").Total - .Item("DAUS").Total
                        End If
                    End If
                End If
                ' Applies on every path, including captured values.
                If .Item("DNOM").Total < 0 Then .Item("DNOM").Total = 0
            End With
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" + aT.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Seventh-day pay is one day per six days, taken from DNOM or DVIG. This function also
    ''' overwrites DAUS, which the IMSS and INFONAVIT provisions later read.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim aT As CLS_TRABAJADORc
        Try
            aT = mTRABAJADOR
            Dim aP As CLS_PERIODO = mPERIODO
            Dim aC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim aux As Object
            If (gPARAMS02.PagoVigencia = "NO") Then
                aux = aC.Item("DNOM").Total / 6
            Else
                aux = aC.Item("DVIG").Total / 6
            End If
            ' One seventh day per six days. For example, DNOM 12 gives Cap1 2, and a base of 9
            ' (DNOM or DVIG per PagoVigencia) gives Total 1.5.
            aC.Item("SEPD").Cap1 = (aC.Item("DNOM").Total / 6)
            aC.Item("SEPD").Total = aux
            ' Seven-day periods get no seventh day at all; both values are zeroed.
            If aP.Dias = 7 Then
                aC.Item("SEPD").Cap1 = 0
                aC.Item("SEPD").Total = 0
            End If

            ' With PagoVigencia "NO", DAUS is rebuilt as the same eight-absence sum used in
            ' c_DNOM_DiasDeNomina. Otherwise it is fixed at 7, which the INFONAVIT provision then
            ' subtracts as absence days.
            If gPARAMS02.PagoVigencia = "NO" Then
                aC.Item("DAUS").Total = (CDbl(aC.Item("DIASF").Total) + CDbl(aC.Item("DINCAP").Total) + CDbl(aC.Item("DIASM").Total) + CDbl(aC.Item("DIAST").Total) + CDbl(aC.Item("DIASO").Total) + CDbl(aC.Item("DIASP").Total) + CDbl(aC.Item("DIASR").Total) + CDbl(aC.Item("DIASS").Total))
            Else
                aC.Item("DAUS").Total = 7
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" + aT.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the social-welfare perceptions into concept 49 and caps the exempt part EX49 at a daily
    ''' base times payroll days.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim cxc_Dias As Integer
                Dim auxTotal As Double
                Dim auxClave As String
                ' CInt rounds half to even, so 14.5 days gives 14 and 15.5 gives 16.
                cxc_Dias = CInt(.Item("DNOM").Total + .Item("DPEND").Total)
                ' Example: a daily base of 100 and 15 days give a cap of 1500. A 49 Total of 1800
                ' then gives EX49 1500, and a Total of 1200 gives 1200.
                auxTotal = Decimal.Truncate(CDec(CDbl(IIf(.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * cxc_Dias))
                For Each mc As CLS_CONCEPTO In mCONCEPTOS
                    ' The commas around the key match whole keys in the comma-separated list, so
                    ' neither "4" nor "9" matches "49,".
                    auxClave = mc.Clave.Trim + ","
                    ' Spaces are stripped from the list first. A key at the end of the list
                    ' matches only if the list ends with a comma, because the search text always
                    ' ends in one.
                    If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), "," & auxClave) And _
                       mc.TipoConcepto.Trim = "P" Then
                        ' This adds onto whatever 49 Total is already stored; nothing in this
                        ' function sets it to zero first.
                        .Item("49").Total += mc.Total
                    End If
                Next
                .Item("EX49").Total = Math.Min(.Item("49").Total, auxTotal)
            End With
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " + ex.Message)
        End Try
    End Function

    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim acc As Double = 0
            For Each mc As CLS_CONCEPTO In mCONCEPTOS
                ' And binds tighter than Or, so concept 49 adds its Exento even when it is not a
                ' perception or its Total is zero.
                If mc.TipoConcepto.Trim = "P" And mc.Total <> 0 Or mc.Clave.Trim = "49" Then
                    acc += mc.Exento
                End If
            Next
            mCONCEPTOS.Item("EXEN").Total = acc
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " + ex.Message)
        End Try
    End Function

    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim fact As Double
                Dim exDed As Double
                Dim exNDe As Double
                ':::SUBSIDIO, impuesto sobre la renta
                If gPARAMS02.FactorSubcidio <> 0 Then
                    fact = gPARAMS02.FactorSubcidio / 100
                    exDed = .Item("EXEN").Total * fact
                    exNDe = .Item("EXEN").Total - exDed

                    .Item("EXDED").Total = exDed
                    .Item("EXNDE").Total = exNDe
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " + ex.Message)
        End Try
    End Function

    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '::PERCEPCION GRAVADA 1
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Employer IMSS provision, built from eight parts. Each part multiplies a daily amount by the
    ''' period days (plus one seventh day for categories starting with "S", less disability and
    ''' absence days) and by a percentage from the latest rate row. PROIV and PROCV keep two of the
    ''' parts separately.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim aPeriodo As CLS_PERIODO
        Dim aConceptos As CLS_COLLECTION_CONCEPTOS
        Dim drPorcImss As DataRow
        Dim RowsPorcImss() As DataRow
        Dim SMDF, TOTAL_ME3DF, TOTAL_ME3, PROVISION_FIJA_PATRONAL, PROVISION_EXCEDENTE_PATRONAL, PROVISION_PRESTACIONES As Double
        Dim PORCENTAJE_CUOTA_FIJA_PATRONAL, PORCENTAJE_CUOTA_EXCEDENTE_PATRONAL, PORCENTAJE_PRESTACIONES, PORCENTAJE_INVALIDEZ_VIDA_PATRONAL, PROVISION_INVALIDEZ_VIDA_PATRONAL As Double
        Dim PROVISION_INVALIDEZ_VIDA_CUOTA_SOCIAL, PORCENTAJE_CUOTA_SOCIAL, PORCENTAJE_APORTACION_INFONAVIT, PORCENTAJE_RETIRO As Double
        Dim PROVISION_CENSANTIAS_VEJEZ, BASE_INFONAVIT, PROVISION_APORTACION_INFONAVIT, PORCENTAJE_CENSANTIAS_VEJEZ_PATRONAL, PORCENTAJE_PRIMA_RIESGO_TRABAJO_PATRONAL As Double
        Dim PROVISION_PRIMA_RIESGO_TRABAJO_PATRONAL As Double
        Dim cuantos_dias As Double
        Dim fin_mes, DAUS, INCAP As Integer
        Dim CUOTA_VIVIENDA_PATRONAL_APLICADO, PORCENTAJE_CUOTA_VIVIENDA_PATRONAL As Double
        Try
            aPeriodo = mPERIODO
            aConceptos = mCONCEPTOS

            SMDF = IIf(aConceptos.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' The thresholds of 25 and 3 times the daily base decide when the social-quota and
            ' housing parts are capped and when the excess quota applies.
            TOTAL_ME3DF = SMDF * 25
            TOTAL_ME3 = SMDF * 3

            Dim SeptimoDia As Integer
            SeptimoDia = IIf(Mid(aPeriodo.Categoria, 1, 1) = "S", 1, 0)
            cuantos_dias = System.DateTime.DaysInMonth(Year(aPeriodo.FechaInicial), DateAndTime.Month(aPeriodo.FechaInicial))
            fin_mes = 0
            ' Sorting by FECHA descending and taking the first row picks the most recent rate row
            ' dated on or before now. With no row, every percentage stays 0.
            RowsPorcImss = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            If RowsPorcImss.Length > 0 Then
                drPorcImss = RowsPorcImss(0)
                PORCENTAJE_CUOTA_FIJA_PATRONAL = drPorcImss("cfp")
                PORCENTAJE_CUOTA_EXCEDENTE_PATRONAL = drPorcImss("cpp")
                PORCENTAJE_PRESTACIONES = drPorcImss("pdp")
                PORCENTAJE_INVALIDEZ_VIDA_PATRONAL = drPorcImss("crpp")
                PORCENTAJE_CUOTA_SOCIAL = drPorcImss("ivp")
                PORCENTAJE_APORTACION_INFONAVIT = drPorcImss("guard")
                PORCENTAJE_RETIRO = drPorcImss("ivst")
                ' Only these three columns are guarded against DBNull; a null in any other column
                ' raises an error, the message is shown, and no output is written.
                PORCENTAJE_CENSANTIAS_VEJEZ_PATRONAL = IIf(Not IsDBNull(drPorcImss("retiro")), drPorcImss("retiro"), 0)
                CUOTA_VIVIENDA_PATRONAL_APLICADO = IIf(Not IsDBNull(drPorcImss("cvp")), drPorcImss("cvp"), 0)
                PORCENTAJE_CUOTA_VIVIENDA_PATRONAL = IIf(Not IsDBNull(drPorcImss("APINF")), drPorcImss("APINF"), 0)
            End If
            ':::incapacidades, dias descontados
            DAUS = aConceptos.Item("DAUS").Total - aConceptos.Item("DINCAP").Total
            ' DAUS here excludes disability days, which are subtracted separately as INCAP. Both
            ' are converted to Integer, with half-to-even rounding.
            INCAP = aConceptos.Item("DINCAP").Total
            ' A worker with no employer-registration row gets a work-risk rate of 0.
            RowsPorcImss = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If RowsPorcImss.Length > 0 Then
                drPorcImss = RowsPorcImss(0)
                PORCENTAJE_PRIMA_RIESGO_TRABAJO_PATRONAL = drPorcImss("RIESGO_TRABAJO")
            Else
                PORCENTAJE_PRIMA_RIESGO_TRABAJO_PATRONAL = 0
            End If
            '::provision fija patronal
            PROVISION_FIJA_PATRONAL = SMDF * (aPeriodo.Dias + SeptimoDia + fin_mes - INCAP) * (PORCENTAJE_CUOTA_FIJA_PATRONAL / 100)
            '::provision excedente patronal
            If (mTRABAJADOR.SueldoIntegrado > TOTAL_ME3) Then
                ' Example: base 100, SueldoIntegrado 400, Dias 7, category "S" and INCAP 1 give 7
                ' days. The excess quota is then (400 - 300) × 7 × rate / 100.
                PROVISION_EXCEDENTE_PATRONAL = (mTRABAJADOR.SueldoIntegrado - TOTAL_ME3) * (aPeriodo.Dias + SeptimoDia + fin_mes - INCAP) * (PORCENTAJE_CUOTA_EXCEDENTE_PATRONAL / 100)
            Else
                PROVISION_EXCEDENTE_PATRONAL = 0
            End If
            '::provision prestaciones en dinero patronal
            PROVISION_PRESTACIONES = (mTRABAJADOR.SueldoIntegrado) * (aPeriodo.Dias + SeptimoDia + fin_mes - INCAP) * (PORCENTAJE_PRESTACIONES / 100)
            '::provision invalidez y vida patronal
            PROVISION_INVALIDEZ_VIDA_PATRONAL = (mTRABAJADOR.SueldoIntegrado) * (aPeriodo.Dias + SeptimoDia + fin_mes - INCAP) * (PORCENTAJE_INVALIDEZ_VIDA_PATRONAL / 100)
            '::provision prima de riesgo de trabajo patronal
            PROVISION_PRIMA_RIESGO_TRABAJO_PATRONAL = (mTRABAJADOR.SueldoIntegrado) * (aPeriodo.Dias + SeptimoDia + fin_mes - (INCAP + DAUS)) * (PORCENTAJE_PRIMA_RIESGO_TRABAJO_PATRONAL / 100)
            '::provision invalidez, vida y censantias en edad avanzada y vejez de la cuota social
            If (mTRABAJADOR.SueldoIntegrado >= TOTAL_ME3DF) Then
                ' At or above 25 times the base, the daily amount is the base times the "ivst"
                ' rate value rather than the integrated salary.
                PROVISION_INVALIDEZ_VIDA_CUOTA_SOCIAL = SMDF * PORCENTAJE_RETIRO * (aPeriodo.Dias + SeptimoDia - (INCAP + DAUS)) * (PORCENTAJE_CUOTA_SOCIAL / 100)  '15Abr2009 se cambio el tope de la cuota  social
            Else
                PROVISION_INVALIDEZ_VIDA_CUOTA_SOCIAL = mTRABAJADOR.SueldoIntegrado * (aPeriodo.Dias + SeptimoDia + fin_mes - (INCAP + DAUS)) * (PORCENTAJE_CUOTA_SOCIAL / 100)  '15Abr2009 se cambio el tope de la cuota  social
            End If
            '::provision invalidez, vida y censantias en edad avanzada y vejez del retiro
            PROVISION_CENSANTIAS_VEJEZ = mTRABAJADOR.SueldoIntegrado * (aPeriodo.Dias + SeptimoDia + fin_mes - (INCAP + DAUS)) * (PORCENTAJE_APORTACION_INFONAVIT / 100)
            ':::INFONAVIT
            If (mTRABAJADOR.SueldoIntegrado >= TOTAL_ME3DF) Then
                PROVISION_APORTACION_INFONAVIT = SMDF * PORCENTAJE_RETIRO * (aPeriodo.Dias + SeptimoDia + fin_mes - (INCAP + DAUS)) * (CUOTA_VIVIENDA_PATRONAL_APLICADO / 100)
                BASE_INFONAVIT = (aConceptos.Item("DNOM").Total + aConceptos.Item("SEPD").Total + aConceptos.Item("DPEND").Total) * (PORCENTAJE_CUOTA_VIVIENDA_PATRONAL / 100)
            Else
                PROVISION_APORTACION_INFONAVIT = mTRABAJADOR.SueldoIntegrado * (aPeriodo.Dias + SeptimoDia + fin_mes - (INCAP + DAUS)) * (CUOTA_VIVIENDA_PATRONAL_APLICADO / 100)
                BASE_INFONAVIT = mTRABAJADOR.SueldoIntegrado * (aConceptos.Item("DNOM").Total + aConceptos.Item("SEPD").Total + aConceptos.Item("DPEND").Total) * (PORCENTAJE_CUOTA_VIVIENDA_PATRONAL / 100)
            End If

            ' PIMSP below also includes these two stored parts.
            aConceptos.Item("PROIV").Total = PROVISION_INVALIDEZ_VIDA_CUOTA_SOCIAL
            aConceptos.Item("PROCV").Total = PROVISION_APORTACION_INFONAVIT
            '::se determina la provision al imss
            aConceptos.Item("PIMSP").Total = PROVISION_FIJA_PATRONAL + PROVISION_EXCEDENTE_PATRONAL + PROVISION_PRESTACIONES + PROVISION_INVALIDEZ_VIDA_PATRONAL + PROVISION_PRIMA_RIESGO_TRABAJO_PATRONAL + PROVISION_INVALIDEZ_VIDA_CUOTA_SOCIAL + PROVISION_CENSANTIAS_VEJEZ + PROVISION_APORTACION_INFONAVIT
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' INFONAVIT provision at 5% of the integrated salary over the period's paid days minus absence
    ''' days.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim aux As Integer

                        aux = IIf(Mid(.Categoria, 1, 1) = "S", 1, 0)
                        Dim cuantos_dias As Integer = System.DateTime.DaysInMonth(Year(.FechaInicial), DateAndTime.Month(.FechaInicial)) '14may2009
                        Dim fin_mes As Integer = 0

                        ' An extra day is added only when all five conditions hold. Every operand
                        ' is evaluated, because And does not short-circuit.
                        If cuantos_dias = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                            fin_mes = 1
                        End If
                        'DIAS DE AUSENCIA
                        Dim FALTAS As Integer
                        ' DAUS is whatever was stored last, for instance 7 after c_SEPD_SeptimoDia
                        ' ran with PagoVigencia "SI". Example: SueldoIntegrado 500, Dias 15,
                        ' fin_mes 1 and FALTAS 1 give 500 × 15 × 0.05 = 375.
                        FALTAS = mCONCEPTOS.Item("DAUS").Total
                        '::PROVISION DEL INFONAVIT
                        '2010
                        mCONCEPTOS.Item("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (.Dias + aux + fin_mes - FALTAS) * (0.05) '5% del sueldo integrado
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " + ex.Message)
        End Try
    End Function

    '9dic2021
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Year-end bonus provision. Bonus days come from the integration-factor row for the worker
        ' type and seniority, prorated per day of the year over the period's paid days.
        Dim aC As CLS_COLLECTION_CONCEPTOS
        Dim aT As CLS_TRABAJADORc
        Dim aP As CLS_PERIODO
        Dim rowsEsquema As DataRow()
        Dim Pago_Aguinaldo As Double
        Try
            aC = mCONCEPTOS
            aT = mTRABAJADOR
            aP = mPERIODO
            Dim aux As Integer
            aux = IIf(Mid(aP.Categoria, 1, 1) = "S", 1, 0)
            Dim cuantos_dias As Integer = System.DateTime.DaysInMonth(Year(aP.FechaInicial), DateAndTime.Month(aP.FechaInicial))
            Dim fin_mes As Integer = 0
            ' This is the same month-end extra-day rule used in c_PINFP_PROVISION_INFONAVIT_.
            If cuantos_dias = 31 And Mid(aP.Categoria, 1, 1) = "Q" And aP.IsMesFin And Mid(aT.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                fin_mes = 1
            End If
            Dim planaguinaldo, planvacaciones As Double
            Dim Antiguedad, FactorAguinaldo As Integer
            ' Counts full years of service from the hire date to the period end, plus one. Hiring
            ' late in one year with the period ending early in the next gives 1.
            Antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' With no matching row, planaguinaldo stays 0 and AGUI is stored as 0.
            rowsEsquema = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")
            If rowsEsquema.Length > 0 Then
                FactorAguinaldo = CInt(rowsEsquema(0).Item("dias_aguinaldo"))
                ' The / operator gives a Double, so the Integer factor is not truncated. Example:
                ' 15 days, DNOM 15 and SueldoDiario 365 give 15/365 × 15 × 365 = 225.
                planaguinaldo = (FactorAguinaldo / 365) * (aC.Item("DNOM").Total + aC.Item("SEPD").Total + aC.Item("DPEND").Total + fin_mes) * mTRABAJADOR.SueldoDiario
            End If
            aC.Item("AGUI").Total = planaguinaldo
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " + ex.Message)
        End Try
    End Function

    '9dic2021
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Vacation provision, following the same steps as the year-end bonus but using the row's
        ' dias_vacaciones column and writing PVAC.
        Dim aConceptos As CLS_COLLECTION_CONCEPTOS
        Dim aT As CLS_TRABAJADORc
        Dim aP As CLS_PERIODO
        Dim rowsEsquema As DataRow()
        Dim planvacaciones As Double
        Try
            aConceptos = mCONCEPTOS
            aT = mTRABAJADOR
            aP = mPERIODO
            ':::PROVISION DE VACACIONES
            ':::DIAS TRABAJADOS
            Dim aux As Integer
            aux = IIf(Mid(aP.Categoria, 1, 1) = "S", 1, 0)
            Dim cuantos_dias As Integer = System.DateTime.DaysInMonth(Year(aP.FechaInicial), DateAndTime.Month(aP.FechaInicial))
            Dim fin_mes As Integer = 0
            If cuantos_dias = 31 And Mid(aP.Categoria, 1, 1) = "Q" And aP.IsMesFin And Mid(aT.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                fin_mes = 1
            End If
            Dim FactorVacaciones, Antiguedad As Integer
            ' The same full-year count as the year-end bonus, so an anniversary reached moves the
            ' worker to the next seniority row.
            Antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            rowsEsquema = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")
            If rowsEsquema.Length > 0 Then
                FactorVacaciones = CInt(rowsEsquema(0).Item("dias_vacaciones"))
                ' Example: 12 vacation days, DNOM 14, SEPD 2, DPEND 0 and SueldoDiario 200 give
                ' 12/365 × 16 × 200 ≈ 105.21.
                planvacaciones = (FactorVacaciones / 365) * (aConceptos.Item("DNOM").Total + aConceptos.Item("SEPD").Total + aConceptos.Item("DPEND").Total + fin_mes) * mTRABAJADOR.SueldoDiario
            End If
            aConceptos.Item("PVAC").Total = planvacaciones
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " + ex.Message)
        End Try
    End Function

End Class
