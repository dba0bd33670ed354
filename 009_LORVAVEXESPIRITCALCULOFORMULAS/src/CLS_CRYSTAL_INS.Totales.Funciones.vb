' Computes per-worker payroll totals held in a concepts collection indexed by clave strings, with
' a small date helper. Each c_ function receives the worker, period and concepts, reads the Total
' of some claves and overwrites or accumulates into others, so their results depend on call order.
' DEDU must be summed before the CHEQ, TOTA and CHEQ1 nets are taken, and EXEN before its
' deductible split. Global gPARAMS02 supplies rates and comma-separated clave lists. Every c_
' function catches its own errors and shows them in a message box, so a failure leaves the
' collection partly updated and does not reach the caller.
Imports System.Data.OleDb


Partial Public Class CLS_CRYSTAL_INS
    Implements I_FORMULARIO

#Region "NO_CALCULADO"

    '#DEDU DEDUCCIONES
    Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CONCEPTO As CLS_CONCEPTO

            ' DEDU is zeroed first because the loop only adds to it, so a repeated run would
            ' otherwise stack onto the previous result.
            mCONCEPTOS("DEDU").Total = 0

            For Each CONCEPTO In mCONCEPTOS
                ' TipoConcepto is trimmed but compared case-sensitively, so only an uppercase "D"
                ' counts. VB's And evaluates both sides here.
                If CONCEPTO.TipoConcepto.Trim = "D" And CONCEPTO.Totaliza Then
                    mCONCEPTOS("DEDU").Total += CONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    '#CHEQ CHEQUE NOMINA ELECTRONICA
    Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTOTAL As Double
            With mCONCEPTOS
                ' The net is PERC minus DEDU, so both must already hold this period's values. For
                ' example, PERC 5000 and DEDU 1200 give 3800. A negative net is stored as it is.
                mTOTAL = (.Item("PERC").Total - .Item("DEDU").Total)
                ' All three payment concepts are cleared so that only the one matching the pay
                ' type holds the net. An unrecognised or blank TipoPago leaves all three at zero.
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                ' TipoPago is trimmed and uppercased, so "tarjeta " still matches "TARJETA".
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

    '#CHEQ CHEQUE NOMINA ELECTRONICA2
    Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTOTAL As Double
            With mCONCEPTOS
                mTOTAL = (.Item("PERC").Total - .Item("DEDU").Total)

                ' The overdraft step runs only when DEDU is nonzero. When DEDU is zero, SGIRO
                ' keeps whatever value it already had.
                If .Item("DEDU").Total <> 0 Then
                    CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mTOTAL, mPERIODO.Clave.Trim)

                    ' SGIRO holds the shortfall as a positive amount. For example, PERC 1000 and
                    ' DEDU 1300 give mTOTAL -300 and SGIRO 300. The payment concept below still
                    ' receives the negative -300.
                    If mTOTAL < 0 Then
                        Dim SG As Double = mTOTAL * -1
                        .Item("SGIRO").Total = SG
                    Else
                        .Item("SGIRO").Total = 0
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

    '#CHEQ1 CHEQUE MONEDA EXTRANJERA; SE PAGA A TRANSFERENCIA
    Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Only card and cheque workers are recalculated. For every other pay type, CHEQ1 keeps
            ' its previous value.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    ' Only claves 51, 59, 65 and REDO are subtracted from PERC here, not DEDU. For
                    ' example, PERC 8000 with 51=500, 59=200, 65=300 and REDO=0 gives CHEQ1 7000.
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    '#TOTA TOTAL PERCEPCIONES MENOS TOTAL DE DEDUCCIONES
    Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Unlike the CHEQ functions, TOTA is not cleared for non-cash workers, so their
            ' earlier TOTA value stays.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = (.Item("PERC").Total - .Item("DEDU").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    'EXENTOS NOMINA SE SUMA EL EXENTO DE LAS PERCEPCIONES
    Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTOTAL As Double
            'LOS EXENTOS SE SUMAN AQUI, LOS GRAVADOS SE SUMAN EN SECUENCIA

            mTOTAL = 0
            Dim CONCEPTO As CLS_CONCEPTO
            For Each CONCEPTO In mCONCEPTOS

                ' And binds tighter than Or, so the test reads (type P and nonzero Total) or clave
                ' 49. Clave 49 therefore adds its Exento whatever its type or Total.
                If CONCEPTO.TipoConcepto.Trim = "P" And CONCEPTO.Total <> 0 _
                    Or CONCEPTO.Clave.Trim = "49" Then
                    ' The exempt part of each concept is summed, not its Total. EXEN is then
                    ' overwritten, not added to.
                    mTOTAL += CONCEPTO.Exento
                End If
            Next

            '-- ASIGNAR AL CONCEPTO
            mCONCEPTOS.Item("EXEN").Total = mTOTAL
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function


    'EXEN EXENTOS NOMINA 
    Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mFACTOR As Double
            With mCONCEPTOS
                ' FactorSubcidio is a percentage. With 30 the factor is 0.3, so EXEN 1000 splits
                ' into EXDED 300 and EXNDE 700. A factor of zero leaves both targets unchanged,
                ' and EXEN must be computed beforehand.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    mFACTOR = gPARAMS02.FactorSubcidio / 100
                    Dim TOTAL_DEDUCIBLE As Double
                    TOTAL_DEDUCIBLE = .Item("EXEN").Total * mFACTOR

                    Dim TOTAL_NO_DEDUCIBLE As Double
                    TOTAL_NO_DEDUCIBLE = .Item("EXEN").Total - TOTAL_DEDUCIBLE

                    .Item("EXDED").Total = TOTAL_DEDUCIBLE
                    .Item("EXNDE").Total = TOTAL_NO_DEDUCIBLE
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    'Funcion que suma las percepciones gravadas
    Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Any exception raised inside the delegated routine is caught here and shown with this
            ' function's name.
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function


    'Funcion que calcula el dos por ciento sobre nomina
    Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTO As CLS_CONCEPTO
            Dim BUSCA As String

            ' All three totals are reset before the loop because each one only accumulates with
            ' +=.
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0

            'Para Descuento de IETU
            mCONCEPTOS("BIETU").Total = 0

            For Each CONCEPTO In mCONCEPTOS
                BUSCA = "," & CONCEPTO.Clave.Trim & ","
                ' The clave is searched between commas, with a comma put before the list, so every
                ' entry in Conceptos2pSn, including the last, must end with a comma. InStr returns
                ' a position, 0 when absent. And-ing it with the True conditions keeps a found
                ' position nonzero.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), BUSCA) And _
                    CONCEPTO.TipoConcepto.Trim = "P" And _
                    CONCEPTO.Total <> 0 And CONCEPTO.Totaliza Then
                    ' The rate _2PorcientoSobreNomina is applied as it is, with no division by
                    ' 100. A concept Total of 10000 with rate 0.02 adds 200 to 2%SN and 10000 to
                    ' the base B2%N.
                    mCONCEPTOS("2%SN").Total += CONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += CONCEPTO.Total
                End If

                'Asiganar IETU
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & CONCEPTO.Clave.Trim & ",") Then
                    mCONCEPTOS("BIETU").Total += CONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

