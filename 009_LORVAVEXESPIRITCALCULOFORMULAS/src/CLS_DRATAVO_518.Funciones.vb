' Fills in the totals of perception ("P") and deduction ("D") concepts in a concept collection,
' moves the taxable part of some concepts into the "PGR1" to "PGR3" accumulator concepts, and
' finds the most recent anniversary of a date. Both concept routines change the concept objects in
' place, so later steps see the new Total, Exento and Gravado values. Any exception stops the rest
' of the loop and is shown in a message box rather than passed to the caller.
Imports LORVAVEX.ESPIRIT.CALCULO.MODULO
Imports System.Math
Partial Public Class CLS_DRATAVO_518
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets Total, Exento and Gravado for perception concepts; the worker, period, annual, balance,
    ''' overtime and operation parameters are not read here.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                         ByVal Operacion As String
                                        )
        Try
            Dim mConcepto As CLS_CONCEPTO

            For Each mConcepto In mCONCEPTOS
                ' A concept that already has a nonzero Total is skipped, so values set by earlier
                ' steps are never overwritten.
                If mConcepto.TipoConcepto.Trim.ToUpper = "P" And mConcepto.Total = 0 Then
                    ' The first nonzero of Cap1, Cap2 and Cap3 wins. For example, Cap1 = 0 and
                    ' Cap2 = 150 give Total = 150; if all three are zero, Total becomes 0.
                    If mConcepto.Capturado = True Then
                        If mConcepto.Cap1 <> 0 Then
                            mConcepto.Total = mConcepto.Cap1
                        ElseIf mConcepto.Cap2 <> 0 Then
                            mConcepto.Total = mConcepto.Cap2
                        ElseIf mConcepto.Cap3 <> 0 Then
                            mConcepto.Total = mConcepto.Cap3
                        Else
                            mConcepto.Total = 0
                        End If
                    End If
                    mConcepto.Exento = 0

                    ' Only the class "NORMAL" counts the whole Total as taxable; any other class
                    ' gets Gravado = 0. The comparison is not trimmed or upper-cased.
                    mConcepto.Gravado = IIf(mConcepto.ClaseCon = "NORMAL", mConcepto.Total, 0)
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds a concept's non-exempt amount to one accumulator chosen by its Reglamento code. For
    ''' example, Total 1000 with Exento 200 and Reglamento 86 adds 800 to "PGR2".
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Codes other than 80, 86 and 79 add nothing. If an accumulator key is missing from
            ' the collection, the exception is caught and shown.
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


    ''' <summary>
    ''' Unlike perceptions, every "D" concept is processed, even one that already has a Total.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                         ByVal AplicaSaldos As Boolean,
                                         ByVal Operacion As String
                                          )
        Try
            Dim mConcepto As CLS_CONCEPTO

            For Each mConcepto In mCONCEPTOS
                If mConcepto.TipoConcepto.Trim.ToUpper = "D" Then
                    ' Captured values take priority; a balance is worked out only for uncaptured
                    ' concepts when AplicaSaldos is set and the concept keeps a balance.
                    If mConcepto.Capturado = True Then
                        If mConcepto.Cap1 <> 0 Then
                            mConcepto.Total = mConcepto.Cap1
                        ElseIf mConcepto.Cap2 <> 0 Then
                            mConcepto.Total = mConcepto.Cap2
                        ElseIf mConcepto.Cap3 <> 0 Then
                            mConcepto.Total = mConcepto.Cap3
                        Else
                            mConcepto.Total = 0
                        End If

                    ElseIf AplicaSaldos = True AndAlso mConcepto.IsManejaSaldo = True Then
                        ' The balance is computed from mSALDOS and Operacion; any Total it sets
                        ' stays in place.
                        fnCALCULaSALDoCONCEPTo(mConcepto, mSALDOS, Operacion)

                    End If
                    ' Deductions are never split into exempt and taxable parts.
                    mConcepto.Exento = 0
                    mConcepto.Gravado = 0
                End If
            Next


        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns this year's anniversary of FechaIngreso if that date is already past, otherwise last
    ''' year's. On the anniversary day itself the day difference is 0, so last year's date is
    ''' returned.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim MyAniversario As Date
        Dim MyBirthDate As String
        Dim MyMonth As Integer = FechaIngreso.Month
        Dim MyDay As Integer = FechaIngreso.Day
        ' A 29 February start uses 28 February in non-leap years. For example, a start of
        ' 29/2/2016 gives 28/2/2025.
        If MyMonth = 2 And MyDay = 29 Then
            If Date.IsLeapYear(Date.Now.Year) = False Then
                MyBirthDate = CStr(MyDay - 1) & "/" & CStr(MyMonth) & "/" & Date.Now.Year.ToString
            Else
                MyBirthDate = CStr(MyDay) & "/" & CStr(MyMonth) & "/" & Date.Now.Year.ToString
            End If
        Else
            MyBirthDate = CStr(MyDay) & "/" & CStr(MyMonth) & "/" & Date.Now.Year.ToString
        End If

        ' The string is read with an explicit day/month/year format, so the current culture's
        ' date order does not matter.
        Dim dt2 As Date = Date.ParseExact(MyBirthDate, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        If CInt(DateDiff(DateInterval.Day, dt2, Date.Now)) > 0 Then
            MyAniversario = dt2
        Else
            ' The same leap-year rule is applied to the previous year.
            If MyMonth = 2 And MyDay = 29 Then
                If Date.IsLeapYear(Date.Now.Year - 1) = False Then
                    MyBirthDate = CStr(MyDay - 1) & "/" & CStr(MyMonth) & "/" & CStr(Date.Now.Year - 1)
                Else
                    MyBirthDate = CStr(MyDay) & "/" & CStr(MyMonth) & "/" & CStr(Date.Now.Year - 1)
                End If
            Else
                MyBirthDate = CStr(MyDay) & "/" & CStr(MyMonth) & "/" & CStr(Date.Now.Year - 1)
            End If
            MyAniversario = Date.ParseExact(MyBirthDate, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If
        Return MyAniversario
    End Function

End Class
