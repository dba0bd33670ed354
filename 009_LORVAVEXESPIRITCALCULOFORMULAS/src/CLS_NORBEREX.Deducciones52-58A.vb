' Computes the payroll deduction concepts 52 through 58A for one worker and one period, writing
' each result into the Total (and sometimes Saldo) of entries in the passed concept collection
' rather than returning it. Most methods share one pattern: if the concept is Capturado, a
' captured value becomes the Total, usually the first nonzero of Cap1, Cap2 and Cap3. Otherwise a
' formula over day counters, worker data, gPARAMS02 parameters, a rate table or balance records is
' applied. Some methods read Totals written elsewhere: 55 reads 52, 53A, 42 and PERC, 56B reads
' 56, and 54D reads PERC and 29, so those values must be in place first. Every method catches any
' exception, shows it with its own name in a message box and returns Nothing.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_NORBEREX
    Implements I_FORMULARIO
#Region " MÉTODOS IMPLEMENTADOS "


    ''' <summary>
    ''' Fills concept 52 either from a captured value or from rates in the latest dbPORCIMSS row.
    ''' Five components are computed, each floored at zero: master, seguro, infonavit, ivt and cvt.
    ''' master, seguro and infonavit use the day sum DVIG+DVAC+DINCAP+DIASM+DIAST. ivt and cvt also
    ''' add DAUS.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim dSMGDF As Double
            Dim DIAS_PER As Double
            Dim cBANCARIO As CLS_CONCEPTO
            cBANCARIO = mCONCEPTOS.Item("52")


            ' Both values take UMA_Diario when concept 52 has AplicaUma = "SI", and
            ' SalarioMinimoDf otherwise. multUMA sets the three-times threshold for master, and
            ' valorUMA sets the caps for ivt and cvt.
            Dim multUMA As Double = IIf(mCONCEPTOS.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim valorUMA As Double = IIf(mCONCEPTOS.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim sc_dias_pagoHE As Double
            Dim sc_dvac As Double
            Dim sc_dvig As Double
            Dim sc_dicg As Double
            Dim sc_dincap As Double
            Dim sc_diasm As Double
            Dim DVIG As Double
            Dim DVAC As Double
            Dim DINCAP As Double
            Dim DIASM As Double
            Dim DIAST As Double
            Dim DAUS As Double
            Dim iAusentismos As Double

            '' INICIALIZACIÓN DE VARIABLES
            With mCONCEPTOS
                ' Totals are kept as Double, so half days such as 7.5 or 6.5 are kept
                ' as they are. DVIG already includes DICG, and DAUS
                ' includes DIPE.
                DVIG = .Item("DVIG").Total + .Item("DICG").Total
                DVAC = .Item("DVAC").Total
                DINCAP = .Item("DINCAP").Total
                DIASM = .Item("DIASM").Total
                DIAST = .Item("DIAST").Total
                DAUS = .Item("DAUS").Total + .Item("DIPE").Total
            End With

            Dim ClaveSucursal As String = mTRABAJADOR.ClaveSucursal


            If mCONCEPTOS.Item("50").Capturado Then
                sc_dias_pagoHE = mTRABAJADOR.DiasTrabajados
                sc_dvac = mCONCEPTOS.Item("DVAC").Total
                iAusentismos = mCONCEPTOS.Item("DPXP").Total
            Else
                sc_dvig = mCONCEPTOS.Item("DVIG").Total
                sc_dicg = mCONCEPTOS.Item("DICG").Total
                iAusentismos = mCONCEPTOS.Item("DPXP").Total
                sc_dincap = mTRABAJADOR.DiasIncapacidad
                sc_diasm = mTRABAJADOR.DiasAusentismo
            End If


            ' Captured path: the first nonzero of Cap1, Cap2 and Cap3 becomes the Total. If all
            ' three are zero, the Total is 0, and none of the rate logic below runs.
            If cBANCARIO.Capturado Then
                If cBANCARIO.Cap1 <> 0 Then
                    cBANCARIO.Total = cBANCARIO.Cap1
                ElseIf cBANCARIO.Cap2 <> 0 Then
                    cBANCARIO.Total = cBANCARIO.Cap2
                ElseIf cBANCARIO.Cap3 <> 0 Then
                    cBANCARIO.Total = cBANCARIO.Cap3
                Else
                    cBANCARIO.Total = 0
                End If
            Else

                dSMGDF = (mCONCEPTOS.Item("DVAC").Total * mCONCEPTOS.Item("21").Total + mCONCEPTOS.Item("30").Total) / 365
                DIAS_PER = (mCONCEPTOS.Item("10").Total + mCONCEPTOS.Item("19").Total + mCONCEPTOS.Item("18").Total + mCONCEPTOS.Item("17").Total + mCONCEPTOS.Item("45").Total) / mTRABAJADOR.DiasTrabajados


                Dim SDI As Double = mTRABAJADOR.SueldoIntegrado

                Dim tPORCENTAJE_IMSS_PATRON As Double
                Dim tPORCENTAJE_IMSS_TRAB As Double
                Dim tPORCENTAJE_INFONAVIT As Double
                Dim tPORCENTAJE_EXCEDENTE As Double
                Dim tPORCENTAJE_CV As Double
                Dim tVecesInfonavit As Integer
                Dim tVecesPrima As Integer
                '' LEER DEL KARDEX DE IMSS EL(LOS) CONCEPTO(S) IMSS
                Dim dtrowsIMSS() As DataRow = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                If dtrowsIMSS.Length > 0 Then
                    Dim dtrowKARD As DataRow = dtrowsIMSS(0)
                    ' A DBNull column becomes 0 instead of raising an error on conversion.
                    tPORCENTAJE_IMSS_PATRON = IIf(Not IsDBNull(dtrowKARD("cpt")), dtrowKARD("cpt"), 0)
                    tPORCENTAJE_IMSS_TRAB = IIf(Not IsDBNull(dtrowKARD("pdt")), dtrowKARD("pdt"), 0)
                    tPORCENTAJE_INFONAVIT = IIf(Not IsDBNull(dtrowKARD("crpt")), dtrowKARD("crpt"), 0)
                    tPORCENTAJE_EXCEDENTE = IIf(Not IsDBNull(dtrowKARD("ivt")), dtrowKARD("ivt"), 0)
                    tPORCENTAJE_CV = IIf(Not IsDBNull(dtrowKARD("cvt")), dtrowKARD("cvt"), 0)
                    tVecesInfonavit = IIf(Not IsDBNull(dtrowKARD("cvst")), dtrowKARD("cvst"), 0)
                    tVecesPrima = IIf(Not IsDBNull(dtrowKARD("ivst")), dtrowKARD("ivst"), 0)

                End If



                ' Only the part of SDI above three times multUMA is charged. Example: SDI 500,
                ' multUMA 100, rate 20 and 15 days give (500 - 300) * 0.20 * 15 = 600. An SDI
                ' below 300 gives a negative value, which the next line turns into 0.
                Dim master As Double = (SDI - (3 * multUMA)) * (tPORCENTAJE_IMSS_PATRON / 100) * (DVIG + DVAC + DINCAP + DIASM + DIAST)
                master = IIf(master < 0, 0, master)
                ' seguro and infonavit apply their rates to the whole SDI over the same day sum as
                ' master.
                Dim seguro As Double = SDI * (tPORCENTAJE_IMSS_TRAB / 100) * (DVIG + DVAC + DINCAP + DIASM + DIAST)
                seguro = IIf(seguro < 0, 0, seguro)
                Dim infonavit As Double = SDI * (tPORCENTAJE_INFONAVIT / 100) * (DVIG + DVAC + DINCAP + DIASM + DIAST)
                infonavit = IIf(infonavit < 0, 0, infonavit)



                Dim ivt As Double

                Dim cvt As Double
                ' The ivt base is SDI capped at tVecesPrima times valorUMA. Example: with valorUMA
                ' 100 and tVecesPrima 25 the cap is 2500, so an SDI of 3000 is charged on 2500 and
                ' an SDI of 800 on 800.
                If mTRABAJADOR.SueldoIntegrado >= (tVecesPrima * valorUMA) Then
                    ivt = valorUMA * tVecesPrima * (tPORCENTAJE_EXCEDENTE / 100) * (DVIG + DVAC + DINCAP + DIASM + DIAST + DAUS)
                    ivt = IIf(ivt < 0, 0, ivt)

                Else
                    ivt = mTRABAJADOR.SueldoIntegrado * (tPORCENTAJE_EXCEDENTE / 100) * (DVIG + DVAC + DINCAP + DIASM + DIAST + DAUS)
                    ivt = IIf(ivt < 0, 0, ivt)
                End If


                ' cvt uses the same capping as ivt, but with tVecesInfonavit as the multiplier and
                ' tPORCENTAJE_CV as the rate.
                If mTRABAJADOR.SueldoIntegrado >= tVecesInfonavit * valorUMA Then
                    cvt = valorUMA * tVecesInfonavit * (tPORCENTAJE_CV / 100) * (DVIG + DVAC + DINCAP + DIASM + DIAST + DAUS)
                    cvt = IIf(cvt < 0, 0, cvt)

                Else
                    cvt = mTRABAJADOR.SueldoIntegrado * (tPORCENTAJE_CV / 100) * (DVIG + DVAC + DINCAP + DIASM + DIAST + DAUS)
                    cvt = IIf(cvt < 0, 0, cvt)
                End If


                ' Total is the sum of the five components whatever the branch prefix.
                If Mid(mTRABAJADOR.ClaveSucursal.Trim, 1, 2) = "29" Then
                    cBANCARIO.Total = master + seguro + infonavit + ivt + cvt
                Else
                    cBANCARIO.Total = master + seguro + infonavit + ivt + cvt
                End If

                ' When SueldoDiario is at or below SalarioMinimoDf, the worker's 52 becomes 0. The
                ' amount is moved instead: PIMTP gets the sum without cvt, and PIMTPC gets cvt
                ' alone.
                If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    cBANCARIO.Total = 0

                    mCONCEPTOS.Item("PIMTP").Total = master + seguro + infonavit + ivt
                    mCONCEPTOS.Item("PIMTPC").Total = cvt
                End If

            End If

        Catch ex As Exception
            ' If an error occurs, the Total keeps whatever was assigned before the failure.
            MessageBox.Show("d_52_Imss : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 53 is only ever set from capture: the first nonzero of Cap1, Cap2 and Cap3, or 0.
    ''' When it is not captured, the Total is forced to 0.
    ''' </summary>
    Public Function d_53_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mCONCEPTOS
                Dim sc_dias_pago As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DICG").Total
                Dim sc_dias_ivss As Double = mTRABAJADOR.DiasIncapacidad
                Dim sc_dias_ausentes As Double = mTRABAJADOR.DiasAusentismo
            End With

            Dim cVales As CLS_CONCEPTO = mCONCEPTOS.Item("53")
            '' Cálculo automático
            If cVales.Capturado Then
                If cVales.Cap1 <> 0 Then
                    cVales.Total = cVales.Cap1
                ElseIf cVales.Cap2 <> 0 Then
                    cVales.Total = cVales.Cap2
                ElseIf cVales.Cap3 <> 0 Then
                    cVales.Total = cVales.Cap3
                Else
                    cVales.Total = 0
                End If
            Else
                cVales.Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_53_ValesDespensa : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Dias_Dsp is DVIG+DVAC+DICG minus incapacity days and absence days, floored at 0. Example: 15
    ''' paid days, 2 incapacity days and 1 absence day give 12.
    ''' </summary>
    Public Function d_53A_DescuentoDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim Dias_Dsp As Double
            With mCONCEPTOS
                Dim sc_dias_pago As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DICG").Total
                Dias_Dsp = sc_dias_pago - mTRABAJADOR.DiasIncapacidad - mTRABAJADOR.DiasAusentismo
                Dias_Dsp = IIf(Dias_Dsp < 0, 0, Dias_Dsp)
            End With

            ' Captured values take the usual first-nonzero rule. Without capture, only company
            ' "01" computes a value, and any other company leaves the Total unchanged.
            Dim cAJUSTE As CLS_CONCEPTO = mCONCEPTOS.Item("53A")

            '' Cálculo automático
            If cAJUSTE.Capturado Then
                If cAJUSTE.Cap1 <> 0 Then
                    cAJUSTE.Total = cAJUSTE.Cap1
                ElseIf cAJUSTE.Cap2 <> 0 Then
                    cAJUSTE.Total = cAJUSTE.Cap2
                ElseIf cAJUSTE.Cap3 <> 0 Then
                    cAJUSTE.Total = cAJUSTE.Cap3
                Else
                    cAJUSTE.Total = 0
                End If


            ElseIf mTRABAJADOR.ClaveCompania.Trim = "01" Then
                ' In company "01", a branch key starting with "29" gives 0, and any other branch
                ' charges 0.25 per day. Example: 12 days give 3.
                If Mid(mTRABAJADOR.ClaveSucursal.Trim, 1, 2) = "29" Then
                    cAJUSTE.Total = 0
                Else
                    cAJUSTE.Total = Dias_Dsp * 0.25
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_53A_DescuentoDespensa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Keeps concepts 54 and 54A in step. A captured nonzero 54 Cap1 goes to both. A captured
    ''' nonzero 54A Cap1 sets 54A, while 54 takes concept 42's Total. With no capture, both take
    ''' concept 42's Total. A captured concept whose Cap1 is zero changes neither.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim cFONDO As CLS_CONCEPTO


            With mCONCEPTOS
                If .Item("54").Capturado Then
                    cFONDO = .Item("54")
                    If cFONDO.Cap1 <> 0 Then
                        cFONDO.Total = cFONDO.Cap1

                        .Item("54A").Total = cFONDO.Cap1
                    End If

                ElseIf .Item("54A").Capturado Then
                    cFONDO = .Item("54A")
                    If cFONDO.Cap1 <> 0 Then

                        .Item("54").Total = mCONCEPTOS.Item("42").Total
                        .Item("54A").Total = cFONDO.Cap1
                    End If

                Else

                    .Item("54").Total = mCONCEPTOS.Item("42").Total
                    .Item("54A").Total = mCONCEPTOS.Item("42").Total
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 54B is touched: its Cap1, or 0. Without capture the Total is left as it was.
    ''' </summary>
    Public Function d_54B_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("54B").Capturado Then
                    If .Item("54B").Cap1 <> 0 Then
                        .Item("54B").Total = .Item("54B").Cap1
                    Else
                        .Item("54B").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured: the first nonzero of Cap1, Cap2 and Cap3. If all are zero the Total is unchanged.
    ''' Otherwise the Total is rebuilt from the worker's "54D" balance records, and when mSALDOS is
    ''' Nothing it stays 0.
    ''' </summary>
    Public Function d_54D_PRESTAMO_FONDO_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("54D").Capturado Then
                    If .Item("54D").Cap1 <> 0 Then
                        .Item("54D").Total = .Item("54D").Cap1

                    ElseIf .Item("54D").Cap2 <> 0 Then
                        .Item("54D").Total = .Item("54D").Cap2
                    ElseIf .Item("54D").Cap3 <> 0 Then
                        .Item("54D").Total = .Item("54D").Cap3
                    End If
                Else
                    .Item("54D").Total = 0
                    If Not mSALDOS Is Nothing Then
                        Dim cSALDOS As CLS_SALDOS
                        Dim pagoRestante As Double
                        Dim saldoAcumulado As Double = 0
                        For Each cSALDOS In mSALDOS
                            If cSALDOS.ClaveConcepto = "54D" Then
                                ' Each record contributes its installment while the balance
                                ' exceeds it, and otherwise only what is left. Example: Saldo 1000
                                ' and Descuento 200 add 200 and leave 800. Saldo 300 and Descuento
                                ' 500 add 300 and leave 0.
                                pagoRestante = (cSALDOS.Saldo - cSALDOS.Descuento)

                                .Item("54D").Total += IIf(pagoRestante > 0, cSALDOS.Descuento, cSALDOS.Saldo)
                                ' Saldo holds the sum of the remaining balances of all
                                ' matching 54D balances, just as Total
                                ' adds them all.
                                saldoAcumulado += IIf(pagoRestante > 0, pagoRestante, 0)
                                .Item("54D").Saldo = saldoAcumulado
                            End If
                        Next
                    End If
                End If
                ' This check runs after both paths, so even a captured value is cleared when there
                ' are no perceptions (PERC = 0) or when concept 29 is positive.
                If .Item("PERC").Total = 0 Then
                    .Item("54D").Total = 0
                ElseIf .Item("29").Total > 0 Then
                    .Item("54D").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54D_PRESTAMO_FONDO_A_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 55 takes Cap1, even if it is zero. Otherwise the worker's basic kardex is loaded,
    ''' and then the shared calculation produces the Total.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim cPENSION As CLS_CONCEPTO = mCONCEPTOS.Item("55")
                If cPENSION.Capturado Then
                    cPENSION.Total = cPENSION.Cap1
                Else
                    mTRABAJADOR.LoadKardexBasico()
                    ' The current Totals of PERC and the listed deductions are passed as they
                    ' stand, so 52, 53A, 42, 45, 51 and the rest must already hold this period's
                    ' values.
                    cPENSION.Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania,
                                                                            mTRABAJADOR.Clave,
                                                                            mPERIODO.TipoNomina,
                                                                            mPERIODO.Clave,
                                                                            .Item("PERC").Total,
                                                                            .Item("51").Total,
                                                                            .Item("51A").Total,
                                                                            .Item("52").Total,
                                                                            .Item("45").Total,
                                                                            .Item("42").Total,
                                                                            .Item("53A").Total,
                                                                            .Item("59").Total,
                                                                            .Item("51B").Total,
                                                                            .Item("51D").Total,
                                                                            .Item("NOGR").Total)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mPERIODO
                Dim DIAS_MES As Double = Date.DaysInMonth(.FechaInicial.Year, .FechaInicial.Month)
                ' Assigning the Double Totals to Integer rounds each one to the nearest whole
                ' number, with ties going to even. So 7.5 becomes 8 and 6.5 becomes 6, whereas
                ' d_52 keeps the half days.
                Dim DVIG As Integer = mCONCEPTOS.Item("DVIG").Total
                Dim DVAC As Integer = mCONCEPTOS.Item("DVAC").Total
                Dim DAUS As Integer = mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DIPE").Total
                Dim DICG As Integer = mCONCEPTOS.Item("DICG").Total
                Dim DPEND As Integer = mCONCEPTOS.Item("DPEND").Total
                Dim DINCAP As Integer = mCONCEPTOS.Item("DINCAP").Total
                Dim DIASM As Integer = mCONCEPTOS.Item("DIASM").Total
                Dim DIAST As Integer = mCONCEPTOS.Item("DIAST").Total
                ' The default applicable days count is every day counter, including DPEND and the
                ' absence counters.
                Dim sc_dias_aplic As Integer = CInt(DVIG + DVAC + DPEND + DICG + DAUS + DINCAP + DIASM + DIAST)

                ' When the credit starts inside the period, the days count runs from the
                ' credit start to the period end, both included. Example: a start on the
                ' 10th and an end on the 15th give 6.
                If mTRABAJADOR.FechaIniciaCredito > mPERIODO.FechaInicial Then
                    ' Math.Max stops the count from going negative when the credit starts after
                    ' the period ends.
                    sc_dias_aplic = Math.Max(0L, DateDiff(DateInterval.Day, mTRABAJADOR.FechaIniciaCredito, mPERIODO.FechaFinal) + 1)
                End If


                If mCONCEPTOS.Item("56").Capturado Then
                    mCONCEPTOS.Item("56").Total = mCONCEPTOS.Item("56").Cap1
                Else

                    Dim dHILO As Double
                    ' Tipo_mov_infonavit = 1 sets the deduction to 0. Any TipoCredito other than 1
                    ' to 4 leaves the Total unchanged.
                    If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then

                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            ' Types 1 and 4 treat ValorCredito as a percentage of SDI times days.
                            ' Example: 20, with SDI 400 and 15 days, gives 20 * 6000 / 100 = 1200.
                            mCONCEPTOS.Item("56").Total = mTRABAJADOR.ValorCredito * (mTRABAJADOR.SueldoIntegrado * sc_dias_aplic) / 100

                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' Type 2 prorates a monthly ValorCredito by days over the days in the
                            ' month. Example: 3000 in a 30-day month with 15 days gives 3000 / (30
                            ' / 15) = 1500.
                            mCONCEPTOS.Item("56").Total = mTRABAJADOR.ValorCredito / (DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month) / sc_dias_aplic)

                        ElseIf mTRABAJADOR.TipoCredito = 3 Then

                            ' Type 3 spreads FactorSubcidio * ValorCredito * 2 over Dias_Bim and
                            ' multiplies it by the days. Example: factor 100, value 1.5, Dias_Bim
                            ' 60 and 15 days give 100 * 1.5 * 2 / 60 * 15 = 75.
                            If gPARAMS02.FactorSubcidio > 0 Then
                                dHILO = gPARAMS02.FactorSubcidio
                                mCONCEPTOS.Item("56").Total = dHILO * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim * sc_dias_aplic
                                Dim ss = dHILO * mTRABAJADOR.ValorCredito / 30
                            Else

                                dHILO = gPARAMS02.FactorSubcidio
                                mCONCEPTOS.Item("56").Total = dHILO * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim * sc_dias_aplic
                                Dim ss = dHILO * mTRABAJADOR.ValorCredito / 30
                            End If


                        End If

                    Else
                        mCONCEPTOS.Item("56").Total = 0
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_56_CreditoInfonavit : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' There is no Capturado check: the first nonzero of Cap1, Cap2 and Cap3 becomes the Total. If
    ''' all are zero, the Total is left unchanged.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies only when concept 56 has a nonzero Total, so it must run after
    ''' d_56_CreditoInfonavit. Otherwise 56B is 0.
    ''' </summary>
    Public Overridable Function d_56B_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                       ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("56").Total <> 0 Then
                    If .Item("56B").Capturado Then
                        If .Item("56B").Cap1 <> 0 Then
                            .Item("56B").Total = .Item("56B").Cap1
                        ElseIf .Item("56B").Cap2 <> 0 Then
                            .Item("56B").Total = .Item("56B").Cap2
                        ElseIf .Item("56B").Cap3 <> 0 Then
                            .Item("56B").Total = .Item("56B").Cap3
                        Else
                            ' All three captures are zero here, so this assigns 0.
                            .Item("56B").Total = .Item("56B").Cap1
                        End If
                    Else
                        ' The missing part of the policy amount is charged at once, only in the
                        ' period that ends a bimester. Example: policy 15 with 0 accumulated
                        ' charges 15. In other periods the Total is left as it was.
                        If (gPARAMS02.PolizaSeguroInfonavit > mANUALES.Item("56B").AcumuladoBimestral) Then
                            If mPERIODO.IsBimestreFin Then
                                .Item("56B").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("56B").AcumuladoBimestral
                            End If
                        Else
                            .Item("56B").Total = 0
                        End If
                    End If
                Else
                    .Item("56B").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56B_MANTENIMIENTO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like 54D, adding the installment or the smaller remaining balance for each "57"
    ''' record. A captured 57 with all Cap values zero keeps its Total.
    ''' </summary>
    Public Function d_57_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("57").Capturado Then
                    If .Item("57").Cap1 <> 0 Then
                        .Item("57").Total = .Item("57").Cap1
                    ElseIf .Item("57").Cap2 <> 0 Then
                        .Item("57").Total = .Item("57").Cap2
                    ElseIf .Item("57").Cap3 <> 0 Then
                        .Item("57").Total = .Item("57").Cap3
                    End If
                Else
                    .Item("57").Total = 0
                    If Not mSALDOS Is Nothing Then
                        Dim cSALDOS As CLS_SALDOS
                        Dim pagoRestante As Double
                        For Each cSALDOS In mSALDOS
                            If cSALDOS.ClaveConcepto = "57" Then
                                pagoRestante = (cSALDOS.Saldo - cSALDOS.Descuento)

                                .Item("57").Total += IIf(pagoRestante > 0, cSALDOS.Descuento, cSALDOS.Saldo)
                                ' Each matching record overwrites Saldo, so with several "57"
                                ' records it ends holding the remainder of the last one.
                                .Item("57").Saldo = IIf(pagoRestante > 0, pagoRestante, 0)
                            End If
                        Next

                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_57_FONACOT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 58 takes Cap1, or 0. Without capture, the fixed CuotaSindicalMonto is charged
    ''' only when PERC is positive and TipoTrabajador is "SA" or "SB". In any other case the Total
    ''' is left unchanged.
    ''' </summary>
    Public Overridable Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("58").Capturado Then
                    If .Item("58").Cap1 <> 0 Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        .Item("58").Total = 0
                    End If
                Else
                    If mCONCEPTOS.Item("PERC").Total > 0 Then
                        If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                            '' PRIMERO DESCONTAR LA CUOTA SINDICAL
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' Without capture, the fee InscripcionSindical is charged when all three
                ' conditions hold. The last movement must be "A" in any letter case. The worker
                ' type must be SA or SB. Either the movement date must fall within the period,
                ' both ends included, or DPEND must be positive. Otherwise the Total is left
                ' unchanged.
                If .Item("58A").Capturado Then
                    If .Item("58A").Cap1 <> 0 Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        .Item("58A").Total = 0
                    End If
                ElseIf (mTRABAJADOR.UltimoMovimiento IsNot Nothing AndAlso mTRABAJADOR.UltimoMovimiento.ToUpper = "A") And _
                       (mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB") And
                       (mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Or
                        .Item("DPEND").Total > 0) Then

                    '' PRIMERO DESCONTAR CUOTA INSCRIPCIÓN
                    .Item("58A").Total = gPARAMS02.InscripcionSindical
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function
#End Region
End Class
