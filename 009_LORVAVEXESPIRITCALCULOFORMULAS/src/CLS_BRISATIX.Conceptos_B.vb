' Counts a worker's absence, leave, rest and vacation days for one payroll period, then derives
' payable days and a limited exempt welfare amount. Every method reads and writes the same shared
' concept collection by key, setting Cap1 and Total. Most methods also read the global parameter
' set and global DataTables that hold absence, disability and vacation rows. The counters must run
' first, because c_DAUS_DiasDeAusentismos and c_DNOM_DiasDeNomina add up their totals, and
' c_49_PREVISION_SOCIAL_ needs DNOM and concept 45. Errors go to a message box and are swallowed,
' except in c_DNOM_DiasDeNomina, which rethrows them.
#Region "Imports"

Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Data.OleDb
Imports System.Math
Imports System.Convert
#End Region

Partial Public Class CLS_BRISATIX
    Implements I_FORMULARIO

#Region "c_DIAS Familia Dias de Ausentismos (Info de FALTAS)"

    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                        ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' This Try/Catch pattern is repeated in each counter below: a failure shows the method
        ' name and message, then returns normally, and the concept keeps whatever was written
        ' before the failure.
        Try
            Dim lTRABAJADOR = mTRABAJADOR
            Dim lCONCEPTOS = mCONCEPTOS
            Dim lPERIODO = mPERIODO

            Dim lrows As Integer = 0

            ' A manually captured value takes priority over the count: Total is copied from Cap1,
            ' and the tables are not read.
            If lCONCEPTOS("DIAST").Capturado Then
                lCONCEPTOS("DIAST").Total = lCONCEPTOS("DIAST").Cap1
            Else
                ' When PagoVigencia is anything other than "NO", nothing is written, so DIAST
                ' keeps the values it already had.
                If gPARAMS02.PagoVigencia = "NO" Then
                    'Incapacidades           
                    Dim lFILTRO_INCAPACIDADES As String
                    Dim lFECHA_INI As Date
                    Dim lFECHA_FIN As Date

                    ' Disability days use their own cut-off setting, TipoCorteIncapacidades. "A"
                    ' selects the period's cut-off dates, and any other value selects the period's
                    ' calendar dates.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        lFECHA_INI = lPERIODO.FechaCorteInicial
                        lFECHA_FIN = lPERIODO.FechaCorteFinal
                    Else
                        lFECHA_INI = lPERIODO.FechaInicial
                        lFECHA_FIN = lPERIODO.FechaFinal
                    End If

                    ' A last movement inside the window moves the start forward. For example, with
                    ' a window of 01/03 to 15/03 and a last movement on 10/03, only rows from
                    ' 10/03 to 15/03 are counted. A movement outside the window leaves the window
                    ' unchanged.
                    If (lTRABAJADOR.FechaUltimoMov >= lFECHA_INI) And (lTRABAJADOR.FechaUltimoMov <= lFECHA_FIN) Then
                        lFECHA_INI = lTRABAJADOR.FechaUltimoMov
                    End If

                    ' Both dates are written into the filter as dd/MM/yyyy text, and the bounds
                    ' are inclusive. The worker key is trimmed before it is compared.
                    lFILTRO_INCAPACIDADES = "(" &
                                "CLAVE_TRABAJADOR='" & lTRABAJADOR.Clave.Trim & "') and " &
                                "(FECHA>='" & Format(lFECHA_INI, "dd/MM/yyyy") &
                                "' and FECHA<='" & Format(lFECHA_FIN, "dd/MM/yyyy") & "') and " &
                                "(tipo ='I') and (clasificacion = 'T')"

                    ' Each matching row counts as one day, so duplicate rows for the same date are
                    ' each counted.
                    lrows = gdtINCAPACIDADES.Select(lFILTRO_INCAPACIDADES).Length

                    ' Periods whose category starts with "S" are capped at six days. For example,
                    ' 8 matching rows store 6, while 4 matching rows store 4.
                    If (Mid(lPERIODO.Categoria, 1, 1) = "S") And (lrows > 6) Then
                        lrows = 6
                    End If

                    ' Both Cap1 and Total receive the count, so later sums see the same figure
                    ' whichever field they read.
                    lCONCEPTOS("DIAST").Cap1 = lrows
                    lCONCEPTOS("DIAST").Total = lrows
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type O rows in gdtFALTAS for the worker and period window into concept DIASO,
    ''' following the same capture, gating, window and six-day cap steps as DIAST.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                        ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim lTRABAJADOR = mTRABAJADOR
            Dim lCONCEPTOS = mCONCEPTOS
            Dim lPERIODO = mPERIODO

            Dim lrows As Integer = 0

            If lCONCEPTOS("DIASO").Capturado Then
                lCONCEPTOS("DIASO").Total = lCONCEPTOS("DIASO").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim lFILTRO As String
                    Dim lFECHA_INI As Date
                    Dim lFECHA_FIN As Date

                    ' Unlike DIAST, this counter and the other absence counters below use
                    ' TipoCorteAusentismo to choose between cut-off dates and calendar dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        lFECHA_INI = lPERIODO.FechaCorteInicial
                        lFECHA_FIN = lPERIODO.FechaCorteFinal
                    Else
                        lFECHA_INI = lPERIODO.FechaInicial
                        lFECHA_FIN = lPERIODO.FechaFinal
                    End If

                    If (lTRABAJADOR.FechaUltimoMov >= lFECHA_INI) And (lTRABAJADOR.FechaUltimoMov <= lFECHA_FIN) Then
                        lFECHA_INI = lTRABAJADOR.FechaUltimoMov
                    End If

                    ' In gdtFALTAS the worker key column is cve146 and the date column is fha194.
                    ' Only the tipo letter differs between this filter and the ones in the next
                    ' three methods.
                    lFILTRO = "(cve146='" & lTRABAJADOR.Clave.Trim & "') and " & "(fha194>='" & Format(lFECHA_INI, "dd/MM/yyyy") & "' and fha194<='" & Format(lFECHA_FIN, "dd/MM/yyyy") & "') and (tipo ='O')"

                    lrows = gdtFALTAS.Select(lFILTRO).Length

                    If (Mid(lPERIODO.Categoria, 1, 1) = "S") And (lrows > 6) Then
                        lrows = 6
                    End If

                    lCONCEPTOS("DIASO").Cap1 = lrows
                    lCONCEPTOS("DIASO").Total = lrows
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type P rows in gdtFALTAS into concept DIASP, with the same capture rule, window and
    ''' six-day cap as DIASO.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                      ByVal mPERIODO As CLS_PERIODO,
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR = mTRABAJADOR
            Dim lCONCEPTOS = mCONCEPTOS
            Dim lPERIODO = mPERIODO

            Dim lrows As Integer = 0

            If lCONCEPTOS("DIASP").Capturado Then
                lCONCEPTOS("DIASP").Total = lCONCEPTOS("DIASP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim lFILTRO As String
                    Dim lFECHA_INI As Date
                    Dim lFECHA_FIN As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        lFECHA_INI = lPERIODO.FechaCorteInicial
                        lFECHA_FIN = lPERIODO.FechaCorteFinal
                    Else
                        lFECHA_INI = lPERIODO.FechaInicial
                        lFECHA_FIN = lPERIODO.FechaFinal
                    End If

                    If (lTRABAJADOR.FechaUltimoMov >= lFECHA_INI) And (lTRABAJADOR.FechaUltimoMov <= lFECHA_FIN) Then
                        lFECHA_INI = lTRABAJADOR.FechaUltimoMov
                    End If

                    lFILTRO = "(cve146='" & lTRABAJADOR.Clave.Trim & "') and " & "(fha194>='" & Format(lFECHA_INI, "dd/MM/yyyy") & "' and fha194<='" & Format(lFECHA_FIN, "dd/MM/yyyy") & "') and (tipo ='P')"

                    lrows = gdtFALTAS.Select(lFILTRO).Length

                    If (Mid(lPERIODO.Categoria, 1, 1) = "S") And (lrows > 6) Then
                        lrows = 6
                    End If

                    lCONCEPTOS("DIASP").Cap1 = lrows
                    lCONCEPTOS("DIASP").Total = lrows
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type R rows in gdtFALTAS into concept DIASR, with the same capture rule, window and
    ''' six-day cap as DIASO.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR = mTRABAJADOR
            Dim lCONCEPTOS = mCONCEPTOS
            Dim lPERIODO = mPERIODO

            Dim lrows As Integer = 0

            If lCONCEPTOS("DIASR").Capturado Then
                lCONCEPTOS("DIASR").Total = lCONCEPTOS("DIASR").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim lFILTRO As String
                    Dim lFECHA_INI As Date
                    Dim lFECHA_FIN As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        lFECHA_INI = lPERIODO.FechaCorteInicial
                        lFECHA_FIN = lPERIODO.FechaCorteFinal
                    Else
                        lFECHA_INI = lPERIODO.FechaInicial
                        lFECHA_FIN = lPERIODO.FechaFinal
                    End If

                    If (lTRABAJADOR.FechaUltimoMov >= lFECHA_INI) And (lTRABAJADOR.FechaUltimoMov <= lFECHA_FIN) Then
                        lFECHA_INI = lTRABAJADOR.FechaUltimoMov
                    End If

                    lFILTRO = "(cve146='" & lTRABAJADOR.Clave.Trim & "') and " &
                             "(fha194>='" & Format(lFECHA_INI, "dd/MM/yyyy") &
                             "' and fha194<='" & Format(lFECHA_FIN, "dd/MM/yyyy") & "') and (tipo ='R')"

                    lrows = gdtFALTAS.Select(lFILTRO).Length

                    If (Mid(lPERIODO.Categoria, 1, 1) = "S") And (lrows > 6) Then
                        lrows = 6
                    End If

                    lCONCEPTOS("DIASR").Cap1 = lrows
                    lCONCEPTOS("DIASR").Total = lrows

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type S rows in gdtFALTAS into concept DIASS, with the same capture rule, window and
    ''' six-day cap as DIASO.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR = mTRABAJADOR
            Dim lCONCEPTOS = mCONCEPTOS
            Dim lPERIODO = mPERIODO

            Dim lrows As Integer = 0

            If lCONCEPTOS("DIASS").Capturado Then
                lCONCEPTOS("DIASS").Total = lCONCEPTOS("DIASS").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim lFILTRO As String
                    Dim lFECHA_INI As Date
                    Dim lFECHA_FIN As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        lFECHA_INI = lPERIODO.FechaCorteInicial
                        lFECHA_FIN = lPERIODO.FechaCorteFinal
                    Else
                        lFECHA_INI = lPERIODO.FechaInicial
                        lFECHA_FIN = lPERIODO.FechaFinal
                    End If

                    If (lTRABAJADOR.FechaUltimoMov >= lFECHA_INI) And (lTRABAJADOR.FechaUltimoMov <= lFECHA_FIN) Then
                        lFECHA_INI = lTRABAJADOR.FechaUltimoMov
                    End If

                    lFILTRO = "(cve146='" & lTRABAJADOR.Clave.Trim & "') and " & "(fha194>='" & Format(lFECHA_INI, "dd/MM/yyyy") & "' and fha194<='" & Format(lFECHA_FIN, "dd/MM/yyyy") & "') and (tipo ='S')"

                    lrows = gdtFALTAS.Select(lFILTRO).Length

                    If (Mid(lPERIODO.Categoria, 1, 1) = "S") And (lrows > 6) Then
                        lrows = 6
                    End If

                    lCONCEPTOS("DIASS").Cap1 = lrows
                    lCONCEPTOS("DIASS").Total = lrows
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Totals seven absence concepts into DAUS. It does not check whether DAUS is captured, so any
    ''' manual entry in DAUS is overwritten whenever PagoVigencia is "NO".
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR = mTRABAJADOR
            Dim lCONCEPTOS = mCONCEPTOS
            Dim lPERIODO = mPERIODO

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim lFECHA_INI As Date
                Dim lFECHA_FIN As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    lFECHA_INI = lPERIODO.FechaCorteInicial
                    lFECHA_FIN = lPERIODO.FechaCorteFinal
                Else
                    lFECHA_INI = lPERIODO.FechaInicial
                    lFECHA_FIN = lPERIODO.FechaFinal
                End If

                If (lTRABAJADOR.FechaUltimoMov >= lFECHA_INI) And (lTRABAJADOR.FechaUltimoMov <= lFECHA_FIN) Then
                    lFECHA_INI = lTRABAJADOR.FechaUltimoMov
                End If

                ' Cap1 and Total are added up separately, so DAUS.Cap1 equals DAUS.Total only when
                ' every part has matching fields. DIASF, DIASJ and DIASU are not set in this file
                ' and must already be filled in.
                lCONCEPTOS("DAUS").Cap1 =
                    lCONCEPTOS("DIASF").Cap1 + lCONCEPTOS("DIASO").Cap1 + lCONCEPTOS("DIASP").Cap1 +
                    lCONCEPTOS("DIASR").Cap1 + lCONCEPTOS("DIASS").Cap1 +
                    lCONCEPTOS("DIASJ").Cap1 + lCONCEPTOS("DIASU").Cap1

                lCONCEPTOS("DAUS").Total =
                    lCONCEPTOS("DIASF").Total + lCONCEPTOS("DIASO").Total +
                    lCONCEPTOS("DIASP").Total + lCONCEPTOS("DIASR").Total +
                    lCONCEPTOS("DIASS").Total +
                    lCONCEPTOS("DIASJ").Total + lCONCEPTOS("DIASU").Total

            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type C rows from gdtAUSENTISMOSc into concept DIASC. Unlike the gdtFALTAS counters,
    ''' it applies no six-day cap and writes only Total, leaving Cap1 unchanged.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR = mTRABAJADOR
            Dim lCONCEPTOS = mCONCEPTOS
            Dim lPERIODO = mPERIODO

            Dim lrows As Integer = 0

            If lCONCEPTOS("DIASC").Capturado Then
                lCONCEPTOS("DIASC").Total = lCONCEPTOS("DIASC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim lFILTRO As String
                    Dim lFECHA_INI As Date
                    Dim lFECHA_FIN As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        lFECHA_INI = lPERIODO.FechaCorteInicial
                        lFECHA_FIN = lPERIODO.FechaCorteFinal
                    Else
                        lFECHA_INI = lPERIODO.FechaInicial
                        lFECHA_FIN = lPERIODO.FechaFinal
                    End If

                    If (lTRABAJADOR.FechaUltimoMov >= lFECHA_INI) And (lTRABAJADOR.FechaUltimoMov <= lFECHA_FIN) Then
                        lFECHA_INI = lTRABAJADOR.FechaUltimoMov
                    End If

                    lFILTRO = "(cve146='" & lTRABAJADOR.Clave.Trim & "') and " &
                              "(fha194>='" & Format(lFECHA_INI, "dd/MM/yyyy") &
                              "' and fha194<='" & Format(lFECHA_FIN, "dd/MM/yyyy") & "') and (tipo ='C')"

                    ' gdtAUSENTISMOSc uses the same column names, cve146, fha194 and tipo, as
                    ' gdtFALTAS.
                    lrows = gdtAUSENTISMOSc.Select(lFILTRO).Length

                    ' DNOM subtracts this Total from the base days, so each row found here lowers
                    ' the payable days by one.
                    lCONCEPTOS("DIASC").Total = lrows

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type D rows from gdtAUSENTISMOSc into concept DDESC. It writes only Total and applies
    ''' no six-day cap.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR = mTRABAJADOR
            Dim lCONCEPTOS = mCONCEPTOS
            Dim lPERIODO = mPERIODO

            Dim lrows As Integer = 0

            If lCONCEPTOS("DDESC").Capturado Then
                lCONCEPTOS("DDESC").Total = lCONCEPTOS("DDESC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim lFILTRO As String
                    Dim lFECHA_INI As Date
                    Dim lFECHA_FIN As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        lFECHA_INI = lPERIODO.FechaCorteInicial
                        lFECHA_FIN = lPERIODO.FechaCorteFinal
                    Else
                        lFECHA_INI = lPERIODO.FechaInicial
                        lFECHA_FIN = lPERIODO.FechaFinal
                    End If

                    If (lTRABAJADOR.FechaUltimoMov >= lFECHA_INI) And (lTRABAJADOR.FechaUltimoMov <= lFECHA_FIN) Then
                        lFECHA_INI = lTRABAJADOR.FechaUltimoMov
                    End If

                    lFILTRO = "(cve146='" & lTRABAJADOR.Clave.Trim & "') and " &
                              "(fha194>='" & Format(lFECHA_INI, "dd/MM/yyyy") &
                              "' and fha194<='" & Format(lFECHA_FIN, "dd/MM/yyyy") & "') and (tipo ='D')"

                    lrows = gdtAUSENTISMOSc.Select(lFILTRO).Length

                    ' No method in this file reads DDESC, so changing this count does not affect
                    ' DAUS or DNOM here.
                    lCONCEPTOS("DDESC").Total = lrows
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type X rows for the worker in gdtDESCANSOSANTI into concept DIASX, writing only
    ''' Total.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR = mTRABAJADOR
            Dim lCONCEPTOS = mCONCEPTOS
            Dim lPERIODO = mPERIODO

            Dim lrows As Integer = 0

            If lCONCEPTOS("DIASX").Capturado Then
                lCONCEPTOS("DIASX").Total = lCONCEPTOS("DIASX").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim lFILTRO As String
                    Dim lFECHA_INI As Date
                    Dim lFECHA_FIN As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        lFECHA_INI = lPERIODO.FechaCorteInicial
                        lFECHA_FIN = lPERIODO.FechaCorteFinal
                    Else
                        lFECHA_INI = lPERIODO.FechaInicial
                        lFECHA_FIN = lPERIODO.FechaFinal
                    End If

                    If (lTRABAJADOR.FechaUltimoMov >= lFECHA_INI) And (lTRABAJADOR.FechaUltimoMov <= lFECHA_FIN) Then
                        lFECHA_INI = lTRABAJADOR.FechaUltimoMov
                    End If

                    ' This filter has no date condition, so every X row the table holds for the
                    ' worker is counted, whatever the period window.
                    lFILTRO = "(CLAVE_TRABAJADOR='" & lTRABAJADOR.Clave.Trim & "') and " &
                              "(CLAVE_AUSENTISMO ='X')"

                    lrows = gdtDESCANSOSANTI.Select(lFILTRO).Length
                    lCONCEPTOS("DIASX").Total = lrows
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts vacation days into concept DVAC from two tables. This method does not check
    ''' PagoVigencia, so it writes DVAC under either setting.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR = mTRABAJADOR
            Dim lCONCEPTOS = mCONCEPTOS
            Dim lPERIODO = mPERIODO

            Dim lrows As Integer = 0
            Dim lrows1 As Integer = 0

            If lCONCEPTOS("DVAC").Capturado Then
                lCONCEPTOS("DVAC").Total = lCONCEPTOS("DVAC").Cap1
            Else
                Dim lFECHA_INI As Date
                Dim lFECHA_FIN As Date
                Dim lFILTRO As String
                Dim lFILTRO1 As String

                ' Vacation days use their own cut-off setting, TipoCorteVacaciones, and the last
                ' movement can still move the start forward.
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    lFECHA_INI = lPERIODO.FechaCorteInicial
                    lFECHA_FIN = lPERIODO.FechaCorteFinal
                Else
                    lFECHA_INI = lPERIODO.FechaInicial
                    lFECHA_FIN = lPERIODO.FechaFinal
                End If

                If (lTRABAJADOR.FechaUltimoMov >= lFECHA_INI) And (lTRABAJADOR.FechaUltimoMov <= lFECHA_FIN) Then
                    lFECHA_INI = lTRABAJADOR.FechaUltimoMov
                End If

                lFILTRO = "(CLAVE_TRABAJADOR = '" & lTRABAJADOR.Clave.Trim & "') and " & "(fecha >= '" & Format(lFECHA_INI, "dd/MM/yyyy") & "' and fecha <='" & Format(lFECHA_FIN, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"

                ' Cap1 holds the V rows in gdtVACACIONES that fall inside the window.
                lrows = gdtVACACIONES.Select(lFILTRO).Length

                ' The gdtVACACIONESANTI filter has no date condition, so every V row the table
                ' holds for the worker counts toward Cap2.
                lFILTRO1 = "(CLAVE_TRABAJADOR = '" & lTRABAJADOR.Clave.Trim & "') and (CLAVE_AUSENTISMO ='V')"

                lrows1 = gdtVACACIONESANTI.Select(lFILTRO1).Length

                ' Total adds both counts. For example, 3 rows inside the window plus 2 rows in
                ' gdtVACACIONESANTI give a Total of 5. DNOM subtracts only Cap1, here 3.
                lCONCEPTOS("DVAC").Cap1 = lrows
                lCONCEPTOS("DVAC").Cap2 = lrows1
                lCONCEPTOS("DVAC").Total = lrows + lrows1
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives the worker's payable days into DNOM from days worked, the absence concepts and
    ''' vacation days. It must run after every counter it reads, and its failures are rethrown to
    ''' the caller.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' lTRABAJADOR is declared outside the Try so the Catch block can include the worker key in
        ' its message.
        Dim lTRABAJADOR As CLS_TRABAJADORc = Nothing
        Dim lPERIODO As CLS_PERIODO
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim ldblDIAS_BASE As Double = 0
        Dim ldblDIAS_DED1 As Double = 0
        Dim ldblDIAS_PER As Double = 0

        Try
            lTRABAJADOR = mTRABAJADOR
            lPERIODO = mPERIODO
            lCONCEPTOS = mCONCEPTOS

            Dim lFECHA_INI As Date
            Dim lFECHA_FIN As Date
            Dim lFILTRO_VP As String
            Dim lrowsVP As Integer = 0

            ' This window follows the vacation cut-off setting and the last-movement adjustment,
            ' the same as in DVAC.
            If gPARAMS02.TipoCorteVacaciones = "A" Then
                lFECHA_INI = lPERIODO.FechaCorteInicial
                lFECHA_FIN = lPERIODO.FechaCorteFinal
            Else
                lFECHA_INI = lPERIODO.FechaInicial
                lFECHA_FIN = lPERIODO.FechaFinal
            End If

            If (lTRABAJADOR.FechaUltimoMov >= lFECHA_INI) And (lTRABAJADOR.FechaUltimoMov <= lFECHA_FIN) Then
                lFECHA_INI = lTRABAJADOR.FechaUltimoMov
            End If

            lFILTRO_VP = "(CLAVE_TRABAJADOR = '" & lTRABAJADOR.Clave.Trim & "') and " &
                         "(fecha >= '" & Format(lFECHA_INI, "dd/MM/yyyy") & "' and fecha <='" & Format(lFECHA_FIN, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"

            ' lrowsVP counts V rows in gdtVACACIONESPERANT that fall inside the window. It is
            ' computed before the capture check, but only the calculated paths subtract it.
            lrowsVP = gdtVACACIONESPERANT.Select(lFILTRO_VP).Length


            ' A captured DNOM sets both DNOM.Total and DVIG.Total to DNOM.Cap1, and everything
            ' below is skipped.
            If lCONCEPTOS("DNOM").Capturado Then
                lCONCEPTOS("DNOM").Total = lCONCEPTOS("DNOM").Cap1
                lCONCEPTOS("DVIG").Total = lCONCEPTOS("DNOM").Cap1
            Else
                ' With PagoVigencia "SI", the result is DiasTrabajados minus DVAC.Cap1, plus SEPD,
                ' minus lrowsVP. The two deduction variables are still 0 at this point. For
                ' example, 15 worked days, 3 vacation days, SEPD 1 and lrowsVP 2 give 15 − 3 + 1 −
                ' 2 = 11.
                If gPARAMS02.PagoVigencia = "SI" Then
                    lCONCEPTOS("DNOM").Total = lTRABAJADOR.DiasTrabajados - lCONCEPTOS("DVAC").Cap1
                    ldblDIAS_BASE = lCONCEPTOS("DNOM").Total
                    lCONCEPTOS("DNOM").Total = ldblDIAS_BASE - (ldblDIAS_DED1 + ldblDIAS_PER) + lCONCEPTOS("SEPD").Total

                    lCONCEPTOS("DNOM").Total -= lrowsVP
                Else
                    ' For a category starting with "S" whose DVIG.Total exceeds 6, the base is 6
                    ' plus SEPD. Otherwise, the base is DiasTrabajados plus SEPD.
                    If (Mid(lPERIODO.Categoria, 1, 1) = "S") And (lCONCEPTOS("DVIG").Total > 6) Then
                        ldblDIAS_BASE = 6 + lCONCEPTOS("SEPD").Total
                    Else
                        ldblDIAS_BASE = lTRABAJADOR.DiasTrabajados + lCONCEPTOS("SEPD").Total
                    End If

                    ' DVAC.Cap1, DIASC.Total and DIASZ.Total are subtracted from the base.
                    ldblDIAS_DED1 = lCONCEPTOS("DVAC").Cap1 + lCONCEPTOS("DIASC").Total + lCONCEPTOS("DIASZ").Total
                    ldblDIAS_PER = lCONCEPTOS("DIASF").Total + lCONCEPTOS("DINCAP").Total + lCONCEPTOS("DIASM").Total + lCONCEPTOS("DIAST").Total + lCONCEPTOS("DIASO").Total + lCONCEPTOS("DIASP").Total + lCONCEPTOS("DIASR").Total + lCONCEPTOS("DIASS").Total + lCONCEPTOS("DIASU").Total

                    ' For example, in an S period with DVIG 7, SEPD 0, DVAC.Cap1 1, DIASC 1 and
                    ' DIASZ 0, the result is 6 − 2 = 4.
                    lCONCEPTOS("DNOM").Total = ldblDIAS_BASE - ldblDIAS_DED1

                    ' The six-day cap is applied again after the deduction, and the result is then
                    ' raised to a minimum of 0.
                    If (Mid(lPERIODO.Categoria, 1, 1) = "S") And (lCONCEPTOS("DNOM").Total > 6) Then
                        lCONCEPTOS("DNOM").Total = 6
                    End If

                    If (lCONCEPTOS("DNOM").Total < 0) Then lCONCEPTOS("DNOM").Total = 0

                    ' Totals are copied into Cap1 for the absence concepts, so the DAUS sums below
                    ' give the same figure whether they read Cap1 or Total.
                    lCONCEPTOS("DIASF").Cap1 = lCONCEPTOS("DIASF").Total
                    lCONCEPTOS("DINCAP").Cap1 = lCONCEPTOS("DINCAP").Total
                    lCONCEPTOS("DIASM").Cap1 = lCONCEPTOS("DIASM").Total
                    lCONCEPTOS("DIAST").Cap1 = lCONCEPTOS("DIAST").Total
                    lCONCEPTOS("DIASO").Cap1 = lCONCEPTOS("DIASO").Total
                    lCONCEPTOS("DIASP").Cap1 = lCONCEPTOS("DIASP").Total
                    lCONCEPTOS("DIASR").Cap1 = lCONCEPTOS("DIASR").Total
                    lCONCEPTOS("DIASS").Cap1 = lCONCEPTOS("DIASS").Total
                    lCONCEPTOS("DIASU").Cap1 = lCONCEPTOS("DIASU").Total
                    lCONCEPTOS("DIASZ").Cap1 = lCONCEPTOS("DIASZ").Total

                    ' DAUS is recomputed here with the same formula as c_DAUS_DiasDeAusentismos,
                    ' so that it matches the Cap1 values just copied.
                    lCONCEPTOS("DAUS").Cap1 =
                    lCONCEPTOS("DIASF").Cap1 + lCONCEPTOS("DIASO").Cap1 + lCONCEPTOS("DIASP").Cap1 +
                    lCONCEPTOS("DIASR").Cap1 + lCONCEPTOS("DIASS").Cap1 +
                    lCONCEPTOS("DIASJ").Cap1 + lCONCEPTOS("DIASU").Cap1

                    lCONCEPTOS("DAUS").Total =
                        lCONCEPTOS("DIASF").Total + lCONCEPTOS("DIASO").Total +
                        lCONCEPTOS("DIASP").Total + lCONCEPTOS("DIASR").Total +
                        lCONCEPTOS("DIASS").Total +
                        lCONCEPTOS("DIASJ").Total + lCONCEPTOS("DIASU").Total

                    ' When DVIG is captured under PagoVigencia "NO", DVIG.Total replaces the days
                    ' calculated above, and only lrowsVP is still subtracted from it.
                    If (gPARAMS02.PagoVigencia = "NO" AndAlso lCONCEPTOS("DVIG").Capturado) Then
                        lCONCEPTOS("DNOM").Total = lCONCEPTOS("DVIG").Total
                    End If

                    lCONCEPTOS("DNOM").Total -= lrowsVP
                End If

                ' This minimum of 0 is needed because subtracting lrowsVP, or the DVIG
                ' replacement, can push the result below zero after the earlier floor. It also
                ' applies to the "SI" path.
                If (lCONCEPTOS("DNOM").Total < 0) Then lCONCEPTOS("DNOM").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & lTRABAJADOR.Clave.Trim & "): " & ex.Message)
            ' Unlike the counters, this method rethrows after showing the message, so the caller
            ' sees the failure.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Adds the listed welfare concepts into concept 49, then fills EX49 with the exempt amount,
    ''' limited by a daily wage figure times the payable days.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' DNOM and DPEND are added, and CInt rounds halves to the nearest even number. For
            ' example, 10.5 becomes 10, and 11.5 becomes 12.
            Dim lint_DIAS As Integer = CInt(lCONCEPTOS("DNOM").Total + lCONCEPTOS("DPEND").Total)
            Dim lFACTOR As String

            ' AplicaUma "SI" selects UMA_Diario as the daily figure; any other value selects
            ' SalarioMinimoDf. The product is truncated toward zero, so a figure of 100.5 over 7
            ' days gives 703.
            Dim lLIMITE As Double = ToDouble(Decimal.Truncate(CDec(CDbl(IIf(lCONCEPTOS("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * lint_DIAS)))

            ' Every concept whose key appears as a whole entry in ConceptosPrevisionSocial, and
            ' whose type is "P", adds its Total to concept 49. So the list must separate keys
            ' with commas and end with one.
            For Each lCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' Wrapping the key in commas keeps a key such as "4" from matching inside "45".
                lFACTOR = "," & lCONCEPTO.Clave.Trim & ","

                ' Spaces are removed and a leading comma is added to the list, so the first key
                ' matches too. A non-zero InStr position combined with And on a True type check
                ' counts as a match.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), lFACTOR) And (lCONCEPTO.TipoConcepto.Trim = "P") Then
                    ' Concept 49 is not reset before the loop, so the additions build on whatever
                    ' Total it already holds.
                    lCONCEPTOS("49").Total += lCONCEPTO.Total
                End If
            Next

            ' EX49 is the welfare total, limited to lLIMITE, plus the exempt part of concept 45,
            ' so concept 45 must already be calculated.
            lCONCEPTOS("EX49").Total = IIf(lCONCEPTOS("49").Total > lLIMITE, lLIMITE, lCONCEPTOS("49").Total) + lCONCEPTOS("45").Exento

        Catch ex As Exception
            ' Failures are shown and swallowed, so concept 49 or EX49 can be left partly updated.
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
#End Region
End Class
