' Computes payroll day-count concepts for one worker and period, writing results into the concept
' collection (Total, and for some concepts Cap1) rather than returning them. Each per-type method
' follows the same path. A captured concept (Capturado) takes its Cap1 as Total. Otherwise, mostly
' only when gPARAMS02.PagoVigencia is "NO", the method counts the worker's rows of one type letter
' in a global DataTable inside a date window. c_DNOM_DiasDeNomina and c_DAUS_DiasDeAusentismos
' read the Totals those methods leave, and c_49_PREVISION_SOCIAL_ reads DNOM, so the counters need
' to run before them for the results to reflect the period. Every method catches its own
' exceptions and shows them in a MessageBox instead of propagating them.
Imports LORVAVEX.ESPIRIT
Imports System.Math
Imports LORVAVEX.DATOS

Partial Public Class CLS_RENBERO_CV
    Implements I_FORMULARIO

#Region "DIASX"
    ''' <summary>
    ''' Counts the worker's tipo 'X' rows in gdtAUSENTISMOSc within the period window and stores the
    ''' count only in DIASX Total; unlike DIASO, DIASP, DIASR and DIASS, the computed path leaves
    ''' Cap1 untouched.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim Dias As Integer = 0
                    Dim iPeriodo As CLS_PERIODO = mPERIODO
                    ' A captured value overrides counting: Total copies Cap1 and the method exits
                    ' before any lookup, whatever PagoVigencia holds.
                    If .Item("DIASX").Capturado Then
                        .Item("DIASX").Total = .Item("DIASX").Cap1
                        Exit Function
                    Else

                        ' Nothing is computed unless PagoVigencia is exactly "NO"; with "SI" or
                        ' any other value DIASX keeps whatever Total it already held.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim TextoBusqueda As String
                            Dim fi As Date
                            Dim ff As Date
                            ' "A" selects the period's cut dates, and any other value selects
                            ' FechaInicial/FechaFinal; both bounds are inclusive in the filter
                            ' below.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                fi = iPeriodo.FechaCorteInicial
                                ff = iPeriodo.FechaCorteFinal
                            Else
                                fi = iPeriodo.FechaInicial
                                ff = iPeriodo.FechaFinal
                            End If
                            ' When the worker's last movement date lies inside the window, the
                            ' window starts there, so earlier rows are not counted. Example:
                            ' window 01/03 to 15/03 with FechaUltimoMov 10/03 becomes 10/03 to
                            ' 15/03, while FechaUltimoMov 20/03 leaves it unchanged.
                            If mTRABAJADOR.FechaUltimoMov >= fi And mTRABAJADOR.FechaUltimoMov <= ff Then fi = mTRABAJADOR.FechaUltimoMov
                            ' DataTable.Select expression: cve146 must equal the trimmed worker
                            ' key, fha194 must lie between the two dates written as dd/MM/yyyy
                            ' literals, and tipo must be 'X'.
                            TextoBusqueda = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fi, "dd/MM/yyyy") & "' and fha194<='" & Format(ff, "dd/MM/yyyy") & "') and (tipo ='X')"
                            ' Each matching row counts as one day, so no rows gives 0 and two rows
                            ' on the same date give 2.
                            Dias = gdtAUSENTISMOSc.Select(TextoBusqueda).Length
                            .Item("DIASX").Total = Dias
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function
#End Region

#Region "DIAS_DE_AUSENTISMOS"
    ''' <summary>
    ''' Rebuilds DAUS as the sum of DIASF, DIASO, DIASP, DIASR and DIASS when PagoVigencia is "NO".
    ''' There is no Capturado check, so a captured DAUS is overwritten. Example: DIASF 1, DIASO 0,
    ''' DIASP 2, DIASR 0, DIASS 1 gives DAUS 4.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim iPeriodo As CLS_PERIODO = mPERIODO
                    If gPARAMS02.PagoVigencia = "NO" Then
                        'COMPARAR FECHAS
                        Dim Fi As Date
                        Dim Ff As Date
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            Fi = iPeriodo.FechaCorteInicial
                            Ff = iPeriodo.FechaCorteFinal
                        Else
                            Fi = iPeriodo.FechaInicial
                            Ff = iPeriodo.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= Fi And mTRABAJADOR.FechaUltimoMov <= Ff Then Fi = mTRABAJADOR.FechaUltimoMov

                        ' Cap1 and Total are summed independently. They agree only where each
                        ' source concept holds the same value in both fields, as the counting
                        ' paths for DIASO, DIASP, DIASR and DIASS set.
                        .Item("DAUS").Cap1 = .Item("DIASF").Cap1 + .Item("DIASO").Cap1 + .Item("DIASP").Cap1 + .Item("DIASR").Cap1 + .Item("DIASS").Cap1
                        .Item("DAUS").Total = .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function
