Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports Microsoft.VisualBasic
Imports LORVAVEX.ESPIRIT.IncidenciasTrayectoriaINFONAVIT

Partial Public Class CLS_CRYSTAL_MELTANIA_CV
    Implements I_FORMULARIO

    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTOS("DEDU").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza Then mCONCEPTOS("DEDU").Total += mCONCEPTO.Total
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Netotal As Double = .Item("PERC").Total - .Item("DEDU").Total
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = Netotal
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = Netotal
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = Netotal
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Netotal As Double = .Item("PERC").Total - .Item("DEDU").Total
                If .Item("DEDU").Total Then
                    ' CREAR SOBREGIRO AQUI VA EL NETO CON SIGNO ,SI NETO ES NEGATIVO CREA SOBRE GIRO 
                    CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, Netotal, mPERIODO.Clave.Trim)
                    If Netotal < 0 Then
                        Dim sobre As Double = Netotal * -1
                        mCONCEPTOS.Item("SGIRO").Total = sobre
                    Else
                        mCONCEPTOS.Item("SGIRO").Total = 0
                    End If
                End If
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = Netotal
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = Netotal
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = Netotal
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ1").Total = mCONCEPTOS("PERC").Total - (mCONCEPTOS("51").Total + mCONCEPTOS("59").Total + mCONCEPTOS("65").Total + mCONCEPTOS("REDO").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then mCONCEPTOS("TOTA").Total = mCONCEPTOS("PERC").Total - mCONCEPTOS("DEDU").Total
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim EXEN As Double = 0
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 Or mCONCEPTO.Clave.Trim = "49" Then EXEN += mCONCEPTO.Exento
            Next
            mCONCEPTOS("EXEN").Total = EXEN
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If gPARAMS02.FactorSubcidio Then
                    Dim Subsidio As Double = gPARAMS02.FactorSubcidio / 100
                    Dim Deducible As Double = .Item("EXEN").Total * Subsidio
                    Dim NoDeducible As Double = .Item("EXEN").Total - Deducible
                    .Item("EXDED").Total = Deducible
                    .Item("EXNDE").Total = NoDeducible
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try


    End Function
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim Clave As String
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                Clave = mCONCEPTO.Clave.Trim & ","
                If InStr(gPARAMS02.Conceptos2pSn, Clave) _
                    And mCONCEPTO.TipoConcepto.Trim = "P" _
                    And mCONCEPTO.Total <> 0 _
                    And mCONCEPTO.Totaliza Then
                    mCONCEPTOS("2%SN").Total += mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += mCONCEPTO.Total
                End If
                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) Then
                    mCONCEPTOS("BIETU").Total += mCONCEPTO.Total
                End If
            Next


        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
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
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                Dim NumeroDiasMesA As Integer = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                Dim DiasPagados As Double = mCONCEPTOS("50").Total
            End With
            With mCONCEPTOS
                Dim ISR_ANUAL As Double
                If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                    If .Item("01A").Cap1 Then
                        .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                        ISR_ANUAL = .Item("01A").Total / 2
                    ElseIf .Item("01A").Cap3 Then
                        .Item("01A").Total = .Item("01A").Cap3
                        ISR_ANUAL = .Item("01A").Total / 2
                    End If
                    If .Item("61").Cap1 Then
                        .Item("61").Total = .Item("61").Cap1
                    ElseIf .Item("61").Cap2 Then
                        .Item("61").Total = .Item("61").Cap2
                    ElseIf .Item("61").Cap3 Then
                        .Item("61").Total = .Item("61").Cap3
                    Else
                        .Item("61").Total = ISR_ANUAL - .Item("65A").Total
                        .Item("61").Cap1 = .Item("61").Total
                        .Item("61").Capturado = True
                        .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                    End If
                    If .Item("50").Cap1 <> 0 Then
                        .Item("50").Cap1 = .Item("50").Cap1 - .Item("CHEQ").Total
                        .Item("50").Total = .Item("50").Cap1
                        .Item("50").Capturado = True
                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    ElseIf .Item("50").Cap2 <> 0 Then
                        .Item("50").Total = .Item("50").Cap2
                    ElseIf .Item("50").Cap3 <> 0 Then
                        .Item("50").Total = .Item("50").Cap3
                    Else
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
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                Dim esta As Boolean = InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim)
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0 Then
                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    End If
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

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
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    Else
                        If AplicaSaldos Then
                            If mCONCEPTO.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    Public Function fnUltimoAniversario(ByVal FechaIngreso As DateTime) As Date
        Dim Fecha As Date
        Dim FECHAS As String
        Dim dia As Integer = FechaIngreso.Month
        Dim mes As Integer = FechaIngreso.Day
        If dia = 2 And mes = 29 Then
            If Not System.DateTime.IsLeapYear(System.DateTime.Now.Year) Then
                FECHAS = CStr(mes - 1) & "/" & CStr(dia) & "/" & System.DateTime.Now.Year.ToString
            Else
                FECHAS = mes & "/" & dia & "/" & System.DateTime.Now.Year.ToString
            End If
        Else
            FECHAS = mes & "/" & dia & "/" & System.DateTime.Now.Year.ToString
        End If
        Fecha = Convert.ToDateTime(FECHAS)
        If DateDiff(DateInterval.Day, Fecha, System.DateTime.Now) > 0 Then
            Return Fecha
        Else
            If dia = 2 And mes = 29 Then
                If Not System.DateTime.IsLeapYear(System.DateTime.Now.Year - 1) Then
                    FECHAS = CStr(mes - 1) & "/" & CStr(dia) & "/" & CStr(System.DateTime.Now.Year - 1)
                Else
                    FECHAS = mes & "/" & dia & "/" & CStr(System.DateTime.Now.Year - 1)
                End If
            Else
                FECHAS = mes & "/" & dia & "/" & CStr(System.DateTime.Now.Year - 1)
            End If
            Return Convert.ToDateTime(FECHAS)
        End If
    End Function

End Class
