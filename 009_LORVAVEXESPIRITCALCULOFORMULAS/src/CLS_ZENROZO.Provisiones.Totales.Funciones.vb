' Payroll formulas for one worker and one period, each reading and writing the Total of keyed
' entries in the concepts collection passed in. Provision formulas multiply the worker's
' integrated or daily salary by a day count, either at a fixed rate or by a factor looked up in
' dbTIPOSINTEGRACION by worker type and years served plus one. Summing formulas walk the whole
' collection, so they must run after the concepts they add up; c_CHEQ_NOMINA_ELECTRONICA2_ reads
' PERC and DEDU, so c_PERC_PERCEPCIONES_ and c_DEDU_DEDUCCIONES_ must run before it. The apply
' routines copy captured amounts into Total and set Exento and Gravado. Every routine catches its
' own exception and shows a message box, leaving any totals already written in place.
Partial Public Class CLS_ZENROZO
    Implements I_FORMULARIO


#Region "Formulas Achuradas"

    'Calcula la Provision de INFONAVIT (PINFP)
    Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim lngExtra_Dias As Integer
                        ' Equals 1 only when Categoria starts with "S", so weekly-type periods get
                        ' one extra day in this provision; SAR below does not add it.
                        Dim intSemanaCompleta As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0)
                        Dim dc_dias As Integer = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
                        Dim pagoXConf As Integer


                        pagoXConf = 0
                        ' pagoXConf adds one day only when every test holds: the start month has
                        ' 31 days, Categoria starts with "Q", the period ends the month, the
                        ' worker type starts with "C", and the PagoConfianza flag is on. VB And
                        ' evaluates every operand, so all of these are read even when an earlier
                        ' one is False.
                        If dc_dias = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                            pagoXConf = 1
                        End If

                        ' CInt rounds to the nearest integer, with halves going to the even value,
                        ' so 2.5 days in DAUS subtract 2.
                        lngExtra_Dias = CInt(mCONCEPTOS!DAUS.Total)

                        ' The rate is 5%. Example: SueldoIntegrado 500, Dias 15, no weekly day,
                        ' pagoXConf 1, DAUS 2 gives 500 * (15 + 0 + 1 - 2) * 0.05 = 350.
                        mCONCEPTOS!PINFP.Total = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + (intSemanaCompleta + pagoXConf) - CInt(lngExtra_Dias)) * 0.05

                    End With
                End With
            End With
        Catch X As Exception
            ' On failure PINFP keeps its earlier value, and the function returns Nothing like
            ' every function here.
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & X.Message)
        End Try
    End Function

    'Calcula la PROVISION de Aguinaldo (AGUI)
    Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xDr() As DataRow
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim DiasAguinaldo As Double
                        Dim intSemanaCompleta As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0)
                        Dim dc_dias As Integer = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
                        Dim pagoXConf As Integer
                        Dim xANIOs As Integer

                        pagoXConf = 0
                        If dc_dias = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                            pagoXConf = 1
                        End If
                        ' Counts full years served, plus one. Example: hired 31/12/2020 with
                        ' period end 01/01/2021 gives 1.
                        xANIOs = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        ' DataTable.Select filter; single quotes in the worker type are doubled so
                        ' the filter string stays valid, and antiguedad is compared as a quoted
                        ' value.
                        xDr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & xANIOs & "'")
                        ' VB / is floating division, so dias_aguinaldo / 365 is not truncated to
                        ' 0. Example: 15 days from the table, DNOM 15, SEPD 0, DPEND 0, pagoXConf
                        ' 0, SueldoDiario 300 gives 15 / 365 * 15 * 300 = 184.93. With no matching
                        ' row, AGUI is set to 0.
                        If xDr.Length > 0 Then DiasAguinaldo = (CInt(xDr(0).Item("dias_aguinaldo")) / 365) * (mCONCEPTOS!DNOM.Total + mCONCEPTOS!SEPD.Total + (mCONCEPTOS!DPEND.Total) + pagoXConf) * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS!AGUI.Total = DiasAguinaldo

                    End With
                End With
            End With
        Catch X As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & X.Message)
        End Try
    End Function

    'Calcula la PROVISION de VACACIONES (PVAC)
    Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xDr() As DataRow
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim DiasVacaciones As Double
                        Dim intSemanaCompleta As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0)
                        Dim dc_dias As Integer = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
                        Dim pagoXConf As Integer
                        Dim xANIOs As Integer

                        pagoXConf = 0
                        If dc_dias = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                            pagoXConf = 1
                        End If
                        xANIOs = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        xDr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & xANIOs & "'")
                        ' Same as the AGUI provision but with dias_vacaciones. Example: 12 days,
                        ' 15 days worked, SueldoDiario 300 gives 12 / 365 * 15 * 300 = 147.95;
                        ' with no row PVAC becomes 0.
                        If xDr.Length > 0 Then DiasVacaciones = (CInt(xDr(0).Item("dias_vacaciones")) / 365) * (mCONCEPTOS!DNOM.Total + mCONCEPTOS!SEPD.Total + (mCONCEPTOS!DPEND.Total) + pagoXConf) * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS!PVAC.Total = DiasVacaciones
                    End With
                End With
            End With
        Catch X As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & X.Message)
        End Try
    End Function

    'SAR -> 02 % Sobre Nomina
    Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO

                        Dim CantidadAsignada As Double
                        Dim dc_dias As Integer = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
                        Dim extraDias As Integer
                        Dim pagoXConf As Integer


                        pagoXConf = 0
                        If dc_dias = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                            pagoXConf = 1
                        End If

                        extraDias = CInt(mCONCEPTOS!DAUS.Total)

                        ' The rate is 2% and, unlike PINFP, no weekly extra day is added. Example:
                        ' 500 * (15 + 1 - 2) * 0.02 = 140.
                        CantidadAsignada = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + pagoXConf - extraDias) * 0.02
                        mCONCEPTOS!SAR.Total = CantidadAsignada

                    End With
                End With
            End With
        Catch X As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & X.Message)
        End Try
    End Function

    'Calcula la PROVISION de Prima Vacacional (PROPV)
    Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xDr() As DataRow
            With mCONCEPTOS
                Dim intSemanaCompleta As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0)
                ' Same years-plus-one key as the AGUI and PVAC lookups. This provision has no
                ' pagoXConf day.
                Dim xANIOs As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                xDr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & xANIOs & "'")
                Dim DiasVacaciones As Double = 0
                Dim PorcentajePrima As Double = 0
                If xDr.Length > 0 Then
                    DiasVacaciones = CInt(xDr(0).Item("dias_vacaciones"))
                    PorcentajePrima = CDbl(xDr(0).Item("porcentaje_prima"))
                    ' porcentaje_prima is a percentage, hence the division by 100. Example: 12
                    ' days, 25, 15 days worked, SueldoDiario 300 gives 147.95 * 0.25 = 36.99.
                    DiasVacaciones = (DiasVacaciones / 365) * (!DNOM.Total + !SEPD.Total + !DPEND.Total) * mTRABAJADOR.SueldoDiario * (PorcentajePrima / 100)
                End If
                !PROPV.Total = DiasVacaciones
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    'Sumatorio de Percepciones (2% sobre nomina)
    Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cpto As CLS_CONCEPTO
        Dim sConcepto As String
        Try
            ' The three accumulators are zeroed first, so running the formula again does not add
            ' onto the previous result.
            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0
            For Each cpto In mCONCEPTOS
                sConcepto = cpto.Clave.Trim & ","
                ' Spaces are removed and a comma is put before the list and after the key, so the
                ' key must match a whole entry that is followed by a comma. InStr returns the
                ' match position, or 0 when absent; combined bitwise with the other True (-1)
                ' tests, the result is nonzero only when the key is found. Only perceptions marked
                ' Totaliza with a nonzero Total count.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & sConcepto) And (cpto.TipoConcepto.Trim = "P") And (cpto.Total <> 0) And (cpto.Totaliza = True) Then
                    ' 2%SN gets the rate-weighted amount and B2%N the plain base. Example: Total
                    ' 1000 at rate 0.02 adds 20 and 1000.
                    mCONCEPTOS.Item("2%SN").Total += cpto.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS.Item("B2%N").Total += cpto.Total
                End If
                ' This test matches the key only as a whole comma-separated entry of
                ' ConceptosIETU.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & cpto.Clave.Trim & ",") Then
                    ' BIETU adds any listed concept, whatever its type, Totaliza flag or sign.
                    mCONCEPTOS.Item("BIETU").Total += cpto.Total
                End If
            Next
        Catch X As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & X.Message)
        End Try
    End Function

    Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cpto As CLS_CONCEPTO
        Try
            ' PERC sums perceptions marked Totaliza. NOGR sums perceptions of class AJUSTE whether
            ' or not they are marked Totaliza, so an entry can count in both.
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0
            For Each cpto In mCONCEPTOS
                If (cpto.TipoConcepto.Trim = "P") And (cpto.Totaliza = True) Then
                    mCONCEPTOS.Item("PERC").Total += cpto.Total
                End If
                If (cpto.TipoConcepto.Trim = "P") And (cpto.ClaseCon.Trim = "AJUSTE") Then
                    mCONCEPTOS.Item("NOGR").Total += cpto.Total
                End If
            Next
        Catch X As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & X.Message)
        End Try
    End Function

    'Sumarizador de Percepciones y Deducciones
    Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cpto As CLS_CONCEPTO
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Reset before summing so that repeated runs do not accumulate. Only
                    ' deductions marked Totaliza are added.
                    .Item("DEDU").Total = 0
                    For Each cpto In mCONCEPTOS
                        If (cpto.TipoConcepto.Trim = "D") And (cpto.Totaliza = True) Then
                            mCONCEPTOS.Item("DEDU").Total += cpto.Total
                        End If
                    Next
                End With
            End With
        Catch X As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & X.Message)
        End Try
    End Function

    Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' Net pay is PERC minus DEDU as they stand now. Example: PERC 5000 and
                        ' DEDU 5300 give -300, so SGIRO becomes 300.
                        Dim CantidadAsignada As Double = mCONCEPTOS!PERC.Total - mCONCEPTOS!DEDU.Total
                        ' When DEDU is 0, CreaSobreGiro is not called and SGIRO keeps whatever
                        ' value it already had.
                        If mCONCEPTOS!DEDU.Total <> 0 Then
                            CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, .SecuenciaActual, CantidadAsignada, .Clave.Trim)
                            If CantidadAsignada < 0 Then
                                Dim Sobregiro As Double = CantidadAsignada * -1
                                mCONCEPTOS!SGIRO.Total = Sobregiro
                            Else
                                mCONCEPTOS!SGIRO.Total = 0
                            End If
                        End If
                        ' A captured SGIRO overrides the computed one with Cap1.
                        If mCONCEPTOS!SGIRO.Capturado Then mCONCEPTOS!SGIRO.Total = mCONCEPTOS!SGIRO.Cap1
                        ' All three payment fields are cleared, then only the one matching
                        ' TipoPago (case-insensitive) gets the net amount, which may be negative.
                        ' Any other TipoPago leaves all three at 0.
                        mCONCEPTOS!CHEQ.Total = 0
                        mCONCEPTOS!TOTA.Total = 0
                        mCONCEPTOS!TARJ.Total = 0
                        If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                            mCONCEPTOS!TARJ.Total = CantidadAsignada
                        ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                            mCONCEPTOS!CHEQ.Total = CantidadAsignada
                        ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                            mCONCEPTOS!TOTA.Total = CantidadAsignada
                        End If

                    End With
                End With
            End With
        Catch X As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & X.Message)
        End Try
    End Function

    'Calcular Incapacitados  NOCALCULNADO
    Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Clears the three payment fields so that nothing is paid for this worker; other
            ' totals are left untouched.
            With mCONCEPTOS
                !CHEQ.Total = 0
                !TOTA.Total = 0
                !TARJ.Total = 0
            End With

        Catch X As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & X.Message)
        End Try
    End Function