#End Region

#Region "DIASO"
    ''' <summary>
    ''' Counts tipo 'O' rows in gdtFALTAS for the worker within the period window, applies the
    ''' weekly-payroll cap, and writes the count into both Cap1 and Total of DIASO.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim Dias As Integer = 0
                    Dim iPeriodo As CLS_PERIODO = mPERIODO
                    If .Item("DIASO").Capturado Then
                        .Item("DIASO").Total = .Item("DIASO").Cap1
                        Exit Function
                    Else
                        ' With PagoVigencia other than "NO" and no capture, DIASO is left as it
                        ' was.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim TextoBusqueda As String
                            Dim fi As Date
                            Dim ff As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                fi = iPeriodo.FechaCorteInicial
                                ff = iPeriodo.FechaCorteFinal
                            Else
                                fi = iPeriodo.FechaInicial
                                ff = iPeriodo.FechaFinal
                            End If
                            ' Same window adjustment as the other counters: a FechaUltimoMov
                            ' inside the window replaces its start date.
                            If mTRABAJADOR.FechaUltimoMov >= fi And mTRABAJADOR.FechaUltimoMov <= ff Then fi = mTRABAJADOR.FechaUltimoMov
                            TextoBusqueda = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fi, "dd/MM/yyyy") & "' and fha194<='" & Format(ff, "dd/MM/yyyy") & "') and (tipo ='O')"
                            ' The count comes from gdtFALTAS, while DIASX, DIASC and DDESC count
                            ' in gdtAUSENTISMOSc.
                            Dias = gdtFALTAS.Select(TextoBusqueda).Length
                            ' When the trimmed ClaveTipoNomina is "1", the count is limited to 6:
                            ' 8 rows become 6 and 4 stay 4. Other payroll types are not capped.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Dias > 6 Then
                                Dias = 6
                            End If
                            ' The count is written to Cap1 as well as Total, so the Cap1 sums
                            ' built for DAUS see the computed value.
                            .Item("DIASO").Cap1 = Dias
                            .Item("DIASO").Total = Dias
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function
#End Region

#Region "DIASP"
    ''' <summary>
    ''' Same path as DIASO, but for tipo 'P' rows in gdtFALTAS, stored in DIASP Cap1 and Total.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim Dias As Integer = 0
                    Dim iPeriodo As CLS_PERIODO = mPERIODO
                    ' A captured DIASP returns its Cap1 as Total without consulting gdtFALTAS.
                    If .Item("DIASP").Capturado Then
                        .Item("DIASP").Total = .Item("DIASP").Cap1
                        Exit Function
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim TextoBusqueda As String
                            Dim fi As Date
                            Dim ff As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                fi = iPeriodo.FechaCorteInicial
                                ff = iPeriodo.FechaCorteFinal
                            Else
                                fi = iPeriodo.FechaInicial
                                ff = iPeriodo.FechaFinal
                            End If
                            ' A last movement date inside the window moves its start forward to
                            ' that date.
                            If mTRABAJADOR.FechaUltimoMov >= fi And mTRABAJADOR.FechaUltimoMov <= ff Then fi = mTRABAJADOR.FechaUltimoMov
                            TextoBusqueda = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fi, "dd/MM/yyyy") & "' and fha194<='" & Format(ff, "dd/MM/yyyy") & "') and (tipo ='P')"
                            Dias = gdtFALTAS.Select(TextoBusqueda).Length
                            ' Payroll type "1" caps the days at 6. For example, 7 permission rows
                            ' store 6.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Dias > 6 Then
                                Dias = 6
                            End If
                            ' Cap1 mirrors Total so that the DAUS Cap1 sum includes this concept.
                            .Item("DIASP").Cap1 = Dias
                            .Item("DIASP").Total = Dias
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function
#End Region

#Region "DIAST"
    ''' <summary>
    ''' Counts work-type incapacity rows for DIAST in gdtINCAPACIDADES and then applies caps chosen
    ''' by the period's Categoria. It uses different column names (CLAVE_TRABAJADOR, FECHA) from the
    ''' gdtFALTAS counters.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim Dias As Integer = 0
                    Dim TextoBusqueda As String
                    Dim iPeriodo As CLS_PERIODO = mPERIODO
                    ' A captured DIAST keeps its Cap1 as Total and skips both the lookup and the
                    ' caps.
                    If .Item("DIAST").Capturado Then
                        .Item("DIAST").Total = .Item("DIAST").Cap1
                        Exit Function
                    Else

                        If gPARAMS02.PagoVigencia = "NO" Then

                            Dim fi As Date
                            Dim ff As Date
                            ' The window is chosen by TipoCorteIncapacidades rather than
                            ' TipoCorteAusentismo, so it can differ from the absence counters'
                            ' window for the same period.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                fi = iPeriodo.FechaCorteInicial
                                ff = iPeriodo.FechaCorteFinal
                            Else
                                fi = iPeriodo.FechaInicial
                                ff = iPeriodo.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= fi And mTRABAJADOR.FechaUltimoMov <= ff Then fi = mTRABAJADOR.FechaUltimoMov
                            'obtiene solo las incapacidades tipo trabajo
                            TextoBusqueda = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(fi, "dd/MM/yyyy") & "' and FECHA<='" & Format(ff, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                            ' Both tipo 'I' and clasificacion 'T' must match, so incapacity rows
                            ' with another clasificacion are not counted here.
                            Dias = gdtINCAPACIDADES.Select(TextoBusqueda).Length
                            'agregar criterio por Categoria
                            If Mid(iPeriodo.Categoria, 1, 1) = "S" And Dias > 6 Then
                                Dias = 6
                            End If
                            ' For a "Q" period, the 15-day cap applies only when the worker's
                            ' CategoriaFactor is "C" and PagoConfianza is true. Example: 20 rows
                            ' give 15 under those conditions, and stay 20 if PagoConfianza is
                            ' false or CategoriaFactor differs.
                            If Mid(iPeriodo.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And Dias > 15 Then
                                Dias = 15
                            End If
                            ' Cap1 and Total both receive the capped count.
                            .Item("DIAST").Cap1 = Dias
                            .Item("DIAST").Total = Dias
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function
#End Region

#Region "DIASR"
    ''' <summary>
    ''' Counts tipo 'R' rows in gdtFALTAS into DIASR Cap1 and Total, with the same window and
    ''' payroll-type cap as DIASO and DIASP.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim Dias As Integer = 0
                    Dim iPeriodo As CLS_PERIODO = mPERIODO
                    ' A captured DIASR bypasses counting, and its Cap1 becomes Total.
                    If .Item("DIASR").Capturado Then
                        .Item("DIASR").Total = .Item("DIASR").Cap1
                        Exit Function
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim TextoBusqueda As String
                            Dim fi As Date
                            Dim ff As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                fi = iPeriodo.FechaCorteInicial
                                ff = iPeriodo.FechaCorteFinal
                            Else
                                fi = iPeriodo.FechaInicial
                                ff = iPeriodo.FechaFinal
                            End If
                            ' The window start moves to FechaUltimoMov only when that date lies
                            ' within both bounds.
                            If mTRABAJADOR.FechaUltimoMov >= fi And mTRABAJADOR.FechaUltimoMov <= ff Then fi = mTRABAJADOR.FechaUltimoMov
                            TextoBusqueda = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fi, "dd/MM/yyyy") & "' and fha194<='" & Format(ff, "dd/MM/yyyy") & "') and (tipo ='R')"
                            Dias = gdtFALTAS.Select(TextoBusqueda).Length
                            ' Payroll type "1" limits DIASR to 6, for example 9 becomes 6.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Dias > 6 Then
                                Dias = 6
                            End If
                            .Item("DIASR").Cap1 = Dias
                            .Item("DIASR").Total = Dias
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function
#End Region

