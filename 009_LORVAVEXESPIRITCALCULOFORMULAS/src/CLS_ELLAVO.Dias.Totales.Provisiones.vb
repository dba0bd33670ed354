' Computes a worker's day counts and employer provisions for one payroll period, storing each
' result in the Total, Cap1, Exento or Gravado fields of a concept in the shared
' CLS_COLLECTION_CONCEPTOS rather than returning it. The methods chain through those keys: the day
' methods fill DVAC, DAUS, DINCAP, DDESC and DPE, then DVIG, DNOM and SEPD are derived from them,
' and the provision methods read DNOM, DPEND, DAUS and DINCAP. Because each method reads whatever
' Totals are already in the collection, the caller's order of calls decides the results.
' Configuration comes from the global gPARAMS02, and rate tables come from MOD_TABLAS. Any
' exception is shown in a MessageBox and swallowed, so values written before the failure stay in
' place.
Imports LORVAVEX.ESPIRIT.CALCULO
Imports MinetraLogic
Imports System.Windows.Forms

Partial Public Class CLS_ELLAVO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Counts vacation days for the worker and stores the count in DVAC.Total. The count is the
    ''' number of rows in gdtAUSENTISMOSc whose fha194 value falls in a date window and whose tipo
    ''' is 'V'. TipoCorteVacaciones "A" selects the period's cut-off dates for that window, and any
    ''' other value selects the period's own dates.
    ''' </summary>
    Public Overridable Overloads Function c_DVAC_DiasDeVacaciones(
            ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim nDiasVac As Integer = 0
                    Dim strFiltro As String
                    Dim dtFechaIni, dtFechaFin As Date

                    If CType(gPARAMS02.TipoCorteVacaciones, String) = "A" Then
                        dtFechaIni = mPERIODO.FechaCorteInicial
                        dtFechaFin = mPERIODO.FechaCorteFinal
                    Else
                        dtFechaIni = mPERIODO.FechaInicial
                        dtFechaFin = mPERIODO.FechaFinal
                    End If

                    ' If the worker's last movement falls inside the window, the window starts on
                    ' that date. Example: a window from the 1st to the 15th with a movement on the
                    ' 10th counts only the 10th through the 15th.
                    If (mTRABAJADOR.FechaUltimoMov >= dtFechaIni And mTRABAJADOR.FechaUltimoMov <= dtFechaFin) Then dtFechaIni = mTRABAJADOR.FechaUltimoMov
                    strFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(dtFechaIni, "dd/MM/yyyy") & "' and fha194<='" & Format(dtFechaFin, "dd/MM/yyyy") & "') and (tipo ='V')"

                    ' Each matching row counts as one day, so two rows on the same date count
                    ' twice.
                    nDiasVac = gdtAUSENTISMOSc.Select(strFiltro).Length

                    .Item("DVAC").Total = nDiasVac
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Sets DNOM, the days to pay, by priority. A captured DNOM wins, and its Cap1 also overwrites
    ''' DVIG. Otherwise a captured DVIG is copied. Otherwise the PagoVigencia setting picks one of
    ''' two formulas. The method reads the DVAC, SEPD, DIASC and DVIG Totals, so those must already
    ''' hold this period's values.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc,
           ByVal mPERIODO As CLS_PERIODO,
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim T As CLS_TRABAJADORc
        Dim P As CLS_PERIODO
        Dim C As CLS_COLLECTION_CONCEPTOS
        Dim Asistencia As Double = 0
        Dim Faltas As Double = 0
        Dim Dias As Double = 0

        Try
            T = mTRABAJADOR
            P = mPERIODO
            C = mCONCEPTOS

            If C.Item("DNOM").Capturado Then
                C.Item("DNOM").Total = C.Item("DNOM").Cap1
                C.Item("DVIG").Total = C.Item("DNOM").Cap1
            ElseIf C.Item("DVIG").Capturado Then
                C.Item("DNOM").Total = C.Item("DVIG").Total
            ElseIf gPARAMS02.PagoVigencia = "SI" Then
                ' In the "SI" branch, Asistencia and Faltas are still 0, so DNOM becomes
                ' DiasTrabajados - DVAC + SEPD. Example: 7 - 1 + 1 = 7.
                C.Item("DNOM").Total = T.DiasTrabajados - C.Item("DVAC").Total
                Dias = C.Item("DNOM").Total

                C.Item("DNOM").Total = (Dias - (Asistencia + Faltas)) + C.Item("SEPD").Total
            Else
                ' For payroll type "1" outside a year-end period, when DVIG exceeds 6 the base is
                ' 6 plus SEPD instead of the worked days plus SEPD.
                If (Trim(T.ClaveTipoNomina) = "1" And C.Item("DVIG").Total > 6.0 And P.IsAnioFin = False) Then
                    Dias = 6.0 + C.Item("SEPD").Total
                Else
                    Dias = T.DiasTrabajados + C.Item("SEPD").Total
                End If

                Asistencia = C.Item("DVAC").Total + C.Item("DIASC").Total

                Faltas = C.Item("DIASF").Total + C.Item("DINCAP").Total + C.Item("DIASM").Total + C.Item("DIAST").Total + C.Item("DIASO").Total + C.Item("DIASP").Total + C.Item("DIASR").Total + C.Item("DIASS").Total
                C.Item("DNOM").Total = Dias - Asistencia
                If (Trim(T.ClaveTipoNomina) = "1" And C.Item("DNOM").Total > 6.0 And P.IsAnioFin = False) Then C.Item("DNOM").Total = 6.0

                If C.Item("DNOM").Total < 0.0 Then C.Item("DNOM").Total = 0.0

                ' The absence Totals are copied into Cap1. c_SEPD_SeptimoDia later rescales these
                ' Totals but does not touch Cap1.
                C.Item("DIASF").Cap1 = C.Item("DIASF").Total
                C.Item("DINCAP").Cap1 = C.Item("DINCAP").Total
                C.Item("DIASM").Cap1 = C.Item("DIASM").Total
                C.Item("DIAST").Cap1 = C.Item("DIAST").Total
                C.Item("DIASO").Cap1 = C.Item("DIASO").Total
                C.Item("DIASP").Cap1 = C.Item("DIASP").Total
                C.Item("DIASR").Cap1 = C.Item("DIASR").Total
                C.Item("DIASS").Cap1 = C.Item("DIASS").Total
                C.Item("DAUS").Cap1 = C.Item("DIASF").Cap1 + C.Item("DIASO").Cap1 + C.Item("DIASP").Cap1 + C.Item("DIASR").Cap1 + C.Item("DIASS").Cap1
                C.Item("DAUS").Total = C.Item("DIASF").Total + C.Item("DIASO").Total + C.Item("DIASP").Total + C.Item("DIASR").Total + C.Item("DIASS").Total
                ' DAUS.Total ends as the sum of all eight absence Totals, including DINCAP, DIASM
                ' and DIAST. DAUS.Cap1 holds only five of them.
                C.Item("DAUS").Total = C.Item("DIASF").Total + C.Item("DINCAP").Total + C.Item("DIASM").Total + C.Item("DIAST").Total + C.Item("DIASO").Total + C.Item("DIASP").Total + C.Item("DIASR").Total + C.Item("DIASS").Total
            End If
            ' The floor at 0 applies to every branch, including captured values.
            If C.Item("DNOM").Total < 0.0 Then C.Item("DNOM").Total = 0.0
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & T.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Adds the concepts listed in ConceptosPrevisionSocial into concept 49, then splits that sum
    ''' into an exempt part and a taxable part. The exempt part is capped at the minimum wage times
    ''' the payroll days. The exempt part is added to EXEN, and the remainder is added to PGR1.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim strConceptos As String
                        Dim nEx As Double
                        Dim oConcepto As Object
                        Dim nSueldoMinimo As Double
                        Dim nDiasNomina As Integer

                        ' DNOM + DPEND is stored in an Integer, so a fractional sum is rounded to
                        ' the nearest whole number, with ties going to the even number. Example:
                        ' 6.5 becomes 6, and 7.5 becomes 8.
                        nDiasNomina = .Item("DNOM").Total + .Item("DPEND").Total

                        nSueldoMinimo = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * nDiasNomina
                        ' Example: a wage of 207.44 times 6 days gives 1244.64, which is truncated
                        ' to 1244.
                        nSueldoMinimo = Decimal.Truncate(nSueldoMinimo)

                        strConceptos = gPARAMS02.ConceptosPrevisionSocial

                        ' ConceptosPrevisionSocial is split on commas, spaces dropped, and
                        ' each entry is looked up as its own concept key.
                        For Each oConcepto In Replace(strConceptos, " ", "").Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
                            ' The listed Totals are added onto whatever 49 already holds, so a
                            ' second call in the same period adds them again. Each listed key must
                            ' exist in the collection, or the lookup fails and the catch handles
                            ' it.
                            .Item("49").Total += .Item(oConcepto).Total
                        Next

                        ' The exempt part is the smaller of the total and the cap. Example: a
                        ' total of 1500 with a cap of 1244 gives EX49 = 1244, and PGR1 grows by
                        ' 256.
                        nEx = IIf(.Item("49").Total <= nSueldoMinimo, .Item("49").Total, nSueldoMinimo)

                        .Item("EX49").Total = nEx

                        .Item("EXEN").Total += .Item("EX49").Total
                        .Item("PGR1").Total += .Item("49").Total - .Item("EX49").Total

                        .Item("49").Exento = nEx
                        .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVAC from a captured Cap1 when DVAC is captured and Cap1 is nonzero. If DVAC is
    ''' captured with Cap1 = 0, its Total is left as it was. If DVAC is not captured, the Total
    ''' comes from the worker's DiasVacaciones, but only when that is above 0.
    ''' c_DVAC_DiasDeVacaciones also writes DVAC, so the method that runs last decides the value.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim dDias As Integer
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DVAC").Capturado = True Then
                        If .Item("DVAC").Cap1 <> 0 Then .Item("DVAC").Total = .Item("DVAC").Cap1
                    Else
                        dDias = mTRABAJADOR.DiasVacaciones
                        If dDias > 0 Then .Item("DVAC").Total = dDias
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes DVIG, the days in force. It starts from the worked days and subtracts vacation,
    ''' DIASC, rest and DPXP days. Then it applies a 6-day cap for "S" periods outside year end.
    ''' When PagoVigencia is "NO", it also applies the absence rules.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim T As CLS_TRABAJADORc
        Dim P As CLS_PERIODO
        Dim C As CLS_COLLECTION_CONCEPTOS
        Dim Asistencia As Double = 0
        Dim Faltas As Double = 0

        Try
            T = mTRABAJADOR
            P = mPERIODO
            C = mCONCEPTOS

            If C.Item("DVIG").Capturado Then
                C.Item("DVIG").Total = C.Item("DVIG").Cap1
            Else
                Asistencia = C.Item("DVAC").Total + C.Item("DIASC").Total + C.Item("DDESC").Total + C.Item("DPXP").Total
                Faltas = C.Item("DIASF").Total + C.Item("DINCAP").Total + C.Item("DIASM").Total + C.Item("DIAST").Total + C.Item("DIASO").Total + C.Item("DIASP").Total + C.Item("DIASR").Total + C.Item("DIASS").Total
                C.Item("DVIG").Total = T.DiasTrabajados - Asistencia

                If Mid(P.Categoria, 1, 1) = "S" And C.Item("DVIG").Total > 6.0 And P.IsAnioFin = False Then C.Item("DVIG").Total = 6.0

                If gPARAMS02.PagoVigencia = "NO" Then

                    ' With 6 or more absences in an "S" period, or 15 or more in a "Q" period,
                    ' DVIG is set to 0. Otherwise absences are
                    ' subtracted. Example: 6 - 2 = 4.
                    If Mid(P.Categoria, 1, 1) = "S" And Faltas >= 6.0 And P.IsAnioFin = False Then
                        C.Item("DVIG").Total = 0.0
                    ElseIf Mid(P.Categoria, 1, 1) = "Q" And Faltas >= 15.0 Then
                        C.Item("DVIG").Total = 0.0
                    Else
                        C.Item("DVIG").Total = C.Item("DVIG").Total - Faltas
                    End If
                    ' For a "Q" period, where the worker's daily wage equals SalarioMinimoZona,
                    ' company "003", and branch "042" or "043", DVIG is reset to worked days minus
                    ' attendance. This drops both the absence subtraction and the zeroing above.
                    If Mid(P.Categoria, 1, 1) = "Q" And T.SueldoDiario = gPARAMS02.SalarioMinimoZona And T.ClaveCompania = "003" And (T.ClaveSucursal = "042" Or T.ClaveSucursal = "043") Then
                        C.Item("DVIG").Total = T.DiasTrabajados - Asistencia

                    End If
                End If

                If C.Item("DVIG").Total < 0.0 Then C.Item("DVIG").Total = 0.0

            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & T.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Derives SEPD from DNOM and DVIG. When PagoVigencia is "NO" and DAUS is below 7, it also
    ''' rescales the absence and attendance day concepts in place. Each call multiplies them again,
    ''' so calling it twice per period compounds the scaling.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
ByVal mPERIODO As CLS_PERIODO,
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim T As CLS_TRABAJADORc
        Try
            T = mTRABAJADOR
            Dim SEPD
            With mCONCEPTOS

                If gPARAMS02.PagoVigencia = "NO" Then
                    SEPD = .Item("DNOM").Total / 6.0
                Else
                    SEPD = .Item("DVIG").Total / 6.0
                End If

                ' SEPD.Cap1 holds DNOM / 6, and SEPD.Total holds DVIG / 6. Example: a DVIG of 6
                ' gives a Total of 1.
                .Item("SEPD").Cap1 = .Item("DNOM").Total / 6.0
                .Item("SEPD").Total = .Item("DVIG").Total / 6.0

                If gPARAMS02.PagoVigencia = "NO" And .Item("DAUS").Total < 7.0 Then
                    ' Values of 1 or more are multiplied by 1.1666, and values below 1 become 0.
                    ' Example: 2 becomes 2.3332, and 0.5 becomes 0. DINCAP is not rescaled, but it
                    ' is still added into the new DAUS.
                    .Item("DIASF").Total = IIf(.Item("DIASF").Total >= 1.0, .Item("DIASF").Total * 1.1666, 0)
                    .Item("DIASM").Total = IIf(.Item("DIASM").Total >= 1.0, .Item("DIASM").Total * 1.1666, 0)
                    .Item("DIAST").Total = IIf(.Item("DIAST").Total >= 1.0, .Item("DIAST").Total * 1.1666, 0)
                    .Item("DIASO").Total = IIf(.Item("DIASO").Total >= 1.0, .Item("DIASO").Total * 1.1666, 0)
                    .Item("DIASP").Total = IIf(.Item("DIASP").Total >= 1.0, .Item("DIASP").Total * 1.1666, 0)
                    .Item("DIASR").Total = IIf(.Item("DIASR").Total >= 1.0, .Item("DIASR").Total * 1.1666, 0)
                    .Item("DIASS").Total = IIf(.Item("DIASS").Total >= 1.0, .Item("DIASS").Total * 1.1666, 0)
                    .Item("DIASC").Total = IIf(.Item("DIASC").Total >= 1.0, .Item("DIASC").Total * 1.1666, 0)
                    .Item("DDESC").Total = IIf(.Item("DDESC").Total >= 1.0, .Item("DDESC").Total * 1.1666, 0)
                    .Item("DIASX").Total = IIf(.Item("DIASX").Total >= 1.0, .Item("DIASX").Total * 1.1666, 0)
                    .Item("DVAC").Total = IIf(.Item("DVAC").Total >= 1.0, .Item("DVAC").Total * 1.1666, 0)
                    .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total


                ' This branch also runs when PagoVigencia is not "NO". In that case a DAUS below 7
                ' is left unchanged.
                ElseIf .Item("DAUS").Total >= 7.0 Then
                    ' A DAUS of 7 or more is set to 7. The provisions that subtract DAUS
                    ' read this value.
                    .Item("DAUS").Total = 7.0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & T.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets DAUS from Cap1 when Cap1 is nonzero or DAUS is marked captured. Otherwise it uses the
    ''' worker's DiasAusentismo. A captured DAUS with Cap1 = 0 therefore forces 0.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DAUS").Cap1 <> 0 Or .Item("DAUS").Capturado = True Then
                        .Item("DAUS").Total = .Item("DAUS").Cap1
                    Else
                        .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the worker's absence rows of type 'PE' dated within the period and stores the count
    ''' in DPE. The #MM/dd/yyyy# form is the date-literal syntax of DataTable filter expressions.
    ''' When GetAusentismos returns Nothing, nDiasPE stays 0, so DPE becomes 0.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim tbAusentismos As DataTable
            Dim nDiasPE As Integer
            Dim strFiltro As String
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        tbAusentismos = mTRABAJADOR.GetAusentismos

                        If Not tbAusentismos Is Nothing Then
                            strFiltro = "(fecha_ausentismo>=#" & Format(.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                            nDiasPE = tbAusentismos.Select(strFiltro).Length
                        End If

                        mCONCEPTOS.Item("DPE").Total = nDiasPE
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's DiasDescanso into DDESC.Total with no captured override.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            mCONCEPTOS.Item("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same rule as DAUS: a nonzero Cap1, or a captured flag, sets the Total to Cap1.
    ''' Otherwise the worker's DiasIncapacidad is used.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado = True Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Builds the employer provision from eight parts and stores their sum in PIMSP, with the IV
    ''' part in PROIV and the CV part in PROCV. Rates come from the latest dbPORCIMSS row dated on
    ''' or before the current moment, taken after sorting by FECHA in descending order. If no row
    ''' matches, every rate stays 0 and so does each part.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    Dim nSMD As Double
                    Dim nDiasNomina As Integer, nSMDF As Double, dr() As DataRow, oRow As DataRow, nPorcIMSS_CCF As Double, nPorcIMSS_CPP As Double, nPorcIMSS_PDP As Double, nPorcIMSS_CRPP As Double
                    Dim nSubTCF As Double, nSubTCP As Double, nSubTPDP As Double, nSubTCRPP As Double, nSubTRT As Double, nSubTIV As Double, nSubTGUARDERIAS As Double
                    Dim nPorcIMSS_RT As Double, nPorcIMSS_IV As Double, nPorcIMSS_GUARD As Double
                    Dim nPorcIMSS_IVST As Double, nSMDF_RTRO As Double, nApIInf As Double, nSeguroCesantia As Double, nSDxPorcApInf As Double
                    Dim PorcSeguroCesantia As Double
                    Dim nSDxPorcIVST_RTRO As Double
                    Dim nSDxPorcIVST As Double

                    nSMD = gPARAMS02.SalarioMinimoDf
                    ' Two thresholds come from SalarioMinimoDf: nSMDF is 25 times it, and
                    ' nSMDF_RTRO is 3 times it. Example: a value of 100 gives 2500 and 300.
                    nSMDF = nSMD * 25
                    nSMDF_RTRO = nSMD * 3
                    dr = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                    If dr.Length > 0 Then
                        oRow = dr(0)
                        nPorcIMSS_CCF = oRow("cfp") 'Porcentaje Cuota fija 
                        nPorcIMSS_CPP = oRow("cpp") 'Pto x Porcentaje Ap Trabajadores
                        nPorcIMSS_PDP = oRow("pdp") 'Porcentaje Prestaciones Patronales
                        nPorcIMSS_CRPP = oRow("crpp") 'Porcentaje Prestaciones en Dinero
                        nPorcIMSS_IV = oRow("ivp") 'Porcentaje Invalidez y Vida
                        nPorcIMSS_GUARD = oRow("guard") 'Porcentaje Centrales de Guarderia
                        nPorcIMSS_IVST = oRow("ivst") 'Porcentaje Invalidez
                        nPorcIMSS_RT = IIf(Not IsDBNull(oRow("retiro")), oRow("retiro"), 0)
                        nApIInf = IIf(Not IsDBNull(oRow("cvp")), oRow("cvp"), 0) 'Porcentaje Aportaciones al Infonavit
                        nSeguroCesantia = IIf(Not IsDBNull(oRow("APINF")), oRow("APINF"), 0)
                    End If

                    ' The DAUS and DINCAP Totals are rounded to whole days when stored in these
                    ' Integers. Example: a DAUS of 2.3332 scaled by c_SEPD becomes 2.
                    Dim nDiasIA As Integer = .Item("DAUS").Total
                    Dim nDiasINCAP As Integer = .Item("DINCAP").Total
                    dr = MOD_TABLAS.gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
                    If dr.Length > 0 Then
                        oRow = dr(0)
                        ' The worker's RIESGO_TRABAJO from the employer-registration table
                        ' replaces the "retiro" rate read above. With no registration row, the
                        ' rate is 0.
                        nPorcIMSS_RT = oRow("RIESGO_TRABAJO")
                    Else
                        nPorcIMSS_RT = 0
                    End If

                    ' Example: a wage base of 100, 15 period days, 1 incapacity day and a rate of
                    ' 20 give 100 × 14 × 0.20 = 280.
                    nSubTCF = nSMD * (mPERIODO.Dias - nDiasINCAP) * (nPorcIMSS_CCF / 100) 'Pto x Porcentaje Cuota Fija
                    '****************************CPP*****************************
                    nSubTCP = 0
                    If mTRABAJADOR.SueldoIntegrado > nSMDF_RTRO Then
                        ' Only the part of SueldoIntegrado above nSMDF_RTRO is charged. Example:
                        ' 400 - 300 = 100 per day, times 14 days, times the rate.
                        nSubTCP = (mTRABAJADOR.SueldoIntegrado - nSMDF_RTRO) * (mPERIODO.Dias - nDiasINCAP) * (nPorcIMSS_CPP / 100) 'Pto x Porcentaje Ap Trabajadores
                    End If
                    '**************************PDP=Prestaciones Patronales, CRPP=Prestaciones en dinero ***************
                    nSubTPDP = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - nDiasINCAP) * (nPorcIMSS_PDP / 100) 'Pto x Porcentaje Prestaciones Patronales
                    nSubTCRPP = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - nDiasINCAP) * (nPorcIMSS_CRPP / 100) 'Pto x Porcentaje prestacio
                    ' The RT, IV, guardería and CV parts exclude both incapacity and absence days.
                    ' The fixed, CPP, PDP and CRPP parts exclude only incapacity days.
                    nSubTRT = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (nDiasINCAP + nDiasIA)) * (nPorcIMSS_RT / 100) 'Pto x Porcentaje Riesgo de Trabajo
                    '**************************validación inserción IVST 19/06/2025 ******
                    If mTRABAJADOR.SueldoIntegrado >= nSMDF Then
                        nSubTIV = nSMD * nPorcIMSS_IVST * (mPERIODO.Dias - (nDiasINCAP + nDiasIA)) * (nPorcIMSS_IV / 100)
                    Else
                        nSubTIV = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (nDiasINCAP + nDiasIA)) * (nPorcIMSS_IV / 100)
                    End If

                    nSubTGUARDERIAS = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (nDiasINCAP + nDiasIA)) * (nPorcIMSS_GUARD / 100) 'Pto x Porcentaje centrales de guarderia
                    '***********************Modificación cálculo Seguro de Cesantía y Retiro infonavit*********************************
                    If mTRABAJADOR.SueldoIntegrado >= nSMDF Then
                        nSDxPorcApInf = nSMD * nPorcIMSS_IVST * (mPERIODO.Dias - (nDiasINCAP + nDiasIA)) * (nApIInf / 100)
                        nSDxPorcIVST_RTRO = .Item("DNOM").Total + .Item("DPEND").Total
                        PorcSeguroCesantia = nSeguroCesantia / 100
                    Else
                        nSDxPorcApInf = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (nDiasINCAP + nDiasIA)) * (nApIInf / 100)
                        nSDxPorcIVST_RTRO = mTRABAJADOR.SueldoIntegrado
                        nSDxPorcIVST_RTRO = .Item("DNOM").Total + .Item("DPEND").Total
                        PorcSeguroCesantia = nSeguroCesantia / 100
                    End If


                    .Item("PROIV").Total = nSubTIV
                    .Item("PROCV").Total = nSDxPorcApInf

                    .Item("PIMSP").Total = nSubTCF + nSubTCP + nSubTPDP + nSubTCRPP + nSubTRT + nSubTIV + nSubTGUARDERIAS + nSDxPorcApInf
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes PINFP as SueldoIntegrado times the period days less DAUS, rounded to an Integer,
    ''' times 0.05. Example: 300 × (15 - 2) × 0.05 = 195. Incapacity days are not subtracted here.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim nDiasIA As Integer = .Item("DAUS").Total
                    .Item("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - nDiasIA) * 0.05
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Provisions the year-end bonus for the days paid this period. It looks up dias_aguinaldo in
    ''' dbTIPOSINTEGRACION by worker type and years of service. When no row matches, PROAG is set to
    ''' 0.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim nProv As Double, nAntiguedad As Integer, dr() As DataRow
            With mCONCEPTOS
                ' Completed years are counted, and 1 is added. Example: hired in December, a
                ' period ending the next January gives 1.
                nAntiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                dr = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & nAntiguedad & "'")
                If dr.Length > 0 Then
                    ' The formula is bonus days / 365 × (DNOM + DPEND) × SueldoDiario. Example: 15
                    ' / 365 × 7 × 200 ≈ 57.53.
                    nProv = (CInt(dr(0)("dias_aguinaldo")) / 365) * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If
                .Item("PROAG").Total = nProv
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

End Class
