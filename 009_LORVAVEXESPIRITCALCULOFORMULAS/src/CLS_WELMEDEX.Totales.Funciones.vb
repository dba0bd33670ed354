' Payroll formula routines that read and write keyed entries of a concept collection for one
' worker and period: most c_ functions combine the totals of existing entries (such as PERC and
' DEDU) into result entries (CHEQ, TOTA, SGIRO, PGR1-3, 2%SN and others). Entries that a function
' reads must already hold their totals, so these routines depend on the caller's order. Some
' routines also read settings from the shared gPARAMS02 object: concept key lists, an exchange
' rate and a percentage. Each routine catches its own exceptions and shows them in a message box,
' so totals written before a failure stay in place. The helpers at the end accumulate taxable
' amounts, reset deduction totals and compute the most recent hiring anniversary.
Option Strict Off
Option Explicit On

Imports Espirit_INVERT.LibCentral
Imports System.Data.Odbc

Partial Public Class CLS_WELMEDEX
    Implements I_FORMULARIO

#Region "FORMULAS"

#Region "NOMINAS"

    ''' <summary>
    ''' Net pay is PERC minus DEDU. It goes to CHEQ for card or cheque workers and to TOTA for cash
    ''' workers, and the other entry is set to zero. Pay types are compared after trimming and
    ''' upper-casing. Any other pay type leaves both entries unchanged. Example: PERC 1000, DEDU
    ''' 300, CHEQUE gives CHEQ 700 and TOTA 0.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim nomelec As Double = .Item("PERC").Total - .Item("DEDU").Total
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = nomelec
                    .Item("TOTA").Total = 0
                ElseIf (UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO") Then
                    .Item("TOTA").Total = nomelec
                    .Item("CHEQ").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like c_CHEQ_NOMINA_ELECTRONICA_, with overdraft handling added. When DEDU is nonzero,
    ''' the net amount is passed to CreaSobreGiro and SGIRO receives the shortfall as a positive
    ''' number. When DEDU is zero, SGIRO is not touched. Example: PERC 500, DEDU 650 gives a net of
    ''' -150, so SGIRO becomes 150 and, for a card worker, CHEQ becomes -150.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim nomelec As Double = .Item("PERC").Total - .Item("DEDU").Total
                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim SGIRO As Double
                If .Item("DEDU").Total <> 0 Then
                    CLS_CONCEPTO.CreaSobreGiro(TRABAJADOR.Clave.Trim, PERIODO.SecuenciaActual, nomelec, PERIODO.Clave.Trim)
                    If (nomelec < 0) Then
                        SGIRO = nomelec * -1
                        .Item("SGIRO").Total = SGIRO
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = nomelec
                    .Item("TOTA").Total = 0

                ElseIf (UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO") Then
                    .Item("TOTA").Total = nomelec
                    .Item("CHEQ").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only for card or cheque workers: CHEQ1 is PERC minus the sum of entries 51, 59, 65 and REDO.
    ''' For other pay types, CHEQ1 keeps its previous value.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = CType(.Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total), Double)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cash workers only. For any other pay type, TOTA is left untouched.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If (UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO") Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums Exento across every entry in the collection into EXEN, replacing its previous total.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim KMtotal As Double = 0
            For Each mCONCEPTO In mCONCEPTOS
                KMtotal += mCONCEPTO.Exento
            Next
            mCONCEPTOS.Item("EXEN").Total = KMtotal
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Buckets each entry's Gravado by its Reglamento value: 80 goes to PGR1, 86 to PGR2 and 79 to
    ''' PGR3. Other values are ignored. The three totals are overwritten, not added to.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim PGR1 As Double = 0
            Dim PGR2 As Double = 0
            Dim PGR3 As Double = 0
            For Each mCONCEPTO In mCONCEPTOS
                Select Case mCONCEPTO.Reglamento
                    Case 80
                        PGR1 += mCONCEPTO.Gravado
                    Case 86
                        PGR2 += mCONCEPTO.Gravado
                    Case 79
                        PGR3 += mCONCEPTO.Gravado
                End Select
            Next
            mCONCEPTOS.Item("PGR1").Total = PGR1
            mCONCEPTOS.Item("PGR2").Total = PGR2
            mCONCEPTOS.Item("PGR3").Total = PGR3
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim RespRPT As integer, Tem As String
            ' Zeroing first keeps repeated runs from adding the same amounts twice.
            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0

            For Each mCONCEPTO In mCONCEPTOS
                ' The commas on both sides keep a key from matching part of a longer key in the
                ' list, e.g. ",01," is found inside neither ",010," nor ",101,".
                Tem = mCONCEPTO.Clave.Trim() & ","
                ' InStr returns the match position, or 0 when there is no match. With Option
                ' Strict Off, And is bitwise here and True converts to -1. So RespRPT keeps that
                ' position only when the type is P, the total is nonzero and Totaliza is set. Any
                ' False makes it 0.
                RespRPT = (InStr("," & Replace(LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.Conceptos2pSn, " ", ""), "," & Tem) And mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 And mCONCEPTO.Totaliza)
                If RespRPT <> 0 Then
                    ' Example: if the percentage parameter is 0.02 and the entry totals 2000, then
                    ' 2%SN grows by 40 and the base B2%N grows by 2000.
                    mCONCEPTOS.Item("2%SN").Total += mCONCEPTO.Total * LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS.Item("B2%N").Total += mCONCEPTO.Total
                End If
                ' Spaces are removed from the list and commas are added on both sides, so the key
                ' must match a whole list item.
                If InStr("," & Replace(LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCONCEPTO.Clave.Trim() & ",") Then
                    mCONCEPTOS.Item("BIETU").Total += mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's incapacity, vacation and absence day counts into entries. It then zeroes
    ''' CHEQ for card or cheque workers and TOTA for every other pay type.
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
            With mPERIODO
                Dim DiasPeriodo As Byte = Date.DaysInMonth(DateAndTime.Year(.FechaInicial), DateAndTime.Month(.FechaInicial))
            End With
            With mCONCEPTOS
                Dim DiasTrab As Double

                Dim TASAC As Double = .Item("50").Total
                Dim PERC1 As Double
                ' Runs only when at least one capture of 01A is nonzero.
                If (.Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0) Then

                    ' Cap1 is treated as a foreign amount and multiplied by TipoCambio, while Cap3
                    ' is used as is. PERC1 is half of the result. If only Cap2 is set, 01A keeps
                    ' its total and PERC1 stays 0. Example: Cap1 100 with rate 20 gives 2000, so
                    ' PERC1 is 1000.
                    If .Item("01A").Cap1 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap1 * LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.TipoCambio
                        PERC1 = .Item("01A").Total / 2
                    ElseIf .Item("01A").Cap3 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap3
                        PERC1 = .Item("01A").Total / 2
                    End If
                    Dim PERC As Double
                    ' The first nonzero capture of 61 wins.
                    If .Item("61").Cap1 <> 0 Then                       'CHEF DEPARTAMENTO
                        .Item("61").Total = .Item("61").Cap1
                    ElseIf .Item("61").Cap2 <> 0 Then           'CHEF LABORATORIO
                        .Item("61").Total = .Item("61").Cap2
                    ElseIf .Item("61").Cap3 <> 0 Then                  'DIRECTOR TECNICO
                        .Item("61").Total = .Item("61").Cap3
                    Else
                        ' With no capture, 61 is derived as PERC1 minus 65A and saved back as a
                        ' captured incident. Example: 1000 - 200 gives 800.
                        .Item("61").Total = PERC1 - .Item("65A").Total
                        .Item("61").Cap1 = .Item("61").Total
                        .Item("61").Capturado = True
                        .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                    End If

                    ' A captured 50 is reduced by CHEQ, and the reduced value is stored back into
                    ' Cap1 and recorded as an incident.
                    If .Item("50").Cap1 <> 0 Then
                        .Item("50").Cap1 = .Item("50").Cap1 - (.Item("CHEQ").Total)
                        .Item("50").Total = .Item("50").Cap1
                        .Item("50").Capturado = True
                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    ElseIf .Item("50").Cap2 <> 0 Then
                        .Item("50").Total = .Item("50").Cap2
                    ElseIf .Item("50").Cap3 <> 0 Then
                        .Item("50").Total = .Item("50").Cap3
                    Else
                        ' With no capture, 50 becomes 61 minus CHEQ. Continuing the example, 800 -
                        ' 300 gives 500.
                        .Item("50").Cap1 = .Item("61").Total - (.Item("CHEQ").Total)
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
            Dim mConcepto As CLS_CONCEPTO
            For Each mConcepto In mCONCEPTOS
                If InStr(LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.ConceptosIETU, mConcepto.Clave.Trim) Then
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

#End Region

#End Region

#Region "FUNCIONES"
    ''' <summary>
    ''' Adds the taxable part of one concept (Total minus Exento) to PGR1, PGR2 or PGR3, chosen by
    ''' Reglamento. It adds to the existing totals, so the caller decides when they start from zero.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Select Case mCONCEPTO.Reglamento
                    Case 80
                        .Item("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                    Case 86
                        .Item("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                    Case 79
                        .Item("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                End Select
            End With
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Handles only deduction entries, those whose type trims and upper-cases to D. A captured
    ''' entry takes its first nonzero capture, or 0 if there is none. An uncaptured entry is
    ''' recomputed from balances only when AplicaSaldos is set and the concept keeps a balance. In
    ''' both cases, exempt and taxable amounts are zeroed.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                'Manda a recalcular los saldos cuando se apaga la incidencia
                If (mCONCEPTO.TipoConcepto.Trim.ToUpper() = "D") Then
                    If mCONCEPTO.Capturado Then
                        If (mCONCEPTO.Cap1 <> 0) Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf (mCONCEPTO.Cap2 <> 0) Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf (mCONCEPTO.Cap3 <> 0) Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else : mCONCEPTO.Total = 0
                        End If
                    ElseIf (AplicaSaldos AndAlso mCONCEPTO.IsManejaSaldo) Then
                        fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                    End If
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    '//**************************************************************************
    '// Calcula la Ultima Fecha de Aniversario de la Contratacion del Trabajador
    '//**************************************************************************
    Public Function fnUltimoAniversario(ByVal FechaIngreso As DateTime) As DateTime
        Dim UltimoAniversarioFecha As DateTime
        Dim TempFecha As String
        Dim TempDiasIngresoTrab As Integer
        Dim TempMesIngresoTrab As Integer

        TempMesIngresoTrab = FechaIngreso.Month
        TempDiasIngresoTrab = FechaIngreso.Day

        ' A February 29 hiring date becomes February 28 when the current year is not a leap year,
        ' so the date string stays valid.
        If (TempMesIngresoTrab = 2 And TempDiasIngresoTrab = 29 And DateTime.IsLeapYear(System.DateTime.Now.Year) = False) Then
            TempFecha = (TempDiasIngresoTrab - 1).ToString & "/" & TempMesIngresoTrab.ToString & "/" & System.DateTime.Now.Year.ToString
        Else
            TempFecha = TempDiasIngresoTrab.ToString & "/" & TempMesIngresoTrab.ToString & "/" & System.DateTime.Now.Year.ToString
        End If

        ' The string is built day first and parsed with the current culture, so the parse relies
        ' on a culture that reads day before month.
        UltimoAniversarioFecha = Convert.ToDateTime(TempFecha)

        ' DateDiff counts calendar-day boundaries. A result above 0 means this year's anniversary
        ' is already behind today. On the anniversary day itself the result is 0, so the previous
        ' year's date is returned.
        If DateAndTime.DateDiff(DateInterval.Day, UltimoAniversarioFecha, System.DateTime.Now) > 0 Then
            fnUltimoAniversario = UltimoAniversarioFecha
        Else
            ' The leap-year check is repeated for the previous year, because that year decides
            ' whether February 29 exists there.
            If (TempMesIngresoTrab = 2 And TempDiasIngresoTrab = 29 And DateTime.IsLeapYear(System.DateTime.Now.Year - 1) = False) Then
                TempFecha = (TempDiasIngresoTrab - 1).ToString & "/" & TempMesIngresoTrab.ToString & "/" & (System.DateTime.Now.Year - 1).ToString
            Else
                TempFecha = TempDiasIngresoTrab.ToString & "/" & TempMesIngresoTrab.ToString & "/" & (System.DateTime.Now.Year - 1).ToString
            End If

            fnUltimoAniversario = Convert.ToDateTime(TempFecha)
        End If

    End Function

#End Region

End Class
