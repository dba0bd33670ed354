' Payroll formula routines that read and write concept totals in a collection keyed by short codes
' such as PERC, DEDU, CHEQ, TARJ, TOTA, EXEN and PGR1. Each formula takes the worker, period and
' concept collection, reads totals other formulas left behind and writes its own result back, so
' results depend on call order: EXEN must exist before the deductible split, and the net-pay
' routine before the routine that zeroes payouts. Errors are caught and shown in a message box
' instead of being thrown, so the run goes on with whatever values were already set. Two lookups
' read captured amounts through a stored procedure. The electronic-payroll helpers fill perception
' and deduction totals from captured values, add taxable parts into PGR buckets and work out the
' last work anniversary.
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.FF_FIDEICOMISO

Partial Public Class CLS_SYTETIX
    Implements I_FORMULARIO


#Region "CLASES NUEVAS"

#Region "FORMULAS"
    ''' <summary>
    ''' Net pay is PERC minus DEDU and goes into exactly one payout concept chosen by the worker's
    ''' payment type. For example, PERC 10000 and DEDU 2500 with type "cheque " gives CHEQ 7500,
    ''' while TARJ and TOTA stay 0.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Total As Double
            With mCONCEPTOS
                Total = .Item("PERC").Total - .Item("DEDU").Total

                ' All three payout concepts are reset first, so a type change between runs leaves
                ' no stale amount. A type that matches none of the three cases leaves all three at
                ' zero. The type is trimmed and uppercased, so the test ignores case.
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0



                'tipo de pago del empleado
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = Total
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = Total
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = Total
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds up Exento over perceptions with a nonzero total, plus the concept with clave 49
    ''' whatever its type or total, and overwrites EXEN with the sum. Because And/Or do not
    ''' short-circuit, Clave.Trim is evaluated for every concept.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim exento As Double = 0
            For Each cn As CLS_CONCEPTO In mCONCEPTOS
                'MANEJO DE PERCEPCIONES
                If (cn.TipoConcepto.Trim = "P" And cn.Total <> 0) Or (cn.Clave.Trim = "49") Then
                    exento += +cn.Exento
                End If
            Next
            mCONCEPTOS("EXEN").Total = exento


        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
    'EXDED = EXEN * FactorSubcidio / 100
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim exden As Double = 0


            ' Splits EXEN into a deductible share and the rest, reading the EXEN that
            ' c_EXEN_EXENTOS_NOMINA_ wrote. For example, EXEN 1000 with FactorSubcidio 40 gives
            ' EXDED 400 and EXNDE 600. When the factor is zero, neither EXDED nor EXNDE is
            ' touched, so they keep any earlier values.
            With mCONCEPTOS


                If gPARAMS02.FactorSubcidio <> 0 Then


                    Dim factor As Double = gPARAMS02.FactorSubcidio / 100
                    Dim mcheq As Double = .Item("EXEN").Total * factor


                    Dim Exnde = .Item("EXEN").Total - mcheq
                    .Item("EXDED").Total = mcheq
                    .Item("EXNDE").Total = Exnde


                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Hands the work to the shared module routine, adding only the message-box error report.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds 2%SN from scratch as the sum of listed, nonzero, totalizing perceptions times the
    ''' rate. The rate is applied as given, without the division by 100 used for FactorSubcidio, so
    ''' a rate of 0.02 turns 5000 into 100.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CPto As CLS_CONCEPTO
        Dim Cve As String
        Try

            mCONCEPTOS("2%SN").Total = 0
            For Each CPto In mCONCEPTOS
                ' Wrapping the clave in commas matches whole codes only, so clave 1 does not match
                ' 10. The parameter list gets a leading comma and its spaces removed, and a code
                ' matches only where a comma follows it in the list.
                Cve = "," & CPto.Clave.Trim & ","
                ' The And chain is bitwise: the InStr position combined with True values (-1)
                ' stays nonzero only when every condition holds, and becomes 0 when the code is
                ' absent.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), Cve) And CPto.TipoConcepto.Trim = "P" And CPto.Total <> 0 And CPto.Totaliza = True Then
                    mCONCEPTOS("2%SN").Total += CPto.Total * gPARAMS02._2PorcientoSobreNomina
                End If
            Next


        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Cancels the payout set by the net-pay formula. TARJETA or CHEQUE zeroes both CHEQ and TARJ,
    ''' and any other type, EFECTIVO included, zeroes TOTA. To have any effect it must run after
    ''' c_CHEQ_NOMINA_ELECTRONICA2_.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or (UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE") Then
                mCONCEPTOS("CHEQ").Total = 0
                mCONCEPTOS("TARJ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CPTO As CLS_CONCEPTO
        Try


            For Each CPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, CPTO.Clave.Trim) <> 0 Then

                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Hands the work to the shared indemnization exemption routine and reports any error in a
    ''' message box.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Runs sp_CAL_Get_No_Prima_ for the worker and returns cap1 from the first row, or 0 when no
    ''' row comes back. On any exception it shows a message and returns Nothing.
    ''' </summary>
    Public Function Get_No_Primas_(ByVal clave_trabajador As String)
        Try


            Dim TABLA As New DataTable
            Dim SQLcnn As SqlConnection
            Dim cap01 As Double

            SQLcnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQLcnn.Open()

            Dim CMD As SqlCommand
            CMD = New SqlCommand

            CMD.Connection = SQLcnn
            ' CommandTimeout is counted in seconds.
            CMD.CommandTimeout = 30000
            CMD.CommandType = CommandType.StoredProcedure
            CMD.CommandText = "sp_CAL_Get_No_Prima_"
            CMD.Parameters.Add("@clave_trabajador", clave_trabajador)
            Dim DR As New SqlDataAdapter(CMD)
            ' The inner Finally closes and disposes the connection, adapter and command even when
            ' Fill fails, and the outer Catch then reports the error.
            Try
                DR.Fill(TABLA)
            Finally
                SQLcnn.Close()
                DR.Dispose()
                CMD.Dispose()
                SQLcnn.Dispose()
            End Try

            ' Only the first row is read. A database null in cap1 cannot convert to Double and
            ' ends in the message box.
            If TABLA.Rows.Count > 0 Then

                'MONTO 1
                cap01 = TABLA.Rows(0).Item("cap1")

            End If

            Return cap01

        Catch ex As Exception
            MessageBox.Show("Get_No_Primas_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same procedure call as Get_No_Primas_ but returns cap2. Each function opens its own
    ''' connection, so a caller that needs both amounts queries the procedure twice.
    ''' </summary>
    Public Function Get_No_Primas2_(ByVal clave_trabajador As String)
        Try


            Dim TABLA As New DataTable
            Dim SQLcnn As SqlConnection
            Dim cap02 As Double

            SQLcnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQLcnn.Open()

            Dim CMD As SqlCommand
            CMD = New SqlCommand

            CMD.Connection = SQLcnn
            CMD.CommandTimeout = 30000
            CMD.CommandType = CommandType.StoredProcedure
            CMD.CommandText = "sp_CAL_Get_No_Prima_"
            CMD.Parameters.Add("@clave_trabajador", clave_trabajador)
            Dim DR As New SqlDataAdapter(CMD)
            Try
                DR.Fill(TABLA)
            Finally
                SQLcnn.Close()
                DR.Dispose()
                CMD.Dispose()
                SQLcnn.Dispose()
            End Try
            If TABLA.Rows.Count > 0 Then

                'MONTO 2
                cap02 = TABLA.Rows(0).Item("cap2")

            End If


            Return cap02

        Catch ex As Exception
            MessageBox.Show("Get_No_Primas2_: " & ex.Message)
        End Try
    End Function


#End Region


#Region "NOMINA ELECTRONICA"
    ''' <summary>
    ''' Fills only perceptions whose Total is still zero, so totals computed earlier are kept. A
    ''' captured concept takes the first nonzero of Cap1, Cap2, Cap3. For example, Cap1 0 and Cap2
    ''' 350 give Total 350.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            For Each mCONCEPTO In mCONCEPTOS
                'MANEJO DE PERCEPCIONES
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0 Then
                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else

                            mCONCEPTO.Total = 0
                        End If
                    End If
                    ' Every zero-total perception, captured or not, has Exento reset. Gravado
                    ' equals Total only when ClaseCon is exactly "NORMAL", a case-sensitive,
                    ' untrimmed comparison.
                    mCONCEPTO.Exento = 0

                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Adds the taxable part, Total minus Exento, to PGR1, PGR2 or PGR3 for reglamento 80, 86 or
    ''' 79, and ignores any other value. It adds to the existing total, so calling it twice for one
    ''' concept counts that concept twice.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 86
                    mCONCEPTOS("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 79
                    mCONCEPTOS("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike perceptions, a captured deduction always overwrites its Total, even a nonzero one.
    ''' Uncaptured deductions are sent to the balance routine only when AplicaSaldos is set and the
    ''' concept keeps a balance. Every deduction ends with Exento and Gravado at zero.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    If mCONCEPTO.Capturado = True Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else

                            mCONCEPTO.Total = 0
                        End If
                    ElseIf AplicaSaldos AndAlso mCONCEPTO.IsManejaSaldo Then
                        fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                    End If
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Returns the most recent work anniversary strictly before today. If this year's anniversary
    ''' is today or still ahead, the previous year's is used. A hire on February 29 maps to February
    ''' 28 in non-leap years.
    ''' </summary>
    Private Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim fechaCalcular As DateTime
        Dim fecha As DateTime
        Dim fecha_tmp As String
        Dim dia_ingreso As Integer
        Dim mes_ingreso As Integer
        dia_ingreso = FechaIngreso.Day
        mes_ingreso = FechaIngreso.Month
        If mes_ingreso = 2 And dia_ingreso = 29 Then
            If DateTime.IsLeapYear(DateTime.Now.Year) = False Then
                fecha_tmp = dia_ingreso - 1 & "/" & mes_ingreso & "/" & DateTime.Now.Year.ToString
            Else
                fecha_tmp = dia_ingreso & "/" & mes_ingreso & "/" & DateTime.Now.Year.ToString
            End If
        Else
            fecha_tmp = dia_ingreso & "/" & mes_ingreso & "/" & DateTime.Now.Year.ToString
        End If
        ' The text is built as day/month/year and parsed with the current culture, so the parse
        ' assumes a culture that reads the day first.
        fecha = Convert.ToDateTime(fecha_tmp)
        ' DateDiff in days counts day boundaries, so an anniversary falling today gives 0 and
        ' falls through to last year.
        If CInt(DateDiff(DateInterval.Day, fecha, DateTime.Now)) > 0 Then
            fechaCalcular = fecha
        Else
            If mes_ingreso = 2 And dia_ingreso = 29 Then
                If DateTime.IsLeapYear(DateTime.Now.Year - 1) = False Then
                    ' The & operator binds more loosely than subtraction, so the day minus 1 and
                    ' the year minus 1 are computed before the pieces are joined into text.
                    fecha_tmp = dia_ingreso - 1 & "/" & mes_ingreso & "/" & DateTime.Now.Year - 1
                Else
                    fecha_tmp = dia_ingreso & "/" & mes_ingreso & "/" & DateTime.Now.Year - 1
                End If
            Else
                fecha_tmp = dia_ingreso & "/" & mes_ingreso & "/" & DateTime.Now.Year - 1
            End If
            fechaCalcular = Convert.ToDateTime(fecha_tmp)
        End If
        Return fechaCalcular
    End Function

#End Region

End Class
