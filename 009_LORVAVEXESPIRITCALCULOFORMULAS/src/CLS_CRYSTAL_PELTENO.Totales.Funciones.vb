' Payroll formula steps for one worker and period, each reading and writing the Total of named
' entries in the shared concept collection. The totals steps sum perceptions (P) into PERC and
' NOGR and deductions (D) into DEDU. Later steps take PERC minus DEDU as the net, place it in
' TARJ, CHEQ or TOTA by the worker's pay type, split exempt amounts, and build the BIETU and
' payroll-tax bases. Order matters: PERC and DEDU must be filled before any net step, EXEN before
' its split, and CHEQ and 65A before the foreign-currency step reads them. Each step catches its
' own exceptions and shows them in a message box without rethrowing, so a run continues with
' whatever totals were already written.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_PELTENO
    Implements I_FORMULARIO

#Region "FORMULAS OBJETIVOS"

    '**************************************************** TOTALES 
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Both accumulators are zeroed first because the loop only adds into them; without this a
        ' second run over the same collection would double them.
        Try
            '/------- inicializa
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0

            '/------- TOTAL PERCEPCIONES --- PERC -----------------
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' TipoConcepto is trimmed but compared case-sensitively, so only an upper-case P
                ' counts. For example, perceptions of 8000 and 2000, both flagged Totaliza, give
                ' PERC 10000.
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Totaliza = True Then
                    mCONCEPTOS("PERC").Total += mCONCEPTO.Total
                End If
                ' NOGR is a separate sum that ignores Totaliza: a P concept of class AJUSTE is
                ' added here whether or not it also went into PERC.
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            ' The error is only shown; totals keep whatever was added before the failure.
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same pattern as PERC: zero DEDU, then add every D concept flagged Totaliza. For example,
        ' deductions of 1500 and 1000 give DEDU 2500.
        Try
            '/------- inicializa acumula
            mCONCEPTOS("DEDU").Total = 0
            '/------ TOTAL DEDUCCIONES --- DEDU ------------------
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If CStr(mCONCEPTO.TipoConcepto.Trim) = "D" And (CBool(mCONCEPTO.Totaliza) = True) Then
                    mCONCEPTOS("DEDU").Total += mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    '**************************************************** DETALLES 

    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' Net pay is PERC minus DEDU as left by the two totals steps, so those must run first;
            ' PERC 10000 and DEDU 2500 give 7500.
            With mCONCEPTOS
                '/------ TOTAL EN CHEQUE NOMINA ELECTRONICA
                Dim Total As Double = .Item("PERC").Total - .Item("DEDU").Total
                ' All three payment entries are cleared so only the one matching the pay type
                ' holds the net; a pay type other than TARJETA, CHEQUE or EFECTIVO leaves all
                ' three at zero.
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                ' TipoPago is trimmed and upper-cased, so " tarjeta " matches TARJETA. A negative
                ' net is written as it is.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = Total
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = Total
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = Total
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function


    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' Same net and payment split as the step above, with overdraft handling before it.
            With mCONCEPTOS
                '/------ TOTAL EN CHEQUE NOMINA ELECTRONICA
                Dim Total As Double = .Item("PERC").Total - .Item("DEDU").Total

                ' The overdraft record is created only when there are deductions; with DEDU at
                ' zero, SGIRO is not touched here and keeps its earlier value.
                If .Item("DEDU").Total <> 0 Then
                    ' Receives the worker key, the period's current sequence, the net (which may
                    ' be negative) and the period key.
                    CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, Total, mPERIODO.Clave.Trim)
                    ' SGIRO holds the shortfall as a positive amount: PERC 1000 and DEDU 1500 give
                    ' a net of -500 and SGIRO 500, while the payment entry below still receives
                    ' -500.
                    If Total < 0 Then
                        Dim SobreGiro As Double = Total * -1
                        .Item("SGIRO").Total = SobreGiro 'arreglo
                    Else
                        .Item("SGIRO").Total = 0 'arreglo
                    End If
                End If

                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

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

    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Only card or cheque pay writes CHEQ1; for other pay types CHEQ1 is not written and keeps
        ' its previous value.
        Try
            '/------ TOTAL EN CHEQUE MONEDA EXTRANJERA
            If (UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA") Or (UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE") Then
                With mCONCEPTOS
                    ' CHEQ1 is PERC less concepts 51, 59, 65 and REDO, not less DEDU. For example,
                    ' PERC 10000 with 500, 200, 300 and 1000 gives 8000.
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Writes TOTA only for EFECTIVO pay and does not clear it for other pay types, unlike the
        ' net split steps.
        Try
            '/------ TOTAL NOMINA EN EFECTIVO ----- no gravable
            'Si forma de cobro = efectivo  total neto
            If (UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO") Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '/------ TOTAL EXENTOS
            Dim TotalExento As Double = 0
            ' Adds the Exento of every perception with a nonzero Total, plus concept 49 whatever
            ' its type or total. Exempt parts of 300 and 200 on two perceptions give EXEN 500.
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If (mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0) Or mCONCEPTO.Clave.Trim = "49" Then
                    TotalExento += mCONCEPTO.Exento
                End If
            Next
            ' EXEN is assigned once after the loop, so repeated runs do not accumulate, and a
            ' failure mid-loop leaves the old EXEN in place.
            mCONCEPTOS("EXEN").Total = TotalExento
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' FactorSubcidio is a percentage of EXEN: 60 becomes 0.6, so EXEN 1000 yields
                ' EXDED 600 and EXNDE 400. With a factor of zero both entries keep their earlier
                ' values; EXEN must already be filled by the exempt step.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim Factor As Double = gPARAMS02.FactorSubcidio / 100
                    Dim Deducible As Double = .Item("EXEN").Total * Factor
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
            ' Only wraps the shared module routine, so its errors appear under this formula's
            ' name.
            Call MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' All three accumulators are reset because the loop below only adds into them.
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0

            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' The key, between commas, matches a whole entry of the comma-separated list in
                ' Conceptos2pSn.
                Dim Clave As String = mCONCEPTO.Clave.Trim & ","
                ' The rate is a plain multiplier: with a rate of 0.02, a 10000 perception adds 200
                ' to 2%SN, while B2%N collects the 10000 base. Only nonzero perceptions flagged
                ' Totaliza count.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & Clave) And (mCONCEPTO.TipoConcepto.Trim = "P") And (mCONCEPTO.Total <> 0) And mCONCEPTO.Totaliza Then
                    mCONCEPTOS("2%SN").Total += mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += mCONCEPTO.Total
                End If
                ' BIETU takes any concept type, including zero totals, for a whole entry of the
                ' list.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCONCEPTO.Clave.Trim & ",") <> 0 Then
                    mCONCEPTOS("BIETU").Total += mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Incapacitado"

    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' For an incapacitated worker only the incapacity and absence day counts are stored and a
        ' payment entry is cleared; no amounts are calculated.
        Try

            '/---------- guarda Am datos de ausentismo
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo

            ' Card and cheque clear CHEQ. Every other pay type, including EFECTIVO and unknown
            ' ones, clears TOTA. TARJ is not cleared here.
            If (UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA") Or (UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE") Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Divisas extranjeras"

    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mPERIODO
            End With

            ' Works only when 01A has a capture. The first nonzero capture wins: Cap1 is a foreign
            ' amount converted by TipoCambio, and Cap2 or Cap3 is taken as already converted. Half
            ' of 01A is the base for concept 61.
            With mCONCEPTOS
                Dim DiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim Efectivo As Double = .Item("50").Total

                '/---si esta capturado el concepto ojo,5.Tipo cagno
                If (.Item("01A").Cap1 <> 0) Or (.Item("01A").Cap2 <> 0) Or (.Item("01A").Cap3 <> 0) Then
                    Dim MedioTotal As Double

                    If .Item("01A").Cap1 <> 0 Then
                        ' For example, Cap1 100 with TipoCambio 20 gives 01A 2000 and MedioTotal
                        ' 1000.
                        .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                        MedioTotal = .Item("01A").Total / 2
                    ElseIf .Item("01A").Cap2 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap2
                        MedioTotal = .Item("01A").Total / 2
                    ElseIf .Item("01A").Cap3 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap3
                        MedioTotal = .Item("01A").Total / 2
                    End If

                    If .Item("61").Cap1 <> 0 Then
                        .Item("61").Total = .Item("61").Cap1
                    ElseIf .Item("61").Cap2 <> 0 Then
                        .Item("61").Total = .Item("61").Cap2
                    ElseIf .Item("61").Cap3 <> 0 Then
                        .Item("61").Total = .Item("61").Cap3
                    Else
                        ' Without a capture, 61 is half of 01A less 65A, so 65A must already be
                        ' computed: with MedioTotal 1000 and 65A 150, 61 is 850. The result is
                        ' stored in Cap1 and marked captured, so a later run takes the Cap1 branch
                        ' and keeps this value.
                        .Item("61").Total = MedioTotal - .Item("65A").Total
                        .Item("61").Cap1 = .Item("61").Total
                        .Item("61").Capturado = True
                        .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                    End If

                    ' Without a capture, 50 is 61 less CHEQ, so CHEQ must already hold this run's
                    ' amount. A captured Cap1 already holds the amount net of CHEQ and is used as it is.
                    If .Item("50").Cap1 <> 0 Then
                        .Item("50").Total = .Item("50").Cap1
                        .Item("50").Capturado = True
                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    ' Cap2 and Cap3 are used without marking 50 as captured or inserting an
                    ' incidence, unlike Cap1.
                    ElseIf .Item("50").Cap2 <> 0 Then
                        .Item("50").Total = .Item("50").Cap2
                    ElseIf .Item("50").Cap3 <> 0 Then
                        .Item("50").Total = .Item("50").Cap3
                    Else
                        ' With 61 at 850 and CHEQ at 300, 50 becomes 550 and is then stored as a
                        ' capture, the same way 61 is.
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

#End Region

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                Dim I As Boolean = (InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) <> 0)
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