#Region "DIASS"
    ''' <summary>
    ''' Counts tipo 'S' rows in gdtFALTAS into DIASS Cap1 and Total, following the same window and
    ''' cap rules as the other gdtFALTAS counters.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim Dias As Integer = 0
                    Dim iPeriodo As CLS_PERIODO = mPERIODO
                    ' A captured DIASS takes Cap1 as Total and exits.
                    If .Item("DIASS").Capturado Then
                        .Item("DIASS").Total = .Item("DIASS").Cap1
                        Exit Function
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim TextoBusqueda As String
                            Dim fi As Date
                            Dim ff As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                fi = iPeriodo.FechaCorteInicial
                                ff = iPeriodo.FechaCorteFinal
                            Else
                                fi = iPeriodo.FechaInicial
                                ff = iPeriodo.FechaFinal
                            End If
                            ' A FechaUltimoMov inside the window replaces the window start,
                            ' excluding earlier rows.
                            If mTRABAJADOR.FechaUltimoMov >= fi And mTRABAJADOR.FechaUltimoMov <= ff Then fi = mTRABAJADOR.FechaUltimoMov
                            TextoBusqueda = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fi, "dd/MM/yyyy") & "' and fha194<='" & Format(ff, "dd/MM/yyyy") & "') and (tipo ='S')"
                            Dias = gdtFALTAS.Select(TextoBusqueda).Length
                            ' The 6-day cap applies only to payroll type "1".
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Dias > 6 Then
                                Dias = 6
                            End If
                            .Item("DIASS").Cap1 = Dias
                            .Item("DIASS").Total = Dias
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function
#End Region

#Region "DIASC"
    ''' <summary>
    ''' Counts tipo 'C' rows in gdtAUSENTISMOSc into DIASC Total only. c_DNOM_DiasDeNomina subtracts
    ''' this Total together with DVAC.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim Dias As Integer = 0
                    Dim iPeriodo As CLS_PERIODO = mPERIODO
                    ' A captured DIASC keeps its Cap1 as Total.
                    If .Item("DIASC").Capturado Then
                        .Item("DIASC").Total = .Item("DIASC").Cap1
                        Exit Function
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim TextoBusqueda As String
                            Dim fi As Date
                            Dim ff As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                fi = iPeriodo.FechaCorteInicial
                                ff = iPeriodo.FechaCorteFinal
                            Else
                                fi = iPeriodo.FechaInicial
                                ff = iPeriodo.FechaFinal
                            End If
                            ' The window start moves to FechaUltimoMov when that date falls within
                            ' it.
                            If mTRABAJADOR.FechaUltimoMov >= fi And mTRABAJADOR.FechaUltimoMov <= ff Then fi = mTRABAJADOR.FechaUltimoMov
                            TextoBusqueda = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fi, "dd/MM/yyyy") & "' and fha194<='" & Format(ff, "dd/MM/yyyy") & "') and (tipo ='C')"
                            ' No payroll-type cap is applied here, unlike the gdtFALTAS counters.
                            Dias = gdtAUSENTISMOSc.Select(TextoBusqueda).Length
                            .Item("DIASC").Total = Dias
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function
#End Region

