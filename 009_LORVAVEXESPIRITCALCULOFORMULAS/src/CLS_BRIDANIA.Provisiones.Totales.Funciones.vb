' Payroll calculation routines for one worker and period, each reading and writing the Total of
' named entries in the shared concepts collection instead of returning a value. Because they share
' that collection, order matters: c_NO_CALCULADO_INCAPACITADO fills DAUS before
' c_SAR_PROVISION_SAR_ reads it, and c_PERC_PERCEPCIONES_ and c_DEDU_DEDUCCIONES_ must run before
' c_CHEQ_NOMINA_ELECTRONICA2_ subtracts their totals. The fnAplica routines prepare perception and
' deduction totals from captured amounts or balances before those sums are taken. Every routine
' catches its own exceptions and shows them in a message box, so a failure leaves whatever totals
' were already written.
Option Strict Off
Imports LORVAVEX.ESPIRIT.FuncionesControlNomina
Imports LORVAVEX.ESPIRIT.CALCULO
Imports System.Math


Partial Public Class CLS_BRIDANIA
    Implements I_FORMULARIO


    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ''SAR
            Dim myCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim myTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim myPERIODO As CLS_PERIODO = mPERIODO
            ' Days in the calendar month of the period start, used only to detect a 31-day month.
            Dim LastDayMonth As Integer = DateTime.DaysInMonth(Year(myPERIODO.FechaInicial), Month(myPERIODO.FechaInicial))

            Dim c_ImporteSar As Double
            Dim c_dias_pl As Integer
            Dim dias As Integer = 0

            ' One extra day is paid when all five conditions hold at once: a 31-day month, a
            ' category starting with Q, a month-end period, a worker type starting with C and the
            ' PagoConfianza setting on.
            If LastDayMonth = 31 And Mid(myPERIODO.Categoria, 1, 1) = "Q" And myPERIODO.IsMesFin And Mid(myTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                dias = 1
            End If

            c_dias_pl = CInt(myCONCEPTO("DAUS").Total)

            ' Paid days minus absence days, times integrated salary, times 2%. For example, salary
            ' 500, 15 period days plus 1 extra day, and 2 absence days give 500 * 14 * 0.02 = 140.
            c_ImporteSar = mTRABAJADOR.SueldoIntegrado * ((myPERIODO.Dias + dias) - c_dias_pl) * 0.02

            myCONCEPTO("SAR").Total = c_ImporteSar


        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try

    End Function

    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim myCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim c_vac_pl As Integer
            c_vac_pl = CInt(IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0))
            ' Completed years of service, and the +1 makes the first year look up antiguedad 1.
            ' A hire in November with a period ending in January of the next year gives 0 + 1 = 1.
            Dim myDELTA As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' Looks up vacation days and premium percent for the worker type and seniority year;
            ' single quotes in the type are doubled so the filter string stays valid.
            Dim zRw() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & myDELTA & "'")

            Dim c_ImporteVacaPr As Double

            ' With no matching row the amount stays 0, so PROPV is overwritten with 0 rather than
            ' left unchanged.
            If zRw.Length > 0 Then
                Dim dias_vaca As Integer = zRw(0)("dias_vacaciones")
                Dim por_vac__pr As Double = zRw(0)("porcentaje_prima")
                ' The vacation share per day worked, times the days in DNOM, SEPD and DPEND, times
                ' daily salary, times the premium percent. For example, 12 vacation days, 15 days,
                ' salary 300 and 25% give 12/365 * 15 * 300 * 0.25 ≈ 36.99.
                c_ImporteVacaPr = (dias_vaca / 365) * (myCONCEPTO("DNOM").Total + myCONCEPTO("SEPD").Total + myCONCEPTO("DPEND").Total) * mTRABAJADOR.SueldoDiario * (por_vac__pr / 100)
            End If
            myCONCEPTO("PROPV").Total = c_ImporteVacaPr


        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try

    End Function
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CADENA As String
            ''OBTENER EL 2% DE TOTAS LAS PERCEPCIONES DEL TRABAJADOR
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0
            For Each ConceptoP As CLS_CONCEPTO In mCONCEPTOS
                ' The commas around the key stop it from matching part of a longer key in the
                ' list, so "PR," does not match "PRIM," and "1," does not match "51,".
                CADENA = ConceptoP.Clave.Trim & ","
                ' A concept counts toward the 2% base only if it is listed, is a perception, has a
                ' nonzero total and is marked to totalize; its total goes to B2%N and total times
                ' the configured rate to 2%SN.
                If (InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & CADENA) And (ConceptoP.TipoConcepto.Trim = "P") And (ConceptoP.Total <> 0) And (ConceptoP.Totaliza)) Then
                    mCONCEPTOS("2%SN").Total += ConceptoP.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += ConceptoP.Total
                End If

                ' The IETU base takes every listed concept, with no check on type, total or the
                ' totalize flag.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", ""), "," & CADENA) Then
                    mCONCEPTOS("BIETU").Total += ConceptoP.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try

    End Function

    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ''Total de Percepciones
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            ' Totals are reset before the loop, so running this again gives the same result
            ' instead of doubling.
            For Each ConceptoP As CLS_CONCEPTO In mCONCEPTOS
                If ConceptoP.TipoConcepto.Trim = "P" And ConceptoP.Totaliza Then
                    mCONCEPTOS("PERC").Total += ConceptoP.Total
                End If
                ' NOGR sums perceptions of class AJUSTE whether or not they totalize, so a concept
                ' can land in both PERC and NOGR.
                If ConceptoP.TipoConcepto.Trim = "P" And ConceptoP.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += ConceptoP.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try

    End Function

    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            mCONCEPTOS("DEDU").Total = 0
            For Each ConceptoD As CLS_CONCEPTO In mCONCEPTOS
                If ConceptoD.TipoConcepto.Trim = "D" And ConceptoD.Totaliza Then
                    mCONCEPTOS("DEDU").Total += ConceptoD.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try

    End Function

    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim myCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ImporteNeto As Double
            ' Reads PERC and DEDU as already computed; for example, perceptions 5000 and
            ' deductions 1200 give a net of 3800.
            ImporteNeto = myCONCEPTO("PERC").Total - myCONCEPTO("DEDU").Total

            myCONCEPTO("CHEQ").Total = 0
            myCONCEPTO("TOTA").Total = 0
            myCONCEPTO("TARJ").Total = 0

            ' The net goes to exactly one of TARJ, CHEQ or TOTA depending on the case-insensitive
            ' payment type; any other type leaves all three at 0.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                myCONCEPTO("TARJ").Total = ImporteNeto
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                myCONCEPTO("CHEQ").Total = ImporteNeto
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                myCONCEPTO("TOTA").Total = ImporteNeto
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try

    End Function
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo

            ' Card and cheque payments both clear CHEQ, and every other payment type clears TOTA;
            ' TARJ is not touched here.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try

    End Function

    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' Adds the taxable part, total minus exempt, to PGR1, PGR2 or PGR3 for rule codes 80,
            ' 86 and 79, and ignores any other code. The buckets only accumulate here, so they
            ' must be reset elsewhere between runs.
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


    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            Dim Concepto As CLS_CONCEPTO

            For Each Concepto In mCONCEPTOS
                ''DEPURAR CONCEPTOS CON IMPORTE <> 0
                If Concepto.TipoConcepto.Trim.ToUpper() = "P" And Concepto.Total = 0 Then
                    If Concepto.Capturado Then
                        ' A captured concept takes the first nonzero of Cap1, Cap2, Cap3 in that
                        ' order, or 0 when all three are zero.
                        If Concepto.Cap1 <> 0 Then
                            Concepto.Total = Concepto.Cap1
                        ElseIf Concepto.Cap2 <> 0 Then
                            Concepto.Total = Concepto.Cap2
                        ElseIf Concepto.Cap3 <> 0 Then
                            Concepto.Total = Concepto.Cap3
                        Else
                            Concepto.Total = 0
                        End If
                    End If

                    Concepto.Exento = 0
                    ' The whole amount is treated as taxable only when the class is exactly
                    ' NORMAL, with no trim or case folding; any other class gets 0 taxable.
                    Concepto.Gravado = IIf(Concepto.ClaseCon = "NORMAL", Concepto.Total, 0)

                End If

            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try

    End Sub

    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            Dim Concepto As CLS_CONCEPTO

            For Each Concepto In mCONCEPTOS
                ''DEPURAR CONCEPTOS CON IMPORTE <> 0
                If Concepto.TipoConcepto.Trim.ToUpper() = "D" Then
                    If Concepto.Capturado Then
                        If Concepto.Cap1 <> 0 Then
                            Concepto.Total = Concepto.Cap1
                        ElseIf Concepto.Cap2 <> 0 Then
                            Concepto.Total = Concepto.Cap2
                        ElseIf Concepto.Cap3 <> 0 Then
                            Concepto.Total = Concepto.Cap3
                        Else
                            Concepto.Total = 0
                        End If
                    Else
                        ' Uncaptured deductions are changed only when balances are applied and the
                        ' concept keeps a balance; the concept, balances and operation are then
                        ' passed to fnCALCULaSALDoCONCEPTo.
                        If AplicaSaldos Then
                            If Concepto.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(Concepto, mSALDOS, Operacion)
                            End If
                        End If
                    End If

                    ' Deductions always end with exempt and taxable amounts at 0.
                    Concepto.Exento = 0
                    Concepto.Gravado = 0
                End If

            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the most recent anniversary of the hire date that lies before today, using the
    ''' system clock rather than the period dates; the hire year itself is ignored.
    ''' </summary>
    Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim Aniv As String
        Dim Resultado As Date
        Dim Mes As Integer = FechaIngreso.Month
        Dim Dia As Integer = FechaIngreso.Day

        ' A 29 February hire date becomes 28 February in a non-leap year, since that day would not
        ' exist.
        If Mes = 2 And Dia = 29 Then 'ES BISIESTO
            If Not DateTime.IsLeapYear(Date.Now.Year) Then
                Aniv = CStr(Dia - 1) & "/" & CStr(Mes) & "/" & Date.Now.Year.ToString()

            Else
                Aniv = CStr(Dia) & "/" & CStr(Mes) & "/" & Date.Now.Year.ToString()
            End If

        Else
            Aniv = CStr(Dia) & "/" & CStr(Mes) & "/" & Date.Now.Year.ToString()
        End If

        ' The string is parsed as day/month/year whatever the current culture is.
        Resultado = Date.ParseExact(Aniv, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)

        ' DateDiff counts whole days elapsed, so an anniversary falling today gives 0 and the
        ' previous year's date is returned instead.
        If CInt(DateDiff(DateInterval.Day, Resultado, Date.Now)) > 0 Then
            fnUltimoAniversario = Resultado
        Else
            ' For example, a hire on 29 February checked on 10 January 2025 finds 28/2/2025 still
            ' ahead, then falls back to 2024, a leap year, and returns 29/2/2024.
            If Mes = 2 And Dia = 29 Then
                If Not DateTime.IsLeapYear(Date.Now.Year - 1) Then
                    Aniv = CStr(Dia - 1) & "/" & CStr(Mes) & "/" & CStr(Date.Now.Year - 1)
                Else
                    Aniv = CStr(Dia) & "/" & CStr(Mes) & "/" & CStr(Date.Now.Year - 1)
                End If

            Else
                Aniv = CStr(Dia) & "/" & CStr(Mes) & "/" & CStr(Date.Now.Year - 1)
            End If
            fnUltimoAniversario = Date.ParseExact(Aniv, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)

        End If
    End Function
End Class
