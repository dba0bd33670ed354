' Computes one worker's payroll totals and provisions for one period. It reads and writes the
' Total, Cap and flag fields of named entries in a shared concept collection, such as PERC, DEDU,
' CHEQ, TOTA and PGR1. The routines pass results to each other only through that collection, so
' call order matters: PERC and DEDU must be summed before CHEQ, CHEQ1 or TOTA take their
' difference, and CHEQ must be set before the foreign-currency routine derives concept 50 from
' concept 61. Each routine catches its own exceptions and shows the message in a dialog box, so
' the run goes on while a failed step's target may be left unset or partly summed. No function
' assigns a return value.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CLASES
Partial Public Class CLS_SOLVER : Implements I_FORMULARIO


    ''' <summary>
    ''' Looks up the vacation days and premium percentage for the worker type and seniority, then
    ''' prorates the days over 365 and applies them to the worked, vacation and pending days.
    ''' Example: 12 days, DVIG 15, DVAC 0, DPEND 0, daily wage 300 and premium 25 give
    ''' (12/365)*15*300*0.25 ≈ 36.99.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim l_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Completed years of service plus one. A hire in December with a period ending the
            ' next January gives 0, so the lookup uses 1.
            Dim lDAYS_IN_YEAR As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' Single quotes in the worker type are doubled so the DataTable filter expression
            ' stays well formed, and seniority is compared as text.
            Dim lRows As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & lDAYS_IN_YEAR & "'")
            Dim lDias_vacaciones As Integer
            Dim lPorcentaje_primas As Double
            Dim _res As Double
            ' With no matching row, _res keeps its default of 0, so PROPV is reset to 0 rather
            ' than keeping an earlier value.
            If lRows.Length > 0 Then
                lDias_vacaciones = lRows(0)("dias_vacaciones")
                lPorcentaje_primas = lRows(0)("porcentaje_prima")

                ' The / operator yields a Double, so 12/365 is not truncated to 0.
                _res = ((lDias_vacaciones / 365) * (l_CONCEPTOS.Item("DVIG").Total + l_CONCEPTOS.Item("DVAC").Total + l_CONCEPTOS.Item("DPEND").Total)) * mTRABAJADOR.SueldoDiario * (lPorcentaje_primas / 100)
            End If

            l_CONCEPTOS.Item("PROPV").Total = _res

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Multiplies the integrated daily wage by the period days minus absences, then takes 2% of the
    ''' result. Example: 500 * (15 - 1) * 0.02 = 140.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim l_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' CInt rounds a fractional absence total to the nearest integer, with halves going to
            ' the even number.
            Dim lDias_Ausentismos As Integer = CInt(l_CONCEPTOS.Item("DAUS").Total)        '28711.- operamos con el DAUS de autogenerados.
            Dim _res As Double
            _res = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - lDias_Ausentismos)) * 0.02

            l_CONCEPTOS.Item("SAR").Total = _res

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " + ex.Message)
        End Try
    End Function


    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lCONCEPTO As CLS_CONCEPTO
        Try
            ' Resetting before the loop stops repeated calls from adding onto the previous sum.
            mCONCEPTOS.Item("PERC").Total = 0
            For Each lCONCEPTO In mCONCEPTOS
                ' And evaluates both operands. The type is trimmed, so "P " still matches, but the
                ' comparison is case-sensitive.
                If lCONCEPTO.TipoConcepto.Trim() = "P" And lCONCEPTO.Totaliza Then
                    mCONCEPTOS.Item("PERC").Total += lCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " + ex.Message)
        End Try
    End Function

    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lCONCEPTO As CLS_CONCEPTO
        Try
            ' Same reset-then-sum pattern as PERC, restricted to totalizing deduction concepts.
            mCONCEPTOS.Item("DEDU").Total = 0
            For Each lCONCEPTO In mCONCEPTOS
                If lCONCEPTO.TipoConcepto.Trim() = "D" And lCONCEPTO.Totaliza Then
                    mCONCEPTOS.Item("DEDU").Total += lCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net pay for card or check workers is perceptions minus deductions. Other payment types leave
    ''' CHEQ untouched, and PERC and DEDU must already be computed.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' UCase and Trim let the payment type match regardless of case or padding.
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " + ex.Message)
        End Try
    End Function

    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                With mCONCEPTOS

                    ' Subtracts only concepts 51, 59, 65 and REDO instead of DEDU. If any of these
                    ' keys is absent, the exception is caught and CHEQ1 keeps its previous value.
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " + ex.Message)
        End Try
    End Function

    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Cash counterpart of CHEQ. For any other payment type, TOTA is left as it is.
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums Exento over every concept in the collection, regardless of type or Totaliza flag, and
    ''' overwrites EXEN with the result.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lCONCEPTO As CLS_CONCEPTO
        Try
            Dim lEXENTO As Double = 0
            For Each lCONCEPTO In mCONCEPTOS
                lEXENTO += lCONCEPTO.Exento
            Next
            mCONCEPTOS.Item("EXEN").Total = lEXENTO
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " + ex.Message)
        End Try
    End Function

    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lCONCEPTO As CLS_CONCEPTO
        Try
            Dim lTOTAL1 As Double = 0
            Dim lTOTAL2 As Double = 0
            Dim lTOTAL3 As Double = 0

            For Each lCONCEPTO In mCONCEPTOS
                ' Reglamento holds a character code compared against Asc of the letter, so a
                ' concept with any other code adds nothing. All three buckets are overwritten on
                ' each call.
                Select Case lCONCEPTO.Reglamento
                    Case Asc("P")  ' Permanente
                        lTOTAL1 += lCONCEPTO.Gravado
                    Case Asc("V")  ' variable
                        lTOTAL2 += lCONCEPTO.Gravado
                    Case Asc("O")  ' Otros
                        lTOTAL3 += lCONCEPTO.Gravado
                End Select
            Next

            mCONCEPTOS.Item("PGR1").Total = lTOTAL1
            mCONCEPTOS.Item("PGR2").Total = lTOTAL2
            mCONCEPTOS.Item("PGR3").Total = lTOTAL3

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " + ex.Message)
        End Try
    End Function

    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lCONCEPTO As CLS_CONCEPTO
        Dim lClave As String
        Try
            mCONCEPTOS.Item("2%SN").Total = 0
            For Each lCONCEPTO In mCONCEPTOS
                ' The key gets a trailing comma and the parameter list a leading comma with spaces
                ' removed, so only whole keys match. Example: key 01 is searched as ",01," in
                ' ",01,02," and is found, while key 1 searched as ",1," is not. A key counts only
                ' where a comma follows it in the parameter.
                lClave = lCONCEPTO.Clave.Trim + ","
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & lClave) And lCONCEPTO.TipoConcepto.Trim() = "P" And lCONCEPTO.Total <> 0 And lCONCEPTO.Totaliza Then
                    ' Each matching perception adds its total times the rate parameter. Example:
                    ' totals 1000 and 500 at a rate of 0.02 give 30.
                    mCONCEPTOS.Item("2%SN").Total += lCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Copies the worker's incapacity, vacation and absence days into their concepts and zeroes the
    ''' net-pay field for the payment type. Any type other than TARJETA or CHEQUE, including an
    ''' unrecognised one, zeroes TOTA.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs only when 01A has a nonzero value in some Cap field. For 01A, 61 and 50, the first
    ''' nonzero of Cap1, Cap2 and Cap3 takes precedence over any calculation.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                Dim DiasMes As Integer = System.DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))

                With mCONCEPTOS
                    Dim p_61_20 As Double

                    Dim conceptoEXT As Double = .Item("50").Total

                    If (.Item("01A").Cap1 <> 0) Or (.Item("01A").Cap2 <> 0) Or (.Item("01A").Cap3 <> 0) Then


                        ' Cap1 is in foreign currency and is converted at TipoCambio, for example
                        ' 100 * 20 = 2000, giving a half of 1000. Cap2 and Cap3 are taken as already
                        ' converted.
                        If .Item("01A").Cap1 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                            p_61_20 = .Item("01A").Total / 2
                        ElseIf .Item("01A").Cap2 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap2
                            p_61_20 = .Item("01A").Total / 2
                        ElseIf .Item("01A").Cap3 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap3
                            p_61_20 = .Item("01A").Total / 2

                        End If


                        If .Item("61").Cap1 <> 0 Then
                            .Item("61").Total = .Item("61").Cap1
                        ElseIf .Item("61").Cap2 <> 0 Then
                            .Item("61").Total = .Item("61").Cap2
                        ElseIf .Item("61").Cap3 <> 0 Then
                            .Item("61").Total = .Item("61").Cap3
                        Else
                            ' With no capture, 61 is half of 01A minus 65A. Example: 01A at 2000
                            ' gives 1000, and with 65A at 150, 61 becomes 850.
                            .Item("61").Total = (p_61_20 - (.Item("65A").Total))
                            ' Storing the computed figure in Cap1 and flagging it as captured
                            ' means later runs take the Cap1 branch, keeping this figure even if
                            ' 01A changes.
                            .Item("61").Cap1 = .Item("61").Total
                            .Item("61").Capturado = True
                            ' Records the derived value as an incidence for this worker, matching
                            ' how the other computed or captured figures are stored.
                            .Item("61").InsertIncidencia(mTRABAJADOR.Clave)


                        End If


                        If .Item("50").Cap1 <> 0 Then
                            ' Cap1 already holds the amount net of CHEQ, so it is used as it is.
                            .Item("50").Total = .Item("50").Cap1
                            .Item("50").Capturado = True
                            .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        ElseIf .Item("50").Cap2 <> 0 Then
                            .Item("50").Total = .Item("50").Cap2
                        ElseIf .Item("50").Cap3 <> 0 Then
                            .Item("50").Total = .Item("50").Cap3
                        Else
                            ' Concept 50 is 61 minus CHEQ. Example: 850 - 600 = 250, which
                            ' requires CHEQ to be computed before this routine.
                            .Item("50").Cap1 = .Item("61").Total - .Item("CHEQ").Total
                            .Item("50").Total = .Item("50").Cap1
                            .Item("50").Capturado = True
                            .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        End If

                    End If

                End With

            End With

        Catch ex As Exception

            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " + ex.Message)

        End Try

    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
              , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTO As CLS_CONCEPTO
            For Each lCONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, lCONCEPTO.Clave.Trim) Then
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Adds one concept's taxable part (Total minus Exento) to the PGR bucket chosen by its
    ''' Reglamento code. Unlike c_PGR1_PERCEPCION_GRAVADA_, it does not reset the buckets, so totals
    ''' build on whatever they already hold.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                Select Case mCONCEPTO.Reglamento
                    Case Asc("P")  ' Permanente
                        .Item("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                    Case Asc("V")  ' Variable
                        .Item("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                    Case Asc("O")  ' Otros
                        .Item("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                End Select
            End With

        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " + ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Touches only deduction concepts, matching the type case-insensitively. A captured deduction
    ''' takes the first nonzero of Cap1, Cap2 and Cap3, or 0. An uncaptured one goes to
    ''' fnCALCULaSALDoCONCEPTo with Operacion, but only when AplicaSaldos is set and the concept
    ''' manages a balance; otherwise its Total is left unchanged.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
    , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)

        Dim lCONCEPTO As CLS_CONCEPTO
        Try

            For Each lCONCEPTO In mCONCEPTOS
                If lCONCEPTO.TipoConcepto.Trim.ToUpper() = "D" Then
                    If lCONCEPTO.Capturado Then
                        If lCONCEPTO.Cap1 <> 0 Then
                            lCONCEPTO.Total = lCONCEPTO.Cap1

                        ElseIf lCONCEPTO.Cap2 <> 0 Then
                            lCONCEPTO.Total = lCONCEPTO.Cap2

                        ElseIf lCONCEPTO.Cap3 <> 0 Then
                            lCONCEPTO.Total = lCONCEPTO.Cap3
                        Else
                            lCONCEPTO.Total = 0
                        End If
                    Else
                        If AplicaSaldos Then
                            If lCONCEPTO.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(lCONCEPTO, mSALDOS, Operacion)
                            End If

                        End If
                    End If
                    ' Clearing Exento and Gravado on every deduction keeps deductions out of the
                    ' sums that c_EXEN_EXENTOS_NOMINA_ and c_PGR1_PERCEPCION_GRAVADA_ make when
                    ' those run afterwards.
                    lCONCEPTO.Exento = 0
                    lCONCEPTO.Gravado = 0

                End If

            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " + ex.Message)
        End Try

    End Sub


End Class
