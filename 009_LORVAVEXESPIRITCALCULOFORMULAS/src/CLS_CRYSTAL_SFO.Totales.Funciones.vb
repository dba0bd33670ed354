' Payroll formula routines for one worker and period, working on a concept collection looked up by
' key. Each c_ function reads and writes the Total of named entries, so results pass between
' routines through that shared collection. Order matters: the net-pay routines read DEDU and PERC
' as they stand, so those totals must already be computed, and c_EXEN_DEDUCIBLE_ splits whatever
' EXEN holds. Every routine catches its own exceptions and shows them in a message box, so a
' missing key stops only that routine. The protected subs fill percepciones and deducciones from
' captured amounts, and fnUltimoAniversario finds the latest anniversary of a date.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_CRYSTAL_SFO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Rebuilds DEDU from zero as the sum of every deduction ("D") concept flagged Totaliza.
    ''' Deductions without Totaliza are left out of the sum.
    ''' </summary>
    Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTOS("DEDU").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza = True Then
                    mCONCEPTOS("DEDU").Total += mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Net pay is PERC minus DEDU, placed in one of three payment buckets chosen by the worker's
    ''' payment type, compared after trimming and upper-casing. For example, PERC 5000, DEDU 1200
    ''' and type " cheque " give CHEQ 3800, with TARJ and TOTA at 0.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTOTAL As Double
            With mCONCEPTOS
                mTOTAL = ( _
                    (.Item("PERC").Total) _
                    - (.Item("DEDU").Total))

                ' All three buckets are cleared first, so only the matching one keeps a value. An
                ' unrecognised payment type leaves all three at zero.
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = mTOTAL

                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = mTOTAL
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = mTOTAL
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works like c_CHEQ_NOMINA_ELECTRONICA_ but also records an overdraft when there are
    ''' deductions.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTOTAL As Double
            With mCONCEPTOS
                mTOTAL = .Item("PERC").Total - .Item("DEDU").Total

                ' Only runs when DEDU is non-zero. If DEDU is zero, SGIRO keeps whatever it held
                ' before.
                If .Item("DEDU").Total <> 0 Then
                    CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual,
                                               mTOTAL,
                                               mPERIODO.Clave.Trim
                                               )

                    ' SGIRO holds the size of a negative net. PERC 1000 and DEDU 1300 give a net
                    ' of -300 and SGIRO 300, and the payment bucket below still receives -300.
                    If mTOTAL < 0 Then
                        .Item("SGIRO").Total = (mTOTAL * -1)
                    Else
                        .Item("SGIRO").Total = 0.00
                    End If
                End If

                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0


                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = mTOTAL

                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = mTOTAL
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = mTOTAL
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For card or cheque payers, CHEQ1 is PERC less concepts 51, 59, 65 and REDO. For example,
    ''' 8000 - (500 + 300 + 200 + 0) = 7000. For any other payment type, CHEQ1 is left untouched.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" _
                 Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then


                    .Item("CHEQ1").Total = (.Item("PERC").Total - (.Item("51").Total _
                                                             + .Item("59").Total _
                                                             + .Item("65").Total _
                                                             + .Item("REDO").Total))

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only cash payers get TOTA set to PERC minus DEDU. Unlike the net-pay routines above, TOTA is
    ''' not cleared for other payment types.
    ''' </summary>
    Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = (.Item("PERC").Total - (.Item("DEDU").Total))
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' EXEN is overwritten with the Exento sum of percepciones that have a non-zero Total. Concept
    ''' 49 is always included, whatever its type or total.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim mTMPEXEN As Double
            mTMPEXEN = 0
            For Each mCONCEPTO In mCONCEPTOS
                If (mCONCEPTO.TipoConcepto.Trim = "P" And (mCONCEPTO.Total <> 0)) _
                    Or mCONCEPTO.Clave.Trim = "49" Then
                    mTMPEXEN += mCONCEPTO.Exento
                End If
            Next

            mCONCEPTOS("EXEN").Total = mTMPEXEN
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)

        End Try

    End Function
    ''' <summary>
    ''' Splits EXEN by FactorSubcidio as a percentage. A factor of 30 and an EXEN of 1000 give EXDED
    ''' 300 and EXNDE 700. A factor of zero leaves both untouched.
    ''' </summary>
    Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mPorcentaje As Double
            Dim mExento As Double
            Dim mNoExento As Double

            With mCONCEPTOS
                If gPARAMS02.FactorSubcidio <> 0 Then
                    mPorcentaje = gPARAMS02.FactorSubcidio / 100
                    mExento = .Item("EXEN").Total * mPorcentaje
                    mNoExento = .Item("EXEN").Total - mExento

                    .Item("EXDED").Total = mExento
                    .Item("EXNDE").Total = mNoExento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Delegates the whole gravado calculation to the shared module routine.
    ''' </summary>
    Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
        'Percepciones grabadas
    End Function
    ''' <summary>
    ''' Rebuilds the payroll-tax amount 2%SN, its base B2%N and the IETU base BIETU from zero on
    ''' each call.
    ''' </summary>
    Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mConcepto As CLS_CONCEPTO
            Dim mTXT As String
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0

            For Each mConcepto In mCONCEPTOS
                ' The key must be a whole entry of the list (spaces stripped), followed by a
                ' comma.
                mTXT = mConcepto.Clave.Trim & ","
                ' The list gets a leading comma and loses its spaces, and the key is searched as
                ' ",key,". With a list of "01, 02," both 01 and 02 match, but 1 does not. Only
                ' non-zero percepciones flagged Totaliza qualify.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & mTXT) _
                And mConcepto.TipoConcepto.Trim = "P" _
                And mConcepto.Total <> 0 _
                And mConcepto.Totaliza = True Then
                    ' The tax is the concept total times the rate parameter, while the base takes
                    ' the plain total. With a total of 1000 and a rate of 0.02, 2%SN gains 20 and
                    ' B2%N gains 1000.
                    mCONCEPTOS("2%SN").Total += mConcepto.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += mConcepto.Total
                End If

                ' The IETU base takes every concept whose key is a whole entry of the list, of
                ' any type and with no Totaliza check.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mConcepto.Clave.Trim & ",") <> 0 Then
                    mCONCEPTOS("BIETU").Total += mConcepto.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies the worker's incapacity and absence days into DINCAP and DAUS. It then clears CHEQ
    ''' for card or cheque payers, or TOTA for every other payment type. TARJ is never changed here.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" _
            Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs only when concept 01A has at least one captured amount. That guarantees one of the
    ''' three 01A branches runs, so mTMPSD is always set before concept 61 uses it.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mPERIODOTMP As CLS_PERIODO
            Dim mCONCEPTOSTMP As CLS_COLLECTION_CONCEPTOS
            Dim mTMPDIAS As Integer, mTMPCHEQ As Double, mTMPSD As Double

            mPERIODOTMP = mPERIODO
            mCONCEPTOSTMP = mCONCEPTOS
            mTMPDIAS = Date.DaysInMonth(Year(mPERIODOTMP.FechaInicial), Month(mPERIODOTMP.FechaInicial))
            mTMPCHEQ = mCONCEPTOSTMP.Item("50").Total
            If mCONCEPTOSTMP.Item("01A").Cap1 <> 0 Or mCONCEPTOSTMP.Item("01A").Cap2 <> 0 Or mCONCEPTOSTMP.Item("01A").Cap3 <> 0 Then
                If mCONCEPTOSTMP.Item("01A").Cap1 <> 0 Then
                    ' Cap1 is a foreign-currency amount converted at the exchange-rate parameter,
                    ' while Cap2 and Cap3 are used as they are. A Cap1 of 100 at a rate of 20
                    ' gives a Total of 2000 and a half of 1000.
                    mCONCEPTOSTMP.Item("01A").Total = mCONCEPTOSTMP.Item("01A").Cap1 * gPARAMS02.TipoCambio 'Esto es parte de la operacion de la divisa
                    mTMPSD = mCONCEPTOSTMP.Item("01A").Total / 2
                ElseIf mCONCEPTOSTMP.Item("01A").Cap2 <> 0 Then
                    mCONCEPTOSTMP.Item("01A").Total = mCONCEPTOSTMP.Item("01A").Cap2
                    mTMPSD = mCONCEPTOSTMP.Item("01A").Total / 2
                ElseIf mCONCEPTOSTMP.Item("01A").Cap3 <> 0 Then 'La cap3 representa el total
                    mCONCEPTOSTMP.Item("01A").Total = mCONCEPTOSTMP.Item("01A").Cap3
                    mTMPSD = mCONCEPTOSTMP.Item("01A").Total / 2
                End If

                If mCONCEPTOSTMP.Item("61").Cap1 <> 0 Then
                    mCONCEPTOSTMP.Item("61").Total = mCONCEPTOSTMP.Item("61").Cap1
                ElseIf mCONCEPTOSTMP.Item("61").Cap2 <> 0 Then
                    mCONCEPTOSTMP.Item("61").Total = mCONCEPTOSTMP.Item("61").Cap2
                ElseIf mCONCEPTOSTMP.Item("61").Cap3 <> 0 Then
                    mCONCEPTOSTMP.Item("61").Total = mCONCEPTOSTMP.Item("61").Cap3
                Else
                    ' With nothing captured, 61 becomes half of 01A less 65A, for example 1000 -
                    ' 150 = 850. The result is written back to Cap1, marked Capturado and saved as
                    ' an incidencia for the worker, so later passes take the Cap1 branch instead.
                    mCONCEPTOSTMP.Item("61").Total = mTMPSD - mCONCEPTOSTMP.Item("65A").Total
                    mCONCEPTOSTMP.Item("61").Cap1 = mCONCEPTOSTMP.Item("61").Total
                    mCONCEPTOSTMP.Item("61").Capturado = True
                    mCONCEPTOSTMP.Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                End If


                If mCONCEPTOSTMP.Item("50").Cap1 <> 0 Then
                    ' Cap1 already holds the amount net of CHEQ, so it is used as it is.
                    mCONCEPTOSTMP.Item("50").Total = mCONCEPTOSTMP.Item("50").Cap1
                    mCONCEPTOSTMP.Item("50").Capturado = True
                    mCONCEPTOSTMP.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                ElseIf mCONCEPTOSTMP.Item("50").Cap2 <> 0 Then
                    mCONCEPTOSTMP.Item("50").Total = mCONCEPTOSTMP.Item("50").Cap2
                ElseIf mCONCEPTOSTMP.Item("50").Cap3 <> 0 Then
                    mCONCEPTOSTMP.Item("50").Total = mCONCEPTOSTMP.Item("50").Cap3
                Else
                    ' Derives 50 as 61 less CHEQ, for example 850 - 600 = 250, so CHEQ must
                    ' already hold its amount. Like 61, the derived value is stored in Cap1 and
                    ' saved as an incidencia.
                    mCONCEPTOSTMP.Item("50").Cap1 = mCONCEPTOSTMP.Item("61").Total - mCONCEPTOSTMP.Item("CHEQ").Total
                    mCONCEPTOSTMP.Item("50").Total = mCONCEPTOSTMP.Item("50").Cap1
                    mCONCEPTOSTMP.Item("50").Capturado = True
                    mCONCEPTOSTMP.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Tests each concept's trimmed key as a plain substring of the IETU list, with no comma
    ''' delimiting, so a key matches anywhere inside the list text.
    ''' </summary>
    Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTMPIETU As Boolean, mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                mTMPIETU = InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) <> 0
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only fills percepciones whose Total is still zero, so amounts already set by a formula are
    ''' not overwritten.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                ByVal Operacion As String)
        'Percepciones y Deducciones
        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            For Each mCONCEPTO In mCONCEPTOS
                If (mCONCEPTO.TipoConcepto.Trim.ToUpper = "P") And mCONCEPTO.Total = 0 Then
                    ' Captured amounts take priority in the order Cap1, Cap2, Cap3, using the
                    ' first non-zero one. If all three are zero, the Total becomes zero.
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
                    ' Exento is always reset. Gravado takes the whole Total only when ClaseCon is
                    ' exactly "NORMAL", with no trimming and matching case.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Adds the gravado part (Total less Exento) to PGR1, PGR2 or PGR3 for Reglamento 80, 86 or 79.
    ''' Other values add nothing. Because it adds rather than assigns, the PGR totals must be reset
    ''' before a new pass or amounts count twice.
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
    ''' Handles every deducción, whatever its current Total. Captured amounts follow the same Cap1
    ''' to Cap3 priority as percepciones.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                    ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        'Percepciones y Deducciones
        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            For Each mCONCEPTO In mCONCEPTOS
                If (mCONCEPTO.TipoConcepto.Trim.ToUpper = "D") Then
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
                    Else
                        ' Uncaptured deductions that track a balance are computed from mSALDOS by
                        ' the shared module routine, but only when AplicaSaldos is set. Otherwise
                        ' their Total is left as it is.
                        If AplicaSaldos Then
                            If mCONCEPTO.IsManejaSaldo Then
                                MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Deductions never carry exempt or taxable parts, so both are cleared.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso, treating today itself as not yet
    ''' passed. Hired 15/6/2010 and evaluated on 10/3/2024, it returns 15/6/2023.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date

        Dim mAniv1 As String, mAniv As Date, mNumDia As Integer
        Dim iDay As Integer = FechaIngreso.Month
        Dim iMonth As Integer = FechaIngreso.Day
        ' Here iDay holds the month and iMonth holds the day, so the string is built as
        ' day/month/year. Parsing it therefore relies on the current culture reading the day
        ' first.
        If iDay = 2 And iMonth = 29 Then
            ' A 29 February hire date becomes the 28th in a non-leap year. Hired 29/2/2016 and
            ' evaluated in 2023, this gives "28/2/2023".
            If DateTime.IsLeapYear(Date.Now.Year) = False Then
                mAniv1 = CStr(iMonth - 1) + "/" + CStr(iDay) + "/" & Date.Now.Year.ToString
            Else
                mAniv1 = CStr(iMonth) + "/" + CStr(iDay) + "/" & Date.Now.Year.ToString
            End If
        Else
            mAniv1 = CStr(iMonth) + "/" + CStr(iDay) + "/" & Date.Now.Year.ToString
        End If
        mAniv = Convert.ToDateTime(mAniv1)
        ' The day count is zero on the anniversary itself and negative before it. In both cases
        ' the previous year's date is used instead.
        mNumDia = DateDiff(DateInterval.Day, mAniv, Date.Now)

        If mNumDia > 0 Then
            fnUltimoAniversario = mAniv
        Else
            ' The previous-year date applies the same leap-year adjustment, checked against last
            ' year.
            If iDay = 2 And iMonth = 29 Then
                If DateTime.IsLeapYear(Date.Now.Year - 1) = False Then
                    mAniv1 = CStr(iMonth - 1) + "/" + CStr(iDay) + "/" & CStr(Date.Now.Year - 1)
                Else
                    mAniv1 = CStr(iMonth) + "/" + CStr(iDay) + "/" & CStr(Date.Now.Year - 1)
                End If
            Else
                mAniv1 = CStr(iMonth) + "/" + CStr(iDay) + "/" & CStr(Date.Now.Year - 1)
            End If
            mAniv = Convert.ToDateTime(mAniv1)
            fnUltimoAniversario = mAniv
        End If

    End Function
End Class
