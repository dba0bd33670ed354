' Computes one worker's payroll day counts (vacation, rest, absence, paid and effective days) and
' employer provisions (benefit exemption, social-security quotas, housing fund, year-end bonus)
' for one period. Every function reads and writes Total and Cap1 on entries of the shared concept
' collection, so each result depends on Totals set by functions run earlier; DNOM, DVIG, DAUS and
' DINCAP, for instance, feed the provisions. A concept flagged Capturado usually keeps its
' captured Cap1 value instead of being computed. Each function catches its own exceptions, shows
' them in a message box without rethrowing, and leaves behind whatever it had already written.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_ENGINE

Partial Public Class CLS_DRATAVO_518 : Implements I_FORMULARIO


#Region "CONCEPTOS DE NOMINA"


#Region "DIAS NOMINA"
    ''' <summary>
    ''' Counts a worker's rest-for-vacation days as the number of matching rows in the global
    ''' absence table, one row per day, unless the value was captured. When PagoVigencia is not "NO"
    ''' and nothing was captured, DIASX Total is left untouched.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim lTotal As Integer = 0

            With conceptos
                If .Item("DIASX").Capturado Then
                    .Item("DIASX").Total = .Item("DIASX").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim lSELECT As String
                        Dim fha1 As Date
                        Dim fha2 As Date
                        ' TipoCorteAusentismo "A" counts over the period's cutoff dates; any other
                        ' value counts over the period's own start and end dates.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            fha1 = periodo.FechaCorteInicial
                            fha2 = periodo.FechaCorteFinal
                        Else
                            fha1 = periodo.FechaInicial
                            fha2 = periodo.FechaFinal
                        End If
                        ' If the worker's last movement falls inside the window, counting starts
                        ' there: with a window from day 1 to day 15 and a last movement on day 10,
                        ' only rows dated 10 through 15 count. A last-movement value that CDate
                        ' cannot convert throws and ends up in the Catch.
                        If (CDate(trabajador.FechaUltimoMov) >= fha1) And (CDate(trabajador.FechaUltimoMov) <= fha2) Then fha1 = CDate(trabajador.FechaUltimoMov)

                        ' Dates are formatted day-first inside quotes, unlike the #MM/dd/yyyy#
                        ' literals used in c_DPE_DiasPermisoEspecial.
                        lSELECT = "(cve146='" & trabajador.Clave.Trim & "') and " &
                                  "(fha194>='" & Format(fha1, "dd/MM/yyyy") & "' and fha194<='" & Format(fha2, "dd/MM/yyyy") & "') and " &
                                  "(tipo ='X')"
                        lTotal = gdtAUSENTISMOSc.Select(lSELECT).Length()
                        .Item("DIASX").Total = lTotal
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts vacation days as rows of type 'V' in the global vacation table inside the window
    ''' chosen by TipoCorteVacaciones, trimmed by the last movement date as in
    ''' c_DIASX_DiasDescansoXVacaciones. c_DIAS_DiasVacaciones also writes DVAC Total, so the one
    ''' that runs last decides the value.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim lTotal As Integer = 0

            With conceptos
                If .Item("DVAC").Capturado Then
                    .Item("DVAC").Total = .Item("DVAC").Cap1
                Else
                    Dim lSELECT As String
                    Dim fha1 As Date
                    Dim fha2 As Date
                    If gPARAMS02.TipoCorteVacaciones = "A" Then
                        fha1 = periodo.FechaCorteInicial
                        fha2 = periodo.FechaCorteFinal
                    Else
                        fha1 = periodo.FechaInicial
                        fha2 = periodo.FechaFinal
                    End If
                    If (CDate(trabajador.FechaUltimoMov) >= fha1) And (CDate(trabajador.FechaUltimoMov) <= fha2) Then fha1 = CDate(trabajador.FechaUltimoMov)

                    lSELECT = "(CLAVE_TRABAJADOR='" & trabajador.Clave.Trim & "') and " &
                                "(FECHA>='" & Format(fha1, "dd/MM/yyyy") & "' and FECHA<='" & Format(fha2, "dd/MM/yyyy") & "') and " &
                                   "(CLAVE_AUSENTISMO ='V')"
                    lTotal = gdtVACACIONES.Select(lSELECT).Length
                    .Item("DVAC").Total = lTotal
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out the paid days DNOM from days worked, vacation, seventh-day and absence totals that
    ''' must already be set in the collection.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim trabajador As CLS_TRABAJADORc
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim faltas As Double = 0.0
        Dim incapacidades As Double = 0.0
        Dim AusentismoTodos As Double = 0.0
        Try
            trabajador = mTRABAJADOR
            conceptos = mCONCEPTOS
            With conceptos
                ' A captured DNOM also overwrites DVIG Total, so both day counts agree.
                If .Item("DNOM").Capturado Then
                    .Item("DNOM").Total = .Item("DNOM").Cap1

                    .Item("DVIG").Total = .Item("DNOM").Cap1
                Else
                    ' Reads DVIG Total rather than its Cap1, so c_DVIG_DiasTrabajados must already
                    ' have run for a captured DVIG to be copied here.
                    If .Item("DVIG").Capturado Then
                        .Item("DNOM").Total = .Item("DVIG").Total
                    Else
                        ' Here faltas and incapacidades are still 0, so the result is
                        ' DiasTrabajados minus DVAC plus SEPD; for example 15 - 2 + 2.5 = 15.5.
                        If gPARAMS02.PagoVigencia = "SI" Then
                            .Item("DNOM").Total = trabajador.DiasTrabajados - .Item("DVAC").Total
                            AusentismoTodos = .Item("DNOM").Total
                            .Item("DNOM").Total = AusentismoTodos - (faltas + incapacidades) + .Item("SEPD").Total

                        Else

                            ' SEPD Total is read as it stands now, while c_SEPD_SeptimoDia itself
                            ' derives SEPD from DNOM and DVIG, so the two values depend on which
                            ' runs first.
                            AusentismoTodos = trabajador.DiasTrabajados + .Item("SEPD").Total


                            faltas = .Item("DVAC").Total + .Item("DIASC").Total
                            incapacidades = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total

                            .Item("DNOM").Total = AusentismoTodos - faltas

                            ' This clamp runs before the absences are taken off, so the final
                            ' clamp at the end is still needed.
                            If .Item("DNOM").Total < 0 Then .Item("DNOM").Total = 0

                            ' Copies each absence total into its Cap1. A later call to
                            ' c_DINCAP_DiasIncapacidad then sees a nonzero Cap1 and keeps this
                            ' value.
                            .Item("DIASF").Cap1 = .Item("DIASF").Total
                            .Item("DINCAP").Cap1 = .Item("DINCAP").Total
                            .Item("DIASM").Cap1 = .Item("DIASM").Total
                            .Item("DIAST").Cap1 = .Item("DIAST").Total
                            .Item("DIASO").Cap1 = .Item("DIASO").Total
                            .Item("DIASP").Cap1 = .Item("DIASP").Total
                            .Item("DIASR").Cap1 = .Item("DIASR").Total
                            .Item("DIASS").Cap1 = .Item("DIASS").Total

                            .Item("DAUS").Cap1 = .Item("DINCAP").Cap1 + .Item("DIASM").Cap1 + .Item("DIAST").Cap1 + .Item("DIASF").Cap1 + .Item("DIASO").Cap1 + .Item("DIASP").Cap1 + .Item("DIASR").Cap1 + .Item("DIASS").Cap1
                            .Item("DAUS").Total = .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total


                            .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                            ' Worked example: 15 worked + 2.5 seventh day - 2 vacation - 0 DIASC
                            ' gives 15.5; absences totalling 3 leave DNOM at 12.5.
                            .Item("DNOM").Total = .Item("DNOM").Total - .Item("DAUS").Total
                        End If
                    End If
                End If
                ' Applies to every branch, including captured values, so DNOM never ends below
                ' zero.
                If .Item("DNOM").Total < 0 Then .Item("DNOM").Total = 0

            End With
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

