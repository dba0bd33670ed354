' Computes a worker's day-count payroll concepts for one period (absences by kind, paid-leave,
' rest and vacation days, payroll days and worked days), plus the exempt and taxed split of
' concept 49. Every result is written into the Total and Cap1 fields of the concept collection,
' keyed by code. The counting methods either keep a captured Cap1 or count the worker's rows in a
' shared absence table inside a date window. The summing methods (DAUS, DNOM, DVIG, 49) only read
' totals already left in the collection, so they must run after the counting methods. Each method
' catches its own exceptions and shows them in a message box, and any writes made before the
' failure stay in place.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS


Partial Public Class CLS_BAHIA
    Implements I_FORMULARIO

#Region "Captura Días de Ausentismos Via Tabla Faltas"


    ''' <summary>
    ''' Sets DIASO from captured input, or by counting the worker's tipo 'O' rows in gdtFALTAS. The
    ''' count goes into both Cap1 and Total. The result is only written into the collection; nothing
    ''' is returned to the caller.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                             ByVal mPERIODO As CLS_PERIODO,
                                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
            Dim mColement = mCONCEPTOS
            Dim mPERIODObj = mPERIODO
            Dim mTotal As Integer = 0
            ' A captured concept wins: Total is copied from Cap1 and nothing is counted. When it
            ' is not captured and PagoVigencia is anything other than "NO", the concept is left
            ' untouched.
            If mColement.Item("DIASO").Capturado = True Then
                mColement.Item("DIASO").Total = mColement.Item("DIASO").Cap1
            ElseIf (gPARAMS02.PagoVigencia = "NO") Then
                Dim fechaInicial As DateTime
                Dim fechaFinal As DateTime
                ' TipoCorteAusentismo "A" measures absences over the period's cut dates. Any other
                ' value uses the period's own start and end dates.
                If (gPARAMS02.TipoCorteAusentismo = "A") Then
                    fechaInicial = mPERIODObj.FechaCorteInicial
                    fechaFinal = mPERIODObj.FechaCorteFinal
                Else
                    fechaInicial = mPERIODObj.FechaInicial
                    fechaFinal = mPERIODObj.FechaFinal
                End If
                ' When the worker's last movement date falls inside the window, the days before it
                ' are excluded. A window of 01/03 to 07/03 with a last movement on 04/03 counts
                ' only 04/03 to 07/03, while a movement on 20/02 leaves the window unchanged. The
                ' end date is never moved.
                If .FechaUltimoMov >= fechaInicial And .FechaUltimoMov <= fechaFinal Then
                    fechaInicial = .FechaUltimoMov
                End If
                    ' The worker key is trimmed and its single quotes are doubled, so it stays one
                    ' quoted literal inside the filter expression. Both window ends are inclusive
                    ' and written as dd/MM/yyyy, and the tipo letter selects the absence kind.
                    Dim Filtro As String = "(cve146='" & .Clave.Trim.Replace("'", "''") & "') and " _
                                 & "(fha194>='" & Format(fechaInicial, "dd/MM/yyyy") & "' and " _
                                 & "fha194<='" & Format(fechaFinal, "dd/MM/yyyy") & "') " _
                                 & "and (tipo ='O')"
                ' Each matching row counts as one day, so the total is simply the row count; two
                ' rows on the same date count as two.
                mTotal = gdtFALTAS.Select(Filtro).Length

                ' For payroll type "1" the count is capped at six, so eight matching rows give 6.
                ' Other payroll types keep the full count.
                If (.ClaveTipoNomina.Trim = "1") And (mTotal > 6) Then 'si mTotal es > 6 (máximo de días de incapacidad por semana)
                    mTotal = 6
                End If

                ' Writing Cap1 as well as Total keeps the two equal, which matters for the Cap1
                ' sum built in c_DAUS_DiasDeAusentismos.
                mColement.Item("DIASO").Cap1 = mTotal
                mColement.Item("DIASO").Total = mTotal
            End If

            End With
        Catch ex As Exception
            ' Any failure is reported under the method name and then swallowed, so the calculation
            ' continues with whatever was already written.
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Follows the same procedure as DIASO for tipo 'P' rows of gdtFALTAS, storing the count in
    ''' DIASP.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                             ByVal mPERIODO As CLS_PERIODO,
                                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
            Dim mColement = mCONCEPTOS
            Dim mPERIODObj = mPERIODO
            Dim mTotal As Integer = 0
            If mColement.Item("DIASP").Capturado = True Then
                mColement.Item("DIASP").Total = mColement.Item("DIASP").Cap1
            ElseIf (gPARAMS02.PagoVigencia = "NO") Then

                Dim fechaInicial As DateTime
                Dim fechaFinal As DateTime
                If (gPARAMS02.TipoCorteAusentismo = "A") Then
                    fechaInicial = mPERIODObj.FechaCorteInicial
                    fechaFinal = mPERIODObj.FechaCorteFinal
                Else
                    fechaInicial = mPERIODObj.FechaInicial
                    fechaFinal = mPERIODObj.FechaFinal
                End If
                If .FechaUltimoMov >= fechaInicial And .FechaUltimoMov <= fechaFinal Then
                    fechaInicial = .FechaUltimoMov
                End If
                Dim Filtro As String = "(cve146='" & .Clave.Trim.Replace("'", "''") & "') and " _
                             & "(fha194>='" & Format(fechaInicial, "dd/MM/yyyy") & "' and " _
                             & "fha194<='" & Format(fechaFinal, "dd/MM/yyyy") & "') " _
                             & "and (tipo ='P')"
                mTotal = gdtFALTAS.Select(Filtro).Length

                ' Capped at six for payroll type "1", like the other gdtFALTAS counts.
                If (.ClaveTipoNomina.Trim = "1") And (mTotal > 6) Then
                    mTotal = 6
                End If

                ' Both Cap1 and Total receive the count, as with DIASO.
                mColement.Item("DIASP").Cap1 = mTotal
                mColement.Item("DIASP").Total = mTotal
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Follows the same procedure for tipo 'R' rows of gdtFALTAS, storing the count in DIASR.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                     ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
            Dim mColement = mCONCEPTOS
            Dim mPERIODObj = mPERIODO
            Dim mTotal As Integer = 0
            If mColement.Item("DIASR").Capturado = True Then
                mColement.Item("DIASR").Total = mColement.Item("DIASR").Cap1
            ElseIf (gPARAMS02.PagoVigencia = "NO") Then
                Dim fechaInicial As DateTime
                Dim fechaFinal As DateTime
                If (gPARAMS02.TipoCorteAusentismo = "A") Then
                    fechaInicial = mPERIODObj.FechaCorteInicial
                    fechaFinal = mPERIODObj.FechaCorteFinal
                Else
                    fechaInicial = mPERIODObj.FechaInicial
                    fechaFinal = mPERIODObj.FechaFinal
                End If
                If .FechaUltimoMov >= fechaInicial And .FechaUltimoMov <= fechaFinal Then
                    fechaInicial = .FechaUltimoMov
                End If
                Dim Filtro As String = "(cve146='" & .Clave.Trim.Replace("'", "''") & "') and " _
                             & "(fha194>='" & Format(fechaInicial, "dd/MM/yyyy") & "' and " _
                             & "fha194<='" & Format(fechaFinal, "dd/MM/yyyy") & "') " _
                             & "and (tipo ='R')"
                mTotal = gdtFALTAS.Select(Filtro).Length

                If (.ClaveTipoNomina.Trim = "1") And (mTotal > 6) Then 'si mTotal es > 6 (máximo de días de incapacidad por semana)
                    mTotal = 6
                End If

                mColement.Item("DIASR").Cap1 = mTotal
                mColement.Item("DIASR").Total = mTotal
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Follows the same procedure for tipo 'S' rows of gdtFALTAS, storing the count in DIASS.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                        ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
            Dim mColement = mCONCEPTOS
            Dim mPERIODObj = mPERIODO
            Dim mTotal As Integer = 0
            If mColement.Item("DIASS").Capturado = True Then
                mColement.Item("DIASS").Total = mColement.Item("DIASS").Cap1
            ElseIf (gPARAMS02.PagoVigencia = "NO") Then

                Dim fechaInicial As DateTime
                Dim fechaFinal As DateTime
                If (gPARAMS02.TipoCorteAusentismo = "A") Then
                    fechaInicial = mPERIODObj.FechaCorteInicial
                    fechaFinal = mPERIODObj.FechaCorteFinal
                Else
                    fechaInicial = mPERIODObj.FechaInicial
                    fechaFinal = mPERIODObj.FechaFinal
                End If
                If .FechaUltimoMov >= fechaInicial And .FechaUltimoMov <= fechaFinal Then
                    fechaInicial = .FechaUltimoMov
                End If
                Dim Filtro As String = "(cve146='" & .Clave.Trim.Replace("'", "''") & "') and " _
                             & "(fha194>='" & Format(fechaInicial, "dd/MM/yyyy") & "' and " _
                             & "fha194<='" & Format(fechaFinal, "dd/MM/yyyy") & "') " _
                             & "and (tipo ='S')"
                mTotal = gdtFALTAS.Select(Filtro).Length

                If (.ClaveTipoNomina.Trim = "1") And (mTotal > 6) Then 'si mTotal es > 6 (máximo de días de incapacidad por semana)
                    mTotal = 6
                End If

                mColement.Item("DIASS").Cap1 = mTotal
                mColement.Item("DIASS").Total = mTotal
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try

    End Function
#End Region


    ''' <summary>
    ''' Rebuilds DAUS as the sum of five absence concepts, but only when PagoVigencia is "NO". It
    ''' must run after DIASF, DIASO, DIASP, DIASR and DIASS have been filled.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                         ByVal mPERIODO As CLS_PERIODO,
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
            Dim mColement = mCONCEPTOS
                Dim mPERIODObj = mPERIODO
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim fechaInicial As DateTime
                    Dim fechaFinal As DateTime
                    If (gPARAMS02.TipoCorteAusentismo = "A") Then
                        fechaInicial = mPERIODObj.FechaCorteInicial
                        fechaFinal = mPERIODObj.FechaCorteFinal
                    Else
                        fechaInicial = mPERIODObj.FechaInicial
                        fechaFinal = mPERIODObj.FechaFinal
                    End If
                    If .FechaUltimoMov >= fechaInicial And .FechaUltimoMov <= fechaFinal Then
                        fechaInicial = .FechaUltimoMov
                    End If
                    ' Cap1 and Total are summed separately. For example, DIASF 1, DIASO 0, DIASP
                    ' 2, DIASR 0 and DIASS 1 give 4 for each sum. The two sums differ only when
                    ' some concept's Cap1 and Total differ.
                    mColement.Item("DAUS").Cap1 = mColement.Item("DIASF").Cap1 + mColement.Item("DIASO").Cap1 + mColement.Item("DIASP").Cap1 + mColement.Item("DIASR").Cap1 + mColement.Item("DIASS").Cap1
                    mColement.Item("DAUS").Total = mColement.Item("DIASF").Total + mColement.Item("DIASO").Total + mColement.Item("DIASP").Total + mColement.Item("DIASR").Total + mColement.Item("DIASS").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Counts paid-leave days of tipo 'C' from gdtAUSENTISMOSc rather than gdtFALTAS, using the
    ''' same captured-input and window rules. Unlike the gdtFALTAS counts, it applies no six-day
    ''' cap.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                             ByVal mPERIODO As CLS_PERIODO,
                                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
            Dim mColement = mCONCEPTOS
            Dim mPERIODObj = mPERIODO
                Dim mTotal As Integer = 0
            If mColement.Item("DIASC").Capturado = True Then
                mColement.Item("DIASC").Total = mColement.Item("DIASC").Cap1
                Else
                    If (gPARAMS02.PagoVigencia = "NO") Then
                        Dim fechaInicial As DateTime
                        Dim fechaFinal As DateTime
                        If (gPARAMS02.TipoCorteAusentismo = "A") Then
                            fechaInicial = mPERIODObj.FechaCorteInicial
                            fechaFinal = mPERIODObj.FechaCorteFinal
                        Else
                            fechaInicial = mPERIODObj.FechaInicial
                            fechaFinal = mPERIODObj.FechaFinal
                        End If
                        If .FechaUltimoMov >= fechaInicial And .FechaUltimoMov <= fechaFinal Then
                            fechaInicial = .FechaUltimoMov
                        End If
                        Dim Filtro As String = "(cve146='" & .Clave.Trim.Replace("'", "''") & "') and " _
                                     & "(fha194>='" & Format(fechaInicial, "dd/MM/yyyy") & "' and " _
                                     & "fha194<='" & Format(fechaFinal, "dd/MM/yyyy") & "') " _
                                     & "and (tipo ='C')"
                        ' The row count is stored only in Total, so Cap1 keeps whatever value it
                        ' had before.
                        mTotal = gdtAUSENTISMOSc.Select(Filtro).Length
                        mColement.Item("DIASC").Total = mTotal
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rest days of tipo 'D' in gdtAUSENTISMOSc into DDESC.Total, following the DIASC
    ''' pattern. c_DVIG_DiasTrabajados later subtracts this total from worked days.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                       ByVal mPERIODO As CLS_PERIODO,
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
            Dim mColement = mCONCEPTOS
            Dim mPERIODObj = mPERIODO
            Dim mTotal As Integer = 0
            If mColement.Item("DDESC").Capturado = True Then
                mColement.Item("DDESC").Total = mColement.Item("DDESC").Cap1
                Else
                    If (gPARAMS02.PagoVigencia = "NO") Then
                        Dim fechaInicial As DateTime
                        Dim fechaFinal As DateTime
                        If (gPARAMS02.TipoCorteAusentismo = "A") Then
                            fechaInicial = mPERIODObj.FechaCorteInicial
                            fechaFinal = mPERIODObj.FechaCorteFinal
                        Else
                            fechaInicial = mPERIODObj.FechaInicial
                            fechaFinal = mPERIODObj.FechaFinal
                        End If
                        If .FechaUltimoMov >= fechaInicial And .FechaUltimoMov <= fechaFinal Then
                            fechaInicial = .FechaUltimoMov
                        End If
                        Dim Filtro As String = "(cve146='" & .Clave.Trim.Replace("'", "''") & "') and " _
                                     & "(fha194>='" & Format(fechaInicial, "dd/MM/yyyy") & "' and " _
                                     & "fha194<='" & Format(fechaFinal, "dd/MM/yyyy") & "') " _
                                     & "and (tipo ='D')"
                        mTotal = gdtAUSENTISMOSc.Select(Filtro).Length
                        mColement.Item("DDESC").Total = mTotal
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts tipo 'X' rows of gdtAUSENTISMOSc into DIASX.Total, with the same captured-input,
    ''' PagoVigencia and window rules as DIASC.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                                ByVal mPERIODO As CLS_PERIODO,
                                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
            Dim mColement = mCONCEPTOS
            Dim mPERIODObj = mPERIODO
                Dim mTotal As Integer = 0
            If mColement.Item("DIASX").Capturado = True Then
                mColement.Item("DIASX").Total = mColement.Item("DIASX").Cap1
                Else

                    If (gPARAMS02.PagoVigencia = "NO") Then

                        Dim fechaInicial As DateTime
                        Dim fechaFinal As DateTime
                        If (gPARAMS02.TipoCorteAusentismo = "A") Then
                            fechaInicial = mPERIODObj.FechaCorteInicial
                            fechaFinal = mPERIODObj.FechaCorteFinal
                        Else
                            fechaInicial = mPERIODObj.FechaInicial
                            fechaFinal = mPERIODObj.FechaFinal
                        End If
                        If .FechaUltimoMov >= fechaInicial And .FechaUltimoMov <= fechaFinal Then
                            fechaInicial = .FechaUltimoMov
                        End If
                        Dim Filtro As String = "(cve146='" & .Clave.Trim.Replace("'", "''") & "') and " _
                                     & "(fha194>='" & Format(fechaInicial, "dd/MM/yyyy") & "' and " _
                                     & "fha194<='" & Format(fechaFinal, "dd/MM/yyyy") & "') " _
                                     & "and (tipo ='X')"
                        mTotal = gdtAUSENTISMOSc.Select(Filtro).Length
                        mColement.Item("DIASX").Total = mTotal
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts vacation days of tipo 'V' in gdtAUSENTISMOSc into DVAC.Total. It checks neither the
    ''' captured flag nor PagoVigencia, so it always recounts. c_DIAS_DiasVacaciones also writes
    ''' DVAC.Total, so whichever of the two runs later decides the value.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                        ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
            Dim mColement = mCONCEPTOS
            Dim mPERIODObj = mPERIODO
                Dim mTotal As Integer = 0

                Dim fechaInicial As DateTime
                Dim fechaFinal As DateTime
                ' The window choice follows TipoCorteVacaciones rather than TipoCorteAusentismo,
                ' so vacations and absences can be measured over different ranges.
                If (gPARAMS02.TipoCorteVacaciones = "A") Then
                    fechaInicial = mPERIODObj.FechaCorteInicial
                    fechaFinal = mPERIODObj.FechaCorteFinal
                Else
                    fechaInicial = mPERIODObj.FechaInicial
                    fechaFinal = mPERIODObj.FechaFinal
                End If
                If .FechaUltimoMov >= fechaInicial And .FechaUltimoMov <= fechaFinal Then
                    fechaInicial = .FechaUltimoMov
                End If
                Dim Filtro As String = "(cve146='" & .Clave.Trim.Replace("'", "''") & "') and " _
                             & "(fha194>='" & Format(fechaInicial, "dd/MM/yyyy") & "' and " _
                             & "fha194<='" & Format(fechaFinal, "dd/MM/yyyy") & "') " _
                             & "and (tipo ='V')"
                mTotal = gdtAUSENTISMOSc.Select(Filtro).Length
            mColement.Item("DVAC").Total = mTotal
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function



    ''' <summary>
    ''' Derives payroll days DNOM from worked days, vacation and paid-leave totals and SEPD. It then
    ''' copies absence totals into Cap1 and rebuilds DAUS. It reads DVIG, DVAC, DIASC and the
    ''' absence totals, so those must already be set, and it may overwrite DVIG.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADORObj As CLS_TRABAJADORc
        Dim mCONCEPTOc As CLS_COLLECTION_CONCEPTOS
        Dim mAusentismos As Double = 0
        Dim mIncapacidades As Double = 0
        Dim mDiasPeriodo As Double = 0
        Try
            mTRABAJADORObj = mTRABAJADOR
            mCONCEPTOc = mCONCEPTOS
            ' A captured DNOM sets both the DNOM and DVIG totals to Cap1 and skips every other
            ' step.
            If mCONCEPTOc("DNOM").Capturado = True Then
                mCONCEPTOc("DNOM").Total = mCONCEPTOc("DNOM").Cap1
                mCONCEPTOc("DVIG").Total = mCONCEPTOc("DNOM").Cap1
            Else
                ' Under PagoVigencia "SI" the incapacity and absence sums are still zero at this
                ' point, so DNOM is DiasTrabajados minus DVAC plus SEPD. For example, 15 worked
                ' days, 3 vacation days and SEPD 1 give 13.
                If gPARAMS02.PagoVigencia = "SI" Then
                    mCONCEPTOc("DNOM").Total = mTRABAJADORObj.DiasTrabajados - mCONCEPTOc("DVAC").Total
                    mDiasPeriodo = mCONCEPTOc("DNOM").Total

                    mCONCEPTOc("DNOM").Total = mDiasPeriodo - (mIncapacidades + mAusentismos) + mCONCEPTOc("SEPD").Total
                Else
                    ' For payroll type "1", once DVIG exceeds six, the base is six days plus SEPD;
                    ' otherwise it is DiasTrabajados plus SEPD. DVIG.Total here is whatever an
                    ' earlier step left in it.
                    If mTRABAJADORObj.ClaveTipoNomina.Trim = "1" And mCONCEPTOc("DVIG").Total > 6 Then
                        mDiasPeriodo = 6 + mCONCEPTOc("SEPD").Total
                    Else
                        mDiasPeriodo = mTRABAJADORObj.DiasTrabajados + mCONCEPTOc("SEPD").Total
                    End If

                    ' Only vacation and paid-leave days are subtracted from the base. With a base
                    ' of 6, DVAC 0 and DIASC 1, DNOM becomes 5.
                    mIncapacidades = mCONCEPTOc("DVAC").Total + mCONCEPTOc("DIASC").Total
                    mAusentismos = mCONCEPTOc("DIASF").Total + mCONCEPTOc("DINCAP").Total + mCONCEPTOc("DIASM").Total + mCONCEPTOc("DIAST").Total + mCONCEPTOc("DIASO").Total + mCONCEPTOc("DIASP").Total + mCONCEPTOc("DIASR").Total + mCONCEPTOc("DIASS").Total

                    mCONCEPTOc("DNOM").Total = mDiasPeriodo - mIncapacidades
                    ' The result is capped at six for payroll type "1" and then floored at zero
                    ' for every type.
                    If mTRABAJADORObj.ClaveTipoNomina.Trim = "1" And mCONCEPTOc("DNOM").Total > 6 Then
                        mCONCEPTOc("DNOM").Total = 6
                    End If
                    If mCONCEPTOc("DNOM").Total < 0 Then
                        mCONCEPTOc("DNOM").Total = 0
                    End If

                    ' Copying each absence Total into Cap1 makes the Cap1-based DAUS sum below
                    ' agree with the totals.
                    mCONCEPTOc("DIASF").Cap1 = mCONCEPTOc("DIASF").Total
                    mCONCEPTOc("DINCAP").Cap1 = mCONCEPTOc("DINCAP").Total
                    mCONCEPTOc("DIASM").Cap1 = mCONCEPTOc("DIASM").Total
                    mCONCEPTOc("DIAST").Cap1 = mCONCEPTOc("DIAST").Total
                    mCONCEPTOc("DIASO").Cap1 = mCONCEPTOc("DIASO").Total
                    mCONCEPTOc("DIASP").Cap1 = mCONCEPTOc("DIASP").Total
                    mCONCEPTOc("DIASR").Cap1 = mCONCEPTOc("DIASR").Total
                    mCONCEPTOc("DIASS").Cap1 = mCONCEPTOc("DIASS").Total

                    ' DAUS.Cap1 keeps this five-concept sum. Its Total is recomputed further down
                    ' over all eight absence concepts, and that later value is the one that
                    ' remains.
                    mCONCEPTOc("DAUS").Cap1 = mCONCEPTOc("DIASF").Cap1 + mCONCEPTOc("DIASO").Cap1 + mCONCEPTOc("DIASP").Cap1 + mCONCEPTOc("DIASR").Cap1 + mCONCEPTOc("DIASS").Cap1
                    mCONCEPTOc("DAUS").Total = mCONCEPTOc("DIASF").Total + mCONCEPTOc("DIASO").Total + mCONCEPTOc("DIASP").Total + mCONCEPTOc("DIASR").Total + mCONCEPTOc("DIASS").Total

                    ' When PagoVigencia is "NO", DVIG is overwritten with DNOM, replacing any DVIG
                    ' computed earlier.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        mCONCEPTOc("DVIG").Total = mCONCEPTOc("DNOM").Total
                    End If
                    mCONCEPTOc("DAUS").Total = mCONCEPTOc("DIASF").Total + mCONCEPTOc("DINCAP").Total + mCONCEPTOc("DIASM").Total + mCONCEPTOc("DIAST").Total + mCONCEPTOc("DIASO").Total + mCONCEPTOc("DIASP").Total + mCONCEPTOc("DIASR").Total + mCONCEPTOc("DIASS").Total
                End If
                ' This final floor at zero covers both branches and is the only guard in the "SI"
                ' branch. For example, 2 worked days and 3 vacation days would give -1, which is
                ' stored as 0.
                If mCONCEPTOc("DNOM").Total < 0 Then
                    mCONCEPTOc("DNOM").Total = 0
                End If
            End If
        Catch ex As Exception
            ' The message includes the worker key, so the failing worker can be identified.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRABAJADORObj.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits social-provision concept 49 into exempt and taxed parts. The exempt ceiling is a
    ''' daily amount times the paid days; the exempt part is added to EXEN and the taxed part to
    ''' PGR1.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mSDARESPS As Double
            Dim I As Object

            ' Paid days are DNOM plus DPEND converted with CInt, which rounds halves to even: 5.5
            ' becomes 6 and 4.5 becomes 4.
            Dim diasTrabajadosPeriodo As Integer = CInt(mCONCEPTOc("DNOM").Total + mCONCEPTOc("DPEND").Total)
            ' AplicaUma "SI" on concept 49 uses UMA_Diario as the daily amount, and any other
            ' value uses SalarioMinimoDf. The ceiling is then cut to whole units, so 100.5 times 7
            ' days gives 703.5, stored as 703.
            Dim ExentoSDMGDF As Double = CDbl(IIf(mCONCEPTOc("49").AplicaUma = "SI",
                                                 gPARAMS02.UMA_Diario,
                                                 gPARAMS02.SalarioMinimoDf)) * diasTrabajadosPeriodo

            '------------quitar los decimales--------------------
            ExentoSDMGDF = Decimal.Truncate(ExentoSDMGDF)

            'Recorrer los conceptos para sumar-sacar el total de los 
            'ingresos que deben sumarse para darles 2 salarios mínimos
            '**********************************************************

            For Each I In gPARAMS02.ConceptosPrevisionSocial
                ' The Totals of every concept listed in ConceptosPrevisionSocial are added onto
                ' 49.Total without resetting it first, so any amount 49 already held is included.
                mCONCEPTOc("49").Total += mCONCEPTOc(I).Total
            Next

            ' The exempt part is the smaller of the accumulated total and the ceiling. A total of
            ' 900 against a ceiling of 703 gives 703 exempt and 197 taxed, while a total of 500 is
            ' fully exempt.
            mSDARESPS = IIf(mCONCEPTOc("49").Total <= ExentoSDMGDF,
                            mCONCEPTOc("49").Total,
                            ExentoSDMGDF)
            mCONCEPTOc("EX49").Total = mSDARESPS
            ' EXEN and PGR1 are accumulated rather than assigned, so they also keep contributions
            ' from other concepts.
            mCONCEPTOc("EXEN").Total += mCONCEPTOc("EX49").Total
            mCONCEPTOc("PGR1").Total += mCONCEPTOc("49").Total - mCONCEPTOc("EX49").Total

            'actualizar el exento y gravado para el concepto de previsión social
            mCONCEPTOc("49").Exento = mSDARESPS
            ' Exento and Gravado on concept 49 mirror the same split, so Exento plus Gravado
            ' equals 49.Total.
            mCONCEPTOc("49").Gravado = mCONCEPTOc("49").Total - mCONCEPTOc("49").Exento

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills DVAC.Total either from captured input or from the worker's DiasVacaciones.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mDiasVacaciones As Integer
            Dim mTRABAJADORObj = mTRABAJADOR
            Dim mCONCEPTOc = mCONCEPTOS
            ' A captured DVAC whose Cap1 is zero, or an uncaptured worker with no vacation days,
            ' leaves DVAC.Total unchanged. A value written by c_DVAC_DiasDeVacaciones or an
            ' earlier step then survives.
            If mCONCEPTOc("DVAC").Capturado = True Then
                If mCONCEPTOc("DVAC").Cap1 <> 0 Then
                    mCONCEPTOc("DVAC").Total = mCONCEPTOc("DVAC").Cap1
                End If
            Else
                mDiasVacaciones = mTRABAJADORObj.DiasVacaciones
                If mDiasVacaciones > 0 Then
                    mCONCEPTOc("DVAC").Total = mDiasVacaciones
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes worked days DVIG as DiasTrabajados minus vacation, paid-leave and rest days, with
    ''' DPXP added back. When PagoVigencia is "NO" it also subtracts absence days. All of these
    ''' concepts must already be set.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADORObj As CLS_TRABAJADORc
        Dim mCONCEPTOc As CLS_COLLECTION_CONCEPTOS
        Dim mIncapacidades As Double = 0
        Dim mAusentismos As Double = 0
        Try
            mTRABAJADORObj = mTRABAJADOR
            mCONCEPTOc = mCONCEPTOS

            If mCONCEPTOc("DVIG").Capturado = True Then
                mCONCEPTOc("DVIG").Total = mCONCEPTOc("DVIG").Cap1
            Else
                ' DPXP reduces the deduction, so it adds days back. DVAC 2, DIASC 0, DDESC 1 and
                ' DPXP 1 give 2 deducted days.
                mIncapacidades = mCONCEPTOc("DVAC").Total + mCONCEPTOc("DIASC").Total + mCONCEPTOc("DDESC").Total - mCONCEPTOc("DPXP").Total
                mAusentismos = mCONCEPTOc("DIASF").Total + mCONCEPTOc("DINCAP").Total + mCONCEPTOc("DIASM").Total + mCONCEPTOc("DIAST").Total + mCONCEPTOc("DIASO").Total + mCONCEPTOc("DIASP").Total + mCONCEPTOc("DIASR").Total + mCONCEPTOc("DIASS").Total

                mCONCEPTOc("DVIG").Total = mTRABAJADORObj.DiasTrabajados - mIncapacidades
                ' The six-day cap for payroll type "1" is applied before absences are considered.
                If mTRABAJADORObj.ClaveTipoNomina.Trim = "1" And mCONCEPTOc("DVIG").Total > 6 Then
                    mCONCEPTOc("DVIG").Total = 6
                End If
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' Six or more absence days for type "1", or fifteen or more for type "2", zero
                    ' DVIG outright; otherwise absences are subtracted. For type "2", 15 worked
                    ' days, 3 deducted days and 3 absence days give 9, while 15 absence days give
                    ' 0.
                    If mTRABAJADORObj.ClaveTipoNomina.Trim = "1" And mAusentismos >= 6 Then
                        mCONCEPTOc("DVIG").Total = 0
                    ElseIf mTRABAJADORObj.ClaveTipoNomina.Trim = "2" And mAusentismos >= 15 Then
                        mCONCEPTOc("DVIG").Total = 0
                    Else
                        mCONCEPTOc("DVIG").Total -= mAusentismos
                    End If
                End If
                ' Floors the result at zero. For example, 4 remaining days and 5 absence days
                ' under type "2" give -1, which is stored as 0.
                If mCONCEPTOc("DVIG").Total < 0 Then
                    mCONCEPTOc("DVIG").Total = 0
                End If
            End If
        Catch ex As Exception
            ' The message includes the worker key, so the failing worker can be identified.
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADORObj.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
End Class
