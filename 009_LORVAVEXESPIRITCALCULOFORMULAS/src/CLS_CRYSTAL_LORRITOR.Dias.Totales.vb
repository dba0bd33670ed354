' Works out the day counts for one worker's payroll period and stores them as concept entries in
' mCONCEPTOS, keyed by codes such as DIAST, DIASO, DVAC, DAUS and DNOM. Each counting method first
' honours a Capturado entry by copying its Cap1 into Total. Otherwise it picks a date window from
' the period's cut dates or regular dates, moves the start up to the worker's FechaUltimoMov when
' that date falls inside the window, and counts the matching rows in a shared global DataTable.
' c_DAUS_DiasDeAusentismos and c_DNOM_DiasDeNomina only add up totals the other methods have
' already written, so they must run after them, and c_49_PREVISION_SOCIAL_ reads DNOM, so it must
' run after DNOM. Each method catches its own exceptions and shows them in a MessageBox, so a
' failure leaves earlier writes in place and the caller never sees it.
Imports CoreINVEST
Imports System.Math
Imports System.Data.SqlClient
Imports System.Data.DataRow
Imports LORVAVEX.ESPIRIT.PROCNOMINA_Ent.v4.data.Procesos

Partial Public Class CLS_CRYSTAL_LORRITOR
    Implements I_FORMULARIO