#End Region

    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Adds the taxable part (Total minus Exento) into PGR1, PGR2 or PGR3 for
                ' Reglamento 80, 86 or 79. Other values are ignored. Example: Total 1000 and
                ' Exento 200 add 800. Because it uses +=, the caller must zero the PGR fields
                ' before a run.
                Select Case mCONCEPTO.Reglamento
                    Case Is = 80
                        !PGR1.Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                    Case Is = 86
                        !PGR2.Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                    Case Is = 79
                        !PGR3.Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                End Select
            End With
        Catch X As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & X.Message)
        End Try
    End Sub

    'Se le aplican las manuales sino las trajo el card.exe
    'y Las Percepciones que no fueron capturadas
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Dim cpto As CLS_CONCEPTO
        Try
            For Each cpto In mCONCEPTOS
                With cpto
                    ' Only perceptions still at 0 are touched, so amounts already computed are
                    ' never overwritten. A captured one takes the first nonzero of Cap1, Cap2,
                    ' Cap3. Example: Cap1 0 and Cap2 150 give 150.
                    If (.TipoConcepto.Trim.ToUpper = "P") And (.Total = 0) Then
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
                        ' Exento is cleared and the whole Total counts as Gravado only for class
                        ' NORMAL; any other class gets Gravado 0.
                        .Exento = 0
                        ' ClaseCon is compared trimmed, as in the totals.
                        .Gravado = IIf(.ClaseCon.Trim = "NORMAL", .Total, 0)
                    End If
                End With
            Next
        Catch X As Exception
            MessageBox.Show("fnAplicaPercepciones : " & X.Message)
        End Try
    End Sub

    'ANALIZA SI ES NECESARIO CALCULAR EL SALDOS_Y Deducciones
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Dim cpto As CLS_CONCEPTO
        Try
            For Each cpto In mCONCEPTOS
                With cpto
                    ' Unlike perceptions, captured deductions overwrite Total even when it is
                    ' already nonzero. Uncaptured ones that keep a balance are passed to
                    ' fnCALCULaSALDoCONCEPTo only when AplicaSaldos is True. Deductions always end
                    ' with Exento and Gravado at 0.
                    If (.TipoConcepto.Trim.ToUpper = "D") Then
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
                        ElseIf AplicaSaldos Then
                            If .IsManejaSaldo Then Call fnCALCULaSALDoCONCEPTo(cpto, mSALDOS, Operacion)
                        End If
                        .Exento = 0
                        .Gravado = 0
                    End If
                End With
            Next
        Catch X As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & X.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso that falls strictly before today's date.
    ''' Example: hired 15/6/2010 and today 20/3/2025, the 2025 date is still ahead, so the result is
    ''' 15/6/2024.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim FECHA_DE_CULQUIER_MANERA_ANIVERSARIO As Date
        Dim fFechNow As Date
        Dim sFechaAniv As String
        Dim MESfechaIngr As Integer
        Dim DIAfechaIngr As Integer

        MESfechaIngr = FechaIngreso.Month
        DIAfechaIngr = FechaIngreso.Day

        ' A 29 February hire date becomes the 28th in a non-leap year, so the parse below does not
        ' fail.
        If MESfechaIngr = 2 And DIAfechaIngr = 29 Then
            If Date.IsLeapYear(DateTime.Now.Year) = False Then
                sFechaAniv = (DIAfechaIngr - 1) & "/" & MESfechaIngr & "/" & Date.Now.Year.ToString
            Else
                sFechaAniv = DIAfechaIngr & "/" & MESfechaIngr & "/" & Date.Now.Year.ToString
            End If
        Else
            sFechaAniv = DIAfechaIngr & "/" & MESfechaIngr & "/" & Date.Now.Year.ToString
        End If
        ' The string is built day first and parsed with that exact pattern, whatever the
        ' current culture.
        FECHA_DE_CULQUIER_MANERA_ANIVERSARIO = DateTime.ParseExact(sFechaAniv, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        fFechNow = Date.Now
        ' DateDiff by day counts calendar-day boundaries. On the anniversary itself the difference
        ' is 0, so the previous year's date is returned. Example: today 15/6/2025 gives 15/6/2024.
        If DateDiff(DateInterval.Day, FECHA_DE_CULQUIER_MANERA_ANIVERSARIO, fFechNow) > 0 Then
            fnUltimoAniversario = FECHA_DE_CULQUIER_MANERA_ANIVERSARIO
        Else
            ' The leap-year test is repeated for the previous year, because that year decides
            ' whether 29 February exists.
            If MESfechaIngr = 2 And DIAfechaIngr = 29 Then
                If Date.IsLeapYear(DateTime.Now.Year - 1) = False Then
                    sFechaAniv = (DIAfechaIngr - 1) & "/" & MESfechaIngr & "/" & (Date.Now.Year - 1).ToString
                Else
                    sFechaAniv = DIAfechaIngr & "/" & MESfechaIngr & "/" & (Date.Now.Year - 1).ToString
                End If
            Else
                sFechaAniv = DIAfechaIngr & "/" & MESfechaIngr & "/" & (Date.Now.Year - 1).ToString
            End If
            fnUltimoAniversario = DateTime.ParseExact(sFechaAniv, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If
    End Function

End Class
