' Computes per-worker day counts for payroll concepts (rest days, vacation days, payroll days,
' days in force) and a social welfare sum, and writes each result into the shared concept
' collection under its concept key rather than returning it. Most methods first honour a captured
' value, where Capturado makes Cap1 the Total, and only otherwise derive the count from global
' absence and vacation tables or from earlier concept totals. Each "_R_" method repeats its
' partner's logic against keys ending in R. DNOM and DVIG read the Totals of DVAC, DIASC, DDESC,
' SEPD and the absence concepts, so those must be computed before them. Every method catches its
' own exceptions and shows a message box, so a failure leaves whatever was already written and the
' run goes on.
Imports CARGA
Imports Infralib.Tablas
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_VALVOVIA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Counts the worker's rest-day rows (tipo 'D') in the absence table within the period window
    ''' and stores the count in DDESC.Total, one day per matching row. A captured DDESC wins. When
    ''' nothing is captured and PagoVigencia is anything other than "NO", DDESC.Total is left as it
    ''' was.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim dtAusentismos As DataRow()
            Dim Filtro As String

            Dim pTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim pConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim pPeriodo As CLS_PERIODO = mPERIODO
            Dim Total As Integer = 0


            If pConceptos("DDESC").Capturado Then
                pConceptos("DDESC").Total = pConceptos("DDESC").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim FechaInicial As Date
                    Dim FechaFinal As Date

                    ' A TipoCorteAusentismo of "A" picks the period's cut-off dates. Any other
                    ' value uses the period's own start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = pPeriodo.FechaCorteInicial
                        FechaFinal = pPeriodo.FechaCorteFinal
                    Else
                        FechaInicial = pPeriodo.FechaInicial
                        FechaFinal = pPeriodo.FechaFinal
                    End If

                    ' The start moves to the last movement date only when that date falls inside
                    ' the window. For a window of 01/03 to 15/03 and a last movement on 08/03,
                    ' rows dated 08/03 to 15/03 count. A movement before 01/03 leaves the full
                    ' window.
                    If pTrabajador.FechaUltimoMov >= FechaInicial And pTrabajador.FechaUltimoMov <= FechaFinal Then
                        FechaInicial = pTrabajador.FechaUltimoMov
                    End If

                    ' A DataTable.Select expression with the dates written as dd/MM/yyyy text. The
                    ' trimmed worker key must match cve146 exactly, and both ends of the date
                    ' range are inclusive.
                    Filtro = "(cve146='" & pTrabajador.Clave.Trim & "') and " & _
                         "(fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and " & _
                         "fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and " & _
                         "(tipo ='D')"

                    dtAusentismos = gdtAUSENTISMOSc.Select(Filtro)
                    ' The count is the number of matching rows, so two rows with the same date add
                    ' two days.
                    Total = dtAusentismos.Length()
                    pConceptos("DDESC").Total = Total

                End If

            End If
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same procedure as c_DDESC_DiasDeDescanso, with the same table and the same tipo 'D' filter,
    ''' but it reads and writes DDESCR. With equal parameters and no capture, DDESCR ends equal to
    ''' DDESC.
    ''' </summary>
    Public Overridable Function c_DDESC_R_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim dtAusentismos As DataRow()
            Dim Filtro As String

            Dim pTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim pConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim pPeriodo As CLS_PERIODO = mPERIODO
            Dim Total As Integer = 0
            If pConceptos("DDESCR").Capturado Then
                pConceptos("DDESCR").Total = pConceptos("DDESCR").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim FechaInicial As Date
                    Dim FechaFinal As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = pPeriodo.FechaCorteInicial
                        FechaFinal = pPeriodo.FechaCorteFinal
                    Else
                        FechaInicial = pPeriodo.FechaInicial
                        FechaFinal = pPeriodo.FechaFinal
                    End If

                    If pTrabajador.FechaUltimoMov >= FechaInicial And pTrabajador.FechaUltimoMov <= FechaFinal Then
                        FechaInicial = pTrabajador.FechaUltimoMov
                    End If

                    Filtro = "(cve146='" & pTrabajador.Clave.Trim & "') and " & _
                         "(fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and " & _
                         "fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and " & _
                         "(tipo ='D')"

                    dtAusentismos = gdtAUSENTISMOSc.Select(Filtro)
                    Total = dtAusentismos.Length()


                    pConceptos("DDESCR").Total = Total

                End If


            End If


        Catch ex As Exception
            MessageBox.Show("c_DDESC_R_DiasDeDescanso : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts the worker's tipo 'X' rows in the absence table within the period window into
    ''' DIASX.Total. It uses the same capture check, PagoVigencia gate, window selection and
    ''' last-movement start as the rest-day count.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim dtAusentismos As DataRow()
            Dim Filtro As String

            Dim pTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim pConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim pPeriodo As CLS_PERIODO = mPERIODO
            Dim Total As Integer = 0


            If pConceptos("DIASX").Capturado Then
                pConceptos("DIASX").Total = pConceptos("DIASX").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim FechaInicial As Date
                    Dim FechaFinal As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = pPeriodo.FechaCorteInicial
                        FechaFinal = pPeriodo.FechaCorteFinal
                    Else
                        FechaInicial = pPeriodo.FechaInicial
                        FechaFinal = pPeriodo.FechaFinal
                    End If

                    If pTrabajador.FechaUltimoMov >= FechaInicial And pTrabajador.FechaUltimoMov <= FechaFinal Then
                        FechaInicial = pTrabajador.FechaUltimoMov
                    End If

                    Filtro = "(cve146='" & pTrabajador.Clave.Trim & "') and " & _
                         "(fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and " & _
                         "fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and " & _
                         "(tipo ='X')"

                    dtAusentismos = gdtAUSENTISMOSc.Select(Filtro)
                    Total = dtAusentismos.Length()
                    pConceptos("DIASX").Total = Total

                End If


            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The DIASX procedure again, writing DIASXR from the same tipo 'X' rows.
    ''' </summary>
    Public Overridable Function c_DIASX_R_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim dtAusentismos As DataRow()
            Dim Filtro As String

            Dim pTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim pConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim pPeriodo As CLS_PERIODO = mPERIODO
            Dim Total As Integer = 0
            If pConceptos("DIASXR").Capturado Then
                pConceptos("DIASXR").Total = pConceptos("DIASXR").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim FechaInicial As Date
                    Dim FechaFinal As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = pPeriodo.FechaCorteInicial
                        FechaFinal = pPeriodo.FechaCorteFinal
                    Else
                        FechaInicial = pPeriodo.FechaInicial
                        FechaFinal = pPeriodo.FechaFinal
                    End If

                    If pTrabajador.FechaUltimoMov >= FechaInicial And pTrabajador.FechaUltimoMov <= FechaFinal Then
                        FechaInicial = pTrabajador.FechaUltimoMov
                    End If

                    Filtro = "(cve146='" & pTrabajador.Clave.Trim & "') and " & _
                         "(fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and " & _
                         "fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and " & _
                         "(tipo ='X')"


                    dtAusentismos = gdtAUSENTISMOSc.Select(Filtro)
                    Total = dtAusentismos.Length()


                    pConceptos("DIASXR").Total = Total

                End If

            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_R_DiasDescansoXVacaciones : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fills DVAC with vacation days: Cap1 holds the in-window rows from gdtVACACIONES, Cap2 every
    ''' 'V' row for the worker in gdtVACACIONESANTI, and Total their sum. It has no capture check
    ''' and no PagoVigencia gate, so it always overwrites all three fields. Its window follows
    ''' TipoCorteVacaciones, which is separate from the absence setting.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim Filtro As String
        Try

            Dim pTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim pConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim pPeriodo As CLS_PERIODO = mPERIODO

            Dim Total As Integer = 0
            Dim Total2 As Integer = 0

            Dim FechaInicial As Date
            Dim FechaFinal As Date

            If gPARAMS02.TipoCorteVacaciones = "A" Then
                FechaInicial = pPeriodo.FechaCorteInicial
                FechaFinal = pPeriodo.FechaCorteFinal
            Else
                FechaInicial = pPeriodo.FechaInicial
                FechaFinal = pPeriodo.FechaFinal
            End If

            'Considerar los dias desde la ultima fecha del ultimo movimiento 
            'hasta que termine el periodo
            If pTrabajador.FechaUltimoMov >= FechaInicial And pTrabajador.FechaUltimoMov <= FechaFinal Then
                FechaInicial = pTrabajador.FechaUltimoMov
            End If

            Filtro = "(CLAVE_TRABAJADOR = '" & pTrabajador.Clave.Trim & "') and " & _
            "(fecha >= '" & Format(FechaInicial, "dd/MM/yyyy") & "' and " & _
            "fecha <='" & Format(FechaFinal, "dd/MM/yyyy") & "') and " & _
            "(CLAVE_AUSENTISMO ='V')"


            ' The count of in-window vacation rows, which becomes Cap1.
            Total = gdtVACACIONES.Select(Filtro).Length

            ' This filter has no date condition, so every 'V' row for the worker in
            ' gdtVACACIONESANTI counts whatever its date.
            Filtro = "(CLAVE_TRABAJADOR = '" & pTrabajador.Clave.Trim & "') and " & _
            "(CLAVE_AUSENTISMO ='V')"
            Total2 = gdtVACACIONESANTI.Select(Filtro).Length

            ' Worked example: 3 rows in the window and 2 rows in the second table give Cap1 = 3,
            ' Cap2 = 2 and Total = 5.
            pConceptos("DVAC").Cap1 = Total
            pConceptos("DVAC").Cap2 = Total2
            pConceptos("DVAC").Total = Total + Total2

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The DVAC procedure against the same two tables, writing Cap1, Cap2 and Total of DVACR.
    ''' </summary>
    Public Overridable Function c_DVAC_R_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim Filtro As String
        Dim Filtro2 As String
        Try
            Dim pTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim pConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim pPeriodo As CLS_PERIODO = mPERIODO
            Dim Total As Integer = 0
            Dim Total2 As Integer = 0

            Dim FechaInicial As Date
            Dim FechaFinal As Date

            If gPARAMS02.TipoCorteVacaciones = "A" Then
                FechaInicial = pPeriodo.FechaCorteInicial
                FechaFinal = pPeriodo.FechaCorteFinal
            Else
                FechaInicial = pPeriodo.FechaInicial
                FechaFinal = pPeriodo.FechaFinal
            End If

            'Considerar los dias desde la ultima fecha del ultimo movimiento 
            'hasta que termine el periodo
            If pTrabajador.FechaUltimoMov >= FechaInicial And pTrabajador.FechaUltimoMov <= FechaFinal Then
                FechaInicial = pTrabajador.FechaUltimoMov
            End If

            Filtro = "(CLAVE_TRABAJADOR = '" & pTrabajador.Clave.Trim & "') and " & _
            "(fecha >= '" & Format(FechaInicial, "dd/MM/yyyy") & "' and " & _
            "fecha <='" & Format(FechaFinal, "dd/MM/yyyy") & "') and " & _
            "(CLAVE_AUSENTISMO ='V')"

            Total = gdtVACACIONES.Select(Filtro).Length

            Filtro2 = "(CLAVE_TRABAJADOR = '" & pTrabajador.Clave.Trim & "') and " & _
            "(CLAVE_AUSENTISMO ='V')"
            Total2 = gdtVACACIONESANTI.Select(Filtro2).Length

            pConceptos("DVACR").Cap1 = Total
            pConceptos("DVACR").Cap2 = Total2
            pConceptos("DVACR").Total = Total + Total2

        Catch ex As Exception
            MessageBox.Show("c_DVAC_R_DiasDeVacaciones : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Derives payroll days (DNOM) from the worker's DiasTrabajados, SEPD and the vacation
    ''' concepts. In the "NO" branch it also copies each absence Total into its Cap1 and builds
    ''' DAUS. DVAC, DIASC, SEPD and the absence concepts must already hold their Totals.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim DIAS_TRABAJADOS As Double = 0
        Dim DIAS_VACACIONES As Double = 0
        Dim DIAS_AUSENTISMOS As Double = 0

        Dim pTrabajador As CLS_TRABAJADORc
        Dim pConceptos As CLS_COLLECTION_CONCEPTOS
        Try


            pTrabajador = mTRABAJADOR
            pConceptos = mCONCEPTOS

            ' A captured DNOM sets both DNOM and DVIG to DNOM.Cap1 and returns at once, skipping
            ' the clamps below. A later c_DVIG_DiasTrabajados call without a captured DVIG
            ' replaces that DVIG value.
            If pConceptos("DNOM").Capturado Then
                pConceptos("DNOM").Total = pConceptos("DNOM").Cap1
                pConceptos("DVIG").Total = pConceptos("DNOM").Cap1
                Exit Function
            End If

            ' In this branch DIAS_VACACIONES and DIAS_AUSENTISMOS are still 0, so DNOM =
            ' DiasTrabajados - DVAC + SEPD. For example, 15 - 3 + 1 = 13.
            If gPARAMS02.PagoVigencia = "SI" Then
                pConceptos("DNOM").Total = pTrabajador.DiasTrabajados - pConceptos("DVAC").Total
                DIAS_TRABAJADOS = pConceptos("DNOM").Total
                pConceptos("DNOM").Total = DIAS_TRABAJADOS - (DIAS_VACACIONES + DIAS_AUSENTISMOS) + pConceptos("SEPD").Total

            Else    'Ten en cuenta los ausentismos
                ' Here DNOM = (DiasTrabajados + SEPD) - (DVAC + DIASC). For example, 15 worked
                ' days, SEPD 1, DVAC 3 and DIASC 2 give 16 - 5 = 11.
                DIAS_TRABAJADOS = pTrabajador.DiasTrabajados + pConceptos("SEPD").Total
                DIAS_VACACIONES = pConceptos("DVAC").Total + pConceptos("DIASC").Total


                DIAS_AUSENTISMOS = pConceptos("DIASF").Total + pConceptos("DINCAP").Total + pConceptos("DIASM").Total + pConceptos("DIAST").Total + _
                pConceptos("DIASO").Total + pConceptos("DIASP").Total + pConceptos("DIASR").Total + pConceptos("DIASS").Total

                pConceptos("DNOM").Total = DIAS_TRABAJADOS - DIAS_VACACIONES

                ' Clamped at once so that the concepts filled below see a non-negative DNOM. The
                ' clamp after the If covers the "SI" branch.
                If pConceptos("DNOM").Total < 0 Then
                    pConceptos("DNOM").Total = 0
                End If

                ' Each absence concept's Cap1 mirrors its computed Total, so code that reads Cap1
                ' after this sees the same count.
                pConceptos("DIASF").Cap1 = pConceptos("DIASF").Total
                pConceptos("DINCAP").Cap1 = pConceptos("DINCAP").Total
                pConceptos("DIASM").Cap1 = pConceptos("DIASM").Total
                pConceptos("DIAST").Cap1 = pConceptos("DIAST").Total
                pConceptos("DIASO").Cap1 = pConceptos("DIASO").Total
                pConceptos("DIASP").Cap1 = pConceptos("DIASP").Total
                pConceptos("DIASR").Cap1 = pConceptos("DIASR").Total
                pConceptos("DIASS").Cap1 = pConceptos("DIASS").Total
                ' DAUS.Cap1 adds five of the eight absence concepts and leaves out DINCAP, DIASM
                ' and DIAST.
                pConceptos("DAUS").Cap1 = pConceptos("DIASF").Cap1 + pConceptos("DIASO").Cap1 + pConceptos("DIASP").Cap1 + pConceptos("DIASR").Cap1 _
                + pConceptos("DIASS").Cap1
                pConceptos("DAUS").Total = pConceptos("DIASF").Total + pConceptos("DIASO").Total + pConceptos("DIASP").Total + pConceptos("DIASR").Total _
                + pConceptos("DIASS").Total

                ' DAUS.Total ends as the sum of all eight absence Totals. With DINCAP = 2 and
                ' DIASF = 1 and the others 0, DAUS.Cap1 is 1 while DAUS.Total is 3.
                pConceptos("DAUS").Total = pConceptos("DIASF").Total + pConceptos("DINCAP").Total + pConceptos("DIASM").Total + pConceptos("DIAST").Total + pConceptos("DIASO").Total + _
                                pConceptos("DIASP").Total + pConceptos("DIASR").Total + pConceptos("DIASS").Total

            End If

            ' This covers both branches, so a negative result such as 5 - 7 = -2 ends as 0.
            If pConceptos("DNOM").Total < 0 Then
                pConceptos("DNOM").Total = 0
            End If


        Catch ex As Exception
            ' The worker key in the message identifies which worker failed, because the run goes
            ' on to the next call after the box closes.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & pTrabajador.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The DNOM procedure over the R keys. It reads DVACR, DIASCR, SEPDR and the R absence
    ''' concepts, and writes DNOMR, DVIGR (when captured) and DAUSR.
    ''' </summary>
    Public Function c_DNOM_R_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim DIAS_TRABAJADOS As Double = 0
        Dim DIAS_VACACIONES As Double = 0
        Dim DIAS_AUSENTISMOS As Double = 0

        Dim pTrabajador As CLS_TRABAJADORc
        Dim pConceptos As CLS_COLLECTION_CONCEPTOS
        Try
            pTrabajador = mTRABAJADOR
            pConceptos = mCONCEPTOS

            If pConceptos("DNOMR").Capturado Then
                pConceptos("DNOMR").Total = pConceptos("DNOMR").Cap1
                pConceptos("DVIGR").Total = pConceptos("DNOMR").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "SI" Then
                pConceptos("DNOMR").Total = pTrabajador.DiasTrabajados - pConceptos("DVACR").Total
                DIAS_TRABAJADOS = pConceptos("DNOMR").Total
                pConceptos("DNOMR").Total = DIAS_TRABAJADOS - (DIAS_VACACIONES + DIAS_AUSENTISMOS) + pConceptos("SEPDR").Total
            Else
                DIAS_TRABAJADOS = pTrabajador.DiasTrabajados + pConceptos("SEPDR").Total
                DIAS_VACACIONES = pConceptos("DVACR").Total + pConceptos("DIASCR").Total
                DIAS_AUSENTISMOS = pConceptos("DIASFR").Total + pConceptos("DINCAPR").Total + pConceptos("DIASMR").Total + pConceptos("DIASTR").Total + _
                pConceptos("DIASOR").Total + pConceptos("DIASPR").Total + pConceptos("DIASRR").Total + pConceptos("DIASSR").Total

                pConceptos("DNOMR").Total = DIAS_TRABAJADOS - DIAS_VACACIONES

                If pConceptos("DNOMR").Total < 0 Then
                    pConceptos("DNOMR").Total = 0
                End If

                pConceptos("DIASFR").Cap1 = pConceptos("DIASFR").Total
                pConceptos("DINCAPR").Cap1 = pConceptos("DINCAPR").Total
                pConceptos("DIASMR").Cap1 = pConceptos("DIASMR").Total
                pConceptos("DIASTR").Cap1 = pConceptos("DIASTR").Total
                pConceptos("DIASOR").Cap1 = pConceptos("DIASOR").Total
                pConceptos("DIASPR").Cap1 = pConceptos("DIASPR").Total
                pConceptos("DIASRR").Cap1 = pConceptos("DIASRR").Total
                pConceptos("DIASSR").Cap1 = pConceptos("DIASSR").Total

                pConceptos("DAUSR").Cap1 = pConceptos("DIASFR").Cap1 + pConceptos("DIASOR").Cap1 + pConceptos("DIASPR").Cap1 + _
                    pConceptos("DIASRR").Cap1 + pConceptos("DIASSR").Cap1

                pConceptos("DAUSR").Total = pConceptos("DIASFR").Total + pConceptos("DIASOR").Total + pConceptos("DIASPR").Total + _
                    pConceptos("DIASRR").Total + pConceptos("DIASSR").Total

                pConceptos("DAUSR").Total = pConceptos("DIASFR").Total + pConceptos("DINCAPR").Total + pConceptos("DIASMR").Total + _
                pConceptos("DIASTR").Total + pConceptos("DIASOR").Total + pConceptos("DIASPR").Total + pConceptos("DIASRR").Total + _
                pConceptos("DIASSR").Total
            End If

            If pConceptos("DNOMR").Total < 0 Then
                pConceptos("DNOMR").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DNOM_R_DiasDeNomina (" & pTrabajador.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sums into concept 49 the Totals of every concept whose key is listed in
    ''' gPARAMS02.ConceptosPrevisionSocial, whose TipoConcepto is "P" and whose Total is non-zero,
    ''' then copies that sum into EX49. The listed concepts must already hold their Totals.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)




        Dim pConceptos As CLS_COLLECTION_CONCEPTOS
        Dim Concepto As CLS_CONCEPTO
        Dim ConceptoCONSULTA As String
        Try
            pConceptos = mCONCEPTOS


            ' The reset keeps a repeated call from adding to a previous sum.
            pConceptos("49").Total = 0

            For Each Concepto In mCONCEPTOS
                ' The leading comma added to both sides keeps keys whole. With the list "1, 5,
                ' 12," (spaces removed, then prefixed to ",1,5,12,"), key 12 finds ",12," but key
                ' 2 searches ",2," and is not matched inside 12. If keys 1 and 12 are type "P"
                ' with Totals 100 and 50, concept 49 gets 150.
                ConceptoCONSULTA = Concepto.Clave.Trim & ","
                ' A concept counts only if its key followed by a comma appears as a whole entry in
                ' ConceptosPrevisionSocial. The last key in that list therefore needs a trailing
                ' comma too. And does not short-circuit, so Clave and TipoConcepto are read for
                ' every concept.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), "," & ConceptoCONSULTA) > 0 And Concepto.TipoConcepto.Trim = "P" And Concepto.Total <> 0 Then
                    pConceptos("49").Total += Concepto.Total
                End If
            Next
            ' EX49 receives the full sum. The R variant below writes only 49R.
            pConceptos("EX49").Total = pConceptos("49").Total

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The same membership, type and non-zero test, accumulated into 49R. It reads the same list of
    ''' keys from gPARAMS02.
    ''' </summary>
    Public Function c_49_R_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim pConceptos As CLS_COLLECTION_CONCEPTOS
        Dim Concepto As CLS_CONCEPTO
        Dim ConceptoCONSULTA As String

        Try
            pConceptos = mCONCEPTOS

            pConceptos("49R").Total = 0

            For Each Concepto In mCONCEPTOS
                ConceptoCONSULTA = Concepto.Clave.Trim & ","
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), "," & ConceptoCONSULTA) > 0 And Concepto.TipoConcepto.Trim = "P" And Concepto.Total <> 0 Then
                    pConceptos("49R").Total += Concepto.Total
                End If
            Next


        Catch ex As Exception
            MessageBox.Show("c_49_R_PREVISION_SOCIAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets DVAC.Total from a captured Cap1 when that is non-zero, or else from the worker's
    ''' DiasVacaciones when that is above 0. In any other case DVAC.Total keeps its earlier value.
    ''' It writes the same DVAC.Total as c_DVAC_DiasDeVacaciones, so whichever of the two runs last
    ''' sets the value.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim pDiasVac As Integer
        Dim pTrabajador As CLS_TRABAJADORc
        Dim pConceptos As CLS_COLLECTION_CONCEPTOS
        Try

            pTrabajador = mTRABAJADOR
            pConceptos = mCONCEPTOS

            If pConceptos("DVAC").Capturado Then
                If pConceptos("DVAC").Cap1 <> 0 Then
                    pConceptos("DVAC").Total = pConceptos("DVAC").Cap1
                End If
            Else
                pDiasVac = pTrabajador.DiasVacaciones

                If pDiasVac > 0 Then
                    pConceptos("DVAC").Total = pDiasVac
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Derives days in force (DVIG) as DiasTrabajados minus vacation-like concepts, then applies a
    ''' 15-day floor for payroll type "2" when absences reach 15, and finally clamps at 0. A
    ''' captured DVIG returns at once with Cap1.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim pTrabajador As CLS_TRABAJADORc
        Dim pPeriodo As CLS_PERIODO
        Dim pConceptos As CLS_COLLECTION_CONCEPTOS
        Dim Vacaciones As Double = 0
        Dim Ausentismos As Double = 0


        Try
            pTrabajador = mTRABAJADOR
            pPeriodo = mPERIODO
            pConceptos = mCONCEPTOS

            If pConceptos("DVIG").Capturado Then
                pConceptos("DVIG").Total = pConceptos("DVIG").Cap1
                Exit Function
            End If

            ' Vacation-like days are DVAC + DIASC + DDESC + DPXP, so the rest-day and vacation
            ' counts must run first. For example, 3 + 0 + 2 + 0 = 5.
            Vacaciones = pConceptos("DVAC").Total + pConceptos("DIASC").Total + pConceptos("DDESC").Total + pConceptos("DPXP").Total
            ' The sum of the eight absence Totals, which is used only to decide the type "2" rule
            ' below.
            Ausentismos = pConceptos("DIASF").Total + pConceptos("DINCAP").Total + pConceptos("DIASM").Total + pConceptos("DIAST").Total + pConceptos("DIASO").Total +
            pConceptos("DIASP").Total + pConceptos("DIASR").Total + pConceptos("DIASS").Total

            ' For example, 15 worked days minus 5 vacation-like days gives DVIG = 13.
            pConceptos("DVIG").Total = pTrabajador.DiasTrabajados - Vacaciones

            If (pTrabajador.ClaveTipoNomina.Trim = "1") And pConceptos("DVIG").Total > 6 And (Not pPeriodo.IsAnioFin) Then
                '7D Laborales
            End If

            ' The absence rule applies only when PagoVigencia is "NO". Type "1" with 6 or more
            ' absences outside year-end keeps the value from above.
            If gPARAMS02.PagoVigencia = "NO" Then
                If pTrabajador.ClaveTipoNomina.Trim = "1" And Ausentismos >= 6 And (Not pPeriodo.IsAnioFin) Then
                    'No hacer nada
                Else
                    ' For example, type "2" with 16 absence days gets DVIG = 15 even when the
                    ' subtraction above gave 13 or a negative number.
                    If pTrabajador.ClaveTipoNomina.Trim = "2" And Ausentismos >= 15 Then
                        pConceptos("DVIG").Total = 15
                    End If
                End If

            End If

            ' This runs after the 15-day rule, so it only affects results that stayed negative
            ' after the subtraction.
            If pConceptos("DVIG").Total < 0 Then
                pConceptos("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & pTrabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The DVIG procedure over the R keys, reading DVACR, DIASCR, DDESCR, DPXPR and the R absence
    ''' concepts and writing DVIGR.
    ''' </summary>
    Public Function c_DVIG_R_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim pTrabajador As CLS_TRABAJADORc
        Dim pPeriodo As CLS_PERIODO
        Dim pConceptos As CLS_COLLECTION_CONCEPTOS
        Dim Vacaciones As Double = 0
        Dim Ausentismos As Double = 0

        Try
            pTrabajador = mTRABAJADOR
            pPeriodo = mPERIODO
            pConceptos = mCONCEPTOS

            If pConceptos("DVIGR").Capturado Then
                pConceptos("DVIGR").Total = pConceptos("DVIGR").Cap1
                Exit Function
            End If

            Vacaciones = pConceptos("DVACR").Total + pConceptos("DIASCR").Total + pConceptos("DDESCR").Total + pConceptos("DPXPR").Total
            Ausentismos = pConceptos("DIASFR").Total + pConceptos("DINCAPR").Total + pConceptos("DIASMR").Total + pConceptos("DIASTR").Total + pConceptos("DIASOR").Total +
            pConceptos("DIASPR").Total + pConceptos("DIASRR").Total + pConceptos("DIASSR").Total

            pConceptos("DVIGR").Total = pTrabajador.DiasTrabajados - Vacaciones

            If pTrabajador.ClaveTipoNomina.Trim = "1" And pConceptos("DVIG").Total > 6 And (Not pPeriodo.IsAnioFin) Then
                'No hacer nada
            End If

            If gPARAMS02.PagoVigencia = "NO" Then

                ' Same branching as the non-R method: only type "2" with 15 or more R absence days
                ' changes DVIGR, setting it to 15.
                If pTrabajador.ClaveTipoNomina.Trim = "1" And Ausentismos >= 6 And (Not pPeriodo.IsAnioFin) Then
                    'No hacer nada
                Else
                    If pTrabajador.ClaveTipoNomina.Trim = "2" And Ausentismos >= 15 Then
                        pConceptos("DVIGR").Total = 15
                    End If
                End If

            End If

            If pConceptos("DVIGR").Total < 0 Then
                pConceptos("DVIGR").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("c_DVIG_R_DiasTrabajados (" & pTrabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

End Class
