' Settles a worker's pay concepts: earning and deduction concepts get a final Total, Exento and
' Gravado, with optional balance handling for deductions. A separate routine adds a concept's
' taxable part to one of three bucket concepts, chosen by its regulation code, and another finds
' the most recent work anniversary. The two passes write their results onto each concept they
' visit in the collection. Each routine catches its own exceptions and shows them in a message box
' instead of rethrowing, so callers get no error signal.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_TORMEVIO : Implements I_FORMULARIO

#Region "RUTINAS COMUNES"

#Region "PERCEPCIONES"
    ''' <summary>
    ''' Only earning concepts ("P", ignoring case and spaces) whose Total is still 0 are touched, so
    ''' a concept with a nonzero Total keeps its Total, Exento and Gravado unchanged. For a captured
    ''' concept, the first nonzero of Cap1, Cap2 and Cap3 becomes Total: Cap1=0, Cap2=500, Cap3=300
    ''' gives 500.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Dim Concepto As CLS_CONCEPTO
        Try
            For Each Concepto In mCONCEPTOS
                If Concepto.TipoConcepto.Trim.ToUpper = "P" And Concepto.Total = 0 Then
                    If Concepto.Capturado Then
                        'verificar si la captura esta en resultado final o en alguno de los cap's
                        If Concepto.Cap1 <> 0 Then
                            Concepto.Total = Concepto.Cap1
                        Else
                            If Concepto.Cap2 <> 0 Then
                                Concepto.Total = Concepto.Cap2
                            Else
                                If Concepto.Cap3 <> 0 Then
                                    Concepto.Total = Concepto.Cap3
                                Else
                                    Concepto.Total = 0
                                End If
                            End If
                        End If
                    End If
                    '#### ACUMULACION FINAL ############################################################################
                    Concepto.Exento = 0
                    ' The whole Total counts as taxable only for class "NORMAL"; any other class
                    ' ends with both Exento and Gravado at 0.
                    Concepto.Gravado = IIf(Concepto.ClaseCon = "NORMAL", Concepto.Total, 0)
                    '####################################################################################################
                End If
            Next
        Catch ex As Exception
            ' An exception ends the loop, so concepts after the failing one are left unprocessed.
            MessageBox.Show("fnAplicaPercepciones : " + ex.Message)
        End Try
    End Sub
#End Region

#Region "DEDUCCIONES"
    ''' <summary>
    ''' Adds the taxable part (Total minus Exento) to the Total of the bucket concept picked by the
    ''' code: Reglamento 86, Total 1000 and Exento 200 add 800 to PGR2. Other codes change nothing,
    ''' and calling twice for the same concept adds twice.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'clave_ri corresponde con el valor de objeto_gasto del contabilidad, que debe tener el conceptos de deducciones o percepciones ejem. (ISTP DEDUCCION)
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 86
                    mCONCEPTOS.Item("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 79
                    mCONCEPTOS.Item("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the earnings pass, there is no Total=0 filter, so a captured deduction's Total is
    ''' overwritten on every run. A non-captured deduction keeps its Total unless the balance
    ''' routine changes it.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Dim Concepto As CLS_CONCEPTO
        Try
            For Each Concepto In mCONCEPTOS
                If Concepto.TipoConcepto.Trim.ToUpper = "D" Then
                    If Concepto.Capturado Then
                        'verificar si la captura esta en resultado final o en alguno de los cap's
                        If Concepto.Cap1 <> 0 Then
                            Concepto.Total = Concepto.Cap1
                        Else
                            If Concepto.Cap2 <> 0 Then
                                Concepto.Total = Concepto.Cap2
                            Else
                                If Concepto.Cap3 <> 0 Then
                                    Concepto.Total = Concepto.Cap3
                                Else
                                    Concepto.Total = 0
                                End If
                            End If
                        End If
                    Else
                        If AplicaSaldos Then
                            ' The balance is computed only for non-captured concepts and only when
                            ' both the caller's flag and the concept's flag are set, so a captured
                            ' amount always takes precedence over the balance.
                            If Concepto.IsManejaSaldo Then MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(Concepto, mSALDOS, Operacion)
                        End If
                    End If
                    '#### ACUMULACION FINAL ############################################################################
                    Concepto.Exento = 0
                    ' Deductions end with no exempt or taxable split.
                    Concepto.Gravado = 0
                    '####################################################################################################
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " + ex.Message)
        End Try
    End Sub
#End Region

    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim mFECHA As Date
        Dim mTexto As String
        Dim vTexto As String
        ' dDia holds the month and dMes the day, so the strings below are built day first to match
        ' the "d/M/yyyy" format.
        Dim dDia As Int32 = FechaIngreso.Month
        Dim dMes As Int32 = FechaIngreso.Day

        ' For a hire on February 29, a non-leap year uses February 28 so that ParseExact does not
        ' fail on a nonexistent date.
        If dDia = 2 And dMes = 29 Then
            If Not Date.IsLeapYear(Date.Now.Year) Then
                mTexto = CStr(dMes - 1) + "/" + CStr(dDia) + "/" + Date.Now.Year.ToString
            Else
                mTexto = CStr(dMes) + "/" + CStr(dDia) + "/" + Date.Now.Year.ToString
            End If
        Else
            mTexto = CStr(dMes) + "/" + CStr(dDia) + "/" + Date.Now.Year.ToString
        End If
        mFECHA = DateTime.ParseExact(mTexto, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        Dim Ultimo As Integer
        ' This is 0 on the anniversary itself, so that day falls to the else branch. For a hire on
        ' 15 March: today 1 June returns this year's 15 March, while today 10 March or 15 March
        ' returns last year's.
        Ultimo = DateDiff(DateInterval.Day, mFECHA, Date.Now)
        If Ultimo > 0 Then
            Return mFECHA
        Else
            ' Applies the same February 29 rule, checked against the previous year.
            If dDia = 2 And dMes = 29 Then
                If Not Date.IsLeapYear(Date.Now.Year - 1) Then
                    vTexto = CStr(dMes - 1) + "/" + CStr(dDia) + "/" + CStr(Date.Now.Year - 1)
                Else
                    vTexto = CStr(dMes) + "/" + CStr(dDia) + "/" + CStr(Date.Now.Year - 1)
                End If
            Else
                vTexto = CStr(dMes) + "/" + CStr(dDia) + "/" + CStr(Date.Now.Year - 1)
            End If
            Return DateTime.ParseExact(vTexto, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If
    End Function

#End Region


End Class
End Namespace
