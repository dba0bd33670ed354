' Fills in payroll concept amounts for one worker during a calculation run. The perception,
' concept and deduction passes each walk the concept collection. Each takes a captured amount as
' the total, using the first nonzero of Cap1, Cap2 and Cap3, and then resets the exempt and taxed
' parts. c_SOBRESUELDO derives the SOBRE concept from a remanente lookup and the day concepts, and
' fnREGLAMENTO_IMPUESTOS adds a concept's taxable part into the PGR1 to PGR3 accumulators. The
' methods change the concepts in place. Every method except fnUltimoAniversario shows exceptions
' in a message box and does not rethrow them, so a failure mid-loop can leave the collection
' partly updated.
Imports System.Math
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_TORLERA
    Implements I_FORMULARIO

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' InStr returns a 1-based position, so any nonzero result counts as a match. A trimmed
            ' key therefore matches even when it only occurs inside a longer key in the
            ' ConceptosIETU text.
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) Then

                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

    Public Function c_SOBRESUELDO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim m_TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim m_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Only the first row's REMANENTE column is read. A missing or empty table leaves SOBRE
            ' untouched, while a DBNull value makes remanente zero and so sets SOBRE to zero.
            Dim Table As DataTable = CLS_CALCULO.AfectaRemanenteExtras(m_TRABAJADOR.ClaveCompania.Trim, m_TRABAJADOR.Clave.Trim, 0, "T")

            Dim Remanente As Double = 0.0
            Dim dias_sueldo As Double = 0.0
            If Table IsNot Nothing AndAlso Table.Rows.Count > 0 Then
                If Not IsDBNull(Table.Rows(0).Item("REMANENTE")) Then
                    Remanente = Table.Rows(0).Item("REMANENTE")
                End If
                ' Paid days are DVIG plus SEPD plus DVAC minus DAUS, read from totals already in
                ' the collection, so those concepts must be calculated before this runs.
                dias_sueldo = m_CONCEPTOS("DVIG").Total + m_CONCEPTOS("SEPD").Total + m_CONCEPTOS("DVAC").Total - m_CONCEPTOS("DAUS").Total
                'calcula sobre_sueldo
                m_CONCEPTOS("SOBRE").Cap1 = (Remanente / 7) * dias_sueldo

                ' Remanente is spread as a seven-day amount over the paid days. A remanente of 700
                ' with 6 paid days gives Cap1 = 100 × 6 = 600, which also becomes Total.
                m_CONCEPTOS("SOBRE").Total = m_CONCEPTOS("SOBRE").Cap1
            End If
        Catch ex As Exception
            ' Any exception from the lookup or the collection is shown to the user and swallowed,
            ' and the caller carries on with whatever was already set.
            MessageBox.Show("c_SOBRESUELDO() : " & ex.Message)
        End Try
    End Function

    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try

            For Each Concepto As CLS_CONCEPTO In mCONCEPTOS
                ' Only type P concepts whose Total is still zero are touched, so totals set
                ' earlier by formulas are kept. For a captured concept with Cap1 0, Cap2 150 and
                ' Cap3 200, the Total becomes 150.
                If Concepto.TipoConcepto.Trim.ToUpper = "P" And Concepto.Total = 0.0 Then
                    If Concepto.Capturado Then
                        If Concepto.Cap1 <> 0.0 Then
                            Concepto.Total = Concepto.Cap1
                        ElseIf Concepto.Cap2 <> 0.0 Then
                            Concepto.Total = Concepto.Cap2
                        ElseIf Concepto.Cap3 <> 0.0 Then
                            Concepto.Total = Concepto.Cap3
                        Else
                            Concepto.Total = 0.0
                        End If
                    End If
                    Concepto.Exento = 0.0
                    ' The whole total is taxed when the class is NORMAL, and any other class
                    ' leaves Gravado at zero. Exento is cleared either way, so an exemption set
                    ' before this pass is lost for these concepts.
                    Concepto.Gravado = IIf(Concepto.ClaseCon = "NORMAL", Concepto.Total, 0)
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    Protected Sub fnAplicaConceptos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try

            For Each Concepto As CLS_CONCEPTO In mCONCEPTOS
                ' This uses the same capture precedence as the perception pass, but only for
                ' captured type C concepts with a zero total. Both exempt and taxed parts are
                ' cleared, so these concepts add nothing taxable here.
                If Concepto.TipoConcepto.Trim.ToUpper = "C" And Concepto.Total = 0.0 And Concepto.Capturado Then
                    If Concepto.Capturado Then
                        If Concepto.Cap1 <> 0.0 Then
                            Concepto.Total = Concepto.Cap1
                        ElseIf Concepto.Cap2 <> 0.0 Then
                            Concepto.Total = Concepto.Cap2
                        ElseIf Concepto.Cap3 <> 0.0 Then
                            Concepto.Total = Concepto.Cap3
                        Else
                            Concepto.Total = 0.0
                        End If
                    End If

                    Concepto.Exento = 0.0
                    Concepto.Gravado = 0.0
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaConceptos : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' For rule codes 80, 86 and 79, the non-exempt part is added into PGR1, PGR2 or PGR3, and
    ''' other codes do nothing. For example, Total 1000 with Exento 200 adds 800. Because it
    ''' accumulates with +=, the PGR totals must start at zero and each concept should be passed
    ''' once per run, or it is counted twice.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80 'PAGO PREVIO AL GOBIERNO (FITR 50)
                    '...Acumulado para al PGR1 - Pago Previo al Gobierno
                    mCONCEPTOS("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 86 'IMPUESTO SOBRE NOMINA (FITR 50)
                    '...Acumulado para al PGR2 - Impuesto s/ Nomina
                    mCONCEPTOS("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 79 'ISR 3% SERVICIOS RECIBIDOS EN EL ESTADO (FITR 50)
                    '...Acumulado para al PGR3 - Impuesto Servicios Recibidos en el Estado
                    mCONCEPTOS("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            For Each Concepto As CLS_CONCEPTO In mCONCEPTOS
                ' Unlike the P and C passes, every type D concept is processed whatever its
                ' current Total. A captured value, or zero when all three captures are zero,
                ' overwrites any earlier total.
                If Concepto.TipoConcepto.Trim.ToUpper = "D" Then
                    If Concepto.Capturado Then
                        If Concepto.Cap1 <> 0.0 Then
                            Concepto.Total = Concepto.Cap1
                        ElseIf Concepto.Cap2 <> 0.0 Then
                            Concepto.Total = Concepto.Cap2
                        ElseIf Concepto.Cap3 <> 0.0 Then
                            Concepto.Total = Concepto.Cap3
                        Else
                            Concepto.Total = 0.0
                        End If
                    Else
                        ' Uncaptured deductions go to fnCALCULaSALDoCONCEPTo only when balances
                        ' are requested and the concept carries one; otherwise their Total is left
                        ' as it was.
                        If AplicaSaldos AndAlso Concepto.IsManejaSaldo Then
                            fnCALCULaSALDoCONCEPTo(Concepto, mSALDOS, Operacion)
                        End If
                    End If

                    Concepto.Exento = 0.0
                    Concepto.Gravado = 0.0

                End If
            Next


        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the latest anniversary of the entry date that is not after today, taken from this
    ''' year or else the year before. When the entry day falls later in the year than today, the
    ''' result is in the previous year.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim FechaUltimo As Date
        Dim Buscar As String

        Dim mMES As Integer = FechaIngreso.Month
        Dim mDIA As Integer = FechaIngreso.Day
        'Si es el año actual
        If mMES = 2 And mDIA = 29 Then
            ' In a non-leap year a 29 February entry uses day 28, so the built text still parses
            ' as a real date.
            If Not Date.IsLeapYear(Date.Now.Year) Then
                Buscar = (mDIA - 1).ToString & "/" & mMES & "/" & Date.Now.Year.ToString
            Else
                Buscar = mDIA & "/" & mMES & "/" & Date.Now.Year.ToString
            End If
        Else
            Buscar = mDIA & "/" & mMES & "/" & Date.Now.Year.ToString
        End If

        ' The text is built as day/month/year and read as d/M/yyyy, whatever the culture.
        FechaUltimo = DateTime.ParseExact(Buscar, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        ' DateDiff counts day boundaries: this year's anniversary counts as reached from the
        ' anniversary day itself; before it, the previous year's date is returned.
        If DateDiff(DateInterval.Day, FechaUltimo, Date.Now) >= 0 Then
            fnUltimoAniversario = FechaUltimo
        Else
            If mMES = 2 And mDIA = 29 Then
                ' The previous year gets its own leap check, because it can differ from the
                ' current year's.
                If Not Date.IsLeapYear(Date.Now.Year - 1) Then
                    Buscar = (mDIA - 1).ToString & "/" & mMES & "/" & (Date.Now.Year - 1).ToString
                Else
                    Buscar = mDIA & "/" & mMES & "/" & (Date.Now.Year - 1).ToString
                End If
            Else
                Buscar = mDIA & "/" & mMES & "/" & (Date.Now.Year - 1).ToString
            End If
            fnUltimoAniversario = DateTime.ParseExact(Buscar, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If
    End Function

End Class