#Region "BUSCAR INCIDENCIAS"

    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)

        Try
            ' Only perceptions whose Total is still zero are touched, so amounts already set by
            ' earlier formulas are kept. A captured one takes the first nonzero of Cap1, Cap2 or
            ' Cap3, or else zero.
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If ((mCONCEPTO.TipoConcepto.Trim.ToUpper = "P") And (mCONCEPTO.Total = 0)) Then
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
                    End If
                    ' Exento is reset for each such perception. Gravado equals Total only when
                    ' ClaseCon is exactly NORMAL, with no trimming; otherwise it is zero.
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
            ' Adds the taxable part, Total less Exento, to PGR1, PGR2 or PGR3 for regulations 80,
            ' 86 and 79; any other number adds nothing. A Total of 1000 with Exento 300 adds 700.
            ' The entries are never reset here, so repeated calls accumulate.
            Select Case mCONCEPTO.Reglamento
                Case Is = 80
                    '/-------------------- PPUE 
                    mCONCEPTOS("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case Is = 86
                    '/--------------------- PVAC
                    mCONCEPTOS("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case Is = 79
                    '/-------------------- 001
                    mCONCEPTOS("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select

        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)

        Try
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' Every deduction is processed whatever its current Total, unlike the perception
                ' helper.
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    ' Captured deductions take the first nonzero of Cap1, Cap2 or Cap3, or else
                    ' zero. The balance routine is reached only for uncaptured deductions, and
                    ' only when AplicaSaldos is set and the concept manages a balance.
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
                    Else
                        If ((AplicaSaldos = True) AndAlso (mCONCEPTO.IsManejaSaldo = True)) Then
                            Call fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                        End If
                    End If
                    ' Exento and Gravado are zeroed for every deduction.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim _FechaAniversario As Date
        Dim _FechaAniversarioStr As String

        ' dia holds the entry month and mes holds the day of month. The text built below is day,
        ' month and year in that order, for the current year first.
        Dim dia As Integer = FechaIngreso.Month
        Dim mes As Integer = FechaIngreso.Day
        ' A 29 February entry in a non-leap year falls back to 28/2, so an entry of 29/02/2000
        ' gives 28/2/2023 in 2023.
        If (dia = 2 And mes = 29) Then
            If Date.IsLeapYear(Date.Now.Year) = False Then
                _FechaAniversarioStr = mes - 1 & "/" & dia & "/" & Date.Now.Year.ToString()
            Else
                _FechaAniversarioStr = mes & "/" & dia & "/" & Date.Now.Year.ToString()
            End If
        Else
            _FechaAniversarioStr = mes & "/" & dia & "/" & Date.Now.Year.ToString()
        End If

        _FechaAniversario = Convert.ToDateTime(_FechaAniversarioStr)

        ' If that date lies at least one day before now, it is the last anniversary. Otherwise,
        ' including when it is today, the same date in the previous year is used, with the same 29
        ' February fallback.
        If CInt(DateDiff(DateInterval.Day, _FechaAniversario, Date.Now)) > 0 Then
            fnUltimoAniversario = _FechaAniversario
        Else
            If (dia = 2 And mes = 29) Then
                If Date.IsLeapYear(Date.Now.Year - 1) = False Then
                    _FechaAniversarioStr = mes - 1 & "/" & dia & "/" & (Date.Now.Year - 1)
                Else
                    _FechaAniversarioStr = mes & "/" & dia & "/" & (Date.Now.Year - 1)
                End If
            Else
                _FechaAniversarioStr = mes & "/" & dia & "/" & (Date.Now.Year - 1)
            End If

            fnUltimoAniversario = Convert.ToDateTime(_FechaAniversarioStr)
        End If
    End Function

#End Region

End Class
