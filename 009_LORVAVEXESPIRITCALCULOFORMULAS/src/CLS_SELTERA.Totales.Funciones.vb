' Payroll calculation steps that read and write the running totals of a worker's concept
' collection, each looked up by key (such as "PERC", "DEDU", "CHEQ" or "50"). The public c_
' methods share the same worker, period and collection signature. Each one either accumulates
' matching concepts into a summary entry or derives one entry from others. Order matters because
' later steps read what earlier ones wrote: the net-pay split reads the "PERC" and "DEDU" totals
' that the accumulators fill. Every step catches its own exception and reports it in a message
' box, so the run goes on with whatever totals were already written.
Imports System.Windows.Forms

Imports LORVAVEX.ESPIRIT.ENGINE
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL02
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL_VARIABLES

Partial Public Class CLS_SELTERA
    Implements I_FORMULARIO

    '*********************************************************************
    '
    ' Metodos para calculos de usuario
    '
    '*********************************************************************

#Region " case del c_PERC_PERCEPCIONES_ "

    ''' <summary>
    ''' Rebuilds the earnings summaries from scratch. Both accumulators are zeroed first, so running
    ''' the step again does not double the totals. "PERC" sums earning concepts marked Totaliza.
    ''' "NOGR" sums earning concepts whose ClaseCon is "AJUSTE", whether or not they are marked
    ''' Totaliza.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
         ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            ' Reiniciando Acumuladores de Percepciones
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0

            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS

                ' Acumulando Total de Percepciones
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS.Item("PERC").Total += mCONCEPTO.Total
                End If

                ' Acumulando No gravados de Percepciones
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS.Item("NOGR").Total += mCONCEPTO.Total
                End If

            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region " Case del c_DEDU_DEDUCCIONES_ "

    ''' <summary>
    ''' Same reset-then-sum pattern as the earnings step, but for deduction concepts ("D") marked
    ''' Totaliza, into "DEDU".
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
         ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            mCONCEPTOS.Item("DEDU").Total = 0
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS

                If mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS.Item("DEDU").Total += mCONCEPTO.Total
                End If

            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Splits net pay (PERC minus DEDU) into exactly one payout entry chosen by the worker's
    ''' payment type. For example, PERC 10000, DEDU 2500 and TipoPago "cheque " give CHEQ 7500, with
    ''' TOTA and TARJ left at 0.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Net is read before the three payout entries are cleared. "PERC" and "DEDU" must
                ' already be filled by the accumulator steps.
                Dim Neto As Double = .Item("PERC").Total - .Item("DEDU").Total
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                ' The comparison trims and upper-cases the payment type. A type other than
                ' TARJETA, CHEQUE or EFECTIVO leaves all three payout entries at 0.
                If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Then
                    .Item("TARJ").Total = Neto
                Else
                    If UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                        .Item("CHEQ").Total = Neto
                    Else
                        If UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                            .Item("TOTA").Total = Neto
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only for card or cheque payment, and it writes "CHEQ1" without clearing it first. For other
    ''' payment types the entry keeps its previous value.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            If (UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA") Or (UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE") Then
                With mCONCEPTOS
                    ' Earnings minus the sum of concepts 51, 59, 65 and REDO. For example, PERC
                    ' 10000 with 51=300, 59=200, 65=500 and REDO=0 gives CHEQ1 9000.
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cash-only net pay. For other payment types "TOTA" is left as it was, not zeroed.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If (UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO") Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Totals the exempt part of earnings that have a non-zero total. Concept "49" is also
    ''' included, whatever its type or total. The result overwrites "EXEN" instead of adding to it.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim Exentos As Double = 0

            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS

                If (mCONCEPTO.TipoConcepto.Trim = "P" And
                    mCONCEPTO.Total <> 0) Or mCONCEPTO.Clave.Trim = "49" Then

                    Exentos += mCONCEPTO.Exento
                End If

            Next

            ' Asignando el exento acumulado al percepciones
            mCONCEPTOS.Item("EXEN").Total = Exentos

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try

    End Function

