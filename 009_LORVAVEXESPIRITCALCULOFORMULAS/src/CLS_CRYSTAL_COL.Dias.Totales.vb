' Computes day-count payroll concepts for one worker and one period, and writes each result into
' the Total (and sometimes Cap1) of an entry in the concept collection, keyed by code. Most
' methods use a manually captured value (Capturado) when there is one. Otherwise they count
' matching rows in the global tables gdtFALTAS, gdtAUSENTISMOSc or gdtVACACIONES over a date
' window chosen by gPARAMS02 settings, or they add up Totals that other methods have already
' written. The methods read each other's results: DNOM reads DVAC, DIASC, SEPD and the absence
' codes, SEPD reads DNOM or DVIG, and DVIG reads DVAC, DIASC and DPXP, so the call order decides
' which values each one sees. Each method catches its own exceptions and shows them in a message
' box, so a failure stops only that method, and none of these functions returns a value.
Partial Public Class CLS_CRYSTAL_COL
    Implements I_FORMULARIO


    ''' <summary>
    ''' Gives DIASP from the captured Cap1, or, when PagoVigencia is "NO", from the number of
    ''' gdtFALTAS rows of type 'P' for this worker inside the window. When nothing is captured and
    ''' PagoVigencia is not "NO", nothing is written, and DIASP keeps whatever it held before.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                             ByVal mPERIODO As CLS_PERIODO, _
                                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Trabajador = mTRABAJADOR
            Dim Codigos = mCONCEPTOS
            Dim Periodo = mPERIODO

            Dim I As Integer = 0

            ' A captured value wins outright: Total copies Cap1, and no table is read.
            If Codigos("DIASP").Capturado = True Then
                Codigos("DIASP").Total = Codigos("DIASP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then


                    Dim FechaInicial As Date
                    Dim Fechafinal As Date

                    ' TipoCorteAusentismo "A" counts over the period's cutoff dates; any other
                    ' value uses the period's own start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = Periodo.FechaCorteInicial
                        Fechafinal = Periodo.FechaCorteFinal
                    Else
                        FechaInicial = Periodo.FechaInicial
                        Fechafinal = Periodo.FechaFinal
                    End If

                    ' If the worker's last movement date falls inside the window, counting starts
                    ' on that date. For example, with a window of 01/03 to 15/03 and
                    ' FechaUltimoMov of 10/03, only 10/03 to 15/03 is searched, so earlier rows
                    ' are ignored.
                    If Trabajador.FechaUltimoMov >= FechaInicial And _
                        Trabajador.FechaUltimoMov <= Fechafinal Then
                        FechaInicial = Trabajador.FechaUltimoMov
                    End If


                    ' The DataTable.Select filter matches on the trimmed worker key, an inclusive
                    ' date range written as dd/MM/yyyy text, and the row type letter.
                    Dim str As String = "(cve146='" & Trabajador.Clave.Trim & _
                                        "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & _
                                        "' and fha194<='" & Format(Fechafinal, "dd/MM/yyyy") & _
                                        "') and (tipo ='P')"
                    ' The result is the number of matching rows, so each row counts as one day,
                    ' whatever else the row holds.
                    I = gdtFALTAS.Select(str).Length

                    ' Payroll type "1" is capped at six days. For example, 8 matching rows give 6,
                    ' and 5 rows stay 5.
                    If Trabajador.ClaveTipoNomina.Trim = "1" And I > 6 Then
                        I = 6
                    End If

                    ' Cap1 is set as well as Total so that sums over Cap1, such as the one for
                    ' DAUS, see the computed count and not only captured values.
                    Codigos("DIASP").Cap1 = I
                    Codigos("DIASP").Total = I
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same steps as c_DIASP_DiasPermisoSinSueldo, including the six-day cap for payroll type "1",
    ''' but it counts gdtFALTAS rows of type 'R' into DIASR.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Trabajador = mTRABAJADOR
            Dim Codigos = mCONCEPTOS
            Dim Periodo = mPERIODO

            Dim I As Integer = 0

            If Codigos("DIASR").Capturado = True Then
                Codigos("DIASR").Total = Codigos("DIASR").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim FechaInicial As Date
                    Dim Fechafinal As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = Periodo.FechaCorteInicial
                        Fechafinal = Periodo.FechaCorteFinal
                    Else
                        FechaInicial = Periodo.FechaInicial
                        Fechafinal = Periodo.FechaFinal
                    End If

                    If Trabajador.FechaUltimoMov >= FechaInicial And _
                        Trabajador.FechaUltimoMov <= Fechafinal Then
                        FechaInicial = Trabajador.FechaUltimoMov
                    End If


                    Dim str As String = "(cve146='" & Trabajador.Clave.Trim & _
                                        "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & _
                                        "' and fha194<='" & Format(Fechafinal, "dd/MM/yyyy") & _
                                        "') and (tipo ='R')"
                    I = gdtFALTAS.Select(str).Length

                    If Trabajador.ClaveTipoNomina.Trim = "1" And I > 6 Then
                        I = 6
                    End If

                    Codigos("DIASR").Cap1 = I
                    Codigos("DIASR").Total = I
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same steps as c_DIASP_DiasPermisoSinSueldo, including the six-day cap for payroll type "1",
    ''' but it counts gdtFALTAS rows of type 'S' into DIASS.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                       ByVal mPERIODO As CLS_PERIODO, _
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Trabajador = mTRABAJADOR
            Dim Codigos = mCONCEPTOS
            Dim Periodo = mPERIODO

            Dim I As Integer = 0

            If Codigos("DIASS").Capturado = True Then
                Codigos("DIASS").Total = Codigos("DIASS").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then


                    Dim FechaInicial As Date
                    Dim Fechafinal As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = Periodo.FechaCorteInicial
                        Fechafinal = Periodo.FechaCorteFinal
                    Else
                        FechaInicial = Periodo.FechaInicial
                        Fechafinal = Periodo.FechaFinal
                    End If

                    If Trabajador.FechaUltimoMov >= FechaInicial And _
                        Trabajador.FechaUltimoMov <= Fechafinal Then
                        FechaInicial = Trabajador.FechaUltimoMov
                    End If


                    Dim str As String = "(cve146='" & Trabajador.Clave.Trim & _
                                        "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & _
                                        "' and fha194<='" & Format(Fechafinal, "dd/MM/yyyy") & _
                                        "') and (tipo ='S')"
                    I = gdtFALTAS.Select(str).Length

                    If Trabajador.ClaveTipoNomina.Trim = "1" And I > 6 Then
                        I = 6
                    End If

                    Codigos("DIASS").Cap1 = I
                    Codigos("DIASS").Total = I
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes DAUS only when PagoVigencia is "NO" and ignores any capture flag on DAUS. The result
    ''' is the sum of five absence codes, so DIASF, DIASO, DIASP, DIASR and DIASS must already hold
    ''' their values when this runs.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Trabajador = mTRABAJADOR
            Dim Codigos = mCONCEPTOS
            Dim Periodo = mPERIODO


            If gPARAMS02.PagoVigencia = "NO" Then

                Dim FechaInicial As Date
                Dim Fechafinal As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = Periodo.FechaCorteInicial
                    Fechafinal = Periodo.FechaCorteFinal
                Else
                    FechaInicial = Periodo.FechaInicial
                    Fechafinal = Periodo.FechaFinal
                End If

                If Trabajador.FechaUltimoMov >= FechaInicial And _
                    Trabajador.FechaUltimoMov <= Fechafinal Then
                    FechaInicial = Trabajador.FechaUltimoMov
                End If


                ' The Cap1 and Total sums are kept separately, so captured counts and final totals
                ' can differ. For example, DIASF 1, DIASP 2 and the rest 0 give 3. DINCAP, DIASM
                ' and DIAST are not part of this sum, unlike the DAUS sums in c_DNOM_DiasDeNomina
                ' and c_SEPD_SeptimoDia.
                Codigos("DAUS").Cap1 = Codigos("DIASF").Cap1 + _
                                       Codigos("DIASO").Cap1 + _
                                       Codigos("DIASP").Cap1 + _
                                       Codigos("DIASR").Cap1 + _
                                       Codigos("DIASS").Cap1
                Codigos("DAUS").Total = Codigos("DIASF").Total + _
                                        Codigos("DIASO").Total + _
                                        Codigos("DIASP").Total + _
                                        Codigos("DIASR").Total + _
                                        Codigos("DIASS").Total
            End If


        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows of type 'C' using the same window rules as the absence methods.
    ''' It writes only Total, leaves Cap1 as it is, and applies no six-day cap.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Trabajador = mTRABAJADOR
            Dim Codigos = mCONCEPTOS
            Dim Periodo = mPERIODO
            Dim I As Integer = 0

            If Codigos("DIASC").Capturado = True Then
                Codigos("DIASC").Total = Codigos("DIASC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim FechaInicial As Date
                    Dim Fechafinal As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = Periodo.FechaCorteInicial
                        Fechafinal = Periodo.FechaCorteFinal
                    Else
                        FechaInicial = Periodo.FechaInicial
                        Fechafinal = Periodo.FechaFinal
                    End If

                    If Trabajador.FechaUltimoMov >= FechaInicial And _
                        Trabajador.FechaUltimoMov <= Fechafinal Then
                        FechaInicial = Trabajador.FechaUltimoMov
                    End If

                    Dim str As String = "(cve146='" & Trabajador.Clave.Trim & _
                        "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & _
                        "' and fha194<='" & Format(Fechafinal, "dd/MM/yyyy") & _
                        "') and (tipo ='C')"
                    ' The table here is gdtAUSENTISMOSc, not gdtFALTAS, but the filter columns are
                    ' the same.
                    I = gdtAUSENTISMOSc.Select(str).Length

                    Codigos("DIASC").Total = I
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as c_DIASC_DiasPermisoConSueldo, counting gdtAUSENTISMOSc rows of type 'D' into
    ''' the DDESC Total only.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                       ByVal mPERIODO As CLS_PERIODO, _
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Trabajador = mTRABAJADOR
            Dim Codigos = mCONCEPTOS
            Dim Periodo = mPERIODO
            Dim I As Integer = 0


            If Codigos("DDESC").Capturado = True Then
                Codigos("DDESC").Total = Codigos("DDESC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim FechaInicial As Date
                    Dim Fechafinal As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = Periodo.FechaCorteInicial
                        Fechafinal = Periodo.FechaCorteFinal
                    Else
                        FechaInicial = Periodo.FechaInicial
                        Fechafinal = Periodo.FechaFinal
                    End If

                    If Trabajador.FechaUltimoMov >= FechaInicial And _
                        Trabajador.FechaUltimoMov <= Fechafinal Then
                        FechaInicial = Trabajador.FechaUltimoMov
                    End If

                    Dim str As String = "(cve146='" & Trabajador.Clave.Trim & _
                        "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & _
                        "' and fha194<='" & Format(Fechafinal, "dd/MM/yyyy") & _
                        "') and (tipo ='D')"
                    I = gdtAUSENTISMOSc.Select(str).Length

                    Codigos("DDESC").Total = I
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as c_DIASC_DiasPermisoConSueldo, counting gdtAUSENTISMOSc rows of type 'X' into
    ''' the DIASX Total only.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                                ByVal mPERIODO As CLS_PERIODO, _
                                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Trabajador = mTRABAJADOR
            Dim Codigos = mCONCEPTOS
            Dim Periodo = mPERIODO
            Dim I As Integer = 0

            If Codigos("DIASX").Capturado = True Then
                Codigos("DIASX").Total = Codigos("DIASX").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim FechaInicial As Date
                    Dim Fechafinal As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = Periodo.FechaCorteInicial
                        Fechafinal = Periodo.FechaCorteFinal
                    Else
                        FechaInicial = Periodo.FechaInicial
                        Fechafinal = Periodo.FechaFinal
                    End If

                    If Trabajador.FechaUltimoMov >= FechaInicial And _
                        Trabajador.FechaUltimoMov <= Fechafinal Then
                        FechaInicial = Trabajador.FechaUltimoMov
                    End If


                    Dim str As String = "(cve146='" & Trabajador.Clave.Trim & _
                                        "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & _
                                        "' and fha194<='" & Format(Fechafinal, "dd/MM/yyyy") & _
                                        "') and (tipo ='X')"
                    I = gdtAUSENTISMOSc.Select(str).Length

                    Codigos("DIASX").Total = I
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts vacation days from gdtVACACIONES. Unlike the absence methods, it runs whatever
    ''' PagoVigencia holds, and its window follows TipoCorteVacaciones instead of
    ''' TipoCorteAusentismo.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Trabajador = mTRABAJADOR
            Dim Codigos = mCONCEPTOS
            Dim Periodo = mPERIODO
            Dim I As Integer = 0


            If Codigos("DVAC").Capturado = True Then
                Codigos("DVAC").Total = Codigos("DVAC").Cap1
            Else
                Dim FechaInicial As Date
                Dim Fechafinal As Date

                ' "A" selects the cutoff dates, and anything else selects the period dates; the
                ' last-movement start rule below still applies.
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    FechaInicial = Periodo.FechaCorteInicial
                    Fechafinal = Periodo.FechaCorteFinal
                Else
                    FechaInicial = Periodo.FechaInicial
                    Fechafinal = Periodo.FechaFinal
                End If

                If Trabajador.FechaUltimoMov >= FechaInicial And _
                    Trabajador.FechaUltimoMov <= Fechafinal Then
                    FechaInicial = Trabajador.FechaUltimoMov
                End If

                ' gdtVACACIONES uses its own column names (CLAVE_TRABAJADOR, FECHA,
                ' CLAVE_AUSENTISMO), and only rows with absence key 'V' are counted.
                Dim str As String = "(CLAVE_TRABAJADOR='" & Trabajador.Clave.Trim & _
                        "') and (FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & _
                        "' and FECHA<='" & Format(Fechafinal, "dd/MM/yyyy") & _
                        "') and (CLAVE_AUSENTISMO ='V')"

                I = gdtVACACIONES.Select(str).Length

                ' Only Total is written. c_DIAS_DiasVacaciones also writes the DVAC Total, so the
                ' value left is the one from whichever method runs later.
                Codigos("DVAC").Total = I
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out payable days (DNOM) in order of precedence: a captured DNOM, then a captured DVIG,
    ''' then a formula that depends on PagoVigencia. Whatever the branch, a negative result is
    ''' clamped to zero at the end.
    ''' </summary>
    Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Trabajador As CLS_TRABAJADORc
        Dim Codigos As CLS_COLLECTION_CONCEPTOS
        Dim Ausentismos, Vacaciones, DiasDeAusentismoEnVacaciones As Double

        Ausentismos = 0
        Vacaciones = 0
        DiasDeAusentismoEnVacaciones = 0


        Try
            Trabajador = mTRABAJADOR
            Codigos = mCONCEPTOS

            ' A captured DNOM also overwrites the DVIG Total, so the two stay equal.
            If Codigos("DNOM").Capturado = True Then
                Codigos("DNOM").Total = Codigos("DNOM").Cap1
                Codigos("DVIG").Total = Codigos("DNOM").Cap1
            Else
                If Codigos("DVIG").Capturado = True Then
                    ' A captured DVIG carries its Total over. This relies on c_DVIG_DiasTrabajados
                    ' having already copied Cap1 into that Total.
                    Codigos("DNOM").Total = Codigos("DVIG").Total
                Else
                    If gPARAMS02.PagoVigencia = "SI" Then
                        Codigos("DNOM").Total = Trabajador.DiasTrabajados - _
                                                Codigos("DVAC").Total
                        DiasDeAusentismoEnVacaciones = Codigos("DNOM").Total
                        ' Vacaciones and Ausentismos are still 0 here, so this works out to
                        ' DiasTrabajados minus DVAC plus SEPD. For example, 15 - 3 + 2 gives 14.
                        Codigos("DNOM").Total = DiasDeAusentismoEnVacaciones - (Vacaciones + Ausentismos) + Codigos("SEPD").Total
                    Else

                        ' Without PagoVigencia, the base is worked days plus the seventh-day
                        ' share. For example, DiasTrabajados 15 plus SEPD 2.5 gives 17.5, and
                        ' subtracting DVAC 2 and DIASC 1 gives 14.5.
                        DiasDeAusentismoEnVacaciones = Trabajador.DiasTrabajados + _
                                           Codigos("SEPD").Total

                        Vacaciones = Codigos("DVAC").Total + Codigos("DIASC").Total
                        Ausentismos = Codigos("DIASF").Total + _
                            Codigos("DINCAP").Total + _
                            Codigos("DIASM").Total + _
                            Codigos("DIAST").Total + _
                            Codigos("DIASO").Total + _
                            Codigos("DIASP").Total + _
                            Codigos("DIASR").Total + _
                            Codigos("DIASS").Total

                        Codigos("DNOM").Total = DiasDeAusentismoEnVacaciones - Vacaciones


                        ' This intermediate value is clamped to zero before absences are
                        ' subtracted. The final clamp below covers the case where subtracting DAUS
                        ' drives it negative again.
                        If Codigos("DNOM").Total < 0 Then
                            Codigos("DNOM").Total = 0
                        End If

                        ' Each absence code's Cap1 is overwritten with its Total, so captured and
                        ' computed values agree, and the DAUS Cap1 sum matches the DAUS Total.
                        Codigos("DIASF").Cap1 = Codigos("DIASF").Total
                        Codigos("DINCAP").Cap1 = Codigos("DINCAP").Total
                        Codigos("DIASM").Cap1 = Codigos("DIASM").Total
                        Codigos("DIAST").Cap1 = Codigos("DIAST").Total
                        Codigos("DIASO").Cap1 = Codigos("DIASO").Total
                        Codigos("DIASP").Cap1 = Codigos("DIASP").Total
                        Codigos("DIASR").Cap1 = Codigos("DIASR").Total
                        Codigos("DIASS").Cap1 = Codigos("DIASS").Total

                        Codigos("DAUS").Cap1 = Codigos("DINCAP").Cap1 + _
                                            Codigos("DIASM").Cap1 + _
                                            Codigos("DIAST").Cap1 + _
                                            Codigos("DIASF").Cap1 + _
                                            Codigos("DIASO").Cap1 + _
                                            Codigos("DIASP").Cap1 + _
                                            Codigos("DIASR").Cap1 + _
                                            Codigos("DIASS").Cap1


                        ' The DAUS Total becomes the sum of all eight absence Totals, including
                        ' DINCAP, DIASM and DIAST, which c_DAUS_DiasDeAusentismos leaves out.
                        Codigos("DAUS").Total = Codigos("DINCAP").Total + _
                        Codigos("DIASM").Total + _
                        Codigos("DIAST").Total + _
                        Codigos("DIASF").Total + _
                        Codigos("DIASO").Total + _
                        Codigos("DIASP").Total + _
                        Codigos("DIASR").Total + _
                        Codigos("DIASS").Total

                        Codigos("DAUS").Total = Codigos("DIASF").Total + _
                        Codigos("DINCAP").Total + _
                        Codigos("DIASM").Total + _
                        Codigos("DIAST").Total + _
                        Codigos("DIASO").Total + _
                        Codigos("DIASP").Total + _
                        Codigos("DIASR").Total + _
                        Codigos("DIASS").Total


                        ' For example, 14.5 payable days less a DAUS of 3 (DIASF 1 plus DIASP 2)
                        ' gives 11.5.
                        Codigos("DNOM").Total = Codigos("DNOM").Total - Codigos("DAUS").Total
                    End If
                End If

            End If

            ' This applies to every branch, so even a negative captured Cap1 ends as 0.
            If Codigos("DNOM").Total < 0 Then
                Codigos("DNOM").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums the perceptions listed in ConceptosPrevisionSocial into concept 49. It then limits EX49
    ''' to a cap equal to a daily rate times the days in DNOM plus DPEND.
    ''' </summary>
    Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Codigos As CLS_COLLECTION_CONCEPTOS
        Dim Auxiliar As Integer, Resultado As Double


        Try

            Codigos = mCONCEPTOS

            ' Auxiliar is an Integer, so a fractional day sum is rounded when it is stored. For
            ' example, DNOM 14.5 plus DPEND 0 is stored as 14 under banker's rounding.
            Auxiliar = (Codigos("DNOM").Total + Codigos("DPEND").Total)

            ' The rate is UMA_Diario when concept 49 has AplicaUma "SI", and SalarioMinimoDf
            ' otherwise. The product is truncated toward zero. For example, a rate of 100.5 times
            ' 15 days is 1507.5, which truncates to 1507.
            Resultado = System.Convert.ToDouble( _
                        System.Decimal.Truncate( _
                        CDbl(IIf(Codigos("49").AplicaUma = "SI", _
                        ESPIRIT.MOD_GLOBAL.gPARAMS02.UMA_Diario, _
                        ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)) * Auxiliar))

            ' Adds onto the current total of 49 rather than replacing it, so that total must start
            ' at zero for each run or the amounts pile up. A concept counts only when it is a
            ' perception ("P") and its trimmed key, preceded by a comma or the list start and
            ' followed by a comma, occurs in ConceptosPrevisionSocial. For example, key "P01" is
            ' looked up as ",P01,", so every list entry, the last included, needs a trailing comma.
            For Each Concepto As CLS_CONCEPTO In mCONCEPTOS
                Dim CodigoAux As String
                CodigoAux = (Concepto.Clave.Trim & ",")

                ' Spaces are removed from the list before matching, so "P01, P02," matches like
                ' "P01,P02,". The And works bitwise on InStr's position (0 when the key is absent)
                ' and the Boolean (True is -1), so the result is nonzero only when both conditions
                ' hold.
                If InStr("," & Replace(ESPIRIT.MOD_GLOBAL.gPARAMS02.ConceptosPrevisionSocial, " ", ""), _
                            "," & CodigoAux) And _
                            Concepto.TipoConcepto.Trim = "P" Then

                    Codigos("49").Total += Concepto.Total

                End If

            Next

            ' EX49 is set only after the loop, to the sum of 49 capped at Resultado.
            Codigos("EX49").Total = Math.Min(Codigos("49").Total, Resultado)

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the DVAC Total from a captured Cap1 or from the worker's DiasVacaciones. A captured
    ''' Cap1 of 0 and a computed value of 0 or less both leave the Total untouched. The annual,
    ''' balance and overtime collections are not read.
    ''' </summary>
    Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim Dias As Integer

        Try

            Dim Trabajador = mTRABAJADOR
            Dim Codigos = mCONCEPTOS

            If Codigos("DVAC").Capturado = True Then
                If Codigos("DVAC").Cap1 <> 0 Then
                    Codigos("DVAC").Total = Codigos("DVAC").Cap1
                End If
            Else

                Dias = Trabajador.DiasVacaciones

                If Dias > 0 Then
                    Codigos("DVAC").Total = Dias
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out the days in force (DVIG) as worked days minus paid leave (DVAC, DIASC and DPXP),
    ''' so those three Totals must be filled first. For example, DiasTrabajados 15 minus 2 + 1 + 0
    ''' gives 12.
    ''' </summary>
    Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Trabajador As CLS_TRABAJADORc
        Dim Periodo As CLS_PERIODO
        Dim Codigos As CLS_COLLECTION_CONCEPTOS
        Dim VacacionesDev, PermisoConSueldoDev As Double
        Dim DiasNom As Double
        Dim Dias As Integer


        VacacionesDev = 0
        Dias = 0
        PermisoConSueldoDev = 0
        DiasNom = 0


        Try
            Trabajador = mTRABAJADOR
            Periodo = mPERIODO
            Codigos = mCONCEPTOS


            If Codigos("DVIG").Capturado = True Then
                Codigos("DVIG").Total = Codigos("DVIG").Cap1
            Else

                VacacionesDev = Codigos("DVAC").Total + _
                                    Codigos("DIASC").Total + _
                                    Codigos("DPXP").Total

                ' DiasNom here holds the sum of the five absence Totals, not payroll days. It is
                ' used only in the check for categories starting with "Q".
                DiasNom = Codigos("DIASF").Total + _
                         Codigos("DIASO").Total + _
                        Codigos("DIASP").Total + _
                        Codigos("DIASR").Total + _
                        Codigos("DIASS").Total

                Dias = DateTime.DaysInMonth(Year(Periodo.FechaInicial), Month(Periodo.FechaInicial))


                Codigos("DVIG").Total = Trabajador.DiasTrabajados() - VacacionesDev


                If gPARAMS02.PagoVigencia = "NO" Then

                    ' The first letter of the category decides the case. When the five absences
                    ' exceed the worked days in a "Q" period, DVIG is reset to the worked days and
                    ' the paid-leave subtraction is dropped.
                    If Mid(Periodo.Categoria, 1, 1) = "Q" And DiasNom > Trabajador.DiasTrabajados Then

                        Codigos("DVIG").Total = Trabajador.DiasTrabajados

                    End If

                End If

                ' A negative result, for example when leave exceeds the worked days, is clamped to
                ' zero.
                If Codigos("DVIG").Total < 0 Then
                    Codigos("DVIG").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out the seventh-day share (SEPD) as one sixth of DNOM or DVIG, chosen by PagoVigencia.
    ''' It also overwrites the DAUS Total. c_DNOM_DiasDeNomina adds SEPD into DNOM, so each of the
    ''' two methods sees whatever the other last wrote.
    ''' </summary>
    Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Codigos As CLS_COLLECTION_CONCEPTOS
        Dim Periodo As CLS_PERIODO
        Dim Trabajador As CLS_TRABAJADORc
        Dim Result As Double


        Try


            Trabajador = mTRABAJADOR
            Periodo = mPERIODO
            Codigos = mCONCEPTOS


            If gPARAMS02.PagoVigencia = "NO" Then
                ' For example, DNOM 12 gives 2, and DNOM 15 gives 2.5.
                Result = Codigos("DNOM").Total / 6
            Else
                Result = Codigos("DVIG").Total / 6
            End If

            ' Cap1 holds DNOM / 6 and Total holds the PagoVigencia-chosen share. For
            ' example, DNOM 12 gives Cap1 2, and DVIG 9 with PagoVigencia "SI" gives Total 1.5.
            Codigos("SEPD").Cap1 = (Codigos("DNOM").Total / 6)
            Codigos("SEPD").Total = Result

            ' A seven-day period gets no seventh-day share, so both fields are zeroed whatever was
            ' computed above.
            If Periodo.Dias = 7 Then
                Codigos("SEPD").Cap1 = 0
                Codigos("SEPD").Total = 0
            End If

            ' The DAUS Total is always overwritten here: with the eight-code absence sum when
            ' PagoVigencia is "NO", and otherwise with a fixed 7.
            If gPARAMS02.PagoVigencia = "NO" Then

                Codigos("DAUS").Total = Codigos("DIASF").Total + _
                        Codigos("DINCAP").Total + _
                        Codigos("DIASM").Total + _
                        Codigos("DIAST").Total + _
                        Codigos("DIASO").Total + _
                        Codigos("DIASP").Total + _
                        Codigos("DIASR").Total + _
                        Codigos("DIASS").Total
            Else

                Codigos("DAUS").Total = 7
            End If


        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the DAUS Total from Cap1 when DAUS is captured or when its Cap1 is nonzero. Since
    ''' c_DNOM_DiasDeNomina and c_DAUS_DiasDeAusentismos write that Cap1, a sum they left there
    ''' takes precedence. Only when Cap1 is 0 and nothing is captured does it ask the worker for
    ''' DiasAusentismo.
    ''' </summary>
    Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim Trabajador = mTRABAJADOR
            Dim Codigos = mCONCEPTOS

            If Codigos("DAUS").Cap1 <> 0 Or Codigos("DAUS").Capturado Then
                Codigos("DAUS").Total = Codigos("DAUS").Cap1
            Else
                Codigos("DAUS").Total = Trabajador.DiasAusentismo()
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function
End Class
