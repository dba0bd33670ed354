' Payroll formulas for one worker and period work on a concept collection keyed by concept code.
' They derive payment totals by payment type, exempt and taxable sums, a payroll-tax amount, and
' foreign-currency amounts, and they fill captured perception and deduction totals. Results are
' written straight into the concepts' Total fields, so a formula that reads another concept's
' total sees whatever an earlier formula left there. For example, EXDED and EXNDE need EXEN to be
' computed first, and the 61 and 50 entries read CHEQ and 65A. Global settings come from
' gPARAMS02. Each routine catches its own exception and shows it in a message box tagged with its
' name, so a failure never reaches the caller and leaves earlier writes in place.
Imports CoreNomina.NominaBusinessEntities
Imports CoreNomina.Common.NominaCalculoParalelo
Imports MinetraEspirit.Comun
Imports MinetraEspirit.ReglasCalculo

Partial Public Class CLS_FLAMENCO_CV
    Implements I_FORMULARIO

    Function c_CHEQ1_MONEDA_EXTRANJERA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' Payment type is compared after trimming and upper-casing, so " tarjeta" and
                ' "TARJETA" both match; any other type leaves CHEQ1 untouched.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    ' CHEQ1 is perceptions minus only deductions 51, 59, 65 and REDO, not the full
                    ' DEDU total. For example, PERC 10000 with 51=800, 59=200, 65=500 and REDO=0
                    ' gives 8500.
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End If

            End With
        Catch exc As Exception
            MessageBox.Show("c_CHEQ1_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Lo calcula para ponerlo en el recibo como leyenda, cave?
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' Only cash payment fills TOTA here; for other types TOTA keeps its previous
                ' value.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End If

            End With
        Catch exc As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & exc.Message)
        End Try
    End Function

    Function c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Net pay is computed once. For example, PERC 10000 minus DEDU 2500 gives 7500,
                ' which goes to exactly one of TARJ, CHEQ or TOTA.
                Dim gCHEQ1 As Double = .Item("PERC").Total - .Item("DEDU").Total

                ' All three targets are zeroed first, so an unrecognised payment type ends with
                ' all three at 0 rather than a stale amount.
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = gCHEQ1
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = gCHEQ1
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = gCHEQ1
                End If
            End With
        Catch exc As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & exc.Message)
        End Try
    End Function

    Function c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTO As CLS_CONCEPTO
            Dim vEXEN As Double = 0
            For Each vCONCEPTO In mCONCEPTOS
                ' The type is compared trimmed but not upper-cased, so only an upper-case "P"
                ' counts; zero-total perceptions add nothing.
                If vCONCEPTO.TipoConcepto.Trim = "P" And vCONCEPTO.Total <> 0 Then

                    vEXEN += vCONCEPTO.Exento

                End If
            Next
            ' EXEN is overwritten, not accumulated, so a repeated call gives the same sum.
            mCONCEPTOS.Item("EXEN").Total = vEXEN
        Catch exc As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & exc.Message)
        End Try
    End Function

    Function c_EXEN_DEDUCIBLE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' FactorSubcidio is numeric; any nonzero value counts as true here, and a zero
                ' factor leaves EXDED and EXNDE unchanged.
                If gPARAMS02.FactorSubcidio Then

                    Dim gEXDED, gEXNDE As Double
                    Dim gPorcSubsidio As Double

                    ' The factor is a percentage. For example, 40 becomes 0.4, and an EXEN of 1000
                    ' splits into EXDED 400 and EXNDE 600, which always add back up to EXEN.
                    gPorcSubsidio = gPARAMS02.FactorSubcidio / 100

                    gEXDED = .Item("EXEN").Total * gPorcSubsidio
                    gEXNDE = .Item("EXEN").Total - gEXDED

                    .Item("EXDED").Total = gEXDED
                    .Item("EXNDE").Total = gEXNDE

                End If
            End With
        Catch exc As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & exc.Message)
        End Try
    End Function

    Function c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' All the work is delegated; this wrapper only tags any exception with its own name.
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch exc As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calcula el DOS POR CIENTO SOBRE NOMINA.
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks>Sin Saldos</remarks>
    Function c_DOS_POR_CIENTO_SN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim vCONCEPTO As CLS_CONCEPTO
            Dim vClave As String

            ' The total is reset before accumulating, so rerunning the formula does not double the
            ' amount.
            mCONCEPTOS.Item("2%SN").Total = 0

            For Each vCONCEPTO In mCONCEPTOS
                ' The surrounding commas match whole entries of the comma-separated
                ' Conceptos2pSn list, so key "10" does not hit an entry "100," or "110,".
                vClave = "," & vCONCEPTO.Clave.Trim & ","
                ' A concept counts only if it is in the list, is an upper-case "P", has a nonzero
                ' total and is marked Totaliza. InStr returns a position, and any nonzero position
                ' counts as found.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), vClave) And vCONCEPTO.TipoConcepto.Trim = "P" And vCONCEPTO.Total <> 0 And vCONCEPTO.Totaliza Then
                    ' Each qualifying perception adds its total times the configured rate. For
                    ' example, a total of 5000 at a rate of 0.02 adds 100.
                    mCONCEPTOS.Item("2%SN").Total += (vCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina)
                End If
            Next


        Catch exc As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & exc.Message)
        End Try

    End Function

    Function c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' Day counts are copied from the worker record into concepts so they print even though
            ' nothing is calculated.
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DIAS").Total = mTRABAJADOR.DiasVacaciones

            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo

            ' Card and cheque workers get CHEQ zeroed; every other payment type, cash included,
            ' gets TOTA zeroed.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0.0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0.0
            End If

        Catch exc As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & exc.Message)
        End Try
    End Function
    Function c_01A_DIVISAS_EXTRANJERAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                Dim vDIAS_MES As Integer = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                With mCONCEPTOS
                    Dim vvaluesePG As Double = .Item("50").Total
                    Dim gTotDiv As Double
                    ' Nothing happens unless at least one 01A capture field is nonzero; otherwise
                    ' 01A, 61 and 50 keep their values.
                    If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                        ' Cap1 wins, then Cap3, then Cap2. Only Cap1 is treated as a foreign
                        ' amount and multiplied by the exchange rate; Cap3 and Cap2 are taken as
                        ' they are. The half of 01A feeds 61.
                        If .Item("01A").Cap1 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio

                            gTotDiv = (.Item("01A").Total / 2)
                        ElseIf .Item("01A").Cap3 <> 0 Then
                            .Item("01A").Total = (.Item("01A").Cap3)

                            gTotDiv = (.Item("01A").Total / 2)
                        ElseIf .Item("01A").Cap2 <> 0 Then
                            .Item("01A").Total = (.Item("01A").Cap2)

                            gTotDiv = (.Item("01A").Total / 2)
                        End If

                        'Efectos Impositivos
                        If .Item("61").Cap1 <> 0 Then
                            .Item("61").Total = (.Item("61").Cap1)
                        ElseIf .Item("61").Cap2 <> 0 Then
                            .Item("61").Total = (.Item("61").Cap2)
                        ElseIf .Item("61").Cap3 <> 0 Then
                            .Item("61").Total = (.Item("61").Cap3)
                        Else
                            ' For example, Cap1 100 at TipoCambio 20 gives 01A 2000 and a half of
                            ' 1000; with 65A at 150, 61 becomes 850.
                            .Item("61").Total = (gTotDiv - .Item("65A").Total)
                            ' The derived value is stored back as Cap1, flagged Capturado and
                            ' recorded as an incidence for the worker, so it is kept as a captured
                            ' value.
                            .Item("61").Cap1 = .Item("61").Total
                            .Item("61").Capturado = True
                            .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                        End If

                        If .Item("50").Cap1 <> 0 Then
                            ' Cap1 is reduced in place by CHEQ before becoming the total; the
                            ' reduced value is what is stored and recorded.
                            .Item("50").Cap1 = (.Item("50").Cap1 - .Item("CHEQ").Total)
                            .Item("50").Total = (.Item("50").Cap1)
                            .Item("50").Capturado = True
                            .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        ElseIf .Item("50").Cap2 <> 0 Then
                            .Item("50").Total = (.Item("50").Cap2)
                        ElseIf .Item("50").Cap3 <> 0 Then
                            .Item("50").Total = (.Item("50").Cap3)
                        Else
                            ' Without any capture, 50 is 61 minus CHEQ. For example, 850 minus 300
                            ' gives 550, stored as Cap1 and recorded like the derived 61.
                            .Item("50").Cap1 = (.Item("61").Total - .Item("CHEQ").Total)
                            .Item("50").Total = (.Item("50").Cap1)
                            .Item("50").Capturado = True
                            .Item("50").InsertIncidencia(mTRABAJADOR.Clave)

                        End If
                    End If

                End With
            End With
        Catch exc As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    '''
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks>NO HAY QUE TOCAR ESTA FORMULA, SOLO HAY QUE CAMBIAR LOS CONCEPTOS EN LA VARIABLE ConceptosIETU, 
    ''' PARA PROGRAMAR UN MANTENIMIENTO DE ESA VARIABLE. LA LOGICA DE ESTA FORMULA, NO VARIA mas que los conceptos que manejen IETU</remarks>
    Function c_IETU(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTO As CLS_CONCEPTO
            Dim gEsIETU As Boolean = False

            For Each vCONCEPTO In mCONCEPTOS
                ' Each concept's key is searched as a substring of ConceptosIETU; the flag holds
                ' the result for the concept being checked.
                gEsIETU = (InStr(gPARAMS02.ConceptosIETU, vCONCEPTO.Clave.Trim)) <> 0
            Next
        Catch exc As Exception
            MessageBox.Show("c_IETU() : " & exc.Message)
        End Try

    End Function

#Region "PROTEGIDAS"

    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTO
                ' Only rules 80, 86 and 79 are mapped, to PGR1, PGR2 and PGR3; any other rule adds
                ' nothing. The taxable part accumulates, so the targets must be reset before a
                ' pass. For example, Total 1200 with Exento 200 under rule 86 adds 1000 to PGR2.
                Select Case .Reglamento
                    Case 80
                        mCONCEPTOS.Item("PGR1").Total += (.Total - .Exento)
                    Case 86
                        mCONCEPTOS.Item("PGR2").Total += (.Total - .Exento)
                    Case 79
                        mCONCEPTOS.Item("PGR3").Total += (.Total - .Exento)
                End Select
            End With
        Catch exc As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & exc.Message)
        End Try
    End Sub

    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            Dim vCONCEPTO As CLS_CONCEPTO

            For Each vCONCEPTO In mCONCEPTOS
                ' Only perceptions still at zero are touched, so totals set earlier in the run are
                ' kept. The type is upper-cased here, unlike the exempt sum.
                If vCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And vCONCEPTO.Total = 0 Then

                    ' For captured concepts the first nonzero of Cap1, Cap2 and Cap3 becomes the
                    ' total; uncaptured ones stay at 0.
                    If vCONCEPTO.Capturado Then
                        If vCONCEPTO.Cap1 <> 0 Then
                            vCONCEPTO.Total = vCONCEPTO.Cap1
                        ElseIf vCONCEPTO.Cap2 <> 0 Then
                            vCONCEPTO.Total = vCONCEPTO.Cap2
                        ElseIf vCONCEPTO.Cap3 <> 0 Then
                            vCONCEPTO.Total = vCONCEPTO.Cap3
                        Else
                            vCONCEPTO.Total = 0
                        End If
                    End If

                    vCONCEPTO.Exento = 0
                    ' Exemption is cleared and the whole total is taxable only for class "NORMAL";
                    ' other classes get Gravado 0.
                    vCONCEPTO.Gravado = IIf(vCONCEPTO.ClaseCon = "NORMAL", vCONCEPTO.Total, 0)
                End If
            Next
        Catch exc As Exception
            MessageBox.Show("fnAplicaPercepciones : " & exc.Message)
        End Try
    End Sub

    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            Dim vCONCEPTO As CLS_CONCEPTO

            For Each vCONCEPTO In mCONCEPTOS
                ' Unlike perceptions, every deduction is processed regardless of its current
                ' total, so a captured deduction always overwrites it.
                If vCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then

                    If vCONCEPTO.Capturado Then
                        If vCONCEPTO.Cap1 <> 0 Then
                            vCONCEPTO.Total = vCONCEPTO.Cap1

                        ElseIf vCONCEPTO.Cap2 <> 0 Then
                            vCONCEPTO.Total = vCONCEPTO.Cap2

                        ElseIf vCONCEPTO.Cap3 <> 0 Then
                            vCONCEPTO.Total = vCONCEPTO.Cap3

                        Else
                            vCONCEPTO.Total = 0
                        End If
                    Else
                        ' Uncaptured deductions change only when the caller allows balances and
                        ' the concept keeps a balance; otherwise their total is left as is.
                        If AplicaSaldos AndAlso vCONCEPTO.IsManejaSaldo Then
                            Call fnCALCULaSALDoCONCEPTo(vCONCEPTO, mSALDOS, Operacion)

                        End If
                    End If
                    ' Deductions never carry exempt or taxable amounts, so both are cleared on
                    ' each pass.
                    vCONCEPTO.Exento = 0
                    vCONCEPTO.Gravado = 0
                End If

            Next
        Catch exc As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & exc.Message)
        End Try
    End Sub

#End Region

End Class