#End Region

    'No calculado incapacitado
    Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mTOTAL As Double
            ' The worker's incapacity and absence day counts are copied into DINCAP and DAUS as
            ' totals.
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad

            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo

            ' Card and cheque workers get CHEQ zeroed. Every other pay type, including a blank
            ' one, gets TOTA zeroed instead. TARJ is not touched.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    'Divisas Extranjeras
    Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            'Declara Objetos
            Dim OBJETO_PERIODO_ACTUAL As CLS_PERIODO = mPERIODO
            Dim OBJETO_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'Declara Funcion de Fecha
            Dim mDiasMes As Integer 'Contiene el No. de dias del mes
            mDiasMes = Date.DaysInMonth(Year(OBJETO_PERIODO_ACTUAL.FechaInicial), Month(OBJETO_PERIODO_ACTUAL.FechaInicial))

            Dim mDiasTipoCambio As Double
            mDiasTipoCambio = OBJETO_CONCEPTOS("50").Total

            'OBJETOS PARA CALCULAR LOS DIAS VACACIONALES
            Dim ImporteDiarioTC As Double

            'Buscando Capturas validas
            If OBJETO_CONCEPTOS("01A").Cap1 <> 0 Or OBJETO_CONCEPTOS("01A").Cap2 <> 0 Or OBJETO_CONCEPTOS("01A").Cap3 <> 0 Then

                ' The first nonzero capture wins, in the order Cap1, Cap2, Cap3. Only Cap1 is
                ' multiplied by TipoCambio. For example, Cap1 100 with TipoCambio 20 gives Total
                ' 2000 and ImporteDiarioTC 1000, which is half the total.
                If OBJETO_CONCEPTOS("01A").Cap1 <> 0 Then
                    OBJETO_CONCEPTOS("01A").Total = OBJETO_CONCEPTOS("01A").Cap1 * gPARAMS02.TipoCambio
                    ImporteDiarioTC = OBJETO_CONCEPTOS("01A").Total / 2
                ElseIf OBJETO_CONCEPTOS("01A").Cap2 <> 0 Then
                    OBJETO_CONCEPTOS("01A").Total = OBJETO_CONCEPTOS("01A").Cap2
                    ImporteDiarioTC = OBJETO_CONCEPTOS("01A").Total / 2
                ElseIf OBJETO_CONCEPTOS("01A").Cap3 <> 0 Then
                    OBJETO_CONCEPTOS("01A").Total = OBJETO_CONCEPTOS("01A").Cap3
                    ImporteDiarioTC = OBJETO_CONCEPTOS("01A").Total / 2
                End If

                ' 61 takes a capture if it has one. Otherwise it is derived as half of 01A minus
                ' 65A: for example, 1000 - 150 = 850. That value is written into Cap1, flagged
                ' Capturado and registered through InsertIncidencia, so a later run takes the Cap1
                ' branch instead of recomputing. A derived zero leaves Cap1 zero and is recomputed
                ' next time.
                If OBJETO_CONCEPTOS("61").Cap1 <> 0 Then
                    OBJETO_CONCEPTOS("61").Total = OBJETO_CONCEPTOS("61").Cap1
                ElseIf OBJETO_CONCEPTOS("61").Cap2 <> 0 Then
                    OBJETO_CONCEPTOS("61").Total = OBJETO_CONCEPTOS("61").Cap2
                ElseIf OBJETO_CONCEPTOS("61").Cap3 <> 0 Then
                    OBJETO_CONCEPTOS("61").Total = OBJETO_CONCEPTOS("61").Cap3
                Else
                    OBJETO_CONCEPTOS("61").Total = (ImporteDiarioTC) - OBJETO_CONCEPTOS("65A").Total
                    OBJETO_CONCEPTOS("61").Cap1 = OBJETO_CONCEPTOS("61").Total
                    OBJETO_CONCEPTOS("61").Capturado = True
                    OBJETO_CONCEPTOS("61").InsertIncidencia(mTRABAJADOR.Clave)
                End If
                'END OBJETOS PARA CALCULAR LOS DIAS VACACIONALES

                'OBJETOS PARA CALCULAR MONEDA EXTRANJERA
                If OBJETO_CONCEPTOS("50").Cap1 <> 0 Then
                    ' Cap1 already holds the amount net of CHEQ, so it is used as it is.
                    OBJETO_CONCEPTOS("50").Total = OBJETO_CONCEPTOS("50").Cap1
                    OBJETO_CONCEPTOS("50").Capturado = True
                    OBJETO_CONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                ElseIf OBJETO_CONCEPTOS("50").Cap2 <> 0 Then
                    OBJETO_CONCEPTOS("50").Total = OBJETO_CONCEPTOS("50").Cap2
                ElseIf OBJETO_CONCEPTOS("50").Cap3 <> 0 Then
                    OBJETO_CONCEPTOS("50").Total = OBJETO_CONCEPTOS("50").Cap3
                Else
                    ' 50 is derived as 61 minus CHEQ, so CHEQ must already hold its value. For
                    ' example, 850 - 300 = 550. The result is stored as a capture in the same way
                    ' as 61.
                    OBJETO_CONCEPTOS("50").Cap1 = OBJETO_CONCEPTOS("61").Total - OBJETO_CONCEPTOS("CHEQ").Total

                    OBJETO_CONCEPTOS("50").Total = OBJETO_CONCEPTOS("50").Cap1
                    OBJETO_CONCEPTOS("50").Capturado = True
                    OBJETO_CONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)

                End If
                'END OBJETOS PARA CALCULAR MONEDA EXTRANJERA


            End If

        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try

    End Function

    'CALCULA DESCUENTO DE IETU
    Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                      ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTO As CLS_CONCEPTO

            For Each CONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, CONCEPTO.Clave.Trim) Then
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try

    End Function

    'Inserta Funciones en Bloque 13/01/2012

    'FUNCION PARA APLICAR PERCEPCIONES EN LA NOMINA
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                       ByVal Operacion As String)


        Try

            Dim CONCEPTO As CLS_CONCEPTO
            ' Only type P concepts whose Total is still zero are filled, so values already
            ' computed earlier are kept. ToUpper makes the type test case-insensitive.
            For Each CONCEPTO In mCONCEPTOS
                If CONCEPTO.TipoConcepto.Trim.ToUpper = "P" And CONCEPTO.Total = 0 Then
                    ' A captured concept takes its first nonzero capture, or zero if none. An
                    ' uncaptured one stays at zero.
                    If CONCEPTO.Capturado Then
                        If CONCEPTO.Cap1 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap1
                        ElseIf CONCEPTO.Cap2 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap2
                        ElseIf CONCEPTO.Cap3 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap3
                        Else
                            CONCEPTO.Total = 0
                        End If
                    End If
                    ' Exento is reset, and only ClaseCon exactly "NORMAL" (untrimmed and
                    ' case-sensitive) counts the whole Total as taxable. Any other class gets
                    ' Gravado zero.
                    CONCEPTO.Exento = 0
                    CONCEPTO.Gravado = IIf(CONCEPTO.ClaseCon = "NORMAL", CONCEPTO.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    'FUNCION PARA APLICAR REGLAMENTO EN LOS IMPUESTOS
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            ' The taxable part, Total minus Exento, goes to PGR1, PGR2 or PGR3 according to the
            ' Reglamento codes 80, 86 and 79. Other codes add nothing. Because it accumulates, PGR
            ' totals need resetting before each pass. For example, Total 1000 and Exento 200 under
            ' code 80 add 800 to PGR1.
            Select Case mCONCEPTO.Reglamento


                Case 80 'P
                    mCONCEPTOS("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento

                Case 86 'V
                    mCONCEPTOS("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento

                Case 79 'O
                    mCONCEPTOS("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento

            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    'FUNCION PARA APLICAR SALDOS Y DEDUCCIONES
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                       ByVal AplicaSaldos As Boolean,
                                       ByVal Operacion As String)

        Try
            Dim CONCEPTO As CLS_CONCEPTO
            ' Unlike perceptions, every type D concept is processed whatever its current Total, so
            ' a capture always replaces the computed amount. A capture with all three fields zero
            ' sets Total to zero.
            For Each CONCEPTO In mCONCEPTOS
                If CONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    If CONCEPTO.Capturado Then
                        If CONCEPTO.Cap1 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap1
                        ElseIf CONCEPTO.Cap2 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap2
                        ElseIf CONCEPTO.Cap3 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap3
                        Else
                            CONCEPTO.Total = 0
                        End If
                    Else
                        'APLICARA SALDOS AQUI
                        If AplicaSaldos Then
                            If CONCEPTO.IsManejaSaldo Then
                                Call fnCALCULaSALDoCONCEPTo(CONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Deductions never carry an exempt or taxable split, so both are zeroed for
                    ' every type D concept.
                    CONCEPTO.Exento = 0
                    CONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    'FUNCION PARA OBTENER EL ULTIMO ANIVERSARIO DEL TRABAJADOR
    Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim strFecha As String
        Dim dateAnivers As Date
        Dim mDia, mMes As Integer
        Dim datPaso As Date

        'Obtiene Mes y Dia de la Fecha de Ingreso
        mMes = FechaIngreso.Month
        mDia = FechaIngreso.Day

        'Verifica si es un año bisiesto
        If mMes = 2 And mDia = 29 Then
            If Date.IsLeapYear(Date.Now.Year) = False Then
                strFecha = (mDia - 1) & "/" & mMes & "/" & Date.Now.Year.ToString
            Else
                strFecha = mDia & "/" & mMes & "/" & Date.Now.Year.ToString
            End If

        Else
            strFecha = mDia & "/" & mMes & "/" & Date.Now.Year.ToString
        End If

        ' The date is built as day/month/year text and parsed with Convert.ToDateTime under the
        ' current culture, so a month-first culture would misread it or fail. This method has no
        ' Try, so a parse error goes to the caller.
        datPaso = Convert.ToDateTime(strFecha)
        ' DateDiff counts calendar days from this year's anniversary to now. Only a positive count
        ' returns this year's date. On the anniversary day itself the count is 0, so the previous
        ' year's date is returned.
        If (CInt(DateDiff(DateInterval.Day, datPaso, Date.Now)) > 0) Then
            dateAnivers = datPaso
        Else
            ' The previous year gets the same leap-day adjustment, checked against that year
            ' rather than the current one.
            If mMes = 2 And mDia = 29 Then
                If Date.IsLeapYear(Date.Now.Year - 1) = False Then
                    strFecha = (mDia - 1) & "/" & mMes & "/" & Date.Now.Year - 1
                Else
                    strFecha = mDia & "/" & mMes & "/" & Date.Now.Year - 1
                End If
            Else
                strFecha = mDia & "/" & mMes & "/" & Date.Now.Year - 1
            End If
            dateAnivers = Convert.ToDateTime(strFecha)
        End If
        Return dateAnivers
    End Function


End Class
