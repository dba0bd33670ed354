' Computes provisions, receipt totals and the payment split for one worker's payroll receipt.
' Every routine reads and writes the Total of entries in a shared concept collection keyed by text
' codes. The provisions look up vacation days and a premium percentage in dbTIPOSINTEGRACION by
' worker type and seniority. The summary routines add up concepts of type P or D and derive net
' pay, which is then placed in CHEQ, TARJ or TOTA according to the payment type. Order matters:
' PERC and DEDU must exist before the net routines, EXEN before EXDED, and CHEQ before the 01A
' routine. Each routine catches its own exceptions, shows the message and stops there, keeping any
' values it already wrote.
Imports LORVAVEX.ESPIRIT.MOD_RECIBOS


Partial Public Class CLS_MELRIVAN
    Implements I_FORMULARIO

    '#########################################################################
    '##                                                                     ##
    '##                           PERCEPCIONES                              ##
    '##                                                                     ##
    '#########################################################################

    'PVAC PROVISION VACACIONES
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mANTI As Integer
                Dim mDVac As Double
                Dim row() As DataRow
                ' DateDiff with a Year interval counts calendar-year boundaries crossed, not
                ' completed years, and +1 makes the first year 1. A hire in December and a period
                ' ending the next January give 1 + 1 = 2, although only weeks passed.
                mANTI = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                ' Single quotes in the worker type are doubled so the filter expression stays well
                ' formed, and seniority is compared as quoted text. Only the first matching row is
                ' used below.
                row = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mANTI & "'")
                If row.Length > 0 Then
                    ' The yearly vacation days are prorated over the days counted in DVIG, DVAC
                    ' and DPEND. For example, 12 days and 15 counted days give 12 / 365 * 15 =
                    ' 0.4932 days, and a daily wage of 500 turns that into a provision of about
                    ' 246.58.
                    mDVac = (CInt(row(0)("dias_vacaciones")) / 365) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total)
                    .Item("PVAC").Total = mDVac * mTRABAJADOR.SueldoDiario
                Else
                    ' A worker type or seniority with no row in the table gets no provision,
                    ' instead of keeping an older value.
                    .Item("PVAC").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    'PROP PROVISION PRIMA VACACIONES
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mANTI As Integer
                Dim mPcPV As Double
                Dim mDVac As Integer
                Dim row() As DataRow

                'ANTES era el anio de ingreso..  mantineeemos igual,  antiguedad total
                mANTI = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                ' The same seniority rule and table lookup as the vacation provision, so both
                ' provisions always use the same row.
                row = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mANTI & "'")
                If row.Length > 0 Then
                    ' The day count goes into an Integer, so a fractional value in dias_vacaciones
                    ' is rounded to a whole number before use.
                    mDVac = row(0)("dias_vacaciones")
                    mPcPV = row(0)("porcentaje_prima")
                    ' This is the vacation provision times the premium percentage. Using 12 days,
                    ' 15 counted days, a daily wage of 500 and a 25 percent premium gives 246.58 *
                    ' 0.25 = about 61.64.
                    .Item("PROPV").Total = (mDVac / 365) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (mPcPV / 100)
                Else
                    .Item("PROPV").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    'SAR PROVISION SAR
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mDSar As Double
                Dim mDias_Aus As Integer
                ' DAUS is stored in an Integer, so a fractional absence total is rounded before it
                ' is subtracted.
                mDias_Aus = .Item("DAUS").Total
                ' Paid days are the period days minus absences, multiplied by the integrated wage
                ' at a fixed 2 percent. A wage of 600, 15 days and 2 absences give 600 * 13 * 0.02
                ' = 156. If absences exceed the period days, the result is negative.
                mDSar = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - mDias_Aus) * 0.02
                .Item("SAR").Total = mDSar
            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    '---------------------------------------------------------------------------------------------------
    '   AC 
    '---------------------------------------------------------------------------------------------------
    'EXIN EXENTOS DE INDEMNIZACION
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The work is done by EXENTOS_INDEMNIZACION_G_ with the same arguments, and this
            ' wrapper only adds the error message.
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function
    '*******************************************************************************************************************************************************************
    '*******************************************************************************************************************************************************************
    '   D.- Ya tengo el valor de del concepto Solo Agremalo a la sumarizacion
    '*******************************************************************************************************************************************************************

    'Perc.- 500 PERCEPCIONES
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Both sums are reset first, so calling this again rebuilds them instead of adding
                ' to the old totals.
                .Item("PERC").Total = 0
                .Item("NOGR").Total = 0
                Dim mC As CLS_CONCEPTO
                For Each mC In mCONCEPTOS
                    ' The type is trimmed but not uppercased here. A lowercase p is not summed,
                    ' although fnAplicaPercepciones treats it as a perception.
                    If mC.TipoConcepto.Trim() = "P" And mC.Totaliza Then
                        .Item("PERC").Total += mC.Total
                    End If
                    ' NOGR ignores Totaliza, so an AJUSTE perception can count in both PERC and
                    ' NOGR.
                    If mC.TipoConcepto.Trim() = "P" And mC.ClaseCon.Trim = "AJUSTE" Then
                        .Item("NOGR").Total += mC.Total
                    End If
                Next
            End With
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    'DEDU.- 510 DEDUCCIONES
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' DEDU is reset before summing, as PERC is, so repeated calls give the same
                ' result.
                .Item("DEDU").Total = 0
                Dim mC As CLS_CONCEPTO
                For Each mC In mCONCEPTOS
                    If mC.TipoConcepto.Trim() = "D" And mC.Totaliza Then
                        .Item("DEDU").Total += mC.Total
                    End If
                Next

            End With
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The payment type is compared after trimming and uppercasing. For any other type,
            ' CHEQ is left with whatever value it already had.
            If (UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE") Then
                With mCONCEPTOS
                    .Item("CHEQ").Total = (.Item("PERC").Total - .Item("DEDU").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    'CHEQ1 CHEQue 1
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If (UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE") Then
                With mCONCEPTOS
                    ' Net pay here subtracts only concepts 51, 59, 65 and REDO, not the full DEDU.
                    ' With PERC 10000, 51 = 500, 59 = 200, 65 = 300 and REDO 0, CHEQ1 is 9000.
                    .Item("CHEQ1").Total = (.Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total))
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    'TOTA TOTAL EN EFECTIVO
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' This is the cash counterpart of the CHEQ routine above. For non-cash workers, TOTA
            ' keeps its previous value.
            If (UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO") Then
                With mCONCEPTOS
                    .Item("TOTA").Total = (.Item("PERC").Total - .Item("DEDU").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    '///////    POLIZA
    'CHEQ4=
    '0=£<f(CHEQ)+£<f(TARJ)+£<f(TOTA): D: 015 : PË16      ' CON FORMULAS PUEDE IR TOTAL

    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The net is taken once, and all three outputs are zeroed, so only the one
                ' matching the payment type holds it. With PERC 12000 and DEDU 2000, a TARJETA
                ' worker gets TARJ 10000 and CHEQ and TOTA 0. An unknown type leaves all three at
                ' 0.
                Dim mTPTD As Double = (.Item("PERC").Total - .Item("DEDU").Total)
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If (UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA") Then
                    .Item("TARJ").Total = mTPTD
                ElseIf (UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE") Then
                    .Item("CHEQ").Total = mTPTD
                ElseIf (UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO") Then
                    .Item("TOTA").Total = mTPTD
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    '003=£<f(EXEN): D: 023 : PË18       ' EXNE  EXENTOS DE NOMINA
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mC As CLS_CONCEPTO
                Dim mExento As Double = 0
                For Each mC In mCONCEPTOS
                    ' The Exento part is summed, not Total. It is taken from perceptions with a
                    ' nonzero total, and from concept 49 whatever its type or total.
                    If (mC.TipoConcepto.Trim = "P" And Not mC.Total = 0) Or (mC.Clave.Trim = "49") Then
                        mExento += mC.Exento
                    End If
                Next
                .Item("EXEN").Total = mExento
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    '****************************************************************************
    '   E  CALCULO DEL CONCEPTO DEDUCIBLE
    '****************************************************************************
    'EXDED EXENTO DEDUCIBLE
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' FactorSubcidio is a percentage. When it is 0, EXDED and EXNDE are not written
                ' and keep their earlier values.
                If Not (LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.FactorSubcidio = 0) Then
                    Dim mPcSubsidioEmp As Double = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.FactorSubcidio / 100
                    Dim mDED As Double = (.Item("EXEN").Total * mPcSubsidioEmp)
                    ' The exempt total is split into a deductible share and the remainder. EXEN
                    ' 1000 with a factor of 40 gives EXDED 400 and EXNDE 600, which always add
                    ' back to EXEN.
                    Dim mEXNDE As Double = (.Item("EXEN").Total - mDED)
                    .Item("EXDED").Total = mDED
                    .Item("EXNDE").Total = mEXNDE
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    'PGR1 PERCEPCION GRAVADA
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Delegates to GENERA_PERCEPCION_GRAVADA_, and this wrapper only adds the error
            ' message.
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As CLS_CONCEPTO
            ' The total is reset before the loop so repeated calls do not add up.
            mCONCEPTOS.Item("2%SN").Total = 0

            For Each mC In mCONCEPTOS
                ' The key gets a trailing comma, and the list gets a leading comma with spaces
                ' removed, so a key matches only as a whole delimited item. Key 1 searches for
                ' ",1," and does not hit an item 10.
                Dim CodigoConc As String = mC.Clave.Trim & ","
                ' InStr returns a position. It is combined with the Boolean tests so that the
                ' condition is nonzero only for a found perception with a nonzero total that
                ' counts in totals.
                If ((InStr("," & Replace(LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.Conceptos2pSn, " ", ""), "," & CodigoConc) And mC.TipoConcepto.Trim = "P") And mC.Total <> 0 And mC.Totaliza) Then
                    ' Each qualifying perception adds its total times the global rate. A total of
                    ' 10000 with a rate of 0.02 adds 200.
                    mCONCEPTOS.Item("2%SN").Total += mC.Total * gPARAMS02._2PorcientoSobreNomina
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function


    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The worker's day counts are copied into their concepts, overwriting any computed
                ' values.
                .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                .Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
                .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                ' Any payment type other than TARJETA or CHEQUE, including blank, zeroes TOTA
                ' instead of CHEQ.
                If (UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE") Then
                    .Item("CHEQ").Total = 0
                Else
                    .Item("TOTA").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    '##################################################################################################
    'Canvio de quincena - FORMULAS ESPECIALES
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    Dim mTC As Double = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.TipoCambio
                    Dim mDiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    Dim mMontoDolares50 As Double = .Item("50").Total
                    Dim mTotal01A As Double
                    'Asigno el falor del total del recibo
                    'en caso de que se seleccione una opcion del CAP1, 2 o 3 se asigna este valor
                    If (.Item("01A").Cap1 <> 0) Or (.Item("01A").Cap2 <> 0) Or (.Item("01A").Cap3 <> 0) Then

                        ' Cap1 is multiplied by TipoCambio, while Cap2 and Cap3 are used as is.
                        ' With Cap1 = 1000 and a rate of 20, 01A is 20000 and mTotal01A is half of that,
                        ' 10000.
                        If (.Item("01A").Cap1 <> 0) Then
                            .Item("01A").Total = .Item("01A").Cap1 * mTC
                            mTotal01A = .Item("01A").Total / 2
                        ElseIf (.Item("01A").Cap2 <> 0) Then
                            .Item("01A").Total = .Item("01A").Cap2
                            mTotal01A = .Item("01A").Total / 2
                        ElseIf (.Item("01A").Cap3 <> 0) Then
                            .Item("01A").Total = .Item("01A").Cap3
                            mTotal01A = .Item("01A").Total / 2
                        End If

                        'calculo del 61 DE 65 y de 65 A
                        If (.Item("61").Cap1 <> 0) Then
                            .Item("61").Total = .Item("61").Cap1
                        ElseIf (.Item("61").Cap2 <> 0) Then
                            .Item("61").Total = .Item("61").Cap2
                        ElseIf (.Item("61").Cap3 <> 0) Then
                            .Item("61").Total = .Item("61").Cap3
                        Else
                            ' 61 is half of 01A minus 65A. With 01A 20000 and 65A 1500, 61 is
                            ' 10000 - 1500 = 8500. It is then saved as Cap1, marked captured and
                            ' recorded as an incidence for the worker, so later passes treat it as
                            ' a capture.
                            .Item("61").Total = mTotal01A - .Item("65A").Total
                            .Item("61").Cap1 = .Item("61").Total
                            .Item("61").Capturado = True
                            .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                        End If
                        'calculo del 50 DE 51 DE 61 y 65A
                        If .Item("50").Cap1 <> 0 Then
                            ' The reduced amount is written back into Cap1. Each further call
                            ' subtracts CHEQ from the already reduced capture.
                            .Item("50").Cap1 = .Item("50").Cap1 - .Item("CHEQ").Total
                            .Item("50").Total = .Item("50").Cap1
                            .Item("50").Capturado = True
                            .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        ElseIf .Item("50").Cap2 <> 0 Then
                            .Item("50").Total = .Item("50").Cap2
                        ElseIf .Item("50").Cap3 <> 0 Then
                            .Item("50").Total = .Item("50").Cap3
                        Else
                            ' Without a capture, 50 is 61 minus CHEQ. With 61 = 8500 and CHEQ
                            ' 3000, 50 is 5500, which is stored and recorded the same way as 61.
                            .Item("50").Cap1 = .Item("61").Total - .Item("CHEQ").Total

                            .Item("50").Total = .Item("50").Cap1
                            .Item("50").Capturado = True
                            .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        End If

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function


    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    Dim mC As CLS_CONCEPTO
                    For Each mC In mCONCEPTOS
                        ' The trimmed key is matched as a plain substring of ConceptosIETU, with
                        ' none of the comma handling used for the 2%SN list.
                        If (InStr(LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.ConceptosIETU, mC.Clave.Trim) <> 0) Then

                        End If
                    Next

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function


#Region "Rutinas Generales..."

    ''' <summary>
    ''' Only perceptions whose Total is still 0 are touched, so amounts computed earlier by formulas
    ''' are kept. A captured concept takes its first nonzero capture in the order Cap1, Cap2, Cap3.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)


        Dim mC As CLS_CONCEPTO

        Try

            For Each mC In mCONCEPTOS
                If (mC.TipoConcepto.Trim().ToUpper = "P" And mC.Total = 0) Then
                    If (mC.Capturado) Then
                        If (mC.Cap1 <> 0) Then
                            mC.Total = mC.Cap1
                        ElseIf (mC.Cap2 <> 0) Then
                            mC.Total = mC.Cap2
                        ElseIf (mC.Cap3 <> 0) Then
                            mC.Total = mC.Cap3
                        Else
                            mC.Total = 0
                        End If
                    End If

                    ' Exempt and taxable parts are reset for every zero-total perception, captured
                    ' or not, so the later exemption and taxable routines start from these values.
                    mC.Exento = 0
                    ' The text NORMAL, ignoring padding, makes the whole total taxable. Any other
                    ' class gives 0.
                    mC.Gravado = IIf(mC.ClaseCon.Trim = "NORMAL", mC.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Dim mC As CLS_CONCEPTO

        Try

            For Each mC In mCONCEPTOS
                ' Unlike perceptions, every deduction is processed whatever its current Total. A
                ' captured deduction with all captures at 0 is forced to 0.
                If (mC.TipoConcepto.Trim().ToUpper = "D") Then
                    If (mC.Capturado) Then
                        If (mC.Cap1 <> 0) Then
                            mC.Total = mC.Cap1
                        ElseIf (mC.Cap2 <> 0) Then
                            mC.Total = mC.Cap2
                        ElseIf (mC.Cap3 <> 0) Then
                            mC.Total = mC.Cap3
                        Else
                            mC.Total = 0
                        End If
                    Else
                        ' Uncaptured deductions go to fnCALCULaSALDoCONCEPTo only when saldos are
                        ' requested and the concept keeps a balance. Operacion is passed through
                        ' unchanged.
                        If (AplicaSaldos AndAlso mC.IsManejaSaldo) Then
                            fnCALCULaSALDoCONCEPTo(mC, mSALDOS, Operacion)
                        End If
                    End If

                    ' Deductions never carry exempt or taxable parts, so both are cleared.
                    mC.Exento = 0
                    mC.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The taxable part, Total minus Exento, is added to PGR1 for regulation 80, PGR2 for
            ' 86 and PGR3 for 79, and any other value is ignored. For example, a total of 1000
            ' with 300 exempt adds 700. The code adds rather than assigns, so each PGR total holds
            ' its earlier value plus every concept routed to it.
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS.Item("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86
                    mCONCEPTOS.Item("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79
                    mCONCEPTOS.Item("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)

            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

#End Region

End Class
