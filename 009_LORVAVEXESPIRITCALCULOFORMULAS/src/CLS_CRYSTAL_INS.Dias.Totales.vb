' Computes day-count concepts for one worker and one payroll period, and writes them into the
' concept collection passed in; it also sums welfare earnings and caps that sum. Most day methods
' count rows of a shared global DataTable for the worker between two dates taken from the period.
' The start date moves to the worker's last movement date when that date falls inside the window,
' and the count is stored as the concept's total. A concept flagged as captured keeps its entered
' Cap1 as its total instead. c_DAUS_DiasDeAusentismos, c_DNOM_DiasDeNomina and
' c_49_PREVISION_SOCIAL_ read totals that other methods have already written, so the individual
' day concepts must be filled before them. Errors are shown in a message box and swallowed, and no
' method assigns a return value, so each returns Nothing.
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.MOD_CONSOFT_CORE

Partial Public Class CLS_CRYSTAL_INS
    Implements I_FORMULARIO

    ''' <summary>
    ''' Counts rows in gdtINCAPACIDADES for the worker with tipo 'I' and clasificacion 'T' inside
    ''' the incapacity cut window, treating each row as one day. It then caps the count by category
    ''' and writes it to both Cap1 and Total of DIAST.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR, CC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS, P As CLS_PERIODO = mPERIODO
            Dim DIASN As Integer = 0
            Dim WHERE As String = ""
            Dim FECHA_DEL_INICIO As Date
            Dim FECHA_AL_FIN As Date

            ' A captured concept keeps its entered Cap1 as its total, so nothing is counted and
            ' the category cap below is not applied.
            If CC("DIAST").Capturado Then
                CC("DIAST").Total = CC("DIAST").Cap1
                Exit Function
            End If
            ' Any PagoVigencia other than exactly "NO" leaves DIAST untouched, so its Total stays
            ' whatever it held before the call.
            If gPARAMS02.PagoVigencia <> "NO" Then
                Exit Function
            End If

            With gPARAMS02
                ' A TipoCorteIncapacidades of "A" takes the period's cut dates; any other value
                ' takes the period's own start and end dates.
                If .TipoCorteIncapacidades = "A" Then
                    FECHA_DEL_INICIO = P.FechaCorteInicial
                    FECHA_AL_FIN = P.FechaCorteFinal
                Else
                    FECHA_DEL_INICIO = P.FechaInicial
                    FECHA_AL_FIN = P.FechaFinal
                End If

                'El calculo inicia desde la fecha de alta del trabajador
                If T.FechaUltimoMov >= FECHA_DEL_INICIO And T.FechaUltimoMov <= FECHA_AL_FIN Then
                    ' Example: a window of 01/03 to 15/03 and a FechaUltimoMov of 10/03 give 10/03
                    ' to 15/03, so rows dated before the last movement are not counted. A movement
                    ' date outside the window leaves the window unchanged.
                    FECHA_DEL_INICIO = T.FechaUltimoMov
                End If

                ' FECHA is compared against dates formatted as dd/MM/yyyy. The worker key is
                ' trimmed, so trailing spaces in Clave do not prevent a match.
                WHERE = "(CLAVE_TRABAJADOR='" & T.Clave.Trim() & "') " _
                                        & "and (FECHA>='" & Format(FECHA_DEL_INICIO, "dd/MM/yyyy") & "' and FECHA<='" & Format(FECHA_AL_FIN, "dd/MM/yyyy") & "') " _
                                        & "and (tipo ='I') and (clasificacion = 'T')"
                ' The number of matching rows is the day count, so two rows on the same date count
                ' as two days, and no rows gives 0.
                DIASN = gdtINCAPACIDADES.Select(WHERE).Length()
                ' A category starting with "S" is capped at 6, so 8 rows become 6. A category
                ' starting with "Q" is capped at 15, but only when PagoConfianza is set. Other
                ' categories are not capped.
                If Mid(P.Categoria, 1, 1) = "S" And DIASN > 6 Then DIASN = 6
                If Mid(P.Categoria, 1, 1) = "Q" And .PagoConfianza Then
                    If DIASN > 15 Then DIASN = 15
                End If
            End With

            ' Writing both fields means that later sums reading either Cap1 or Total see the same
            ' count.
            CC("DIAST").Cap1 = DIASN
            CC("DIAST").Total = DIASN

        Catch ex As Exception
            ' The user only sees the message, and the concept keeps whatever value it had when the
            ' failure happened.
            System.Windows.Forms.MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as c_DIAST_DiasIncapacidadRT, but counts gdtFALTAS rows of tipo 'O' through the
    ''' cve146 and fha194 columns. It uses the absence cut setting and caps by payroll type instead
    ''' of category.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR, CC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS, P As CLS_PERIODO = mPERIODO
            Dim DIASN As Integer = 0
            Dim WHERE As String = ""
            Dim FECHA_DEL_INICIO As Date
            Dim FECHA_AL_FIN As Date

            If CC("DIASO").Capturado Then
                CC("DIASO").Total = CC("DIASO").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia <> "NO" Then
                Exit Function
            End If

            With gPARAMS02
                ' Absences use TipoCorteAusentismo, a setting separate from the one used for
                ' incapacities, so the two counts can cover different windows.
                If .TipoCorteAusentismo = "A" Then
                    FECHA_DEL_INICIO = P.FechaCorteInicial
                    FECHA_AL_FIN = P.FechaCorteFinal
                Else
                    FECHA_DEL_INICIO = P.FechaInicial
                    FECHA_AL_FIN = P.FechaFinal
                End If

                'El calculo inicia desde la fecha de alta del trabajador
                If T.FechaUltimoMov >= FECHA_DEL_INICIO And T.FechaUltimoMov <= FECHA_AL_FIN Then
                    FECHA_DEL_INICIO = T.FechaUltimoMov
                End If

                WHERE = "(cve146='" & T.Clave.Trim() & "') " _
                                        & "and (fha194>='" & Format(FECHA_DEL_INICIO, "dd/MM/yyyy") & "' and fha194<='" & Format(FECHA_AL_FIN, "dd/MM/yyyy") & "') " _
                                        & "and (tipo ='O')"
                DIASN = gdtFALTAS.Select(WHERE).Length()
                ' Only the payroll type whose trimmed key is "1" is capped at 6 days; every other
                ' type keeps the full row count.
                If T.ClaveTipoNomina.Trim = "1" And DIASN > 6 Then DIASN = 6
            End With
            CC("DIASO").Cap1 = DIASN
            CC("DIASO").Total = DIASN
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtFALTAS rows of tipo 'P' for the worker. Apart from that letter it follows
    ''' c_DIASO_DiasPermisoSolidario, including the six-day cap for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR, CC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS, P As CLS_PERIODO = mPERIODO
            Dim DIASN As Integer = 0
            Dim WHERE As String = ""
            Dim FECHA_DEL_INICIO As Date
            Dim FECHA_AL_FIN As Date

            If CC("DIASP").Capturado Then
                CC("DIASP").Total = CC("DIASP").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia <> "NO" Then
                Exit Function
            End If

            With gPARAMS02
                If .TipoCorteAusentismo = "A" Then
                    FECHA_DEL_INICIO = P.FechaCorteInicial
                    FECHA_AL_FIN = P.FechaCorteFinal
                Else
                    FECHA_DEL_INICIO = P.FechaInicial
                    FECHA_AL_FIN = P.FechaFinal
                End If

                'El calculo inicia desde la fecha de alta del trabajador
                If T.FechaUltimoMov >= FECHA_DEL_INICIO And T.FechaUltimoMov <= FECHA_AL_FIN Then
                    FECHA_DEL_INICIO = T.FechaUltimoMov
                End If

                WHERE = "(cve146='" & T.Clave.Trim() & "') " _
                                        & "and (fha194>='" & Format(FECHA_DEL_INICIO, "dd/MM/yyyy") & "' and fha194<='" & Format(FECHA_AL_FIN, "dd/MM/yyyy") & "') " _
                                        & "and (tipo ='P')"
                DIASN = gdtFALTAS.Select(WHERE).Length()
                If T.ClaveTipoNomina.Trim = "1" And DIASN > 6 Then DIASN = 6
            End With
            ' Both fields are set, so c_DAUS_DiasDeAusentismos gets this count whether it sums
            ' Cap1 or Total.
            CC("DIASP").Cap1 = DIASN
            CC("DIASP").Total = DIASN
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtFALTAS rows of tipo 'R' for the worker, with the same window, captured-value
    ''' shortcut and six-day cap for payroll type "1" as the other absence counts.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR, CC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS, P As CLS_PERIODO = mPERIODO
            Dim DIASN As Integer = 0
            Dim WHERE As String = ""
            Dim FECHA_DEL_INICIO As Date
            Dim FECHA_AL_FIN As Date

            If CC("DIASR").Capturado Then
                CC("DIASR").Total = CC("DIASR").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia <> "NO" Then
                Exit Function
            End If

            With gPARAMS02
                If .TipoCorteAusentismo = "A" Then
                    FECHA_DEL_INICIO = P.FechaCorteInicial
                    FECHA_AL_FIN = P.FechaCorteFinal
                Else
                    FECHA_DEL_INICIO = P.FechaInicial
                    FECHA_AL_FIN = P.FechaFinal
                End If


                'El calculo inicia desde la fecha de alta del trabajador
                If T.FechaUltimoMov >= FECHA_DEL_INICIO And T.FechaUltimoMov <= FECHA_AL_FIN Then
                    FECHA_DEL_INICIO = T.FechaUltimoMov
                End If

                WHERE = "(cve146='" & T.Clave.Trim() & "') " _
                                        & "and (fha194>='" & Format(FECHA_DEL_INICIO, "dd/MM/yyyy") & "' and fha194<='" & Format(FECHA_AL_FIN, "dd/MM/yyyy") & "') " _
                                        & "and (tipo ='R')"
                DIASN = gdtFALTAS.Select(WHERE).Length()
                ' Example: 9 matching rows with payroll type "1" give DIASN 6, while payroll type
                ' "2" would keep 9.
                If T.ClaveTipoNomina.Trim = "1" And DIASN > 6 Then
                    DIASN = 6
                End If
            End With
            CC("DIASR").Cap1 = DIASN
            CC("DIASR").Total = DIASN
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtFALTAS rows of tipo 'S' for the worker in the absence window and stores the count
    ''' in DIASS Cap1 and Total.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR, CC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS, P As CLS_PERIODO = mPERIODO
            Dim DIASN As Integer = 0
            Dim WHERE As String = ""
            Dim FECHA_DEL_INICIO As Date
            Dim FECHA_AL_FIN As Date

            If CC("DIASS").Capturado Then
                CC("DIASS").Total = CC("DIASS").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia <> "NO" Then
                Exit Function
            End If

            With gPARAMS02
                If .TipoCorteAusentismo = "A" Then
                    FECHA_DEL_INICIO = P.FechaCorteInicial
                    FECHA_AL_FIN = P.FechaCorteFinal
                Else
                    FECHA_DEL_INICIO = P.FechaInicial
                    FECHA_AL_FIN = P.FechaFinal
                End If
                'El calculo inicia desde la fecha de alta del trabajador
                If T.FechaUltimoMov >= FECHA_DEL_INICIO And T.FechaUltimoMov <= FECHA_AL_FIN Then
                    FECHA_DEL_INICIO = T.FechaUltimoMov
                End If
                WHERE = "(cve146='" & T.Clave.Trim() & "') " _
                                        & "and (fha194>='" & Format(FECHA_DEL_INICIO, "dd/MM/yyyy") & "' and fha194<='" & Format(FECHA_AL_FIN, "dd/MM/yyyy") & "') " _
                                        & "and (tipo ='S')"
                DIASN = gdtFALTAS.Select(WHERE).Length()
                If T.ClaveTipoNomina.Trim = "1" And DIASN > 6 Then DIASN = 6
            End With
            CC("DIASS").Cap1 = DIASN
            CC("DIASS").Total = DIASN
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums five absence concepts into DAUS from the values already stored in the collection, so
    ''' DIASF, DIASO, DIASP, DIASR and DIASS must be filled before this runs. Unlike the other
    ''' methods, it has no Capturado check.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR, CC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS, P As CLS_PERIODO = mPERIODO
            Dim DIASN As Integer = 0
            Dim WHERE As String = ""
            Dim FECHA_DEL_INICIO As Date
            Dim FECHA_AL_FIN As Date

            ' With any PagoVigencia other than "NO", DAUS keeps its previous values.
            If gPARAMS02.PagoVigencia <> "NO" Then
                Exit Function
            End If
            With gPARAMS02
                If .TipoCorteAusentismo = "A" Then
                    FECHA_DEL_INICIO = P.FechaCorteInicial
                    FECHA_AL_FIN = P.FechaCorteFinal
                Else
                    FECHA_DEL_INICIO = P.FechaInicial
                    FECHA_AL_FIN = P.FechaFinal
                End If
                'El calculo inicia desde la fecha de alta del trabajador
                If T.FechaUltimoMov >= FECHA_DEL_INICIO And T.FechaUltimoMov <= FECHA_AL_FIN Then
                    FECHA_DEL_INICIO = T.FechaUltimoMov
                End If
            End With
            ' Cap1 is the sum of the five Cap1 values and Total the sum of the five Totals. DIAST
            ' is not part of this sum. In the last branch of c_DNOM_DiasDeNomina, DAUS is rebuilt
            ' with DINCAP, DIASM and DIAST added.
            CC("DAUS").Cap1 = CC("DIASF").Cap1 + CC("DIASO").Cap1 + CC("DIASP").Cap1 + CC("DIASR").Cap1 + CC("DIASS").Cap1
            CC("DAUS").Total = CC("DIASF").Total + CC("DIASO").Total + CC("DIASP").Total + CC("DIASR").Total + CC("DIASS").Total
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows of tipo 'C' and stores only Total, so Cap1 keeps its earlier
    ''' value, and no day cap applies.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR, CC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS, P As CLS_PERIODO = mPERIODO
            Dim DIASN As Integer = 0
            Dim WHERE As String = ""
            Dim FECHA_DEL_INICIO As Date
            Dim FECHA_AL_FIN As Date

            If CC("DIASC").Capturado Then
                CC("DIASC").Total = CC("DIASC").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia <> "NO" Then
                Exit Function
            End If

            With gPARAMS02
                If .TipoCorteAusentismo = "A" Then
                    FECHA_DEL_INICIO = P.FechaCorteInicial
                    FECHA_AL_FIN = P.FechaCorteFinal
                Else
                    FECHA_DEL_INICIO = P.FechaInicial
                    FECHA_AL_FIN = P.FechaFinal
                End If

                'El calculo inicia desde la fecha de alta del trabajador
                If T.FechaUltimoMov >= FECHA_DEL_INICIO And T.FechaUltimoMov <= FECHA_AL_FIN Then
                    FECHA_DEL_INICIO = T.FechaUltimoMov
                End If

                WHERE = "(cve146='" & T.Clave.Trim() & "') " _
                                        & "and (fha194>='" & Format(FECHA_DEL_INICIO, "dd/MM/yyyy") & "' and fha194<='" & Format(FECHA_AL_FIN, "dd/MM/yyyy") & "') " _
                                        & "and (tipo ='C')"
                DIASN = gdtAUSENTISMOSc.Select(WHERE).Length()
            End With
            ' c_DNOM_DiasDeNomina subtracts this value together with DVAC instead of adding it
            ' into DAUS.
            CC("DIASC").Total = DIASN
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows of tipo 'D' for the worker in the absence window and writes only
    ''' DDESC Total.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR, CC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS, P As CLS_PERIODO = mPERIODO
            Dim DIASN As Integer = 0
            Dim WHERE As String = ""
            Dim FECHA_DEL_INICIO As Date
            Dim FECHA_AL_FIN As Date

            If CC("DDESC").Capturado Then
                CC("DDESC").Total = CC("DDESC").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia <> "NO" Then
                Exit Function
            End If

            With gPARAMS02
                If .TipoCorteAusentismo = "A" Then
                    FECHA_DEL_INICIO = P.FechaCorteInicial
                    FECHA_AL_FIN = P.FechaCorteFinal
                Else
                    FECHA_DEL_INICIO = P.FechaInicial
                    FECHA_AL_FIN = P.FechaFinal
                End If

                'El calculo inicia desde la fecha de alta del trabajador
                If T.FechaUltimoMov >= FECHA_DEL_INICIO And T.FechaUltimoMov <= FECHA_AL_FIN Then
                    FECHA_DEL_INICIO = T.FechaUltimoMov
                End If

                WHERE = "(cve146='" & T.Clave.Trim() & "') " _
                                        & "and (fha194>='" & Format(FECHA_DEL_INICIO, "dd/MM/yyyy") & "' and fha194<='" & Format(FECHA_AL_FIN, "dd/MM/yyyy") & "') " _
                                        & "and (tipo ='D')"
                DIASN = gdtAUSENTISMOSc.Select(WHERE).Length()
            End With
            CC("DDESC").Total = DIASN
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows of tipo 'X' for the worker in the absence window and writes only
    ''' DIASX Total.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR, CC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS, P As CLS_PERIODO = mPERIODO
            Dim DIASN As Integer = 0
            Dim WHERE As String = ""
            Dim FECHA_DEL_INICIO As Date
            Dim FECHA_AL_FIN As Date

            If CC("DIASX").Capturado Then
                CC("DIASX").Total = CC("DIASX").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia <> "NO" Then
                Exit Function
            End If

            With gPARAMS02
                If .TipoCorteAusentismo = "A" Then
                    FECHA_DEL_INICIO = P.FechaCorteInicial
                    FECHA_AL_FIN = P.FechaCorteFinal
                Else
                    FECHA_DEL_INICIO = P.FechaInicial
                    FECHA_AL_FIN = P.FechaFinal
                End If

                'El calculo inicia desde la fecha de alta del trabajador
                If T.FechaUltimoMov >= FECHA_DEL_INICIO And T.FechaUltimoMov <= FECHA_AL_FIN Then
                    FECHA_DEL_INICIO = T.FechaUltimoMov
                End If

                WHERE = "(cve146='" & T.Clave.Trim() & "') " _
                                        & "and (fha194>='" & Format(FECHA_DEL_INICIO, "dd/MM/yyyy") & "' and fha194<='" & Format(FECHA_AL_FIN, "dd/MM/yyyy") & "') " _
                                        & "and (tipo ='X')"
                DIASN = gdtAUSENTISMOSc.Select(WHERE).Length()
            End With
            CC("DIASX").Total = DIASN
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtVACACIONES rows with CLAVE_AUSENTISMO 'V' in the vacation cut window. There is no
    ''' PagoVigencia check here, so the count runs under any setting.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR, CC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS, P As CLS_PERIODO = mPERIODO
            Dim DIASN As Integer = 0
            Dim WHERE As String = ""
            Dim FECHA_DEL_INICIO As Date
            Dim FECHA_AL_FIN As Date

            If CC("DVAC").Capturado Then
                CC("DVAC").Total = CC("DVAC").Cap1
                Exit Function
            End If

            With gPARAMS02
                ' TipoCorteVacaciones chooses the window independently of the incapacity and
                ' absence settings.
                If .TipoCorteVacaciones = "A" Then
                    FECHA_DEL_INICIO = P.FechaCorteInicial
                    FECHA_AL_FIN = P.FechaCorteFinal
                Else
                    FECHA_DEL_INICIO = P.FechaInicial
                    FECHA_AL_FIN = P.FechaFinal
                End If
                'El calculo inicia desde la fecha de alta del trabajador
                If T.FechaUltimoMov >= FECHA_DEL_INICIO And T.FechaUltimoMov <= FECHA_AL_FIN Then
                    FECHA_DEL_INICIO = T.FechaUltimoMov
                End If

                ' This table is filtered on the CLAVE_TRABAJADOR and FECHA columns, as
                ' gdtINCAPACIDADES is, not on the columns used for gdtFALTAS.
                WHERE = "(CLAVE_TRABAJADOR='" & T.Clave.Trim() & "') " _
                                        & "and (FECHA>='" & Format(FECHA_DEL_INICIO, "dd/MM/yyyy") & "' and FECHA<='" & Format(FECHA_AL_FIN, "dd/MM/yyyy") & "') " _
                                        & "and (CLAVE_AUSENTISMO ='V')"
                DIASN = gdtVACACIONES.Select(WHERE).Length()
            End With
            ' c_DIAS_DiasVacaciones also writes DVAC Total, so whichever of the two runs last
            ' decides the value that c_DNOM_DiasDeNomina subtracts.
            CC("DVAC").Total = DIASN
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives payable days in DNOM from the worker's DiasTrabajados. It takes the first branch
    ''' that applies, in this order: captured DNOM, captured DVIG, PagoVigencia "SI", or the full
    ''' deduction path.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim T As CLS_TRABAJADORc
        Dim CC As CLS_COLLECTION_CONCEPTOS
        Dim DAUS As Double = 0.0R
        Dim DC As Double = 0.0R
        Dim DNN As Double = 0.0R
        Try

            T = mTRABAJADOR
            CC = mCONCEPTOS

            ' A captured DNOM takes priority and is also copied into DVIG Total.
            If CC("DNOM").Capturado Then
                CC("DNOM").Total = CC("DNOM").Cap1
                CC("DVIG").Total = CC("DNOM").Cap1
            ElseIf CC("DVIG").Capturado Then
                CC("DNOM").Total = CC("DVIG").Total
            ElseIf gPARAMS02.PagoVigencia = "SI" Then
                CC("DNOM").Total = T.DiasTrabajados - CC("DVAC").Total
                DNN = CC("DNOM").Total
                CC("DNOM").Total = DNN - (DC + DAUS) + CC("SEPD").Total
            Else
                'Se quita el pago de vacaciones reales
                DNN = T.DiasTrabajados + CC("SEPD").Total

                ' DC groups vacation days with paid-permission days, and DAUS groups the eight
                ' absence and incapacity concepts.
                DC = CC("DVAC").Total + CC("DIASC").Total
                DAUS = CC("DIASF").Total + CC("DINCAP").Total + CC("DIASM").Total + CC("DIAST").Total + CC("DIASO").Total + CC("DIASP").Total + CC("DIASR").Total + CC("DIASS").Total
                ' Example: DiasTrabajados 15, SEPD 0, DVAC 2, DIASC 1 and absences totalling 3
                ' give 15 - 3 = 12 here, then 12 - 3 = 9 after DAUS is subtracted.
                CC("DNOM").Total = DNN - DC
                If CC("DNOM").Total < 0.0R Then CC("DNOM").Total = 0.0R

                ' Copying each Total into Cap1 makes the two fields equal for every absence
                ' concept, so the DAUS Cap1 and Total sums below agree.
                CC("DIASF").Cap1 = CC("DIASF").Total
                CC("DINCAP").Cap1 = CC("DINCAP").Total
                CC("DIASM").Cap1 = CC("DIASM").Total
                CC("DIAST").Cap1 = CC("DIAST").Total
                CC("DIASO").Cap1 = CC("DIASO").Total
                CC("DIASP").Cap1 = CC("DIASP").Total
                CC("DIASR").Cap1 = CC("DIASR").Total
                CC("DIASS").Cap1 = CC("DIASS").Total
                CC("DAUS").Cap1 = CC("DINCAP").Cap1 + CC("DIASM").Cap1 + CC("DIAST").Cap1 + CC("DIASF").Cap1 + CC("DIASO").Cap1 + CC("DIASP").Cap1 + CC("DIASR").Cap1 + CC("DIASS").Cap1

                CC("DAUS").Total = CC("DINCAP").Total + CC("DIASM").Total + CC("DIAST").Total + CC("DIASF").Total + CC("DIASO").Total + CC("DIASP").Total + CC("DIASR").Total + CC("DIASS").Total
                CC("DAUS").Total = CC("DIASF").Total + CC("DINCAP").Total + CC("DIASM").Total + CC("DIAST").Total + CC("DIASO").Total + CC("DIASP").Total + CC("DIASR").Total + CC("DIASS").Total
                ' This subtraction uses the DAUS just rebuilt here, not the value left by
                ' c_DAUS_DiasDeAusentismos.
                CC("DNOM").Total = CC("DNOM").Total - CC("DAUS").Total
            End If

            ' This clamp covers every branch, so a negative captured DNOM or DVIG is also raised
            ' to 0.
            If CC("DNOM").Total < 0.0R Then CC("DNOM").Total = 0.0R

        Catch ex As Exception
            ' The worker key goes into the message so the failing worker can be identified.
            System.Windows.Forms.MessageBox.Show("c_DNOM_DiasDeNomina(" & T.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds up social-welfare earnings into concept 49 and copies the sum, up to CP, to EX49.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim CC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' DNOM plus DPEND gives the days the cap is based on, and the result is held as an
            ' Integer.
            Dim DIASN As Integer = CC("DNOM").Total + CC("DPEND").Total
            ' CP is the daily rate times DIASN with decimals dropped. The rate is UMA_Diario when
            ' concept 49 has AplicaUma "SI", otherwise SalarioMinimoDf. Example: a rate of 100.5
            ' and 15 days give 1507.5, truncated to 1507.
            Dim CP As Double = Decimal.Truncate(CDbl(IIf(CC("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * DIASN)
            For Each C As CLS_CONCEPTO In mCONCEPTOS
                ' Commas around the key make it match only a whole entry of
                ' ConceptosPrevisionSocial. Every key in that list, including the last,
                ' therefore needs a trailing comma.
                Dim Clave As String = C.Clave.Trim & ","
                ' Spaces are removed from the list and a comma is put in front, so "10, 12,"
                ' becomes ",10,12,". Key 12 searches for ",12," and matches, while key 1 searches
                ' for ",1," and does not. Only concepts of TipoConcepto "P" are added.
                If (InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), "," & Clave)) _
                   And (C.TipoConcepto.Trim = "P") _
                   Then
                    ' Totals are added onto the existing Total of 49, which is not reset here, so
                    ' 49 must start at zero for the result to hold only this period's sum.
                    CC("49").Total += C.Total
                End If
            Next

            ' EX49 is the smaller of the sum and CP; for example, a sum of 2000 and a CP of 1507
            ' give 1507.
            CC("EX49").Total = Math.Min(CC("49").Total, CP)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    '---OBTENER LOS DIAS DE VACACIONES----
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' Sets DVAC from the entered value or from the worker's DiasVacaciones. A zero or negative
        ' value leaves the earlier DVAC Total in place. The three extra collections are not read.
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR, CC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS, P As CLS_PERIODO = mPERIODO

            Dim DIAS As Integer

            ' A captured DVAC whose Cap1 is 0 does not overwrite Total, whereas the other captured
            ' concepts copy Cap1 even when it is 0.
            If CC("DVAC").Capturado = True Then
                If CC("DVAC").Cap1 <> 0 Then
                    CC("DVAC").Total = CC("DVAC").Cap1
                End If
            Else
                DIAS = T.DiasVacaciones
                ' When DiasVacaciones is 0, any Total written earlier by c_DVAC_DiasDeVacaciones
                ' survives.
                If DIAS > 0 Then
                    CC("DVAC").Total = DIAS
                End If
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function
End Class
