' Computes the totals of the payroll deduction concepts keyed "51C" through "56C" for one worker
' and period, as partial members of CLS_DRYCLEAN. Each method works on the shared mCONCEPTOS
' collection. A concept marked Capturado, or one with a non-zero Cap1, Cap2 or Cap3, takes its
' Total from those entered values. Most methods otherwise derive the Total from other concepts'
' totals, monthly accumulations in mANUALES, credit balances, worker fields or global tables.
' Several methods read totals that others write, so the caller must already have set "45", "42",
' "PERC", "51", "51A", "52" and "NOGR" before d_53_VALES_DESPENSA_, d_54_FONDO_AHORRO_ and
' d_55_PENSION_ALIMENTICIA_ run. Each method catches its own exceptions and shows them in a
' message box, so a failure leaves that concept partly computed and the run goes on.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_DRYCLEAN
    Implements I_FORMULARIO
    ''' <summary>
    ''' When "51C" is captured, its Total is Cap1. Otherwise every balance row keyed "51C" adds to
    ''' Total the smaller of its installment and its remaining balance, and sets Saldo to what is
    ''' left. For example, Saldo 500 and Descuento 200 add 200 and leave Saldo 300, while Saldo 150
    ''' and Descuento 200 add 150 and leave Saldo 0. Total is added to, not reset, so the result
    ''' builds on whatever value the caller left in it.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                ' With no balance collection the Total is left unchanged rather than zeroed.
                If mSALDOS Is Nothing = False Then
                    Dim lSALDO As CLS_SALDOS
                    For Each lSALDO In mSALDOS
                        If lSALDO.ClaveConcepto = "51C" Then
                            Dim saldo_credito As Double = lSALDO.Saldo - lSALDO.Descuento
                            ' When the difference is exactly zero, the whole Saldo is taken, which
                            ' equals the installment, and Saldo becomes 0. With several matching
                            ' rows Total adds them all up, but Saldo keeps only the last row's
                            ' remainder.
                            mCONCEPTOS("51C").Total += IIf(saldo_credito > 0, lSALDO.Descuento, lSALDO.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(saldo_credito > 0, saldo_credito, 0)
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            ' The exception is swallowed after the message, so whatever was already assigned to
            ' the concept stays in place.
            Windows.Forms.MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes the first non-zero of Cap1, Cap2 and Cap3, in that order, without checking Capturado.
    ''' For example, Cap1 = 0 and Cap2 = 120 give 120. If all three are zero, Total keeps its
    ''' previous value.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51E").Cap1 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap1
                ElseIf .Item("51E").Cap2 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap2
                ElseIf .Item("51E").Cap3 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap3
                End If
            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept "52" by one of three paths. A captured value gives Cap1. A daily wage at or
    ''' below gPARAMS02.SalarioMinimoDf gives zero. In all other cases the Total is the sum of five
    ''' rate-times-salary-times-days parts, using the newest dbPORCIMSS rate row, and "52A" is reset
    ''' to 0. Only that last path touches "52A". d_55_PENSION_ALIMENTICIA_ later reads the Total of
    ''' "52".
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim lconcepto As CLS_CONCEPTO
        Try
            With mCONCEPTOS
                Dim lPERIODO As CLS_PERIODO = mPERIODO

                Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim lANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim lSalarioMinimoZona As Double = gPARAMS02.SalarioMinimoDf
                Dim lSalarioMinimo As Double = GetSalarioMinimo_(lTRABAJADOR, lPERIODO)

                Dim lDiasMes As Double = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                Dim lAusentismos, lAusentismos_SBC As Double

                lAusentismos_SBC = lANUALES("DAUS").AcumuladoMensual - lANUALES("DIASP").AcumuladoMensual
                lAusentismos_SBC -= (lANUALES("DINCAP").AcumuladoMensual + lANUALES("DIASM").AcumuladoMensual + lANUALES("DIAST").AcumuladoMensual)

                Dim lBim As Double = 0
                If lBim >= 7 Then lAusentismos_SBC = lAusentismos_SBC - 7 Else lAusentismos_SBC = 0
                ' Absence days of the current period are DAUS minus DIASP, DINCAP, DIASM and
                ' DIAST. For example, DAUS 3, DIASP 1 and DIASM 1 give 1.
                Dim lAusentismos_SBC_OC As Double = .Item("DAUS").Total - .Item("DIASP").Total
                lAusentismos_SBC_OC -= (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                Dim lTOTAL_AUSENTISMO As Double = lAusentismos_SBC + lAusentismos_SBC_OC
                lTOTAL_AUSENTISMO = IIf(lTOTAL_AUSENTISMO < 0, 0, lTOTAL_AUSENTISMO)
                ' Day base for the quota multipliers: the sum of DVIG, DVAC, DPEND, DIASC, SEPD,
                ' DFXV and DPXP, less DIASP.
                lAusentismos = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DIASC").Total + .Item("SEPD").Total + .Item("DFXV").Total - .Item("DIASP").Total + .Item("DPXP").Total


                Dim SumDaus As Double = 0
                If lDiasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(lTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then SumDaus = 1
                lconcepto = mCONCEPTOS("52")

                ' lVigentes, lPendientes and lAdicional are built from the same expression. The
                ' two *_Primas values leave out lAusentismos_SBC_OC. For example, with
                ' lAusentismos 14, lAusentismos_SBC_OC 1 and DIASM 1, the first three are 14 and
                ' the *_Primas values are 13.
                Dim lVigentes = (lAusentismos + lAusentismos_SBC_OC - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total))
                Dim lPendientes = (lAusentismos + lAusentismos_SBC_OC - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total))
                Dim lAdicional = (lAusentismos + lAusentismos_SBC_OC - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total))
                Dim lVigentes_Primas = lAusentismos - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                Dim lAdicional_Primas = lAusentismos - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                ' A captured value wins, and "52A" is not touched on this path.
                If lconcepto.Capturado Then
                    lconcepto.Total = lconcepto.Cap1
                ElseIf lTRABAJADOR.SueldoDiario <= lSalarioMinimoZona Then
                    mCONCEPTOS("52").Total = 0
                Else
                    Dim Prima_Vacacional As Double = (mCONCEPTOS("DVAC").Total * mCONCEPTOS("21").Total + mCONCEPTOS("30").Total) / 365
                    Dim Factor As Double = (mCONCEPTOS("10").Total + mCONCEPTOS("19").Total + mCONCEPTOS("18").Total + mCONCEPTOS("17").Total + mCONCEPTOS("45").Total) / (lAusentismos)

                    Dim lSueldoIntegrado As Double = lTRABAJADOR.SueldoIntegrado

                    ' The FECHA filter keeps rate rows dated up to the current moment, and the
                    ' descending sort puts the most recent of them at index 0. If no row
                    ' qualifies, every rate stays 0 and the computed Total comes out 0.
                    Dim lPorcImss() As System.Data.DataRow = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                    Dim PatronalCuotaIvcm, PatronalPrestacionFija, PatronalCuotaRiesgo, PatronalInvalidezVida, ObreroCuotaVitalicia As Double
                    ' These two hold the cvst and ivst columns as multiples of the zone minimum
                    ' used for capping. Because they are Integer, fractional column values are
                    ' rounded when assigned.
                    Dim ObreroInvalidezVida, PatronalInvalidezVidaST As Integer

                    If lPorcImss.Length > 0 Then
                        With lPorcImss(0)
                            ' A DBNull column falls back to 0, so a partly filled rate row still
                            ' produces a result.
                            PatronalCuotaIvcm = IIf(Not IsDBNull(.Item("cpt")), .Item("cpt"), 0)
                            PatronalPrestacionFija = IIf(Not IsDBNull(.Item("pdt")), .Item("pdt"), 0)
                            PatronalCuotaRiesgo = IIf(Not IsDBNull(.Item("crpt")), .Item("crpt"), 0)
                            PatronalInvalidezVida = IIf(Not IsDBNull(.Item("ivt")), .Item("ivt"), 0)
                            ObreroCuotaVitalicia = IIf(Not IsDBNull(.Item("cvt")), .Item("cvt"), 0)
                            ObreroInvalidezVida = IIf(Not IsDBNull(.Item("cvst")), .Item("cvst"), 0)
                            PatronalInvalidezVidaST = IIf(Not IsDBNull(.Item("ivst")), .Item("ivst"), 0)
                        End With
                    End If

                    Dim lDias_Imss_Vigentes = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DIASC").Total + .Item("SEPD").Total + SumDaus + .Item("DFXV").Total + .Item("DPXP").Total
                    Dim lDias_Incap_Falt = .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total
                    If lPERIODO.Categoria = "QUINCENAL" And lDias_Incap_Falt >= 15 Then
                        lDias_Imss_Vigentes = lDias_Imss_Vigentes - SumDaus
                    End If
                    Dim lDias_Imss_Vacaciones As Double = .Item("DAUS").Total - lDias_Incap_Falt
                    lDias_Imss_Vigentes = IIf(lDias_Imss_Vigentes <= 0, 0, lDias_Imss_Vigentes)
                    lDias_Incap_Falt = IIf(lDias_Incap_Falt <= 0, 0, lDias_Incap_Falt)
                    lDias_Imss_Vacaciones = IIf(lDias_Imss_Vacaciones <= 0, 0, lDias_Imss_Vacaciones)
                    If lDias_Imss_Vigentes < lDias_Incap_Falt + lDias_Imss_Vacaciones Then lDias_Incap_Falt = 0

                    ' This part applies only to the integrated salary above three times the zone
                    ' minimum. With a zone minimum of 200, a salary of 500 gives a negative
                    ' excess, clamped to 0. A salary of 800, a cpt of 1.1 and 14 days give 200 ×
                    ' 0.011 × 14 = 30.8.
                    Dim patronal_CSI As Double = (lSueldoIntegrado - (lSalarioMinimoZona * 3)) * (PatronalCuotaIvcm / 100) * lVigentes
                    If patronal_CSI < 0 Then patronal_CSI = 0
                    ' The next two parts apply their rates to the full integrated salary, with no
                    ' floor or cap.
                    Dim patronal_PF As Double = lSueldoIntegrado * (PatronalPrestacionFija / 100) * lPendientes
                    Dim Patronal_CuotaRiesgo As Double = lSueldoIntegrado * (PatronalCuotaRiesgo / 100) * lAdicional
                    Dim Patronal_InvalidezVidaST As Double
                    ' The salary base is capped at ivst times the zone minimum. With ivst 25 and a
                    ' zone minimum of 200 the cap is 5000, so a salary of 6000 is charged as 5000
                    ' at the ivt rate times lVigentes_Primas.
                    If lTRABAJADOR.SueldoIntegrado >= (PatronalInvalidezVidaST * lSalarioMinimoZona) Then
                        Patronal_InvalidezVidaST = lSalarioMinimoZona * PatronalInvalidezVidaST * (PatronalInvalidezVida / 100) * lVigentes_Primas
                    Else
                        Patronal_InvalidezVidaST = lTRABAJADOR.SueldoIntegrado * (PatronalInvalidezVida / 100) * lVigentes_Primas
                    End If
                    Dim Obrero_InvalidezVida As Double
                    ' Same capping, this time with the cvst multiple and the cvt rate, applied
                    ' over lAdicional_Primas.
                    If lTRABAJADOR.SueldoIntegrado >= (ObreroInvalidezVida * lSalarioMinimoZona) Then
                        Obrero_InvalidezVida = lSalarioMinimoZona * ObreroInvalidezVida * (ObreroCuotaVitalicia / 100) * lAdicional_Primas
                    Else
                        Obrero_InvalidezVida = lTRABAJADOR.SueldoIntegrado * (ObreroCuotaVitalicia / 100) * lAdicional_Primas
                    End If
                    If patronal_CSI < 0 Then patronal_CSI = 0
                    ' "52" gets the sum of the five parts, and "52A" is cleared only on this
                    ' computed path.
                    .Item("52").Total = patronal_CSI + patronal_PF + Patronal_CuotaRiesgo + Patronal_InvalidezVidaST + Obrero_InvalidezVida
                    .Item("52A").Total = 0
                End If
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured "53" overwrites both "53" and "45" with Cap1. Otherwise "53" copies the Total of
    ''' "45", so "45" must be computed before this runs.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                    .Item("45").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Without a capture, the Total already in "53A" is kept. That Total is added to "PGR1" on
    ''' every call, so a second call would count it twice. Exento is forced to 0, which makes
    ''' Gravado equal to the full Total.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("53A").Capturado Then
                    .Item("53A").Total = .Item("53A").Cap1
                End If
                .Item("PGR1").Total += .Item("53A").Total
                .Item("53A").Exento = 0
                .Item("53A").Gravado = .Item("53A").Total - .Item("53A").Exento
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as "53A": the captured or existing Total is added to "PGR1", and all of it is
    ''' marked Gravado.
    ''' </summary>
    Public Function d_53B_C_SINDICAL_ORDINARIA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("53B").Capturado Then
                    .Item("53B").Total = .Item("53B").Cap1
                End If
                .Item("PGR1").Total += .Item("53B").Total
                .Item("53B").Exento = 0
                .Item("53B").Gravado = .Item("53B").Total - .Item("53B").Exento
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_53B_C_SINDICAL_ORDINARIA : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured value gives Cap1. Otherwise the worker's contract and credit data are loaded
    ''' before CategoriaFactor and TipoContratacion are read. Only a CategoriaFactor starting with
    ''' "S" is charged. EVENTUAL contracts pay the fixed factor times DVIG + SEPD + DFXV, so 15 days
    ''' give 15 times that factor. Other contracts pay 10, but only in a month-end period. Every
    ''' other case leaves Total unchanged.
    ''' </summary>
    Public Function d_53C_CUOTASINDPRODEFUNCION(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        If mCONCEPTOS("53C").Capturado Then
                            mCONCEPTOS("53C").Total = mCONCEPTOS("53C").Cap1
                        Else
                            mTRABAJADOR.GetTrabajadorDatosContrato()
                            mTRABAJADOR.GetTrabajadorDatosInfonavit()
                            If Mid(mTRABAJADOR.CategoriaFactor, 1, 1) = "S" Then
                                If mTRABAJADOR.TipoContratacion.Trim() = "EVENTUAL" Then
                                    mCONCEPTOS("53C").Total = 0.3287678438747263 * (mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DFXV").Total)
                                ' Inside the nested With blocks, .IsMesFin binds to the innermost
                                ' one, mPERIODO.
                                ElseIf .IsMesFin Then
                                    mCONCEPTOS("53C").Total = 10
                                End If
                            End If
                            mCONCEPTOS("53C").Total = mCONCEPTOS("53C").Total
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_53C_CUOTASINDPRODEFUNCION : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured "54" with a non-zero Cap1 sets "54" and "54A" to Cap1. A captured "54" with Cap1
    ''' = 0 leaves both untouched. If "54" is not captured, both copy the Total of "42", which must
    ''' already be computed.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("54").Capturado Then
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                End If
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured value gives Cap1. Otherwise the worker's kardex is loaded, and
    ''' CLS_CONCEPTO.CalculaPensionAlimenticia receives the company, worker, payroll type and period
    ''' keys, the totals of PERC, 51, 51A and 52, six zero arguments, and NOGR. Those totals must
    ''' therefore be final before this runs.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS("55").Capturado Then
                            mCONCEPTOS("55").Total = mCONCEPTOS("55").Cap1
                        Else
                            mTRABAJADOR.LoadKardexBasico()
                            mCONCEPTOS("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, mPERIODO.TipoNomina, mPERIODO.Clave, mCONCEPTOS("PERC").Total, mCONCEPTOS("51").Total, mCONCEPTOS("51A").Total, mCONCEPTOS("52").Total, 0, 0, 0, 0, 0, 0, mCONCEPTOS("NOGR").Total)
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as "53A": the captured or existing Total is added to "PGR1", and all of it is
    ''' marked Gravado.
    ''' </summary>
    Public Function d_55A_PENSION_ALIMENTICIA2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("55A").Capturado Then
                    .Item("55A").Total = .Item("55A").Cap1
                End If
                .Item("PGR1").Total += .Item("55A").Total
                .Item("55A").Exento = 0
                .Item("55A").Gravado = .Item("55A").Total - .Item("55A").Exento

            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_55A_PENSION_ALIMENTICIA2 : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept "56". A captured concept takes the first non-zero Cap value, or 0.
    ''' Otherwise a worker whose Tipo_mov_infonavit is PERCIBE_MOVIMIENTO gets 0 and the method
    ''' returns early. Only the four TipoCredito values listed below are computed; any other type
    ''' leaves Total unchanged. The charge is a day count times either a salary percentage, a fixed
    ''' amount or a minimum-wage multiple.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim lconcepto As CLS_CONCEPTO
        Dim lCONCEPTO_MONTO_CREDITO_INFO As Double = 0

        Try
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            Dim lCONCEPTO_DIAS_INFO As Double
            Dim lDIAS_COTIZADOS_INFONAVIT As Double
            Dim lDiasCalculo_Infonavit As Double
            Dim lDiasMes As Double = Date.DaysInMonth(lPERIODO.FechaInicial.Year, lPERIODO.FechaInicial.Month)
            Dim lSueldoMinimo_Sm As Double

            Dim lDv1998 As DataRow()

            With mCONCEPTOS
                lconcepto = .Item("56")

                Dim lDiasDescontar As Integer
                Dim lFiltro As String
                Dim lFilas As DataRow()

                If lconcepto.Capturado Then
                    If lconcepto.Cap1 <> 0 Then
                        lconcepto.Total = lconcepto.Cap1
                    ElseIf lconcepto.Cap2 <> 0 Then
                        lconcepto.Total = lconcepto.Cap2
                    ElseIf lconcepto.Cap3 <> 0 Then
                        lconcepto.Total = lconcepto.Cap3
                    Else
                        lconcepto.Total = 0
                    End If
                Else
                    If mTRABAJADOR.Tipo_mov_infonavit = TIPO_ACCION_INFONAVIT.PERCIBE_MOVIMIENTO Then
                        lconcepto.Total = 0
                        ' The early return ends the method before any day or amount is computed.
                        Return Nothing
                    End If

                    If mTRABAJADOR.TipoCredito = TIPO_CREDITO_INFONAVIT.VSM_PORCENTAJE_MAS_4_BIMESTRES_ATRASO Or _
                       mTRABAJADOR.TipoCredito = TIPO_CREDITO_INFONAVIT.CUOTA_FIJA_PESOS Or _
                       mTRABAJADOR.TipoCredito = TIPO_CREDITO_INFONAVIT.VSM_MAS_MONTO_CREDITO_DECIMAL Or _
                       mTRABAJADOR.TipoCredito = TIPO_CREDITO_INFONAVIT.VSM_MAS_MONTO_CREDITO_MAS_4_BIMESTRES_ATRASO Then

                        ' Proportional credits start from DiasCalculoInfonavit plus DFXV and
                        ' subtract one day for each absence row of type F, O, P, R or S and each
                        ' incapacity row of type I, M or T. Only rows between the credit start and
                        ' the period end count. The result is floored at 0. Non-proportional
                        ' credits add up the period's day concepts, less DAUS, with no floor.
                        If mTRABAJADOR.InfonavitProporcional Then
                            lDiasCalculo_Infonavit = mTRABAJADOR.DiasCalculoInfonavit + mCONCEPTOS("DFXV").Total
                            lFiltro = "(cve146='" & lTRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(lTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(lPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            lFilas = gdtFALTAS.Select(lFiltro)
                            lDiasDescontar = lFilas.Length
                            lFiltro = "(CLAVE_TRABAJADOR='" & lTRABAJADOR.Clave.Trim() & "') and (FECHA>='" & Format(lTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(lPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            lFilas = gdtINCAPACIDADES.Select(lFiltro)
                            lDiasDescontar = lDiasDescontar + lFilas.Length
                            lDiasCalculo_Infonavit -= lDiasDescontar
                            If lDiasCalculo_Infonavit <= 0 Then lDiasCalculo_Infonavit = 0
                        Else
                            lDiasCalculo_Infonavit = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DFXV").Total
                            lDiasCalculo_Infonavit -= mCONCEPTOS("DAUS").Total
                        End If

                        ' The cap days feed lDIAS_COTIZADOS_INFONAVIT, an amount for a full
                        ' stretch of cap days. Only the month-end top-up in the
                        ' VSM_MAS_MONTO_CREDITO_DECIMAL branch reads it.
                        lCONCEPTO_DIAS_INFO = mTRABAJADOR.DiasTopeInfonavit

                        If mTRABAJADOR.TipoCredito = TIPO_CREDITO_INFONAVIT.VSM_PORCENTAJE_MAS_4_BIMESTRES_ATRASO Or _
                           mTRABAJADOR.TipoCredito = TIPO_CREDITO_INFONAVIT.VSM_MAS_MONTO_CREDITO_MAS_4_BIMESTRES_ATRASO Then

                            ' For credits granted on or before the cutoff in the code, the
                            ' percentage is looked up by the integrated salary expressed in
                            ' minimum wages. The matching row has a lower bound below that value
                            ' and an upper bound at or above it. For example, a salary of 600 with
                            ' a minimum of 200 gives 3. A ValorCredito of 20, 25 or 30 picks the
                            ' column of that name. Any other value is used as the percentage
                            ' itself. If no row matches, the percentage stays 0.
                            If lTRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998") Then
                                Dim ldDv1998_sm As Double = GetSalarioMinimo_(lTRABAJADOR, lPERIODO)
                                Dim ldDv1998_lSueldoIntegrado_dh As Double = lTRABAJADOR.SueldoIntegrado / ldDv1998_sm
                                lDv1998 = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & ldDv1998_lSueldoIntegrado_dh & " AND Rango_superior >= " & ldDv1998_lSueldoIntegrado_dh)
                                If lDv1998.Length > 0 Then
                                    If lTRABAJADOR.ValorCredito = 20 Then
                                        lCONCEPTO_MONTO_CREDITO_INFO = lDv1998(0)("20%")
                                    ElseIf lTRABAJADOR.ValorCredito = 25 Then
                                        lCONCEPTO_MONTO_CREDITO_INFO = lDv1998(0)("25%")
                                    ElseIf lTRABAJADOR.ValorCredito = 30 Then
                                        lCONCEPTO_MONTO_CREDITO_INFO = lDv1998(0)("30%")
                                    Else : lCONCEPTO_MONTO_CREDITO_INFO = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else : lCONCEPTO_MONTO_CREDITO_INFO = mTRABAJADOR.ValorCredito
                            End If

                            ' For example, a rate of 20, an integrated salary of 500 and 15 days
                            ' give 20 × 7500 / 100 = 1500.
                            lconcepto.Total = lCONCEPTO_MONTO_CREDITO_INFO * (mTRABAJADOR.SueldoIntegrado * lDiasCalculo_Infonavit) / 100
                            lDIAS_COTIZADOS_INFONAVIT = mTRABAJADOR.SueldoIntegrado * lCONCEPTO_DIAS_INFO * (lCONCEPTO_MONTO_CREDITO_INFO / 100)

                        ElseIf mTRABAJADOR.TipoCredito = TIPO_CREDITO_INFONAVIT.CUOTA_FIJA_PESOS Then

                            ' A fixed-amount credit charges ValorCredito for each period, whatever
                            ' the day count.
                            lconcepto.Total = mTRABAJADOR.ValorCredito
                            lDIAS_COTIZADOS_INFONAVIT = mTRABAJADOR.ValorCredito
                            lDIAS_COTIZADOS_INFONAVIT = lDIAS_COTIZADOS_INFONAVIT / 30 * lCONCEPTO_DIAS_INFO

                        ElseIf mTRABAJADOR.TipoCredito = TIPO_CREDITO_INFONAVIT.VSM_MAS_MONTO_CREDITO_DECIMAL Then
                            ' Uses the global zone minimum, not GetSalarioMinimo_. For example, a
                            ' minimum of 200, a ValorCredito of 1.5 and 15 days with a
                            ' CategoriaFactor starting with "C" give 200 × 1.5 × 2 / 60 × 15 =
                            ' 150. Other categories divide by the period's Dias_Bim instead of 60.
                            lSueldoMinimo_Sm = gPARAMS02.SalarioMinimoDf

                            If Mid(mTRABAJADOR.CategoriaFactor, 1, 1) = "C" Then
                                lconcepto.Total = lSueldoMinimo_Sm * mTRABAJADOR.ValorCredito * 2 / 60 * lDiasCalculo_Infonavit
                            Else
                                lconcepto.Total = lSueldoMinimo_Sm * mTRABAJADOR.ValorCredito * 2 / lPERIODO.Dias_Bim * lDiasCalculo_Infonavit
                            End If

                            lDIAS_COTIZADOS_INFONAVIT = lSueldoMinimo_Sm * mTRABAJADOR.ValorCredito
                            lDIAS_COTIZADOS_INFONAVIT = lDIAS_COTIZADOS_INFONAVIT / 30 * lCONCEPTO_DIAS_INFO

                            ' In a month-end period, once the month's accumulated and current DVIG
                            ' + SEPD reach 30 and the Total is positive, the month is topped up to
                            ' its full-month target. For example, with a target of 300, an
                            ' accumulated "56" of 140 and a current Total of 150, Df is 10. That
                            ' 10 is stored in Cap3 and added, so Total becomes 160. A negative or
                            ' zero Df changes nothing.
                            If lPERIODO.IsMesFin Then
                                If lANUALES("DVIG").AcumuladoMensual + lANUALES("SEPD").AcumuladoMensual _
                                + mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total >= 30 Then
                                    If lconcepto.Total > 0 Then
                                        Dim Df As Double = lDIAS_COTIZADOS_INFONAVIT - (lANUALES("56").AcumuladoMensual + lconcepto.Total)
                                        If Df > 0 Then
                                            lconcepto.Cap3 = Df
                                            lconcepto.Total += Df
                                        End If
                                    End If

                                End If
                            End If

                        End If
                    End If
                End If

            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first non-zero of Cap1, Cap2 and Cap3. If all three are zero, the previous Total
    ''' is kept.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56A").Cap1 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap1
                ElseIf .Item("56A").Cap2 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap2
                ElseIf .Item("56A").Cap3 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap3
                End If
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rule as "56A", applied to "56C": the first non-zero Cap value, or the unchanged Total.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("56C").Cap1 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap1
                ElseIf .Item("56C").Cap2 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap2
                ElseIf .Item("56C").Cap3 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap3
                End If
            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function
End Class