#Region " Case del c_PGR1_PERCEPCION_GRAVADA_ "

    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
         ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            ' Delegates the whole taxable-earnings calculation. This step only adds the error
            ' report around it.
            MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region " Case del c_DOS_POR_CIENTO_SN_ "

    ''' <summary>
    ''' Applies the payroll-tax rate from gPARAMS02 to the earning concepts listed in Conceptos2pSn.
    ''' "2%SN" receives the tax, and "B2%N" receives the taxable base.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
         ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mclave As String

            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' Commas are placed around the key because Conceptos2pSn is matched as a comma-separated
                ' list, so every entry, including the last, must end with a comma.
                mclave = "," & mCONCEPTO.Clave.Trim & ","
                ' Spaces are removed from the list, and a leading comma is added so the first
                ' entry can match too. For example, list "01, 05," becomes ",01,05,", and key "05"
                ' becomes ",05,", which InStr finds at position 4. A non-zero position counts as
                ' True.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), mclave) And mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 And mCONCEPTO.Totaliza Then
                    ' If the rate were 0.02, an earning of 1000 would add 20 to "2%SN" and 1000 to
                    ' "B2%N".
                    mCONCEPTOS.Item("2%SN").Total += mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS.Item("B2%N").Total += mCONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region " Case de c_NO_CALCULADO_INCAPACITADO "

    ''' <summary>
    ''' Copies the worker's incapacity, vacation and absence day counts into their concepts. It then
    ''' zeroes the payout entry that matches the payment type: CHEQ for card or cheque, and TOTA for
    ''' anything else.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc,
         ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try

    End Function

#End Region

#Region " Case de c_DIVISAS_EXTRANJERAS_ "

    ''' <summary>
    ''' Handles a salary captured in foreign currency in concept "01A". From it, the step derives
    ''' concepts 61 and 50, unless those already carry captured values.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
         ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim SueldoNeto As Double
        Dim SueldoMensual As Double

        Try

            Dim mPER As CLS_PERIODO
            Dim mCONS As CLS_COLLECTION_CONCEPTOS
            mPER = mPERIODO
            mCONS = mCONCEPTOS

            SueldoMensual = Date.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))

            SueldoMensual = mCONS.Item("50").Total

            ' Si tiene un valor capturado
            If mCONS.Item("01A").Cap1 <> 0 Or mCONS.Item("01A").Cap2 <> 0 Or mCONS.Item("01A").Cap3 <> 0 Then

                ' Cap1 is converted with the exchange rate, while Cap3 is used as is. When only
                ' Cap2 is set, neither branch runs, so the total is not changed and SueldoNeto
                ' stays 0.
                If mCONS.Item("01A").Cap1 <> 0 Then
                    mCONS.Item("01A").Total = mCONS.Item("01A").Cap1 * gPARAMS02.TipoCambio
                    ' For example, Cap1 500 at a rate of 20 gives a total of 10000, so SueldoNeto
                    ' is 5000.
                    SueldoNeto = mCONS.Item("01A").Total / 2  ' DIVIDO ENTRE 2 PORQUE SI SUMAS 22 y 23 VA A EFECTIVO Y CHEQUE
                Else
                    If mCONS.Item("01A").Cap3 <> 0 Then
                        mCONS.Item("01A").Total = mCONS.Item("01A").Cap3
                        SueldoNeto = mCONS.Item("01A").Total / 2  ' DIVIDO ENTRE 2 PORQUE SI SUMAS 22 y 23 VA A EFECTIVO Y CHEQUE
                    End If
                End If

                ' The first non-zero capture of 61 wins, in the order Cap1, then Cap2, then Cap3.
                ' Only when none is set is 61 derived.
                If mCONS.Item("61").Cap1 <> 0 Then
                    mCONS.Item("61").Total = mCONS.Item("61").Cap1
                Else
                    If mCONS.Item("61").Cap2 <> 0 Then
                        mCONS.Item("61").Total = mCONS.Item("61").Cap2
                    Else
                        If mCONS.Item("61").Cap3 <> 0 Then
                            mCONS.Item("61").Total = mCONS.Item("61").Cap3
                        Else
                            ' Continuing the example, with 65A at 800, concept 61 becomes 4200.
                            ' That value is stored back as Cap1 and flagged as captured, with an
                            ' incidence recorded for the worker, so later passes treat it as
                            ' captured input.
                            mCONS.Item("61").Total = SueldoNeto - mCONS.Item("65A").Total
                            mCONS.Item("61").Cap1 = mCONS.Item("61").Total
                            mCONS.Item("61").Capturado = True
                            mCONS.Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                        End If
                    End If
                End If

                If mCONS.Item("50").Cap1 <> 0 Then
                    ' The CHEQ total is subtracted from the captured Cap1, and the result is
                    ' written back into Cap1 itself. So the stored capture holds the reduced
                    ' amount from then on.
                    mCONS.Item("50").Cap1 = mCONS.Item("50").Cap1 - mCONS.Item("CHEQ").Total
                    mCONS.Item("50").Total = mCONS.Item("50").Cap1
                    mCONS.Item("50").Capturado = True
                    mCONS.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                Else
                    If mCONS.Item("50").Cap2 <> 0 Then
                        mCONS.Item("50").Total = mCONS.Item("50").Cap2
                    Else
                        If mCONS.Item("50").Cap3 <> 0 Then
                            mCONS.Item("50").Total = mCONS.Item("50").Cap3
                        Else
                            ' When 50 has no capture, it is derived as 61 minus CHEQ. For example,
                            ' 4200 minus 1200 gives 3000. It is then stored and flagged as
                            ' captured in the same way as 61.
                            mCONS.Item("50").Cap1 = mCONS.Item("61").Total - mCONS.Item("CHEQ").Total
                            mCONS.Item("50").Total = mCONS.Item("50").Cap1
                            mCONS.Item("50").Capturado = True
                            mCONS.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        End If
                    End If
                End If

            End If


        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try

    End Function

#End Region

