' Fills in totals for the concepts in a CLS_COLLECTION_CONCEPTOS and works out an anniversary date
' from a start date. Concepts of type "P" that still have a zero Total, and every concept of type
' "D", take their Total from the first nonzero captured value. Type "D" concepts that are not
' captured are passed to fnCALCULaSALDoCONCEPTo when balances apply. fnREGLAMENTO_IMPUESTOS adds
' one concept's Total minus Exento into one of three fixed keys of the same collection. Each of
' the three Subs catches any exception and shows it in a message box instead of rethrowing it.
Imports System.Math

Imports LORVAVEX.ESPIRIT.CONTABILIDAD
Partial Public Class CLS_RENVOTIX
    Implements I_FORMULARIO

    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                              ByVal Operacion As String)
        Try
            Dim oCONCEPTO As CLS_CONCEPTO
            For Each oCONCEPTO In mCONCEPTOS
                ' The type is trimmed and upper-cased, so " p" also matches, and a Total that is
                ' already nonzero is left as it is.
                If oCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And oCONCEPTO.Total = 0 Then
                    If oCONCEPTO.Capturado Then
                        ' Cap1, then Cap2, then Cap3: the first nonzero one wins, so Cap1=0,
                        ' Cap2=150, Cap3=90 gives a Total of 150.
                        If oCONCEPTO.Cap1 <> 0 Then
                            oCONCEPTO.Total = oCONCEPTO.Cap1
                        ElseIf oCONCEPTO.Cap2 <> 0 Then
                            oCONCEPTO.Total = oCONCEPTO.Cap2
                        ElseIf oCONCEPTO.Cap3 <> 0 Then
                            oCONCEPTO.Total = oCONCEPTO.Cap3
                        Else
                            oCONCEPTO.Total = 0
                        End If
                    End If
                    oCONCEPTO.Exento = 0
                    ' Gravado copies the Total only when ClaseCon is exactly "NORMAL"
                    ' (case-sensitive, not trimmed); otherwise it is 0.
                    oCONCEPTO.Gravado = IIf(oCONCEPTO.ClaseCon = "NORMAL", oCONCEPTO.Total, 0)
                End If
            Next
        Catch ex As Exception
            ' An exception ends the loop, so the concepts after the failing one keep their old
            ' values.
            MessageBox.Show("fnAplicaPercepciones : " + ex.Message)
        End Try
    End Sub
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim idxReglamento As Integer = mCONCEPTO.Reglamento

            ' Only 80, 86 and 79 do anything. For example, Reglamento 86 with Total 500 and Exento
            ' 200 adds 300 to "PGR2".
            Select Case idxReglamento
                Case 80
                    mCONCEPTOS("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86
                    mCONCEPTOS("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79
                    mCONCEPTOS("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select
        Catch ex As Exception
            ' A missing "PGR" key lands here, and nothing is added.
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " + ex.Message)
        End Try

    End Sub

    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                              ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try

            Dim oCONCEPTO As CLS_CONCEPTO
            For Each oCONCEPTO In mCONCEPTOS
                ' Type "D" concepts are handled whatever their current Total is, unlike the "P"
                ' filter above.
                If oCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    If oCONCEPTO.Capturado Then

                        If oCONCEPTO.Cap1 <> 0 Then
                            oCONCEPTO.Total = oCONCEPTO.Cap1
                        ElseIf oCONCEPTO.Cap2 <> 0 Then
                            oCONCEPTO.Total = oCONCEPTO.Cap2
                        ElseIf oCONCEPTO.Cap3 <> 0 Then
                            oCONCEPTO.Total = oCONCEPTO.Cap3
                        Else
                            oCONCEPTO.Total = 0
                        End If
                    Else
                        ' Both AplicaSaldos and IsManejaSaldo must be true; otherwise an
                        ' uncaptured deduction keeps its existing Total.
                        If AplicaSaldos Then
                            If oCONCEPTO.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(oCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If

                    End If
                    ' This runs after any balance calculation, so whatever Exento or Gravado that
                    ' call set is overwritten with 0.
                    oCONCEPTO.Exento = 0
                    oCONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " + ex.Message)
        End Try
    End Sub

    Public Function fnUltimoAniversario(ByVal FechaIngreso As DateTime) As DateTime
        Dim mesAniv As Integer = FechaIngreso.Month
        Dim diaAniv As Integer = FechaIngreso.Day
        Dim fAniv2, fAniv As DateTime
        Dim auxFecha As String

        ' A 29 February start date becomes 28 February in a non-leap current year, so that the
        ' parse does not fail.
        If mesAniv = 2 And diaAniv = 29 Then
            'Verificamos si el año en curso es bisiesto.
            If Date.IsLeapYear(DateTime.Now.Year) = False Then
                auxFecha = diaAniv - 1 & "/" & mesAniv & "/" & DateTime.Now.Year.ToString
            Else
                auxFecha = diaAniv & "/" & mesAniv & "/" & DateTime.Now.Year.ToString
            End If
        Else
            auxFecha = diaAniv & "/" & mesAniv & "/" & DateTime.Now.Year.ToString
        End If

        'fAniv es el aniversario de este año.
        fAniv = DateTime.ParseExact(auxFecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)

        'calculamos dias de diferencia
        Dim dias As Integer
        ' A difference of 0 or less means today's date has not passed this year's anniversary, so
        ' the branch below builds last year's date.
        dias = DateDiff(DateInterval.Day, fAniv, DateTime.Now)

        'Si los dias son mayores a 0 el aniversario de este año ya pasó
        If dias > 0 Then
            fAniv2 = fAniv
        Else
            ' The same 29 February rule is applied to the previous year.
            If mesAniv = 2 And diaAniv = 29 Then
                'Verificamos si el año pasado fue bisiesto.
                If Date.IsLeapYear(DateTime.Now.Year - 1) = False Then
                    auxFecha = diaAniv - 1 & "/" & mesAniv & "/" & DateTime.Now.Year - 1
                Else
                    auxFecha = diaAniv & "/" & mesAniv & "/" & DateTime.Now.Year - 1
                End If
            Else
                auxFecha = diaAniv & "/" & mesAniv & "/" & DateTime.Now.Year - 1
            End If
            fAniv2 = DateTime.ParseExact(auxFecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If

        Return fAniv2
    End Function

End Class