#Region "DDESC"
    ''' <summary>
    ''' Counts tipo 'D' rows in gdtAUSENTISMOSc into DDESC Total, without a cap and without touching
    ''' Cap1.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim Dias As Integer = 0
                    Dim iPeriodo As CLS_PERIODO = mPERIODO
                    ' A captured DDESC uses Cap1 directly.
                    If .Item("DDESC").Capturado Then
                        .Item("DDESC").Total = .Item("DDESC").Cap1
                        Exit Function
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim TextoBusqueda As String
                            Dim fi As Date
                            Dim ff As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                fi = iPeriodo.FechaCorteInicial
                                ff = iPeriodo.FechaCorteFinal
                            Else
                                fi = iPeriodo.FechaInicial
                                ff = iPeriodo.FechaFinal
                            End If
                            ' A last movement inside the window shifts the window start to that
                            ' date.
                            If mTRABAJADOR.FechaUltimoMov >= fi And mTRABAJADOR.FechaUltimoMov <= ff Then fi = mTRABAJADOR.FechaUltimoMov
                            TextoBusqueda = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fi, "dd/MM/yyyy") & "' and fha194<='" & Format(ff, "dd/MM/yyyy") & "') and (tipo ='D')"
                            Dias = gdtAUSENTISMOSc.Select(TextoBusqueda).Length
                            .Item("DDESC").Total = Dias
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function
#End Region

#Region "DVAC"
    ''' <summary>
    ''' Counts 'V' rows in gdtVACACIONES into DVAC Total. Unlike the other counters, it runs
    ''' regardless of PagoVigencia, so it also applies when PagoVigencia is "SI".
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim Dias As Integer = 0
                    Dim iPeriodo As CLS_PERIODO = mPERIODO
                    If .Item("DVAC").Capturado Then
                        .Item("DVAC").Total = .Item("DVAC").Cap1
                        Exit Function
                    Else
                        Dim TextoBusqueda As String
                        Dim fi As Date
                        Dim ff As Date
                        ' TipoCorteVacaciones chooses between cut dates ("A") and period dates for
                        ' this window.
                        If gPARAMS02.TipoCorteVacaciones = "A" Then
                            fi = iPeriodo.FechaCorteInicial
                            ff = iPeriodo.FechaCorteFinal
                        Else
                            fi = iPeriodo.FechaInicial
                            ff = iPeriodo.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= fi And mTRABAJADOR.FechaUltimoMov <= ff Then fi = mTRABAJADOR.FechaUltimoMov
                        ' The filter matches CLAVE_TRABAJADOR and FECHA, with CLAVE_AUSENTISMO 'V'
                        ' as the type column.
                        TextoBusqueda = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(fi, "dd/MM/yyyy") & "' and FECHA<='" & Format(ff, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                        Dias = gdtVACACIONES.Select(TextoBusqueda).Length
                        ' c_DIAS_DiasVacaciones also writes DVAC Total, so whichever of the two
                        ' runs last determines the value that c_DNOM_DiasDeNomina subtracts.
                        .Item("DVAC").Total = Dias
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function
#End Region

#Region "DNOM"
    ''' <summary>
    ''' Derives payroll days (DNOM) from the worker's DiasTrabajados and the Totals already stored
    ''' for vacation, permission and absence concepts. The ElseIf order sets priority: a captured
    ''' DNOM wins over a captured DVIG, which wins over either computed branch. Every branch ends
    ''' with DNOM clamped at zero.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim iTrabajador As CLS_TRABAJADORc = Nothing
        Dim iConceptos As CLS_COLLECTION_CONCEPTOS
        Dim DiasDescontar As Double = 0
        Dim DiasAusencia As Double = 0
        Dim DiasNomina As Double = 0
        Try
            iTrabajador = mTRABAJADOR
            iConceptos = mCONCEPTOS
            With iConceptos
                ' A captured DNOM also forces DVIG Total to the same Cap1.
                If .Item("DNOM").Capturado Then
                    .Item("DNOM").Total = .Item("DNOM").Cap1
                    .Item("DVIG").Total = .Item("DNOM").Cap1
                ' A captured DVIG supplies DNOM from DVIG's Total, not from its Cap1.
                ElseIf .Item("DVIG").Capturado Then
                    .Item("DNOM").Total = .Item("DVIG").Total
                ElseIf gPARAMS02.PagoVigencia = "SI" Then
                    ' In the "SI" branch, DiasDescontar and DiasAusencia are still 0, so the
                    ' result is DiasTrabajados − DVAC + SEPD. Example: 15 − 2 + 1 = 14. Absences
                    ' are not subtracted in this branch.
                    .Item("DNOM").Total = iTrabajador.DiasTrabajados - .Item("DVAC").Total
                    DiasNomina = .Item("DNOM").Total
                    .Item("DNOM").Total = DiasNomina - (DiasDescontar + DiasAusencia) + .Item("SEPD").Total
                Else
                    ' SEPD is added before anything is subtracted. Example: DiasTrabajados 15 and
                    ' SEPD 0 give DiasNomina 15.
                    DiasNomina = iTrabajador.DiasTrabajados + .Item("SEPD").Total
                    DiasDescontar = .Item("DVAC").Total + .Item("DIASC").Total
                    DiasAusencia = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                    ' Subtracts vacation and paid-permission days: 15 − (DVAC 2 + DIASC 1) = 12.
                    ' It clamps to 0 before absences are taken off.
                    .Item("DNOM").Total = DiasNomina - DiasDescontar
                    If .Item("DNOM").Total < 0 Then
                        .Item("DNOM").Total = 0
                    End If
                    ' Copies each absence Total into its Cap1 and overwrites any different Cap1,
                    ' so the two DAUS sums below agree.
                    .Item("DIASF").Cap1 = .Item("DIASF").Total
                    .Item("DINCAP").Cap1 = .Item("DINCAP").Total
                    .Item("DIASM").Cap1 = .Item("DIASM").Total
                    .Item("DIAST").Cap1 = .Item("DIAST").Total
                    .Item("DIASO").Cap1 = .Item("DIASO").Total
                    .Item("DIASP").Cap1 = .Item("DIASP").Total
                    .Item("DIASR").Cap1 = .Item("DIASR").Total
                    .Item("DIASS").Cap1 = .Item("DIASS").Total
                    ' This DAUS covers eight concepts, including DINCAP, DIASM and DIAST, while
                    ' c_DAUS_DiasDeAusentismos sums five. Whichever method runs last leaves its
                    ' DAUS.
                    .Item("DAUS").Cap1 = .Item("DINCAP").Cap1 + .Item("DIASM").Cap1 + .Item("DIAST").Cap1 + .Item("DIASF").Cap1 + .Item("DIASO").Cap1 + .Item("DIASP").Cap1 + .Item("DIASR").Cap1 + .Item("DIASS").Cap1
                    .Item("DAUS").Total = .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                    .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                    ' Continuing the example, DIASF 1 and DIASP 2 give DAUS 3 and DNOM 12 − 3 = 9.
                    ' With DiasTrabajados 5, DVAC 3 and DAUS 4, the result is 2 − 4 = −2, which
                    ' the clamp below turns into 0.
                    .Item("DNOM").Total = .Item("DNOM").Total - .Item("DAUS").Total
                End If
                If .Item("DNOM").Total < 0 Then
                    .Item("DNOM").Total = 0
                End If
            End With
        Catch ex As Exception
            ' The message includes the worker's trimmed key so that the failing employee can be
            ' identified.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & iTrabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
#End Region

#Region "49_PREVISION_SOCIAL"
    ''' <summary>
    ''' Adds the Totals of listed concepts of type "P" onto concept 49, then adds 49's Total,
    ''' up to Tope, onto EX49. Both use +=, so neither is reset here, and running this twice for
    ''' the same employee counts everything twice.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim iConceptos As CLS_COLLECTION_CONCEPTOS
        Dim Dias As Integer
        Dim Clave As String
        Try
            iConceptos = mCONCEPTOS
            With iConceptos
                ' CInt rounds half to even, so a combined DNOM + DPEND of 14.5 gives 14 and 15.5
                ' gives 16.
                Dias = CInt(.Item("DNOM").Total + .Item("DPEND").Total)
                ' The base is UMA_Diario when concept 49's AplicaUma is "SI", and SalarioMinimoDf
                ' otherwise. The product is truncated toward zero: a base of 100.5 × 7 days =
                ' 703.5 gives a Tope of 703.
                Dim Tope As Double = Decimal.Truncate(CDbl(IIf(.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * Dias)
                For Each Concepto As CLS_CONCEPTO In mCONCEPTOS
                    ' The key is trimmed and wrapped in commas, so "4" cannot match inside "14" or
                    ' "41". Spaces are stripped from the parameter list, and InStr's position,
                    ' nonzero when found, acts as True. Concept 49 itself is visited as well and
                    ' is added only if listed and of type "P".
                    Clave = "," & Concepto.Clave.Trim & ","
                    ' A key matches when it occurs as a whole entry in ConceptosPrevisionSocial,
                    ' followed by a comma, so every entry in that list, including the
                    ' last, needs a trailing comma.
                    If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), Clave) And Concepto.TipoConcepto.Trim = "P" Then
                        .Item("49").Total += Concepto.Total
                    End If
                Next
                ' EX49 gains the smaller of 49's accumulated Total and Tope. Example: 1200 against
                ' a Tope of 703 adds 703.
                .Item("EX49").Total += Min(.Item("49").Total, Tope)
            End With
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "DIAS_VACACIONES"
    ''' <summary>
    ''' Sets DVAC Total from a captured Cap1 only when it is nonzero. Otherwise it uses the worker's
    ''' DiasVacaciones only when that is positive, so a zero leaves DVAC's existing Total unchanged.
    ''' The remaining collection parameters are not read here.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Dias As Integer
            Dim iTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("DVAC").Capturado Then
                    If .Item("DVAC").Cap1 <> 0 Then
                        .Item("DVAC").Total = .Item("DVAC").Cap1
                    End If
                Else
                    Dias = iTrabajador.DiasVacaciones
                    If Dias > 0 Then
                        .Item("DVAC").Total = Dias
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function
#End Region

End Class
