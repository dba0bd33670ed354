' Computes day-count and total concepts for one worker in one payroll period, writing each result
' into the concept collection's Total and sometimes Cap1. Each function that checks Capturado
' first keeps a hand-entered value by copying Cap1 into Total. Otherwise, most functions count
' rows in the shared tables gdtFALTAS, gdtAUSENTISMOSc, gdtVACACIONES or the worker's own absence
' table, filtered by worker key, a date window and a type code. DAUS, DVIG, DNOM, SEPD, 49 and
' EXEN instead combine totals that other functions have already stored, so their results depend on
' those functions having run first. SEPD also rescales the absence totals in place.
Imports System.Data.OleDb
Imports System.Windows.Forms

Imports LORVAVEX.Data
Imports LORVAVEX.BO
Imports CONSTANTES = LORVAVEX.ESPIRIT.CALCULO.CONSTANTES

Partial Public Class CLS_DISENO
    Implements I_FORMULARIO


    '===================================================
    '------DIASR
    '===================================================
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts this worker's rows in gdtFALTAS whose tipo is 'R' inside the absence window and
        ' stores the count in both Cap1 and Total of DIASR. A captured DIASR keeps its Cap1. When
        ' PagoVigencia is anything other than "NO", nothing is written and DIASR keeps the values
        ' it already had.
        Try
            ' Filter text for DataTable.Select: {0} is the worker key, {1} and {2} are the window
            ' bounds, and {3} is the type code. Every value is placed inside single quotes.
            Const c_SQL_SELECT As String = "" & _
                                "(cve146='{0}') and " & _
                                "(fha194>='{1}' and " & _
                                "fha194<='{2}') and " & _
                                "(tipo ='{3}')"

            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cPERIODO As CLS_PERIODO = mPERIODO

            Dim strSql As String
            Dim rsQUERY As DataRow()
            Dim total As Integer = 0
            Dim fechainicio As Date, fechafinal As Date

            ' Capturado marks a value entered by hand. Its Cap1 then becomes the total and no
            ' counting is done.
            If cCONCEPTOS("DIASR").Capturado Then
                cCONCEPTOS("DIASR").Total = cCONCEPTOS("DIASR").Cap1
            Else
                If (gPARAMS02.PagoVigencia = "NO") Then
                    ' A TipoCorteAusentismo of "A" takes the period's cut-off dates. Any other
                    ' value uses the period's own start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fechainicio = cPERIODO.FechaCorteInicial
                        fechafinal = cPERIODO.FechaCorteFinal
                    Else
                        fechainicio = cPERIODO.FechaInicial
                        fechafinal = cPERIODO.FechaFinal
                    End If

                    ' A last movement inside the window moves the start forward. Example: with a
                    ' window of 01/03 to 15/03 and FechaUltimoMov 10/03, days are counted from
                    ' 10/03 to 15/03. A movement before 01/03 leaves the window unchanged.
                    If (cTRABAJADOR.FechaUltimoMov >= fechainicio And _
                        cTRABAJADOR.FechaUltimoMov <= fechafinal) Then
                        fechainicio = cTRABAJADOR.FechaUltimoMov
                    End If

                    ' Single quotes in the key are doubled so the key stays one string literal in
                    ' the Select expression. For example, a key O'R becomes 'O''R'.
                    strSql = String.Format(c_SQL_SELECT, cTRABAJADOR.Clave.Trim.Replace("'", "''"),
                                        Format(fechainicio, "dd/MM/yyyy"),
                                        Format(fechafinal, "dd/MM/yyyy"),
                                        "R")

                    rsQUERY = gdtFALTAS.Select(strSql)
                    ' Every matching row adds one day, so two rows for the same date count as two.
                    total = rsQUERY.Length

                    ' Example: eight matching rows for a worker with ClaveTipoNomina "1" are
                    ' stored as 6. For any other payroll type the count of eight stays.
                    If (cTRABAJADOR.ClaveTipoNomina.Trim = "1" And total > 6) Then
                        total = 6
                    End If

                    ' Cap1 is written as well as Total, so c_DAUS, which sums Cap1 values, sees
                    ' the counted days.
                    cCONCEPTOS("DIASR").Cap1 = total
                    cCONCEPTOS("DIASR").Total = total
                End If
            End If

        Catch Ex As Exception
            ' The error is shown and not rethrown. Concept values written before the failure stay
            ' in the collection.
            MessageBox.Show("c_DIASR_DiasRetardo : " & Ex.Message)
        End Try
    End Function

    '===================================================
    '------DIASS
    '===================================================
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Works the same way as c_DIASR_DiasRetardo but counts tipo 'S' rows of gdtFALTAS into
        ' DIASS. It uses the same window rules, the same cap of 6 for ClaveTipoNomina "1", and the
        ' same writes to Cap1 and Total.
        Try
            Const c_SQL_SELECT As String = "" & _
                                "(cve146='{0}') and " & _
                                "(fha194>='{1}' and " & _
                                "fha194<='{2}') and " & _
                                "(tipo ='{3}')"

            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cPERIODO As CLS_PERIODO = mPERIODO

            Dim strSql As String
            Dim rsQUERY As DataRow()
            Dim total As Integer = 0
            Dim fechainicio As Date, fechafinal As Date

            If cCONCEPTOS("DIASS").Capturado Then
                cCONCEPTOS("DIASS").Total = cCONCEPTOS("DIASS").Cap1
            Else
                If (gPARAMS02.PagoVigencia = "NO") Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fechainicio = cPERIODO.FechaCorteInicial
                        fechafinal = cPERIODO.FechaCorteFinal
                    Else
                        fechainicio = cPERIODO.FechaInicial
                        fechafinal = cPERIODO.FechaFinal
                    End If

                    ' The same forward shift of the window start applies when FechaUltimoMov falls
                    ' inside the window.
                    If (cTRABAJADOR.FechaUltimoMov >= fechainicio And cTRABAJADOR.FechaUltimoMov <= fechafinal) Then
                        fechainicio = cTRABAJADOR.FechaUltimoMov
                    End If

                    strSql = String.Format(c_SQL_SELECT, cTRABAJADOR.Clave.Trim.Replace("'", "''"),
                                            Format(fechainicio, "dd/MM/yyyy"),
                                            Format(fechafinal, "dd/MM/yyyy"),
                                            "S")

                    rsQUERY = gdtFALTAS.Select(strSql)
                    total = rsQUERY.Length

                    ' Example: nine 'S' rows for payroll type "1" are stored as 6.
                    If (cTRABAJADOR.ClaveTipoNomina.Trim = "1" And total > 6) Then
                        total = 6
                    End If

                    cCONCEPTOS("DIASS").Cap1 = total
                    cCONCEPTOS("DIASS").Total = total
                End If
            End If

        Catch Ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido : " & Ex.Message)
        End Try
    End Function

    '======================================================================================
    '   DAUS   Dias de ausentismos
    '======================================================================================
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Adds the Cap1 values and the Total values of DIASF, DIASO, DIASP, DIASR and DIASS into
        ' DAUS, but only when PagoVigencia is "NO". There is no Capturado check, so any value
        ' already in DAUS is overwritten. The sums use whatever the five concepts hold at call
        ' time.
        Try
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cPERIODO As CLS_PERIODO = mPERIODO

            Dim fechainicio As Date, fechafinal As Date


            If (gPARAMS02.PagoVigencia = "NO") Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fechainicio = cPERIODO.FechaCorteInicial
                    fechafinal = cPERIODO.FechaCorteFinal
                Else
                    fechainicio = cPERIODO.FechaInicial
                    fechafinal = cPERIODO.FechaFinal
                End If

                If (cTRABAJADOR.FechaUltimoMov >= fechainicio And cTRABAJADOR.FechaUltimoMov <= fechafinal) Then
                    fechainicio = cTRABAJADOR.FechaUltimoMov
                End If

                ' Example: Cap1 values of DIASF 1, DIASO 0, DIASP 0, DIASR 2 and DIASS 1 give a
                ' DAUS Cap1 of 4. Cap1 and Total are summed separately and can end up different.
                cCONCEPTOS("DAUS").Cap1 = cCONCEPTOS("DIASF").Cap1 +
                                          cCONCEPTOS("DIASO").Cap1 +
                                          cCONCEPTOS("DIASP").Cap1 +
                                          cCONCEPTOS("DIASR").Cap1 +
                                          cCONCEPTOS("DIASS").Cap1

                cCONCEPTOS("DAUS").Total = cCONCEPTOS("DIASF").Total +
                                           cCONCEPTOS("DIASO").Total +
                                           cCONCEPTOS("DIASP").Total +
                                           cCONCEPTOS("DIASR").Total +
                                           cCONCEPTOS("DIASS").Total
            End If

        Catch Ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos : " & Ex.Message)
        End Try
    End Function

    '======================================================================================
    '   DPE  Dias de permiso Especial
    '======================================================================================
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim cTRABAJADOR As CLS_TRABAJADORc
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim cPERIODO As CLS_PERIODO
        Dim rsAusento As System.Data.DataTable
        Dim strSql As String
        Dim total As Integer = 0

        ' Counts the worker's 'PE' rows from GetAusentismos between the period's start and end
        ' dates and writes the count to DPE's Total only. This window ignores the cut-off setting,
        ' FechaUltimoMov and PagoVigencia.
        Try
            cTRABAJADOR = mTRABAJADOR
            cCONCEPTOS = mCONCEPTOS
            cPERIODO = mPERIODO
            '------------------------------------------------
            'Obtener los permisos especiales
            '------------------------------------------------
            If cCONCEPTOS("DPE").Capturado Then
                cCONCEPTOS("DPE").Total = cCONCEPTOS("DPE").Cap1
            Else
                rsAusento = cTRABAJADOR.GetAusentismos
                ' When the worker has no absence table, total stays 0, so DPE becomes 0.
                If Not rsAusento Is Nothing Then
                    ' The dates are written as #MM/dd/yyyy# literals, which DataTable expressions
                    ' read as dates month first. Both bounds are inclusive.
                    strSql = "(fecha_ausentismo>=#" & Format(cPERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND " _
                        & "(fecha_ausentismo<=#" & Format(cPERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND " _
                        & "(tipo_ausentismo IN ('PE'))"

                    total = rsAusento.Select(strSql).Length
                End If
                cCONCEPTOS("DPE").Total = total

            End If

        Catch Ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial : " & Ex.Message)
        End Try
    End Function
    '===================================================
    '------DIASC--
    '===================================================
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts tipo 'C' rows of gdtAUSENTISMOSc for the worker in the absence window into
        ' DIASC's Total. Unlike DIASR and DIASS, there is no cap of 6 and Cap1 is not written.
        Try
            Const c_SQL_SELECT As String = "" & _
                                "(cve146='{0}') and " & _
                                "(fha194>='{1}' and " & _
                                "fha194<='{2}') and " & _
                                "(tipo ='{3}')"

            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cPERIODO As CLS_PERIODO = mPERIODO

            Dim strSql As String
            Dim rsQUERY As DataRow()
            Dim total As Integer = 0
            Dim fechainicio As Date, fechafinal As Date

            If cCONCEPTOS("DIASC").Capturado Then
                cCONCEPTOS("DIASC").Total = cCONCEPTOS("DIASC").Cap1
            Else
                If (gPARAMS02.PagoVigencia = "NO") Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fechainicio = cPERIODO.FechaCorteInicial
                        fechafinal = cPERIODO.FechaCorteFinal
                    Else
                        fechainicio = cPERIODO.FechaInicial
                        fechafinal = cPERIODO.FechaFinal
                    End If

                    If (cTRABAJADOR.FechaUltimoMov >= fechainicio And cTRABAJADOR.FechaUltimoMov <= fechafinal) Then
                        fechainicio = cTRABAJADOR.FechaUltimoMov
                    End If

                    strSql = String.Format(c_SQL_SELECT, cTRABAJADOR.Clave.Trim.Replace("'", "''"),
                                        Format(fechainicio, "dd/MM/yyyy"),
                                        Format(fechafinal, "dd/MM/yyyy"),
                                        "C")

                    ' The filter has the same column names as the gdtFALTAS queries but runs
                    ' against gdtAUSENTISMOSc.
                    rsQUERY = gdtAUSENTISMOSc.Select(strSql)
                    total = rsQUERY.Length

                    cCONCEPTOS("DIASC").Total = total
                End If
            End If

        Catch Ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo : " & Ex.Message)
        End Try
    End Function

    '===================================================
    '------DDESC
    '===================================================
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts tipo 'D' rows of gdtAUSENTISMOSc for the worker into DDESC's Total. It uses the
        ' same window rules as DIASC, with no cap and no Cap1 write.
        Try
            Const c_SQL_SELECT As String = "" & _
                                "(cve146='{0}') and " & _
                                "(fha194>='{1}' and " & _
                                "fha194<='{2}') and " & _
                                "(tipo ='{3}')"
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cPERIODO As CLS_PERIODO = mPERIODO

            Dim strSql As String
            Dim rsQUERY As DataRow()
            Dim total As Integer = 0
            Dim fechainicio As Date, fechafinal As Date

            If cCONCEPTOS("DDESC").Capturado Then
                cCONCEPTOS("DDESC").Total = cCONCEPTOS("DDESC").Cap1
            Else
                If (gPARAMS02.PagoVigencia = "NO") Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fechainicio = cPERIODO.FechaCorteInicial
                        fechafinal = cPERIODO.FechaCorteFinal
                    Else
                        fechainicio = cPERIODO.FechaInicial
                        fechafinal = cPERIODO.FechaFinal
                    End If

                    ' The window start moves to FechaUltimoMov when that date is inside the
                    ' window.
                    If (cTRABAJADOR.FechaUltimoMov >= fechainicio And cTRABAJADOR.FechaUltimoMov <= fechafinal) Then
                        fechainicio = cTRABAJADOR.FechaUltimoMov
                    End If

                    strSql = String.Format(c_SQL_SELECT, cTRABAJADOR.Clave.Trim.Replace("'", "''"),
                                        Format(fechainicio, "dd/MM/yyyy"),
                                        Format(fechafinal, "dd/MM/yyyy"),
                                        "D")

                    rsQUERY = gdtAUSENTISMOSc.Select(strSql)
                    total = rsQUERY.Length

                    cCONCEPTOS("DDESC").Total = total
                End If
            End If

        Catch Ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso : " & Ex.Message)
        End Try
    End Function

    '===================================================
    '------DIASX--
    '===================================================
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts tipo 'X' rows of gdtAUSENTISMOSc for the worker into DIASX's Total. It follows
        ' the same window rules and PagoVigencia "NO" condition as DIASC.
        Try
            Const c_SQL_SELECT As String = "" & _
                                "(cve146='{0}') and " & _
                                "(fha194>='{1}' and " & _
                                "fha194<='{2}') and " & _
                                "(tipo ='{3}')"

            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cPERIODO As CLS_PERIODO = mPERIODO

            Dim strSql As String
            Dim rsQUERY As DataRow()
            Dim total As Integer = 0
            Dim fechainicio As Date, fechafinal As Date

            If cCONCEPTOS("DIASX").Capturado Then
                cCONCEPTOS("DIASX").Total = cCONCEPTOS("DIASX").Cap1
            Else
                If (gPARAMS02.PagoVigencia = "NO") Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fechainicio = cPERIODO.FechaCorteInicial
                        fechafinal = cPERIODO.FechaCorteFinal
                    Else
                        fechainicio = cPERIODO.FechaInicial
                        fechafinal = cPERIODO.FechaFinal
                    End If

                    If (cTRABAJADOR.FechaUltimoMov >= fechainicio And cTRABAJADOR.FechaUltimoMov <= fechafinal) Then
                        fechainicio = cTRABAJADOR.FechaUltimoMov
                    End If

                    strSql = String.Format(c_SQL_SELECT, cTRABAJADOR.Clave.Trim.Replace("'", "''"),
                                        Format(fechainicio, "dd/MM/yyyy"),
                                        Format(fechafinal, "dd/MM/yyyy"),
                                        "X")

                    ' Each matching row counts as one day. No upper limit is applied.
                    rsQUERY = gdtAUSENTISMOSc.Select(strSql)
                    total = rsQUERY.Length

                    cCONCEPTOS("DIASX").Total = total
                End If
            End If

        Catch Ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones : " & Ex.Message)
        End Try
    End Function
    '===================================================
    '------DVAC
    '===================================================
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts rows of gdtVACACIONES with CLAVE_AUSENTISMO 'V' for the worker into DVAC's Total.
        ' This runs whatever PagoVigencia holds. The window follows TipoCorteVacaciones rather
        ' than TipoCorteAusentismo.
        Try
            Const c_SQL_SELECT As String = "" & _
                                "(CLAVE_TRABAJADOR='{0}') and " & _
                                "(FECHA>='{1}' and " & _
                                "FECHA<='{2}') and " & _
                                "(CLAVE_AUSENTISMO ='{3}')"

            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cPERIODO As CLS_PERIODO = mPERIODO

            Dim strSql As String
            Dim rsQUERY As DataRow()
            Dim total As Integer = 0
            Dim fechainicio As Date, fechafinal As Date

            If cCONCEPTOS("DVAC").Capturado Then
                cCONCEPTOS("DVAC").Total = cCONCEPTOS("DVAC").Cap1
            Else
                ' A TipoCorteVacaciones of "A" takes the cut-off dates. Any other value uses the
                ' period's start and end dates.
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    fechainicio = cPERIODO.FechaCorteInicial
                    fechafinal = cPERIODO.FechaCorteFinal
                Else
                    fechainicio = cPERIODO.FechaInicial
                    fechafinal = cPERIODO.FechaFinal
                End If

                ' As in the absence counts, a FechaUltimoMov inside the window becomes the new
                ' start date.
                If (cTRABAJADOR.FechaUltimoMov >= fechainicio And cTRABAJADOR.FechaUltimoMov <= fechafinal) Then
                    fechainicio = cTRABAJADOR.FechaUltimoMov
                End If
                strSql = String.Format(c_SQL_SELECT, cTRABAJADOR.Clave.Trim.Replace("'", "''"),
                                    Format(fechainicio, "dd/MM/yyyy"),
                                    Format(fechafinal, "dd/MM/yyyy"),
                                    "V")

                rsQUERY = gdtVACACIONES.Select(strSql)
                total = rsQUERY.Length
                cCONCEPTOS("DVAC").Total = total
            End If

        Catch Ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones : " & Ex.Message)
        End Try
    End Function
    '======================================================================================
    '   DVIG  Dias que tuvo vigencia de pago
    '======================================================================================
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cTRABAJADOR As CLS_TRABAJADORc
        Dim cPERIODO As CLS_PERIODO
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim diasDescontados As Double = 0
        Dim diasfaltas As Double = 0

        ' Derives DVIG from the worker's DiasTrabajados minus vacation-type days. It reads the
        ' DVAC, DIASC and DPXP totals stored earlier.
        Try
            cTRABAJADOR = mTRABAJADOR
            cPERIODO = mPERIODO
            cCONCEPTOS = mCONCEPTOS

            If cCONCEPTOS("DVIG").Capturado Then
                cCONCEPTOS("DVIG").Total = cCONCEPTOS("DVIG").Cap1
            Else
                ' Example: 15 worked days with DVAC 3, DIASC 1 and DPXP 0 give a DVIG of 11.
                diasDescontados = cCONCEPTOS("DVAC").Total +
                                  cCONCEPTOS("DIASC").Total +
                                  cCONCEPTOS("DPXP").Total

                ' diasfaltas is used only for the fortnight rule below and is not subtracted from
                ' DVIG.
                diasfaltas = cCONCEPTOS("DIASF").Total +
                             cCONCEPTOS("DIASO").Total +
                             cCONCEPTOS("DIASP").Total +
                             cCONCEPTOS("DIASR").Total +
                             cCONCEPTOS("DIASS").Total

                cCONCEPTOS("DVIG").Total = cTRABAJADOR.DiasTrabajados - diasDescontados

                If gPARAMS02.PagoVigencia = "NO" Then
                    ' When PagoVigencia is "NO" and Categoria starts with "Q", five absence totals
                    ' summing to 15 or more set DVIG to exactly 15, replacing the subtraction.
                    ' Example: DIASF 10 plus DIASR 5 gives 15 whatever DVAC holds.
                    If Mid(cPERIODO.Categoria, 1, 1) = "Q" And diasfaltas >= 15 Then
                        cCONCEPTOS("DVIG").Total = 15
                    End If
                End If

                ' A negative result, such as 2 worked days less 3 vacation days, is stored as 0.
                If cCONCEPTOS("DVIG").Total < 0 Then
                    cCONCEPTOS("DVIG").Total = 0
                End If

            End If

        Catch Ex As Exception
            ' The worker key is added to the message so the failing worker can be identified.
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & cTRABAJADOR.Clave.Trim & "): " & Ex.Message)
        End Try
    End Function

    '===================================================
    '------DVIG
    '===================================================
    Public Overridable Function c_DVIG_DiasTrabajadosContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Sets DVIG directly to DiasTrabajados, with no deductions, no fortnight rule and no lower
        ' bound, unless DVIG is captured.
        Try
            Dim thisCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("DVIG")

            If thisCONCEPTO.Capturado Then
                thisCONCEPTO.Total = thisCONCEPTO.Cap1
            Else
                Dim Total As Double
                Total = mTRABAJADOR.DiasTrabajados
                thisCONCEPTO.Total = Total
            End If

        Catch Ex As Exception
            MessageBox.Show("c_DVIG_DiasTrabajadosContingencia : " & Ex.Message)
        End Try
    End Function
    '======================================================================================
    '   DNOM  Dias de Nomina
    '======================================================================================
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cTRABAJADOR As CLS_TRABAJADORc
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim dias_x_vacaciones As Double = 0
        Dim dias_falta As Double = 0
        Dim dias_trabajados As Double = 0


        ' Computes payroll days (DNOM). It uses the DVIG, SEPD and absence totals already in the
        ' collection, so those must be set before this call.
        Try
            cTRABAJADOR = mTRABAJADOR
            cCONCEPTOS = mCONCEPTOS

            ' A captured DNOM also forces DVIG's Total to the same value.
            If cCONCEPTOS("DNOM").Capturado Then
                cCONCEPTOS("DNOM").Total = cCONCEPTOS("DNOM").Cap1
                cCONCEPTOS("DVIG").Total = cCONCEPTOS("DNOM").Cap1
            Else
                'Si la Vigencia es capturada
                If cCONCEPTOS("DVIG").Capturado Then
                    ' DVIG's Total equals its Cap1 here only if one of the DVIG functions has
                    ' already run.
                    cCONCEPTOS("DNOM").Total = cCONCEPTOS("DVIG").Total
                Else
                    'Dias de Nomina
                    If (gPARAMS02.PagoVigencia = "SI") Then
                        ' Only the exact value "SI" takes this path. Any other PagoVigencia,
                        ' including "NO", takes the else path. Example: 15 worked days, DVAC 2 and
                        ' SEPD 2.5 give 15.5. Here dias_x_vacaciones and dias_falta are still 0,
                        ' so the middle term subtracts nothing.
                        cCONCEPTOS("DNOM").Total = cTRABAJADOR.DiasTrabajados - cCONCEPTOS("DVAC").Total
                        dias_trabajados = cCONCEPTOS("DNOM").Total
                        cCONCEPTOS("DNOM").Total = dias_trabajados -
                                                  (dias_x_vacaciones + dias_falta) +
                                                  cCONCEPTOS("SEPD").Total
                    Else
                        'Los dias trabajados se incrementan con el septimo dia
                        dias_trabajados = cTRABAJADOR.DiasTrabajados + cCONCEPTOS("SEPD").Total
                        ' Example: 6 worked days plus SEPD 1 make 7. DVAC 1 and DIASC 0 leave 6. A
                        ' DIASF of 2 then leaves 4 after DAUS is taken off below.
                        dias_x_vacaciones = cCONCEPTOS("DVAC").Total + cCONCEPTOS("DIASC").Total
                        dias_falta = cCONCEPTOS("DIASF").Total + cCONCEPTOS("DINCAP").Total +
                                     cCONCEPTOS("DIASM").Total + cCONCEPTOS("DIAST").Total +
                                     cCONCEPTOS("DIASO").Total + cCONCEPTOS("DIASP").Total +
                                     cCONCEPTOS("DIASR").Total + cCONCEPTOS("DIASS").Total

                        cCONCEPTOS("DNOM").Total = dias_trabajados - dias_x_vacaciones
                        ' This first floor is applied before absences are subtracted. The floor
                        ' after the branches catches results that go negative after the DAUS
                        ' deduction, for example 7 less 9 absence days.
                        If cCONCEPTOS("DNOM").Total < 0 Then
                            cCONCEPTOS("DNOM").Total = 0
                        End If

                        ' The current totals overwrite Cap1 for all eight absence concepts. Cap1
                        ' values set earlier, such as the capped DIASR count, are replaced with
                        ' the totals as they stand now.
                        cCONCEPTOS("DIASF").Cap1 = cCONCEPTOS("DIASF").Total
                        cCONCEPTOS("DINCAP").Cap1 = cCONCEPTOS("DINCAP").Total
                        cCONCEPTOS("DIASM").Cap1 = cCONCEPTOS("DIASM").Total
                        cCONCEPTOS("DIAST").Cap1 = cCONCEPTOS("DIAST").Total
                        cCONCEPTOS("DIASO").Cap1 = cCONCEPTOS("DIASO").Total
                        cCONCEPTOS("DIASP").Cap1 = cCONCEPTOS("DIASP").Total
                        cCONCEPTOS("DIASR").Cap1 = cCONCEPTOS("DIASR").Total
                        cCONCEPTOS("DIASS").Cap1 = cCONCEPTOS("DIASS").Total

                        ' DAUS here sums eight concepts, adding DINCAP, DIASM and DIAST to the
                        ' five used by c_DAUS. Whichever function runs last decides the stored
                        ' DAUS.
                        cCONCEPTOS("DAUS").Cap1 = cCONCEPTOS("DINCAP").Cap1 +
                                                  cCONCEPTOS("DIASM").Cap1 + cCONCEPTOS("DIAST").Cap1 +
                                                  cCONCEPTOS("DIASF").Cap1 + cCONCEPTOS("DIASO").Cap1 +
                                                  cCONCEPTOS("DIASP").Cap1 + cCONCEPTOS("DIASR").Cap1 + cCONCEPTOS("DIASS").Cap1

                        cCONCEPTOS("DAUS").Total = cCONCEPTOS("DINCAP").Total +
                                                  cCONCEPTOS("DIASM").Total + cCONCEPTOS("DIAST").Total +
                                                  cCONCEPTOS("DIASF").Total + cCONCEPTOS("DIASO").Total +
                                                  cCONCEPTOS("DIASP").Total + cCONCEPTOS("DIASR").Total + cCONCEPTOS("DIASS").Total
                        'Los dias de nomina se afectan por las ausencias
                        cCONCEPTOS("DNOM").Total = cCONCEPTOS("DNOM").Total - cCONCEPTOS("DAUS").Total

                    End If
                End If
            End If

            ' This floor applies on every path, including the captured ones, so a negative Cap1 is
            ' stored as 0.
            If cCONCEPTOS("DNOM").Total < 0 Then
                cCONCEPTOS("DNOM").Total = 0
            End If

        Catch Ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & cTRABAJADOR.Clave.Trim & "): " & Ex.Message)
        End Try
    End Function
    '======================================================================================
    '   SEPD  Dia Septimo
    '======================================================================================
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cTRABAJADOR As CLS_TRABAJADORc
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim cSEPTIMO_DIA As Double

        ' Sets the seventh-day concept from DVIG and then, when PagoVigencia is "NO", rescales the
        ' absence totals by the worker's FACTOR_SD and rebuilds DAUS from them.
        Try
            cTRABAJADOR = mTRABAJADOR
            cCONCEPTOS = mCONCEPTOS

            If cCONCEPTOS("SEPD").Capturado Then
                cCONCEPTOS("SEPD").Total = cCONCEPTOS("SEPD").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    cSEPTIMO_DIA = cCONCEPTOS("DNOM").Total / 6
                Else
                    cSEPTIMO_DIA = cCONCEPTOS("DVIG").Total / 6
                End If

                ' Cap1 and Total are both DVIG's Total divided by 6, for either PagoVigencia
                ' value. Example: a DVIG of 12 gives 2, and a DVIG of 15 gives 2.5.
                cCONCEPTOS("SEPD").Cap1 = cCONCEPTOS("DVIG").Total / 6
                cCONCEPTOS("SEPD").Total = cCONCEPTOS("DVIG").Total / 6
            End If

            'Se otorga septimo dia
            If (gPARAMS02.PagoVigencia = "NO") Then
                ' This rescaling runs even when SEPD is captured. Each total of 1 or more is
                ' multiplied by FACTOR_SD, and anything below 1, such as 0.5, becomes 0. Example:
                ' DIASF 2 with a FACTOR_SD of 1.5 becomes 3. Every call multiplies again, so the
                ' totals are scaled once per call.
                cCONCEPTOS("DIASF").Total = IIf(cCONCEPTOS("DIASF").Total >= 1.0, cCONCEPTOS("DIASF").Total * cTRABAJADOR.FACTOR_SD, 0)
                cCONCEPTOS("DIASO").Total = IIf(cCONCEPTOS("DIASO").Total >= 1.0, cCONCEPTOS("DIASO").Total * cTRABAJADOR.FACTOR_SD, 0)
                cCONCEPTOS("DIASP").Total = IIf(cCONCEPTOS("DIASP").Total >= 1.0, cCONCEPTOS("DIASP").Total * cTRABAJADOR.FACTOR_SD, 0)
                cCONCEPTOS("DIASR").Total = IIf(cCONCEPTOS("DIASR").Total >= 1.0, cCONCEPTOS("DIASR").Total * cTRABAJADOR.FACTOR_SD, 0)
                cCONCEPTOS("DIASS").Total = IIf(cCONCEPTOS("DIASS").Total >= 1.0, cCONCEPTOS("DIASS").Total * cTRABAJADOR.FACTOR_SD, 0)
                cCONCEPTOS("DIASC").Total = IIf(cCONCEPTOS("DIASC").Total >= 1.0, cCONCEPTOS("DIASC").Total * cTRABAJADOR.FACTOR_SD, 0)
                cCONCEPTOS("DDESC").Total = IIf(cCONCEPTOS("DDESC").Total >= 1.0, cCONCEPTOS("DDESC").Total * cTRABAJADOR.FACTOR_SD, 0)
                cCONCEPTOS("DIASX").Total = IIf(cCONCEPTOS("DIASX").Total >= 1.0, cCONCEPTOS("DIASX").Total * cTRABAJADOR.FACTOR_SD, 0)
                cCONCEPTOS("DVAC").Total = IIf(cCONCEPTOS("DVAC").Total >= 1.0, cCONCEPTOS("DVAC").Total * cTRABAJADOR.FACTOR_SD, 0)
                ' DAUS is rebuilt from the scaled totals plus DINCAP, DIASM and DIAST, which are
                ' not rescaled here. DIASC, DDESC, DIASX and DVAC are scaled but left out of DAUS.
                cCONCEPTOS("DAUS").Total = cCONCEPTOS("DIASF").Total + cCONCEPTOS("DINCAP").Total +
                                           cCONCEPTOS("DIASM").Total + cCONCEPTOS("DIAST").Total +
                                           cCONCEPTOS("DIASO").Total + cCONCEPTOS("DIASP").Total +
                                           cCONCEPTOS("DIASR").Total + cCONCEPTOS("DIASS").Total
            End If

        Catch Ex As Exception
            ' The worker key is added to the message for the same reason as in the DVIG rule.
            MessageBox.Show("c_SEPD_SeptimoDia (" & cTRABAJADOR.Clave.Trim & "): " & Ex.Message)
        End Try
    End Function
    '------49
    '======================================================================================
    'Prevision Social (Buscar conceptos tipo P en COLLECTION)
    '======================================================================================
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim thisCONCEPTO As CLS_CONCEPTO


        ' Sums the Totals of every type "P" concept listed in ConceptosPrevisionSocial into
        ' concept 49 and copies the result to EX49.
        Try
            cCONCEPTOS = mCONCEPTOS
            For Each thisCONCEPTO In mCONCEPTOS
                'Se suman todos los conceptos de percepcion que sean prevision social
                If ((InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), "," & thisCONCEPTO.Clave.Trim & ",") > 0) And (thisCONCEPTO.TipoConcepto.Trim = "P")) Then
                    ' Totals are added onto 49's existing Total, which is not reset first. The
                    ' result therefore includes whatever 49 held before the call.
                    cCONCEPTOS("49").Total = cCONCEPTOS("49").Total + thisCONCEPTO.Total
                End If
            Next thisCONCEPTO

            ' EX49 receives the same value as 49.
            cCONCEPTOS("EX49").Total = cCONCEPTOS("49").Total

        Catch Ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & Ex.Message)
        End Try
    End Function
    '======================================================================================
    '   EXEN Exentos
    '======================================================================================
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim thisCONCEPTO As CLS_CONCEPTO
        Dim Exentos As Double

        Exentos = 0

        ' Sums the Exento amounts of perception concepts into EXEN. It reads the 49 concept, so it
        ' should run after c_49_PREVISION_SOCIAL_.
        Try
            For Each thisCONCEPTO In mCONCEPTOS
                ' A concept counts when its type is "P" with a nonzero Total, or when its key is
                ' 49 whatever its type or Total. Example: a P concept with Total 500 and Exento
                ' 100, a P concept with Total 0 and Exento 50, and concept 49 with Exento 30 give
                ' 130.
                If ((thisCONCEPTO.TipoConcepto.Trim = "P" And thisCONCEPTO.Total <> 0) Or (thisCONCEPTO.Clave.Trim = "49")) Then
                    Exentos = Exentos + thisCONCEPTO.Exento
                End If
            Next

            ' Exentos starts at 0 on each call, so EXEN is replaced rather than accumulated,
            ' unlike concept 49.
            mCONCEPTOS("EXEN").Total = Exentos

        Catch Ex As Exception
            ' The error is shown and swallowed. If it occurs during the loop, EXEN keeps its
            ' earlier value.
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & Ex.Message)
        End Try
    End Function

End Class
