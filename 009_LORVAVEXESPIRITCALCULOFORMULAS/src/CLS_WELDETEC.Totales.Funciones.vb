' Computes payroll result totals for one worker by reading and writing entries of a concept
' collection keyed by short codes such as PERC, DEDU, TOTA, CHEQ, TARJ, EXEN and PGR1. The c_
' functions all take the worker, period and collection, read captured values Cap1 to Cap3 or
' earlier totals, and store results in the Total of target entries, so the order in which they run
' matters: EXEN must be filled before the subsidy split, and PERC and DEDU before the net-pay
' routing. Global parameter objects supply rates, the exchange rate and concept lists. Errors are
' caught per routine and shown in a message box rather than rethrown, leaving any totals already
' written in place.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.DLL
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FUNCIONES
Imports System.Windows


Partial Public Class CLS_WELDETEC
    Implements I_FORMULARIO

    ''' <summary>
    ''' Fills TOTA. When it is captured, the first non-zero of Cap1, Cap2 and Cap3 wins, in that
    ''' order. Otherwise, only for cash-paid workers, it is net pay PERC minus DEDU, e.g. 5000 − 800
    ''' = 4200. Workers with any other payment type keep whatever TOTA already held.
    ''' </summary>
    Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
                        ' ESTA INSTRUCCION GUARDA EL INGRESO EN EFECTIVO CUANDO NO HA RECIBIDO NADA
                        ' Y EL CAPTURADO ES IGUAL A CERO.

                        .Item("TOTA").Total = .Item("TOTA").Cap1
                    End If
                Else
                    ' TipoPago is trimmed and uppercased, so " efectivo " also matches; a Nothing
                    ' TipoPago raises and lands in the Catch.
                    If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                        .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Routes net pay to exactly one of TARJ, CHEQ or TOTA according to the payment type. All three
    ''' are zeroed first, so an amount left in another bucket by an earlier run is cleared. An
    ''' unrecognised payment type leaves all three at zero.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Net pay is read before the resets, so it depends only on PERC and DEDU having
                ' been calculated beforehand.
                Dim varTOTAL As Double = .Item("PERC").Total - .Item("DEDU").Total

                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = varTOTAL
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = varTOTAL
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = varTOTAL

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums Exento over every perception (TipoConcepto "P") whose Total is non-zero and writes the
    ''' sum to EXEN. The type test is trimmed but case-sensitive, unlike the helper routines below,
    ''' which uppercase it.
    ''' </summary>
    Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oCONCEPTO As CLS_CONCEPTO
        Dim varEXEN_NOM As Double
        varEXEN_NOM = 0
        Try
            For Each oCONCEPTO In mCONCEPTOS
                With oCONCEPTO
                    If .TipoConcepto.Trim = "P" And .Total <> 0 Then
                        varEXEN_NOM += .Exento
                    End If
                End With
            Next
            ' EXEN is written only after the loop, so an exception partway through leaves its
            ' previous value untouched.
            mCONCEPTOS.Item("EXEN").Total = varEXEN_NOM
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits EXEN into a deductible part EXDED and the remainder EXNDE, treating FactorSubcidio as
    ''' a percentage: EXEN 1000 with factor 40 gives EXDED 400 and EXNDE 600. When the factor is
    ''' zero the split is skipped and both targets keep their previous values.
    ''' </summary>
    Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'COPIADA PARA WELDETEC
        Try
            With mCONCEPTOS
                ' INICIO DE PROGRAMA
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim FactorSub As Double
                    Dim varEXDED As Double
                    Dim varEXNDE As Double
                    ' Divided by 100 here, unlike the two-percent rate further down, which is used
                    ' directly as a fraction.
                    FactorSub = (gPARAMS02.FactorSubcidio / 100)
                    varEXDED = (.Item("EXEN").Total * FactorSub)
                    varEXNDE = (.Item("EXEN").Total - varEXDED)
                    .Item("EXDED").Total = varEXDED
                    .Item("EXNDE").Total = varEXNDE
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the shared taxable-perception routine from the functions module first, then takes RPGR1
    ''' off whatever PGR1 holds afterwards. Reversing the two steps would subtract from a PGR1 that
    ''' the routine has not yet produced.
    ''' </summary>
    Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'COPIADA PARA WELDETEC
        Try
            MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            With mCONCEPTOS
                .Item("PGR1").Total = .Item("PGR1").Total - .Item("RPGR1").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Accumulates the payroll-tax amount into 2%SN. It is reset to zero first, so running the
    ''' function again does not add the same concepts twice.
    ''' </summary>
    Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'COPIADO PARA WELDETEC

        Dim oCONCEPTO As CLS_CONCEPTO
        Dim varCONCEPTO As String

        Try
            With mCONCEPTOS
                .Item("2%SN").Total = 0
                For Each oCONCEPTO In mCONCEPTOS
                    With oCONCEPTO
                        ' With the list "A1, A10," the search text becomes ",A1,A10,". Key A10
                        ' searches for ",A10," and key A1 searches for ",A1,", so A1 never matches
                        ' inside A10.
                        varCONCEPTO = .Clave.Trim & ","
                        ' A key counts only as a whole entry of Conceptos2pSn followed by a comma,
                        ' so the list must be comma-terminated. Only perceptions ("P") with a
                        ' non-zero total and Totaliza set contribute. The parameter is multiplied
                        ' directly, so it must be a fraction: a total of 1000 × 0.02 adds 20.
                        If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & varCONCEPTO) And .TipoConcepto.Trim = "P" And .Total <> 0 And .Totaliza = True Then
                            ' Adds Total × rate for each matching concept, e.g. totals 1000 and
                            ' 500 at 0.02 add 20 + 10 = 30.
                            mCONCEPTOS.Item("2%SN").Total += (.Total * gPARAMS02._2PorcientoSobreNomina)

                        End If
                    End With
                Next
            End With

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prepares the totals of a worker who is not calculated. The incapacity, vacation and absence
    ''' day counts are copied from the worker into DINCAP, DVAC and DAUS, and the pay buckets for
    ''' the worker's payment type are zeroed.
    ''' </summary>
    Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'COPIADA PARA WELDETEC

        Try
            With mCONCEPTOS

                .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                .Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
                .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                ' Card and cheque workers get CHEQ and TARJ zeroed. Any other payment type gets TOTA
                ' zeroed.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = 0
                    .Item("TARJ").Total = 0
                Else
                    .Item("TOTA").Total = 0 ' ES 100 % INCAPACITADO
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Handles pay captured in a foreign currency under 01A and derives concept 61 and the cash
    ''' concept 50 from it. Nothing is changed unless at least one of the 01A captures is non-zero.
    ''' </summary>
    Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim varMITAD As Double

        Dim SumaDias As Double
        Dim NumDiasMes As Integer
        Try

            With mPERIODO
                NumDiasMes = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
            End With

            With mCONCEPTOS
                SumaDias = .Item("50").Total
            End With

            With mCONCEPTOS


                'VERIFICA QUE EXISTA UN DATO EN EL CONCEPTO CAP1, CAP2 o CAP3
                If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then

                    If .Item("01A").Cap1 <> 0 Then
                        ' Cap1 (or Cap2) is a foreign amount converted with TipoCambio: 100 × 20
                        ' gives 2000, and the half is 1000. Cap3 is taken as already converted.
                        .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                        varMITAD = .Item("01A").Total / 2
                    ElseIf .Item("01A").Cap2 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap2 * gPARAMS02.TipoCambio
                        varMITAD = .Item("01A").Total / 2
                    ElseIf .Item("01A").Cap3 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap3
                        varMITAD = .Item("01A").Total / 2
                    End If

                    'INICIO DE LA PRIMA DE RIESGO DE TRABAJO

                    If .Item("61").Cap1 <> 0 Then
                        ' A captured 61 overrides the derived value, and the first non-zero
                        ' capture wins.
                        .Item("61").Total = .Item("61").Cap1
                    ElseIf .Item("61").Cap2 <> 0 Then
                        .Item("61").Total = .Item("61").Cap2
                    ElseIf .Item("61").Cap3 <> 0 Then
                        .Item("61").Total = .Item("61").Cap3
                    Else
                        ' Without a capture, 61 is half of the converted 01A minus 65A: an 01A
                        ' total of 2000 and 65A of 300 give 61 = 700. The result is stored back as
                        ' Cap1, marked Capturado and registered as an incidence under the worker
                        ' key, so later runs take the captured branch above.
                        .Item("61").Total = varMITAD - .Item("65A").Total
                        .Item("61").Cap1 = .Item("61").Total
                        .Item("61").Capturado = True
                        .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                    End If

                    'INICIO DEL EFECTIVO DESPUES DE CAPTURADO
                    If .Item("50").Cap1 <> 0 Then
                        ' Cap1 is reduced by CHEQ and written back, then marked captured and
                        ' registered again as an incidence: Cap1 1000 with CHEQ 200 becomes 800.
                        .Item("50").Cap1 = .Item("50").Cap1 - .Item("CHEQ").Total
                        .Item("50").Total = .Item("50").Cap1
                        .Item("50").Capturado = True
                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)

                    ElseIf .Item("50").Cap2 <> 0 Then
                        .Item("50").Total = .Item("50").Cap2
                    ElseIf .Item("50").Cap3 <> 0 Then
                        .Item("50").Total = .Item("50").Cap3
                    Else
                        ' With no capture on 50, cash is 61 minus CHEQ, e.g. 700 − 200 = 500,
                        ' stored as a capture in the same way as 61.
                        .Item("50").Cap1 = .Item("61").Total - .Item("CHEQ").Total
                        .Item("50").Total = .Item("50").Cap1
                        .Item("50").Capturado = True
                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

    Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Dim oCONCEPTO As CLS_CONCEPTO
        Try
            With mCONCEPTOS
                For Each oCONCEPTO In mCONCEPTOS
                    With oCONCEPTO
                        If InStr(gPARAMS02.ConceptosIETU, .Clave.Trim) <> 0 Then
                        End If
                    End With
                Next
            End With
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function
#Region "FUNCIONES AUXILIARES"


    ''' <summary>
    ''' Fills each perception whose Total is still zero from its first non-zero capture, or sets it
    ''' to zero when captured with all captures empty. Perceptions that already hold a total are
    ''' skipped, so this must run before anything that would pre-fill them. The type test is trimmed
    ''' and uppercased.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        'COPIADA PARA WELDETEC
        Dim oCONCEPTO As CLS_CONCEPTO
        Try
            For Each oCONCEPTO In mCONCEPTOS
                With oCONCEPTO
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
                        Else
                            ' EN EL PROCESO DE LA PRECARGA SIEMPRE SE PONE EN TRUE 
                            ' QUE EL CONCEPTO DEBE DE PRECARGARSE  en la nomicca.

                        End If
                        .Exento = 0
                        ' ClaseCon is compared exactly, without trimming or case change. A NORMAL
                        ' perception captured at 1500 ends with Gravado 1500 and Exento 0, and any
                        ' other class gets Gravado 0.
                        .Gravado = IIf(.ClaseCon = "NORMAL", .Total, 0)
                    End If
                End With
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the taxable part (Total − Exento) of one concept to PGR1, PGR2 or PGR3 according to its
    ''' Reglamento code 80, 86 or 79; any other code adds nothing. For example, Total 1000 with
    ''' Exento 250 under code 80 adds 750 to PGR1. Because it accumulates, calling it twice for the
    ''' same concept adds the amount twice.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'COPIADA PARA WELDETEC
        Try
            Dim mREGLAMENTO As Integer

            'SE VERIFICA SI LA PERCEPION ESTA DENTRO DE UN REGLAMENTO 
            With mCONCEPTO
                mREGLAMENTO = .Reglamento
                Select Case mREGLAMENTO
                    Case 80
                        'SE VERIFICA SI LA PERCEPION ESTA DENTRO DE PGR1
                        mCONCEPTOS.Item("PGR1").Total += (.Total - .Exento)
                    Case 86
                        'SE VERIFICA SI LA PERCEPION ESTA DENTRO DE PGR2
                        mCONCEPTOS.Item("PGR2").Total += (.Total - .Exento)
                    Case 79
                        mCONCEPTOS.Item("PGR3").Total += (.Total - .Exento)
                End Select
            End With

        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' For each deduction ("D"), a captured one takes its first non-zero capture, or zero. An
    ''' uncaptured one is passed to fnCALCULaSALDoCONCEPTo with the balances and Operacion when
    ''' AplicaSaldos is set and the concept carries a balance; otherwise its Total is left as it
    ''' was. Exento and Gravado are cleared for every deduction in all branches.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        'COPIADA PARA WELDETEC
        Dim oCONCEPTO As CLS_CONCEPTO
        Try
            For Each oCONCEPTO In mCONCEPTOS
                With oCONCEPTO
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

                        ElseIf AplicaSaldos Then

                            If .IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(oCONCEPTO, mSALDOS, Operacion)
                            End If

                        End If

                        .Exento = 0
                        .Gravado = 0
                    End If
                End With
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Reads a single number for a worker key through the stored procedure sp_CAL_Get_No_Prima_. It
    ''' returns the cap1 column of the first row, or zero when no row comes back. The connection is
    ''' opened on each call and disposed in Finally, including when the query fails.
    ''' </summary>
    Function Get_No_Primas_(ByVal clave_trabajador As String)
        Dim cnn_sist As SqlClient.SqlConnection = Nothing
        Dim CMD_sist As SqlClient.SqlCommand
        Dim dt_prima As New DataTable
        Dim no_prima As Double
        Try

            cnn_sist = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn_sist.Open()
            CMD_sist = New SqlClient.SqlCommand
            CMD_sist.Connection = cnn_sist
            CMD_sist.CommandTimeout = 30000
            CMD_sist.CommandType = CommandType.StoredProcedure
            CMD_sist.CommandText = "sp_CAL_Get_No_Prima_"
            CMD_sist.Parameters.Add("@clave_trabajador", clave_trabajador)

            Dim ad_prima As New SqlClient.SqlDataAdapter(CMD_sist)
            ad_prima.Fill(dt_prima)

            If dt_prima.Rows.Count > 0 Then
                ' The cell is converted to Double implicitly under Option Strict Off, so a DBNull
                ' cap1 throws and falls through to the Catch.
                no_prima = dt_prima.Rows(0)("cap1")

            End If
            Return no_prima


        Catch ex As Exception
            MessageBox.Show("Get_No_Primas_: " & ex.Message)
        Finally
            If cnn_sist IsNot Nothing Then cnn_sist.Dispose()
        End Try

    End Function

End Class
