' Works out payroll totals for one worker by reading keyed concepts from a shared concept
' collection and writing results back into other concepts of that same collection, so each method
' sees what earlier methods wrote. Several methods depend on totals filled in beforehand, such as
' PERC, DEDU, CHEQ and 65A, so the calling order matters. Every method catches its own exceptions
' and reports them in a message box, keeping any totals already written before the failure. Helper
' routines settle deduction totals from captures or balances, add one concept's taxable part to a
' bucket, and find the latest hire anniversary.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.ENTIDADES
Imports MinetraLogic.v5


Partial Public Class CLS_VALMEVEL
    Implements I_FORMULARIO

#Region " Declaracion de Metodos "

    ''' <summary>
    ''' Card and cheque payees get CHEQ1 = PERC minus concepts 51, 59, 65 and REDO; for example
    ''' 10000 - (1000 + 200 + 300 + 0) = 8500. The pay type is trimmed and upper-cased first, so
    ''' "cheque " matches too; any other pay type leaves CHEQ1 untouched.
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

    'c_TOTA_NOMINA_EN_EFECTIVO_
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' Only cash payees get TOTA = PERC - DEDU, for example 8000 - 1500 = 6500; the result
            ' replaces TOTA rather than adding to it.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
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

            Dim mCONCEPTO As CLS_CONCEPTO
            Dim mEXEN As Double = 0

            ' Adds up the Exento of every concept in the collection, whatever its type, and then
            ' overwrites EXEN.Total with that sum.
            For Each mCONCEPTO In mCONCEPTOS
                mEXEN += mCONCEPTO.Exento
            Next
            mCONCEPTOS.Item("EXEN").Total = mEXEN

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
    'c_PGR1_PERCEPCION_GRAVADA_
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONCEPTO As CLS_CONCEPTO
            Dim mPGR1 As Double = 0
            Dim mPGR2 As Double = 0
            Dim mPGR3 As Double = 0

            ' Reglamento holds a character code, so each concept's Gravado goes into the P, V or O
            ' bucket; concepts with any other code are skipped. All three totals are overwritten,
            ' even when they are zero.
            For Each mCONCEPTO In mCONCEPTOS
                Select Case mCONCEPTO.Reglamento
                    Case Asc("P")
                        mPGR1 += mCONCEPTO.Gravado
                    Case Asc("V")
                        mPGR2 += mCONCEPTO.Gravado
                    Case Asc("O")
                        mPGR3 += mCONCEPTO.Gravado
                End Select
            Next
            mCONCEPTOS.Item("PGR1").Total = mPGR1
            mCONCEPTOS.Item("PGR2").Total = mPGR2
            mCONCEPTOS.Item("PGR3").Total = mPGR3

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim strConceptosSN As String

        Try

            ' The loop below adds with +=, so these three totals must start at zero or a second
            ' run would add onto the first result.
            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0

            mCONCEPTOS.Item("BIETU").Total = 0

            For Each mCONCEPTO In mCONCEPTOS
                ' The commas keep key "5" from matching inside an entry such as "51," or "15," in
                ' the comma-separated parameter list.
                strConceptosSN = mCONCEPTO.Clave.Trim & ","

                ' A concept counts toward the 2% base only if its key is in the parameter list and
                ' it is type "P", has a nonzero total and has Totaliza set. For example, the list
                ' "01, 05,51" becomes ",01,05,51", and key "05" is found as ",05,". With a total
                ' of 5000 and a rate of 0.02, 2%SN grows by 100 and B2%N by 5000.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & strConceptosSN) And mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 And mCONCEPTO.Totaliza = True Then
                    mCONCEPTOS.Item("2%SN").Total += (mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina)
                    mCONCEPTOS.Item("B2%N").Total += (mCONCEPTO.Total)
                End If

                ' The IETU list matches the whole key between commas.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCONCEPTO.Clave.Trim & ",") Then
                    ' Unlike the 2% base, no type, nonzero or Totaliza check applies here, so the
                    ' total of every listed concept is added in, whatever its type.
                    mCONCEPTOS.Item("BIETU").Total += mCONCEPTO.Total
                End If

            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's incapacity, vacation and absence day counts into their concepts, then
    ''' zeroes the net pay concept for the worker's pay type: CHEQ for card or cheque, and TOTA for
    ''' every other type.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)

        End Try
    End Function

    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim xPeriodo As CLS_PERIODO
            Dim xConceptos As CLS_COLLECTION_CONCEPTOS

            Dim mDiasXMes As Integer
            Dim mGRAV50 As Double
            Dim pTOTA01A_BASE As Double

            xPeriodo = mPERIODO
            xConceptos = mCONCEPTOS

            mDiasXMes = Date.DaysInMonth(Year(xPeriodo.FechaInicial), Month(xPeriodo.FechaInicial))
            mGRAV50 = xConceptos("50").Total 'Gravado contra impuestos

            '====================================
            If Not xConceptos("01A").Cap1 = 0 Or _
                Not xConceptos("01A").Cap2 = 0 Or _
                Not xConceptos("01A").Cap3 = 0 Then

                If Not xConceptos("01A").Cap1 = 0 Then
                    xConceptos("01A").Total = (xConceptos("01A").Cap1 * gPARAMS02.TipoCambio)
                    pTOTA01A_BASE = (xConceptos("01A").Total / 2)

                ElseIf Not xConceptos("01A").Cap2 = 0 Then
                    xConceptos("01A").Total = (xConceptos("01A").Cap2 * gPARAMS02.TipoCambio)
                    pTOTA01A_BASE = (xConceptos("01A").Total / 2)

                ElseIf Not xConceptos("01A").Cap3 = 0 Then
                    xConceptos("01A").Total = xConceptos("01A").Cap3
                    pTOTA01A_BASE = (xConceptos("01A").Total / 2)
                End If

                ' Concept 61 takes its first nonzero capture. If none is set, it becomes base
                ' minus 65A (10000 - 1500 = 8500), and that value is stored in Cap1 and recorded
                ' as a captured incidence. A later run then finds Cap1 nonzero and keeps the
                ' value.
                If Not xConceptos("61").Cap1 = 0 Then
                    xConceptos("61").Total = xConceptos("61").Cap1

                ElseIf Not xConceptos("61").Cap2 = 0 Then
                    xConceptos("61").Total = xConceptos("61").Cap2

                ElseIf Not xConceptos("61").Cap3 = 0 Then
                    xConceptos("61").Total = xConceptos("61").Cap3

                Else
                    xConceptos("61").Total = pTOTA01A_BASE - xConceptos("65A").Total
                    xConceptos("61").Cap1 = xConceptos("61").Total
                    xConceptos("61").Capturado = True
                    xConceptos("61").InsertIncidencia(mTRABAJADOR.Clave)
                End If

                If Not xConceptos("50").Cap1 = 0 Then     'Realmente paga
                    ' Cap1 already holds the amount net of CHEQ, so it is used as it is.
                    xConceptos("50").Total = xConceptos("50").Cap1
                    xConceptos("50").Capturado = True
                    xConceptos("50").InsertIncidencia(mTRABAJADOR.Clave)

                ElseIf Not xConceptos("50").Cap2 = 0 Then       'Salario Base P.P.
                    xConceptos("50").Total = xConceptos("50").Cap2

                ElseIf Not xConceptos("50").Cap3 = 0 Then       'Salario para practicas
                    xConceptos("50").Total = xConceptos("50").Cap3
                Else

                    ' With no capture, 50 is derived as 61 minus CHEQ (for example 8500 - 3000 =
                    ' 5500). CHEQ must already be calculated, and the result is saved as a
                    ' captured Cap1 incidence, the same way as 61.
                    xConceptos("50").Cap1 = xConceptos("61").Total - xConceptos("CHEQ").Total
                    xConceptos("50").Total = xConceptos("50").Cap1
                    xConceptos("50").Capturado = True
                    xConceptos("50").InsertIncidencia(mTRABAJADOR.Clave)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)

        End Try
    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            For Each mCONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) Then

                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function


