' Computes the deduction concepts 51B through 58 for one worker and period. Each method writes a
' Total into the shared concept collection, keyed by codes such as "51C" or "56". Every method
' first honours a captured value: a Capturado flag, or a nonzero Cap1, Cap2 or Cap3, fixes the
' Total before any formula runs. Otherwise the Total is derived from other concepts already in the
' collection, month-to-date amounts in the annual collection, global rate tables and parameters,
' so those concepts must be filled first. Some methods also write other concepts (45, 54A, DNOM,
' 52A), and each traps any exception and shows it in a message box instead of raising it.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES

Partial Public Class CLS_VALMEVEL
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets 51C either from its captures or as PGR3 scaled by an effective tax rate. That rate is
    ''' the ISPT from CalculoReglamento113_ on a month's salary, divided by that same monthly
    ''' salary.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim dias_mensuales As Integer, sueldo_mensual As Double
        Dim coefic As Double = 0
        Dim Art79 As Double
        Dim oISPT As New CLS_IMPUESTOS

        Try

            With mCONCEPTOS ' concepto

                ' A captured 51C takes the first nonzero of Cap1, Cap2 and Cap3, or zero when all
                ' are zero. It then returns at once, so PGR3 and the tax calculation are never
                ' touched in that case.
                If mCONCEPTOS("51C").Capturado Then
                    If mCONCEPTOS("51C").Cap1 <> 0 Then

                        mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                    ElseIf mCONCEPTOS("51C").Cap2 <> 0 Then

                        mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap2
                    ElseIf mCONCEPTOS("51C").Cap3 <> 0 Then

                        mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap3
                    Else

                        mCONCEPTOS("51C").Total = 0
                    End If
                    Exit Function
                End If

                ' The day count comes from the month of FechaInicial only, so a period that starts
                ' in February is priced on 28 or 29 days even if it ends in March.
                dias_mensuales = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                sueldo_mensual = mTRABAJADOR.SueldoDiario * dias_mensuales

                ' ISPT is read from the same object right after CalculoReglamento113_ runs on the
                ' monthly base. For example, 300 a day in a 31-day month gives a base of 9300; an
                ' ISPT of 930 makes coefic 0.1.
                oISPT.CalculoReglamento113_(sueldo_mensual)
                coefic = oISPT.ISPT / sueldo_mensual

                ' The coefficient multiplies whatever PGR3 already totals, so with coefic 0.1 a
                ' PGR3 of 2000 yields 200. PGR3 must be computed before this method runs.
                Art79 = (mCONCEPTOS("PGR3").Total) * coefic


                mCONCEPTOS("51C").Total = Art79


            End With ' concepto
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Acts only when 51D is captured. With Cap3 zero the Total is Cap1; with any nonzero Cap3 the
    ''' Total becomes 0.01 and Cap1 is ignored. An uncaptured 51D keeps whatever Total it already
    ''' had.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim oConcepto As CLS_CONCEPTO

        Try


            With mCONCEPTOS
                oConcepto = mCONCEPTOS("51D")
                If mCONCEPTOS("51D").Capturado Then
                    If mCONCEPTOS("51D").Cap3 = 0 Then
                        mCONCEPTOS("51D").Total = mCONCEPTOS("51D").Cap1
                    Else
                        'cambio para que permita el calculo siguiente en Complemento Subsidio Empleo
                        mCONCEPTOS("51D").Total = 0.01
                    End If
                    Exit Function
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the first nonzero of Cap1, Cap2 and Cap3 into the 51B Total without checking
    ''' Capturado. When all three are zero the Total is left as it was, not reset.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS ' concepto

                If mCONCEPTOS("51B").Cap1 <> 0 Then

                    mCONCEPTOS("51B").Total = mCONCEPTOS("51B").Cap1
                ElseIf mCONCEPTOS("51B").Cap2 <> 0 Then

                    mCONCEPTOS("51B").Total = mCONCEPTOS("51B").Cap2
                ElseIf mCONCEPTOS("51B").Cap3 <> 0 Then

                    mCONCEPTOS("51B").Total = mCONCEPTOS("51B").Cap3
                End If
            End With ' concepto
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51C from its capture, or else draws it from the outstanding balances in mSALDOS. When
    ''' mSALDOS is Nothing and 51C is not captured, the Total is left untouched.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try


            ' Only Cap1 counts here. Cap2 and Cap3 are ignored, unlike the 51C branch in
            ' d_51xx_REGLAMENTO_79_.
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then

                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            ElseIf mSALDOS IsNot Nothing Then

                Dim oSaldo As CLS_SALDOS
                Dim oSaldoActualizado As Double

                ' Each 51C balance adds its installment to the existing Total, capped at the
                ' remaining balance. Saldo 500 with Descuento 200 adds 200 and leaves 300; Saldo
                ' 150 with Descuento 200 adds 150 and leaves 0; an exact 200/200 adds 200 and
                ' leaves 0. Several 51C entries sum into Total, while Saldo keeps only the last
                ' entry's remainder.
                For Each oSaldo In mSALDOS

                    If oSaldo.ClaveConcepto = "51C" Then

                        oSaldoActualizado = oSaldo.Saldo - oSaldo.Descuento
                        mCONCEPTOS("51C").Total += IIf(oSaldoActualizado > 0, oSaldo.Descuento, oSaldo.Saldo)
                        mCONCEPTOS("51C").Saldo = IIf(oSaldoActualizado > 0, oSaldoActualizado, 0)

                    End If
                Next
            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture chain as 51B: the first nonzero of Cap1, Cap2 and Cap3 becomes the 51E Total,
    ''' and all zeros leave the Total unchanged.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If mCONCEPTOS("51E").Cap1 <> 0 Then

                    mCONCEPTOS("51E").Total = mCONCEPTOS("51E").Cap1
                ElseIf mCONCEPTOS("51E").Cap2 <> 0 Then

                    mCONCEPTOS("51E").Total = mCONCEPTOS("51E").Cap2
                ElseIf mCONCEPTOS("51E").Cap3 <> 0 Then

                    mCONCEPTOS("51E").Total = mCONCEPTOS("51E").Cap3

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds 52 as the sum of five parts. Each part is a salary figure times a percentage from the
    ''' newest dbPORCIMSS row times a day count taken from the period's day concepts.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim oConcepto As CLS_CONCEPTO
            Dim oAnuales As CLS_COLLECTION_CONCEPTOS
            Dim oPeriodo As CLS_PERIODO
            Dim oTrabajador As CLS_TRABAJADORc, oConceptos As CLS_COLLECTION_CONCEPTOS

            Dim aRows() As DataRow, oRow As DataRow, dblCreditoPatron, dblCptPatron, dblPdtPatron, dblIvtPatron As Double
            Dim dblCvtPatron As Double
            Dim cvst As Integer, ivst As Integer

            Dim dias_mes As Integer, sueldo_base As Double
            Dim oDiasIMSSRCV As Integer
            Dim SueldoMinimo As Double, ajusteKardex As Integer

            Dim oCuotaObrera, oCuotaObreraIV, oCuotaObreraRCV As Double
            Dim oAportacionIV, oAportacionRCV As Double
            Dim dias_aus_presente, dias_aus_periodo_anterior, dias_aus_faltas, dias As Integer
            Dim aguinaldo, primavac As Double
            Dim oDiasImssSM As Integer, oDiasImssIVRCV As Integer, oDiasImssPAT As Integer, oDiasImssPATIV As Integer, oDiasImssPATRCV As Integer, aumentoSM As Integer
            Dim dblDiasIVRCV As Integer

            oAnuales = mANUALES
            oPeriodo = mPERIODO
            oTrabajador = mTRABAJADOR
            oConceptos = mCONCEPTOS


            ' SueldoMinimo is the unit for every threshold and cap below. The sueldo_base from
            ' GetSalarioMinimo_ is replaced by SueldoIntegrado before any part uses it.
            SueldoMinimo = gPARAMS02.SalarioMinimoDf
            sueldo_base = GetSalarioMinimo_(oTrabajador, oPeriodo)

            dias_mes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            '---------------------------------------------------------------------
            ajusteKardex = oAnuales("DAUS").AcumuladoMensual
            ' Month-to-date absences less incapacity, DIASM and DIAST days; only the excess over 7
            ' survives. For example, 10 net days give 3, and 5 give 0.
            ajusteKardex = ajusteKardex - (oAnuales("DINCAP").AcumuladoMensual + oAnuales("DIASM").AcumuladoMensual + oAnuales("DIAST").AcumuladoMensual)

            If ajusteKardex >= 7 Then
                ajusteKardex = ajusteKardex - 7

            Else
                ajusteKardex = 0
            End If

            ' Current-period absences net of the same three categories. This can be negative when
            ' those categories exceed DAUS, and it feeds the PAT and IVRCV day counts below.
            dias_aus_periodo_anterior = oConceptos("DAUS").Total
            dias_aus_periodo_anterior = dias_aus_periodo_anterior - (oConceptos("DINCAP").Total + oConceptos("DIASM").Total + oConceptos("DIAST").Total)

            dias_aus_presente = ajusteKardex + dias_aus_periodo_anterior
            dias_aus_presente = IIf(dias_aus_presente < 0, 0, dias_aus_presente)
            '----------------------------------------------------------------------

            oDiasIMSSRCV = oConceptos("DVIG").Total + oConceptos("DVAC").Total + oConceptos("DPEND").Total + oConceptos("DIASC").Total + oConceptos("SEPD").Total
            aumentoSM = 0

            ' The extra minimum-wage day needs all five conditions at once: a 31-day month,
            ' payroll type 2, month end, a worker type starting with C, and PagoConfianza enabled.
            If dias_mes = 31 And mPERIODO.TipoNomina = 2 And mPERIODO.IsMesFin = True And Mid(oTrabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                aumentoSM = 1 'paga extra 1 dia SM
            End If


            '' bases y cuotas IMSS
            With mCONCEPTOS ' concepto
                oConcepto = mCONCEPTOS("52")
                ' The PAT and IVRCV counts add the net period absences to the base days, then
                ' subtract incapacity, DIASM and DIAST; the PATIV and PATRCV counts only subtract
                ' them. With base 15, DAUS 2 and incapacity 1, PAT is 15 and PATIV is 14. None of
                ' these counts is floored at zero.
                oDiasImssPAT = oDiasIMSSRCV + dias_aus_periodo_anterior - (oConceptos("DINCAP").Total + oConceptos("DIASM").Total + oConceptos("DIAST").Total)
                oDiasImssIVRCV = oDiasIMSSRCV + dias_aus_periodo_anterior - (oConceptos("DINCAP").Total + oConceptos("DIASM").Total + oConceptos("DIAST").Total)
                dblDiasIVRCV = oDiasIMSSRCV + dias_aus_periodo_anterior - (oConceptos("DINCAP").Total + oConceptos("DIASM").Total + oConceptos("DIAST").Total)
                oDiasImssPATIV = oDiasIMSSRCV - (oConceptos("DINCAP").Total + oConceptos("DIASM").Total + oConceptos("DIAST").Total)
                oDiasImssPATRCV = oDiasIMSSRCV - (oConceptos("DINCAP").Total + oConceptos("DIASM").Total + oConceptos("DIAST").Total)

                ' A captured 52 takes the first nonzero capture, and only a Cap1 value is also
                ' added into DNOM. The formula branch never touches DNOM.
                If oConcepto.Capturado Then
                    If oConcepto.Cap1 <> 0 Then
                        oConcepto.Total = oConcepto.Cap1
                        oConceptos("DNOM").Total += oConcepto.Cap1
                    ElseIf oConcepto.Cap2 <> 0 Then
                        oConcepto.Total = oConcepto.Cap2
                    ElseIf oConcepto.Cap3 <> 0 Then
                        oConcepto.Total = oConcepto.Cap3
                    Else
                        oConcepto.Total = 0
                    End If
                Else

                    ' Workers whose integrated salary is below the minimum times 1.0452 get a zero
                    ' 52. In that branch 52A is left as it was.
                    If oTrabajador.SueldoIntegrado < SueldoMinimo * 1.0452 Then
                        oConceptos("52").Total = 0
                    Else

                        'prorrateo de aguinaldo entre dias del año 
                        aguinaldo = oConceptos("DVAC").Total * oConceptos("21").Total + oConceptos("30").Total
                        aguinaldo = aguinaldo / 365

                        'prorrateo de prima vacacional entre el años
                        primavac = oConceptos("10").Total + oConceptos("19").Total + oConceptos("18").Total + oConceptos("17").Total + oConceptos("45").Total
                        primavac = primavac / oDiasIMSSRCV

                        'obtener porcentajes de IMSS
                        sueldo_base = oTrabajador.SueldoIntegrado

                        ' Rates come from the newest row dated on or before the period's end.
                        ' With no matching row every rate stays zero, and so does the whole quota.
                        aRows = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                        ' Column-to-rate pairing: cpt feeds the rate on salary above three
                        ' minimums, pdt the IV rate and crpt the RCV rate. ivt and cvt are the
                        ' rates for the two aportaciones, and ivst and cvst are the caps for those
                        ' aportaciones, counted in minimum wages. A null column reads as 0.
                        If aRows.Length > 0 Then
                            oRow = aRows(0)
                            dblCreditoPatron = IIf(Not IsDBNull(oRow("cpt")), oRow("cpt"), 0)
                            dblCptPatron = IIf(Not IsDBNull(oRow("pdt")), oRow("pdt"), 0)
                            dblPdtPatron = IIf(Not IsDBNull(oRow("crpt")), oRow("crpt"), 0)
                            dblIvtPatron = IIf(Not IsDBNull(oRow("ivt")), oRow("ivt"), 0)
                            dblCvtPatron = IIf(Not IsDBNull(oRow("cvt")), oRow("cvt"), 0)
                            cvst = IIf(Not IsDBNull(oRow("cvst")), oRow("cvst"), 0)
                            ivst = IIf(Not IsDBNull(oRow("ivst")), oRow("ivst"), 0)
                        End If

                        ''-----------------------------------------------------------
                        oDiasImssSM = oConceptos("DVIG").Total + oConceptos("DVAC").Total + oConceptos("DPEND").Total + oConceptos("DIASC").Total + oConceptos("SEPD").Total + aumentoSM
                        dias_aus_periodo_anterior = oConceptos("DINCAP").Total + oConceptos("DIASM").Total + oConceptos("DIAST").Total

                        If oPeriodo.Categoria = "QUINCENAL" And dias_aus_periodo_anterior >= 15 Then
                            oDiasImssSM = oDiasImssSM - aumentoSM
                        End If

                        dias_aus_faltas = oConceptos("DAUS").Total - dias_aus_periodo_anterior
                        oDiasImssSM = IIf(oDiasImssSM <= 0, 0, oDiasImssSM)
                        dias_aus_periodo_anterior = IIf(dias_aus_periodo_anterior <= 0, 0, dias_aus_periodo_anterior)
                        dias_aus_faltas = IIf(dias_aus_faltas <= 0, 0, dias_aus_faltas)

                        If (oDiasImssSM < dias_aus_periodo_anterior + dias_aus_faltas) Then
                            dias_aus_periodo_anterior = 0
                        End If

                        ' Only salary above three minimums pays this part. With minimum 250,
                        ' integrated 1000, rate 1.1 and 15 days, (1000-750)*0.011*15 = 41.25; any
                        ' integrated salary at or below 750 clamps to zero.
                        oCuotaObrera = (sueldo_base - (SueldoMinimo * 3)) * (dblCreditoPatron / 100) * oDiasImssPAT
                        If oCuotaObrera < 0 Then oCuotaObrera = 0

                        ' The IV and RCV parts charge the full integrated salary with no cap.
                        ' Their day counts, oDiasImssIVRCV and dblDiasIVRCV, hold the same value.
                        oCuotaObreraIV = sueldo_base * (dblCptPatron / 100) * oDiasImssIVRCV
                        oCuotaObreraRCV = sueldo_base * (dblPdtPatron / 100) * dblDiasIVRCV


                        ' The IV aportación caps the daily base at ivst minimums. With ivst 25 and
                        ' minimum 250, any integrated salary of 6250 or more is charged as 6250;
                        ' below that the real salary is used.
                        If oTrabajador.SueldoIntegrado >= ivst * SueldoMinimo Then

                            oAportacionIV = SueldoMinimo * ivst * (dblIvtPatron / 100) * oDiasImssPATIV

                        Else

                            oAportacionIV = oTrabajador.SueldoIntegrado * (dblIvtPatron / 100) * oDiasImssPATIV
                        End If

                        ' Same cap rule for the RCV aportación, using cvst, the cvt rate and the
                        ' PATRCV day count.
                        If oTrabajador.SueldoIntegrado >= cvst * SueldoMinimo Then

                            oAportacionRCV = SueldoMinimo * cvst * (dblCvtPatron / 100) * oDiasImssPATRCV
                        Else

                            oAportacionRCV = oTrabajador.SueldoIntegrado * (dblCvtPatron / 100) * oDiasImssPATRCV
                        End If


                        If oCuotaObrera < 0 Then oCuotaObrera = 0

                        ' 52A is zeroed whenever 52 comes from the formula, but kept when 52 is
                        ' captured or falls below the salary threshold.
                        oConceptos("52").Total = oCuotaObrera + oCuotaObreraIV + oCuotaObreraRCV + oAportacionIV + oAportacionRCV
                        oConceptos("52A").Total = 0
                    End If
                End If


            End With ' concepto

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Links 53 and 45 in both directions. A capture sets both to Cap1; otherwise 53 mirrors the
    ''' current 45 Total, so 45 must already be computed.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS("53").Capturado Then

                    mCONCEPTOS("53").Total = mCONCEPTOS("53").Cap1
                    mCONCEPTOS("45").Total = mCONCEPTOS("53").Cap1
                Else

                    mCONCEPTOS("53").Total = mCONCEPTOS("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 54 and 54A always move together. A captured 54 with zero Cap1 leaves both unchanged rather
    ''' than zeroing them, and an uncaptured 54 copies concept 42 into both.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS ' concepto
                If mCONCEPTOS("54").Capturado = True Then
                    If mCONCEPTOS("54").Cap1 <> 0 Then
                        mCONCEPTOS("54").Total = mCONCEPTOS("54").Cap1
                        'SE LE ADICIONAN A PTU EN SI MISMO - YA SE DESCUENTA EL DEVENGADO
                        mCONCEPTOS("54A").Total = mCONCEPTOS("54").Cap1
                    End If
                Else
                    mCONCEPTOS("54").Total = mCONCEPTOS("42").Total
                    'SE LE ADICIONAN A PTU EN SI MISMO - YA SE DESCUENTA EL DEVENGADO
                    mCONCEPTOS("54A").Total = mCONCEPTOS("42").Total
                End If
            End With ' concepto
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A capture takes Cap1. Otherwise the basic kardex is loaded before CalculaPensionAlimenticia
    ''' runs, so PERC, 51, 51A, 52 and NOGR must already hold their final totals for this period.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS ' concepto
                If mCONCEPTOS("55").Capturado Then
                    mCONCEPTOS("55").Total = mCONCEPTOS("55").Cap1
                Else
                    mTRABAJADOR.LoadKardexBasico()

                    mCONCEPTOS("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, _
                                                        mTRABAJADOR.Clave, _
                                                        mPERIODO.TipoNomina, _
                                                        mPERIODO.Clave, _
                                                        mCONCEPTOS("PERC").Total, _
                                                        mCONCEPTOS("51").Total, _
                                                        mCONCEPTOS("51A").Total, _
                                                        mCONCEPTOS("52").Total, _
                                                        0, 0, 0, 0, 0, 0, _
                                                        mCONCEPTOS("NOGR").Total)
                End If
            End With ' concepto
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes 56 by credit type, 1 to 4, over a day factor. For type 3 at month end it also tops
    ''' the Total up toward a full-month amount.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim oConcepto As CLS_CONCEPTO
        Dim oAnuales As CLS_COLLECTION_CONCEPTOS
        Dim oPeriodo As CLS_PERIODO
        Dim oTrabajador As CLS_TRABAJADORc
        Dim dias_mes, sbc As Double
        Dim oImporteSegundoCalculo As Double
        Dim porcInfonavit As Double = 0, oSalMin As Double, oFactor As Double

        Dim aRows() As DataRow

        Try
            oPeriodo = mPERIODO
            oAnuales = mANUALES
            oTrabajador = mTRABAJADOR

            dias_mes = Date.DaysInMonth(oPeriodo.FechaInicial.Year, oPeriodo.FechaInicial.Month)

            With mCONCEPTOS 'oCONCEPTO
                oConcepto = mCONCEPTOS("56")

                ' A capture takes the first nonzero of Cap1, Cap2 and Cap3, or zero, and returns
                ' before any credit logic runs.
                If oConcepto.Capturado Then
                    If oConcepto.Cap1 <> 0 Then

                        oConcepto.Total = oConcepto.Cap1
                    ElseIf oConcepto.Cap2 <> 0 Then

                        oConcepto.Total = oConcepto.Cap2
                    ElseIf oConcepto.Cap3 <> 0 Then

                        oConcepto.Total = oConcepto.Cap3
                    Else

                        oConcepto.Total = 0
                    End If
                    Exit Function
                Else
                    ' Tipo_mov_infonavit 1 zeroes the deduction outright. Credit types outside 1
                    ' to 4 fall through and leave the Total unchanged.
                    If mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                        oConcepto.Total = 0
                        Exit Function
                    End If

                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then

                        ' Proportional mode starts from DiasCalculoInfonavit and subtracts one day
                        ' per matching row in gdtFALTAS and gdtINCAPACIDADES. Rows count when
                        ' dated from FechaIniciaCredito through the period end. The result is
                        ' floored at zero: 15 days with 2 faltas and 1 incapacity give 12.
                        If mTRABAJADOR.InfonavitProporcional Then 'con base en los dias faltistas
                            Dim diasfaltasAINFONAVIT As Integer, sql As String, FilasTabla() As DataRow
                            oFactor = mTRABAJADOR.DiasCalculoInfonavit

                            ' Single quotes in the worker key are doubled so that the DataTable
                            ' filter expression stays well formed.
                            sql = "(cve146='" & oTrabajador.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(oTrabajador.FechaIniciaCredito, "dd/MM/yyyy") & "' and " & _
                                            "fha194<='" & Format(oPeriodo.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            FilasTabla = gdtFALTAS.Select(sql)
                            diasfaltasAINFONAVIT = FilasTabla.Length

                            sql = "(CLAVE_TRABAJADOR='" & oTrabajador.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(oTrabajador.FechaIniciaCredito, "dd/MM/yyyy") & "' and " & _
                                            "FECHA<='" & Format(oPeriodo.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            FilasTabla = gdtINCAPACIDADES.Select(sql)
                            diasfaltasAINFONAVIT += FilasTabla.Length

                            oFactor -= diasfaltasAINFONAVIT

                            If oFactor <= 0 Then oFactor = 0
                        Else
                            'el cálculo de infonavit se hace con base en los dias reales de nómina
                            oFactor = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            oFactor -= mCONCEPTOS("DAUS").Total 'descuento de dìas ausentes c/vigilantes

                        End If

                        ' From here on, dias_mes holds DiasTopeInfonavit rather than calendar
                        ' days. It sizes the full-period comparison amount.
                        dias_mes = mTRABAJADOR.DiasTopeInfonavit

                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then

                            ' For credits granted on or before the cutoff, the percentage comes
                            ' from the gdtDESCUENTOsINFONAVIT row whose range holds sbc. A
                            ' ValorCredito of 20, 25 or 30 picks the matching column; any other
                            ' value is used directly. With no matching row, porcInfonavit stays 0.
                            If mTRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998") Then 'Formula vieja

                                oSalMin = GetSalarioMinimo_(oTrabajador, oPeriodo)
                                ' sbc is the salary in minimum wages: integrated 750 over minimum
                                ' 250 gives 3, which matches the row where Rango_inferior < 3 <=
                                ' Rango_superior.
                                sbc = oTrabajador.SueldoIntegrado / oSalMin

                                aRows = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & sbc & " AND Rango_superior >= " & sbc)
                                If aRows.Length > 0 Then
                                    If oTrabajador.ValorCredito = 20 Then
                                        porcInfonavit = aRows(0)("20%")
                                    ElseIf oTrabajador.ValorCredito = 25 Then
                                        porcInfonavit = aRows(0)("25%")
                                    ElseIf oTrabajador.ValorCredito = 30 Then
                                        porcInfonavit = aRows(0)("30%")
                                    Else
                                        porcInfonavit = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                porcInfonavit = mTRABAJADOR.ValorCredito
                            End If 'End If mTRABAJADOR.FechaOtorgamiento <= Cdate("30/1/1998")

                            ' Types 1 and 4 charge a percentage of the integrated salary over
                            ' oFactor days. For example, 20 percent of 500 over 14 days is 1400.
                            oConcepto.Total = porcInfonavit * (mTRABAJADOR.SueldoIntegrado * oFactor) / 100
                            oImporteSegundoCalculo = mTRABAJADOR.SueldoIntegrado * dias_mes * (porcInfonavit / 100)

                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' Type 2 treats ValorCredito as a monthly amount spread over 30 days,
                            ' so 3000 over 15 days gives 1500.
                            oConcepto.Total = mTRABAJADOR.ValorCredito / 30 * oFactor
                            oImporteSegundoCalculo = mTRABAJADOR.ValorCredito
                            oImporteSegundoCalculo = oImporteSegundoCalculo / 30 * dias_mes

                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            oSalMin = gPARAMS02.SalarioMinimoDf
                            ' Type 3 treats ValorCredito as a multiple of the DF minimum per
                            ' month. With minimum 250, value 20 and 15 days, 250*20/30*15 = 2500.
                            oConcepto.Total = oSalMin * mTRABAJADOR.ValorCredito / 30 * oFactor
                            oImporteSegundoCalculo = oSalMin * mTRABAJADOR.ValorCredito
                            oImporteSegundoCalculo = oImporteSegundoCalculo / 30 * dias_mes

                            ' At month end, once month-to-date plus current DVIG and SEPD reach 30
                            ' days, any shortfall is added to the Total and stored in Cap3. The
                            ' shortfall is the full-month amount minus what was deducted earlier
                            ' this month and in this period. A surplus is never refunded: full
                            ' month 5000, with 2400 earlier and 2500 now, adds 100.
                            If oPeriodo.IsMesFin = True AndAlso mANUALES("DVIG").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total >= 30 Then
                                If oConcepto.Total > 0 Then
                                    Dim difCredito As Double
                                    difCredito = oImporteSegundoCalculo - (mANUALES("56").AcumuladoMensual + oConcepto.Total)
                                    If difCredito > 0 Then
                                        oConcepto.Cap3 = difCredito
                                        oConcepto.Total += difCredito
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If 'end if capturado
            End With ' concepto

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The first nonzero of Cap1, Cap2 and Cap3 becomes the 56A Total. Capturado is not checked,
    ''' and all zeros leave the Total unchanged.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS ' concepto

                If mCONCEPTOS("56A").Cap1 <> 0 Then

                    mCONCEPTOS("56A").Total = mCONCEPTOS("56A").Cap1
                ElseIf mCONCEPTOS("56A").Cap2 <> 0 Then

                    mCONCEPTOS("56A").Total = mCONCEPTOS("56A").Cap2
                ElseIf mCONCEPTOS("56A").Cap3 <> 0 Then

                    mCONCEPTOS("56A").Total = mCONCEPTOS("56A").Cap3
                End If
            End With ' concepto
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture chain for 56C; when all three captures are zero the existing Total is kept.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                If mCONCEPTOS("56C").Cap1 <> 0 Then

                    mCONCEPTOS("56C").Total = mCONCEPTOS("56C").Cap1
                ElseIf mCONCEPTOS("56C").Cap2 <> 0 Then

                    mCONCEPTOS("56C").Total = mCONCEPTOS("56C").Cap2
                ElseIf mCONCEPTOS("56C").Cap3 <> 0 Then

                    mCONCEPTOS("56C").Total = mCONCEPTOS("56C").Cap3

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 58 uses Cap1, or zero. An uncaptured 58 is set to the fixed CuotaSindicalMonto
    ''' only at month end, for workers whose CategoriaFactor is S and whose 01 total is positive.
    ''' Any other uncaptured case leaves the Total as it was.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If mCONCEPTOS("58").Capturado = True Then
                    If mCONCEPTOS("58").Cap1 <> 0 Then

                        mCONCEPTOS("58").Total = mCONCEPTOS("58").Cap1
                    Else

                        mCONCEPTOS("58").Total = 0
                    End If
                ElseIf mPERIODO.IsMesFin AndAlso (mTRABAJADOR.CategoriaFactor.Trim = "S" And mCONCEPTOS("01").Total > 0) Then

                    mCONCEPTOS("58").Total = gPARAMS02.CuotaSindicalMonto
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function
  
End Class
