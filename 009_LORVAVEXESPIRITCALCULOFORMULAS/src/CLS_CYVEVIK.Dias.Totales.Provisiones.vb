' Computes per-worker day counts, exempt amounts and provisions by reading and writing Total,
' Cap1, Exento and Gravado of entries in a concept collection keyed by short codes. Most functions
' first check Capturado and, when set, copy Cap1 into Total and stop; otherwise they derive the
' value from period dates, worker data, the global parameter object gPARAMS02 and global
' DataTables. The functions feed each other only through the collection: DNOM reads DVAC, DIASC,
' SEPD and the absence keys, SEPD reads DNOM and DVIG, EXEN reads the Exento of 49, and the
' provisions read DAUS, DINCAP, DNOM, SEPD and DPEND, so each result depends on what those Totals
' hold when it is called. Every function catches its own errors and shows them in a message box
' with its name, and any Totals written before the failure stay as they are.
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO.FileSystem
Partial Public Class CLS_CYVEVIK

    Implements I_FORMULARIO

#Region "FUNCIONES_ITEMS"

    ''' <summary>
    ''' Counts the rows of gdtAUSENTISMOSc with tipo 'D' for this worker inside the date window and
    ''' writes that count to DDESC.Total. If DDESC is not captured and PagoVigencia is not "NO",
    ''' DDESC.Total is left as it was.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Dim Periodo As CLS_PERIODO
            Dim DiasDeDescanso As Integer = 0
            Dim Formula As String

            Dim FechaInicial As Date
            Dim FechaFinal As Date

            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            Periodo = mPERIODO

            ' A captured value wins: Cap1 becomes Total, and Exit Try skips all date logic, which
            ' ends the function.
            If CONCEPTOS("DDESC").Capturado Then
                CONCEPTOS("DDESC").Total = CONCEPTOS("DDESC").Cap1
                Exit Try
            End If

            ' The count happens only under PagoVigencia "NO"; under any other value, DDESC.Total
            ' keeps whatever it held on entry.
            If gPARAMS02.PagoVigencia = "NO" Then

                ' TipoCorteAusentismo "A" takes the period's cut-off dates; any other value takes
                ' the period's own start and end dates.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = Periodo.FechaCorteInicial
                    FechaFinal = Periodo.FechaCorteFinal
                Else
                    FechaInicial = Periodo.FechaInicial
                    FechaFinal = Periodo.FechaFinal
                End If

                ' A last-movement date inside the window moves the window's start to it. For a
                ' window of 01/03 to 15/03 and FechaUltimoMov 10/03, only 10/03 to 15/03 is
                ' counted. A date outside the window changes nothing.
                If TRABAJADOR.FechaUltimoMov >= FechaInicial And TRABAJADOR.FechaUltimoMov <= FechaFinal Then
                    FechaInicial = TRABAJADOR.FechaUltimoMov
                End If

                ' Both window ends are inclusive, and the worker key is trimmed before matching.
                Formula = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='D')"

                ' Each matching row adds one, so two rows on the same date count as two days.
                DiasDeDescanso = gdtAUSENTISMOSc.Select(Formula).Length
                CONCEPTOS("DDESC").Total = DiasDeDescanso
            End If

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same steps as c_DDESC_DiasDeDescanso, but it counts rows with tipo 'X' and writes
    ''' DIASX.Total under the same PagoVigencia "NO" gate.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            'Dias de descanso por vacaciones
            Dim Periodo As CLS_PERIODO
            Dim DiasDeDescanso As Integer = 0
            Dim Formula As String

            Dim FechaInicial As Date
            Dim FechaFinal As Date

            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            Periodo = mPERIODO

            If CONCEPTOS("DIASX").Capturado Then
                CONCEPTOS("DIASX").Total = CONCEPTOS("DIASX").Cap1
                Exit Try
            End If

            If gPARAMS02.PagoVigencia = "NO" Then

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = Periodo.FechaCorteInicial
                    FechaFinal = Periodo.FechaCorteFinal
                Else
                    FechaInicial = Periodo.FechaInicial
                    FechaFinal = Periodo.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= FechaInicial And TRABAJADOR.FechaUltimoMov <= FechaFinal Then
                    FechaInicial = TRABAJADOR.FechaUltimoMov
                End If

                ' Differs from the DDESC filter only in the tipo letter.
                Formula = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='X')"

                DiasDeDescanso = gdtAUSENTISMOSc.Select(Formula).Length
                CONCEPTOS("DIASX").Total = DiasDeDescanso
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the rows of gdtVACACIONES with CLAVE_AUSENTISMO 'V' for this worker inside the window
    ''' and writes the count to DVAC.Total. Unlike the two counts above, it has no PagoVigencia
    ''' gate.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            'Dias de vacaciones
            Dim Periodo As CLS_PERIODO
            Dim DVac As Integer = 0
            Dim Formula As String

            Dim FechaInicial As Date
            Dim FechaFinal As Date

            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            Periodo = mPERIODO


            If CONCEPTOS("DVAC").Capturado Then
                CONCEPTOS("DVAC").Total = CONCEPTOS("DVAC").Cap1
                Exit Try
            End If

            ' The window is picked from TipoCorteVacaciones rather than TipoCorteAusentismo, so
            ' vacation and absence windows can differ within the same period.
            If gPARAMS02.TipoCorteVacaciones = "A" Then
                FechaInicial = Periodo.FechaCorteInicial
                FechaFinal = Periodo.FechaCorteFinal
            Else
                FechaInicial = Periodo.FechaInicial
                FechaFinal = Periodo.FechaFinal
            End If

            ' Same clipping to the last movement date as in the absence counts.
            If TRABAJADOR.FechaUltimoMov >= FechaInicial And TRABAJADOR.FechaUltimoMov <= FechaFinal Then
                FechaInicial = TRABAJADOR.FechaUltimoMov
            End If

            Formula = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"

            ' One row counts as one vacation day; this Total is later read by
            ' c_DVIG_DiasTrabajados and c_DNOM_DiasDeNomina.
            DVac = gdtVACACIONES.Select(Formula).Length
            CONCEPTOS("DVAC").Total = DVac

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' DVIG is DiasTrabajados minus DVAC, DIASC and DPXP, floored at zero. For DiasTrabajados 15,
    ''' DVAC 3, DIASC 1 and DPXP 0 the result is 11.
    ''' </summary>
    Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '------------------------------------------------------------------------------------------
        '                Dias Pagados del Empleado en el Periodo
        '------------------------------------------------------------------------------------------
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim _DVac As Double = 0.0
        Dim _DAus As Double = 0.0

        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("DVIG").Capturado Then
                CONCEPTOS("DVIG").Total = CONCEPTOS("DVIG").Cap1
                Exit Try
            End If

            _DVac = CONCEPTOS("DVAC").Total + CONCEPTOS("DIASC").Total + CONCEPTOS("DPXP").Total
            ' This absence sum is used only for the 15-day rule below, not in the subtraction.
            _DAus = CONCEPTOS("DIASF").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
            CONCEPTOS("DVIG").Total = TRABAJADOR.DiasTrabajados - _DVac


            ' Under PagoVigencia "NO", a period whose category starts with "Q" and has 15 or more
            ' absence days gets DVIG set to 15 in place of the subtraction. For example, DIASF 10
            ' plus DIASO 5 gives 15, so DVIG becomes 15 even when 15 − 3 would give 12.
            If gPARAMS02.PagoVigencia = "NO" AndAlso (Mid(PERIODO.Categoria, 1, 1) = "Q" And _DAus >= 15) Then
                CONCEPTOS("DVIG").Total = 15
            End If

            ' Floor at zero: DiasTrabajados 5 with 7 vacation-type days gives −2, which becomes 0.
            If CONCEPTOS("DVIG").Total < 0 Then
                CONCEPTOS("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Picks DNOM from the first case that applies: a captured DNOM, then a captured DVIG, then
    ''' PagoVigencia "SI", and otherwise the full calculation from worked, vacation and absence
    ''' days. The last branch also refreshes the Cap1 of the absence keys and DAUS.
    ''' </summary>
    Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '--------------------------------------------------------------------------
        'V 1.4.8.2a
        '--------------------------------------------------------------------------
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim _DVac As Double = 0.0
        Dim _DIncap As Double = 0.0
        Dim _DAus As Double = 0.0

        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS

            ' A captured DNOM also overwrites DVIG.Total, which keeps the two day counts equal.
            If CONCEPTOS("DNOM").Capturado Then
                CONCEPTOS("DNOM").Total = CONCEPTOS("DNOM").Cap1
                CONCEPTOS("DVIG").Total = CONCEPTOS("DNOM").Cap1
            ElseIf CONCEPTOS("DVIG").Capturado Then
                CONCEPTOS("DNOM").Total = CONCEPTOS("DVIG").Total
            ElseIf gPARAMS02.PagoVigencia = "SI" Then
                CONCEPTOS("DNOM").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS("DVAC").Total
                _DAus = CONCEPTOS("DNOM").Total
                CONCEPTOS("DNOM").Total = _DAus - (_DVac + _DIncap) + CONCEPTOS("SEPD").Total
            Else
                ' The starting days include SEPD.Total as it stands when this runs.
                _DAus = TRABAJADOR.DiasTrabajados + CONCEPTOS("SEPD").Total
                _DVac = CONCEPTOS("DVAC").Total + CONCEPTOS("DIASC").Total
                _DIncap = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total

                CONCEPTOS("DNOM").Total = _DAus - _DVac
                ' This floor applies before absences are taken off; the final floor below covers a
                ' negative result after that step.
                If CONCEPTOS("DNOM").Total < 0 Then
                    CONCEPTOS("DNOM").Total = 0
                End If

                ' Each absence Total is copied into its Cap1, so Cap1 and Total hold the same
                ' amounts for these keys after this branch.
                CONCEPTOS("DIASF").Cap1 = CONCEPTOS("DIASF").Total
                CONCEPTOS("DINCAP").Cap1 = CONCEPTOS("DINCAP").Total
                CONCEPTOS("DIASM").Cap1 = CONCEPTOS("DIASM").Total
                CONCEPTOS("DIAST").Cap1 = CONCEPTOS("DIAST").Total
                CONCEPTOS("DIASO").Cap1 = CONCEPTOS("DIASO").Total
                CONCEPTOS("DIASP").Cap1 = CONCEPTOS("DIASP").Total
                CONCEPTOS("DIASR").Cap1 = CONCEPTOS("DIASR").Total
                CONCEPTOS("DIASS").Cap1 = CONCEPTOS("DIASS").Total
                ' DAUS here sums seven keys and leaves out DINCAP, while c_SEPD_SeptimoDia
                ' rebuilds DAUS.Total with DINCAP included under PagoVigencia "NO".
                CONCEPTOS("DAUS").Cap1 = CONCEPTOS("DIASM").Cap1 + CONCEPTOS("DIAST").Cap1 + CONCEPTOS("DIASF").Cap1 + CONCEPTOS("DIASO").Cap1 + CONCEPTOS("DIASP").Cap1 + CONCEPTOS("DIASR").Cap1 + CONCEPTOS("DIASS").Cap1
                CONCEPTOS("DAUS").Total = CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASF").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total

                CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total

                ' Worked example: DiasTrabajados 15, SEPD 2.5, DVAC 3 and DIASC 0 give 14.5, and a
                ' DAUS of 4 then leaves a DNOM of 10.5.
                CONCEPTOS("DNOM").Total = CONCEPTOS("DNOM").Total - CONCEPTOS("DAUS").Total
            End If

            ' This floor runs in every branch, so even a negative captured Cap1 becomes 0 in DNOM,
            ' while DVIG keeps the raw value.
            If CONCEPTOS("DNOM").Total < 0 Then
                CONCEPTOS("DNOM").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets SEPD as one sixth of the day counts, with Cap1 taken from DNOM and Total from DVIG, and
    ''' zero for 7-day periods. It also rebuilds DAUS under PagoVigencia "NO", even when SEPD is
    ''' captured.
    ''' </summary>
    Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '------------------------------------------------------------------------------------------
        '             Septimo dia de Pago Fijo o Variable de N ó q
        '------------------------------------------------------------------------------------------
        Dim _tSDIA As Double
        Dim _xDVac As Double
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim _DVac As Double = 0.0
        Dim _DIncap As Double = 0.0
        Dim _DAus As Double = 0.0

        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("SEPD").Capturado Then
                CONCEPTOS("SEPD").Total = CONCEPTOS("SEPD").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    _tSDIA = CONCEPTOS("DNOM").Total / 6
                Else
                    _tSDIA = CONCEPTOS("DVIG").Total / 6
                End If

                ' Both splits are written whatever PagoVigencia says: DNOM 12 gives a Cap1 of 2,
                ' and DVIG 15 gives a Total of 2.5.
                CONCEPTOS("SEPD").Cap1 = CONCEPTOS("DNOM").Total / 6
                CONCEPTOS("SEPD").Total = CONCEPTOS("DVIG").Total / 6

                ' Periods of exactly 7 days get no seventh-day share in either field.
                If PERIODO.Dias = 7 Then
                    CONCEPTOS("SEPD").Cap1 = 0
                    CONCEPTOS("SEPD").Total = 0
                End If
            End If

            ' This DAUS includes DINCAP and overwrites the DAUS left by c_DNOM_DiasDeNomina, so
            ' whichever of the two runs later decides whether incapacity days count in DAUS.
            If gPARAMS02.PagoVigencia = "NO" Then
                CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
#End Region

#Region "c_PREV"
    ''' <summary>
    ''' Sums the Totals of the perception concepts listed in ConceptosPrevisionSocial into 49.Total
    ''' and mirrors the result into EX49.Total. A captured 49 instead sets Total, Exento and EX49 to
    ''' Cap1.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '------------------------------------------------------------------------------------------
        '              V.1.4.6a
        '------------------------------------------------------------------------------------------
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim CONCEPTO As CLS_CONCEPTO
        Dim FORMULA_CONCEPTOS As String ' "01,02,"
        Dim NUEVA_CLAVE As String

        Try

            CONCEPTOS = mCONCEPTOS

            ' On the captured path all of the amount is exempt, so Gravado comes out as 0.
            If CONCEPTOS("49").Capturado Then
                CONCEPTOS("EX49").Total = CONCEPTOS("49").Cap1
                CONCEPTOS("49").Total = CONCEPTOS("49").Cap1
                CONCEPTOS("49").Exento = CONCEPTOS("49").Total
                CONCEPTOS("49").Gravado = CONCEPTOS("49").Total - CONCEPTOS("49").Exento
                Exit Try
            End If


            ' CONCEPTOS and mCONCEPTOS are the same collection, so concept 49 is visited too and
            ' adds its own Total if it is listed and typed "P".
            For Each CONCEPTO In mCONCEPTOS
                NUEVA_CLAVE = CONCEPTO.Clave.Trim & ","
                ' The key is matched whole, between commas, against the configured list, for
                ' example "01,02,". Only perception-type ("P") concepts add. The sum adds to
                ' whatever 49.Total holds on entry.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), "," & NUEVA_CLAVE) And CONCEPTO.TipoConcepto.Trim = "P" Then
                    CONCEPTOS("49").Total += CONCEPTO.Total
                End If
            Next CONCEPTO
            ' EX49 mirrors the final sum. On this path the Exento and Gravado of 49 are not
            ' touched.
            CONCEPTOS("EX49").Total = CONCEPTOS("49").Total

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' EXEN is the sum of Exento over perception concepts with a nonzero Total, plus concept 49
    ''' whatever its type. For example, a "P" concept with Total 100 and Exento 40, a "P" concept
    ''' with Total 0 and Exento 10, and 49 with Exento 30 give 70, because the zero-Total concept is
    ''' skipped.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTO As CLS_CONCEPTO
        Dim TotalExento As Double

        Try
            TotalExento = 0
            For Each CONCEPTO In mCONCEPTOS
                ' The Or means concept 49 is counted once, even when it is also a nonzero "P"
                ' concept.
                If (CONCEPTO.TipoConcepto.Trim = "P" And CONCEPTO.Total <> 0) Or CONCEPTO.Clave.Trim = "49" Then
                    TotalExento = TotalExento + CONCEPTO.Exento
                End If
            Next CONCEPTO
            mCONCEPTOS("EXEN").Total = TotalExento

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits EXEN.Total by the percentage in FactorSubcidio. For a FactorSubcidio of 53 and an
    ''' EXEN of 1000, EXDED gets 530 and EXNDE gets 470.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim dblPR As Double
            Dim TotalDed As Double
            Dim TotalNOdp As Double
            Dim _ValorExento As Double

            CONCEPTOS = mCONCEPTOS

            ' With a factor of 0, the function returns and EXDED and EXNDE keep their previous
            ' Totals.
            If gPARAMS02.FactorSubcidio = 0 Then
                Exit Function
            End If

            dblPR = gPARAMS02.FactorSubcidio / 100
            ' EXEN must already hold this worker's sum, so c_EXEN_EXENTOS_NOMINA_ has to run
            ' before this function.
            _ValorExento = CONCEPTOS("EXEN").Total

            TotalDed = _ValorExento * dblPR
            TotalNOdp = _ValorExento - TotalDed

            CONCEPTOS("EXDED").Total = TotalDed
            CONCEPTOS("EXNDE").Total = TotalNOdp

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '------------------------------------------------------------------------------------------
        '                Percepcion Gravada del Empleado Q14.03g
        '------------------------------------------------------------------------------------------
        Try
            ' All the work is done in GENERA_PERCEPCION_GRAVADA_; this wrapper only adds an error
            ' message that carries its own name.
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds PIMSP as the sum of seven parts, each a daily base times a day count times a
    ''' percentage rate, with the rates taken from the newest dbPORCIMSS row and the worker's risk
    ''' rate. Two of those parts are also published as PROIV and PROCV.
    ''' </summary>
    Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim SqlStr As String
        Dim Drs As DataRow()
        Dim Dr As DataRow
        Dim cvp As Double
        Dim cpp As Double
        Dim pdp As Double
        Dim crp As Double
        Dim cvst As Double
        Dim cfp As Double
        Dim ctst As Double
        Dim crpp As Double
        Dim ivp As Double
        Dim guardp As Double
        Dim ivst As Double
        Dim vretiro As Double
        Dim totU As Double
        Dim totRT As Double
        Dim FAdic As Double
        Dim rp As Double
        Dim rtp As Double
        Dim gp As Double
        Dim rcvp As Double
        Dim rcj As Double
        Dim rvt As Double
        Dim dda As Integer
        Dim dnomp As Integer
        Dim ddap As Integer
        Dim UMAotro As Double
        Dim UMA As Double
        Dim UMA3 As Double

        Dim factor As Double
        Dim factor2 As Double
        Dim dnom As Integer
        Dim sbc As Double
        Dim dau As Integer
        Dim dev As Integer
        Dim dvig_ As Integer
        Dim dincap As Integer
        Dim d50 As Integer
        Dim diasesp As Integer
        Dim DiasResta As Integer

        Dim ApInf As Double
        Dim FactorizajeU As Double
        Dim FactorizajeD As Double
        Dim FactorizajeEsp As Double

        Try
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            ' The daily base is UMA_Diario when this concept's AplicaUma is "SI", and
            ' SalarioMinimoDf otherwise.
            UMA = IIf(CONCEPTOS("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' These thresholds are 25 times and 3 times the daily base. They decide which parts
            ' are capped at the base and which apply to the excess salary.
            UMAotro = UMA * 25
            UMA3 = UMA * 3
            ' Categories starting with "S" add one day to every day count below.
            factor = IIf(Mid(PERIODO.Categoria, 1, 1) = "S", 1, 0)

            dnom = Year(PERIODO.FechaInicial)
            dnom = Date.DaysInMonth(dnom, Month(PERIODO.FechaInicial))

            DiasResta = 0

            ' Takes the newest rate row dated no later than the period's end. With no rows,
            ' every rate stays 0 and the provision is 0.
            SqlStr = "FECHA<='" & PERIODO.FechaFinal & "'"
            Drs = dbPORCIMSS.Select(SqlStr, "FECHA DESC")
            If Drs.Length > 0 Then
                Dr = Drs(0)
                cfp = Dr.Item("cfp")
                cpp = Dr.Item("cpp")
                pdp = Dr.Item("pdp")
                crpp = Dr.Item("crpp")
                ivp = Dr.Item("ivp")
                guardp = Dr.Item("guard")
                ivst = Dr.Item("ivst")
                ' Only retiro, cvp and APINF fall back to 0 on DBNull. A null in any other column
                ' raises an error before any Total is written.
                vretiro = IIf(Not IsDBNull(Dr.Item("retiro")), Dr.Item("retiro"), 0)

                cvp = IIf(Not IsDBNull(Dr.Item("cvp")), Dr.Item("cvp"), 0)

                ApInf = IIf(Not IsDBNull(Dr.Item("APINF")), Dr.Item("APINF"), 0)
            End If

            ' dda holds absence days other than incapacity and d50 holds incapacity days; storing
            ' them as Integer rounds fractional Totals. DAUS 5 and DINCAP 2 give dda 3 and d50 2.
            dda = CONCEPTOS("DAUS").Total - CONCEPTOS("DINCAP").Total
            d50 = CONCEPTOS("DINCAP").Total

            SqlStr = "CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'"
            ' The risk rate comes from the worker's first row in gdtREgPATRONALES, and is 0 when
            ' the worker has no row there.
            Drs = gdtREgPATRONALES.Select(SqlStr)
            If Drs.Length > 0 Then
                Dr = Drs(0)
                crp = Dr.Item("RIESGO_TRABAJO")
            Else
                crp = 0
            End If

            ' Part one is the base times the days without incapacity at cfp%. For a base of 100
            ' over 15 days with no incapacity and cfp 20, that is 300. Salary above 3 times the
            ' base then adds its excess at cpp%.
            totU = UMA * (PERIODO.Dias + factor + DiasResta - (d50)) * (cfp / 100)
            If mTRABAJADOR.SueldoIntegrado > UMA3 Then
                totU = totU + (mTRABAJADOR.SueldoIntegrado - UMA3) * (PERIODO.Dias + factor + DiasResta - (d50)) * (cpp / 100)
            End If

            ' rp and totRT take off only incapacity days, while rtp, FAdic, gp and rcvp take off
            ' both incapacity and other absence days.
            rp = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + factor + DiasResta - (d50)) * (pdp / 100)
            totRT = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + factor + DiasResta - (d50)) * (crpp / 100)

            rtp = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + factor + DiasResta - (dda + d50)) * (crp / 100)

            FAdic = 0
            ' At or above 25 times the base, the salary in this part is replaced by the base times
            ' ivst; below it, the worker's integrated salary is used.
            If mTRABAJADOR.SueldoIntegrado >= UMAotro Then
                FAdic = UMA * ivst * (PERIODO.Dias + factor - (dda + d50)) * (ivp / 100)
            Else
                FAdic = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + factor + DiasResta - (dda + d50)) * (ivp / 100)
            End If

            gp = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + factor + DiasResta - (dda + d50)) * (guardp / 100)

            ' The same 25-times cap applies to the cvp part, so rcvp also switches from the salary
            ' to the base times ivst.
            If mTRABAJADOR.SueldoIntegrado >= UMAotro Then
                rcvp = UMA * ivst * (PERIODO.Dias + factor + DiasResta - (dda + d50)) * (cvp / 100)
                factor2 = CONCEPTOS("DNOM").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DPEND").Total
                rcj = (ApInf) / 100

            Else
                rcvp = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + factor + DiasResta - (dda + d50)) * (cvp / 100)
                factor2 = mTRABAJADOR.SueldoIntegrado * (CONCEPTOS("DNOM").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DPEND").Total)
                rcj = (ApInf) / 100

            End If

            ' PROIV and PROCV are copies of two of the seven parts; PIMSP adds all seven.
            CONCEPTOS("PROIV").Total = FAdic
            CONCEPTOS("PROCV").Total = rcvp
            CONCEPTOS("PIMSP").Total = totU + rp + totRT + rtp + FAdic + gp + rcvp


        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes PINFP as the integrated salary times the payable days times 0.05. For a salary of
    ''' 500 with 15 days, factor 0, factor_1 1 and DAUS 2, that is 500 × 14 × 0.05 = 350.
    ''' </summary>
    Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '--------------------------------------------------------------------------
        '             Provision de Infonavit
        '--------------------------------------------------------------------------
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        'INFONAVIT
        Dim PERIODO As CLS_PERIODO
        Dim factor As Integer
        Dim factor_1 As Integer
        Dim dnom_preliminar As Integer
        Dim dnom As Integer
        Dim dap As Integer


        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO

            ' Categories starting with "S" add one day, as in c_PIMSP_PROVISION_IMSS_.
            factor = IIf(Mid(PERIODO.Categoria, 1, 1) = "S", 1, 0)

            dnom_preliminar = Year(PERIODO.FechaInicial)
            dnom = Date.DaysInMonth(dnom_preliminar, Month(PERIODO.FechaInicial))

            factor_1 = 0
            ' One extra day is added only when all of these hold: the starting month has 31 days,
            ' the category starts with "Q", the period ends the month, the worker type starts with
            ' "C" and PagoConfianza is set.
            If dnom = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" And PERIODO.IsMesFin And Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                factor_1 = 1
            End If

            ' Storing DAUS in an Integer rounds a fractional absence count before it is
            ' subtracted.
            dap = CONCEPTOS("DAUS").Total
            CONCEPTOS("PINFP").Total = TRABAJADOR.SueldoIntegrado * (PERIODO.Dias + factor + factor_1 - dap) * 0.05

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Looks up dias_aguinaldo by worker type and years of service, then prorates it over 365 days
    ''' across the payable days at the daily salary into AGUI.Total. When no matching row exists,
    ''' the provision is 0.
    ''' </summary>
    Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'VERSION 1.4.9d
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO
            Dim DIAS_NOM As Double
            Dim DIAS_AGUI As Integer
            Dim ANTIGUEDAD As Integer
            Dim DR As DataRow()
            Dim SqlStr As String
            Dim factor As Integer
            Dim factor_1 As Integer
            Dim dnom_preliminar As Integer

            Dim tgui_ As Double

            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO

            factor = IIf(Mid(PERIODO.Categoria, 1, 1) = "S", 1, 0)

            dnom_preliminar = Year(PERIODO.FechaInicial)
            dnom_preliminar = Date.DaysInMonth(dnom_preliminar, Month(PERIODO.FechaInicial))

            factor_1 = 0
            ' Same extra-day rule as in c_PINFP_PROVISION_INFONAVIT_, applied here to the
            ' aguinaldo day count.
            If dnom_preliminar = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" And PERIODO.IsMesFin And Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                factor_1 = 1
            End If

            ' Completed years of service; the + 1 makes the first year 1.
            ANTIGUEDAD = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' The lookup must match both the trimmed worker type and the service year exactly, and
            ' antiguedad is compared as a quoted value.
            SqlStr = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANTIGUEDAD & "'"
            DR = dbTIPOSINTEGRACION.Select(SqlStr)

            If DR.Length > 0 Then
                ' Worked example: 15 aguinaldo days with DNOM 12, SEPD 2, DPEND 0, factor_1 1 and
                ' a daily salary of 300 give 15/365 × 15 × 300 ≈ 184.93.
                DIAS_AGUI = DR(0).Item("dias_aguinaldo")
                tgui_ = (DIAS_AGUI / 365) * (CONCEPTOS("DNOM").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DPEND").Total + factor_1) * mTRABAJADOR.SueldoDiario
            Else
                tgui_ = 0.0
            End If

            CONCEPTOS("AGUI").Total = tgui_

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try

    End Function

End Class
