' Fills in amounts on the concept objects of a collection in place: perception ("P") and deduction
' ("D") concepts get a Total, and their Exento and Gravado split. Captured concepts take their
' Total from the first nonzero of Cap1, Cap2 and Cap3. Uncaptured deductions can instead be handed
' to fnCALCULaSALDoCONCEPTo when balances apply. fnREGLAMENTO_IMPUESTOS adds a concept's
' non-exempt part into the PGR1, PGR2 or PGR3 concept according to its Reglamento code.
' fnUltimoAniversario returns the most recent past anniversary of a date.
Partial Public Class CLS_CRYSTAL_LANRANIA
    Implements I_FORMULARIO

#Region "FUNCIONES PRIVADAS DE DETERMINACION"
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                     ByVal Operacion As String)
        Dim mCONCEPTO As CLS_CONCEPTO
        ' If any concept throws, a message box is shown and the loop ends there; concepts already
        ' handled keep their new values.
        Try
            For Each mCONCEPTO In mCONCEPTOS
                With mCONCEPTO
                    ' Only "P" concepts whose Total is still zero are touched, so a Total set
                    ' before this call is kept. `And` evaluates both sides.
                    If .TipoConcepto.Trim.ToUpper = "P" And .Total = 0 Then
                        ' A captured concept takes the first nonzero capture, e.g. Cap1 0, Cap2
                        ' 250, Cap3 90 gives Total 250. An uncaptured one keeps Total 0.
                        If .Capturado Then
                            If .Cap1 <> 0 Then
                                .Total = .Cap1
                            ElseIf .Cap2 <> 0 Then
                                .Total = .Cap2
                            ElseIf .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                        .Exento = 0
                        ' Only a ClaseCon of exactly "NORMAL" is taxed in full. Any other class
                        ' gets Gravado 0 while Total stays, so Exento plus Gravado can be below
                        ' Total.
                        .Gravado = CDbl(IIf(.ClaseCon = "NORMAL", .Total, 0))
                    End If
                End With
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' Codes other than 80, 86 and 79 change nothing. For example, Total 500 and Exento 200
            ' under code 80 adds 300 to PGR1.
            Select Case mCONCEPTO.Reglamento
                Case 80 ' Prestaciones exentas de I.S.R
                    mCONCEPTOS("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86 'Prestaciones exentas de I.S.R
                    mCONCEPTOS("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79 'Prestaciones gravado y exentas de I.S.R.
                    mCONCEPTOS("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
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
            For Each mCONCEPTO In mCONCEPTOS
                With mCONCEPTO
                    ' There is no Total check here, unlike for perceptions, so each call
                    ' recomputes captured deductions from their Cap fields.
                    If .TipoConcepto.Trim.ToUpper = "D" Then
                        If .Capturado Then
                            If .Cap1 <> 0 Then
                                .Total = .Cap1
                            ElseIf .Cap2 <> 0 Then
                                .Total = .Cap2
                            ElseIf .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        Else
                            ' The balance routine runs only for uncaptured concepts, and only when
                            ' both AplicaSaldos and IsManejaSaldo are true.
                            If AplicaSaldos Then
                                If .IsManejaSaldo Then
                                    fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                                End If
                            End If
                        End If
                        ' Deductions always end with Exento and Gravado at zero.
                        .Exento = 0
                        .Gravado = 0
                    End If
                End With
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date 'FECHA SALIENTE
        Dim Fs As Date
        Dim S As String
        Dim M As Integer
        Dim D As Integer
        M = FechaIngreso.Month
        D = FechaIngreso.Day
        ' A 29 February start maps to 28 February in non-leap years, since that date would not
        ' parse.
        If M = 2 And D = 29 AndAlso Not Date.IsLeapYear(Now.Year) Then
            S = CType(D - 1, String) & "/" & M & "/" & Now.Year.ToString
        Else
            S = D & "/" & M & "/" & Now.Year.ToString
        End If
        ' The string is built as day/month/year and parsed with the invariant culture, so the
        ' result does not depend on the machine's date settings.
        Fs = DateTime.ParseExact(S, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        ' The year's anniversary is used only once at least one whole day has passed since it. If
        ' it falls today or later, the previous year's date is returned; e.g. start 15/3 and now
        ' 10/1/2024 gives 15/3/2023.
        If CInt(DateDiff(DateInterval.Day, Fs, Now)) > 0 Then
            Return Fs
        Else
            If M = 2 And D = 29 AndAlso Not Date.IsLeapYear((Now.Year - 1)) Then
                S = CType(D - 1, String) & "/" & M & "/" & (Now.Year - 1)
            Else
                S = D & "/" & M & "/" & (Now.Year - 1)
            End If
            Fs = DateTime.ParseExact(S, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
            Return Fs
        End If
    End Function
#End Region

End Class
