' Computes payroll totals for one worker by reading and writing the Total, capture and exemption
' fields of concepts held in a collection keyed by concept code. Every c_ function takes the
' worker, the period and that collection, writes its results back into named concepts, and returns
' nothing useful. Several depend on values written by others: EXEN must be summed before it is
' split, CHEQ must hold its value before concept 50 is derived, and 61 must be set before 50.
' Rates and concept lists come from the shared gPARAMS02 settings. Any exception is shown in a
' message box and swallowed, so totals written before the failure stay in place.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_RESIDENCIAL
    Implements I_FORMULARIO

    ''' <summary>
    ''' For card or cheque payment (case and surrounding spaces ignored), CHEQ1 becomes earnings
    ''' minus concepts 51, 59, 65 and REDO. For example, PERC 10000 with 51=2000, 59=500, 65=300 and
    ''' REDO=0 gives 7200. For any other payment type, CHEQ1 is left as it was.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Modificado 20090220 : Se toman el nuevo concepto de columna creado 51 para modificar este concepto

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' This is the counterpart of c_CHEQ1_MONEDA_EXTRANJERA_ for cash payment: TOTA becomes PERC
    ''' minus DEDU only when the payment type is EFECTIVO. For example, 8000 - 1500 = 6500. For any
    ''' other type, TOTA keeps its prior value.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - (.Item("DEDU").Total)
                End With
            End If

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Adds the Exento field of every concept in the collection into EXEN, replacing its previous
    ''' total. An empty collection gives 0.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim mEXENTO_TOTAL As Double
        Try
            mEXENTO_TOTAL = 0
            For Each mCONCEPTO In mCONCEPTOS
                mEXENTO_TOTAL = mEXENTO_TOTAL + mCONCEPTO.Exento
            Next mCONCEPTO
            mCONCEPTOS.Item("EXEN").Total = mEXENTO_TOTAL
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Splits EXEN by FactorSubcidio, read as a percentage. With EXEN 1000 and a factor of 40,
    ''' EXDED gets 400 and EXNDE gets 600. When the factor is 0, both targets keep whatever they
    ''' held before. EXEN must already be summed for the split to be current.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mFACTOR As Double
        Dim mEXEN_DEDUCIBLE As Double
        Dim mEXEN_NO_DEDUCIBLE As Double
        Try
            With mCONCEPTOS
                If gPARAMS02.FactorSubcidio <> 0 Then
                    mFACTOR = gPARAMS02.FactorSubcidio / 100
                    mEXEN_DEDUCIBLE = .Item("EXEN").Total * mFACTOR
                    mEXEN_NO_DEDUCIBLE = .Item("EXEN").Total - mEXEN_DEDUCIBLE
                    .Item("EXDED").Total = mEXEN_DEDUCIBLE
                    .Item("EXNDE").Total = mEXEN_NO_DEDUCIBLE
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Groups Gravado amounts by the concept's Reglamento: 80 goes to PGR1, 86 to PGR2 and 79 to
    ''' PGR3. Any other value is skipped. All three targets are overwritten, not added to.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCONCEPTO As CLS_CONCEPTO
        Dim mGRAVADO_TOTAL_1 As Double
        Dim mGRAVADO_TOTAL_2 As Double
        Dim mGRAVADO_TOTAL_3 As Double
        Try
            mGRAVADO_TOTAL_1 = 0
            mGRAVADO_TOTAL_2 = 0
            mGRAVADO_TOTAL_3 = 0

            For Each mCONCEPTO In mCONCEPTOS
                Select Case mCONCEPTO.Reglamento
                    Case 80
                        mGRAVADO_TOTAL_1 = mGRAVADO_TOTAL_1 + mCONCEPTO.Gravado
                    Case 86
                        mGRAVADO_TOTAL_2 = mGRAVADO_TOTAL_2 + mCONCEPTO.Gravado
                    Case 79
                        mGRAVADO_TOTAL_3 = mGRAVADO_TOTAL_3 + mCONCEPTO.Gravado
                End Select
            Next mCONCEPTO

            mCONCEPTOS.Item("PGR1").Total = mGRAVADO_TOTAL_1
            mCONCEPTOS.Item("PGR2").Total = mGRAVADO_TOTAL_2
            mCONCEPTOS.Item("PGR3").Total = mGRAVADO_TOTAL_3

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        Finally
        End Try
    End Function

    '/*******************************************************************************/
    'CALCULA EL 2% SOBRE NOMINAS
    'P	.2%SN	.Forma de calculo	Sencillo	9999999999999.9999	0,00
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim mClave As String
        ' All three targets are zeroed first, so running this again does not double-count.
        Try

            With mCONCEPTOS
                .Item("2%SN").Total = 0
                .Item("B2%N").Total = 0
                .Item("BIETU").Total = 0
                For Each mCONCEPTO In mCONCEPTOS
                    ' The list is comma-separated, so the key is looked up between commas and
                    ' must appear followed by a comma. Only nonzero earnings ("P") that total are
                    ' counted.
                    mClave = mCONCEPTO.Clave.Trim & ","
                    If InStr("," & gPARAMS02.Conceptos2pSn.Replace(" ", ""), "," & mClave) <> 0 And _
                        mCONCEPTO.TipoConcepto.Trim = "P" And _
                        mCONCEPTO.Total <> 0 _
                        And mCONCEPTO.Totaliza Then
                        ' The rate is applied as a plain multiplier. If it holds 0.02, a 5000
                        ' earning adds 100 to 2%SN and 5000 to the base B2%N.
                        .Item("2%SN").Total = .Item("2%SN").Total + (mCONCEPTO.Total * (gPARAMS02._2PorcientoSobreNomina))
                        .Item("B2%N").Total = .Item("B2%N").Total + (mCONCEPTO.Total)
                    End If

                    'Integración de Variable (BIETU) para concepto (IETU) Correo 20090416
                    If InStr("," & gPARAMS02.ConceptosIETU.Replace(" ", "") & ",", "," & mCONCEPTO.Clave.Trim & ",") <> 0 Then
                        .Item("BIETU").Total = .Item("BIETU").Total + (mCONCEPTO.Total)
                    End If

                Next mCONCEPTO
            End With

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        Finally
        End Try
    End Function
    '/*******************************************************************************/

    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Copies the worker's incapacity, vacation and absence day counts into their concepts. It
        ' then zeroes CHEQ for card or cheque payment, or TOTA for any other payment type.
        Try
            With mCONCEPTOS
                .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                .Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
                .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = 0
                Else
                    .Item("TOTA").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        Finally
        End Try
    End Function

    '20090923 Apartir de esta fecha la regla de captura concepto sera  
    ' 01A - DIVISAS EXTRANJERAS (CAPTURA), 61 - PERCEPCIONES DE SUELDOS EN EFECTIVO (EXTRANJERO) REPERCUTIDO, 50 PERCEPCIONES DE SUELDOS EN EFECTIVO 
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mDIAS_MES_ANIO As Integer
        Dim IMPORTE_DE_LA_01 As Double
        Dim importe_EN_CAPTURA As Double
        Try
            With mPERIODO
                mDIAS_MES_ANIO = System.DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
            End With
            With mCONCEPTOS
                'SE ANALIZA EL 01 POR SI SE USO PARA ESTE CONCEPTO 
                IMPORTE_DE_LA_01 = .Item("50").Total
                'validar importes mayores a cero 
                If Not .Item("01A").Cap1 = 0 Or Not .Item("01A").Cap2 = 0 Or Not .Item("01A").Cap3 = 0 Then
                    'Paso 1: Verificar las columnas del concepto, asignando el total ala totalizadora encontrada.
                    If .Item("01A").Cap1 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                        importe_EN_CAPTURA = .Item("01A").Total / 2
                    ElseIf .Item("01A").Cap2 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap2
                        importe_EN_CAPTURA = .Item("01A").Total / 2
                    ElseIf .Item("01A").Cap3 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap3
                        importe_EN_CAPTURA = .Item("01A").Total / 2
                    End If

                    'PASO 2: SI EXISTE IMPORTE DE DOLARES SE INICIALIZA EL CONCEPTO DE PERCEPCION REPERCUTIDO EN EFECTIVO (61)
                    'EL IMPORTE DE DOLARES, YA QUE EL TRABAJDOR ESTA RECIBIENDO DICHA PARTE DE SALARIO. SE CASTEA EL CONCEPTO 
                    'EN TRATO PARA QUE SE RESPETE EL CAPTURADO EN EL PROCESO DE RECONFIGURADO.
                    If .Item("61").Cap1 <> 0 Then
                        .Item("61").Total = .Item("61").Cap1
                    ElseIf .Item("61").Cap2 <> 0 Then
                        .Item("61").Total = .Item("61").Cap2
                    ElseIf .Item("61").Cap3 <> 0 Then
                        .Item("61").Total = .Item("61").Cap3
                    Else
                        .Item("61").Total = importe_EN_CAPTURA - .Item("65A").Total
                        .Item("61").Cap1 = .Item("61").Total
                        .Item("61").Capturado = True
                        'Inserta incididencia
                        .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                    End If

                    'Se rebaja el valor de cheque para determinar el valor destinado. 
                    If .Item("50").Cap1 <> 0 Then
                        .Item("50").Cap1 = .Item("50").Cap1 - .Item("CHEQ").Total
                        .Item("50").Total = .Item("50").Cap1
                        .Item("50").Capturado = True
                        'Inserta incidencia
                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    ElseIf .Item("50").Cap2 <> 0 Then
                        .Item("50").Total = .Item("50").Cap2
                    ElseIf .Item("50").Cap3 <> 0 Then
                        .Item("50").Total = .Item("50").Cap3
                    Else
                        ' When 50 has no capture, it is derived from 61, so 61 must already be set
                        ' above. For example, 800 - CHEQ 300 = 500 goes into Cap1, is marked
                        ' captured and is recorded as an incidence.
                        .Item("50").Cap1 = .Item("61").Total - .Item("CHEQ").Total
                        .Item("50").Total = .Item("50").Cap1
                        .Item("50").Capturado = True
                        'Inserta incidencia
                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                      ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            For Each mCONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) <> 0 Then
                End If
            Next mCONCEPTO

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        Finally
        End Try
    End Function


    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Adds each concept's taxable part (Total minus Exento) onto the running PGR1, PGR2 or
            ' PGR3 for Reglamento 80, 86 or 79. For example, Total 1200 with Exento 200 adds 1000.
            ' Because it uses +=, the targets hold a running sum across calls, unlike
            ' c_PGR1_PERCEPCION_GRAVADA_, which overwrites them.
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 86
                    mCONCEPTOS.Item("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 79
                    mCONCEPTOS.Item("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        Finally
        End Try
    End Sub
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                             ByVal AplicaSaldos As Boolean, _
                                             ByVal Operacion As String)
        Dim mCONCEPTO As CLS_CONCEPTO

        Try
            ' Only deductions (type D, case-insensitive) are touched.
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    ' For a captured deduction, Total is the first nonzero capture column, or 0
                    ' when all three are empty.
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
                        ' An uncaptured deduction is recalculated against its balance only when
                        ' balances apply and the concept tracks a balance. The concept, the
                        ' balance collection and Operacion are passed on for that step.
                        If AplicaSaldos Then
                            If mCONCEPTO.IsManejaSaldo Then
                                'Paso 5 : Recalcular el Deducción de prestamos considerando el saldo.
                                Call fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Every deduction ends with zero Exento and Gravado, so later sums over those
                    ' fields, such as EXEN or the PGR groups, receive nothing from deductions.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next mCONCEPTO
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        Finally
        End Try
    End Sub

    'Esta funcion regresa la ultima fecha de aniversario para el calculo de vacaciones
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim Mes, Dia As Integer
        Dim FEC_INGRESO As Date
        Dim FechaAniv As String

        ' Returns the most recent anniversary of the hire day and month, built as day/month/year
        ' text and converted back to a date. A 29 February hire is moved to day 28 in a non-leap
        ' year.
        Mes = FechaIngreso.Month
        Dia = FechaIngreso.Day
        If Mes = 2 And Dia = 29 Then '---- Considera fecha ingreso como 29 de Febrero
            If DateTime.IsLeapYear(System.DateTime.Now.Year) = False Then
                FechaAniv = (Dia - 1).ToString & "/" & Mes.ToString & "/" & System.DateTime.Now.Year.ToString
            Else
                FechaAniv = Dia.ToString & "/" & Mes.ToString & "/" & System.DateTime.Now.Year.ToString
            End If
        Else
            FechaAniv = Dia.ToString & "/" & Mes.ToString & "/" & System.DateTime.Now.Year.ToString
        End If

        FEC_INGRESO = Convert.ToDateTime(FechaAniv)

        ' DateDiff counts whole days from midnight of the anniversary to the current time. An
        ' anniversary falling today therefore gives 0, and the previous year's date is returned.
        ' Only an anniversary strictly before today returns this year's date.
        If CInt(DateDiff(DateInterval.Day, FEC_INGRESO, System.DateTime.Now)) > 0 Then
            Return FEC_INGRESO
        Else
            ' In the previous-year branch, the leap-year test is made against that earlier year,
            ' since the result belongs to it.
            If (Mes = 2) And (Dia = 29) Then
                If DateTime.IsLeapYear(System.DateTime.Now.Year - 1) = False Then
                    FechaAniv = (Dia - 1).ToString & "/" & Mes.ToString & "/" & (System.DateTime.Now.Year - 1).ToString
                Else
                    FechaAniv = Dia.ToString & "/" & Mes.ToString & "/" & (System.DateTime.Now.Year - 1).ToString
                End If
            Else
                FechaAniv = Dia.ToString & "/" & Mes.ToString & "/" & (System.DateTime.Now.Year - 1).ToString
            End If
            FEC_INGRESO = Convert.ToDateTime(FechaAniv)
            Return FEC_INGRESO
        End If

    End Function

End Class