#End Region

#Region "PREVISION SOCIAL"

    ''' <summary>
    ''' Adds up the perception concepts listed in ConceptosPrevisionSocial into concept 49 and caps
    ''' the exempt part EX49 at one daily base wage per paid day.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Storing the Double sum in an Integer rounds half to even, so 12.5 days becomes 12
            ' and 13.5 becomes 14.
            Dim dias_trabajados As Integer = conceptos.Item("DNOM").Total + conceptos.Item("DPEND").Total
            Dim sm As Double
            Dim TOPE As Double

            sm = IIf(conceptos.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' AplicaUma "SI" on concept 49 picks UMA_Diario as the base; otherwise the minimum
            ' wage is used. Example: 100.25 × 15 = 1503.75, truncated to 1503.
            TOPE = Decimal.Truncate(sm * dias_trabajados)

            For Each foo As CLS_CONCEPTO In mCONCEPTOS
                Dim lC = foo.Clave.Trim & ","
                ' Matching is a substring search for the key followed by a comma, so every key in
                ' the list must end with a comma, the last one included. Only type "P" concepts
                ' count, and their totals add onto whatever 49 already holds.
                If InStr(gPARAMS02.ConceptosPrevisionSocial, lC) And foo.TipoConcepto.Trim = "P" Then
                    conceptos.Item("49").Total += foo.Total
                End If
            Next

            ' EX49 takes the 49 total up to TOPE.
            conceptos.Item("EX49").Total = IIf(conceptos.Item("49").Total > TOPE, TOPE, conceptos.Item("49").Total)
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function


#End Region

#Region "DIAS VACACIONES"
    ''' <summary>
    ''' Sets DVAC from the worker's vacation days. A captured zero leaves Total unchanged, and an
    ''' uncaptured worker with zero or negative days also leaves it unchanged.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cProp As Integer
            With conceptos

                If .Item("DVAC").Capturado Then
                    If .Item("DVAC").Cap1 <> 0 Then .Item("DVAC").Total = .Item("DVAC").Cap1
                Else
                    cProp = trabajador.DiasVacaciones
                    If cProp > 0 Then
                        .Item("DVAC").Total = cProp
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Effective days DVIG are days worked minus justified absences (DVAC + DIASC + DPXP); for
    ''' example 15 - (2 + 1 + 0) = 12. The result is clamped at zero.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim trabajador As CLS_TRABAJADORc
        Dim paquete As CLS_PERIODO
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim AusentismoJusti As Double = 0
        Dim AusentismoInJusti As Double = 0

        Try
            trabajador = mTRABAJADOR
            paquete = mPERIODO
            conceptos = mCONCEPTOS
            With conceptos
                If .Item("DVIG").Capturado Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else
                    AusentismoJusti = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPXP").Total
                    AusentismoInJusti = .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                    .Item("DVIG").Total = trabajador.DiasTrabajados - AusentismoJusti
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' Unjustified absences are never subtracted here. They are only compared:
                        ' in a "Q" period category under PagoVigencia "NO", exceeding days worked
                        ' resets DVIG to the full days worked.
                        If Mid(paquete.Categoria, 1, 1) = "Q" And AusentismoInJusti > trabajador.DiasTrabajados Then .Item("DVIG").Total = trabajador.DiasTrabajados
                    End If
                    If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & trabajador.Clave.Trim & "): " & ex.Message)
        End Try
        Exit Function
    End Function

    ''' <summary>
    ''' Derives the seventh-day concept as one sixth of the paid days (Cap1, from DNOM) and of the
    ''' effective days (Total, from DVIG). It also rewrites DAUS Total.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim trabajador As CLS_TRABAJADORc
        Try
            trabajador = mTRABAJADOR
            Dim paquete As CLS_PERIODO = mPERIODO
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Importe As Double

            If gPARAMS02.PagoVigencia = "NO" Then
                Importe = conceptos.Item("DNOM").Total / 6
            Else
                Importe = conceptos.Item("DVIG").Total / 6
            End If
            ' Example: DNOM 12 gives Cap1 2, and DVIG 15 gives Total 2.5.
            conceptos.Item("SEPD").Cap1 = conceptos.Item("DNOM").Total / 6
            conceptos.Item("SEPD").Total = conceptos.Item("DVIG").Total / 6

            ' A seven-day period pays no separate seventh day, so both values drop to zero.
            If paquete.Dias = 7 Then
                conceptos.Item("SEPD").Cap1 = 0
                conceptos.Item("SEPD").Total = 0
            End If


            ' Rebuilds DAUS from the eight absence totals, matching c_DNOM_DiasDeNomina, when
            ' PagoVigencia is "NO"; otherwise DAUS Total is set to a fixed 7.
            If gPARAMS02.PagoVigencia = "NO" Then
                conceptos.Item("DAUS").Total = conceptos.Item("DIASF").Total + conceptos.Item("DINCAP").Total + conceptos.Item("DIASM").Total + conceptos.Item("DIAST").Total + conceptos.Item("DIASO").Total + conceptos.Item("DIASP").Total + conceptos.Item("DIASR").Total + conceptos.Item("DIASS").Total
            Else
                conceptos.Item("DAUS").Total = 7
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & trabajador.Clave.Trim & "): " & ex.Message)
        End Try
        Exit Function
    End Function

