' Computes payroll totals for one worker by reading and writing the Total of entries in a concept
' collection looked up by code, such as PERC, DEDU, CHEQ, TOTA and EXEN. Each c_ function takes
' the worker, the period and the collection and works only through that shared collection and the
' global gPARAMS02 parameters, so the order of calls matters: DEDU must be summed before the
' net-pay functions read it, and EXEN must be summed before c_EXEN_DEDUCIBLE_ splits it. Every
' method catches any exception and shows it in a message box instead of rethrowing, so totals
' written before the failure stay. fnUltimoAniversario is separate date logic for the last
' anniversary of a hire date.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_REEF
    Implements I_FORMULARIO


#Region "METODOS para el calculo d ELA NOMINA"

    ''' <summary>
    ''' Rebuilds DEDU from scratch as the sum of every deduction ("D") marked Totaliza with a
    ''' nonzero Total. For example, deductions of 300 and 200 give DEDU 500. REDO is reset here but
    ''' is not added to in this loop.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oCONCEPTO As CLS_CONCEPTO
        Try
            mCONCEPTOS("DEDU").Total = 0
            mCONCEPTOS("REDO").Total = 0
            For Each oCONCEPTO In mCONCEPTOS

                If oCONCEPTO.TipoConcepto.Trim = "D" And oCONCEPTO.Totaliza = True And oCONCEPTO.Total <> 0 Then
                    mCONCEPTOS("DEDU").Total += oCONCEPTO.Total
                End If

            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets CHEQ to net pay (PERC minus DEDU) only for TARJETA or CHEQUE payment, so
    ''' c_DEDU_DEDUCCIONES_ must run first. The comparison is case-insensitive after trimming; for
    ''' any other payment type CHEQ is left as it was.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Like the CHEQ net, but subtracts only concepts 51, 59, 65 and REDO instead of the full DEDU
    ''' total. For example, PERC 10,000 minus 400, 100, 250 and 0 gives CHEQ1 9,250.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cash counterpart of c_CHEQ_NOMINA_ELECTRONICA_: sets TOTA to PERC minus DEDU only when the
    ''' payment type is EFECTIVO.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Puts the net into exactly one of TARJ, CHEQ or TOTA, chosen by payment type, after zeroing
    ''' all three so that an earlier run cannot leave a stale value in another bucket. For example,
    ''' PERC 10,000 and DEDU 1,500 with TARJETA give TARJ 8,500 and zero in the other two. An
    ''' unrecognised payment type leaves all three at zero.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TOTAL_NETO As Double
        Try
            With mCONCEPTOS
                TOTAL_NETO = .Item("PERC").Total - .Item("DEDU").Total
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = TOTAL_NETO
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = TOTAL_NETO
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = TOTAL_NETO
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overwrites EXEN with the sum of the Exento parts of every perception that has a nonzero
    ''' Total. Concept 49 is always included, whatever its type or total.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oCONCEPTO As CLS_CONCEPTO
        Dim MONTO As Double
        Try
            MONTO = 0
            For Each oCONCEPTO In mCONCEPTOS  'Obtiene la suma de los exentos
                If (oCONCEPTO.TipoConcepto.Trim = "P" And oCONCEPTO.Total <> 0) Or oCONCEPTO.Clave.Trim = "49" Then
                    MONTO += oCONCEPTO.Exento
                End If
            Next
            mCONCEPTOS("EXEN").Total = MONTO
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits EXEN into deductible and non-deductible parts, reading FactorSubcidio as a
    ''' percentage. For example, EXEN 1,000 with a factor of 30 gives EXDED 300 and EXNDE 700. When
    ''' the factor is zero, neither EXDED nor EXNDE is written and both keep their previous values.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim _FactorExentoDeducible As Double
        Dim vEXEN_DEDUCIBLE As Double
        Dim vEXEN_NO_DEDUCIBLE As Double
        Try
            With mCONCEPTOS
                If gPARAMS02.FactorSubcidio <> 0 Then
                    _FactorExentoDeducible = gPARAMS02.FactorSubcidio / 100  'Porcentaje de exento deducible
                    vEXEN_DEDUCIBLE = .Item("EXEN").Total * _FactorExentoDeducible
                    vEXEN_NO_DEDUCIBLE = .Item("EXEN").Total - vEXEN_DEDUCIBLE
                    .Item("EXDED").Total = vEXEN_DEDUCIBLE
                    .Item("EXNDE").Total = vEXEN_NO_DEDUCIBLE
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Wraps GENERA_PERCEPCION_GRAVADA_ so that any exception from it is shown in a message box
    ''' instead of being raised.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reset first because the loop only accumulates. 2%SN collects the payroll-tax amount and B2%N
    ''' collects its base.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oCONCEPTO As CLS_CONCEPTO
        Dim sClaveConcepto As String
        Try

            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            For Each oCONCEPTO In mCONCEPTOS
                ' The commas around the key stop key "1" from matching "10," or "11,". Every entry in
                ' Conceptos2pSn, including the last, must end with a comma.
                sClaveConcepto = oCONCEPTO.Clave.Trim & ","

                ' Both sides have spaces removed or trimmed before matching. For example, a
                ' perception with Total 5,000 and a rate of 0.02 adds 100 to 2%SN and 5,000 to
                ' B2%N. Only totalizing perceptions with a nonzero Total count.
                If InStr(("," & gPARAMS02.Conceptos2pSn).Replace(" ", ""), "," & sClaveConcepto) And oCONCEPTO.TipoConcepto.Trim = "P" And oCONCEPTO.Total <> 0 And oCONCEPTO.Totaliza Then
                    mCONCEPTOS("2%SN").Total += (oCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina)
                    mCONCEPTOS("B2%N").Total += oCONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's incapacity, vacation and absence day counts into their concepts, then
    ''' zeroes the net payout. TARJETA or CHEQUE zeroes CHEQ; every other payment type, including
    ''' unknown ones, zeroes TOTA.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' oPERIODO and oCONCEPTOS refer to the same objects as the parameters, so every write below
    ''' changes the caller's collection. Nothing happens unless one of 01A's three captured fields
    ''' is nonzero.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oPERIODO As CLS_PERIODO
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim _01A, _50, _DiasDelMes As Double

        Try
            oPERIODO = mPERIODO
            oCONCEPTOS = mCONCEPTOS
            _DiasDelMes = System.DateTime.DaysInMonth(Year(oPERIODO.FechaInicial), Month(oPERIODO.FechaInicial))
            _50 = oCONCEPTOS("50").Total

            If oCONCEPTOS("01A").Cap1 <> 0 Or oCONCEPTOS("01A").Cap2 <> 0 Or oCONCEPTOS("01A").Cap3 <> 0 Then

                ' Cap1 takes priority over Cap2, and Cap2 over Cap3; whichever wins, _01A is half
                ' of the resulting 01A Total.
                If oCONCEPTOS("01A").Cap1 <> 0 Then
                    ' Cap1 is an amount in foreign currency. Example: 500 at a TipoCambio of
                    ' 20 gives 10,000, and _01A is then 5,000. Cap2 and Cap3 are taken as
                    ' already converted.
                    oCONCEPTOS("01A").Total = (oCONCEPTOS("01A").Cap1 * gPARAMS02.TipoCambio)
                    _01A = oCONCEPTOS("01A").Total / 2
                ElseIf oCONCEPTOS("01A").Cap2 <> 0 Then
                    oCONCEPTOS("01A").Total = oCONCEPTOS("01A").Cap2
                    _01A = oCONCEPTOS("01A").Total / 2
                ElseIf oCONCEPTOS("01A").Cap3 <> 0 Then
                    oCONCEPTOS("01A").Total = oCONCEPTOS("01A").Cap3
                    _01A = oCONCEPTOS("01A").Total / 2
                End If

                'PROCESO PARA OBTENER EL 61 
                If oCONCEPTOS("61").Cap1 <> 0 Then
                    oCONCEPTOS("61").Total = oCONCEPTOS("61").Cap1
                ElseIf oCONCEPTOS("61").Cap2 <> 0 Then
                    oCONCEPTOS("61").Total = oCONCEPTOS("61").Cap2
                ElseIf oCONCEPTOS("61").Cap3 <> 0 Then
                    oCONCEPTOS("61").Total = oCONCEPTOS("61").Cap3
                Else
                    ' With no captured 61, the value is half of 01A minus 65A. For example, an 01A
                    ' of 10,000 and a 65A of 800 give 4,200. It is then stored as Cap1 and flagged
                    ' Capturado, and an incidence is inserted, so a later run takes the Cap1
                    ' branch above.
                    oCONCEPTOS("61").Total = _01A - oCONCEPTOS("65A").Total
                    oCONCEPTOS("61").Cap1 = oCONCEPTOS("61").Total
                    oCONCEPTOS("61").Capturado = True
                    oCONCEPTOS("61").InsertIncidencia(mTRABAJADOR.Clave)
                End If

                'PROCESO PARA OBTENER EL 50
                If oCONCEPTOS("50").Cap1 <> 0 Then
                    ' A captured Cap1 for 50 has the current CHEQ total subtracted, and the result
                    ' is written back into Cap1 as well as Total.
                    oCONCEPTOS("50").Cap1 = oCONCEPTOS("50").Cap1 - oCONCEPTOS("CHEQ").Total
                    oCONCEPTOS("50").Total = oCONCEPTOS("50").Cap1
                    oCONCEPTOS("50").Capturado = True
                    oCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                ElseIf oCONCEPTOS("50").Cap2 <> 0 Then
                    oCONCEPTOS("50").Total = oCONCEPTOS("50").Cap2
                ElseIf oCONCEPTOS("50").Cap3 <> 0 Then
                    oCONCEPTOS("50").Total = oCONCEPTOS("50").Cap3
                Else
                    ' With no captured 50, the value is 61 minus CHEQ. For example, 4,200 minus
                    ' 3,000 gives 1,200. As with 61, it is saved as a captured Cap1 with an
                    ' incidence.
                    oCONCEPTOS("50").Cap1 = oCONCEPTOS("61").Total - oCONCEPTOS("CHEQ").Total
                    oCONCEPTOS("50").Total = oCONCEPTOS("50").Cap1
                    oCONCEPTOS("50").Capturado = True
                    oCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim oCONCEPTO As CLS_CONCEPTO

        Try
            For Each oCONCEPTO In mCONCEPTOS

                If InStr(gPARAMS02.ConceptosIETU, oCONCEPTO.Clave.Trim) <> 0 Then

                End If

            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Touches only perceptions whose Total is still zero, so any value already computed is kept. A
    ''' captured (locked) perception takes its first nonzero field in the order Cap1, Cap2, Cap3.
    ''' Every matching perception, captured or not, has Exento reset to zero.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)

        Dim oCONCEPTO As CLS_CONCEPTO

        Try

            For Each oCONCEPTO In mCONCEPTOS

                If oCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And oCONCEPTO.Total = 0 Then 'Si es percepcion y su total es cero

                    If oCONCEPTO.Capturado Then  'Si el campo esta bloqueado en la captura, tomar valor del campo 1,2o 3
                        If oCONCEPTO.Cap1 <> 0 Then  'campo bloqueado 1
                            oCONCEPTO.Total = oCONCEPTO.Cap1
                        ElseIf oCONCEPTO.Cap2 <> 0 Then  'campo bloqueado 2
                            oCONCEPTO.Total = oCONCEPTO.Cap2
                        ElseIf oCONCEPTO.Cap3 <> 0 Then  'campo bloqueado 3
                            oCONCEPTO.Total = oCONCEPTO.Cap3
                        Else
                            oCONCEPTO.Total = 0 'si no fue calculado
                        End If
                    End If

                    oCONCEPTO.Exento = 0
                    ' All of Total counts as taxable only for ClaseCon "NORMAL"; any other class
                    ' gets a Gravado of zero.
                    oCONCEPTO.Gravado = IIf(oCONCEPTO.ClaseCon = "NORMAL", oCONCEPTO.Total, 0)

                End If

            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Adds the taxable part (Total minus Exento) of one concept to PGR1, PGR2 or PGR3 according to
    ''' its Reglamento code 80, 86 or 79; any other code adds nothing. For example, Total 2,000 with
    ''' Exento 500 under code 80 adds 1,500 to PGR1. It only adds, so the PGR totals build on
    ''' whatever they already hold.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            'REGlAMENTO LEY DEL ISR
            Select Case mCONCEPTO.Reglamento
                Case 80 'PGR1 - PERCEPCION PGR I
                    mCONCEPTOS("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)  'Total de la Percepcion menos exento es el total gravado
                Case 86  'PGR2 - PERCEPCIONES 
                    mCONCEPTOS("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79  'PGR3 - PERCEPCIONES 
                    mCONCEPTOS("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select

        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike fnAplicaPercepciones, this handles every deduction regardless of its current Total. A
    ''' captured deduction takes its first nonzero field in the order Cap1, Cap2, Cap3, or zero if
    ''' all are empty.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)

        Dim oCONCEPTO As CLS_CONCEPTO

        Try

            For Each oCONCEPTO In mCONCEPTOS

                If oCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then 'Si es deduccion

                    If oCONCEPTO.Capturado Then  'Si el campo esta bloqueado en la captura, tomar valor del campo 1,2o 3

                        If oCONCEPTO.Cap1 <> 0 Then  'campo bloqueado 1
                            oCONCEPTO.Total = oCONCEPTO.Cap1
                        ElseIf oCONCEPTO.Cap2 <> 0 Then  'campo bloqueado 2
                            oCONCEPTO.Total = oCONCEPTO.Cap2
                        ElseIf oCONCEPTO.Cap3 <> 0 Then  'campo bloqueado 3
                            oCONCEPTO.Total = oCONCEPTO.Cap3
                        Else
                            oCONCEPTO.Total = 0 'si no fue calculado
                        End If

                    Else

                        ' Non-captured deductions are passed to fnCALCULaSALDoCONCEPTo with the
                        ' saldo collection and Operacion only when the caller asks for saldos and
                        ' the concept keeps a balance; otherwise their Total is left unchanged.
                        If AplicaSaldos Then
                            If oCONCEPTO.IsManejaSaldo Then
                                Call fnCALCULaSALDoCONCEPTo(oCONCEPTO, mSALDOS, Operacion) 'Buscar  saldo
                            End If
                        End If

                    End If


                    ' Deductions never carry exempt or taxable parts, so both are cleared after
                    ' the Total is settled.
                    oCONCEPTO.Exento = 0

                    oCONCEPTO.Gravado = 0

                End If

            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Returns this year's anniversary of FechaIngreso if its day count before now is positive, and
    ''' otherwise the same day in the previous year. A 29 February hire date falls back to 28
    ''' February in a non-leap year, so the date always exists.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date

        Dim FechaActual As String

        Dim MesIngreso As Integer = FechaIngreso.Month
        Dim DiaIngreso As Integer = FechaIngreso.Day

        'Verifica que Existe un 29 de febrero en el año actual
        If MesIngreso = 2 And DiaIngreso = 29 Then 'Es la fecha 29-febrero
            If System.DateTime.IsLeapYear(Date.Now.Year) = False Then
                FechaActual = (DiaIngreso - 1) & "/" & MesIngreso & "/" & Date.Now.Year.ToString 'error si no existe 29 febrero
            Else
                FechaActual = DiaIngreso & "/" & MesIngreso & "/" & Date.Now.Year.ToString
            End If
        Else
            FechaActual = DiaIngreso & "/" & MesIngreso & "/" & Date.Now.Year.ToString
        End If

        ' The string is built as day/month/year and parsed with the matching d/M/yyyy pattern and
        ' the invariant culture, so the result does not depend on the machine's regional date
        ' settings.
        Dim FechaCon As Date = Date.ParseExact(FechaActual, "d/M/yyyy", Globalization.CultureInfo.InvariantCulture)

        'Verifica que la fecha sea menor a la fecha antual
        If DateDiff(DateInterval.Day, FechaCon, Date.Now) > 0 Then
            fnUltimoAniversario = FechaCon
        Else

            'Verifica que Existe un 29 de febrero en el año anterior
            If MesIngreso = 2 And DiaIngreso = 29 Then 'Es la fecha 29-febrero
                ' The 29 February check is repeated for the previous year, because that year's
                ' leap status can differ from the current one.
                If System.DateTime.IsLeapYear(Date.Now.Year - 1) = False Then
                    FechaActual = (DiaIngreso - 1) & "/" & MesIngreso & "/" & Date.Now.Year - 1 'error si no existe 29 febrero
                Else
                    FechaActual = DiaIngreso & "/" & MesIngreso & "/" & Date.Now.Year - 1
                End If
            Else
                FechaActual = DiaIngreso & "/" & MesIngreso & "/" & Date.Now.Year - 1
            End If

            fnUltimoAniversario = Date.ParseExact(FechaActual, "d/M/yyyy", Globalization.CultureInfo.InvariantCulture)

        End If

    End Function

End Class
