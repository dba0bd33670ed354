' Payroll formulas that compute provisions, percentage bases and the net totals for one worker in
' one period. Each c_ function takes the worker, the period and the concept collection, and writes
' its results into the Total of named concepts; its returned result is never assigned, so it
' returns Nothing. The concept collection is the shared state, so order matters: DNOM, SEPD and
' DPEND must be set before the vacation provisions, and PERC and DEDU before
' c_CHEQ_NOMINA_ELECTRONICA2_. Rates come from the shared gPARAMS02 settings and the
' dbTIPOSINTEGRACION table. Any exception is shown in a message box, which can leave totals partly
' updated.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports MinetraLogic.MOD_FUNCIONES
Imports MinetraLogic.MOD_TABLAS
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_CYVEVIK
    Implements I_FORMULARIO

#Region "PRESTACIONES NOMINA"


    '""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""
    '
    '""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""""
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '"PVAC"
        Dim result As Object
        Dim RegistrosTIPOSINTEGRACION() As DataRow
        Dim IMPORTE As Double
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim PERIODO As CLS_PERIODO = mPERIODO
        Try
            Dim inPeriodoCatorcenal As Integer = IIf(Mid(PERIODO.Categoria, 1, 1) = "S", 1, 0)
            ' DiasMes is the length of the month in which the period starts. A period starting in
            ' January gives 31.
            Dim DiasMes As Integer = Date.DaysInMonth(Microsoft.VisualBasic.Year(PERIODO.FechaInicial), Microsoft.VisualBasic.Month(PERIODO.FechaInicial))
            Dim DiasMesSFin As Integer = 0
            ' Adds one payable day only when all of these hold: the month has 31 days, the period
            ' category starts with "Q", the period closes the month, the worker type starts with
            ' "C", and PagoConfianza is on. The 31st is then paid on top of the period's days.
            If DiasMes = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" And PERIODO.IsMesFin And Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then DiasMesSFin = 1

            Dim AntigueadAnios As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' Completed years up to the period end, plus one, give the year being worked. Someone
            ' hired in December with a period ending the next January is in year 1. The value is
            ' matched against antiguedad as a quoted string.
            RegistrosTIPOSINTEGRACION = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & AntigueadAnios & "'")

            ' With no row for this worker type and year of service, IMPORTE keeps its default of
            ' 0, and PVAC is still overwritten with 0 below.
            If RegistrosTIPOSINTEGRACION.Length > 0 Then
                ' Accrues the yearly vacation days pro rata over the days paid. With 12 vacation
                ' days, 15 DNOM days plus the extra day (16) and a daily wage of 500, the result
                ' is 12/365 × 16 × 500 ≈ 263.01.
                IMPORTE = (CInt(RegistrosTIPOSINTEGRACION(0)("dias_vacaciones")) / 365) * (CONCEPTOS.Item("DNOM").Total + CONCEPTOS.Item("SEPD").Total + CONCEPTOS.Item("DPEND").Total + DiasMesSFin) * mTRABAJADOR.SueldoDiario
            End If
            CONCEPTOS.Item("PVAC").Total = IMPORTE
        Catch ex As Exception
            ' If the exception happens before the assignment above, PVAC keeps whatever value it
            ' had before.
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
        Return result
    End Function

    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '"SAR" 
        Dim result As Object
        Try
            Dim IMPORTE As Double
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim DiasMes As Integer = Date.DaysInMonth(Microsoft.VisualBasic.Year(PERIODO.FechaInicial), Microsoft.VisualBasic.Month(PERIODO.FechaInicial))
            Dim DiasMesSFin As Integer = 0
            If DiasMes = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" And PERIODO.IsMesFin And Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then DiasMesSFin = 1
            ' The absence total from DAUS is converted implicitly to Integer, so a fractional day
            ' count is rounded rather than truncated.
            Dim DFALTAS As Integer = CONCEPTOS.Item("DAUS").Total

            ' For a 15-day period with the extra 31st day and 2 absences, dias is 15 + 1 − 2 = 14.
            Dim dias As Integer = PERIODO.Dias + DiasMesSFin - DFALTAS

            ' Takes 2% of integrated pay for the days worked. With SueldoIntegrado 600 and 14
            ' days, 600 × 14 × 0.02 = 168.
            IMPORTE = mTRABAJADOR.SueldoIntegrado * dias * 0.02

            CONCEPTOS.Item("SAR").Total = IMPORTE
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
        Return result
    End Function

    '"PROPV" 
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim result As Object
        Dim RegistrosTIPOSINTEGRACION() As DataRow
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim IMPORTE As Double
        Try
            Dim inPeriodoCatorcenal As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0)

            ' Uses the same year-of-service lookup as the vacation provision, so both read the
            ' same dbTIPOSINTEGRACION row.
            Dim AntigueadAnios As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            RegistrosTIPOSINTEGRACION = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & AntigueadAnios & "'")
            If RegistrosTIPOSINTEGRACION.Length > 0 Then
                Dim DiasVacaciones As Integer = RegistrosTIPOSINTEGRACION(0)("dias_vacaciones")
                Dim PorcPrima As Double = RegistrosTIPOSINTEGRACION(0)("porcentaje_prima")
                ' The vacation-premium accrual applies porcentaje_prima to the vacation accrual,
                ' but without the extra 31st day. With 12 days, 15 days paid, a wage of 500 and
                ' 25%, the result is 12/365 × 15 × 500 × 0.25 ≈ 61.64.
                IMPORTE = (DiasVacaciones / 365) * (CONCEPTOS.Item("DNOM").Total + CONCEPTOS.Item("SEPD").Total + CONCEPTOS.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (PorcPrima / 100)
            Else
                IMPORTE = 0
            End If
            CONCEPTOS.Item("PROPV").Total = IMPORTE
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
        Return result
    End Function
    '"2%SN"
    '"B2%N"
    '"BIETU"

    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim result As Object
        Dim CONCEPTO As CLS_CONCEPTO
        Dim Conceptos As String
        Try
            ' The three totals are cleared before the loop because the loop only adds to them.
            ' Without this, a repeated run would double them.
            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0
            For Each CONCEPTO In mCONCEPTOS
                ' The trailing comma means a key matches only where it is followed by a comma in
                ' Conceptos2pSn. For example, "SUE," does not match inside "SUEL,".
                Conceptos = CONCEPTO.Clave.Trim & ","
                '"2%SN"
                '"B2%N"
                If _
                                       InStr(gPARAMS02.Conceptos2pSn, Conceptos) _
                                       And CONCEPTO.TipoConcepto.Trim = "P" _
                                       And CONCEPTO.Total <> 0 _
                                       And CONCEPTO.Totaliza _
                                       Then
                    ' InStr returns a position and And is applied bitwise here. A found key
                    ' (nonzero position) combined with True (−1) keeps its nonzero value, and any
                    ' False makes the result 0. Only listed, totalizing perceptions with a nonzero
                    ' amount count. A total of 10000 with a factor of 0.02 adds 200 to 2%SN and
                    ' 10000 to B2%N.
                    mCONCEPTOS.Item("2%SN").Total += (CONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina)
                    mCONCEPTOS.Item("B2%N").Total += CONCEPTO.Total
                End If
                '"BIETU"
                If InStr(gPARAMS02.ConceptosIETU, CONCEPTO.Clave.Trim) <> 0 Then
                    mCONCEPTOS.Item("BIETU").Total += CONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
        Return result
    End Function

#End Region

#Region "TOTALES"

    '/////////////////////////////////////////////////////////////////
    '"PERC"
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim result As Object
        Dim CONCEPTO As CLS_CONCEPTO
        Try
            ' PERC and NOGR are reset before summing so the loop starts from zero on each call.
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0
            For Each CONCEPTO In mCONCEPTOS
                If CONCEPTO.TipoConcepto.Trim = "P" And CONCEPTO.Totaliza Then
                    mCONCEPTOS.Item("PERC").Total += CONCEPTO.Total
                End If

                ' NOGR collects perceptions of class AJUSTE whether or not they are flagged
                ' Totaliza, so an adjustment can count in both PERC and NOGR.
                If CONCEPTO.TipoConcepto.Trim = "P" And CONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS.Item("NOGR").Total += CONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
        Return result
    End Function

#End Region
#Region "DEDUCCIONES"

    '/////////////////////////////////////////////////////////////////
    '"DEDU"
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim result As Object
        Dim CONCEPTO As CLS_CONCEPTO
        Try
            ' Only deductions flagged Totaliza are added, so a deduction without that flag never
            ' reduces the net amount in c_CHEQ_NOMINA_ELECTRONICA2_.
            mCONCEPTOS.Item("DEDU").Total = 0
            For Each CONCEPTO In mCONCEPTOS
                If CONCEPTO.TipoConcepto.Trim = "D" And CONCEPTO.Totaliza Then
                    mCONCEPTOS.Item("DEDU").Total += CONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
        Return result
    End Function

#Region "CHEQUE"

    '"CHEQ"
    ';"SGIRO"
    '"TARJ"
    '"TOTA"
    'Conceptos Nuevos para Nomina Electronica SAT
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim result As Object
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim PERIODO As CLS_PERIODO = mPERIODO
        Try
            Dim TotAFP As Double

            ' The net amount relies on PERC and DEDU having been computed in this run. Otherwise
            ' it uses stale totals.
            TotAFP = CONCEPTOS.Item("PERC").Total - CONCEPTOS.Item("DEDU").Total

            'Actualizar tabla SOBRE_GIRO
            If CONCEPTOS.Item("DEDU").Total <> 0 Then
                Call CLS_CONCEPTO.CreaSobreGiro(TRABAJADOR.Clave.Trim, PERIODO.SecuenciaActual, TotAFP, PERIODO.Clave.Trim)
                If TotAFP < 0 Then
                    Dim SobreGiroTotal As Double = TotAFP * -1
                    CONCEPTOS.Item("SGIRO").Total = SobreGiroTotal
                Else
                    CONCEPTOS.Item("SGIRO").Total = 0
                End If
            End If
            ' A captured SGIRO value always replaces the computed one.
            If CONCEPTOS.Item("SGIRO").Capturado Then
                CONCEPTOS.Item("SGIRO").Total = CONCEPTOS.Item("SGIRO").Cap1
            End If
            ' All three payment totals are cleared first, so only the one matching the payment
            ' type receives the net amount. An unrecognized TipoPago leaves all three at 0. A
            ' negative net amount is written as it stands.
            CONCEPTOS.Item("CHEQ").Total = 0
            CONCEPTOS.Item("TOTA").Total = 0
            CONCEPTOS.Item("TARJ").Total = 0

            ' The payment type is trimmed and upper-cased, so the match ignores case and
            ' surrounding spaces.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                CONCEPTOS.Item("TARJ").Total = TotAFP
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                CONCEPTOS.Item("CHEQ").Total = TotAFP
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                CONCEPTOS.Item("TOTA").Total = TotAFP
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try

        Return result
    End Function

    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim result As Object
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try
            ' Clears the three payment totals so the worker gets no payment amount, while the
            ' other totals are left untouched.
            CONCEPTOS.Item("CHEQ").Total = 0
            CONCEPTOS.Item("TOTA").Total = 0
            CONCEPTOS.Item("TARJ").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
        Return result
    End Function



#End Region

#End Region
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Adds the taxable part (Total minus Exento) of one concept to PGR1, PGR2 or PGR3,
            ' chosen by its Reglamento code. Any other code adds nothing. The targets are never
            ' reset here, so callers accumulate over concepts and must clear them beforehand.
            Select Case mCONCEPTO.Reglamento
                Case 80
                    '"PGR1"
                    mCONCEPTOS.Item("PGR1").Total +=
                                                    mCONCEPTO.Total - mCONCEPTO.Exento
                Case 86
                    '"PGR2"
                    mCONCEPTOS.Item("PGR2").Total +=
                                                    mCONCEPTO.Total - mCONCEPTO.Exento
                Case 79
                    '"PGR3"
                    mCONCEPTOS.Item("PGR3").Total +=
                                                    mCONCEPTO.Total - mCONCEPTO.Exento
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub
    '//'4-ESTAS FUNCIONES SON COMUNES TAMBIEN PARA FINIQUITOS Y TREMINACIONES
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
    ByVal Operacion As String)

        Dim CONCEPTO As CLS_CONCEPTO
        Try

            '////////////////////
            'PERCEPCIONES
            '////////////////////
            For Each CONCEPTO In mCONCEPTOS
                ' Only perceptions whose Total is still 0 are touched, so amounts already computed
                ' by formulas are kept.
                If CONCEPTO.TipoConcepto.Trim.ToUpper = "P" And CONCEPTO.Total = 0 Then

                    ' A captured value takes the first nonzero of Cap1, Cap2 and Cap3. For
                    ' example, Cap1 = 0 and Cap2 = 350 gives 350. A perception that is not
                    ' captured stays at 0.
                    If CONCEPTO.Capturado Then
                        If CONCEPTO.Cap1 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap1
                        ElseIf CONCEPTO.Cap2 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap2
                        ElseIf CONCEPTO.Cap3 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap3
                        Else
                            CONCEPTO.Total = 0
                        End If
                    End If
                    CONCEPTO.Exento = 0
                    ' The compare is exact, with no trim and case-sensitive. So the amount is
                    ' taxable only when ClaseCon is exactly "NORMAL", and Exento is always zero.
                    CONCEPTO.Gravado = IIf(CONCEPTO.ClaseCon = "NORMAL", CONCEPTO.Total, 0)

                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    '//4-ESTAS FUNCIONES SON COMUNES TAMBIEN PARA FINIQUITOS Y TREMINACIONES

    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
        ByVal AplicaSaldos As Boolean,
        ByVal Operacion As String)

        Dim CONCEPTO As CLS_CONCEPTO
        '/////////////////////
        'DEDUCCIONES
        '/////////////////////
        Try
            For Each CONCEPTO In mCONCEPTOS
                ' Unlike perceptions, every deduction is processed whatever its current total. A
                ' captured value overwrites any computed amount.
                If CONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    If CONCEPTO.Capturado Then
                        If CONCEPTO.Cap1 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap1
                        ElseIf CONCEPTO.Cap2 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap2
                        ElseIf CONCEPTO.Cap3 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap3
                        Else
                            CONCEPTO.Total = 0
                        End If
                    Else
                        ' Balance handling runs only for deductions that are not captured, that
                        ' track a balance, and only when the caller passes AplicaSaldos. Other
                        ' deductions keep their existing Total.
                        If AplicaSaldos AndAlso CONCEPTO.IsManejaSaldo Then
                            Call fnCALCULaSALDoCONCEPTo(CONCEPTO, mSALDOS, Operacion)
                        End If
                    End If

                    ' Deductions carry no exempt or taxable part, so both are zeroed.
                    CONCEPTO.Exento = 0
                    CONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    Public Function fnUltimoAniversario(FechaIngreso As Date) As Date
        Dim FechaAniversario1 As Date
        Dim FechaAniversario2 As Date
        Dim strDate As String
        Dim InDay As Integer
        Dim InMonth As Integer
        InMonth = FechaIngreso.Month
        InDay = FechaIngreso.Day
        ' A hire date of 29 February becomes 28 February in a non-leap current year, so the date
        ' string can always be parsed.
        If InMonth = 2 And InDay = 29 Then
            If DateTime.IsLeapYear(Date.Now.Year) = False Then
                strDate = (InDay - 1) & "/" & InMonth & "/" & Date.Now.Year.ToString
            Else
                strDate = InDay & "/" & InMonth & "/" & Date.Now.Year.ToString
            End If
        Else
            strDate = InDay & "/" & InMonth & "/" & Date.Now.Year.ToString
        End If

        ' The string is day/month/year, and it is read in that order whatever the current
        ' culture.
        FechaAniversario2 = DateTime.ParseExact(strDate, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)

        ' If this year's anniversary is already at least a full day past, it is returned. An
        ' anniversary falling today gives a difference of 0, so the code falls through to the
        ' previous year's anniversary.
        If CInt(DateDiff(DateInterval.Day, FechaAniversario2, Date.Now)) > 0 Then
            fnUltimoAniversario = FechaAniversario2
            Exit Function
        End If

        ' Builds the previous year's anniversary with the same 29 February adjustment, checked
        ' against the leap status of that earlier year.
        If InMonth = 2 And InDay = 29 Then
            If DateTime.IsLeapYear(Date.Now.Year - 1) = False Then
                strDate = (InDay - 1) & "/" & InMonth & "/" & (Date.Now.Year - 1)
            Else
                strDate = InDay & "/" & InMonth & "/" & (Date.Now.Year - 1)
            End If
        Else
            strDate = InDay & "/" & InMonth & "/" & (Date.Now.Year - 1)
        End If
        ' The result depends on the system clock (Date.Now), not on any period date.
        FechaAniversario1 = DateTime.ParseExact(strDate, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)

        fnUltimoAniversario = FechaAniversario1
    End Function
End Class
End Namespace
