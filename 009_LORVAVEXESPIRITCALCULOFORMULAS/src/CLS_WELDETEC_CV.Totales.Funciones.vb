' Payroll formulas that read and write the Total, Cap1–Cap3, Exento and Gravado fields of concepts
' in a shared CLS_COLLECTION_CONCEPTOS, addressed by string keys such as "PERC", "DEDU", "TOTA"
' and "EXEN", using global parameters from gPARAMS02. Order matters: net-pay splits read PERC and
' DEDU totals, and c_EXEN_DEDUCIBLE_ splits the EXEN total that c_EXEN_EXENTOS_NOMINA_ produces.
' The Function members declare no return type and assign none, so they return Nothing and deliver
' their results only through the collection. Each wraps its work in Try/Catch and shows any
' failure, such as a missing key, in a MessageBox, leaving writes made before the failure in
' place.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports System.Math

Partial Public Class CLS_WELDETEC_CV
    Implements I_FORMULARIO

    ''' <summary>
    ''' A captured TOTA takes its first nonzero capture in the order Cap1, Cap2, Cap3, and becomes
    ''' zero when all three are zero. An uncaptured TOTA is set to PERC minus DEDU only for cash
    ''' payment, and is otherwise left unchanged.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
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
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End If
            Catch Error1 As Exception
                MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & Error1.Message)
            End Try
        End With
    End Function

    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                ' The net is computed before the three targets are cleared. For example, PERC
                ' 10000 and DEDU 2500 give 7500.
                Dim IMPORTE As Double = .Item("PERC").Total - .Item("DEDU").Total
                ' Clearing all three first means only the one that matches TipoPago holds the net.
                ' An unrecognised payment type leaves all three at zero.
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                ' UCase and Trim make the match ignore case and surrounding spaces, so " tarjeta "
                ' also counts.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = IMPORTE
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = IMPORTE
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = IMPORTE
                End If

            Catch Error1 As Exception
                MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & Error1.Message)
            End Try
        End With
    End Function

    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim concepto As CLS_CONCEPTO
            Dim dblEXENTO As Double = 0
            ' Only concepts of type "P" with a nonzero Total add their Exento. The comparison is
            ' case-sensitive here, unlike the ToUpper check in fnAplicaPercepciones.
            For Each concepto In mCONCEPTOS
                With concepto
                    If .TipoConcepto.Trim = "P" And .Total <> 0 Then
                        dblEXENTO = dblEXENTO + .Exento
                    End If
                End With
            Next
            mCONCEPTOS.Item("EXEN").Total = dblEXENTO
        Catch Error1 As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & Error1.Message)
        End Try
    End Function

    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                ' When FactorSubcidio is zero, EXDED and EXNDE are not touched and keep any
                ' earlier value. For example, a factor of 30 with EXEN 1000 gives EXDED 300 and
                ' EXNDE 700, which always add back up to EXEN.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim dblFactorSubsidio As Double = gPARAMS02.FactorSubcidio / 100
                    Dim dblExenDeduc As Double = .Item("EXEN").Total * dblFactorSubsidio
                    Dim dblEXund As Double = .Item("EXEN").Total - dblExenDeduc

                    .Item("EXDED").Total = dblExenDeduc
                    .Item("EXNDE").Total = dblEXund
                End If

            Catch Error1 As Exception
                MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & Error1.Message)
            End Try
        End With
    End Function

    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The shared module routine runs first on the same collection. RPGR1 is then
            ' subtracted from whatever PGR1 total it leaves.
            MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            With mCONCEPTOS
                .Item("PGR1").Total = .Item("PGR1").Total - .Item("RPGR1").Total
            End With
        Catch Error1 As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & Error1.Message)
        End Try
    End Function

    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim concepto As CLS_CONCEPTO
            Dim IDConcepto As String
            ' The total is reset so that repeated calls do not accumulate.
            mCONCEPTOS.Item("2%SN").Total = 0

            For Each concepto In mCONCEPTOS
                With concepto
                    ' The commas around the key match whole entries in the comma-separated list,
                    ' so a key such as 1 does not match an entry 11 or 21.
                    IDConcepto = .Clave.Trim & ","
                    ' InStr returns a position, and a nonzero position converts to True under
                    ' Option Strict Off. And does not short-circuit, so every operand is
                    ' evaluated. For example, with a rate of 0.02, a qualifying Total of 5000 adds
                    ' 100.
                    If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & IDConcepto) And .TipoConcepto.Trim = "P" And .Total <> 0 And .Totaliza Then
                        mCONCEPTOS.Item("2%SN").Total = mCONCEPTOS.Item("2%SN").Total + (.Total * gPARAMS02._2PorcientoSobreNomina)
                    End If
                End With
            Next

        Catch Error1 As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & Error1.Message)
        End Try
    End Function

    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                .Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
                .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                ' For card or cheque payment, CHEQ is zeroed and TARJ is left as it is. For any
                ' other payment type, TOTA is zeroed.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = 0
                Else
                    .Item("TOTA").Total = 0
                End If
            End With
        Catch Error1 As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & Error1.Message)
        End Try
    End Function

    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                Dim dblIMSS As Double
                Dim dblQ3E As Double

                Dim dblDiasMes As Integer

                dblDiasMes = DateTime.DaysInMonth(DateAndTime.Year(.FechaInicial), DateAndTime.Month(.FechaInicial))

                With mCONCEPTOS
                    dblIMSS = .Item("50").Total

                    ' Nothing happens unless 01A has at least one nonzero capture. If only Cap2 is
                    ' set, 01A.Total is not reassigned and dblQ3E stays 0, so an uncaptured 61
                    ' becomes minus 65A.
                    If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                        If .Item("01A").Cap1 <> 0 Then
                            ' Cap1 is multiplied by TipoCambio and half the result is kept in
                            ' dblQ3E. For example, Cap1 100 with TipoCambio 20 gives a Total of
                            ' 2000 and dblQ3E of 1000.
                            .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                            dblQ3E = .Item("01A").Total / 2
                        ElseIf .Item("01A").Cap3 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap3
                            dblQ3E = .Item("01A").Total / 2
                        End If

                        If .Item("61").Cap1 <> 0 Then
                            .Item("61").Total = .Item("61").Cap1
                        ElseIf .Item("61").Cap2 <> 0 Then
                            .Item("61").Total = .Item("61").Cap2
                        ElseIf .Item("61").Cap3 <> 0 Then
                            .Item("61").Total = .Item("61").Cap3
                        Else
                            ' A derived 61 is stored back as a capture and recorded through
                            ' InsertIncidencia for the worker's Clave, so later passes see it as
                            ' captured. For example, 1000 minus a 65A of 150 gives 850.
                            .Item("61").Total = dblQ3E - .Item("65A").Total
                            .Item("61").Cap1 = .Item("61").Total
                            .Item("61").Capturado = True
                            .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                        End If

                        If .Item("50").Cap1 <> 0 Then
                            ' CHEQ is subtracted from the captured Cap1, and the reduced value is
                            ' written back into Cap1. A later call therefore starts from the
                            ' reduced figure.
                            .Item("50").Cap1 = .Item("50").Cap1 - .Item("CHEQ").Total
                            .Item("50").Total = .Item("50").Cap1
                            .Item("50").Capturado = True
                            .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        ElseIf .Item("50").Cap2 <> 0 Then
                            .Item("50").Total = .Item("50").Cap2
                        ElseIf .Item("50").Cap3 <> 0 Then
                            .Item("50").Total = .Item("50").Cap3
                        Else
                            ' With no capture on 50, it is derived from 61 minus CHEQ and stored
                            ' as a captured incidence. For example, 850 minus a CHEQ of 300 gives
                            ' 550.
                            .Item("50").Cap1 = .Item("61").Total - .Item("CHEQ").Total
                            .Item("50").Total = .Item("50").Cap1
                            .Item("50").Capturado = True
                            .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        End If
                    End If
                End With
            End With
        Catch Error1 As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & Error1.Message)
        End Try
    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim concepto As CLS_CONCEPTO
            For Each concepto In mCONCEPTOS
                With concepto
                    If InStr(gPARAMS02.ConceptosIETU, .Clave.Trim) Then
                    End If
                End With
            Next
        Catch Error1 As Exception
            MessageBox.Show("c_IETU() : " & Error1.Message)
        End Try
    End Function

    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            Dim CONCEPTO As CLS_CONCEPTO

            For Each CONCEPTO In mCONCEPTOS
                With CONCEPTO
                    ' Only perceptions whose Total is still zero are filled in, so totals already
                    ' set by formulas are kept. A captured concept takes its first nonzero capture
                    ' in the order Cap1, Cap2, Cap3.
                    If .TipoConcepto.Trim.ToUpper = "P" And .Total = 0 Then
                        If .Capturado Then
                            If .Cap1 <> 0 Then
                                .Total = .Cap1
                            ElseIf .Cap2 <> 0 Then
                                .Total = .Cap2
                            ElseIf .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If

                        .Exento = 0
                        ' Exento is cleared, and the whole Total is taxable only for ClaseCon
                        ' "NORMAL". IIf evaluates both branches before choosing one.
                        .Gravado = IIf(.ClaseCon = "NORMAL", .Total, 0)

                    End If
                End With
            Next
        Catch Error1 As Exception
            MessageBox.Show("fnAplicaPercepciones : " & Error1.Message)
        End Try
    End Sub

    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The taxable portion, Total minus Exento, accumulates into PGR1, PGR2 or PGR3
                ' according to the Reglamento code. Any other code adds nothing, and callers must
                ' reset these targets themselves, since this routine only adds.
                Select Case mCONCEPTO.Reglamento
                    Case 80
                        .Item("PGR1").Total = .Item("PGR1").Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                    Case 86
                        .Item("PGR2").Total = .Item("PGR2").Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                    Case 79
                        .Item("PGR3").Total = .Item("PGR3").Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                End Select
            End With
        Catch Error1 As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & Error1.Message)
        End Try
    End Sub

    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            Dim CONCEPTO As CLS_CONCEPTO

            For Each CONCEPTO In mCONCEPTOS
                With CONCEPTO
                    ' Unlike perceptions, deductions are processed whatever their current Total
                    ' is. A captured value always overrides, and an uncaptured deduction goes
                    ' through the balance routine only when AplicaSaldos is set and the concept
                    ' handles balances.
                    If .TipoConcepto.Trim.ToUpper = "D" Then
                        If .Capturado Then
                            If .Cap1 <> 0 Then
                                .Total = .Cap1
                            ElseIf .Cap2 <> 0 Then
                                .Total = .Cap2
                            ElseIf .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        Else
                            If AplicaSaldos Then
                                If .IsManejaSaldo Then
                                    MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(CONCEPTO, mSALDOS, Operacion)
                                End If
                            End If
                        End If

                        ' Deductions never carry exempt or taxable amounts.
                        .Exento = 0
                        .Gravado = 0
                    End If
                End With
            Next
        Catch Error1 As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & Error1.Message)
        End Try
    End Sub

    Public Function Get_No_Primas_(ByVal clave_trabajador As String)
        Dim conn As SqlConnection = Nothing
        Dim cmd As SqlCommand
        Dim dtPrimas As New DataTable
        Dim dblNoPrimas As Double
        Try
            ' The connection is opened per call and disposed in Finally, whether the query
            ' succeeds or fails.
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            cmd = New SqlCommand
            cmd.Connection = conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAL_Get_No_Prima_"
            cmd.Parameters.Add("@clave_trabajador", CObj(clave_trabajador))
            Dim adapter As New SqlDataAdapter(cmd)
            adapter.Fill(dtPrimas)
            ' Only the cap1 column of the first row is read, and with no rows the result is 0. If
            ' the read fails, for example with a DBNull that CDbl cannot convert, the function
            ' returns Nothing after the message is shown, because the return value is never
            ' assigned.
            If dtPrimas.Rows.Count > 0 Then
                dblNoPrimas = CDbl(dtPrimas.Rows(0)("cap1"))
            End If
            Get_No_Primas_ = dblNoPrimas
        Catch Error1 As Exception
            MessageBox.Show("Get_No_Primas_: " & Error1.Message)
        Finally
            If conn IsNot Nothing Then
                conn.Dispose()
            End If
        End Try
    End Function

End Class
