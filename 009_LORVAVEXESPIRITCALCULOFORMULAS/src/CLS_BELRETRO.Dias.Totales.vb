' Works out, for one worker and one pay period, the day counts behind the payroll concepts (unpaid
' and paid leave, lateness, suspensions, special leave, rest days, vacations, absence totals and
' payroll days), and writes them into the Total and Cap1 fields of the concept collection. Most
' counters count rows for the worker's key, a type letter and a date window in the global tables
' gdtFALTAS, gdtAUSENTISMOSc or gdtVACACIONES. The date window and several switches come from the
' shared gPARAMS02 settings. The summing methods (c_DAUS, c_DNOM) and c_49 read totals that other
' methods produce, so the individual counters have to run before them. Every method catches its
' own exception, shows it in a message box and returns, leaving the concepts as they stood when
' the error occurred.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System.Math
Imports System.Data.SqlClient

Partial Public Class CLS_BELRETRO
    Implements I_FORMULARIO


    ''' <summary>
    ''' Counts the worker's rows of type P in gdtFALTAS inside the period window and stores the
    ''' result in both Cap1 and Total of DIASP. The next four counters follow the same steps and
    ''' differ only in the concept key, the type letter and the table.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try


            Dim DIASPV As Integer = 0
            With mTRABAJADOR
                With mCONCEPTOS
                    ' A captured concept skips the table lookup entirely, and its typed-in Cap1
                    ' becomes the Total.
                    If .Item("DIASP").Capturado = True Then
                        .Item("DIASP").Total = .Item("DIASP").Cap1
                    Else
                        ' Under any PagoVigencia value other than "NO", DIASP is not written at
                        ' all and keeps whatever Total it already had.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim sFILTROP As String
                            Dim cfechaInicial As Date
                            Dim cfechaFinal As Date

                            'Checar el tipo de corte de pagos Enero 2015
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                ' TipoCorteAusentismo "A" selects the period's cut-off dates as
                                ' the window. Any other value, including an empty one, selects the
                                ' period's own start and end dates.
                                cfechaInicial = mPERIODO.FechaCorteInicial
                                cfechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                cfechaInicial = mPERIODO.FechaInicial
                                cfechaFinal = mPERIODO.FechaFinal
                            End If
                            'FIN Checar el tipo de corte de pagos Enero 2015

                            If (mTRABAJADOR.FechaUltimoMov >= cfechaInicial) And (mTRABAJADOR.FechaUltimoMov <= cfechaFinal) Then
                                ' A last movement inside the window moves the start forward. For
                                ' example, with a window from the 1st to the 15th and a movement
                                ' on the 10th, only rows from the 10th to the 15th are counted. A
                                ' movement date outside the window leaves the window unchanged.
                                cfechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' The filter matches the trimmed worker key, an inclusive date range
                            ' on fha194 and the type letter. Both dates are written into the
                            ' filter as day/month/year text.
                            sFILTROP = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(cfechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(cfechaFinal, "dd/MM/yyyy") & "') and (tipo ='P')"
                            ' The number of matching rows is the day count. When no rows match,
                            ' the count is 0.
                            DIASPV = gdtFALTAS.Select(sFILTROP).Length
                            ' The cap applies only to payroll type "1". For example, 8 matching
                            ' rows become 6, while any other payroll type keeps the full count.
                            If (mTRABAJADOR.ClaveTipoNomina.Trim = "1" And DIASPV > 6) Then
                                DIASPV = 6
                            End If
                            ' Cap1 is filled as well as Total because c_DAUS_DiasDeAusentismos
                            ' sums the Cap1 values of this concept and the others.
                            .Item("DIASP").Cap1 = DIASPV
                            .Item("DIASP").Total = DIASPV
                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            ' The message names the method. The exception is not rethrown, so the payroll run
            ' continues with DIASP as it was at the failure.
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same steps as the DIASP counter, but it counts rows of type R in gdtFALTAS into DIASR.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try


            Dim DIASPR As Integer = 0
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DIASR").Capturado = True Then
                        .Item("DIASR").Total = .Item("DIASR").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim sFILTROP As String
                            Dim cfechaInicial As Date
                            Dim cfechaFinal As Date
                            'Checar el tipo de corte de pagos Enero 2015
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                cfechaInicial = mPERIODO.FechaCorteInicial
                                cfechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                cfechaInicial = mPERIODO.FechaInicial
                                cfechaFinal = mPERIODO.FechaFinal
                            End If
                            'FIN Checar el tipo de corte de pagos Enero 2015

                            If (mTRABAJADOR.FechaUltimoMov >= cfechaInicial) And (mTRABAJADOR.FechaUltimoMov <= cfechaFinal) Then
                                cfechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            sFILTROP = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(cfechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(cfechaFinal, "dd/MM/yyyy") & "') and (tipo ='R')"
                            Dim rowsR() As DataRow
                            ' Matching rows are kept in an array, and only their number is used.
                            rowsR = gdtFALTAS.Select(sFILTROP)
                            DIASPR = rowsR.Length
                            ' The same rule of at most 6 days for payroll type "1" applies here.
                            If (mTRABAJADOR.ClaveTipoNomina.Trim = "1" And DIASPR > 6) Then DIASPR = 6
                            .Item("DIASR").Cap1 = DIASPR
                            .Item("DIASR").Total = DIASPR
                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same steps as the DIASP counter, but it counts rows of type S in gdtFALTAS into DIASS,
    ''' including the cap of 6 for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try


            Dim DIASPS As Integer = 0
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DIASS").Capturado = True Then
                        .Item("DIASS").Total = .Item("DIASS").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim sFILTROP As String
                            Dim cfechaInicial As Date
                            Dim cfechaFinal As Date
                            'Checar el tipo de corte de pagos Enero 2015
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                cfechaInicial = mPERIODO.FechaCorteInicial
                                cfechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                cfechaInicial = mPERIODO.FechaInicial
                                cfechaFinal = mPERIODO.FechaFinal
                            End If
                            'FIN Checar el tipo de corte de pagos Enero 2015

                            If (mTRABAJADOR.FechaUltimoMov >= cfechaInicial) And (mTRABAJADOR.FechaUltimoMov <= cfechaFinal) Then
                                cfechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            sFILTROP = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(cfechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(cfechaFinal, "dd/MM/yyyy") & "') and (tipo ='S')"
                            DIASPS = gdtFALTAS.Select(sFILTROP).Length
                            If (mTRABAJADOR.ClaveTipoNomina.Trim = "1" And DIASPS > 6) Then
                                DIASPS = 6
                            End If
                            .Item("DIASS").Cap1 = DIASPS
                            .Item("DIASS").Total = DIASPS
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rows of type K into DMAT. Unlike the first three counters, it reads gdtAUSENTISMOSc
    ''' rather than gdtFALTAS.
    ''' </summary>
    Public Overridable Function c_DMAT_DiasMatrimonio(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try


            Dim DIASMAT As Integer = 0
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DMAT").Capturado = True Then
                        .Item("DMAT").Total = .Item("DMAT").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim sFILTROP As String
                            Dim cfechaInicial As Date
                            Dim cfechaFinal As Date
                            'Checar el tipo de corte de pagos Enero 2015
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                cfechaInicial = mPERIODO.FechaCorteInicial
                                cfechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                cfechaInicial = mPERIODO.FechaInicial
                                cfechaFinal = mPERIODO.FechaFinal
                            End If
                            'FIN Checar el tipo de corte de pagos Enero 2015

                            If (mTRABAJADOR.FechaUltimoMov >= cfechaInicial) And (mTRABAJADOR.FechaUltimoMov <= cfechaFinal) Then
                                cfechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            sFILTROP = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(cfechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(cfechaFinal, "dd/MM/yyyy") & "') and (tipo ='K')"
                            ' The filter uses the same column names as the gdtFALTAS lookups, so
                            ' gdtAUSENTISMOSc must expose cve146, fha194 and tipo.
                            DIASMAT = gdtAUSENTISMOSc.Select(sFILTROP).Length
                            If (mTRABAJADOR.ClaveTipoNomina.Trim = "1" And DIASMAT > 6) Then DIASMAT = 6
                            .Item("DMAT").Cap1 = DIASMAT
                            .Item("DMAT").Total = DIASMAT
                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DMAT_DiasMatrimonio : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rows of type Z in gdtAUSENTISMOSc into DDEF. The steps match the DMAT counter,
    ''' including the reused local name and the cap of 6 for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DDEF_DiasDefunsion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try


            Dim DIASMAT As Integer = 0
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DDEF").Capturado = True Then
                        .Item("DDEF").Total = .Item("DDEF").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim sFILTROP As String
                            Dim cfechaInicial As Date
                            Dim cfechaFinal As Date
                            'Checar el tipo de corte de pagos Enero 2015
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                cfechaInicial = mPERIODO.FechaCorteInicial
                                cfechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                cfechaInicial = mPERIODO.FechaInicial
                                cfechaFinal = mPERIODO.FechaFinal
                            End If
                            'FIN Checar el tipo de corte de pagos Enero 2015

                            If (mTRABAJADOR.FechaUltimoMov >= cfechaInicial) And (mTRABAJADOR.FechaUltimoMov <= cfechaFinal) Then
                                cfechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            sFILTROP = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(cfechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(cfechaFinal, "dd/MM/yyyy") & "') and (tipo ='Z')"
                            DIASMAT = gdtAUSENTISMOSc.Select(sFILTROP).Length
                            If (mTRABAJADOR.ClaveTipoNomina.Trim = "1" And DIASMAT > 6) Then DIASMAT = 6
                            .Item("DDEF").Cap1 = DIASMAT
                            .Item("DDEF").Total = DIASMAT
                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DDEF_DiasDefunsion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds up five absence concepts into DAUS. It only adds, so DIASF, DIASO, DIASP, DIASR and
    ''' DIASS must already hold their values. Nothing is written unless PagoVigencia is "NO".
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mTRABAJADOR
                With mCONCEPTOS
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim sFILTROP As String
                        Dim cfechaInicial As Date
                        Dim cfechaFinal As Date
                        'Checar el tipo de corte de pagos Enero 2015
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            cfechaInicial = mPERIODO.FechaCorteInicial
                            cfechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            cfechaInicial = mPERIODO.FechaInicial
                            cfechaFinal = mPERIODO.FechaFinal
                        End If
                        'FIN Checar el tipo de corte de pagos Enero 2015

                        If (mTRABAJADOR.FechaUltimoMov >= cfechaInicial) And (mTRABAJADOR.FechaUltimoMov <= cfechaFinal) Then
                            cfechaInicial = mTRABAJADOR.FechaUltimoMov
                        End If


                        ' The Cap1 and Total sums are built separately, and each one mirrors the
                        ' same field of the five concepts. For example, with DIASF 2, DIASO 0,
                        ' DIASP 1, DIASR 3 and DIASS 0, the result is 6.
                        .Item("DAUS").Cap1 = .Item("DIASF").Cap1 + _
                                             .Item("DIASO").Cap1 + _
                                             .Item("DIASP").Cap1 + _
                                             .Item("DIASR").Cap1 + _
                                             .Item("DIASS").Cap1

                        .Item("DAUS").Total = .Item("DIASF").Total + _
                                            .Item("DIASO").Total + _
                                            .Item("DIASP").Total + _
                                            .Item("DIASR").Total + _
                                            .Item("DIASS").Total
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rows of type C in gdtAUSENTISMOSc into DIASC. Unlike the earlier counters, it writes
    ''' only Total, leaves Cap1 as it was and applies no cap of 6.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            Dim DIASPC As Integer = 0
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DIASC").Capturado = True Then
                        .Item("DIASC").Total = .Item("DIASC").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim sFILTROP As String
                            Dim cfechaInicial As Date
                            Dim cfechaFinal As Date
                            'Checar el tipo de corte de pagos Enero 2015
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                cfechaInicial = mPERIODO.FechaCorteInicial
                                cfechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                cfechaInicial = mPERIODO.FechaInicial
                                cfechaFinal = mPERIODO.FechaFinal
                            End If
                            'FIN Checar el tipo de corte de pagos Enero 2015

                            If (mTRABAJADOR.FechaUltimoMov >= cfechaInicial) And (mTRABAJADOR.FechaUltimoMov <= cfechaFinal) Then
                                cfechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            sFILTROP = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(cfechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(cfechaFinal, "dd/MM/yyyy") & "') and (tipo ='C')"
                            ' The full row count is used for every payroll type.
                            DIASPC = gdtAUSENTISMOSc.Select(sFILTROP).Length
                            .Item("DIASC").Total = DIASPC
                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rows of type D in gdtAUSENTISMOSc into DDESC. Like DIASC, it sets only Total and
    ''' applies no cap.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim DIASDES As Integer = 0
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DDESC").Capturado = True Then
                        .Item("DDESC").Total = .Item("DDESC").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim sFILTROP As String
                            Dim cfechaInicial As Date
                            Dim cfechaFinal As Date
                            'Checar el tipo de corte de pagos Enero 2015
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                cfechaInicial = mPERIODO.FechaCorteInicial
                                cfechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                cfechaInicial = mPERIODO.FechaInicial
                                cfechaFinal = mPERIODO.FechaFinal
                            End If
                            'FIN Checar el tipo de corte de pagos Enero 2015

                            If (mTRABAJADOR.FechaUltimoMov >= cfechaInicial) And (mTRABAJADOR.FechaUltimoMov <= cfechaFinal) Then
                                cfechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            sFILTROP = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(cfechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(cfechaFinal, "dd/MM/yyyy") & "') and (tipo ='D')"
                            DIASDES = gdtAUSENTISMOSc.Select(sFILTROP).Length
                            .Item("DDESC").Total = DIASDES
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rows of type X in gdtAUSENTISMOSc into DIASX. It sets only Total and applies no cap.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim DESCVAC As Integer = 0
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DIASX").Capturado = True Then
                        .Item("DIASX").Total = .Item("DIASX").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim sFILTROP As String
                            Dim cfechaInicial As Date
                            Dim cfechaFinal As Date
                            'Checar el tipo de corte de pagos Enero 2015
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                cfechaInicial = mPERIODO.FechaCorteInicial
                                cfechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                cfechaInicial = mPERIODO.FechaInicial
                                cfechaFinal = mPERIODO.FechaFinal
                            End If
                            'FIN Checar el tipo de corte de pagos Enero 2015

                            If (mTRABAJADOR.FechaUltimoMov >= cfechaInicial) And (mTRABAJADOR.FechaUltimoMov <= cfechaFinal) Then
                                cfechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            sFILTROP = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(cfechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(cfechaFinal, "dd/MM/yyyy") & "') and (tipo ='X')"
                            DESCVAC = gdtAUSENTISMOSc.Select(sFILTROP).Length
                            .Item("DIASX").Total = DESCVAC
                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts vacation rows for DVAC. Unlike the absence counters, it runs whatever PagoVigencia
    ''' says, and it reads its own table and column names.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim DIASVAC As Integer = 0
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DVAC").Capturado = True Then
                        .Item("DVAC").Total = .Item("DVAC").Cap1
                    Else
                        Dim sFILTROP As String
                        Dim cfechaInicial As Date
                        Dim cfechaFinal As Date
                        'Checar el tipo de corte de pagos Enero 2015
                        If gPARAMS02.TipoCorteVacaciones = "A" Then
                            ' The window switch here is TipoCorteVacaciones, so vacations can use
                            ' cut-off dates while absences use the period dates, or the other way
                            ' around.
                            cfechaInicial = mPERIODO.FechaCorteInicial
                            cfechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            cfechaInicial = mPERIODO.FechaInicial
                            cfechaFinal = mPERIODO.FechaFinal
                        End If
                        'FIN Checar el tipo de corte de pagos Enero 2015

                        If (mTRABAJADOR.FechaUltimoMov >= cfechaInicial) And (mTRABAJADOR.FechaUltimoMov <= cfechaFinal) Then
                            cfechaInicial = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' gdtVACACIONES is matched on CLAVE_TRABAJADOR, FECHA and CLAVE_AUSENTISMO
                        ' = 'V', instead of the cve146, fha194 and tipo columns used elsewhere.
                        sFILTROP = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(cfechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(cfechaFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                        ' One matching row counts as one day, and no cap is applied.
                        DIASVAC = gdtVACACIONES.Select(sFILTROP).Length
                        .Item("DVAC").Total = DIASVAC
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Derives the payroll days in DNOM. A captured DNOM wins first, then a captured DVIG, and
    ''' otherwise the days are computed from days worked minus vacations, paid leave and absences.
    ''' It reads DVAC, DIASC, SEPD and eight absence concepts, so all of them must be filled before
    ''' this call.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'OBJ
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        'AUX
        Dim mAUSENTISMOS As Double = 0
        Dim mDESCUENTOS As Double = 0
        Dim mDSUELDO As Double = 0
        Try
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            oCONCEPTOS = mCONCEPTOS

            ' When DNOM is captured, its Cap1 also overwrites DVIG's Total, so both concepts
            ' report the same days.
            If (oCONCEPTOS("DNOM").Capturado = True) Then

                oCONCEPTOS("DNOM").Total = oCONCEPTOS("DNOM").Cap1
                oCONCEPTOS("DVIG").Total = oCONCEPTOS("DNOM").Cap1

            ElseIf oCONCEPTOS("DVIG").Capturado = True Then
                ' A captured DVIG supplies its Total, not its Cap1, as the payroll days.
                oCONCEPTOS("DNOM").Total = oCONCEPTOS("DVIG").Total
            Else

                If (gPARAMS02.PagoVigencia = "SI") Then
                    ' With PagoVigencia "SI", only vacation days are taken off the days worked.
                    ' The absence counters wrote nothing in this mode.
                    oCONCEPTOS("DNOM").Total = oTRABAJADOR.DiasTrabajados - oCONCEPTOS("DVAC").Total
                    ' The two auxiliary sums are still 0 at this point, so the next step just adds
                    ' SEPD. For example, 15 days worked, 3 vacation days and SEPD 1 give 13.
                    mDSUELDO = oCONCEPTOS("DNOM").Total
                    'MODIFICACION PARA LAS QUINCENAS QUE PASAN INCIDENCIAS SUMAR LO QUE YA EXISTE(EL TOTAL TRAEDESDE LOS ANUALES)
                    oCONCEPTOS("DNOM").Total = mDSUELDO - (mAUSENTISMOS + mDESCUENTOS) + oCONCEPTOS("SEPD").Total
                Else
                    'modificacion solicitada: Capturar los días incapacidades, faltas, descanso por vacaciones y Permiso con sueldo.
                    mDSUELDO = oTRABAJADOR.DiasTrabajados + oCONCEPTOS("SEPD").Total

                    ' For example, 15 days worked, SEPD 0, DVAC 2 and DIASC 1 give 12 before the
                    ' absences are subtracted.
                    mAUSENTISMOS = oCONCEPTOS("DVAC").Total + oCONCEPTOS("DIASC").Total

                    'MODIFICACION 4/12/2017
                    mDESCUENTOS = oCONCEPTOS("DIASF").Total + _
                                oCONCEPTOS("DINCAP").Total + _
                                oCONCEPTOS("DIASM").Total + _
                                oCONCEPTOS("DIAST").Total + _
                                oCONCEPTOS("DIASO").Total + _
                                oCONCEPTOS("DIASP").Total + _
                                oCONCEPTOS("DIASR").Total + _
                                oCONCEPTOS("DIASS").Total

                    oCONCEPTOS("DNOM").Total = mDSUELDO - mAUSENTISMOS
                    ' When the period category starts with "S", the days are capped at 6 before
                    ' the absences come off. For example, 7 becomes 6, and then 2 absence days
                    ' leave 4.
                    If (Mid(oPERIODO.Categoria, 1, 1) = "S") And (oCONCEPTOS("DNOM").Total > 6) Then
                        oCONCEPTOS("DNOM").Total = 6
                    End If
                    ' A negative intermediate value is raised to 0 here, before the DAUS
                    ' subtraction further down can lower it again.
                    If oCONCEPTOS("DNOM").Total < 0 Then oCONCEPTOS("DNOM").Total = 0
                    ' Each absence concept's computed Total is copied into its Cap1, so the DAUS
                    ' Cap1 sum below agrees with the DAUS Total.
                    oCONCEPTOS("DIASF").Cap1 = oCONCEPTOS("DIASF").Total
                    oCONCEPTOS("DINCAP").Cap1 = oCONCEPTOS("DINCAP").Total
                    oCONCEPTOS("DIASM").Cap1 = oCONCEPTOS("DIASM").Total
                    oCONCEPTOS("DIAST").Cap1 = oCONCEPTOS("DIAST").Total
                    oCONCEPTOS("DIASO").Cap1 = oCONCEPTOS("DIASO").Total
                    oCONCEPTOS("DIASP").Cap1 = oCONCEPTOS("DIASP").Total
                    oCONCEPTOS("DIASR").Cap1 = oCONCEPTOS("DIASR").Total
                    oCONCEPTOS("DIASS").Cap1 = oCONCEPTOS("DIASS").Total


                    ' This sum covers eight concepts (DINCAP, DIASM and DIAST as well as the five
                    ' used by c_DAUS_DiasDeAusentismos), and it replaces any DAUS value set
                    ' earlier.
                    oCONCEPTOS("DAUS").Cap1 = oCONCEPTOS("DINCAP").Cap1 + _
                                            oCONCEPTOS("DIASM").Cap1 + _
                                            oCONCEPTOS("DIAST").Cap1 + _
                                            oCONCEPTOS("DIASF").Cap1 + _
                                            oCONCEPTOS("DIASO").Cap1 + _
                                            oCONCEPTOS("DIASP").Cap1 + _
                                            oCONCEPTOS("DIASR").Cap1 + _
                                            oCONCEPTOS("DIASS").Cap1

                    oCONCEPTOS("DAUS").Total = oCONCEPTOS("DINCAP").Total + _
                                             oCONCEPTOS("DIASM").Total + _
                                             oCONCEPTOS("DIAST").Total + _
                                             oCONCEPTOS("DIASF").Total + _
                                             oCONCEPTOS("DIASO").Total + _
                                             oCONCEPTOS("DIASP").Total + _
                                             oCONCEPTOS("DIASR").Total + _
                                             oCONCEPTOS("DIASS").Total

                    oCONCEPTOS("DAUS").Total = oCONCEPTOS("DIASF").Total + _
                                             oCONCEPTOS("DINCAP").Total + _
                                             oCONCEPTOS("DIASM").Total + _
                                             oCONCEPTOS("DIAST").Total + _
                                             oCONCEPTOS("DIASO").Total + _
                                             oCONCEPTOS("DIASP").Total + _
                                             oCONCEPTOS("DIASR").Total + _
                                             oCONCEPTOS("DIASS").Total

                    ' For example, 12 days after vacations and paid leave, minus DAUS 3, gives 9.
                    oCONCEPTOS("DNOM").Total = oCONCEPTOS("DNOM").Total - oCONCEPTOS("DAUS").Total
                End If

            End If

            ' The final floor applies to every branch, so a captured negative DNOM is also stored
            ' as 0. DVIG is not adjusted here.
            If oCONCEPTOS("DNOM").Total < 0 Then oCONCEPTOS("DNOM").Total = 0

        Catch ex As Exception
            ' The worker key is added to the message so the failing record can be identified.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds the Totals of the perception concepts listed in the ConceptosPrevisionSocial setting
    ''' into concept 49, and copies the result to EX49. It needs DNOM and DPEND to be final, so it
    ''' has to run after c_DNOM_DiasDeNomina.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CONCEPTO As CLS_CONCEPTO
            Dim N As Integer
            Dim COCEPTO_BUSCAR As String
            Dim mLIMITE As Double
            With mCONCEPTOS
                ' CInt rounds to the nearest whole number, with ties going to the even number. For
                ' example, 6.5 becomes 6 and 7.5 becomes 8.
                N = CInt(.Item("DNOM").Total + .Item("DPEND").Total)
                ' The daily base is the UMA when concept 49 has AplicaUma "SI", and the minimum
                ' wage otherwise. The product is truncated toward zero. For example, 100.5 × 7 =
                ' 703.5 gives 703.
                mLIMITE = CDbl(Decimal.Truncate(CDec(CDbl(IIf(.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * N)))
            End With

            ' Every concept in the collection is checked against the list, whatever its position.
            For Each CONCEPTO In mCONCEPTOS
                ' The surrounding commas make key "4" match only an entry "4," and not the "49,"
                ' or "14," entries. It also means every key in the parameter, including the last one, must be
                ' followed by a comma.
                COCEPTO_BUSCAR = "," & CONCEPTO.Clave.Trim & ","
                ' A comma is put in front of the parameter so the first key can match, and spaces
                ' are removed so a list such as "1, 4," still matches. InStr returns 0 when the
                ' key is absent, so only listed concepts of type P pass.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), COCEPTO_BUSCAR) And (CONCEPTO.TipoConcepto.Trim = "P") Then
                    ' The amounts are added onto whatever concept 49 already holds, because the
                    ' method never resets it.
                    mCONCEPTOS.Item("49").Total += CONCEPTO.Total
                End If
            Next

            ' EX49 receives the whole accumulated amount of concept 49.
            mCONCEPTOS.Item("EX49").Total = mCONCEPTOS.Item("49").Total
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets the vacation days in DVAC from either the captured value or the worker's own vacation
    ''' days. Only the worker and the concepts are read.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS


            'AUX
            Dim mDIASV As Integer
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS

            'DIAS VACACIONES 
            If oCONCEPTOS("DVAC").Capturado = True Then
                ' A captured value of 0 does not overwrite DVAC, so a Total that is already there
                ' (for example, from c_DVAC_DiasDeVacaciones) is kept.
                If oCONCEPTOS("DVAC").Cap1 <> 0 Then
                    oCONCEPTOS("DVAC").Total = oCONCEPTOS("DVAC").Cap1
                End If
            Else
                mDIASV = oTRABAJADOR.DiasVacaciones
                ' The worker's vacation days replace DVAC only when they are positive. A zero or
                ' negative value keeps the current Total.
                If mDIASV > 0 Then oCONCEPTOS("DVAC").Total = mDIASV
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

End Class
