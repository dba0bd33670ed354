' Fills in totals for a collection of concepts and works out an anniversary date. Concepts typed
' "P" whose total is still zero take their first nonzero captured value, and become fully taxable
' when their class is "NORMAL". Concepts typed "D" take a captured value or, when balances apply,
' an amount from the balance routine, and carry no exempt or taxable part. A separate routine adds
' a concept's non-exempt amount into one of three accumulator concepts chosen by its regulation
' number. Each routine shows errors in a message box and does not rethrow them, so callers go on
' with whatever was set before the failure.
Option Strict Off
Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms
Imports LORVAVEX.INVERT.DATOS
Imports MINETRA_SQL.DATOS
Imports LORVAVEX.FORMULAS
Imports LORVAVEX.UTILIDADES.UTILERIAS

Partial Public Class CLS_DRATAVO
    Implements I_FORMULARIO


#Region " FUNCIONES  "


    Protected Sub fnAplicaPercepciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                       Operacion As String)

        Try

            Dim mCONCEPTO As CLS_CONCEPTO


            For Each mCONCEPTO In mCONCEPTOS

                ' Only "P" concepts whose total is still zero are touched, so a total set earlier
                ' is kept, and only these have Exento and Gravado reset.
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0 Then
                    If mCONCEPTO.Capturado Then
                        ' Captures are checked in the order Cap1, Cap2, Cap3, and the first
                        ' nonzero one wins: Cap1=0, Cap2=150, Cap3=90 gives Total 150. When
                        ' Capturado is false, Total stays 0.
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

                    mCONCEPTO.Exento = 0
                    ' Gravado gets the whole total only for class "NORMAL"; any other class ends
                    ' with both exempt and taxable at 0.
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)

                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try

    End Sub


    Protected Sub fnREGLAMENTO_IMPUESTOS(mCONCEPTO As CLS_CONCEPTO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The non-exempt part goes to PGR1 for 80, to PGR2 for 86 and to PGR3 for 79, and
            ' other values add nothing. For example, Total 1000, Exento 300 and Reglamento 86 add
            ' 700 to PGR2.
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86
                    mCONCEPTOS("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79
                    mCONCEPTOS("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select

        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub


    Protected Sub fnAplicaSaldoSyDeducciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                     AplicaSaldos As Boolean, Operacion As String)

        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then

                    ' Unlike perceptions, deductions are reworked whatever their current total. A
                    ' captured value takes priority, and the balance routine runs only for
                    ' uncaptured concepts that manage a balance when AplicaSaldos is true.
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
                    ElseIf AplicaSaldos Then
                        If mCONCEPTO.IsManejaSaldo Then fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                    End If

                    ' Deductions leave this branch with zero exempt and zero taxable amounts.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0

                End If

            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try


    End Sub

    Public Function fnUltimoAniversario(FechaIngreso As Date) As Date
        Dim mAniversario, mFecha As Date
        Dim sFecha As String
        Dim Mes As Integer = FechaIngreso.Month
        Dim Dia As Integer = FechaIngreso.Day

        ' A 29 February start date is moved to 28 February when the current year is not a leap
        ' year, so the built date exists.
        If (Mes = 2 And Dia = 29) AndAlso Not Date.IsLeapYear(Now.Year) Then
            sFecha = CStr(Dia - 1) & "/" & CStr(Mes) & "/" & Now.Year.ToString
        Else
            sFecha = CStr(Dia) & "/" & CStr(Mes) & "/" & Now.Year.ToString
        End If

        ' The string is built day first and is parsed explicitly as day/month/year.
        mFecha = Date.ParseExact(sFecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)

        ' When the day difference from this year's anniversary to now is positive, that date is
        ' the last anniversary. Otherwise the previous year's date is used: a 15/3 start checked
        ' on 10/3 returns 15/3 of last year.
        If CInt(DateDiff(DateInterval.Day, mFecha, Now)) > 0 Then
            mAniversario = mFecha
        Else
            ' The same 29 February adjustment is checked against the previous year.
            If (Mes = 2 And Dia = 29) AndAlso Not Date.IsLeapYear(Now.Year - 1) Then
                sFecha = CStr(Dia - 1) & "/" & CStr(Mes) & "/" & CStr(Now.Year - 1)
            Else
                sFecha = CStr(Dia) & "/" & CStr(Mes) & "/" & CStr(Now.Year - 1)
            End If
            mAniversario = Date.ParseExact(sFecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If

        Return mAniversario
    End Function

#End Region

End Class