#End Region

#Region " Declaracion de Funciones "

    ''' <summary>
    ''' Adds one concept's taxable part (Total - Exento) to PGR1, PGR2 or PGR3 by its Reglamento
    ''' code; for example, Total 3000 and Exento 1000 with code "V" add 2000 to PGR2. It
    ''' accumulates, whereas c_PGR1_PERCEPCION_GRAVADA_ overwrites the buckets from Gravado.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case Asc("P")
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case Asc("V")
                    mCONCEPTOS.Item("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case Asc("O")
                    mCONCEPTOS.Item("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
            End Select


        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Only type "D" concepts are touched, compared after trimming and upper-casing. A captured
    ''' deduction takes its first nonzero capture, or zero if it has none. A deduction that is not
    ''' captured is recalculated from balances through fnCALCULaSALDoCONCEPTo only when AplicaSaldos
    ''' is true and the concept handles balances; otherwise its total stays as it was.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                    ByVal AplicaSaldos As Boolean, ByVal Operacion As String)

        Dim mConcepto As CLS_CONCEPTO
        Try


            For Each mConcepto In mCONCEPTOS

                If mConcepto.TipoConcepto.Trim.ToUpper = "D" Then
                    If mConcepto.Capturado Then
                        '----------------------------------------------------------------
                        'si 1 ded tiene valo en captura, respetar el valor en captura
                        '----------------------------------------------------------------
                        If Not mConcepto.Cap1 = 0 Then
                            mConcepto.Total = mConcepto.Cap1

                        ElseIf Not mConcepto.Cap2 = 0 Then              'Salario Base P.P.
                            mConcepto.Total = mConcepto.Cap2

                        ElseIf Not mConcepto.Cap3 = 0 Then              'Salario para practicas
                            mConcepto.Total = mConcepto.Cap3

                        Else
                            mConcepto.Total = 0
                        End If

                    Else
                        '----------------------------------------------------------------
                        'Si la deduccion tiene saldos aplica los saldos
                        '----------------------------------------------------------------
                        If AplicaSaldos AndAlso mConcepto.IsManejaSaldo Then
                            Call fnCALCULaSALDoCONCEPTo(mConcepto, mSALDOS, Operacion)
                        End If

                    End If

                    ' Clearing these means the exempt and taxable sums, which add Exento and
                    ' Gravado across all concepts, receive nothing from deductions.
                    mConcepto.Exento = 0
                    mConcepto.Gravado = 0
                End If

            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Returns this year's month and day of hire if that date lies more than zero whole days before
    ''' now, otherwise the same date one year earlier. For example, a hire date of 15 March with
    ''' today 10 January gives 15 March of last year. The date is built as "day/month/year" text, so
    ''' parsing depends on a culture that reads the day first.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As DateTime) As DateTime
        Dim Mes As Integer
        Dim Dia As Integer
        Dim sDia As String
        Dim sMes As String
        Dim dFecha As String
        Dim dDias As Integer


        Mes = FechaIngreso.Month
        Dia = FechaIngreso.Day

        ' A 29 February hire date becomes 28 February in a non-leap year, because the 29th would
        ' not parse.
        If Mes = 2 And Dia = 29 AndAlso Not System.DateTime.IsLeapYear(DateTime.Now.Year) Then
            sDia = Dia - 1
            sMes = Mes
            dFecha = sDia & "/" & sMes & "/" & DateTime.Now.Year.ToString
        Else
            sDia = Dia
            sMes = Mes
            dFecha = sDia & "/" & sMes & "/" & DateTime.Now.Year.ToString
        End If

        Dim fechita As DateTime = Convert.ToDateTime(dFecha)

        dDias = DateDiff(DateInterval.Day, fechita, DateTime.Now)
        If dDias > 0 Then
            Return fechita
        Else
            ' The leap-year check is repeated for the previous year, since the current year and
            ' the previous one can differ, for example 2024 and 2023.
            If Mes = 2 And Dia = 29 AndAlso Not Date.IsLeapYear(DateTime.Now.Year - 1) Then
                dFecha = (Dia - 1) & "/" & Mes & "/" & (DateTime.Now.Year - 1)
            Else
                dFecha = Dia & "/" & Mes & "/" & (DateTime.Now.Year - 1)
            End If
            Return Convert.ToDateTime(dFecha)
        End If
    End Function

#End Region

End Class
