' Computes one worker's period day counts, provisions and perception and deduction totals. Each
' method reads and writes the Total and Cap1 of entries in the shared concept collection, keyed by
' code. Results chain through that collection, so order matters: DAUS, DINCAP and the other
' absence day codes must be filled before c_DVIG_DiasTrabajados, and DVIG before
' c_SEPD_SeptimoDia. c_SEPD_SeptimoDia rescales absence days and rewrites the DAUS that the PIMSP,
' PINFP and SAR provisions then read, and c_PERC_PERCEPCIONES_ and c_DEDU_DEDUCCIONES_ sum
' whatever totals exist when they run. Rates and lookup rows come from the globals gPARAMS02,
' dbPORCIMSS, gdtREgPATRONALES and dbTIPOSINTEGRACION. Every method returns Nothing; an exception
' is shown in a message box and swallowed, so concepts already written keep their values.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.DATOS.SqlClient

Imports LORVAVEX.Excepciones
Imports LORVAVEX.Mensajes

Partial Public Class CLS_TALVIVEL
    Implements I_FORMULARIO

#Region " CONCEPTOS "

    ''' <summary>
    ''' Sets DVIG in steps: worked days minus four day codes, capped at 6 for payroll type "1",
    ''' reduced by absence days when gPARAMS02.PagoVigencia is "NO", then floored at 0. Example: 7
    ''' worked days with DDESC 1 gives 6, type "1" keeps 6, and with PagoVigencia "NO" and 2 absence
    ''' days it ends at 4. The absence codes are read unscaled, so this must run before
    ''' c_SEPD_SeptimoDia rescales them.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Both sums are local only; neither is written back to a concept.
        Dim xDIASAUS As Double = 0.0R
        Dim xDIASNOM As Double = 0.0R

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' When Capturado is set, Cap1 is copied as is, even 0 or above 6, and none of
                    ' the cap, absence or floor rules below apply.
                    If .Item("DVIG").Capturado Then
                        .Item("DVIG").Total = .Item("DVIG").Cap1
                    Else
                        ' DVAC, DIASC, DDESC and DPXP are subtracted from worked days whatever
                        ' PagoVigencia is.
                        xDIASNOM = .Item("DVAC").Total + _
                                  .Item("DIASC").Total + _
                                  .Item("DDESC").Total + _
                                  .Item("DPXP").Total

                        ' These eight codes, DINCAP included, are the same set c_SEPD_SeptimoDia
                        ' sums into DAUS, so the two lists must change together.
                        xDIASAUS = .Item("DIASF").Total + _
                                   .Item("DINCAP").Total + _
                                    .Item("DIASM").Total + _
                                     .Item("DIAST").Total + _
                                        .Item("DIASO").Total + _
                                           .Item("DIASP").Total + _
                                            .Item("DIASR").Total + _
                                               .Item("DIASS").Total

                        .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - xDIASNOM 'Sólo funciona para NOMINA SEMANAL.

                        ' Trim lets a padded key such as "1 " match; payroll types other than "1"
                        ' get no upper cap here.
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And .Item("DVIG").Total > 6 Then .Item("DVIG").Total = 6

                        ' Any value other than "NO" leaves DVIG without absence deductions.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            ' When absences reach 6 (type "1") or 15 (type "2"), the total is
                            ' set to 0 instead of being reduced. In other cases
                            ' absences are subtracted, so DVIG 5 with 2 absence days gives 3.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And xDIASAUS >= 6 Then
                                .Item("DVIG").Total = 0
                            ElseIf mTRABAJADOR.ClaveTipoNomina.Trim = "2" And xDIASAUS >= 15 Then
                                .Item("DVIG").Total = 0
                            Else
                                .Item("DVIG").Total -= xDIASAUS
                            End If
                        End If

                        ' Floors the count, for example when the four subtracted codes exceed
                        ' worked days, or absences exceed the remaining DVIG.
                        If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0

                    End If

                End With
            End With
        Catch ex As Exception
            ' The worker's Clave ties the message to one employee; DVIG keeps whatever value it
            ' held when the exception was raised.
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets SEPD from day counts divided by 6. When PagoVigencia is "NO" and DAUS is under 7, it
    ''' also rescales the absence day codes by 1.1666 and rebuilds DAUS from them; otherwise DAUS
    ''' becomes 7. It reads DNOM, DVIG and DAUS, so those must already be computed.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'es el dia del salario devengado en el periodo / 6 
        Dim xSEPD As Double
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If gPARAMS02.PagoVigencia = "NO" Then
                        xSEPD = .Item("DNOM").Total / 6
                    Else
                        xSEPD = .Item("DVIG").Total / 6
                    End If

                    ' Cap1 keeps the DNOM-based figure and Total the DVIG-based one, whatever
                    ' PagoVigencia is: DVIG 6 gives SEPD 1, and DNOM 7 gives Cap1 about 1.1667.
                    .Item("SEPD").Cap1 = .Item("DNOM").Total / 6
                    .Item("SEPD").Total = .Item("DVIG").Total / 6

                    ' DAUS here is the value left by c_DAUS_DiasAusentismos, so that method must
                    ' run first. Values of 1 or more are multiplied by 1.1666, so 3 becomes
                    ' 3.4998; anything under 1, such as 0.5, becomes 0. A second call multiplies
                    ' the already scaled values again.
                    If gPARAMS02.PagoVigencia = "NO" And .Item("DAUS").Total < 7 Then
                        .Item("DIASF").Total = IIf(.Item("DIASF").Total >= 1, .Item("DIASF").Total * 1.1666, 0)
                        .Item("DIASM").Total = IIf(.Item("DIASM").Total >= 1, .Item("DIASM").Total * 1.1666, 0)
                        .Item("DIAST").Total = IIf(.Item("DIAST").Total >= 1, .Item("DIAST").Total * 1.1666, 0)
                        .Item("DIASO").Total = IIf(.Item("DIASO").Total >= 1, .Item("DIASO").Total * 1.1666, 0)
                        .Item("DIASP").Total = IIf(.Item("DIASP").Total >= 1, .Item("DIASP").Total * 1.1666, 0)
                        .Item("DIASR").Total = IIf(.Item("DIASR").Total >= 1, .Item("DIASR").Total * 1.1666, 0)
                        .Item("DIASS").Total = IIf(.Item("DIASS").Total >= 1, .Item("DIASS").Total * 1.1666, 0)
                        .Item("DIASC").Total = IIf(.Item("DIASC").Total >= 1, .Item("DIASC").Total * 1.1666, 0)
                        .Item("DDESC").Total = IIf(.Item("DDESC").Total >= 1, .Item("DDESC").Total * 1.1666, 0)
                        .Item("DIASX").Total = IIf(.Item("DIASX").Total >= 1, .Item("DIASX").Total * 1.1666, 0)
                        .Item("DVAC").Total = IIf(.Item("DVAC").Total >= 1, .Item("DVAC").Total * 1.1666, 0)
                        ' Uses the same eight codes as the absence sum in c_DVIG_DiasTrabajados.
                        ' DINCAP enters unscaled, and the scaled DIASC, DDESC, DIASX and DVAC are
                        ' left out: DIASF 2 and DINCAP 1 give 2.3332 + 1 = 3.3332.
                        .Item("DAUS").Total = .Item("DIASF").Total + _
                                   .Item("DINCAP").Total + _
                                    .Item("DIASM").Total + _
                                     .Item("DIAST").Total + _
                                        .Item("DIASO").Total + _
                                           .Item("DIASP").Total + _
                                            .Item("DIASR").Total + _
                                               .Item("DIASS").Total


                    Else
                        ' Reached when PagoVigencia is not "NO" or DAUS is already 7 or more; the
                        ' absence codes are then left unscaled.
                        .Item("DAUS").Total = 7
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' DAUS takes Cap1 when Cap1 is nonzero or Capturado is set, so a captured 0 forces 0 absence
    ''' days; otherwise it takes the worker's DiasAusentismo. c_SEPD_SeptimoDia later reads this
    ''' value and may overwrite it.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DAUS").Cap1 <> 0 Or .Item("DAUS").Capturado Then
                        .Item("DAUS").Total = .Item("DAUS").Cap1
                    Else
                        .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts the worker's absence records of type "PE" dated within the period, both ends
    ''' inclusive, and stores the count in DPE.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Stays 0 when the worker has no absence table, and DPE is still written, as 0.
        Dim TDias As Integer
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        System.Diagnostics.Debug.WriteLine("FechaInicial : " & .FechaInicial & "   FechaFinal : " & .FechaFinal)
                        ' GetAusentismos may return Nothing, which skips the count.
                        Dim dt As DataTable = mTRABAJADOR.GetAusentismos
                        Dim Filter As String
                        Dim registros() As DataRow
                        If Not dt Is Nothing Then

                            ' DataTable filter expressions read #...# date literals as
                            ' month/day/year, hence the fixed MM/dd/yyyy format whatever the
                            ' current culture.
                            Filter = "(fecha_ausentismo>=#" & Format(.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('" & "PE" & "'))"
                            registros = dt.Select(Filter)
                            ' Counts rows, not distinct dates, so two PE rows on the same date
                            ' count as 2 days.
                            TDias = registros.Length
                        End If

                        System.Diagnostics.Debug.WriteLine("FechaInicial : " & .FechaInicial & "   FechaFinal : " & .FechaFinal & "  total: " & TDias)
                        mCONCEPTOS("DPE").Total = TDias
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' DDESC always comes from the worker's DiasDescanso; unlike DAUS and DINCAP, no captured value
    ''' overrides it.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mTRABAJADOR
                mCONCEPTOS("DDESC").Total = .DiasDescanso
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same capture rule as DAUS: a nonzero Cap1 or a set Capturado wins; otherwise the
    ''' worker's DiasIncapacidad is used.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds PIMSP from eight parts. Each part is a daily base times the period days left after
    ''' disability times a percentage rate; parts 5 to 8 also subtract the other absence days. Parts
    ''' 6 and 8 are also stored in PROIV and PROCV. DAUS and DINCAP must be final, so this runs
    ''' after c_SEPD_SeptimoDia.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mRowTabla As DataRow()
            Dim r As DataRow
            Dim salariosm As Double
            Dim salariosm25 As Double
            Dim salariosm3 As Double
            Dim cfp As Double
            Dim cpp As Double
            Dim pdp As Double
            Dim crpp As Double
            Dim ivp As Double
            Dim guard As Double
            Dim ivst As Double
            Dim retiro As Double
            Dim riesgo_trabajo As Double
            Dim cvp As Double
            Dim APINF As Double
            Dim salario As Double
            With mPERIODO
                With mCONCEPTOS

                    ' This daily minimum sets the 3x threshold for part 2 and the 25x cap for
                    ' parts 6 and 8.
                    salariosm = gPARAMS02.SalarioMinimoDf
                    salariosm25 = salariosm * 25
                    salariosm3 = salariosm * 3

                    ' Takes the rate row with the latest FECHA not after the period's end. With no row,
                    ' every rate from this table stays 0, and only the work-risk part can be
                    ' nonzero.
                    mRowTabla = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")

                    If mRowTabla.Length > 0 Then
                        r = mRowTabla(0)
                        With r
                            ' These seven rates are converted with no DBNull check. A null value
                            ' raises, the catch shows the message, and PIMSP, PROIV and PROCV keep
                            ' their previous values.
                            cfp = !cfp
                            cpp = !cpp
                            pdp = !pdp
                            crpp = !crpp
                            ivp = !ivp
                            guard = !guard
                            ivst = !ivst
                            ' retiro, cvp and APINF may be null and then count as 0.
                            retiro = IIf(Not IsDBNull(!retiro), !retiro, 0)
                            cvp = IIf(Not IsDBNull(!cvp), !cvp, 0)
                            APINF = IIf(Not IsDBNull(!APINF), !APINF, 0)


                        End With
                    End If


                    ' CInt rounds half to even, so 2.5 days becomes 2 and 3.5 becomes 4.
                    ' Scaled counts from c_SEPD_SeptimoDia are rounded here. DAUS holds the
                    ' disability days too (c_DNOM_DiasDeNomina, c_SEPD_SeptimoDia), so only the
                    ' rest of it counts here.
                    Dim diasaus As Integer = CInt(IIf(mCONCEPTOS("DAUS").Total > mCONCEPTOS("DINCAP").Total, mCONCEPTOS("DAUS").Total - mCONCEPTOS("DINCAP").Total, 0))
                    ' Parts 1 to 4 subtract only disability days. Work risk, invalidity,
                    ' childcare and the retirement-age part subtract disability plus the rest of DAUS.
                    Dim dias_incapacidad As Integer = CInt(mCONCEPTOS("DINCAP").Total)
                    ' The first row for the worker's Clave supplies the work-risk rate; with no
                    ' row, part 5 is 0.
                    mRowTabla = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" + mTRABAJADOR.Clave + "'")
                    If mRowTabla.Length > 0 Then
                        r = mRowTabla(0)
                        riesgo_trabajo = CDbl(r!RIESGO_TRABAJO)
                    Else
                        riesgo_trabajo = 0
                    End If

                    '1) Enfermedad y maternidad: cuota fija 
                    Dim CC As Double = salariosm * (mPERIODO.Dias - dias_incapacidad) * (cfp / 100)

                    '2) enfermedad y maternidad: cuota patronal
                    Dim CCE As Double
                    ' Part 1 uses the minimum as its base: minimum 100, Dias 7, DINCAP 2 and cfp
                    ' 20 give 100 * 5 * 0.2 = 100. Part 2 charges only the salary above 3
                    ' minimums: salary 500 gives (500 - 300) * 5 * cpp / 100, and a salary of 300
                    ' or less gives 0.
                    If mTRABAJADOR.SueldoIntegrado > salariosm3 Then
                        CCE = (mTRABAJADOR.SueldoIntegrado - salariosm3) * (mPERIODO.Dias - dias_incapacidad) * (cpp / 100)
                    Else
                        CCE = 0
                    End If

                    '3) Porcentaje PDP
                    Dim CC3 As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - dias_incapacidad) * (pdp / 100)

                    '4) Porcentaje CRPP
                    Dim CC4 As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - dias_incapacidad) * (crpp / 100)

                    '5) Riesgo de trabajo
                    Dim CC7 As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (dias_incapacidad + diasaus)) * (riesgo_trabajo / 100)

                    '6) Invalidez y vida del patron  
                    Dim IV8 As Double
                    ' At or above 25 minimums the base is salariosm * ivst instead of the
                    ' integrated salary; below that, the salary itself is used. No part clamps its
                    ' day factor, so when disability plus other absence exceed Dias the part turns
                    ' negative.
                    If mTRABAJADOR.SueldoIntegrado >= salariosm25 Then
                        IV8 = salariosm * ivst * (mPERIODO.Dias - (dias_incapacidad + diasaus)) * (ivp / 100)
                    Else
                        IV8 = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (dias_incapacidad + diasaus)) * (ivp / 100)
                    End If

                    '7) Guarderia
                    Dim CC9 As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (dias_incapacidad + diasaus)) * (guard / 100)

                    '8) Cesantia edad avanzada y vejez - patron
                    Dim CV As Double
                    Dim dnom As Double
                    Dim pendientes As Double
                    Dim prot_cvp As Double
                    ' Part 8 applies the same 25-minimum rule with the cvp rate.
                    If mTRABAJADOR.SueldoIntegrado >= salariosm25 Then
                        CV = salariosm * ivst * (mPERIODO.Dias - (dias_incapacidad + diasaus)) * (cvp / 100)
                        dnom = mCONCEPTOS("DNOM").Total

                        pendientes = mCONCEPTOS("DPEND").Total
                        prot_cvp = APINF / 100
                    Else
                        CV = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (dias_incapacidad + diasaus)) * (cvp / 100)
                        salario = mTRABAJADOR.SueldoIntegrado
                        dnom = mCONCEPTOS("DNOM").Total
                        pendientes = mCONCEPTOS("DPEND").Total
                        prot_cvp = APINF / 100
                    End If

                    ' PROIV and PROCV are stored on their own and are also included in the PIMSP
                    ' sum.
                    mCONCEPTOS("PROIV").Total = IV8
                    mCONCEPTOS("PROCV").Total = CV

                    'Asigna el total del calculo 
                    mCONCEPTOS("PIMSP").Total = CC + CCE + CC3 + CC4 + CC7 + IV8 + CC9 + CV

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' PINFP is 5% of the integrated salary over the period days minus all of DAUS, disability
    ''' included, unlike PIMSP, which treats the two apart. A DAUS of 3.4998 from c_SEPD_SeptimoDia
    ''' rounds to 3, so salary 500 over 7 days gives 500 * 4 * 0.05 = 100.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim diasaus As Integer = CInt(.Item("DAUS").Total)
                    .Item("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - diasaus) * 0.05
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets PROAG to the table's dias_aguinaldo divided by 365, times DNOM + DPEND, times
    ''' SueldoDiario. Example: 15 days, DNOM 7, DPEND 0 and SueldoDiario 365 give 15 / 365 * 7 * 365
    ''' = 105.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mRowTabla As DataRow()
            Dim antiguedad As Integer
            With mCONCEPTOS
                ' DateDiff by year counts calendar-year boundaries crossed, not full years, so
                ' joining in December with a period ending the next January gives 1 + 1 = 2. This
                ' 1-based value is the lookup key.
                antiguedad = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                Dim diasaguinaldo As Double

                'diasaguinaldo
                mRowTabla = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")

                ' Only the first matching row is used; with no row for this worker type and
                ' seniority, the amount stays 0.
                If mRowTabla.Length > 0 Then
                    diasaguinaldo = CInt(mRowTabla(0)("dias_aguinaldo")) / 365 * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario

                End If


                .Item("PROAG").Total = diasaguinaldo

            End With
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes into AGUI the same amount c_PROAG_PROVISION_AGUINALDO_ writes into PROAG, through the
    ''' identical lookup and formula; a change to one must be repeated in the other.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mRowTabla As DataRow()
            Dim antiguedad As Integer

            With mCONCEPTOS

                antiguedad = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim diasaguinaldo As Double
                'diasaguinaldo
                mRowTabla = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")

                If mRowTabla.Length > 0 Then
                    diasaguinaldo = CInt(mRowTabla(0)("dias_aguinaldo")) / 365 * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario

                End If


                .Item("AGUI").Total = diasaguinaldo

            End With
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the PROAG lookup and formula with dias_vacaciones in place of dias_aguinaldo: 12 days,
    ''' DNOM 7 and SueldoDiario 365 give 84 in PVAC.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mRowTabla As DataRow()
            Dim antiguedad As Integer

            With mCONCEPTOS

                antiguedad = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim prov_vacaciones As Double
                mRowTabla = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")

                If mRowTabla.Length > 0 Then


                    prov_vacaciones = CInt(mRowTabla(0)("dias_vacaciones")) / 365 * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If

                .Item("PVAC").Total = prov_vacaciones

            End With
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' PROPV is the PVAC amount scaled by porcentaje_prima / 100: 12 days at 25% with DNOM 7 and
    ''' SueldoDiario 365 give 84 * 0.25 = 21.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mRowTabla As DataRow()
            Dim antiguedad As Integer

            With mCONCEPTOS

                antiguedad = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim prov_prima_vacaciones As Double
                mRowTabla = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")

                If mRowTabla.Length > 0 Then
                    ' Assigning the column to an Integer converts it implicitly, so a fractional
                    ' day count is rounded, as the CInt in c_PVAC_PROVISION_VACACIONES_ does.
                    Dim dias_vacaciones As Integer = mRowTabla(0)("dias_vacaciones")
                    Dim porc_prima As Double = mRowTabla(0)("porcentaje_prima")

                    prov_prima_vacaciones = dias_vacaciones / 365 * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (porc_prima / 100)
                End If

                .Item("PROPV").Total = prov_prima_vacaciones

            End With
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' SAR is 2% of the integrated salary over the period days minus DAUS. The implicit Integer
    ''' conversion rounds DAUS as CInt would, so salary 500, Dias 7 and DAUS 2 give 500 * 5 * 0.02 =
    ''' 50.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim diasaus As Integer = .Item("DAUS").Total
                Dim sar As Double
                sar = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - diasaus) * 0.02
                .Item("SAR").Total = sar

            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Resets PERC, then adds the Total of each concept of type "P" with Totaliza set; the reset
    ''' keeps repeated runs from accumulating. Only current totals are summed, so every perception
    ''' must be computed first.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try

            mCONCEPTOS("PERC").Total = 0

            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS("PERC").Total += mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works like c_PERC_PERCEPCIONES_ for concepts of type "D", summing them into DEDU after its
    ''' reset to 0.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            mCONCEPTOS("DEDU").Total = 0

            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS("DEDU").Total += mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " + ex.Message)
        End Try
    End Function
#End Region
End Class