#End Region

#Region "AUSENTISMOS"

    ''' <summary>
    ''' DAUS takes its Cap1 when it is nonzero or captured, else the worker's DiasAusentismo.
    ''' Because c_DNOM_DiasDeNomina writes DAUS Cap1, a later call here keeps that sum.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            If (Not (conceptos.Item("DAUS").Cap1 = 0)) Or conceptos.Item("DAUS").Capturado Then
                conceptos.Item("DAUS").Total = conceptos.Item("DAUS").Cap1
            Else
                conceptos.Item("DAUS").Total = trabajador.DiasAusentismo
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function
#End Region


#Region "PERMISOS"
    ''' <summary>
    ''' Counts special-permission days as the worker's absence rows of type 'PE' dated within the
    ''' period, inclusive. With no absence table, the count stays 0 and DPE is still written as 0.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO

            Dim ausentismos As DataTable = trabajador.GetAusentismos
            Dim filtro As String
            Dim lLen As Integer

            If Not ausentismos Is Nothing Then
                ' DataTable filter expressions read #...# literals month-first, hence the
                ' MM/dd/yyyy format.
                filtro = "(fecha_ausentismo>=#" & Format$(periodo.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format$(periodo.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                lLen = ausentismos.Select(filtro).Length
            End If

            conceptos.Item("DPE").Total = lLen


        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function
#End Region

#Region "DIAS DESCANSO"

    ''' <summary>
    ''' Copies the worker's rest days straight into DDESC with no capture check.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            mCONCEPTOS.Item("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region "INCAPACIDADES"

    ''' <summary>
    ''' Same rule as c_DAUS_DiasAusentismos: a nonzero or captured Cap1 wins, otherwise the worker's
    ''' DiasIncapacidad is used.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If (Not (conceptos.Item("DINCAP").Cap1 = 0)) Or conceptos.Item("DINCAP").Capturado Then

                conceptos.Item("DINCAP").Total = conceptos.Item("DINCAP").Cap1
            Else
                conceptos.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad

            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

#End Region

#End Region

#Region "IMSS"
    ''' <summary>
    ''' Estimates the employer's social-security provision as the sum of eight quota components.
    ''' Each component is a rate percentage from the newest rate row applied to a daily base times a
    ''' day count reduced by incapacity and, for some components, by other absence days.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim paquete As CLS_PERIODO = mPERIODO
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim izr As DataRow()
            Dim irow As DataRow
            Dim cfp, cat_pat, cint_pat, cguar_pat, csars_pat, ci_vida_trab As Double
            Dim smg As Double
            Dim topeAT As Double
            Dim topeprev As Double
            Dim dias As Integer
            Dim diasm As Integer

            smg = IIf(conceptos.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Two caps in daily base wages: the excess-quota threshold topeAT at 3 and the cap
            ' topeprev at 25. At or above the cap, two components switch to a capped base.
            topeprev = smg * 25
            topeAT = smg * 3     'tope sin aguinaldo    6% s/ diferencia sdi-tope-aguinaldo(1.25mes)
            dias = DateTime.DaysInMonth(Year(paquete.FechaInicial), Month(paquete.FechaInicial))

            Dim ieg, crcv As Double
            Dim vTOT_RCV_PATRONAL As Double

            Dim retiro As Double
            Dim infonavit As Double
            diasm = 0

            ' Takes the newest rate row dated up to the period's final date, so recalculating
            ' an older period uses the rates then in force. If no row matches,
            ' every rate stays 0.
            izr = dbPORCIMSS.Select("FECHA<='" & paquete.FechaFinal & "'", "FECHA DESC")

            If izr.Length > 0 Then
                irow = izr(0)
                cfp = irow.Item("cfp")
                cat_pat = irow.Item("cpp")
                cint_pat = irow.Item("pdp")
                cguar_pat = irow.Item("crpp")
                csars_pat = irow.Item("ivp")
                ci_vida_trab = irow.Item("guard")
                ieg = irow.Item("ivst")
                ' These three columns may be null and fall back to 0; the other rate columns are
                ' converted directly.
                retiro = IIf(IsDBNull(irow.Item("retiro")) = False, irow.Item("retiro"), 0)
                crcv = IIf(IsDBNull(irow.Item("cvp")) = False, irow.Item("cvp"), 0)
                infonavit = IIf(IsDBNull(irow.Item("APINF")) = False, irow.Item("APINF"), 0)
            End If

            Dim prov_cf, prov_cat, prov_cint, prov_cguar, prov_csars, prov_civida, prov_ieg As Double
            Dim prov_rcv As Double
            Dim dias_faltas As Integer
            Dim dias_incap As Integer

            ' Non-incapacity absence days are DAUS minus DINCAP, rounded to an Integer; both must
            ' already be computed.
            dias_faltas = conceptos.Item("DAUS").Total - conceptos.Item("DINCAP").Total
            dias_incap = conceptos.Item("DINCAP").Total

            izr = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")

            ' The retiro rate read from the rate row is replaced by the worker's RIESGO_TRABAJO
            ' from the employer-registry table, or 0 when the worker has no row. That value drives
            ' prov_ieg.
            If izr.Length > 0 Then
                irow = izr(0)
                retiro = irow.Item("RIESGO_TRABAJO")
            Else
                retiro = 0
            End If

            ' diasm is always 0, so each day count here is the period days minus incapacity days.
            prov_cf = (smg * ((paquete.Dias + diasm) - (dias_incap))) * (cfp / 100)
            ' Only the part of SueldoIntegrado above topeAT is charged. Example: SDI 400, base
            ' 100, 15 days, rate 1.1 gives (400 - 300) × 15 × 0.011 = 16.5.
            If mTRABAJADOR.SueldoIntegrado > (topeAT) Then
                prov_cat = ((mTRABAJADOR.SueldoIntegrado) - topeAT) * ((paquete.Dias + diasm) - (dias_incap)) * (cat_pat / 100)
            Else
                prov_cat = 0
            End If
            prov_cint = (mTRABAJADOR.SueldoIntegrado * ((paquete.Dias + diasm) - (dias_incap))) * (cint_pat / 100)
            prov_cguar = (mTRABAJADOR.SueldoIntegrado * ((paquete.Dias + diasm) - (dias_incap))) * (cguar_pat / 100)
            prov_ieg = (mTRABAJADOR.SueldoIntegrado * ((paquete.Dias + diasm) - (dias_incap + dias_faltas))) * (retiro / 100)


            ' At or above the cap, the base becomes smg times the ivst value ieg instead of
            ' SueldoIntegrado.
            If mTRABAJADOR.SueldoIntegrado >= topeprev Then
                prov_csars = (smg * ieg * ((paquete.Dias) - (dias_incap + dias_faltas))) * (csars_pat / 100)
            Else
                prov_csars = (mTRABAJADOR.SueldoIntegrado * ((paquete.Dias + diasm) - (dias_incap + dias_faltas))) * (csars_pat / 100)
            End If
            prov_civida = (mTRABAJADOR.SueldoIntegrado * ((paquete.Dias + diasm) - (dias_incap + dias_faltas))) * (ci_vida_trab / 100)
            Dim vPROREclave As Double

            If mTRABAJADOR.SueldoIntegrado >= topeprev Then
                prov_rcv = (smg * ieg * ((paquete.Dias + diasm) - (dias_incap + dias_faltas))) * (crcv / 100)
                vTOT_RCV_PATRONAL = conceptos.Item("DNOM").Total + conceptos.Item("DPEND").Total
                vPROREclave = (infonavit / 100)
            Else
                prov_rcv = (mTRABAJADOR.SueldoIntegrado * ((paquete.Dias + diasm) - (dias_incap + dias_faltas))) * (crcv / 100)
                vTOT_RCV_PATRONAL = mTRABAJADOR.SueldoIntegrado
                vPROREclave = conceptos.Item("DNOM").Total + conceptos.Item("DPEND").Total
                vPROREclave = (infonavit / 100)

            End If

            ' PROIV and PROCV expose two of the components separately; PIMSP holds all eight
            ' summed.
            conceptos.Item("PROIV").Total = prov_csars
            conceptos.Item("PROCV").Total = prov_rcv

            conceptos.Item("PIMSP").Total = prov_cf + prov_cat + prov_cint + prov_cguar + prov_ieg + prov_csars + prov_civida + prov_rcv
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Provisions the housing contribution as 5% of SueldoIntegrado over the period days, plus an
    ''' optional extra day, minus DAUS days.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim paquete As CLS_PERIODO = mPERIODO
            Dim dias_de_mes As Integer = DateTime.DaysInMonth(Year(paquete.FechaInicial), Month(paquete.FechaInicial))
            Dim dias_faltas As Integer

            Dim ajuste_mes_febrero As Integer = 0
            ' The extra day applies only when all five conditions hold together: a 31-day month, a
            ' "Q" period category, a month-end period, a worker type starting with "C", and
            ' PagoConfianza.
            If dias_de_mes = 31 And Mid(paquete.Categoria, 1, 1) = "Q" And paquete.IsMesFin And Mid(trabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                ajuste_mes_febrero = 1
            End If

            dias_faltas = conceptos.Item("DAUS").Total


            ' Example: SDI 500 × (15 + 1 - 2) × 0.05 = 350. There is no floor, so DAUS above the
            ' period days gives a negative provision.
            conceptos.Item("PINFP").Total = trabajador.SueldoIntegrado * (paquete.Dias + ajuste_mes_febrero - dias_faltas) * 0.05


        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
        Exit Function
    End Function
    ''' <summary>
    ''' Provisions the year-end bonus as the bonus days for the worker's type and seniority, spread
    ''' over 365 days and multiplied by paid days and daily salary.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim provision_aguinaldo As Double
            Dim mRow As DataRow()
            Dim antiguedad As Integer
            Dim dias_aguinaldo As Double

            ' DateDiff by year counts calendar-year boundaries rather than full years. A hire in
            ' December with a period ending the next January gives 1 + 1 = 2.
            antiguedad = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            mRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")

            ' With no matching integration row, provision_aguinaldo keeps its default 0 and PROAG
            ' is set to 0.
            If mRow.Length > 0 Then
                dias_aguinaldo = CInt(mRow(0).Item("dias_aguinaldo"))

                ' Example: 15 bonus days, 15 paid days and a daily salary of 300 give 15 / 365 ×
                ' 15 × 300 ≈ 184.93.
                provision_aguinaldo = ((dias_aguinaldo / 365) * (conceptos.Item("DNOM").Total + conceptos.Item("DPEND").Total)) * mTRABAJADOR.SueldoDiario

            End If

            conceptos.Item("PROAG").Total = provision_aguinaldo
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function



#End Region

End Class
