' Computes payroll aggregates for one worker and period by reading and writing the Total of
' concepts in a shared collection keyed by codes such as "PERC", "DEDU", "CHEQ", "TOTA" and
' "EXEN". The formulas depend on each other's results: net pay is PERC minus DEDU, so DEDU must be
' summed before any net formula runs, and the exempt split reads EXEN after c_EXEN_EXENTOS_NOMINA_
' fills it. Where a concept is captured, its first nonzero Cap1, Cap2 or Cap3 replaces the
' computed total. Each c_ formula catches its own exceptions and shows a message box instead of
' propagating them, so a failed step leaves the totals it did not reach unchanged.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Imports CONSTRUCTOR.MSC.SERV.LOGIC_NOM
Imports CvpTools

Partial Public Class CLS_GARDAZO : Implements I_FORMULARIO

    ''' <summary>
    ''' Sums into DEDU the Total of every concept with type "D" and Totaliza set, for example D 100
    ''' totalizing, D 50 not totalizing and P 300 give DEDU = 100. No return value is ever set.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim concepto As CLS_CONCEPTO
            ' The reset is required because the loop adds with +=, so a second call would
            ' otherwise add onto the previous sum.
            mCONCEPTOS.Item("DEDU").Total = 0
            For Each concepto In mCONCEPTOS
                If concepto.TipoConcepto.Trim = "D" And concepto.Totaliza Then
                    With mCONCEPTOS.Item("DEDU")
                        .Total += concepto.Total
                    End With
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured CHEQ takes the first nonzero capture. Otherwise, only for card or cheque pay,
    ''' CHEQ gets the net PERC minus DEDU. In a PTU period, a matching worker row in dbENC77 sends
    ''' the net to TOTA instead. For other pay types CHEQ is left as it was.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim dt As New DataTable
        Dim sql As String
        Dim conn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Try
            With mCONCEPTOS
                If .Item("CHEQ").Capturado Then
                    If .Item("CHEQ").Cap1 <> 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap1
                    ElseIf .Item("CHEQ").Cap2 <> 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap2
                    ElseIf .Item("CHEQ").Cap3 <> 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap3
                    ' Reached only when all three captures are zero, so the total becomes 0.
                    ElseIf .Item("CHEQ").Cap1 = 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap1
                    End If
                Else
                    ' Trim plus UCase makes the match tolerant of padding and case, so " tarjeta "
                    ' counts as card pay.
                    If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                        If mPERIODO.IsPtu Then
                            ' Looks for the worker's key with cve343 = 'NO'; the key is passed as
                            ' a parameter after trimming.
                            sql = "SELECT RTRIM(T.cve343) FROM dbENC77 T WHERE(T.cve107 = @clave) and (T.cve343 = 'NO')"
                            conn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                            conn.Open()
                            cmd = New SqlClient.SqlCommand
                            cmd.Connection = conn
                            ' CommandTimeout is in seconds, so this allows three minutes.
                            cmd.CommandTimeout = 3 * 60
                            cmd.CommandType = CommandType.Text
                            cmd.CommandText = sql
                            cmd.Parameters.AddWithValue("@clave", mTRABAJADOR.Clave.Trim)
                            Dim _SqlDataAdapter As New SqlClient.SqlDataAdapter(cmd)
                            _SqlDataAdapter.Fill(dt)
                            ' Exactly one row is required. Zero rows or several rows both fall to
                            ' the CHEQ branch. For example, PERC 5000 and DEDU 1200 put 3800 into
                            ' TOTA when one row is found.
                            If dt.Rows.Count = 1 Then
                                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                            Else
                                .Item("CHEQ").Total = .Item("PERC").Total - .Item("DEDU").Total
                            End If
                            conn.Close()
                            cmd.Dispose()
                            dt.Dispose()
                            _SqlDataAdapter.Dispose()
                            conn.Dispose()
                        Else
                            .Item("CHEQ").Total = .Item("PERC").Total - .Item("DEDU").Total
                        End If

                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For card or cheque pay, CHEQ1 is PERC minus concepts 51, 59, 65 and REDO. For example, PERC
    ''' 8000 with 500, 200, 0 and 300 gives 7000. Other pay types leave CHEQ1 untouched.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Mirrors the CHEQ logic for cash: a capture wins; otherwise only "EFECTIVO" pay gets PERC
    ''' minus DEDU, and any other pay type leaves TOTA unchanged.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("TOTA").Capturado Then
                    If .Item("TOTA").Cap1 <> 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap1
                    ElseIf .Item("TOTA").Cap2 <> 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap2
                    ElseIf .Item("TOTA").Cap3 <> 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap3
                    ElseIf .Item("TOTA").Cap1 = 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap1
                    End If
                Else
                    If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                        .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Puts the whole net into exactly one of TARJ, CHEQ or TOTA according to pay type, after
    ''' zeroing all three. An unrecognized pay type leaves all three at zero. Captured values are
    ''' ignored here.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' Neto is taken before the resets; zeroing these three codes does not change PERC
                ' or DEDU.
                Dim Neto As Double = (.Item("PERC").Total - .Item("DEDU").Total)
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = Neto
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = Neto
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = Neto
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds EXEN from a local sum, so no reset is needed and earlier EXEN values are discarded.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim concepto As CLS_CONCEPTO
            Dim exento As Double = 0
            For Each concepto In mCONCEPTOS
                ' And binds tighter than Or, so this reads (perception with nonzero total) Or key
                ' "49". Concept 49 therefore contributes its Exento whatever its type or total.
                If concepto.TipoConcepto.Trim = "P" And concepto.Total <> 0 Or concepto.Clave.Trim = "49" Then
                    exento += concepto.Exento
                End If
            Next
            mCONCEPTOS.Item("EXEN").Total = exento
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Splits EXEN by FactorSubcidio read as a percentage. For example, EXEN 1000 with factor 53
    ''' gives EXDED 530 and EXNDE 470. A zero factor leaves both targets untouched, and EXEN must
    ''' already be computed.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim factor As Double = gPARAMS02.FactorSubcidio / 100
                    Dim pordeducir As Double = .Item("EXEN").Total * factor
                    Dim NODeducir As Double = .Item("EXEN").Total - pordeducir

                    .Item("EXDED").Total = pordeducir
                    .Item("EXNDE").Total = NODeducir
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " + ex.Message)
        End Try
    End Function
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Resets 2%SN, then adds each totalizing perception with a nonzero total whose key is listed
    ''' in Conceptos2pSn, multiplied by the parameter. If the parameter held 0.02, a total of 1000
    ''' would add 20.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim concepto As CLS_CONCEPTO
            Dim filtro As String
            mCONCEPTOS.Item("2%SN").Total = 0
            For Each concepto In mCONCEPTOS
                ' The trailing comma means key "1" matches only where it is followed by a comma,
                ' so it does not match inside "15,".
                filtro = concepto.Clave.Trim + ","
                ' InStr returns a position, or 0 when the key is absent. With Option Strict Off it
                ' combines bitwise with the Booleans, where True is -1, so the test holds exactly
                ' when the key is found and the other three conditions are true.
                If InStr(gPARAMS02.Conceptos2pSn, filtro) And concepto.TipoConcepto.Trim = "P" And concepto.Total <> 0 And concepto.Totaliza Then
                    With mCONCEPTOS.Item("2%SN")
                        .Total += concepto.Total * gPARAMS02._2PorcientoSobreNomina
                    End With
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Stores incapacity and absence days as negatives and vacation days as positive; for example,
    ''' 3 incapacity days become -3. It then zeroes CHEQ for card or cheque pay, and TOTA for every
    ''' other pay type.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad * -1
            mCONCEPTOS.Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo * -1

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " + ex.Message)
        End Try
    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim concepto As CLS_CONCEPTO

            For Each concepto In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, concepto.Clave.Trim) Then
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " + ex.Message)
        End Try

    End Function

    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only perceptions still at zero are touched: a capture supplies the first nonzero Cap value.
    ''' Exento is then cleared and Gravado set to the total, but only when ClaseCon equals "NORMAL"
    ''' exactly (untrimmed). Perceptions that already have a total keep their Exento and Gravado.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            Dim concepto As CLS_CONCEPTO

            For Each concepto In mCONCEPTOS
                If concepto.TipoConcepto.Trim.ToUpper = "P" And concepto.Total = 0 Then
                    If concepto.Capturado Then
                        If concepto.Cap1 <> 0 Then
                            concepto.Total = concepto.Cap1
                        ElseIf concepto.Cap2 <> 0 Then
                            concepto.Total = concepto.Cap2
                        ElseIf concepto.Cap3 <> 0 Then
                            concepto.Total = concepto.Cap3
                        Else
                            concepto.Total = 0
                        End If
                    End If
                    concepto.Exento = 0
                    ' IIf evaluates both arguments and returns Object, hence the CDbl.
                    concepto.Gravado = CDbl(IIf(concepto.ClaseCon = "NORMAL", concepto.Total, 0))
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " + ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Adds the taxable part, Total minus Exento, to PGR1, PGR2 or PGR3 for regulation 80, 86 or
    ''' 79; any other number adds nothing. The accumulation uses +=, so calling it twice for one
    ''' concept counts that concept twice.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 86
                    mCONCEPTOS.Item("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 79
                    mCONCEPTOS.Item("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " + ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Every deduction is processed, whatever its current total. A capture always overwrites the
    ''' total, setting it to 0 when all captures are zero. Without a capture, balance-managed
    ''' concepts are recalculated only when AplicaSaldos is set. All deductions end with Exento and
    ''' Gravado at 0.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            Dim concepto As CLS_CONCEPTO

            For Each concepto In mCONCEPTOS
                If concepto.TipoConcepto.Trim.ToUpper = "D" Then
                    If concepto.Capturado Then
                        If concepto.Cap1 <> 0 Then
                            concepto.Total = concepto.Cap1
                        ElseIf concepto.Cap2 <> 0 Then
                            concepto.Total = concepto.Cap2
                        ElseIf concepto.Cap3 <> 0 Then
                            concepto.Total = concepto.Cap3
                        Else
                            concepto.Total = 0
                        End If
                    ElseIf AplicaSaldos Then
                        If concepto.IsManejaSaldo Then
                            Call fnCALCULaSALDoCONCEPTo(concepto, mSALDOS, Operacion)
                        End If
                    End If
                    concepto.Exento = 0
                    concepto.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " + ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the latest anniversary of the hire date that lies strictly before today. For a hire
    ''' date of 15/3 and a run on 10/6, it returns this year's 15/3; on 10/2, or on 15/3 itself, it
    ''' returns last year's. A 29/2 hire date maps to 28/2 in non-leap years.
    ''' </summary>
    Private Function fnUltimoAniversario(ByVal FechaIngreso As Date) As DateTime
        Dim str As String
        Dim oFechaAniv As DateTime
        Dim dias As Integer
        Dim mes As Integer = FechaIngreso.Month
        Dim dia As Integer = FechaIngreso.Day
        Dim ultimo As DateTime

        If mes = 2 And dia = 29 Then
            If Date.IsLeapYear(Now.Year) = False Then
                ' The date is built as day/month/year text, so Convert.ToDateTime parses it
                ' correctly only under a day-first culture.
                str = dia - 1 & "/" & mes & "/" & Now.Year.ToString
            Else
                str = dia & "/" & mes & "/" & Now.Year.ToString
            End If
        Else
            str = dia & "/" & mes & "/" & Now.Year.ToString
        End If

        oFechaAniv = Convert.ToDateTime(str)

        ' DateDiff by day counts midnight boundaries, so on the anniversary itself the result is 0
        ' and the previous year is used.
        dias = DateDiff(DateInterval.Day, oFechaAniv, Now)


        If dias > 0 Then
            ultimo = oFechaAniv
        Else
            If mes = 2 And dia = 29 Then
                If Date.IsLeapYear(Now.Year - 1) = False Then
                    str = dia - 1 & "/" & mes & "/" & CType(Now.Year - 1, String)
                Else
                    str = dia & "/" & mes & "/" & CType(Now.Year - 1, String)
                End If
            Else
                str = dia & "/" & mes & "/" & CType(Now.Year - 1, String)
            End If
            ultimo = Convert.ToDateTime(str)

        End If
        Return ultimo
    End Function
    ''' <summary>
    ''' Runs sp_CAL_Get_No_Prima_ for the worker key and returns cap1 from the first row, or 0 when
    ''' no rows come back. With no declared return type the result is Object, and after an exception
    ''' it is Nothing.
    ''' </summary>
    Public Function Get_No_Primas_(ByVal clave_trabajador As String)
        Dim dt As New DataTable
        Dim Prestamo_socios As Double
        Try
            Dim conn As New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            Dim cmd As New SqlClient.SqlCommand
            cmd.Connection = conn
            ' CommandTimeout is in seconds, so this is 30000 seconds.
            cmd.CommandTimeout = 30 * 1000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAL_Get_No_Prima_"
            cmd.Parameters.Add("@clave_trabajador", clave_trabajador)
            Dim _SqlDataAdapter As New SqlClient.SqlDataAdapter(cmd)
            _SqlDataAdapter.Fill(dt)
            If dt.Rows.Count > 0 Then
                ' Rows after the first are ignored, and the database value is converted implicitly
                ' to Double.
                Prestamo_socios = dt.Rows(0)("cap1")
            End If
            conn.Close()
            Return Prestamo_socios
        Catch ex As Exception
            MessageBox.Show("Get_No_Primas_: " + ex.Message)
        End Try
    End Function

End Class
