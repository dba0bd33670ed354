' Computes payroll concept totals for one worker and one period. These are the SAR and
' vacation-premium provisions, the 2%-on-payroll and IETU bases, the perception and deduction sums
' and net pay split by payment method, plus helpers that fill captured amounts and add taxable
' remainders to gratification accumulators. Every routine reads and writes entries of the shared
' concept collection by key, so call order matters: net pay reads PERC and DEDU, which the
' perception and deduction sums write, and SAR reads DAUS, which the incapacity routine fills from
' the worker. Each routine catches its own errors and shows a message box, leaving totals as far
' as they got.
Option Strict Off
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_RECURSOS

Partial Public Class CLS_CBMAESTROS
    Implements I_FORMULARIO


    ''' <summary>
    ''' SAR provision is 2% of the integrated salary times the paid days, where paid days are the
    ''' period days plus the optional extra day minus the absence days in DAUS. For example, salary
    ''' 500, 15 period days, 2 absences and no extra day give 500 * 13 * 0.02 = 130.
    ''' </summary>
    Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Mdatos As CLS_TRABAJADORc = mTRABAJADOR
                Dim Periodo As CLS_PERIODO = mPERIODO
                Dim DiaMes As Integer = Date.DaysInMonth(Year(Periodo.FechaInicial), Month(Periodo.FechaInicial))
                Dim Dias As Double
                Dim DiasMax As Integer
                Dim Resta As Integer
                Resta = 0
                ' One extra day is added only when every condition holds: the month has 31 days,
                ' the category starts with "Q", the period closes the month, the worker type
                ' starts with "C" and PagoConfianza is set.
                If DiaMes = 31 And Mid(Periodo.Categoria, 1, 1) = "Q" And Periodo.IsMesFin And Mid(Mdatos.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                    Resta = 1
                End If
                ' The Double total is converted to Integer under Option Strict Off, which rounds
                ' to the nearest even value, so 2.5 absence days become 2.
                DiasMax = .Item("DAUS").Total
                Dias = mTRABAJADOR.SueldoIntegrado * (Periodo.Dias + Resta - DiasMax) * 0.02
                .Item("SAR").Total = Dias

            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' The vacation-premium provision is (vacation days / 365) * (DNOM + SEPD + DPEND) * daily wage
    ''' * premium% / 100. For example, 12 days, a sum of 15, a wage of 300 and 25% give about 36.99.
    ''' </summary>
    Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Dim Mdatos As CLS_TRABAJADORc
        Dim Periodo As CLS_PERIODO
        Dim Rows() As DataRow
        Dim Total As Double
        Try
            mCONCEPTO = mCONCEPTOS
            Mdatos = mTRABAJADOR
            Periodo = mPERIODO

            Dim Multiplica As Integer
            Multiplica = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0)

            ' Completed years, plus one: the last year is not counted until its anniversary is
            ' reached. A December hire in a period ending the next January gets 0 + 1 = 1.
            Dim Antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim DiasVacaciones As Integer
            Dim PorcPrima As Double

            'ahora el calculo
            Rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & _
                                             "' AND antiguedad = '" & Antiguedad & "'")
            ' Only the first matching row is used; with no match Total stays 0.
            If Rows.Length > 0 Then
                DiasVacaciones = Rows(0)("dias_vacaciones")
                PorcPrima = Rows(0)("porcentaje_prima")
                'Provision
                Total = (DiasVacaciones / 365) * (mCONCEPTO("DNOM").Total + mCONCEPTO("SEPD").Total + mCONCEPTO("DPEND").Total) * mTRABAJADOR.SueldoDiario * (PorcPrima / 100)
            End If


            ' PROPV is written even when no row matched, so an earlier value is replaced by 0.
            mCONCEPTO("PROPV").Total = Total

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try

    End Function
    Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Obtiene sueldos, salarios y remuneraciones a fines
        Dim CONCEPTO As CLS_CONCEPTO
        Dim Clave As String
        Dim Dato As CLS_CONCEPTO
        Try
            ' The three accumulators are reset first because the loop only adds, and a second run
            ' would otherwise double them.
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0
            For Each CONCEPTO In mCONCEPTOS
                ' The commas mean a key matches only where it is preceded and followed by a comma in
                ' Conceptos2pSn, so every key in that list, including the last, needs one.
                Clave = CONCEPTO.Clave.Trim & ","
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & Clave) And (CONCEPTO.TipoConcepto.Trim = "P") And (CONCEPTO.Total <> 0) And CONCEPTO.Totaliza Then
                    ' 2%SN collects each total times the _2PorcientoSobreNomina rate while B2%N
                    ' collects the plain base. For example, totals of 1000 and 500 at 0.02 give
                    ' B2%N 1500 and 2%SN 30.
                    Dato = mCONCEPTOS("2%SN")
                    Dato.Total = Dato.Total + (CONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina)
                    Dato = mCONCEPTOS("B2%N")
                    Dato.Total = Dato.Total + (CONCEPTO.Total)
                End If
                ' Commas are put around the key and the list, so a key matches only as a whole
                ' entry of ConceptosIETU.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & CONCEPTO.Clave.Trim & ",") Then
                    ' BIETU has no type, nonzero or Totaliza test, so every listed key is added,
                    ' whatever its type.
                    Dato = mCONCEPTOS("BIETU")
                    Dato.Total = Dato.Total + (CONCEPTO.Total)
                End If


            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function
    Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Obtiene sueldos, salarios y remuneraciones a fines
        Dim CONCEPTO As CLS_CONCEPTO
        Try
            ' PERC sums perceptions marked Totaliza, while NOGR sums perceptions of class AJUSTE
            ' whether or not they are marked; both are reset first so reruns don't accumulate.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            For Each CONCEPTO In mCONCEPTOS
                'obtiene total de percepciones
                If CONCEPTO.TipoConcepto.Trim = "P" And CONCEPTO.Totaliza Then
                    mCONCEPTOS("PERC").Total = mCONCEPTOS("PERC").Total + CONCEPTO.Total
                End If
                If CONCEPTO.TipoConcepto.Trim = "P" And CONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total = mCONCEPTOS("NOGR").Total + CONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
    Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTO As CLS_CONCEPTO
        Try
            ' DEDU is reset and then gets every deduction marked Totaliza; net pay depends on this
            ' running before it.
            mCONCEPTOS("DEDU").Total = 0
            For Each CONCEPTO In mCONCEPTOS
                If CONCEPTO.TipoConcepto.Trim = "D" And CONCEPTO.Totaliza Then
                    mCONCEPTOS("DEDU").Total = mCONCEPTOS("DEDU").Total + CONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Obtiene Calculo de Cheque Para Nomina
        Try
            With mCONCEPTOS
                Dim NetoPagar As Double
                ' For example, PERC 5000 and DEDU 800 give 4200.
                NetoPagar = .Item("PERC").Total - .Item("DEDU").Total
                ' All three payment totals are cleared first, so at most one holds the net amount,
                ' and a payment type other than the three below leaves all of them at zero.
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                ' The payment type is trimmed and upper-cased, so "tarjeta " matches "TARJETA".
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = NetoPagar
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = NetoPagar
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = NetoPagar
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function
    Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The worker's incapacity and absence days are copied into DINCAP and DAUS, where the
            ' SAR provision reads DAUS.
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo
            ' Card and cheque payers get CHEQ zeroed and everyone else gets TOTA zeroed; TARJ is
            ' not touched here.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Adds the taxable part (Total - Exento) of one concept to PGR1, PGR2 or PGR3 for Reglamento
    ''' 80, 86 or 79; any other value adds nothing. For example, Total 1000 and Exento 300 with
    ''' Reglamento 86 add 700 to PGR2. The accumulators are never reset here, so the caller must
    ''' clear them before a run.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '//////////////// SUMA PARA PAGO DE GRATIFICACION /////////////////////////
        Try

            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86
                    mCONCEPTOS("PGR2").Total = mCONCEPTOS("PGR2").Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79
                    mCONCEPTOS("PGR3").Total = mCONCEPTOS("PGR3").Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select

        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try

    End Sub

    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                   ByVal Operacion As String)
        Dim CONCEPTO As CLS_CONCEPTO

        Try
            For Each CONCEPTO In mCONCEPTOS
                ' Only perceptions whose Total is still 0 are touched, so a perception that
                ' already has an amount keeps it and its Exento and Gravado.
                If CONCEPTO.TipoConcepto.Trim.ToUpper = "P" And CONCEPTO.Total = 0 Then
                    ' A captured perception takes the first nonzero of Cap1, Cap2, Cap3, checked
                    ' in that order, or 0 if all are zero.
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
                    ' Non-captured perceptions at 0 still pass here and get Exento and Gravado
                    ' reset to 0.
                    CONCEPTO.Exento = 0
                    ' ClaseCon is compared here without Trim, so only an exact "NORMAL" makes the
                    ' whole amount taxable.
                    CONCEPTO.Gravado = IIf(CONCEPTO.ClaseCon = "NORMAL", CONCEPTO.Total, 0)

                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Every deduction is processed whatever its current total. Captured ones are overwritten from
    ''' Cap1, Cap2 or Cap3 in that order, or set to 0. Non-captured ones go through
    ''' fnCALCULaSALDoCONCEPTo with the balances and Operacion only when AplicaSaldos is on and the
    ''' concept handles a balance. Deductions always end with Exento and Gravado at 0.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                ByVal AplicaSaldos As Boolean, _
                                ByVal Operacion As String)
        Dim CONCEPTO As CLS_CONCEPTO

        Try
            For Each CONCEPTO In mCONCEPTOS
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
                        If AplicaSaldos Then
                            If CONCEPTO.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(CONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If

                    CONCEPTO.Exento = 0
                    CONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the hire anniversary in the current year when it lies at least one whole day before
    ''' now, otherwise the anniversary in the previous year. The current clock is used, not the
    ''' period dates.
    ''' </summary>
    Function fnUltimoAniversario(FechaIngreso As DateTime) As Date

        Dim dt As DateTime, strDate As String
        Dim month As Integer = FechaIngreso.Month
        Dim day As Integer = FechaIngreso.Day
        ' LeapYear

        If month = 2 And day = 29 Then
            If Not Date.IsLeapYear(Date.Now.Year) Then
                ' ParseExact would throw for 29/2 in a non-leap year, so a hire on the 29th of
                ' February maps to the 28th.
                strDate = (day - 1) & "/" & month & "/" & Date.Now.Year.ToString
            Else
                strDate = day & "/" & month & "/" & Date.Now.Year.ToString
            End If
        Else
            strDate = day & "/" & month & "/" & Date.Now.Year.ToString
        End If

        ' The day/month/year string is parsed with a fixed "d/M/yyyy" pattern and the invariant
        ' culture, so the machine's regional date settings don't matter.
        dt = Date.ParseExact(strDate, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)

        Dim Fecha As Date
        ' The difference counts whole days from midnight of the anniversary to now. On the
        ' anniversary day itself it is 0, so the previous year's date is returned.
        Dim difDias As Integer = DateDiff(DateInterval.Day, dt, Date.Now)

        If difDias > 0 Then
            Fecha = dt
        Else
            If month = 2 And day = 29 Then
                ' The leap-year adjustment is repeated for the previous year, since that year may
                ' differ from the current one.
                If Not Date.IsLeapYear(Date.Now.Year - 1) Then
                    strDate = (day - 1) & "/" & month & "/" & (Date.Now.Year - 1)
                Else
                    strDate = day & "/" & month & "/" & (Date.Now.Year - 1)
                End If
            Else
                strDate = day & "/" & month & "/" & (Date.Now.Year - 1)
            End If

            Fecha = Date.ParseExact(strDate, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If

        Return Fecha
    End Function
End Class
