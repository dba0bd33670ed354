' Payroll calculations for one worker and period that fill provision concepts (vacations, vacation
' premium, the 2% SAR amount), build the perception, deduction and 2% payroll bases, and split net
' pay into card, cheque or cash concepts. Each c_ method writes its result into the shared concept
' collection by key instead of returning a value, and reads totals that earlier steps left there,
' so the net-pay step needs PERC and DEDU already summed. Seniority-based day counts come from
' dbTIPOSINTEGRACION, and switches and concept lists come from gPARAMS02. Apart from
' fnUltimoAniversario, errors are caught and shown in a message box, which can leave the
' collection partly updated.
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_CONSTRUCTOR
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_GENERALES
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES


Partial Public Class CLS_CRYSTAL_TORTANOR_523
    Implements I_FORMULARIO

    ''' <summary>
    ''' Vacation provision: table days divided by 365, times the DNOM, SEPD and DPEND totals plus
    ''' the extra confianza day, times the daily wage. Example: 12 table days, DNOM 15, the others 0
    ''' and a daily wage of 300 give 12/365*15*300 ≈ 147.95. With no table row for this worker type
    ''' and seniority, PVAC is set to 0.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TOTAL_BASE As Double = 0
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim QS As Integer = IIf(Mid(PERIODO.Categoria, 1, 1) = "S", 1, 0)
            Dim DiasMes As Integer = Date.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
            Dim DiasMesconfianza As Integer = 0
            ' The extra day is granted only when all five conditions hold: the start month has 31
            ' days, the category starts with Q, the period closes the month, the worker type
            ' starts with C and the PagoConfianza switch is on. It then adds one day to the base.
            If DiasMes = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" _
             And PERIODO.IsMesFin And Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" _
             And gPARAMS02.PagoConfianza Then
                DiasMesconfianza = 1
            End If

            ' Completed years of service, and the +1 makes the first year 1.
            Dim annos As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' Only the first row matching worker type and seniority is read.
            Dim dr1() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & annos & "'")

            If dr1.Length > 0 Then
                Dim Dias_de_Aguinaldo As Integer = dr1(0).Item("dias_vacaciones")
                TOTAL_BASE = (Dias_de_Aguinaldo / 365) * (CONCEPTOS("DNOM").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DPEND").Total + DiasMesconfianza) * mTRABAJADOR.SueldoDiario
            End If
            CONCEPTOS("PVAC").Total = TOTAL_BASE

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes 2% of the integrated wage over the days paid: period days plus the confianza day
    ''' minus absence days. Example: an integrated wage of 400, 15 days, no extra day and 2 absences
    ''' give 400*13*0.02 = 104. No table lookup is involved, so SAR is written whenever no error
    ''' occurs.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim DiasMes As Integer = Date.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
            Dim DiasMesconfianza As Integer = 0
            ' Same five-condition extra day as in the vacation provision.
            If DiasMes = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" _
             And PERIODO.IsMesFin And Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" _
             And gPARAMS02.PagoConfianza Then
                DiasMesconfianza = 1
            End If
            ' The DAUS total is converted to a whole number because the variable is Integer.
            Dim DiasAusen As Integer = CONCEPTOS("DAUS").Total
            Dim Total_SAR_Propuesta As Double = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + DiasMesconfianza - DiasAusen) * 0.02
            CONCEPTOS("SAR").Total = Total_SAR_Propuesta
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Vacation premium provision: the same days/365 proportion as PVAC, but without the confianza
    ''' day, scaled by the table's porcentaje_prima. Example: 12 days, 15 days worked, a daily wage
    ''' of 300 and 25 percent give about 147.95*0.25 ≈ 36.99. No matching row leaves PROPV at 0.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TOTAL_BASE As Double = 0
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim QS As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0) 'PARA CONSIDERAR CATEGORIA 7x30 DIAS 1 SEMANALLA
            Dim annos As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim dr1() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & annos & "'")

            If dr1.Length > 0 Then
                Dim Dias_de_Aguinaldo As Integer = dr1(0).Item("dias_vacaciones")
                Dim PORCENTAJE_PRIMA As Double = dr1(0).Item("porcentaje_prima")
                TOTAL_BASE = (Dias_de_Aguinaldo / 365) * (CONCEPTOS("DNOM").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario * (PORCENTAJE_PRIMA / 100)
            End If
            CONCEPTOS("PROPV").Total = TOTAL_BASE
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds three bases from scratch: 2%SN (amount at the configured rate), B2%N (its base
    ''' before the rate) and BIETU. Zeroing them first keeps a recalculation from adding onto
    ''' earlier totals.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim concepto As CLS_CONCEPTO
            Dim claveConcepto As String

            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0

            For Each concepto In mCONCEPTOS

                ' The appended comma means a key matches only where a listed entry ends with it. A
                ' key that is just the start of a longer listed key is not picked up.
                claveConcepto = concepto.Clave.Trim & ","
                ' InStr's position is combined bitwise with the Boolean tests (True is -1), so the
                ' result is nonzero only when the key is found and all three conditions hold.
                If InStr(gPARAMS02.Conceptos2pSn, claveConcepto) And concepto.TipoConcepto.Trim = "P" And concepto.Total <> 0 And concepto.Totaliza = True Then
                    mCONCEPTOS("2%SN").Total += concepto.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += concepto.Total
                End If

                ' The IETU list is searched without the comma, so a listed key that contains this
                ' key as a substring also matches. Type and Totaliza are not checked here.
                If InStr(gPARAMS02.ConceptosIETU, concepto.Clave.Trim) <> 0 Then
                    mCONCEPTOS("BIETU").Total += concepto.Total
                End If

            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' PERC sums every perception flagged Totaliza, while NOGR sums perception adjustments
    ''' (ClaseCon AJUSTE) whether or not they totalize, so an adjustment can count in both. Both are
    ''' zeroed first so repeated runs don't accumulate.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Concepto As CLS_CONCEPTO

            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0

            For Each Concepto In mCONCEPTOS
                If Concepto.TipoConcepto.Trim = "P" And Concepto.Totaliza = True Then
                    mCONCEPTOS("PERC").Total += Concepto.Total
                End If

                If Concepto.TipoConcepto.Trim = "P" And Concepto.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += Concepto.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' DEDU is the sum of deductions flagged Totaliza. c_CHEQ_NOMINA_ELECTRONICA2_ reads it
    ''' together with PERC, so this must run before that step.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Concepto As CLS_CONCEPTO

            mCONCEPTOS("DEDU").Total = 0

            For Each Concepto In mCONCEPTOS
                If Not Concepto.TipoConcepto.Trim = "D" Then Continue For
                If Not Concepto.Totaliza = True Then Continue For
                mCONCEPTOS("DEDU").Total += Concepto.Total
            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Net pay is PERC minus DEDU, as left by the two summing methods.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim Total_Neto As Double = CONCEPTOs("PERC").Total - CONCEPTOs("DEDU").Total
            ' CreaSobreGiro is called and SGIRO refreshed only when there are deductions. With
            ' DEDU at 0, an earlier SGIRO stays until the captured check below. Example: PERC 5000
            ' and DEDU 5600 give a net of -600 and an SGIRO of 600.
            If CONCEPTOs("DEDU").Total <> 0 Then
                Call CLS_CONCEPTO.CreaSobreGiro(TRABAJADOR.Clave.Trim, PERIODO.SecuenciaActual, Total_Neto, PERIODO.Clave.Trim)

                If Total_Neto < 0 Then
                    Dim SG As Double = Total_Neto * -1
                    'muestra sueldo negativo
                    CONCEPTOs("SGIRO").Total = SG
                Else
                    CONCEPTOs("SGIRO").Total = 0
                End If
            End If

            ' A captured SGIRO replaces the computed one with Cap1. Neither value changes
            ' Total_Neto.
            If CONCEPTOs("SGIRO").Capturado = True Then
                CONCEPTOs("SGIRO").Total = CONCEPTOs("SGIRO").Cap1
            End If

            CONCEPTOs("CHEQ").Total = 0
            CONCEPTOs("TOTA").Total = 0
            CONCEPTOs("TARJ").Total = 0
            ' The net goes to exactly one payment concept, chosen by the trimmed, case-insensitive
            ' pay type. Any other type leaves all three at 0. A negative net is written as it is.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                CONCEPTOs("TARJ").Total = Total_Neto
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                CONCEPTOs("CHEQ").Total = Total_Neto
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                CONCEPTOs("TOTA").Total = Total_Neto
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Zeroes the three payment concepts so no net pay is assigned for this worker.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("CHEQ").Total = 0
            mCONCEPTOS("TOTA").Total = 0
            mCONCEPTOS("TARJ").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the taxable part (Total minus Exento) of one concept to PGR1, PGR2 or PGR3 by its
    ''' Reglamento code, and other codes add nothing. The targets are only added to, so zeroing them
    ''' before a pass is left to the caller.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Select Case mCONCEPTO.Reglamento

                Case 80 '"P"
                    mCONCEPTOS("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 86 '"V"
                    mCONCEPTOS("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 79 '"O"
                    mCONCEPTOS("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
            End Select

        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Fills perceptions that still have a zero total from captured amounts. Perceptions with a
    ''' nonzero total are skipped entirely, including their Exento and Gravado.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                        ByVal Operacion As String)
        Try
            Dim Concepto As CLS_CONCEPTO
            For Each Concepto In mCONCEPTOS
                If Not (Concepto.TipoConcepto.Trim.ToUpper = "P" And Concepto.Total = 0) Then
                    Continue For
                End If
                ' The first nonzero of Cap1, Cap2 and Cap3 wins: a captured Cap1 of 0 with a Cap2
                ' of 250 gives 250, and all zero gives 0. An uncaptured perception keeps its zero
                ' total.
                If Concepto.Capturado = True Then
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
                ' Only a ClaseCon of exactly NORMAL (untrimmed, case-sensitive) is taxed in full.
                ' Every other class gets Gravado 0, and all processed perceptions get Exento 0.
                Concepto.Gravado = IIf(Concepto.ClaseCon = "NORMAL", Concepto.Total, 0)
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sets each deduction's total from captured amounts, or from its balance when balances apply,
    ''' then clears Exento and Gravado for every deduction, whatever its total.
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
            Dim Concepto As CLS_CONCEPTO
            For Each Concepto In mCONCEPTOS
                If Concepto.TipoConcepto.Trim.ToUpper = "D" Then

                    ' Captured values take precedence over balances, using the same Cap1, Cap2,
                    ' Cap3 order as perceptions.
                    If Concepto.Capturado = True Then
                        If Concepto.Cap1 <> 0 Then
                            Concepto.Total = Concepto.Cap1
                        ElseIf Concepto.Cap2 <> 0 Then
                            Concepto.Total = Concepto.Cap2
                        ElseIf Concepto.Cap3 <> 0 Then
                            Concepto.Total = Concepto.Cap3
                        Else
                            Concepto.Total = 0
                        End If
                    ElseIf AplicaSaldos = True AndAlso Concepto.IsManejaSaldo Then
                        Call fnCALCULaSALDoCONCEPTo(Concepto, mSALDOS, Operacion)
                    End If

                    Concepto.Exento = 0
                    Concepto.Gravado = 0

                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the latest anniversary of the hire date that is at least one day before now, based
    ''' on Date.Now rather than a period date.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim FECHA As String
        ' mDIA holds the month and mMES the day, so the test below picks out a 29 February hire
        ' date.
        Dim mDIA As Integer = FechaIngreso.Month
        Dim mMES As Integer = FechaIngreso.Day
        If (mDIA = 2 And mMES = 29) Then
            ' In a non-leap year, the anniversary of a 29 February hire falls on 28 February.
            If Not Date.IsLeapYear(Date.Now.Year) Then
                FECHA = CStr(mMES - 1) & "/" & CStr(mDIA) & "/" & Date.Now.Year.ToString
            Else
                FECHA = CStr(mMES) & "/" & CStr(mDIA) & "/" & Date.Now.Year.ToString
            End If
        Else
            ' The text is built as day/month/year and parsed by Convert.ToDateTime under the
            ' current culture, which must read the day first.
            FECHA = CStr(mMES) & "/" & CStr(mDIA) & "/" & Date.Now.Year.ToString
        End If
        Dim Annio_Actual As Date = Convert.ToDateTime(FECHA)
        Dim DiasCorridos As Integer = DateDiff(DateInterval.Day, Annio_Actual, Date.Now)
        ' On the anniversary day itself the difference is 0, so last year's date is returned.
        ' Example: a hire on 15/3/2010 gives 15/3/2025 when today is 10/6/2025, and 15/3/2024 when
        ' today is 10/1/2025.
        If DiasCorridos > 0 Then
            fnUltimoAniversario = Annio_Actual
        Else
            If (mDIA = 2 And mMES = 29) Then
                ' The same leap-year rule is applied to the previous year.
                If Not Date.IsLeapYear(Date.Now.Year - 1) Then
                    FECHA = CStr(mMES - 1) & "/" & CStr(mDIA) & "/" & CStr(Date.Now.Year - 1)
                Else
                    FECHA = CStr(mMES) & "/" & CStr(mDIA) & "/" & CStr(Date.Now.Year - 1)
                End If
            Else
                FECHA = CStr(mMES) & "/" & CStr(mDIA) & "/" & CStr(Date.Now.Year - 1)
            End If
            fnUltimoAniversario = Convert.ToDateTime(FECHA)
        End If
    End Function

End Class
