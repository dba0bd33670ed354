' Payroll calculation helpers: absence counts from a shared in-memory table, loan-balance
' application to concepts, ISR and subsidy calculations, provisions, a severance exemption split,
' and a few stored-procedure flags. The calculators read and overwrite the Total of entries in a
' concept collection keyed by codes such as PGR1, IMP1, CRED, 51, 51A, 890Z and 590Z. Monthly
' figures come from a second collection through AcumuladoMensual. The ISR routines read the PGR1
' total that GENERA_PERCEPCION_GRAVADA_ writes, so that call has to come first for them to see the
' current pass's value. Inside each calculator a captured entry (Capturado with Cap1) is applied
' after the computed value. Most routines catch their own exceptions and show them in a
' MessageBox, and anything written before the failure stays in place.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms

Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.PROCNASA.DataAccess
Namespace Global.LORVAVEX.ESPIRIT
''' <summary>
''' The functions read shared tables (gdtFALTAS, dbINCAPACIDADESxTIPO, dbMINIMOS, dbPORCIMSS,
''' gdtREgPATRONALES and the branch join) and the gPARAMS02 and gCONFIG settings. None of them is
''' loaded here, so they must be filled before any calculation runs.
''' </summary>
Public Module MOD_FUNCIONES
    ''' <summary>
    ''' Limits the absence days of the current payment so that, added to the days already counted in
    ''' the month, they stay within 7. Once DAUS_Mes reaches 7 the result is 0. The provision
    ''' functions pass the monthly DAUS accumulation as DAUS_Mes and the current DAUS total as
    ''' DAUS_Per, and subtract the result from their day base.
    ''' </summary>
    Public Function CalDiasProvisiones(DAUS_Mes As Double, DAUS_Per As Double) As Double
        Dim mRETORNO As Double = 0
        Dim mCalculo As Double

        ' Seven or more days already counted in the month leave nothing for this payment, whatever
        ' DAUS_Per is.
        If DAUS_Mes >= 7 Then
            mRETORNO = 0
            Return mRETORNO
        End If

        ' Both under 7: the current days pass through while the sum stays within 7; otherwise they
        ' are cut to 7 - DAUS_Mes. Example: 3 and 2 give 2; 5 and 4 sum to 9, so the result is 7 -
        ' 5 = 2.
        If DAUS_Mes < 7 And DAUS_Per < 7 Then
            mRETORNO = DAUS_Mes + DAUS_Per
            If mRETORNO <= 7 Then
                mRETORNO = DAUS_Per
            Else
                If mRETORNO > 7 Then
                    mCalculo = 7 - DAUS_Mes
                    If DAUS_Per > mCalculo Then
                        mRETORNO = mCalculo
                    Else
                        mRETORNO = DAUS_Per
                    End If
                End If
            End If

            Return mRETORNO
        End If

        ' With DAUS_Per of 7 or more the result ends as 7 - DAUS_Mes. Example: 2 and 9 give 9 - 2
        ' = 7, then 7 + 2 = 9 exceeds 7 by 2, so 7 - 2 = 5. With 2 and 7 the first step already
        ' gives 5.
        If DAUS_Mes < 7 And DAUS_Per >= 7 Then
            mRETORNO = DAUS_Per - DAUS_Mes
            If mRETORNO + DAUS_Mes > 7 Then
                mCalculo = mRETORNO + DAUS_Mes - 7
                mRETORNO = mRETORNO - mCalculo
            End If

            Return mRETORNO
        End If

        Return mRETORNO
    End Function

    ''' <summary>
    ''' Counts the gdtFALTAS rows for one worker inside the date range whose tipo is F or S. The
    ''' result is a row count, so two rows on the same day count twice. The functions that follow
    ''' build the same criteria and differ only in the tipo filter. On any exception a message is
    ''' shown and 0 is returned, the Integer's default.
    ''' </summary>
    Public Function fnGetFaltasPremioPuntualidadAsistencia(ByVal ClaveTrabajador As String, ByVal FechaInicial As Date, ByVal FechaFinal As Date) As Integer
        Dim mRETORNO As Integer
        Dim mCriterio As String

        Try
            ' The worker key is trimmed. Both bounds are inclusive and are written as dd/MM/yyyy
            ' text inside quotes before comparison with fha194.
            mCriterio =
                "(cve146='" & ClaveTrabajador.Trim & "')" &
                " and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "')" &
                " and (tipo='F' or tipo='S')"

            mRETORNO = gdtFALTAS.Select(mCriterio).Length
        Catch ex As Exception
            MessageBox.Show("MOD_FUNCIONES.fnGetFaltasPremioPuntualidadAsistencia: " & ex.Message)
        End Try

        Return mRETORNO
    End Function
    ''' <summary>
    ''' Same count, but every tipo except O qualifies.
    ''' </summary>
    Public Function fnGetFaltasPremioPuntualidadAsistencia40(ByVal ClaveTrabajador As String, ByVal FechaInicial As Date, ByVal FechaFinal As Date) As Integer
        Dim mRETORNO As Integer
        Dim mCriterio As String

        Try
            mCriterio =
                "(cve146='" & ClaveTrabajador.Trim & "')" &
                " and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "')" &
                " and (tipo <> 'O')"

            mRETORNO = gdtFALTAS.Select(mCriterio).Length
        Catch ex As Exception
            MessageBox.Show("MOD_FUNCIONES.fnGetFaltasPremioPuntualidadAsistencia: " & ex.Message)
        End Try

        Return mRETORNO
    End Function
    ''' <summary>
    ''' Counts types F, P, S and X; _WELDETEC2 (F) and _WELDETEC21 (P, S, X) split this same set
    ''' between them.
    ''' </summary>
    Public Function fnGetFaltasPremioPuntualidadAsistencia_WELDETEC(ByVal ClaveTrabajador As String, ByVal FechaInicial As Date, ByVal FechaFinal As Date) As Integer
        Dim mRETORNO As Integer
        Dim mCriterio As String

        Try
            mCriterio =
                "(cve146='" & ClaveTrabajador.Trim & "')" &
                " and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "')" &
                " and (tipo='F' or tipo='P' or tipo='S' or tipo='X')"

            mRETORNO = gdtFALTAS.Select(mCriterio).Length
        Catch ex As Exception
            MessageBox.Show("MOD_FUNCIONES.fnGetFaltasPremioPuntualidadAsistencia: " & ex.Message)
        End Try

        Return mRETORNO
    End Function
    ''' <summary>
    ''' Counts only type F. For the same worker and range, this count plus the one from the next
    ''' function equals the count of the function above, since the two filters split F, P, S and X
    ''' without overlap.
    ''' </summary>
    Public Function fnGetFaltasPremioPuntualidadAsistencia_WELDETEC2(ByVal ClaveTrabajador As String, ByVal FechaInicial As Date, ByVal FechaFinal As Date) As Integer
        Dim mRETORNO As Integer
        Dim mCriterio As String

        Try
            mCriterio =
                "(cve146='" & ClaveTrabajador.Trim & "')" &
                " and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "')" &
                " and (tipo='F')"

            mRETORNO = gdtFALTAS.Select(mCriterio).Length
        Catch ex As Exception
            MessageBox.Show("MOD_FUNCIONES.fnGetFaltasPremioPuntualidadAsistencia: " & ex.Message)
        End Try

        Return mRETORNO
    End Function
    Public Function fnGetFaltasPremioPuntualidadAsistencia_WELDETEC21(ByVal ClaveTrabajador As String, ByVal FechaInicial As Date, ByVal FechaFinal As Date) As Integer
        Dim mRETORNO As Integer
        Dim mCriterio As String

        Try
            mCriterio =
                "(cve146='" & ClaveTrabajador.Trim & "')" &
                " and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "')" &
                " and (tipo='P' or tipo='S' or tipo='X')"

            mRETORNO = gdtFALTAS.Select(mCriterio).Length
        Catch ex As Exception
            MessageBox.Show("MOD_FUNCIONES.fnGetFaltasPremioPuntualidadAsistencia: " & ex.Message)
        End Try

        Return mRETORNO
    End Function
    ''' <summary>
    ''' Counts only rows whose tipo is C, with the same worker and inclusive date criteria as the
    ''' functions above.
    ''' </summary>
    Public Function fnGetFaltasPremioPuntualidadAsistencia_LORVEZA(ByVal ClaveTrabajador As String, ByVal FechaInicial As Date, ByVal FechaFinal As Date) As Integer
        Dim mRETORNO As Integer
        Dim mCriterio As String

        Try
            mCriterio =
                "(cve146='" & ClaveTrabajador.Trim & "')" &
                " and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "')" &
                " and (tipo='C')"

            mRETORNO = gdtFALTAS.Select(mCriterio).Length
        Catch ex As Exception
            MessageBox.Show("MOD_FUNCIONES.fnGetFaltasPremioPuntualidadAsistencia: " & ex.Message)
        End Try

        Return mRETORNO
    End Function

    ''' <summary>
    ''' Returns the trimmed TIPO of the first row Select returns for the worker. No row or a null
    ''' TIPO gives an empty string. When dbINCAPACIDADESxTIPO is Nothing the body is skipped and the
    ''' unassigned String, Nothing, is returned.
    ''' </summary>
    Public Function TiposDeIncapacidades_(ByVal ClaveTrabajador As String) As String
        Dim mRETORNO As String
        Dim mFILAS() As DataRow

        Try
            If Not IsNothing(dbINCAPACIDADESxTIPO) Then
                ' Unlike the absence counters, the worker key is used as passed, without Trim.
                mFILAS = dbINCAPACIDADESxTIPO.Select("CLAVE_TRABAJADOR='" & ClaveTrabajador & "'")
                If mFILAS.Length > 0 Then
                    If Not IsDBNull(mFILAS(0).Item("TIPO")) Then
                        mRETORNO = mFILAS(0).Item("TIPO").Trim
                    Else
                        mRETORNO = ""
                    End If
                Else
                    mRETORNO = ""
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("TiposDeIncapacidades_: " & ex.Message)
        End Try

        Return mRETORNO
    End Function
    ''' <summary>
    ''' Finds the worker's branch in the joined table and reads its zone letter from the minimo
    ''' column. It then picks minimo_a, minimo_b or minimo_c from the first row of dbMINIMOS. With
    ''' no declared type the result is an Object. It holds 0 when there is no branch row, the zone
    ''' is unknown or dbMINIMOS is Nothing, and Nothing when an exception is caught.
    ''' </summary>
    Public Function GetSalarioMinimo_(ByVal T As CLS_TRABAJADORc, ByVal P As CLS_PERIODO)
        Dim mRETORNO
        Dim mMontoMinimo As Double
        Dim mZONA As String = ""

        Try
            Dim mFILAS() As DataRow
            mFILAS = dbTRAHISSUjoindbSUCURSALjoindbREGIPATR.Select("CLAVE_SUCURSAL='" & T.ClaveSucursal.Trim & "'")
            If mFILAS.Length > 0 Then
                mZONA = mFILAS(0).Item("minimo")
            End If


            If Not dbMINIMOS Is Nothing Then
                ' Zone matching ignores case and surrounding spaces, so a minimo of ' b ' reads
                ' minimo_b; any other letter leaves the amount at 0.
                Select Case mZONA.ToUpper.Trim
                    Case "A"
                        mMontoMinimo = dbMINIMOS.Rows(0).Item("minimo_a")
                    Case "B"
                        mMontoMinimo = dbMINIMOS.Rows(0).Item("minimo_b")
                    Case "C"
                        mMontoMinimo = dbMINIMOS.Rows(0).Item("minimo_c")
                End Select
            Else
                mMontoMinimo = 0.0
            End If

            mRETORNO = mMontoMinimo
        Catch ex As Exception
            MessageBox.Show("MOD_FUNCIONES.GetSalarioMinimo_  Sucursal : " & T.ClaveSucursal.Trim & "  : " & ex.Message)

        End Try

        Return mRETORNO
    End Function

    Public Sub SetProcesoEnCalculo_(ByVal Estado As Boolean)
        Dim mConnNew As SqlConnection
        Dim mCommand As SqlCommand

        ' The connection and command are built before Try, so an exception there reaches the
        ' caller instead of the message box.
        mConnNew = New SqlConnection(gCONFIG.CONN_STRING_SIST)
        mCommand = New SqlCommand("spSetProcesoEnCierre_", mConnNew)

        Try
            mConnNew.Open()

            ' CommandTimeout is in seconds, so 30000 allows more than eight hours.
            mCommand.CommandTimeout = 30000
            mCommand.CommandType = CommandType.StoredProcedure
            mCommand.Parameters.Add("@ESTADO", Estado)

            mCommand.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show("SetProcesoEnCalculo_ : " & ex.Message)
        Finally
            ' Close runs in Finally so the connection is released even when Open or the call
            ' fails; closing a connection that never opened does nothing.
            mConnNew.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Returns the flag from spGetProcesoEnCierre_. The scalar is converted to Boolean by late
    ''' binding: no result gives Nothing, which becomes False. Any failure is shown and also yields
    ''' False.
    ''' </summary>
    Public Function GetProcesoEnCalculo_() As Boolean
        Dim mRETORNO As Boolean
        Dim mConnNew As SqlConnection
        Dim mCommand As SqlCommand

        mConnNew = New SqlConnection(gCONFIG.CONN_STRING_SIST)
        mCommand = New SqlCommand("spGetProcesoEnCierre_", mConnNew)

        Try
            mConnNew.Open()

            mCommand.CommandTimeout = 30000
            mCommand.CommandType = CommandType.StoredProcedure

            mRETORNO = mCommand.ExecuteScalar()
        Catch ex As Exception
            MessageBox.Show("GetProcesoEnCalculo_ : " & ex.Message)
        Finally
            mConnNew.Close()
        End Try

        Return mRETORNO
    End Function
    ''' <summary>
    ''' Reads txt388 of the dbDET46 row whose cve64 equals the period code, through SqlHelper on the
    ''' CONN_STRING_BOOK connection. The result is True only when that text, trimmed and
    ''' upper-cased, is CERRADO. No row, a null value, any other text or an error all give False.
    ''' </summary>
    Public Function EsPeriodoCerrado_(ByVal Perido As String) As Boolean
        Dim mRETORNO As Boolean
        Dim mSQL As String
        Dim mDB As System.Data.DataTable
        Try
            ' Single quotes in the code are doubled so they stay inside the SQL literal.
            mSQL = "SELECT txt388 FROM dbDET46 WHERE cve64 = '" + Replace(Perido, "'", "''") + "'"
            mDB = SqlHelper.ExecuteDatatable(mSQL, gCONFIG.CONN_STRING_BOOK)

            If Not mDB Is Nothing AndAlso mDB.Rows.Count > 0 Then
                If Not IsDBNull(mDB.Rows(0).Item("txt388")) Then
                    If mDB.Rows(0).Item("txt388").Trim.ToUpper = "CERRADO" Then
                        mRETORNO = True
                    Else
                        mRETORNO = False
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("EsPeriodoCerrado_ : " & ex.Message)
        End Try

        Return mRETORNO
    End Function

    ''' <summary>
    ''' Devuelve los días de la fecha ingresada, si el mes ingresado es de dos meses,
    ''' devuelve los días de lo dos meses.
    ''' </summary>
    ''' <returns>Integer</returns>
    Public Function DiasBimestre_(ByVal Fecha As Date) As Integer
        Dim mRETORNO As Integer

        ' Months are paired Jan-Feb, Mar-Apr, May-Jun, Jul-Aug, Sep-Oct and Nov-Dec, and each
        ' returns its pair's total days, so both months of a pair give the same value. Example:
        ' any February date in a leap year gives 31 + 29 = 60, otherwise 59; July gives 31 + 31 =
        ' 62.
        Select Case Month(Fecha)
            Case 1
                'Enero-Febrero
                mRETORNO = IIf(DateTime.IsLeapYear(Fecha.Year), 60, 59)
            Case 2
                'Enero-Febrero
                mRETORNO = IIf(DateTime.IsLeapYear(Fecha.Year), 60, 59)
            Case 3
                'Marzo-Abril
                mRETORNO = 61
            Case 4
                'Marzo-Abril
                mRETORNO = 61
            Case 5
                'Mayo-Junio
                mRETORNO = 61
            Case 6
                'Mayo-Junio
                mRETORNO = 61
            Case 7
                'Julio-Agosto
                mRETORNO = 62
            Case 8
                'Julio-Agosto
                mRETORNO = 62
            Case 9
                'Septiembre-Octubre
                mRETORNO = 61
            Case 10
                'Septiembre-Octubre
                mRETORNO = 61
            Case 11
                'Noviembre-Diciembre
                mRETORNO = 61
            Case 12
                'Noviembre-Diciembre
                mRETORNO = 61
        End Select

        Return mRETORNO
    End Function

    ''' <summary>
    ''' Calcula el saldo del concepto
    ''' </summary>
    Public Function CalculaSaldoConcepto(mCONCEPTO As CLS_CONCEPTO,
                                         mSALDOS As CLS_SALDOS_COLLECTION,
                                         Incrementa As Boolean) As Boolean

        ' Applies every saldo entry whose ClaveConcepto matches the concept's Clave, compared
        ' trimmed and case-sensitive, and adds the results into Total and Saldo. With Incrementa
        ' False the discount comes out of the balance; with True it is added to it. Returns True
        ' only when mSALDOS is not Nothing and no exception occurs.
        Dim mRETORNO As Boolean
        Dim mSALDO_ As CLS_SALDOS
        Dim mSALDO As Double = 0.0

        Try
            ' Both are zeroed first, so a concept with no matching entry, or a Nothing collection,
            ' ends with Total and Saldo at 0.
            mCONCEPTO.Total = 0.0
            mCONCEPTO.Saldo = 0.0

            If Not mSALDOS Is Nothing Then
                For Each mSALDO_ In mSALDOS
                    If mSALDO_.ClaveConcepto.Trim = mCONCEPTO.Clave.Trim Then

                        If Incrementa = False Then
                            ' Example: Saldo 100 and Descuento 30 leave 70, so Total gains 30 and
                            ' Saldo 70. Saldo 20 and Descuento 30 leave -10, so only the 20 still
                            ' owed is charged and Saldo gains 0.
                            mSALDO = mSALDO_.Saldo - mSALDO_.Descuento
                            mCONCEPTO.Total += IIf(mSALDO > 0, mSALDO_.Descuento, mSALDO_.Saldo)
                            mCONCEPTO.Saldo += IIf(mSALDO > 0, mSALDO, 0)
                        Else
                            ' Example: Saldo 100 and Descuento 30 add 30 to Total and 130 to
                            ' Saldo.
                            mSALDO = mSALDO_.Saldo + mSALDO_.Descuento

                            mCONCEPTO.Total += mSALDO_.Descuento
                            mCONCEPTO.Saldo += mSALDO
                        End If
                    End If
                Next
                mRETORNO = True
            End If

        Catch ex As Exception
            MessageBox.Show("CalculaSaldoConcepto : " & ex.Message)
        End Try

        Return mRETORNO
    End Function

    ''' <summary>
    ''' Calcula el saldo del concepto
    ''' </summary>
    Public Function fnCALCULaSALDoCONCEPTo(mCONCEPTO As CLS_CONCEPTO,
                                           mSALDOS As CLS_SALDOS_COLLECTION,
                                           Operacion As String) As Boolean

        ' Like CalculaSaldoConcepto, but it matches on both the case-insensitive concept key and
        ' Id = id_prestamo. It assigns rather than adds, so when several entries match, the last
        ' one in the collection decides. Operacion N applies the regular discount and F the
        ' settlement rules. Any other value changes only Total, which is zeroed, and still returns
        ' True.
        Dim mRETORNO As Boolean
        Dim mSALDO_ As CLS_SALDOS
        Dim mSALDO As Double = 0.0

        Try
            ' Only Total is reset; Saldo, Cap1 and Cap2 keep their earlier values when no entry
            ' matches.
            mCONCEPTO.Total = 0.0

            If Not mSALDOS Is Nothing Then
                If Operacion = "N" Then
                    For Each mSALDO_ In mSALDOS
                        If mSALDO_.ClaveConcepto.Trim.ToUpper = mCONCEPTO.Clave.Trim.ToUpper And mSALDO_.Id = mCONCEPTO.id_prestamo Then

                            If mCONCEPTO.IsRestaSaldo Then
                                ' Same cap as in CalculaSaldoConcepto. Saldo 500 and Descuento 200
                                ' charge 200 and leave 300; Saldo 150 and Descuento 200 charge 150
                                ' and leave 0.
                                mSALDO = mSALDO_.Saldo - mSALDO_.Descuento
                                mCONCEPTO.Total = IIf(mSALDO > 0, mSALDO_.Descuento, mSALDO_.Saldo)
                                mCONCEPTO.Saldo = IIf(mSALDO > 0, mSALDO, 0)

                                ' Cap1 receives MontoTotal plus Interes. Cap2 takes the unclamped
                                ' remainder, which is -50 in the second example.
                                mCONCEPTO.Cap1 = mSALDO_.MontoTotal + mSALDO_.Interes
                                mCONCEPTO.Cap2 = mSALDO
                            Else
                                ' Without IsRestaSaldo the entry's Saldo is copied unchanged and
                                ' Total takes the Descuento.
                                mSALDO = mSALDO_.Saldo
                                mCONCEPTO.Total = mSALDO_.Descuento
                                mCONCEPTO.Saldo = mSALDO
                            End If

                        End If
                    Next
                End If

                ' Settlement pass. AplicaFiniquito 0 settles the whole balance now.
                ' AplicaFiniquito 1 works like the N pass, except that without IsRestaSaldo the
                ' discount is added to the balance. Any other AplicaFiniquito value matches
                ' neither test and leaves the concept as it was.
                If Operacion = "F" Then
                    For Each mSALDO_ In mSALDOS
                        If mSALDO_.ClaveConcepto.Trim.ToUpper = mCONCEPTO.Clave.Trim.ToUpper And mSALDO_.Id = mCONCEPTO.id_prestamo And mCONCEPTO.AplicaFiniquito = 0 Then
                            ' Example: Saldo 250 charges 250 with IsRestaSaldo and sets Total to
                            ' -250 without it. Saldo ends at 0 either way; Cap1 and Cap2 are
                            ' zeroed only in the IsRestaSaldo case.
                            If mCONCEPTO.IsRestaSaldo Then
                                mCONCEPTO.Total = mSALDO_.Saldo
                                mCONCEPTO.Saldo = 0.0

                                mCONCEPTO.Cap1 = 0.0
                                mCONCEPTO.Cap2 = 0.0
                            Else
                                mSALDO = mSALDO_.Saldo * -1
                                mCONCEPTO.Total = mSALDO
                                mCONCEPTO.Saldo = 0.0
                            End If

                        End If

                        If mSALDO_.ClaveConcepto.Trim.ToUpper = mCONCEPTO.Clave.Trim.ToUpper And mSALDO_.Id = mCONCEPTO.id_prestamo And mCONCEPTO.AplicaFiniquito = 1 Then
                            If mCONCEPTO.IsRestaSaldo Then
                                mSALDO = mSALDO_.Saldo - mSALDO_.Descuento
                                mCONCEPTO.Total = IIf(mSALDO > 0, mSALDO_.Descuento, mSALDO_.Saldo)
                                mCONCEPTO.Saldo = IIf(mSALDO > 0, mSALDO, 0)

                                mCONCEPTO.Cap1 = mSALDO_.MontoTotal + mSALDO_.Interes
                                mCONCEPTO.Cap2 = mSALDO
                            Else
                                mSALDO = mSALDO_.Saldo + mSALDO_.Descuento
                                mCONCEPTO.Total = mSALDO_.Descuento
                                mCONCEPTO.Saldo = mSALDO
                            End If

                        End If

                    Next
                End If

                ' True here does not mean an entry matched; it only means the collection existed
                ' and nothing threw.
                mRETORNO = True
            End If
        Catch ex As Exception
            MessageBox.Show("fnCALCULaSALDoCONCEPTo : " & ex.Message)
        End Try

        Return mRETORNO
    End Function
    Public Function fnCALCULaSALDoCONCEPTo2(mCONCEPTO As CLS_CONCEPTO,
                                           mSALDOS As CLS_SALDOS_COLLECTION) As Boolean

        ' Same as the N pass above with two differences: Cap1 holds MontoTotal alone, without
        ' Interes, and without IsRestaSaldo the Saldo becomes Saldo plus Descuento. Example: Saldo
        ' 100, Descuento 30 and no IsRestaSaldo give Total 30 and Saldo 130.
        Dim mRETORNO As Boolean
        Dim mSALDO_ As CLS_SALDOS
        Dim mSALDO As Double = 0.0

        Try
            mCONCEPTO.Total = 0.0

            If Not mSALDOS Is Nothing Then
                For Each mSALDO_ In mSALDOS
                    If mSALDO_.ClaveConcepto.Trim.ToUpper = mCONCEPTO.Clave.Trim.ToUpper And mSALDO_.Id = mCONCEPTO.id_prestamo Then
                        If mCONCEPTO.IsRestaSaldo Then
                            mSALDO = mSALDO_.Saldo - mSALDO_.Descuento
                            mCONCEPTO.Total = IIf(mSALDO > 0, mSALDO_.Descuento, mSALDO_.Saldo)
                            mCONCEPTO.Saldo = IIf(mSALDO > 0, mSALDO, 0)

                            mCONCEPTO.Cap1 = mSALDO_.MontoTotal
                            mCONCEPTO.Cap2 = mSALDO
                        Else
                            mSALDO = mSALDO_.Saldo + mSALDO_.Descuento
                            mCONCEPTO.Total = mSALDO_.Descuento
                            mCONCEPTO.Saldo = mSALDO
                        End If
                    End If
                Next
                mRETORNO = True
            End If

        Catch ex As Exception
            MessageBox.Show("fnCALCULaSALDoCONCEPTo : " & ex.Message)
        End Try

        Return mRETORNO
    End Function

    ''' <summary>
    ''' Rounds to a whole number and moves up only when the fraction is strictly above 0.5: 10.51
    ''' gives 11, while 10.5 and 10.49 give 10. For negatives the difference is never above 0.5, so
    ''' they are cut toward zero: -2.7 gives -2.
    ''' </summary>
    Public Function Redondea(ByVal Importe As Double) As Double
        If Importe - Fix(CDec(Importe)) > 0.5 Then
            Importe = Fix(CDec(Importe)) + 1
        Else
            Importe = Fix(CDec(Importe))
        End If

        Return Importe
    End Function

    ''' <summary>
    ''' Adds up Gravado of the ordinary perceptions into three buckets by Reglamento and stores them
    ''' in PGR1, PGR2 and PGR3, the taxable bases the ISR routines read. Only PGR1 honours a
    ''' capture.
    ''' </summary>
    Public Function GENERA_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim mGRAVADO_REG1 As Double
        Dim mGRAVADO_REG2 As Double
        Dim mGRAVADO_REG3 As Double
        Dim mGRAVADO_SALDO As Double

        Try
            mGRAVADO_REG1 = 0.0
            mGRAVADO_REG2 = 0.0
            mGRAVADO_REG3 = 0.0

            For Each mCONCEPTO In mCONCEPTOS
                ' Only concepts with TipoConcepto P and ClaseCon NORMAL, compared after Trim and
                ' case-sensitive, are counted.
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.ClaseCon.Trim = "NORMAL" Then
                    ' Reglamento 80 feeds PGR1, 86 feeds PGR2 and 79 feeds PGR3; any other value
                    ' is left out of all three.
                    Select Case mCONCEPTO.Reglamento
                        Case 80
                            mGRAVADO_REG1 += mCONCEPTO.Gravado
                        Case 86
                            mGRAVADO_REG2 += mCONCEPTO.Gravado
                        Case 79
                            mGRAVADO_REG3 += mCONCEPTO.Gravado
                    End Select
                End If
            Next

            ' A sum that comes out negative is stored as 0.
            mCONCEPTOS.Item("PGR1").Total = IIf(mGRAVADO_REG1 > 0, mGRAVADO_REG1, 0)
            mCONCEPTOS.Item("PGR2").Total = IIf(mGRAVADO_REG2 > 0, mGRAVADO_REG2, 0)
            mCONCEPTOS.Item("PGR3").Total = IIf(mGRAVADO_REG3 > 0, mGRAVADO_REG3, 0)

            ' A captured PGR1 replaces the computed value with the first non-zero of Cap1, Cap2
            ' and Cap3. Example: Cap1 0 and Cap2 1500 give 1500; if all three are 0 the computed
            ' sum stays.
            If mCONCEPTOS.Item("PGR1").Capturado Then
                If mCONCEPTOS.Item("PGR1").Cap1 <> 0.0 Then
                    mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap1
                Else
                    If mCONCEPTOS.Item("PGR1").Cap2 <> 0.0 Then
                        mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap2
                    Else
                        If mCONCEPTOS.Item("PGR1").Cap3 <> 0.0 Then
                            mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap3
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("GENERA_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function


    Public Sub DesgloceISRPaso1(ByVal Estado As Boolean)
        Dim mConnNew As SqlConnection
        Dim mCommand As SqlCommand

        mConnNew = New SqlConnection(gCONFIG.CONN_STRING_SIST)
        mCommand = New SqlCommand("spSetProcesoEnCierre_", mConnNew)

        Try
            mConnNew.Open()

            mCommand.CommandTimeout = 30000
            mCommand.CommandType = CommandType.StoredProcedure
            mCommand.Parameters.Add("@ESTADO", Estado)

            mCommand.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show("DesgloceISRPaso1: " & ex.Message)
        Finally
            mConnNew.Close()
        End Try
    End Sub
    Public Sub CreaBitacoraISR(ByVal Estado As Boolean)
        Dim mConnNew As SqlConnection
        Dim mCommand As SqlCommand

        mConnNew = New SqlConnection(gCONFIG.CONN_STRING_SIST)
        mCommand = New SqlCommand("sp_ISR_CreaBitacora_", mConnNew)

        Try
            mConnNew.Open()

            mCommand.CommandTimeout = 30000
            mCommand.CommandType = CommandType.StoredProcedure
            mCommand.Parameters.Add("@ESTADO", Estado)

            mCommand.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show("DesgloceISRPaso1: " & ex.Message)
        Finally
            mConnNew.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Computes ISR straight from the period's tax table on this payment's taxable base, without
    ''' monthly accumulations. It writes IMP1 and CRED from the tables. A positive net goes into 51
    ''' and a negative one, scaled by days, into 51A. Captured 51, 51A and IMP1 are applied last.
    ''' </summary>
    Public Sub CalculaISRNominaSegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim T As CLS_TRABAJADORc
        Dim C As CLS_COLLECTION_CONCEPTOS

        Dim mSueldoNeto As Double
        Dim mGravado As Double
        Dim mExento As Double
        Dim mImp1 As Double
        Dim mCred As Double
        Dim mISR As Double

        Dim mDiasLey As Integer

        Try
            T = mTRABAJADOR
            C = mCONCEPTOS

            ' The table code fixes the period days used to scale a negative result: 22 gives 7, 33
            ' gives 10, 44 gives 14, 55 gives 15 and 66 gives 30. Any other code leaves mDiasLey
            ' at 0.
            If mPERIODO.Tabla_Ispt.Trim = "22" Then
                mDiasLey = 7
            ElseIf mPERIODO.Tabla_Ispt.Trim = "33" Then
                mDiasLey = 10
            ElseIf mPERIODO.Tabla_Ispt.Trim = "44" Then
                mDiasLey = 14
            ElseIf mPERIODO.Tabla_Ispt.Trim = "55" Then
                mDiasLey = 15
            ElseIf mPERIODO.Tabla_Ispt.Trim = "66" Then
                mDiasLey = 30
            End If

            ' mSueldoNeto is DNOM plus SEPD minus DAUS and DINCAP, never below 0. It serves only
            ' as the multiplier when the net is negative. Example: totals 7, 0, 2 and 0 give 5.
            mSueldoNeto = C("DNOM").Total + C("SEPD").Total
            mSueldoNeto -= (C("DAUS").Total + C("DINCAP").Total)
            mSueldoNeto = IIf(mSueldoNeto < 0, 0, mSueldoNeto)

            ' The taxable base is PGR1 plus PSGR; at 0 or below no table is read and IMP1 and CRED
            ' both become 0.
            mGravado = C("PGR1").Total + C("PSGR").Total
            mImp1 = 0.0
            mCred = 0.0

            If mGravado > 0.0 Then
                mImp1 = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, mGravado)
                mCred = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, mGravado)
            End If

            C.Item("IMP1").Total = mImp1
            C.Item("CRED").Total = mCred

            mISR = C.Item("IMP1").Total - C.Item("CRED").Total

            ' A net of exactly 0 writes neither 51 nor 51A, so they keep whatever they held
            ' before.
            If mISR > 0 Then
                C.Item("51").Total = mISR
                C.Item("51A").Total = 0.0
            ElseIf mISR < 0 Then
                ' A negative net is prorated by mSueldoNeto / mDiasLey. Example: table 22, IMP1
                ' 100, CRED 150 and mSueldoNeto 5 give IMP1 71.43, CRED 107.14 and 51A -35.71.
                C.Item("IMP1").Total = (C.Item("IMP1").Total / mDiasLey) * mSueldoNeto
                C.Item("CRED").Total = (C.Item("CRED").Total / mDiasLey) * mSueldoNeto
                mISR = C.Item("IMP1").Total - C.Item("CRED").Total

                C.Item("51").Total = 0.0
                C.Item("51A").Total = mISR
            End If

            ' Captures are applied in the order 51, 51A, IMP1. With both 51 and 51A captured, 51A
            ' wins and 51 is zeroed. A captured IMP1 then also sets 51 to its Cap1 but leaves 51A
            ' as it is.
            If C.Item("51").Capturado Then
                C.Item("51").Total = C.Item("51").Cap1
                C.Item("51A").Total = 0.0
            End If
            If C.Item("51A").Capturado Then
                C.Item("51A").Total = C.Item("51A").Cap1
                C.Item("51").Total = 0.0
            End If

            If C.Item("IMP1").Capturado Then
                C.Item("IMP1").Total = C.Item("IMP1").Cap1
                C.Item("51").Total = C.Item("IMP1").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("CalculaISRNominaSegunTabla (" & T.Clave.Trim & "): " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Calculo para contratos del Regimen de Sueldos y Salarios,
    ''' para Nómina, y para Finiquitos y Liquidaciones.
    ''' </summary>
    Public Sub CalculaISRNominaIncisoC(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        ' Works out the month's ISR and subsidy by accumulating or projecting the taxable base,
        ' then spreads them over the payments left in the month. It counts paid days for this
        ' payment and the month, derives the base, and reads tables 113 and 115. Next it sets IMP1
        ' and CRED for weekly or fortnightly categories, halves them outside month end, and
        ' finally routes the net into 51, 51A or 890Z. Captured values are honoured along the way
        ' and again at the end.
        Dim T As CLS_TRABAJADORc
        Dim C As CLS_COLLECTION_CONCEPTOS
        Dim P As CLS_PERIODO
        Dim A As CLS_COLLECTION_CONCEPTOS

        Dim Lim_Inf1 As Double
        Dim Cuota_Fija1 As Double
        Dim Excedente1 As Double
        Dim EnteraISR1 As Double
        Dim mIMP1 As Double
        Dim mCRED1 As Double

        'Para el caso de pagos de Subsidio y ISR
        Dim mISR As Double
        Dim mSUBS As Double
        Dim mGravado As Double
        Dim mExento As Double

        Dim TI As CLS_TABLAS_IMPUESTOS
        Dim CRED As CLS_TABLAS_IMPUESTOS

        Dim mISR_MesPago As Double
        Dim mCRED_MesPago As Double

        Dim mImporteFijo As Double
        Dim mTopeCRED As Double
        Dim mDiasProyecta As Double

        Try
            T = mTRABAJADOR
            C = mCONCEPTOS
            P = mPERIODO
            A = mANUALES

            'Obtiene el tope de CRED
            mTopeCRED = CLS_TABLAS_IMPUESTOS.GetTopeCRED

            mDiasProyecta = gPARAMS02.DiasProyecta

            Dim mSEC_MES As Double
            ' Payments left in the month including this one, never below 1. Example: SecuenciasMes
            ' 4 and SecuenciaActual 2 give 3; the weekly amounts below are divided by it.
            mSEC_MES = P.SecuenciasMes - P.SecuenciaActual + 1
            If mSEC_MES <= 0 Then mSEC_MES = 1
            Dim mDIAS_SEM As Integer
            mDIAS_SEM = IIf(P.Categoria = "SEMANAL", 7, 15)

            Dim mDIAS_PROY As Double
            mDIAS_PROY = IIf(P.IsMesFin, 0, (mSEC_MES * mDIAS_SEM))

            If mDIAS_PROY > 0 Then
                mDIAS_PROY -= mDIAS_SEM
            End If

            Dim mDIAS_MES As Double
            mDIAS_MES = IIf(P.IsMesFin, 0, (mSEC_MES * mDIAS_SEM))

            Dim mDIAS_TRAT As Double
            mDIAS_TRAT = P.SecuenciasMes * mDIAS_SEM

            Dim mDIAS_INCAP As Integer
            Dim mDIAS_INCAP_MENS As Integer
            ' Incapacity days are DIASM, DIAST and DINCAP, for this payment and, through
            ' AcumuladoMensual, for the month so far; both sums are stored as Integer.
            mDIAS_INCAP = C("DIASM").Total + C("DIAST").Total + C("DINCAP").Total
            mDIAS_INCAP_MENS = A("DIASM").AcumuladoMensual + A("DIAST").AcumuladoMensual + A("DINCAP").AcumuladoMensual

            Dim mDIAS_FALT As Double
            Dim mDIAS_FALT_MENS As Double
            Dim mDIAS_FALT40 As Double
            Dim mDIAS_FALT40_MENS As Double
            ' When PagoVigencia is NO, absence (DAUS) and incapacity days are gathered so they can
            ' be taken off the paid days; otherwise nothing is taken off.
            mDIAS_FALT40 = IIf(gPARAMS02.PagoVigencia = "NO", C("DAUS").Total + mDIAS_INCAP, 0)
            mDIAS_FALT40_MENS = IIf(gPARAMS02.PagoVigencia = "NO", A("DAUS").AcumuladoMensual + mDIAS_INCAP_MENS, 0)

            ' For the four listed ClaveFormulario keys, compared trimmed and upper-cased, nothing
            ' is taken off whatever PagoVigencia says.
            If gPARAMS02.ClaveFormulario.ToUpper.Trim = "VALRERO" Or
                   gPARAMS02.ClaveFormulario.ToUpper.Trim = "TORVAVEX" Or
                   gPARAMS02.ClaveFormulario.ToUpper.Trim = "JALDETRO" Or
                   gPARAMS02.ClaveFormulario.ToUpper.Trim = "TELVEDEX" Then
                mDIAS_FALT40 = 0
                mDIAS_FALT40_MENS = 0
            End If

            ' Paid days are DVIG, DPEND, DVAC, SEPD, DIASC and DIASZ minus the days gathered
            ' above, and the monthly figure is the same sum over the accumulations. Example: 15
            ' paid days and 2 absent with PagoVigencia NO give 13.
            mDIAS_FALT = C("DVIG").Total + C("DPEND").Total + C("DVAC").Total + C("SEPD").Total + C("DIASC").Total + C("DIASZ").Total
            mDIAS_FALT -= mDIAS_FALT40
            mDIAS_FALT_MENS = A("DVIG").AcumuladoMensual + A("DPEND").AcumuladoMensual + A("DVAC").AcumuladoMensual + A("SEPD").AcumuladoMensual + A("DIASC").AcumuladoMensual + A("DIASZ").AcumuladoMensual
            mDIAS_FALT_MENS -= mDIAS_FALT40_MENS

            Dim mDIAS_TRABAJADOS As Integer
            ' Current plus monthly paid days, stored as Integer, so a fractional total is rounded
            ' to the nearest whole day, with halves going to the even number.
            mDIAS_TRABAJADOS = mDIAS_FALT + mDIAS_FALT_MENS

            'Obtiene la base del ISR en el pago.
            Dim mSueldoNeto As Double
            ' If either PGR1 or PSGR is captured, both take their Cap1 and an uncaptured one
            ' becomes 0, so the base holds only the captured amounts.
            If C.Item("PGR1").Capturado Or C.Item("PSGR").Capturado Then
                C.Item("PGR1").Total = IIf(C.Item("PGR1").Capturado, C.Item("PGR1").Cap1, 0)
                C.Item("PSGR").Total = IIf(C.Item("PSGR").Capturado, C.Item("PSGR").Cap1, 0)
                mSueldoNeto = C.Item("PGR1").Total + C.Item("PSGR").Total
            Else
                ' At month end the base is the whole month: accumulated plus current PGR1 and
                ' PSGR.
                If P.IsMesFin Then
                    mSueldoNeto = A.Item("PGR1").AcumuladoMensual + C("PGR1").Total + A.Item("PSGR").AcumuladoMensual + C("PSGR").Total
                Else
                    ' A category starting with Q that has more paid days than DiasProyecta uses
                    ' only this payment's base, without projection.
                    If mDIAS_TRABAJADOS > 0 And mDIAS_TRABAJADOS > mDiasProyecta And Mid(P.Categoria.Trim, 1, 1) = "Q" Then
                        mSueldoNeto = C.Item("PGR1").Total + C.Item("PSGR").Total
                    ElseIf mDIAS_TRABAJADOS > 0 Then
                        ' Otherwise the month-to-date base is projected to DiasProyecta days.
                        ' Example: 3000 accumulated plus 3000 now over 15 days, with DiasProyecta
                        ' 30, gives 6000 / 15 * 30 = 12000. With no paid days and no base,
                        ' mSueldoNeto stays 0.
                        mSueldoNeto = ((A.Item("PGR1").AcumuladoMensual + C("PGR1").Total + A("PSGR").AcumuladoMensual + C("PSGR").Total) / mDIAS_TRABAJADOS) * mDiasProyecta
                    ElseIf mDIAS_TRABAJADOS = 0 And C("PGR1").Total + C("PSGR").Total > 0.0 Then
                        mSueldoNeto = C("PGR1").Total + C("PSGR").Total
                    End If
                End If
            End If

            ' Tables are read only with a positive base and positive paid days in this payment;
            ' otherwise IMP1 and CRED are set to 0 further down.
            If mSueldoNeto > 0.0 And mDIAS_FALT > 0 Then
                TI = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mSueldoNeto)
                CRED = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mSueldoNeto)

                If C.Item("IMP1").Capturado Then
                    C.Item("IMP1").Total = C.Item("IMP1").Cap1
                Else
                    Lim_Inf1 = TI.LimiteInferior
                    Cuota_Fija1 = TI.CuotaFija
                    Excedente1 = TI.Excedente / 100
                    ' Marginal formula: (base - LimiteInferior) * Excedente% + CuotaFija. Example:
                    ' base 12000, LimiteInferior 10000, Excedente 20 and CuotaFija 1000 give 2000
                    ' * 0.2 + 1000 = 1400. The result is kept in mISR_MesPago for the month-end
                    ' refund test.
                    EnteraISR1 = (mSueldoNeto - Lim_Inf1) * Excedente1 + Cuota_Fija1
                    mISR_MesPago = EnteraISR1

                    ' Weekly: at month end the IMP1 already accumulated is subtracted; before that
                    ' the remainder is split over the payments left. Example: 1400 - 800 = 600,
                    ' divided by mSEC_MES 3, gives 200 before the halving below. Each branch
                    ' writes 0 when current plus monthly paid days sum to 0.
                    If P.Categoria = "SEMANAL" Then
                        If P.IsMesFin Then
                            If mDIAS_TRABAJADOS + mDIAS_FALT = 0 Then
                                C.Item("IMP1").Total = 0.0
                            Else
                                C.Item("IMP1").Total = EnteraISR1 - A.Item("IMP1").AcumuladoMensual
                            End If
                        Else
                            If mDIAS_TRABAJADOS + mDIAS_FALT = 0 Then
                                C.Item("IMP1").Total = 0.0
                            Else
                                C.Item("IMP1").Total = (EnteraISR1 - A.Item("IMP1").AcumuladoMensual) / mSEC_MES
                            End If
                        End If
                    End If

                    ' Fortnightly: month end subtracts the accumulated IMP1; otherwise the whole
                    ' month's tax is kept and halved further down. Categories other than SEMANAL
                    ' and QUINCENAL leave IMP1 as it was.
                    If P.Categoria = "QUINCENAL" Then
                        If P.IsMesFin Then
                            If mDIAS_TRABAJADOS + mDIAS_FALT = 0 Then
                                C.Item("IMP1").Total = 0.0
                            Else
                                C.Item("IMP1").Total = EnteraISR1 - A.Item("IMP1").AcumuladoMensual
                            End If
                        Else
                            If mDIAS_TRABAJADOS + mDIAS_FALT = 0 Then
                                C.Item("IMP1").Total = 0.0
                            ElseIf mDIAS_FALT > mDiasProyecta And Mid(P.Categoria.Trim, 1, 1) = "Q" Then
                                C.Item("IMP1").Total = EnteraISR1
                            ElseIf mDIAS_FALT > 0 Then
                                C.Item("IMP1").Total = EnteraISR1
                            End If
                        End If
                    End If
                End If

                If C.Item("CRED").Capturado Then
                    C.Item("CRED").Total = C.Item("CRED").Cap1
                Else
                    'CRED   ---------------------------------------------------------------------
                    mImporteFijo = CRED.CuotaFija
                    ' Subsidy follows the same pattern with the fixed amount from table 115:
                    ' accumulated CRED is subtracted at month end, and weekly payments before it
                    ' divide the remainder by mSEC_MES.
                    mCRED_MesPago = mImporteFijo
                    If mImporteFijo > 0.0 Then
                        If P.Categoria = "SEMANAL" Then
                            If P.IsMesFin Then
                                'Calcula CRED de la Vigencia
                                If mDIAS_TRABAJADOS + mDIAS_FALT = 0 Then
                                    C.Item("CRED").Total = 0.0
                                Else
                                    C.Item("CRED").Total = mImporteFijo - A.Item("CRED").AcumuladoMensual
                                End If
                            Else
                                If mDIAS_TRABAJADOS + mDIAS_FALT = 0 Then
                                    C.Item("CRED").Total = 0.0
                                Else
                                    C.Item("CRED").Total = (mImporteFijo - A.Item("CRED").AcumuladoMensual) / mSEC_MES
                                End If
                            End If
                        End If

                        If P.Categoria = "QUINCENAL" Then
                            If P.IsMesFin Then
                                'Calcula CRED de la Vigencia
                                If mDIAS_TRABAJADOS + mDIAS_FALT = 0 Then
                                    C.Item("CRED").Total = 0.0
                                Else
                                    C.Item("CRED").Total = mImporteFijo - A.Item("CRED").AcumuladoMensual
                                End If
                            Else
                                If mDIAS_TRABAJADOS + mDIAS_FALT = 0 Then
                                    C.Item("CRED").Total = 0.0
                                Else
                                    C.Item("CRED").Total = mImporteFijo
                                End If
                            End If
                        End If
                    Else
                        ' With no subsidy for this base, CRED is 0. At month end a positive
                        ' accumulated CRED is reversed as a negative amount, so 150 accumulated
                        ' gives CRED -150.
                        C.Item("CRED").Total = 0.0
                        'Pone el monto del CRED que ha generado, pero lo hace negativo.
                        If P.IsMesFin And A.Item("CRED").AcumuladoMensual > 0.0 Then
                            C.Item("CRED").Total = A.Item("CRED").AcumuladoMensual * -1
                        End If
                    End If
                End If
            Else
                C.Item("IMP1").Total = 0.0
                C.Item("CRED").Total = 0.0
            End If

            ' These captures are applied before the month-end logic below, which can still
            ' overwrite 890Z.
            If C.Item("890Z").Capturado Then
                C.Item("890Z").Total = C.Item("890Z").Cap1
            End If
            If C.Item("590Z").Capturado Then
                C.Item("590Z").Total = C.Item("590Z").Cap1
            End If

            Dim mISR_Mes_DevISR As Double
            mISR_Mes_DevISR = 0

            ' Outside month end IMP1 and CRED are halved for every category, captured values
            ' included. Example: 1400 becomes 700.
            If Not P.IsMesFin Then
                C.Item("IMP1").Total = C.Item("IMP1").Total / 2
                C.Item("CRED").Total = C.Item("CRED").Total / 2
            End If

            'Para obtener el impuesto por pagar o subsidio a favor del mes
            mISR = C.Item("IMP1").Total - C.Item("CRED").Total

            ' Month end with ISR withheld earlier (accumulated 51) and a negative net. The whole
            ' month's tax minus subsidy is compared with what was withheld, and the excess
            ' withheld goes to 890Z when T.Aplica_Dev_ISR is set. Example: 1400 - 200 = 1200
            ' against 1500 withheld gives 890Z 300.
            If P.IsMesFin And A.Item("51").AcumuladoMensual > 0.0 And mISR < 0.0 Then
                mISR_Mes_DevISR = mISR_MesPago - mCRED_MesPago
                If mISR_Mes_DevISR > 0.0 Then
                    mISR_Mes_DevISR -= A.Item("51").AcumuladoMensual
                    C.Item("890Z").Total = IIf(mISR_Mes_DevISR < 0, mISR_Mes_DevISR * -1, mISR_Mes_DevISR)
                    C.Item("890Z").Total = IIf(T.Aplica_Dev_ISR, C.Item("890Z").Total, 0)
                End If
            ElseIf P.IsMesFin And mISR_Mes_DevISR < 0.0 And T.Aplica_Dev_ISR = True Then
                C.Item("890Z").Total = mISR_Mes_DevISR * -1
            ElseIf P.IsMesFin And mISR > 0 Then
                C.Item("51").Total = mISR
                C.Item("51A").Total = 0
            ElseIf P.IsMesFin And mISR < 0 Then
                C.Item("51").Total = 0
                C.Item("51A").Total = mISR + A.Item("51").AcumuladoMensual
                If C.Item("51A").Total > 0 Then

                    C.Item("51").Total = C.Item("51A").Total
                    C.Item("51A").Total = 0
                    C.Item("890Z").Total = 0

                    If C.Item("51").Total < A.Item("51").AcumuladoMensual And T.Aplica_Dev_ISR = True Then
                        C.Item("890Z").Total = C.Item("51").Total - A.Item("51").AcumuladoMensual
                        C.Item("51").Total = 0
                        C.Item("890Z").Total = IIf(C.Item("890Z").Total < 0, C.Item("890Z").Total * -1, C.Item("890Z").Total)
                    End If
                End If
            ElseIf P.IsMesFin = False And mISR < 0.0 Then
                C.Item("51A").Total = 0.0
                C.Item("CRED").Total = C.Item("IMP1").Total
            ElseIf P.IsMesFin = False And mISR > 0.0 Then
                C.Item("51").Total = mISR
            End If

            ' A captured 51 also forces IMP1 to the same amount and CRED to 0. A captured 51A,
            ' applied next, wins over it and zeroes 51.
            If C.Item("51").Capturado Then
                C.Item("51").Total = C.Item("51").Cap1
                C.Item("51A").Total = 0.0
                C.Item("IMP1").Total = C.Item("51").Cap1
                C.Item("CRED").Total = 0.0
            End If
            If C.Item("51A").Capturado Then
                C.Item("51A").Total = C.Item("51A").Cap1
                C.Item("51").Total = 0.0
            End If

            ' With both IMP1 and CRED captured, the net is recomputed from them and replaces every
            ' 51, 51A and 890Z result above. Example: Cap1 values 300 and 500 give 51A -200.
            If C.Item("IMP1").Capturado And C.Item("CRED").Capturado Then
                C.Item("890Z").Total = 0.0
                C.Item("IMP1").Total = C.Item("IMP1").Cap1
                C.Item("CRED").Total = C.Item("CRED").Cap1
                mISR = C.Item("IMP1").Total - C.Item("CRED").Total

                If mISR = 0.0 Then
                    C.Item("51").Total = 0.0
                    C.Item("51A").Total = 0.0
                ElseIf mISR > 0 Then
                    C.Item("51").Total = mISR
                    C.Item("51A").Total = 0
                ElseIf mISR < 0 Then
                    C.Item("51").Total = 0
                    C.Item("51A").Total = mISR
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("CalculaISRNominaIncisoC (" & T.Clave.Trim & "): " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Variant of CalculaISRNominaIncisoC that treats payments before month end apart from the
    ''' monthly settlement. Before month end, ISR and subsidy come from the period's own table on
    ''' this payment's base. A negative net may be paid there, prorated by paid days and capped at
    ''' mTopeCRED. At month end the accumulated base is taxed with tables 113 and 115, and amounts
    ''' already charged are subtracted. The net then goes into 51, 51A, 890Z or 590Z, depending on
    ''' T.Aplica_Dev_ISR and T.Aplica_Cobro_Subs.
    ''' </summary>
    Public Sub CalculaISRNominaIncisoCMixto(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Dim T As CLS_TRABAJADORc
        Dim C As CLS_COLLECTION_CONCEPTOS
        Dim P As CLS_PERIODO
        Dim A As CLS_COLLECTION_CONCEPTOS

        Dim Lim_Inf1 As Double
        Dim Cuota_Fija1 As Double
        Dim Excedente1 As Double
        Dim EnteraISR1 As Double
        Dim mIMP1 As Double
        Dim mCRED1 As Double
        Dim mTopeCRED As Double

        'Para el caso de pagos de Subsidio y ISR
        Dim mISR As Double
        Dim mSUBS As Double
        Dim mGravado As Double
        Dim mExento As Double

        Dim TI As CLS_TABLAS_IMPUESTOS
        Dim CRED As CLS_TABLAS_IMPUESTOS

        Dim mISR_MesPago As Double
        Dim mISR_MesPago_Otros As Double
        Dim mCRED_MesPago As Double

        Dim mImporteFijo As Double

        Dim mDiasFaltAcum As Double
        Dim mDiasIncapAcum As Double
        Dim mDiasFaltActu As Double
        Dim mDiasIncapActu As Double

        Dim mDiasFaltPago As Integer
        Dim mDiasIncapPago As Integer

        Dim mDiasFalt40 As Integer
        Dim mDiasFalt40Acum As Integer

        Dim mdiasproyecta As Double

        Dim mDiasLey As Integer
        Dim mDiasPago As Integer
        Dim mCodPeriodo As Integer

        Try
            T = mTRABAJADOR
            C = mCONCEPTOS
            P = mPERIODO
            A = mANUALES

            ' Incapacity and DAUS days are turned positive, so a negative total counts by its
            ' size.
            mDiasIncapActu = C.Item("DINCAP").Total
            mDiasIncapAcum = A.Item("DINCAP").AcumuladoMensual
            mDiasIncapActu = IIf(mDiasIncapActu < 0, mDiasIncapActu * -1, mDiasIncapActu)
            mDiasIncapAcum = IIf(mDiasIncapAcum < 0, mDiasIncapAcum * -1, mDiasIncapAcum)

            mDiasFaltActu = C.Item("DAUS").Total
            mDiasFaltAcum = A.Item("DAUS").AcumuladoMensual
            mDiasFaltActu = IIf(mDiasFaltActu < 0, mDiasFaltActu * -1, mDiasFaltActu)
            mDiasFaltAcum = IIf(mDiasFaltAcum < 0, mDiasFaltAcum * -1, mDiasFaltAcum)

            'Obtiene el tope de CRED
            mTopeCRED = CLS_TABLAS_IMPUESTOS.GetTopeCRED

            mdiasproyecta = gPARAMS02.DiasProyecta

            mDiasLey = 0

            mDiasPago = 0

            mCodPeriodo = 0

            mDiasPago = mPERIODO.Dias

            ' The category picks the table code passed to the period tables: SEMANAL 22, DECENAL
            ' 33, CATORCENAL 44, QUINCENAL 55, MENSUAL 66, otherwise 0. Weekly payments always
            ' prorate over 7 days; the others use P.Dias.
            If mPERIODO.Categoria = "SEMANAL" Then
                mCodPeriodo = 22
                mDiasLey = 7
                mDiasPago = 7
            ElseIf mPERIODO.Categoria = "DECENAL" Then
                mCodPeriodo = 33
            ElseIf mPERIODO.Categoria = "CATORCENAL" Then
                mCodPeriodo = 44
            ElseIf mPERIODO.Categoria = "QUINCENAL" Then
                mCodPeriodo = 55
            ElseIf mPERIODO.Categoria = "MENSUAL" Then
                mCodPeriodo = 66
            End If

            Dim mDiasFaltantes As Double
            Dim mDiasFaltantesAcum As Double

            ' Paid days of this payment and of the month so far, before absences are taken off.
            mDiasFaltantes = C.Item("DVIG").Total + C.Item("DPEND").Total + C.Item("DVAC").Total + C.Item("SEPD").Total + C.Item("DIASC").Total + C.Item("DIASZ").Total
            mDiasFaltantesAcum = A.Item("DVIG").AcumuladoMensual + A.Item("DPEND").AcumuladoMensual + A.Item("DVAC").AcumuladoMensual + A.Item("SEPD").AcumuladoMensual + A.Item("DIASC").AcumuladoMensual + A.Item("DIASZ").AcumuladoMensual

            'Días de incapacidad
            Dim mDiasIncapPago_ As Boolean

            Dim mDIAS_FALT40 As Integer
            Dim mDIAS_FALT40_MENSUAL As Integer

            mDIAS_FALT40 = mDiasFaltActu + mDiasIncapActu
            mDIAS_FALT40_MENSUAL = mDiasFaltAcum + mDiasIncapAcum

            ' The key is wrapped in commas and searched in a comma-separated list, so only a whole
            ' listed key matches and a key that is part of a listed one does not. A match means
            ' absences and incapacities are never taken off.
            If InStr(",VALRERO,TORVAVEX,JALDETRO,TELVEDEX,SOLTANEX,BRISATIX,PELBENEX,IXBEFEN,", "," & gPARAMS02.ClaveFormulario.ToUpper.Trim & ",") > 0 Then
                mDIAS_FALT40 = 0
                mDIAS_FALT40_MENSUAL = 0
            End If

            ' Example: 15 paid days with 1 absence and 1 incapacity day and PagoVigencia NO leave
            ' 13.
            If gPARAMS02.PagoVigencia = "NO" Then
                mDiasFaltantes = mDiasFaltantes - mDIAS_FALT40
                mDiasFaltantesAcum = mDiasFaltantesAcum - mDIAS_FALT40_MENSUAL
            End If

            If Not P.IsMesFin Then
                ' Starting fixed amount read for a base of 1; it is replaced when this payment has
                ' a positive base.
                mImporteFijo = CLS_IMPUESTOS.CalculoSubsidioSegunTabla2(mCodPeriodo.ToString, 1).CuotaFija

                'Obtiene la base del ISR en el mes.
                Dim mSueldoNeto As Double

                mSueldoNeto = C("PGR1").Total + C("PSGR").Total

                mGravado = 0.0
                mISR_MesPago = 0.0
                mCRED_MesPago = 0.0

                If mSueldoNeto > 0.0 Then
                    TI = CLS_IMPUESTOS.CalculoImpuestoSegunTabla2(mCodPeriodo.ToString, mSueldoNeto)
                    CRED = CLS_IMPUESTOS.CalculoSubsidioSegunTabla2(mCodPeriodo.ToString, mSueldoNeto)

                    mIMP1 = TI.LimiteInferior
                    mCRED1 = TI.CuotaFija

                    ' Same marginal formula as CalculaISRNominaIncisoC, but on this payment's base
                    ' and the period's own table, with no accumulations. With no base, IMP1 and
                    ' CRED are set to 0.
                    EnteraISR1 = (mSueldoNeto - TI.LimiteInferior) * (TI.Excedente / 100) + TI.CuotaFija
                    mISR_MesPago = EnteraISR1

                    mImporteFijo = CRED.CuotaFija
                    mCRED_MesPago = mImporteFijo
                End If

                C.Item("IMP1").Total = mISR_MesPago
                C.Item("CRED").Total = mCRED_MesPago

                Dim mIMP1_ As Double = C.Item("IMP1").Total - C.Item("CRED").Total
                Dim mFALTAS As Double = mDiasFaltantes
                Dim mISR_MesPagoF As Double = mISR_MesPago

                ' A positive net is withheld in 51; a net of exactly 0 writes neither 51 nor 51A.
                If mIMP1_ > 0 Then
                    C.Item("51").Total = mIMP1_
                    C.Item("51A").Total = 0

                ElseIf mIMP1_ < 0 Then


                    ' A negative net is paid only when the period allows subsidy. With paid days,
                    ' IMP1 and CRED are prorated over mDiasPago and CRED is capped at mTopeCRED.
                    ' Example: IMP1 50, CRED 120, 15 days with 10 paid give 33.33, 80 and a net of
                    ' -46.67.
                    If mPERIODO.Aplica_Subs = True Then

                        If mFALTAS > 0 Then
                            C.Item("IMP1").Total = (C.Item("IMP1").Total / mDiasPago) * mFALTAS
                            C.Item("CRED").Total = (C.Item("CRED").Total / mDiasPago) * mFALTAS
                            C.Item("CRED").Total = IIf(C.Item("CRED").Total > mTopeCRED, mTopeCRED, C.Item("CRED").Total)
                            mIMP1_ = C.Item("IMP1").Total - C.Item("CRED").Total
                        End If

                        C.Item("51").Total = 0
                        ' 51A never goes below -mTopeCRED: with a cap of 40, the -46.67 above
                        ' becomes -40.
                        C.Item("51A").Total = IIf(mIMP1_ < 0 And mIMP1_ * -1 > mTopeCRED, mTopeCRED * -1, mIMP1_)
                    Else
                        ' Without subsidy the net is dropped: CRED is made equal to IMP1 and both
                        ' 51 and 51A are 0.
                        C.Item("51").Total = 0
                        C.Item("51A").Total = 0
                        C.Item("CRED").Total = C.Item("IMP1").Total
                    End If
                End If

            End If

            If P.IsMesFin Then
                Dim mCRED_Hasta_Mes_Anterior As Double
                Dim mCRED_Del_Mes As Double
                Dim mP57_Acu As Double

                ' Subsidy already given in the month, never counted above mTopeCRED.
                mCRED_Hasta_Mes_Anterior = IIf(A.Item("CRED").AcumuladoMensual > mTopeCRED, mTopeCRED, A.Item("CRED").AcumuladoMensual)

                Dim mPercGravMens As Double
                Dim mPercGravMensAcu As Double

                mPercGravMens = 0

                mPercGravMens = C.Item("PGR1").Total + C.Item("PSGR").Total

                '---------------------------------------------------------------------------------------------------------------------------
                '-> Percepción Gravada Acumulada Mensual (056)
                '-> Este rengo es igual a la Percepción Gravada del mes, mas la Percepción Gravada de meses anteriores
                '-> Código de rengo: 056
                '-> Se usa para obtener el ISR y Subsidio Calculado del Mes.
                '-> ISR Calculado del Mes - Subsidio Calculado del Mes.
                '-> Este resultado, todos saldos a favor generados, se restan si los hay (476).

                mPercGravMensAcu = A.Item("PGR1").AcumuladoMensual + C("PGR1").Total + A.Item("PSGR").AcumuladoMensual + C("PSGR").Total
                '---------------------------------------------------------------------------------------------------------------------------

                mP57_Acu = A.Item("PERC").AcumuladoMensual + A.Item("PGR1").AcumuladoMensual

                ' The settlement runs only when both this payment and the month have a positive
                ' taxable base. Otherwise IMP1, CRED and the results keep their earlier values
                ' until the captures below.
                If mPercGravMens > 0.0 And mPercGravMensAcu > 0.0 Then

                    TI = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mPercGravMensAcu)
                    CRED = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mPercGravMensAcu)

                    Lim_Inf1 = TI.LimiteInferior
                    Cuota_Fija1 = TI.CuotaFija
                    Excedente1 = TI.Excedente / 100
                    EnteraISR1 = (mPercGravMensAcu - Lim_Inf1) * Excedente1 + Cuota_Fija1

                    mIMP1 = EnteraISR1
                    mCRED1 = CRED.CuotaFija

                    ' Only the part not yet charged goes into this payment. Example: month's tax
                    ' 1400 with 1000 already in IMP1 gives 400; month's subsidy 200 with 150
                    ' already given gives 50.
                    C.Item("IMP1").Total = mIMP1 - A.Item("IMP1").AcumuladoMensual
                    C.Item("CRED").Total = mCRED1 - mCRED_Hasta_Mes_Anterior
                    C.Item("CRED").Total = IIf(C.Item("CRED").Total > mTopeCRED, mTopeCRED, C.Item("CRED").Total)

                    ' When more tax was already charged than is due and there is no subsidy, the
                    ' excess becomes a refund in 890Z if refunds apply, and IMP1 is set to 0. This
                    ' path writes no 51 or 51A.
                    If C.Item("IMP1").Total < 0 And C.Item("CRED").Total = 0.0 Then

                        If T.Aplica_Dev_ISR Then
                            C.Item("890Z").Total = C.Item("IMP1").Total * -1
                        End If
                        C.Item("IMP1").Total = 0
                    Else

                        'Buscar el monto entero
                        If mCRED_Hasta_Mes_Anterior < 0 Then
                            If C.Item("CRED").Total > mTopeCRED Then
                                If mDiasFaltantes > 0 Then
                                    C.Item("CRED").Total = (C.Item("CRED").Total / 30) * mDiasFaltantes
                                End If
                            End If
                        Else
                            ' If earlier subsidy plus this one would pass the cap, CRED is set to
                            ' the cap itself.
                            If mCRED_Hasta_Mes_Anterior + C.Item("CRED").Total > mTopeCRED Then
                                C.Item("CRED").Total = mTopeCRED
                            End If
                        End If

                        ' mISR is this payment's net; mISR_MesPago_Otros is the whole month's tax
                        ' minus subsidy, which drives the refund branches.
                        mISR = C.Item("IMP1").Total - C.Item("CRED").Total
                        mISR_MesPago_Otros = mIMP1 - mCRED1

                        ' Without refunds a positive net is withheld. A zero or negative one is
                        ' reduced by the month's accumulated 51A and capped at -mTopeCRED before
                        ' anything is paid.
                        If T.Aplica_Dev_ISR = False Then

                            If mISR > 0 Then
                                'Se le retiene ISR mas, no le genera saldo. 
                                C.Item("51").Total = mISR
                                C.Item("51A").Total = 0
                                C.Item("890Z").Total = 0
                            Else

                                mISR -= A.Item("51A").AcumuladoMensual

                                If mISR < 0 And mISR * -1 > mTopeCRED Then
                                    mISR = mTopeCRED * -1
                                End If

                                'Saldo a Favor usando la formula del Art 113 fraccion  ll inciso a)
                                If mISR < 0 Then
                                    C.Item("51").Total = 0
                                    ' A negative net is prorated by paid days. It is divided by
                                    ' mDiasPago when the month already has PERC or PGR1
                                    ' accumulated, by DiasProyecta otherwise, and becomes 0 with
                                    ' no paid days. Example: -40 with 10 of 15 days gives -26.67.
                                    If mP57_Acu > 0 Then
                                        mISR = IIf(mDiasFaltantes > 0, ((mISR / mDiasPago) * mDiasFaltantes), 0)
                                    Else
                                        mISR = IIf(mDiasFaltantes > 0, ((mISR / mdiasproyecta) * mDiasFaltantes), 0)
                                    End If

                                    ' A net of 0 here means nothing is paid, so CRED is made equal
                                    ' to IMP1.
                                    If mISR = 0 Then
                                        C.Item("CRED").Total = C.Item("IMP1").Total
                                    End If

                                    C.Item("51A").Total = IIf(mISR < 0 And mISR * -1 > mTopeCRED, mTopeCRED * -1, mISR)
                                    C.Item("890Z").Total = 0
                                    C.Item("590Z").Total = 0
                                Else
                                    'Generar Saldo a favor de Cobro de Subsidio
                                    C.Item("51").Total = 0
                                    ' A net that turned positive after the accumulated 51A was
                                    ' taken off goes to 590Z. When T.Aplica_Cobro_Subs is off,
                                    ' 590Z becomes 0 and CRED is set equal to IMP1.
                                    C.Item("51A").Total = 0
                                    C.Item("890Z").Total = 0
                                    C.Item("590Z").Total = mISR

                                    If T.Aplica_Cobro_Subs = False And C.Item("590Z").Total > 0 Then
                                        C.Item("590Z").Total = 0
                                        C.Item("CRED").Total = C.Item("IMP1").Total

                                    End If
                                End If
                            End If

                        Else

                            ' With refunds on, tax withheld earlier in the month and a negative
                            ' net, the whole month's net decides. A positive month net refunds its
                            ' difference from the accumulated 51 in 890Z.
                            If A.Item("51").AcumuladoMensual > 0.0 And mISR < 0.0 Then

                                If mISR_MesPago_Otros > 0.0 Then
                                    mISR_MesPago_Otros = mISR_MesPago_Otros - A.Item("51").AcumuladoMensual
                                    C.Item("890Z").Total = IIf(mISR_MesPago_Otros < 0, mISR_MesPago_Otros * -1, mISR_MesPago_Otros)
                                    C.Item("51").Total = 0.0
                                    C.Item("51A").Total = 0.0
                                ElseIf mISR_MesPago_Otros < 0.0 And T.Aplica_Dev_ISR = True Then

                                    ' When the month net is negative and the accumulated 51
                                    ' exceeds its size, the whole accumulated 51 is refunded in
                                    ' 890Z.
                                    If A.Item("51").AcumuladoMensual > 0.0 And A.Item("51").AcumuladoMensual > (mISR_MesPago_Otros * -1) Then
                                        C.Item("890Z").Total = A.Item("51").AcumuladoMensual
                                        C.Item("51").Total = 0.0
                                        C.Item("51A").Total = 0.0
                                    Else

                                        If A.Item("51").AcumuladoMensual > 0.0 And A.Item("51").AcumuladoMensual < (mISR_MesPago_Otros * -1) Then

                                            ' Otherwise the month net is prorated over
                                            ' DiasProyecta by paid days and compared again with
                                            ' the accumulated 51. If still larger in size it is
                                            ' paid in 51A within the cap; if smaller, the
                                            ' accumulated 51 is refunded.
                                            mISR_MesPago_Otros = (mISR_MesPago_Otros / mdiasproyecta) * mDiasFaltantes

                                            If A.Item("51").AcumuladoMensual > 0.0 And A.Item("51").AcumuladoMensual < (mISR_MesPago_Otros * -1) Then
                                                C.Item("51A").Total = IIf(mISR_MesPago_Otros < 0 And mISR_MesPago_Otros * -1 > mTopeCRED, mTopeCRED * -1, mISR_MesPago_Otros)
                                                If mISR_MesPago_Otros = 0.0 Then
                                                    C.Item("CRED").Total = C.Item("IMP1").Total
                                                End If
                                            Else

                                                If A.Item("51").AcumuladoMensual > 0.0 And A.Item("51").AcumuladoMensual > (mISR_MesPago_Otros * -1) Then
                                                    C.Item("890Z").Total = A.Item("51").AcumuladoMensual
                                                End If
                                            End If

                                            C.Item("590Z").Total = 0.0
                                            C.Item("51").Total = 0.0
                                        End If
                                    End If
                                End If

                            ElseIf mISR > 0.0 Then

                                ' Positive net with refunds: all four results are cleared. A
                                ' positive month net minus the accumulated 51 is then withheld in
                                ' 51, or refunded in 890Z when negative. Example: month net 1200
                                ' with 1500 withheld gives 890Z 300.
                                C.Item("51").Total = 0.0
                                C.Item("51A").Total = 0.0
                                C.Item("890Z").Total = 0.0
                                C.Item("590Z").Total = 0.0

                                If mISR_MesPago_Otros > 0 Then
                                    mISR = mISR_MesPago_Otros - A.Item("51").AcumuladoMensual

                                    If mISR > 0.0 Then
                                        C.Item("51").Total = mISR
                                    Else
                                        C.Item("890Z").Total = mISR * -1
                                    End If
                                Else
                                    ' A month net of 0 or below is compared with the accumulated
                                    ' 51A, and the size of the difference goes to 590Z, subject to
                                    ' T.Aplica_Cobro_Subs.
                                    mISR = mISR_MesPago_Otros - A.Item("51A").AcumuladoMensual
                                    C.Item("590Z").Total = IIf(mISR > 0, mISR, mISR * -1)

                                    If T.Aplica_Cobro_Subs = False And C.Item("590Z").Total > 0 Then
                                        C.Item("590Z").Total = 0
                                        C.Item("CRED").Total = C.Item("IMP1").Total
                                    End If
                                End If

                            ElseIf mISR < 0 Then
                                ' Negative net with refunds on and no withheld 51: it is prorated
                                ' by paid days as in the branch without refunds, capped at
                                ' -mTopeCRED and paid in 51A.
                                If mP57_Acu > 0 Then
                                    mISR = IIf(mDiasFaltantes > 0, ((mISR / mDiasPago) * mDiasFaltantes), 0)
                                Else
                                    mISR = IIf(mDiasFaltantes > 0, ((mISR / mdiasproyecta) * mDiasFaltantes), 0)
                                End If

                                If mISR < 0 And mISR * -1 > mTopeCRED Then
                                    mISR = mTopeCRED * -1
                                End If

                                If mISR = 0 Then
                                    C.Item("CRED").Total = C.Item("IMP1").Total
                                End If

                                C.Item("51A").Total = mISR
                                C.Item("51").Total = 0.0
                                C.Item("590Z").Total = 0
                                C.Item("890Z").Total = 0

                                ' A positive 51A is moved to 590Z, subject to T.Aplica_Cobro_Subs,
                                ' and 51, 51A and 890Z are cleared. The test after that can then
                                ' refund the accumulated 51 in 890Z.
                                If C.Item("51A").Total > 0.0 Then
                                    C.Item("590Z").Total = C.Item("51A").Total
                                    If T.Aplica_Cobro_Subs = False And C.Item("590Z").Total > 0 Then
                                        C.Item("590Z").Total = 0
                                        C.Item("CRED").Total = C.Item("IMP1").Total
                                    End If

                                    C.Item("51").Total = 0
                                    C.Item("51A").Total = 0
                                    C.Item("890Z").Total = 0

                                    If C.Item("51").Total < A.Item("51").AcumuladoMensual And T.Aplica_Dev_ISR = True Then
                                        C.Item("890Z").Total = C.Item("51").Total - A.Item("51").AcumuladoMensual
                                        C.Item("51").Total = 0
                                        C.Item("51A").Total = 0
                                        C.Item("890Z").Total = IIf(C.Item("890Z").Total < 0, C.Item("890Z").Total * -1, C.Item("890Z").Total)
                                    End If
                                End If

                            End If
                        End If
                    End If
                End If
            End If

            ' Captures run in the order 51, 51A, 890Z, 590Z, IMP1, and each clears the other
            ' results, so the last captured one wins. A captured IMP1 also puts its amount into
            ' 51. Example: with 51 and 590Z both captured, only 590Z remains.
            If C.Item("51").Capturado Then
                C.Item("51").Total = C.Item("51").Cap1
                C.Item("51A").Total = 0
                C.Item("890Z").Total = 0
                C.Item("590Z").Total = 0
            End If

            If C.Item("51A").Capturado Then
                C.Item("51").Total = 0
                C.Item("51A").Total = C.Item("51A").Cap1
                C.Item("890Z").Total = 0
                C.Item("590Z").Total = 0
            End If

            If C.Item("890Z").Capturado Then
                C.Item("51").Total = 0
                C.Item("51A").Total = 0
                C.Item("890Z").Total = C.Item("890Z").Cap1
                C.Item("590Z").Total = 0
            End If
            If C.Item("590Z").Capturado Then
                C.Item("51").Total = 0
                C.Item("51A").Total = 0
                C.Item("890Z").Total = 0
                C.Item("590Z").Total = C.Item("590Z").Cap1
            End If
            If C.Item("IMP1").Capturado Then
                C.Item("IMP1").Total = C.Item("IMP1").Cap1
                C.Item("51").Total = C.Item("IMP1").Total
                C.Item("51A").Total = 0
                C.Item("890Z").Total = 0
                C.Item("590Z").Total = 0
            End If

            ' A captured CRED replaces CRED alone; 51 and 51A are not recomputed from it.
            If C.Item("CRED").Capturado Then
                C.Item("CRED").Total = C.Item("CRED").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("CalculaISRNominaIncisoCMixto (" & T.Clave.Trim & "): " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' ISR for a settlement. It taxes this payment's PGR1 plus the month's accumulated PGR1 with
    ''' tables 113 and 115, subtracts what the month already charged, and routes the net into 51,
    ''' 51A or 890Z. AplicaPagoSubs decides whether a negative net may be paid, and T.Aplica_Dev_ISR
    ''' whether excess withholding is refunded.
    ''' </summary>
    Public Sub CalculaISRFiniquitoIncisoC(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)
        Dim T As CLS_TRABAJADORc
        Dim C As CLS_COLLECTION_CONCEPTOS
        Dim A As CLS_COLLECTION_CONCEPTOS

        Dim Lim_Inf1 As Double
        Dim Cuota_Fija1 As Double
        Dim Excedente1 As Double
        Dim EnteraISR1 As Double
        Dim mIMP1 As Double
        Dim mCRED1 As Double

        Try
            T = mTRABAJADOR
            C = mCONCEPTOS
            A = mANUALES

            Dim mDIAS_FALT As Double
            ' Only DVIG counts as paid days here; it prorates a negative net below.
            mDIAS_FALT = C("DVIG").Total

            Dim mSueldoNeto As Double
            ' A captured PGR1 is the whole base; otherwise the month's accumulated PGR1 is added
            ' to this payment's.
            If C.Item("PGR1").Capturado Then
                C.Item("PGR1").Total = C.Item("PGR1").Cap1
                mSueldoNeto = C.Item("PGR1").Total
            Else
                mSueldoNeto = C.Item("PGR1").Total + A.Item("PGR1").AcumuladoMensual
            End If

            ' If either IMP1 or CRED is captured, both take their Cap1 and no table is read, so
            ' EnteraISR1 and mCRED1 stay 0 for the tests below.
            If C.Item("IMP1").Capturado Or C.Item("CRED").Capturado Then
                C.Item("IMP1").Total = C.Item("IMP1").Cap1
                C.Item("CRED").Total = C.Item("CRED").Cap1
            Else
                'Calcula la tabla del ISR en el Mes vigente y la Vigencia
                Dim TI As CLS_TABLAS_IMPUESTOS
                Dim CRED As CLS_TABLAS_IMPUESTOS
                TI = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mSueldoNeto)
                CRED = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mSueldoNeto)
                Dim CRED_V As CLS_TABLAS_IMPUESTOS
                CRED_V = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mSueldoNeto)

                Lim_Inf1 = TI.LimiteInferior
                Cuota_Fija1 = TI.CuotaFija
                Excedente1 = TI.Excedente / 100
                ' Same marginal formula as the payroll routines. Example: base 9000,
                ' LimiteInferior 8000, Excedente 10 and CuotaFija 500 give 600.
                EnteraISR1 = (mSueldoNeto - Lim_Inf1) * Excedente1 + Cuota_Fija1
                mCRED1 = CRED_V.CuotaFija

                'ISR en el mes pago
                Dim mISR_MesPago As Double
                Dim mISR_MesPago_V As Double
                mISR_MesPago = EnteraISR1
                mISR_MesPago_V = mCRED1

                ' When both the month's IMP1 and this tax are positive, only the part not yet
                ' charged is kept, so 600 with 250 charged gives 350. The same rule applies to
                ' CRED just below.
                If A.Item("IMP1").AcumuladoMensual > 0.0 And EnteraISR1 > 0.0 Then
                    'Se obtiene el monto efectivo del ISR Pagar en Vigencia y mes Vigente.
                    C.Item("IMP1").Total = EnteraISR1 - A.Item("IMP1").AcumuladoMensual
                Else
                    C.Item("IMP1").Total = EnteraISR1

                End If


                If A.Item("CRED").AcumuladoMensual > 0.0 And mCRED1 > 0.0 Then
                    'Con esto se obtiene el importe Real de Subsidio al Empleo a pagar en Vigencia y mes Vigente.
                    C.Item("CRED").Total = mCRED1 - A.Item("CRED").AcumuladoMensual
                Else
                    C.Item("CRED").Total = mCRED1

                End If
            End If

            Dim mISR_Mes_No_Fin As Double
            Dim mISR_Mes_No_Fin_V As Double

            'Sólo aplica para Vigencia o Finiquitos
            mISR_Mes_No_Fin = C.Item("IMP1").Total - C.Item("CRED").Total
            ' mISR_Mes_No_Fin is this payment's net; mISR_Mes_No_Fin_V is the whole month's tax
            ' minus subsidy.
            mISR_Mes_No_Fin_V = EnteraISR1 - mCRED1

            'Acumulados. Se utiliza para crear saldos a favor.

            If A.Item("51").AcumuladoMensual > 0.0 And mISR_Mes_No_Fin < 0.0 Then

                'Calcula ISR para la neta en un modo de tabla
                If mISR_Mes_No_Fin_V > 0.0 Then

                    ' With tax withheld in the month and a negative net, a positive month net is
                    ' compared with the withheld 51. The difference is refunded in 890Z when
                    ' refunds apply. Example: month net 900 and 1000 withheld give 890Z 100. An
                    ' exact match zeroes IMP1, CRED and every result.
                    mISR_Mes_No_Fin_V -= A.Item("51").AcumuladoMensual
                    If mISR_Mes_No_Fin_V <> 0 Then
                        C.Item("890Z").Total = IIf(mISR_Mes_No_Fin_V < 0, mISR_Mes_No_Fin_V * -1, mISR_Mes_No_Fin_V)
                        C.Item("890Z").Total = IIf(T.Aplica_Dev_ISR, C.Item("890Z").Total, 0)

                        C.Item("51").Total = 0.0
                        C.Item("51A").Total = 0.0
                    Else
                        'El ISR del mes y el 51 es igual por lo que se cancelan y no se genera nada.
                        C.Item("51").Total = 0.0
                        C.Item("51A").Total = 0.0
                        C.Item("CRED").Total = 0.0
                        C.Item("IMP1").Total = 0.0
                        C.Item("890Z").Total = 0.0

                    End If

                ElseIf mISR_Mes_No_Fin_V < 0.0 And T.Aplica_Dev_ISR = True Then


                    'Si genero un Acumulado de 51 se le iguala el 890Z pq es un importe negativo de ISR para pagar en la vigencia
                    'solo se acumulo el 51.
                    If A.Item("51").AcumuladoMensual > 0.0 And A.Item("51").AcumuladoMensual > (mISR_Mes_No_Fin_V * -1) Then
                        ' A negative month net smaller in size than the withheld 51 refunds the
                        ' whole withheld 51.
                        C.Item("890Z").Total = A.Item("51").AcumuladoMensual
                        C.Item("890Z").Total = IIf(T.Aplica_Dev_ISR, C.Item("890Z").Total, 0)
                        C.Item("51").Total = 0.0
                        C.Item("51A").Total = 0.0

                    ElseIf A.Item("51").AcumuladoMensual > 0.0 And A.Item("51").AcumuladoMensual < (mISR_Mes_No_Fin_V * -1) Then
                        'El saldo a favor supera mis días.
                        C.Item("51").Total = 0.0
                        ' A negative month net larger in size than the withheld 51 pays nothing,
                        ' and CRED is made equal to IMP1. If the two are equal, neither branch
                        ' runs.
                        C.Item("51A").Total = 0.0
                        C.Item("CRED").Total = C.Item("IMP1").Total
                        C.Item("890Z").Total = 0.0
                    End If

                End If

            Else

                ' With withheld 51, tax due and no subsidy, the tax is reduced by the withheld 51
                ' in place of the accumulated IMP1 used above. Example: 600 - 250 = 350 becomes
                ' the net.
                If A.Item("51").AcumuladoMensual > 0.0 And EnteraISR1 > 0.0 And mCRED1 = 0.0 Then

                    C.Item("IMP1").Total = EnteraISR1 - A.Item("51").AcumuladoMensual
                    mISR_Mes_No_Fin = C.Item("IMP1").Total

                End If

                ' A positive net is withheld in 51.
                If mISR_Mes_No_Fin > 0.0 Then
                    C.Item("51").Total = mISR_Mes_No_Fin
                    C.Item("51A").Total = 0
                    C.Item("890Z").Total = 0

                ElseIf mISR_Mes_No_Fin < 0 Then
                    If AplicaPagoSubs = True Then
                        'SI se puede Pagar el SUBSIDIO EN VIGENCIA.
                        If mDIAS_FALT > 0 Then
                            ' A negative net is paid only with AplicaPagoSubs, prorated by DVIG
                            ' over DiasProyecta when DVIG is positive. Example: -90 with 10 days
                            ' and DiasProyecta 30 gives -30.
                            C.Item("51A").Total = (mISR_Mes_No_Fin / gPARAMS02.DiasProyecta) * mDIAS_FALT
                        Else
                            C.Item("51A").Total = mISR_Mes_No_Fin
                        End If
                    Else
                        'NO se puede pagar subsidio en la vigencia.
                        C.Item("51A").Total = 0
                        ' Without AplicaPagoSubs the net is dropped: the results are 0 and CRED is
                        ' set equal to IMP1.
                        C.Item("51").Total = 0
                        C.Item("890Z").Total = 0
                        C.Item("CRED").Total = C.Item("IMP1").Total

                    End If

                    'SI se genero el monto de CRED en la VIGENCIA.
                    If C.Item("51A").Total > 0.0 Then
                        ' A positive 51A is moved into 51. If that is below the withheld 51 and
                        ' refunds are on, the difference is refunded in 890Z and 51 is cleared.
                        C.Item("51").Total = C.Item("51A").Total
                        C.Item("51A").Total = 0
                        C.Item("890Z").Total = 0

                        If C.Item("51").Total < A.Item("51").AcumuladoMensual And T.Aplica_Dev_ISR = True Then
                            C.Item("890Z").Total = IIf(T.Aplica_Dev_ISR = True, (C.Item("51").Total - A.Item("51").AcumuladoMensual), 0)
                            C.Item("890Z").Total = IIf(C.Item("890Z").Total < 0, C.Item("890Z").Total * -1, C.Item("890Z").Total)
                            C.Item("51").Total = 0
                            C.Item("51A").Total = 0
                        End If
                    End If
                End If
            End If

            'CRED < 0 , IMP1 < 0. Cancela CRED y genera ISR 890Z
            If C.Item("CRED").Total < 0.0 And C.Item("IMP1").Total < 0.0 Then
                ' When both CRED and IMP1 are negative, the size of IMP1 is refunded in 890Z if
                ' refunds apply, and every other result is cleared.
                C.Item("890Z").Total = IIf(T.Aplica_Dev_ISR = True, (C.Item("IMP1").Total * -1), 0)
                C.Item("51").Total = 0
                C.Item("51A").Total = 0
                C.Item("CRED").Total = 0
                C.Item("IMP1").Total = 0.0
            End If


            ' Only 51A and 890Z captures are applied at the end, and they don't clear the other
            ' results.
            If C.Item("51A").Capturado Then
                C.Item("51A").Total = C.Item("51A").Cap1
            End If

            If C.Item("890Z").Capturado Then
                C.Item("890Z").Total = C.Item("890Z").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("CalculaISRFiniquitoIncisoC (" & T.Clave.Trim & "): " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the provision stored in PIMSP as the sum of eight parts. Each part is a daily amount
    ''' times a day count times a rate from the latest dbPORCIMSS row. Two of the parts are also
    ''' kept on their own in PROIV and PROCV.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_G_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim P As CLS_PERIODO
        Dim C As CLS_COLLECTION_CONCEPTOS
        Dim T As CLS_TRABAJADORc
        Dim A As CLS_COLLECTION_CONCEPTOS

        Try
            P = mPERIODO
            C = mCONCEPTOS
            T = mTRABAJADOR
            A = mANUALES

            Dim mUMA As Double
            ' The daily unit is UMA_Diario when the PIMSP concept's AplicaUma is SI, and
            ' SalarioMinimoDf otherwise. Three and 25 times it mark the excess and capping
            ' thresholds below.
            mUMA = IIf(C.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim m25UMAs As Double
            m25UMAs = mUMA * 25
            Dim m3UMAs As Double
            m3UMAs = mUMA * 3

            Dim mDiasDelMes As Integer
            mDiasDelMes = DateTime.DaysInMonth(Year(P.FechaInicial), Month(P.FechaInicial))

            Dim mDiasProv As Integer
            Dim mDiasPremio As Integer
            mDiasProv = 0

            ' One extra day is provisioned for a 15-day Q-category payment that closes a 31-day
            ' month, when the worker's TipoTrabajador starts with C and PagoConfianza is on.
            ' Example: the second half of a 31-day month counts 16 days. The two functions below
            ' repeat this test.
            If mDiasDelMes = 31 And P.Dias = 15 And
                Mid(P.Categoria, 1, 1) = "Q" And
                P.IsMesFin = True And
                Mid(T.TipoTrabajador.Trim, 1, 1) = "C" And
                gPARAMS02.PagoConfianza = True Then mDiasProv = 1

            Dim mPERC_CV_CF_FON_MAX_MIN_UMS, mPERCV As Double,
                SGM_MENOS_3UMAs, mPERCV_3_UMAS, mPERCV_3_UMAS_PERCEP, VALOR As Double
            Dim DNOM, DPEND As Double

            Dim mDatoCFP As Double
            Dim mDatoCPP As Double
            Dim mDatoPDP As Double
            Dim mDatoCRPP As Double
            Dim mDatoIVP As Double
            Dim mDatoGuard As Double
            Dim mDatoIVST As Double
            Dim mDatoRetiro As Double
            Dim mDatoCVP As Double
            Dim mDatoAPINF As Double
            Dim mFILAS() As DataRow
            Dim mFILA As DataRow
            Dim mDatoRiesgoTrabajo As Double

            mDatoAPINF = 0

            'SE OBTIENEN EL PORCENTAJE ACTUAL DE DESCUENTO Y DE DATOS PATRONALES
            mFILAS = dbPORCIMSS.Select("FECHA<='" & P.FechaFinal & "'", "FECHA DESC")
            ' Rates come from the most recent row dated no later than the period's end. With no row every rate
            ' stays 0, and so do the provisions. A null retiro, cvp or APINF counts as 0.
            If mFILAS.Length > 0 Then
                mFILA = mFILAS(0)
                mDatoCFP = mFILA.Item("cfp")
                mDatoCPP = mFILA.Item("cpp")
                mDatoPDP = mFILA.Item("pdp")
                mDatoCRPP = mFILA.Item("crpp")
                mDatoIVP = mFILA.Item("ivp")
                mDatoGuard = mFILA.Item("guard")
                mDatoIVST = mFILA.Item("ivst")
                mDatoRetiro = IIf(Not IsDBNull(mFILA.Item("retiro")), mFILA.Item("retiro"), 0)
                mDatoCVP = IIf(Not IsDBNull(mFILA.Item("cvp")), mFILA.Item("cvp"), 0)
                mDatoAPINF = IIf(Not IsDBNull(mFILA.Item("APINF")), mFILA.Item("APINF"), 0)
            End If

            'DIAS TRABAJADOS
            Dim mDIAS_FALT40 As Integer, mDIAS_INCAP As Integer
            ' CalDiasProvisiones limits the absence days so the month never loses more than 7;
            ' incapacity days are this payment's DINCAP only.
            mDIAS_FALT40 = CalDiasProvisiones(A.Item("DAUS").AcumuladoMensual, C.Item("DAUS").Total)
            mDIAS_INCAP = C.Item("DINCAP").Total

            'Obtiene el porcentaje del factor de riesgo
            mFILAS = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            ' The RIESGO_TRABAJO rate comes from the worker's row in gdtREgPATRONALES and is 0
            ' when there is none.
            If mFILAS.Length > 0 Then
                mFILA = mFILAS(0)
                mDatoRiesgoTrabajo = mFILA.Item("RIESGO_TRABAJO")
            Else
                mDatoRiesgoTrabajo = 0
            End If

            Dim mParte_Cuota_Fija_Patronal As Double
            Dim mParte_Cuota_Fija_Patronal_VAR As Double
            Dim mExcedente_Cuota_Fija_Patronal As Double
            Dim mPrestacion_en_Dinero_Pensionado As Double
            Dim mPActInvAux As Double
            Dim mPActNoInvAux As Double
            Dim mPActInvAux_Topado As Double
            Dim mPActNoInvAux_Topado As Double
            Dim mDIAS_PROV As Integer

            ' The first four parts use paid days D = P.Dias + the extra day - incapacity days. The
            ' fixed part uses the daily unit rather than the worker's wage. Example: unit 100, D
            ' 15 and cfp 20 give 300.
            mParte_Cuota_Fija_Patronal = mUMA * (P.Dias + mDiasProv - mDIAS_INCAP) * (mDatoCFP / 100)

            If mTRABAJADOR.SueldoIntegrado > m3UMAs Then
                ' Only the wage above 3 units pays cpp. Example: unit 100, SueldoIntegrado 450, D
                ' 15 and cpp 1.1 give 150 * 15 * 0.011 = 24.75.
                mExcedente_Cuota_Fija_Patronal = (mTRABAJADOR.SueldoIntegrado - m3UMAs) * (P.Dias + mDiasProv - mDIAS_INCAP) * (mDatoCPP / 100)
            Else
                mExcedente_Cuota_Fija_Patronal = 0
            End If

            mPrestacion_en_Dinero_Pensionado = mTRABAJADOR.SueldoIntegrado * (P.Dias + mDiasProv - mDIAS_INCAP) * (mDatoPDP / 100)

            mPActInvAux = mTRABAJADOR.SueldoIntegrado * (P.Dias + mDiasProv - mDIAS_INCAP) * (mDatoCRPP / 100)

            ' This part and the ones after it also subtract the limited absence days, which the
            ' four parts above don't. Example: SueldoIntegrado 450, 15 days less 2 absences and a
            ' rate of 0.5 give 450 * 13 * 0.005 = 29.25.
            mPActNoInvAux = mTRABAJADOR.SueldoIntegrado * (P.Dias + mDiasProv - (mDIAS_INCAP + mDIAS_FALT40)) * (mDatoRiesgoTrabajo / 100)

            ' At 25 units or more, the ivp part uses the unit times ivst in place of the wage;
            ' below that, the wage itself.
            If mTRABAJADOR.SueldoIntegrado >= m25UMAs Then
                mPActInvAux_Topado = (mUMA) * mDatoIVST * (P.Dias + mDiasProv - (mDIAS_INCAP + mDIAS_FALT40)) * (mDatoIVP / 100)
            Else
                mPActInvAux_Topado = (mTRABAJADOR.SueldoIntegrado) * (P.Dias + mDiasProv - (mDIAS_INCAP + mDIAS_FALT40)) * (mDatoIVP / 100)
            End If

            Dim mCVP As Double

            mCVP = mTRABAJADOR.SueldoIntegrado * (P.Dias + mDiasProv - (mDIAS_INCAP + mDIAS_FALT40)) * (mDatoGuard / 100)

            Dim mCVP_VAR As Double
            Dim mACP As Double, mACP_VAR As Double
            Dim AUX As Double, AUX_C As Double
            Dim TOTAL As Double

            ' The cvp part follows the same 25-unit rule as the ivp part.
            If mTRABAJADOR.SueldoIntegrado >= m25UMAs Then
                mPActNoInvAux_Topado = mUMA * mDatoIVST * (P.Dias + mDiasProv - (mDIAS_INCAP + mDIAS_FALT40)) * (mDatoCVP / 100)
                mCVP_VAR = C.Item("DNOM").Total
                mACP_VAR = C.Item("DPEND").Total
                mACP = mUMA * mDatoIVST * (mDatoAPINF / 100)
            Else
                mPActNoInvAux_Topado = mTRABAJADOR.SueldoIntegrado * (P.Dias + mDiasProv - (mDIAS_INCAP + mDIAS_FALT40)) * (mDatoCVP / 100)
                mCVP_VAR = mTRABAJADOR.SueldoIntegrado
                mACP_VAR = C.Item("DNOM").Total
                mACP = C.Item("DPEND").Total
                mACP = mACP * (mDatoAPINF / 100)
            End If

            ' PROIV and PROCV keep the ivp and cvp parts; PIMSP adds all eight parts, those two
            ' included.
            C.Item("PROIV").Total = mPActInvAux_Topado
            C.Item("PROCV").Total = mPActNoInvAux_Topado

            C.Item("PIMSP").Total = mParte_Cuota_Fija_Patronal + mExcedente_Cuota_Fija_Patronal + mPrestacion_en_Dinero_Pensionado +
                mPActInvAux + mPActNoInvAux + mPActInvAux_Topado + mCVP + mPActNoInvAux_Topado

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_G_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Provisions 5% of SueldoIntegrado for P.Dias plus the extra day, less the limited absence
    ''' days; incapacity days are not taken off here. Example: 500 * (15 - 2) * 0.05 = 325.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_G_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim P As CLS_PERIODO
        Dim C As CLS_COLLECTION_CONCEPTOS
        Dim T As CLS_TRABAJADORc
        Dim A As CLS_COLLECTION_CONCEPTOS

        Try
            T = mTRABAJADOR
            C = mCONCEPTOS
            P = mPERIODO
            A = mANUALES


            Dim mDiasDelMes As Integer
            mDiasDelMes = DateTime.DaysInMonth(Year(P.FechaInicial), Month(P.FechaInicial))

            Dim mDiasProv As Integer
            Dim mDiasPremio As Integer
            mDiasProv = 0

            If mDiasDelMes = 31 And P.Dias = 15 And
                Mid(P.Categoria, 1, 1) = "Q" And
                P.IsMesFin = True And
                Mid(T.TipoTrabajador.Trim, 1, 1) = "C" And
                gPARAMS02.PagoConfianza = True Then mDiasProv = 1

            'DIAS TRABAJADOS
            Dim mDIAS_FALT40 As Integer
            mDIAS_FALT40 = CalDiasProvisiones(A.Item("DAUS").AcumuladoMensual, C.Item("DAUS").Total)

            C.Item("PINFP").Total = T.SueldoIntegrado * (P.Dias + mDiasProv - mDIAS_FALT40) * 0.05

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_G_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same day base as the function above, at 2%. Example: 500 * 13 * 0.02 = 130.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_G_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim P As CLS_PERIODO
        Dim C As CLS_COLLECTION_CONCEPTOS
        Dim T As CLS_TRABAJADORc
        Dim A As CLS_COLLECTION_CONCEPTOS

        Try
            C = mCONCEPTOS
            T = mTRABAJADOR
            P = mPERIODO
            A = mANUALES


            Dim mDiasDelMes As Integer
            mDiasDelMes = DateTime.DaysInMonth(Year(P.FechaInicial), Month(P.FechaInicial))

            Dim mDiasProv As Integer
            Dim mDiasPremio As Integer
            mDiasProv = 0

            If mDiasDelMes = 31 And P.Dias = 15 And
                Mid(P.Categoria, 1, 1) = "Q" And
                P.IsMesFin = True And
                Mid(T.TipoTrabajador.Trim, 1, 1) = "C" And
                gPARAMS02.PagoConfianza = True Then mDiasProv = 1

            'DIAS TRABAJADOS
            Dim mDIAS_FALT40 As Integer
            mDIAS_FALT40 = CalDiasProvisiones(A.Item("DAUS").AcumuladoMensual, C.Item("DAUS").Total)

            Dim mSAR As Double
            mSAR = mTRABAJADOR.SueldoIntegrado * (P.Dias + mDiasProv - mDIAS_FALT40) * 0.02
            C.Item("SAR").Total = mSAR

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_G_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits the exempt part of four payments (32, 32A, 32B, 33) from one limit of 90 daily units
    ''' per year of service, filling them in that order. It writes each one's Exento, its Gravado
    ''' and the matching EX total. A captured EX32 overrides the exempt part of 32 only.
    ''' </summary>
    Public Function EXENTOS_INDEMNIZACION_G_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mLimExcento As Double
        Dim mAntiguedad As Integer

        Try
            ' Math.Round sends halves to the even number, so 2.5 years gives 2, and anything at or
            ' below 0 counts as 1 year.
            mAntiguedad = System.Math.Round(mTRABAJADOR.Antiguedad, 0)
            mAntiguedad = IIf(mAntiguedad <= 0, 1, mAntiguedad)

            ' The 32 concept's Exento_UMA flag chooses the unit for all four. Example: unit 100
            ' and 3 years give 100 * 90 * 3 = 27000.
            mLimExcento = IIf(mCONCEPTOS.Item("32").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 90 * mAntiguedad

            Dim mTotalIndem As Double
            Dim mTotalIndem32 As Double
            Dim mTotalIndem32A As Double
            Dim mTotalIndem32B As Double
            Dim mTotalIndem33 As Double

            mTotalIndem = mCONCEPTOS.Item("32").Total + mCONCEPTOS.Item("32A").Total + mCONCEPTOS.Item("32B").Total + mCONCEPTOS.Item("33").Total
            mTotalIndem32 = mCONCEPTOS.Item("32").Total
            mTotalIndem32A = mCONCEPTOS.Item("32A").Total
            mTotalIndem32B = mCONCEPTOS.Item("32B").Total
            mTotalIndem33 = mCONCEPTOS.Item("33").Total

            Dim mTotalIndem32_Excento As Double
            Dim mTotalIndem32A_Excento As Double
            Dim mTotalIndem32B_Excento As Double
            Dim mTotalIndem33_Excento As Double

            mTotalIndem32_Excento = 0.0
            mTotalIndem32A_Excento = 0.0
            mTotalIndem32B_Excento = 0.0
            mTotalIndem33_Excento = 0.0

            ''''''''''''''''''''''''''''''''
            '' RESTAR DEL LIMITE EXCENTO ''
            ''''''''''''''''''''''''''''''''
            If mTotalIndem > 0.0 Then
                ' If everything fits within the limit, each concept is fully exempt; a total of 0
                ' or less leaves all exempt parts at 0.
                If mTotalIndem <= mLimExcento Then
                    mTotalIndem32_Excento = mTotalIndem32
                    mTotalIndem32A_Excento = mTotalIndem32A
                    mTotalIndem32B_Excento = mTotalIndem32B

                    mTotalIndem33_Excento = mTotalIndem33
                Else

                    ' Otherwise the limit is used up in order. Example: limit 9000 with 32 = 6000
                    ' and 32A = 5000 makes 6000 of 32 exempt and 3000 of 32A, and nothing of 32B
                    ' or 33.
                    If mTotalIndem32 >= mLimExcento Then
                        mTotalIndem32_Excento = mLimExcento
                    Else
                        mTotalIndem32_Excento = mTotalIndem32
                        mLimExcento -= mTotalIndem32_Excento

                        If mTotalIndem32A >= mLimExcento Then
                            mTotalIndem32A_Excento = mLimExcento
                        Else
                            mTotalIndem32A_Excento = mTotalIndem32A
                            mLimExcento -= mTotalIndem32A

                            If mTotalIndem32B >= mLimExcento Then
                                mTotalIndem32B_Excento = mLimExcento
                            Else
                                mTotalIndem32B_Excento = mTotalIndem32B
                                mLimExcento -= mTotalIndem32B

                                If mTotalIndem33 >= mLimExcento Then
                                    mTotalIndem33_Excento = mLimExcento
                                Else
                                    mTotalIndem33_Excento = mTotalIndem33
                                End If

                            End If
                        End If
                    End If
                End If
            Else
                mTotalIndem32_Excento = 0.0
                mTotalIndem32A_Excento = 0.0
                mTotalIndem32B_Excento = 0.0
                mTotalIndem33_Excento = 0.0
            End If

            ''''''''''''''''''''''''
            '' ASIGNAR IMPORTES ''
            ''''''''''''''''''''''''

            mCONCEPTOS.Item("EX32").Total = mTotalIndem32_Excento
            mCONCEPTOS.Item("EX32A").Total = mTotalIndem32A_Excento
            mCONCEPTOS.Item("EX32B").Total = mTotalIndem32B_Excento
            mCONCEPTOS.Item("EX33").Total = mTotalIndem33_Excento

            mCONCEPTOS.Item("32").Exento = mTotalIndem32_Excento
            mCONCEPTOS.Item("32A").Exento = mTotalIndem32A_Excento
            mCONCEPTOS.Item("32B").Exento = mTotalIndem32B_Excento
            mCONCEPTOS.Item("33").Exento = mTotalIndem33_Excento

            ' Gravado is what remains of each Total after its exempt part.
            mCONCEPTOS.Item("32").Gravado = mCONCEPTOS.Item("32").Total - mCONCEPTOS.Item("32").Exento
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            mCONCEPTOS.Item("33").Gravado = mCONCEPTOS.Item("33").Total - mCONCEPTOS.Item("33").Exento

            ' A captured EX32 replaces the exempt amount of 32 and recomputes its Gravado; the
            ' other three keep the computed split.
            If mCONCEPTOS.Item("EX32").Capturado Then
                mCONCEPTOS.Item("EX32").Total = mCONCEPTOS.Item("EX32").Cap1
                mCONCEPTOS.Item("32").Exento = mCONCEPTOS.Item("EX32").Cap1
                mCONCEPTOS.Item("32").Gravado = mCONCEPTOS.Item("32").Total - mCONCEPTOS.Item("32").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("EXENTOS_INDEMNIZACION_G_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>The whole years from one date to another: an anniversary after the second date is not counted.</summary>
    Public Function AniosCumplidos(ByVal dIngreso As Date, ByVal dFinal As Date) As Integer
        ' DateDiff by year counts calendar-year boundaries, so it can be one too many. Example: a
        ' start on day 15 of a month and an end on day 14 of that month ten years later give 10
        ' here.
        Dim n As Integer = CInt(DateDiff(DateInterval.Year, dIngreso, dFinal))
        ' If the anniversary reached by adding those years falls after dFinal, one year is taken
        ' off, so the example gives 9. AddYears on 29 February lands on 28 February in a non-leap
        ' year, so that day counts as the anniversary.
        If dIngreso.AddYears(n) > dFinal Then n -= 1
        Return n
    End Function

End Module
End Namespace