#Region "CALCULO_DE_DIAS "

    ''' <summary>
    ''' Counts the worker's rows in gdtINCAPACIDADES with tipo 'I' and clasificacion 'T' inside the
    ''' period window and stores the count in DIAST. Like every method here, the result goes into
    ''' the concept collection, not into a return value.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                   ByVal mPERIODO As CLS_PERIODO,
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Registros As Integer = 0

                        '----------------------- VALIDACIONES DE CAPTURA
                        If mCONCEPTOS("DIAST").Capturado Then
                            mCONCEPTOS("DIAST").Total = mCONCEPTOS("DIAST").Cap1
                        Else
                            '----------------------- PARAMETROS PARA EL CONTROL DE VIGENCIAS
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim ConcatenacionDeWhere As String
                                Dim FechaInicialC As Date
                                Dim FechaFinalC As Date


                                ' Incapacity days have their own switch, TipoCorteIncapacidades;
                                ' "A" counts against the period's cut dates, and any other value
                                ' counts against its regular dates.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    FechaInicialC = .FechaCorteInicial
                                    FechaFinalC = .FechaCorteFinal
                                Else
                                    FechaInicialC = .FechaInicial
                                    FechaFinalC = .FechaFinal
                                End If

                                ' Moves the start of the window to the last movement date when
                                ' that date falls inside it. Example: window 01/03 to 15/03 with
                                ' FechaUltimoMov 10/03 counts from 10/03. With FechaUltimoMov
                                ' 20/02, the start stays at 01/03.
                                If mTRABAJADOR.FechaUltimoMov >= FechaInicialC And mTRABAJADOR.FechaUltimoMov <= FechaFinalC Then
                                    FechaInicialC = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' Builds a DataTable.Select filter expression. The key is trimmed
                                ' so that a padded Clave still matches, and both dates are written
                                ' in dd/MM/yyyy form inside quotes.
                                ConcatenacionDeWhere = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and " &
                                           "(FECHA>='" & Format(FechaInicialC, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinalC, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"


                                ' Select returns the matching rows, and each matching row adds one
                                ' to the count.
                                Registros = gdtINCAPACIDADES.Select(ConcatenacionDeWhere).Length

                                '****************** LIMITE DE DIAS

                                If Mid(.Categoria, 1, 1) = "S" And Registros > 6 Then
                                    Registros = 6
                                End If

                                ' A second cap of 15 applies only when Categoria starts with "Q",
                                ' CategoriaFactor is "C" and PagoConfianza is set. Example: 20
                                ' rows give 15.
                                If Mid(.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And Registros > 15 Then
                                    Registros = 15
                                End If

                                ' Writing the count to both Cap1 and Total keeps them equal. This
                                ' matters because c_DAUS_DiasDeAusentismos sums the Cap1 values
                                ' while c_DNOM_DiasDeNomina sums the Total values.
                                mCONCEPTOS("DIAST").Cap1 = Registros
                                mCONCEPTOS("DIAST").Total = Registros
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' The error is shown and then swallowed, so DIAST keeps whatever value it held before
            ' the failure.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts the worker's rows in gdtFALTAS with tipo 'O' inside the window and stores the count
    ''' in DIASO; it follows the same steps as the incapacity count.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                   ByVal mPERIODO As CLS_PERIODO,
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Registros As Integer = 0

                        '----------------------- VALIDACIONES DE CAPTURA
                        If mCONCEPTOS("DIASO").Capturado Then
                            mCONCEPTOS("DIASO").Total = mCONCEPTOS("DIASO").Cap1
                        Else
                            '----------------------- PARAMETROS PARA EL CONTROL DE VIGENCIAS
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim ConcatenacionDeWhere As String
                                Dim FechaInicialC As Date
                                Dim FechaFinal As Date


                                ' DIASO, DIASP, DIASR, DIASS, DIASC, DDESC, DIASX and the DAUS
                                ' window all choose between cut dates and regular dates through
                                ' the one shared switch, TipoCorteAusentismo.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FechaInicialC = .FechaCorteInicial
                                    FechaFinal = .FechaCorteFinal
                                Else
                                    FechaInicialC = .FechaInicial
                                    FechaFinal = .FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= FechaInicialC And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                    FechaInicialC = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' gdtFALTAS is filtered on cve146 for the worker key and on fha194
                                ' for the date, and the last condition selects the absence type.
                                ConcatenacionDeWhere = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " &
                                           "(fha194>='" & Format(FechaInicialC, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') " &
                                           "and (tipo ='O')"


                                Registros = gdtFALTAS.Select(ConcatenacionDeWhere).Length

                                '------------------------------------SACAR PARAMETROS----------------------------------------
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Registros > 6 Then
                                    Registros = 6
                                End If
                                ' Cap1 and Total end up equal, just as in DIAST.
                                mCONCEPTOS("DIASO").Cap1 = Registros
                                mCONCEPTOS("DIASO").Total = Registros
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts tipo 'P' rows in gdtFALTAS into DIASP, using the same window, filter and cap of 6 as
    ''' DIASO.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                   ByVal mPERIODO As CLS_PERIODO,
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Registros As Integer = 0

                        '----------------------- VALIDACIONES DE CAPTURA
                        If mCONCEPTOS("DIASP").Capturado Then
                            mCONCEPTOS("DIASP").Total = mCONCEPTOS("DIASP").Cap1
                        Else
                            '----------------------- PARAMETROS PARA EL CONTROL DE VIGENCIAS
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim ConcatenacionDeWhere As String
                                Dim FechaInicialC As Date
                                Dim FechaFinal As Date


                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FechaInicialC = .FechaCorteInicial
                                    FechaFinal = .FechaCorteFinal
                                Else
                                    FechaInicialC = .FechaInicial
                                    FechaFinal = .FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= FechaInicialC And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                    FechaInicialC = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' The only part of this filter that differs from the other
                                ' gdtFALTAS counts is the tipo letter.
                                ConcatenacionDeWhere = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " &
                                           "(fha194>='" & Format(FechaInicialC, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') " &
                                           "and (tipo ='P')"


                                Registros = gdtFALTAS.Select(ConcatenacionDeWhere).Length

                                '------------------------------------SACAR PARAMETROS----------------------------------------
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Registros > 6 Then
                                    Registros = 6
                                End If
                                mCONCEPTOS("DIASP").Cap1 = Registros
                                mCONCEPTOS("DIASP").Total = Registros
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts tipo 'R' rows in gdtFALTAS into DIASR, with the same window and the same cap of 6 for
    ''' payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                   ByVal mPERIODO As CLS_PERIODO,
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Registros As Integer = 0

                        '----------------------- VALIDACIONES DE CAPTURA
                        If mCONCEPTOS("DIASR").Capturado Then
                            mCONCEPTOS("DIASR").Total = mCONCEPTOS("DIASR").Cap1
                        Else
                            '----------------------- PARAMETROS PARA EL CONTROL DE VIGENCIAS
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim ConcatenacionDeWhere As String
                                Dim FechaInicialC As Date
                                Dim FechaFinal As Date


                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FechaInicialC = .FechaCorteInicial
                                    FechaFinal = .FechaCorteFinal
                                Else
                                    FechaInicialC = .FechaInicial
                                    FechaFinal = .FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= FechaInicialC And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                    FechaInicialC = mTRABAJADOR.FechaUltimoMov
                                End If

                                ConcatenacionDeWhere = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " &
                                           "(fha194>='" & Format(FechaInicialC, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') " &
                                           "and (tipo ='R')"


                                Registros = gdtFALTAS.Select(ConcatenacionDeWhere).Length

                                '------------------------------------SACAR PARAMETROS----------------------------------------
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Registros > 6 Then
                                    Registros = 6
                                End If
                                mCONCEPTOS("DIASR").Cap1 = Registros
                                mCONCEPTOS("DIASR").Total = Registros
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts tipo 'S' rows in gdtFALTAS into DIASS, with the same window and cap rules as the
    ''' other gdtFALTAS counts.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Registros As Integer = 0

                        '----------------------- VALIDACIONES DE CAPTURA
                        If mCONCEPTOS("DIASS").Capturado Then
                            mCONCEPTOS("DIASS").Total = mCONCEPTOS("DIASS").Cap1
                        Else
                            '----------------------- PARAMETROS PARA EL CONTROL DE VIGENCIAS
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim ConcatenacionDeWhere As String
                                Dim FechaInicialC As Date
                                Dim FechaFinal As Date


                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FechaInicialC = .FechaCorteInicial
                                    FechaFinal = .FechaCorteFinal
                                Else
                                    FechaInicialC = .FechaInicial
                                    FechaFinal = .FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= FechaInicialC And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                    FechaInicialC = mTRABAJADOR.FechaUltimoMov
                                End If

                                ConcatenacionDeWhere = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " &
                                           "(fha194>='" & Format(FechaInicialC, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') " &
                                           "and (tipo ='S')"


                                Registros = gdtFALTAS.Select(ConcatenacionDeWhere).Length

                                '------------------------------------SACAR PARAMETROS----------------------------------------
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Registros > 6 Then
                                    Registros = 6
                                End If
                                ' DIASS is one of the terms that both c_DAUS_DiasDeAusentismos and
                                ' c_DNOM_DiasDeNomina add into DAUS.
                                mCONCEPTOS("DIASS").Cap1 = Registros
                                mCONCEPTOS("DIASS").Total = Registros
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Builds DAUS from five absence concepts already held in the collection, so DIASF, DIASO,
    ''' DIASP, DIASR and DIASS must be computed before this call.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        ' Unlike the counting methods, this one does not look at Capturado; it
                        ' writes DAUS whenever PagoVigencia is "NO".
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim FechaInicialC As Date
                            Dim FechaFinal As Date


                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FechaInicialC = .FechaCorteInicial
                                FechaFinal = .FechaCorteFinal
                            Else
                                FechaInicialC = .FechaInicial
                                FechaFinal = .FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= FechaInicialC And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                FechaInicialC = mTRABAJADOR.FechaUltimoMov
                            End If


                            ' Sums the five Cap1 values into Cap1 and the five Total values into
                            ' Total. Example: DIASF 1, DIASO 0, DIASP 2, DIASR 0 and DIASS 1 give
                            ' 4. In the "NO" branch, c_DNOM_DiasDeNomina later overwrites both
                            ' fields with an eight-term sum that also includes DINCAP, DIASM and
                            ' DIAST.
                            mCONCEPTOS("DAUS").Cap1 = mCONCEPTOS("DIASF").Cap1 + mCONCEPTOS("DIASO").Cap1 + mCONCEPTOS("DIASP").Cap1 + mCONCEPTOS("DIASR").Cap1 + mCONCEPTOS("DIASS").Cap1
                            mCONCEPTOS("DAUS").Total = mCONCEPTOS("DIASF").Total + mCONCEPTOS("DIASO").Total + mCONCEPTOS("DIASP").Total + mCONCEPTOS("DIASR").Total + mCONCEPTOS("DIASS").Total

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts tipo 'C' rows in gdtAUSENTISMOSc into DIASC. It reads from gdtAUSENTISMOSc rather
    ''' than gdtFALTAS, and it applies no cap.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Registros As Integer = 0

                        '----------------------- VALIDACIONES DE CAPTURA
                        If mCONCEPTOS("DIASC").Capturado Then
                            mCONCEPTOS("DIASC").Total = mCONCEPTOS("DIASC").Cap1
                        Else
                            '----------------------- PARAMETROS PARA EL CONTROL DE VIGENCIAS
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim ConcatenacionDeWhere As String
                                Dim FechaInicialC As Date
                                Dim FechaFinal As Date


                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FechaInicialC = .FechaCorteInicial
                                    FechaFinal = .FechaCorteFinal
                                Else
                                    FechaInicialC = .FechaInicial
                                    FechaFinal = .FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= FechaInicialC And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                    FechaInicialC = mTRABAJADOR.FechaUltimoMov
                                End If

                                ConcatenacionDeWhere = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " &
                                           "(fha194>='" & Format(FechaInicialC, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') " &
                                           "and (tipo ='C')"


                                ' gdtAUSENTISMOSc uses the same cve146 and fha194 column names as
                                ' gdtFALTAS, so it takes the same filter shape.
                                Registros = gdtAUSENTISMOSc.Select(ConcatenacionDeWhere).Length

                                ' Only Total is written here, so Cap1 keeps its earlier value.
                                ' c_DNOM_DiasDeNomina reads only the Total of DIASC.
                                mCONCEPTOS("DIASC").Total = Registros
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts tipo 'D' rows in gdtAUSENTISMOSc into DDESC, with no cap.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                   ByVal mPERIODO As CLS_PERIODO,
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Registros As Integer = 0

                        '----------------------- VALIDACIONES DE CAPTURA
                        If mCONCEPTOS("DDESC").Capturado Then
                            mCONCEPTOS("DDESC").Total = mCONCEPTOS("DDESC").Cap1
                        Else
                            '----------------------- PARAMETROS PARA EL CONTROL DE VIGENCIAS
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim ConcatenacionDeWhere As String
                                Dim FechaInicialC As Date
                                Dim FechaFinal As Date


                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FechaInicialC = .FechaCorteInicial
                                    FechaFinal = .FechaCorteFinal
                                Else
                                    FechaInicialC = .FechaInicial
                                    FechaFinal = .FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= FechaInicialC And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                    FechaInicialC = mTRABAJADOR.FechaUltimoMov
                                End If

                                ConcatenacionDeWhere = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " &
                                           "(fha194>='" & Format(FechaInicialC, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') " &
                                           "and (tipo ='D')"


                                Registros = gdtAUSENTISMOSc.Select(ConcatenacionDeWhere).Length

                                ' Only Total is set. None of the sums in c_DNOM_DiasDeNomina read
                                ' DDESC, so this count does not change the payroll days computed
                                ' there.
                                mCONCEPTOS("DDESC").Total = Registros
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Counts tipo 'X' rows in gdtAUSENTISMOSc into DIASX, with no cap and only Total written.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Registros As Integer = 0

                        '----------------------- VALIDACIONES DE CAPTURA
                        If mCONCEPTOS("DIASX").Capturado Then
                            mCONCEPTOS("DIASX").Total = mCONCEPTOS("DIASX").Cap1
                        Else
                            '----------------------- PARAMETROS PARA EL CONTROL DE VIGENCIAS
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim ConcatenacionDeWhere As String
                                Dim FechaInicialC As Date
                                Dim FechaFinal As Date


                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FechaInicialC = .FechaCorteInicial
                                    FechaFinal = .FechaCorteFinal
                                Else
                                    FechaInicialC = .FechaInicial
                                    FechaFinal = .FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= FechaInicialC And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                    FechaInicialC = mTRABAJADOR.FechaUltimoMov
                                End If

                                ConcatenacionDeWhere = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " &
                                           "(fha194>='" & Format(FechaInicialC, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') " &
                                           "and (tipo ='X')"


                                Registros = gdtAUSENTISMOSc.Select(ConcatenacionDeWhere).Length

                                ' Like DDESC, DIASX is not read by c_DNOM_DiasDeNomina or
                                ' c_DAUS_DiasDeAusentismos.
                                mCONCEPTOS("DIASX").Total = Registros
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts the worker's vacation rows and stores the count in DVAC. This method does not check
    ''' PagoVigencia, so it counts under both settings.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                   ByVal mPERIODO As CLS_PERIODO,
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Registros As Integer = 0

                        '----------------------- VALIDACIONES DE CAPTURA
                        If mCONCEPTOS("DVAC").Capturado Then
                            ' A captured DVAC keeps its Cap1 as the result, even when Cap1 is 0.
                            mCONCEPTOS("DVAC").Total = mCONCEPTOS("DVAC").Cap1
                        Else
                            '----------------------- PARAMETROS PARA EL CONTROL DE VIGENCIAS

                            Dim ConcatenacionDeWhere As String
                            Dim FechaInicialC As Date
                            Dim FechaFinal As Date


                            ' Vacations use their own switch, TipoCorteVacaciones, which is
                            ' separate from the ausentismo and incapacity switches.
                            If gPARAMS02.TipoCorteVacaciones = "A" Then
                                FechaInicialC = .FechaCorteInicial
                                FechaFinal = .FechaCorteFinal
                            Else
                                FechaInicialC = .FechaInicial
                                FechaFinal = .FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= FechaInicialC And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                FechaInicialC = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' gdtVACACIONES is filtered on CLAVE_TRABAJADOR and FECHA, keeping
                            ' only rows whose CLAVE_AUSENTISMO is 'V'.
                            ConcatenacionDeWhere = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and " &
                                           "(FECHA>='" & Format(FechaInicialC, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') " &
                                           "and (CLAVE_AUSENTISMO ='V')"

                            Registros = gdtVACACIONES.Select(ConcatenacionDeWhere).Length

                            ' Only Total is written. c_DIAS_DiasVacaciones also writes DVAC Total,
                            ' so whichever of the two runs later decides the value.
                            mCONCEPTOS("DVAC").Total = Registros

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Works out the payable days, DNOM, from the worked days, vacations, paid leave and absence
    ''' totals the other methods have stored. It also refreshes DAUS and the Cap1 values of the
    ''' absence concepts. The result is never below zero.
    ''' </summary>
    Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                   ByVal mPERIODO As CLS_PERIODO,
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        '----------------------- VALIDACIONES DE CAPTURA
                        Dim Diast As Double = 0
                        Dim Trabajados As Double = 0
                        Dim Ausentismo As Double = 0
                        Dim Vigencia As Double = 0
                        Dim Registros As Integer = 0

                        ' A captured DNOM sets both DNOM and DVIG to its Cap1, and the rest of the
                        ' calculation is skipped.
                        If mCONCEPTOS("DNOM").Capturado Then
                            mCONCEPTOS("DNOM").Total = mCONCEPTOS("DNOM").Cap1
                            mCONCEPTOS("DVIG").Total = mCONCEPTOS("DNOM").Cap1
                        Else
                            '----------------------- PARAMETROS PARA EL CONTROL DE VIGENCIAS
                            If mCONCEPTOS("DVIG").Capturado Then
                                mCONCEPTOS("DNOM").Total = mCONCEPTOS("DVIG").Total
                            Else
                                ' In the "SI" branch, Diast and Ausentismo are still 0, so DNOM
                                ' ends up as DiasTrabajados − DVAC + SEPD. Example: 15 − 2 + 1 =
                                ' 14.
                                If gPARAMS02.PagoVigencia = "SI" Then
                                    mCONCEPTOS("DNOM").Total = mTRABAJADOR.DiasTrabajados - mCONCEPTOS("DVAC").Total
                                    Vigencia = mCONCEPTOS("DNOM").Total
                                    mCONCEPTOS("DNOM").Total = Vigencia - (Diast + Ausentismo) + mCONCEPTOS("SEPD").Total
                                Else
                                    ' In the "NO" branch the count starts from DiasTrabajados plus
                                    ' SEPD; vacations and paid leave (Diast) are subtracted first,
                                    ' and the absence sum is subtracted further down.
                                    Vigencia = mTRABAJADOR.DiasTrabajados + mCONCEPTOS("SEPD").Total
                                    Diast = mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total
                                    ' These are the eight absence concepts; the same eight are
                                    ' summed again into DAUS below.
                                    Ausentismo = mCONCEPTOS("DIASF").Total +
                                            mCONCEPTOS("DINCAP").Total +
                                            mCONCEPTOS("DIASM").Total +
                                            mCONCEPTOS("DIAST").Total +
                                            mCONCEPTOS("DIASO").Total +
                                            mCONCEPTOS("DIASP").Total +
                                            mCONCEPTOS("DIASR").Total +
                                            mCONCEPTOS("DIASS").Total

                                    '------------------------------------SACAR PARAMETROS----------------------------------------
                                    mCONCEPTOS("DNOM").Total = Vigencia - Diast

                                    ' Clamps the intermediate value at 0 before absences are
                                    ' subtracted, which makes the order of the two subtractions
                                    ' matter. Example: Vigencia 3 and Diast 5 give 0, and not −2.
                                    If mCONCEPTOS("DNOM").Total < 0 Then
                                        mCONCEPTOS("DNOM").Total = 0
                                    End If

                                    ' Copies each absence Total into its Cap1 so that the two
                                    ' fields agree. This also covers concepts such as DIASC whose
                                    ' counting methods set only Total.
                                    mCONCEPTOS("DIASF").Cap1 = mCONCEPTOS("DIASF").Total
                                    mCONCEPTOS("DINCAP").Cap1 = mCONCEPTOS("DINCAP").Total
                                    mCONCEPTOS("DIASM").Cap1 = mCONCEPTOS("DIASM").Total
                                    mCONCEPTOS("DIAST").Cap1 = mCONCEPTOS("DIAST").Total
                                    mCONCEPTOS("DIASO").Cap1 = mCONCEPTOS("DIASO").Total
                                    mCONCEPTOS("DIASP").Cap1 = mCONCEPTOS("DIASP").Total
                                    mCONCEPTOS("DIASR").Cap1 = mCONCEPTOS("DIASR").Total
                                    mCONCEPTOS("DIASS").Cap1 = mCONCEPTOS("DIASS").Total

                                    ' DAUS Cap1 becomes the sum of all eight absence concepts,
                                    ' which is three more than c_DAUS_DiasDeAusentismos adds up.
                                    mCONCEPTOS("DAUS").Cap1 = mCONCEPTOS("DINCAP").Cap1 +
                                       mCONCEPTOS("DIASM").Cap1 +
                                       mCONCEPTOS("DIAST").Cap1 +
                                       mCONCEPTOS("DIASF").Cap1 +
                                       mCONCEPTOS("DIASO").Cap1 +
                                       mCONCEPTOS("DIASP").Cap1 +
                                       mCONCEPTOS("DIASR").Cap1 +
                                       mCONCEPTOS("DIASS").Cap1

                                    ' DAUS Total gets the same eight absence Totals, and the next
                                    ' statement assigns that same sum again.
                                    mCONCEPTOS("DAUS").Total = mCONCEPTOS("DINCAP").Total +
                                       mCONCEPTOS("DIASM").Total +
                                       mCONCEPTOS("DIAST").Total +
                                        mCONCEPTOS("DIASF").Total +
                                       mCONCEPTOS("DIASO").Total +
                                       mCONCEPTOS("DIASP").Total +
                                       mCONCEPTOS("DIASR").Total +
                                       mCONCEPTOS("DIASS").Total
                                    mCONCEPTOS("DAUS").Total = mCONCEPTOS("DIASF").Total +
                                       mCONCEPTOS("DINCAP").Total +
                                       mCONCEPTOS("DIASM").Total +
                                       mCONCEPTOS("DIAST").Total +
                                       mCONCEPTOS("DIASO").Total +
                                       mCONCEPTOS("DIASP").Total +
                                       mCONCEPTOS("DIASR").Total +
                                       mCONCEPTOS("DIASS").Total
                                    ' Example of the full "NO" path: DiasTrabajados 15 and SEPD 0
                                    ' give 15; DVAC 2 and DIASC 1 leave 12; DAUS 2 leaves DNOM at
                                    ' 10.
                                    mCONCEPTOS("DNOM").Total = mCONCEPTOS("DNOM").Total - mCONCEPTOS("DAUS").Total

                                End If
                            End If
                        End If
                        ' This final clamp applies to every branch, so even a captured Cap1 below
                        ' 0 ends up as 0 in DNOM, although DVIG keeps the value below 0.
                        If mCONCEPTOS("DNOM").Total < 0 Then
                            mCONCEPTOS("DNOM").Total = 0
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' The error message includes the worker key, so a failing worker can be identified
            ' while the run continues.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' This adds into concept 49 the Total of every perception (TipoConcepto "P") whose key is
    ''' listed in ConceptosPrevisionSocial, then copies the sum to EX49 up to the limit.
    ''' </summary>
    Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The limit is based on payable days plus DPEND, so DNOM must already hold its
                ' value before this method runs.
                Dim Dias As Integer = .Item("DNOM").Total + .Item("DPEND").Total
                ' The daily rate is UMA_Diario when concept 49 has AplicaUma "SI", and
                ' SalarioMinimoDf otherwise. The product is truncated, not rounded. Example: a
                ' rate of 100.5 over 15 days gives 1507.5, which is truncated to 1507.
                Dim Limite As Double = CDbl(Decimal.Truncate(CDbl(IIf(.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * Dias))

                '========================================================================================
                'Acumular conceptos al 49
                '========================================================================================
                For Each oConcepto As CLS_CONCEPTO In mCONCEPTOS
                    ' The key is matched as a whole entry, so every entry in
                    ' ConceptosPrevisionSocial, the last one included, must end with a comma.
                    ' Example: "12,15," matches keys 12 and 15.
                    Dim ClaveConcepto = "," & oConcepto.Clave.Trim() & ","
                    ' A comma is added in front of the list and all spaces are removed, so the
                    ' first key can match and " 12, 15," becomes ",12,15,". Key 2 is searched as
                    ' ",2," and therefore does not match 12. InStr returns 0 when the key is
                    ' absent, which fails the test, and the comparison is case-sensitive.
                    If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), ClaveConcepto, CompareMethod.Binary) And oConcepto.TipoConcepto.Trim() = "P" Then
                        ' The sum is added onto whatever Total concept 49 already holds, so
                        ' calling this again on the same collection adds the perceptions a second
                        ' time.
                        .Item("49").Total += oConcepto.Total
                    End If
                Next

                ' EX49 gets the amount of 49, up to Limite.
                .Item("EX49").Total = Min(CDbl(.Item("49").Total), Limite)


            End With
        Catch ex As Exception
            ' Exceptions are shown and swallowed, so concept 49 may keep a partial sum if the loop
            ' fails partway through.
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets DVAC Total from the worker's DiasVacaciones, or from a captured Cap1. Of its
    ''' parameters, only mTRABAJADOR and mCONCEPTOS are read.
    ''' </summary>
    Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                       )
        Try
            With mTRABAJADOR

                With mCONCEPTOS
                    Dim dias As Integer
                    If .Item("DVAC").Capturado Then
                        ' A captured Cap1 of 0 leaves DVAC Total unchanged instead of setting it
                        ' to 0.
                        If Not .Item("DVAC").Cap1 = 0 Then
                            .Item("DVAC").Total = .Item("DVAC").Cap1
                        End If
                    Else
                        dias = mTRABAJADOR.DiasVacaciones
                        ' When DiasVacaciones is zero or below zero, DVAC Total is left as it was,
                        ' so a count written earlier by c_DVAC_DiasDeVacaciones is kept.
                        If dias > 0 Then
                            .Item("DVAC").Total = dias
                        End If

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function
#End Region


End Class