#Region " Case de c_IETU "

    ''' <summary>
    ''' Walks the concepts and tests each key against the IETU concept list. The matching branch has
    ''' no body, so no total is changed.
    ''' </summary>
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) Then
                End If

            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try

    End Function

#End Region

#Region " Funcion de Aplicacion de Percepciones "

    ''' <summary>
    ''' Settles earning concepts that still have a zero total. Concepts that already have a total
    ''' keep it, and so do their Exento and Gravado.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
         ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
         ByVal Operacion As String)

        Try

            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0 Then
                    ' A captured concept takes its first non-zero capture field, in the order
                    ' Cap1, then Cap2, then Cap3. A concept that is not captured keeps its total
                    ' of 0.
                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        Else
                            If mCONCEPTO.Cap2 <> 0 Then
                                mCONCEPTO.Total = mCONCEPTO.Cap2
                            Else
                                If mCONCEPTO.Cap3 <> 0 Then
                                    mCONCEPTO.Total = mCONCEPTO.Cap3
                                Else
                                    mCONCEPTO.Total = 0
                                End If
                            End If
                        End If
                    End If
                    mCONCEPTO.Exento = 0
                    ' ClaseCon is trimmed before comparing, so only "NORMAL" is taxed.
                    ' Exento is set to 0 just above, so such an earning is fully taxable.
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon.Trim = "NORMAL", mCONCEPTO.Total, 0)

                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Adds a concept's taxable part (Total minus Exento) to PGR1, PGR2 or PGR3 according to its
    ''' Reglamento code: 80, 86 or 79. Any other code adds nothing. The step does not reset these
    ''' sums, so calling it twice for the same concept adds the amount twice.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Select Case mCONCEPTO.Reglamento
                Case 80
                    ' For example, Total 1000 with Exento 250 adds 750.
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

#Region " Funcion de Aplicacion de Saldos Y Deducciones"

    ''' <summary>
    ''' Settles every deduction concept, whatever its current total. Captured values take priority.
    ''' Otherwise, when AplicaSaldos is set, balance-tracked deductions are computed by
    ''' fnCALCULaSALDoCONCEPTo. Any other deduction keeps its existing total.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
         ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
         ByVal AplicaSaldos As Boolean, _
         ByVal Operacion As String)

        Try

            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' Si el concepto es tipo Deduccion
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        Else
                            If mCONCEPTO.Cap2 <> 0 Then
                                mCONCEPTO.Total = mCONCEPTO.Cap2
                            Else
                                If mCONCEPTO.Cap3 <> 0 Then
                                    mCONCEPTO.Total = mCONCEPTO.Cap3
                                Else
                                    mCONCEPTO.Total = 0
                                End If
                            End If
                        End If
                    Else
                        If AplicaSaldos Then
                            If mCONCEPTO.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If

                    End If
                    ' Deductions never carry an exempt or taxable part, so both are cleared for
                    ' every deduction, captured or not.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0

                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Returns the most recent anniversary of the hire date relative to the current clock. The
    ''' result uses this year's anniversary if it has already passed, and last year's otherwise.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date

        Dim mes As Integer
        Dim dia As Integer
        Dim strFecha As String
        Dim FechaAniversario As Date
        Dim UltimoAniversario As Date

        mes = FechaIngreso.Month
        dia = FechaIngreso.Day

        ' A hire on day 29 of month 2 falls on day 28 in non-leap years, because that date does
        ' not exist in those years.
        If mes = 2 And dia = 29 Then
            If Not Date.IsLeapYear(DateTime.Now.Year) Then
                strFecha = (dia - 1) & "/" & mes & "/" & DateTime.Now.Year.ToString
            Else
                strFecha = dia & "/" & mes & "/" & DateTime.Now.Year.ToString
            End If
        Else
            strFecha = dia & "/" & mes & "/" & DateTime.Now.Year.ToString
        End If

        ' The string is built in day/month/year order and then parsed with Convert.ToDateTime.
        FechaAniversario = System.Convert.ToDateTime(strFecha)

        ' A positive day difference means this year's anniversary has already passed. For example,
        ' a hire on day 15 of month 3, evaluated in month 1, gives a negative difference, so last
        ' year's date is used.
        If CInt(DateDiff(DateInterval.Day, FechaAniversario, Date.Now)) > 0 Then
            UltimoAniversario = FechaAniversario
        Else
            If mes = 2 And dia = 29 Then
                ' The leap-year check is repeated for the previous year, because that year may
                ' differ from the current one.
                If Not Date.IsLeapYear(DateTime.Now.Year - 1) Then
                    strFecha = (dia - 1) & "/" & mes & "/" & (DateTime.Now.Year - 1)
                Else
                    strFecha = dia & "/" & mes & "/" & (DateTime.Now.Year - 1)
                End If
            Else
                strFecha = dia & "/" & mes & "/" & (DateTime.Now.Year - 1)
            End If
            UltimoAniversario = System.Convert.ToDateTime(strFecha)
        End If

        Return UltimoAniversario


    End Function

End Class
