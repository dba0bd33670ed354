' Computes payroll deduction concepts for one worker and period by writing the Total of entries in
' a concept collection keyed by short codes such as "51B", "52" and "56". Each public function
' handles one concept. When the concept is captured, its Cap1, Cap2 or Cap3 values take
' precedence; otherwise a formula derives the total from the worker's wages, other concepts'
' totals, monthly accumulations in the annual collection, and global rate, absence and incapacity
' tables. Several formulas read totals of other concepts such as "30", "21", "42", "45" and
' "PERC", so those must be computed first. Each function catches its own errors and shows them in
' a message box, keeping whatever totals were already written; none of them returns a value.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.SAT
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES

Partial Public Class CLS_TALVIVEL
    Implements I_FORMULARIO


    ''' <summary>
    ''' Sets "51B" to the extra tax caused by the taxable parts of concepts "30" and "21" when each
    ''' is flagged with Reglamento 86. Tax is computed on a 30-day salary base, then on that base
    ''' plus the concept's taxable amount prorated to 30 of 365 days. The difference divided by the
    ''' prorated amount gives an effective rate, which is applied to the full taxable amount.
    ''' Example: a taxable 36500 prorates to 3000; if tax rises by 600, the rate is 0.2 and the
    ''' result is 7300.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim mCONCEPTO As CLS_CONCEPTO
        ' Three separate tax objects are used so the base result in mIspt is not overwritten by
        ' the two incremental calculations.
        Dim mIspt As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim mIspt_1 As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim mIspt_2 As CLS_IMPUESTOS = New CLS_IMPUESTOS


        Dim ingpr As Double, indiv As Double, ingpr_sg As Double, indiv_sg As Double, Ds As Double
        Dim pdind As Double, infp As Double, ingtt As Double, indtt As Double, pdind50B As Double, icredp As Double
        Dim diasq As Integer, ingprd As Double, diasg As Integer

        Try

            With mCONCEPTOS
                ' A fixed 30-day month is used regardless of the period's real length, both for
                ' the salary base and for the proration.
                diasq = 30
                '----------
                ingprd = mTRABAJADOR.SueldoDiario * diasq
                ' mIspt holds the tax on salary alone; both branches subtract it, so only the
                ' increase caused by the added income remains.
                mIspt.CalculoReglamento113SinSubsEmp_(ingprd)
                '------------------------------------------------------------------------------
                If .Item("30").Reglamento = 86 Then
                    ' Captured values replace the formula. "51B" Cap1 is checked first, then "51D"
                    ' Cap1 only when its Cap3 equals 1; if "51D" is captured with any other Cap3,
                    ' the "30" part stays 0.
                    If .Item("51B").Capturado = True Then
                        pdind = .Item("51B").Cap1
                    ElseIf .Item("51D").Capturado = True Then
                        If .Item("51D").Cap3 = 1 Then
                            pdind = .Item("51D").Cap1
                        End If
                    Else
                        '-------------
                        ingpr = .Item("30").Total - .Item("EX30").Total
                        ' Dividing by 365 and multiplying by 30 spreads an annual-scale payment
                        ' over one month.
                        indiv = ingpr / 365 * diasq
                        infp = ingprd + indiv
                        '-------------------------------
                        mIspt_1.CalculoReglamento113SinSubsEmp_(infp)
                        Ds = mIspt_1.ISPT - mIspt.ISPT
                        ' Guards against dividing by zero when concept "30" has no taxable part
                        ' above its exempt portion "EX30".
                        If indiv <> 0 Then
                            icredp = Ds / indiv
                            pdind = ingpr * icredp
                        Else
                            pdind = 0
                        End If
                    End If
                Else
                    pdind = 0
                End If
                '--------------------SDCV
                If .Item("21").Reglamento = 86 Then
                    'menos 100% de la liquidacion
                    ingtt = .Item("21").Total - .Item("EX21").Total
                    ' Applies the same proration to the taxable part of "21", using mIspt_2 so
                    ' that mIspt remains the common base.
                    indtt = ingtt / 365 * diasq
                    infp = ingprd + indtt
                    '-------------------------------
                    mIspt_2.CalculoReglamento113SinSubsEmp_(infp)
                    Ds = mIspt_2.ISPT - mIspt.ISPT
                    If indtt <> 0 Then
                        icredp = Ds / indtt
                        pdind50B = ingtt * icredp
                    Else
                        pdind50B = 0
                    End If
                Else
                    pdind50B = 0
                End If
                ' The "51B" total is the sum of both parts. A captured override only replaces the
                ' "30" part; the "21" part is still added.
                .Item("51B").Total = pdind + pdind50B

                ' In periods flagged IsEspecial but not IsEspecial2, the regular tax concepts
                ' "51", "51A", "IMP1" and "CRED" are zeroed, leaving "51B" as computed here.
                If mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False Then
                    .Item("51A").Total = 0
                    .Item("51").Total = 0
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("CLS_ZENRANOR.d__REGLAMENTO_86_ : " & ex.Message)
        End Try


    End Function



    ''' <summary>
    ''' Sets "51C" from its first non-zero captured value. Otherwise it takes the taxable amount of
    ''' "PGR3" times the worker's effective tax rate over a full calendar month of salary.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object

        Dim diasm As Integer, ingtm As Double, ptdiv As Double
        Dim mCONCEPTO As CLS_CONCEPTO, impto As Double
        Dim mIspt As CLS_IMPUESTOS = New CLS_IMPUESTOS

        Try

            mCONCEPTO = mCONCEPTOS.Item("51C")
            With mCONCEPTO

                If .Capturado Then
                    ' Numeric Cap values are tested as Booleans, so any non-zero value is taken,
                    ' in the order Cap1, Cap2, Cap3; all zero gives a total of 0.
                    If .Cap1 Then
                        .Total = .Cap1
                    ElseIf .Cap2 Then
                        .Total = .Cap2
                    ElseIf .Cap3 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ptdiv = 0

                    ' The month length of the period's start date is used, so a daily salary of
                    ' 500 gives a base of 14000 in a 28-day February and 15500 in a 31-day month.
                    diasm = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    ingtm = mTRABAJADOR.SueldoDiario * diasm
                    mIspt.CalculoReglamento113_(ingtm)
                    ' The effective rate is the total tax over monthly income; for example, a tax
                    ' of 1400 on 14000 gives 0.1. With a daily salary of 0 this is a Double
                    ' division by zero, which yields NaN or infinity instead of raising an
                    ' exception.
                    ptdiv = mIspt.ISPT / ingtm

                    '------------------------------------------------------
                    impto = mCONCEPTOS.Item("PGR3").Total * ptdiv


                    .Total = impto

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Acts only when "51D" is captured. A Cap3 of 0 uses Cap1 as the total; any other Cap3 sets a
    ''' token total of 0.01, while d_51x_REGLAMENTO_86_ moves Cap1 into "51B" when Cap3 is 1. When
    ''' "51D" is not captured, its total is left unchanged.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim mCONCEPTO As CLS_CONCEPTO

        Try

            mCONCEPTO = mCONCEPTOS.Item("51D")
            With mCONCEPTO
                If .Capturado Then
                    If .Cap3 = 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0.01
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Copies the first non-zero of Cap1, Cap2 and Cap3 into "51B" without checking Capturado. When
    ''' all three are zero, the existing total is kept, so running this after d_51x_REGLAMENTO_86_
    ''' lets a non-zero captured value replace that result.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim mCONCEPTO As CLS_CONCEPTO


        Try

            With mCONCEPTOS
                If .Item("51B").Cap1 Then
                    .Item("51B").Total = .Item("51B").Cap1
                ElseIf .Item("51B").Cap2 Then
                    .Item("51B").Total = .Item("51B").Cap2
                ElseIf .Item("51B").Cap3 Then
                    .Item("51B").Total = .Item("51B").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' When "51C" is captured, Cap1 alone sets the total. Otherwise each outstanding balance row
    ''' for "51C" is applied: the scheduled Descuento is charged if the balance exceeds it, else the
    ''' whole remaining balance is charged, and the remainder is stored as the concept's Saldo.
    ''' Example: Saldo 1000 with Descuento 300 charges 300 and leaves 700; Saldo 200 with Descuento
    ''' 300 charges 200 and leaves 0.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object

        Dim mSALDO As CLS_SALDOS, abono As Double

        Try
            If mCONCEPTOS.Item("51C").Capturado Then
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If
            Else
                ' Without a balances collection, the uncaptured total is left as it was.
                If mSALDOS IsNot Nothing Then
                    For Each mSALDO In mSALDOS
                        If mSALDO.ClaveConcepto = "51C" Then
                            abono = mSALDO.Saldo - mSALDO.Descuento
                            With mCONCEPTOS.Item("51C")
                                ' The total is added to rather than assigned, so several "51C"
                                ' balance rows accumulate into one charge; Saldo keeps only the
                                ' last row's remainder. A balance equal to the discount gives
                                ' abono 0, charges the full Saldo and leaves 0.
                                .Total += IIf(abono > 0, mSALDO.Descuento, mSALDO.Saldo)
                                mCONCEPTOS.Item("51C").Saldo = IIf(abono > 0, abono, 0)
                            End With
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Applies the same first-non-zero override to "51E", leaving the total unchanged when all
    ''' three Cap values are zero.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("51E").Cap1 Then
                    .Item("51E").Total = .Item("51E").Cap1
                ElseIf .Item("51E").Cap2 Then
                    .Item("51E").Total = .Item("51E").Cap2
                ElseIf .Item("51E").Cap3 Then
                    .Item("51E").Total = .Item("51E").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes the IMSS quota "52" as the sum of five parts built from the worker's
    ''' SueldoIntegrado, the newest rate row in dbPORCIMSS dated up to the period end, and day
    ''' counts from the period's concepts. A captured value or a wage below the threshold replaces
    ''' the formula.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object


        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS, mSBCLT As Double, mSDINT As Double
        Dim mCONCEPTO As CLS_CONCEPTO, mPeriodo_ As CLS_PERIODO, mTRABAJADOR_ As CLS_TRABAJADORc, mANUALES_ As CLS_COLLECTION_CONCEPTOS
        Dim calfaltas As Double, ptrabajados As Double, prender As Double
        Dim fondob As Double, diasq As Integer, mPorct As Integer

        Dim ptrabajados30 As Double, cuota_fija As Double, cuota_patronal As Double, cuota_variable_pt As Double, cuota_variable_st As Double
        Dim cfj As Double, cfp As Double, patrv30 As Double, prentv30 As Double, SatiabVm As Double, SmA As Double

        Dim somd As Double, dpte As Double, avent As Double, prenta As Double, somds As Double, dptes As Double, icpt As Integer, idps As Double
        Dim diasq_i As Integer, diasq_c As Integer, dra As Integer, ianio As Integer, iperm As Integer
        Dim dsptn As Double, dpxind As Double, cpt As Double, pdt As Double, crpt As Double, ivt As Double, cvt As Double, cvst As Integer, ivst As Integer, pagoc As Integer
        Dim drqs As DataRow(), drq As DataRow, dexce As Double, pagoc_fin As Integer
        Dim diast As Integer, diasm As Integer, fechafin As Date, faltasm As Integer, faltast As Double, faltascv As Double, faltassc As Double

        Dim portodos As Double, periodosicm As Integer
        Dim pdinc As Double, ptdsm As Double, diasq_ct As Integer
        Dim diasCf As Integer, diasPd As Integer, diasRt As Integer, diasIv As Integer, diasCv As Integer
        '--------------------------------------------------
        Dim ihpv As Double, iprenmv As Double, iprentv As Double


        Try
            With mCONCEPTOS
                mCONCEPTOS_ = mCONCEPTOS
                mPeriodo_ = mPERIODO
                mTRABAJADOR_ = mTRABAJADOR
                mANUALES_ = mANUALES



                '--------------------------------------------------------
                ihpv = gPARAMS02.SalarioMinimoDf
                '-------------------------------------------------
                '---------------------------------------------
                SmA = GetSalarioMinimo_(mTRABAJADOR_, mPeriodo_)
                ' The month length is used only in the extra-day test for pagoc below.
                diasm = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))


                '----------------------------------------
                diast = mANUALES_.Item("DAUS").AcumuladoMensual
                diast = diast - (mANUALES_.Item("DINCAP").AcumuladoMensual + mANUALES_.Item("DIASM").AcumuladoMensual + mANUALES_.Item("DIAST").AcumuladoMensual)


                If dra >= 7 Then
                    diast = diast - 7
                Else
                    diast = 0
                End If

                '-----periodo actual----------------------------------------
                diasq_c = .Item("DAUS").Total
                ' diasq_c is the period's DAUS total less the DINCAP, DIASM and DIAST totals.
                diasq_c = diasq_c - (.Item("DINCAP").Total + .Item("DIASM").Total + mCONCEPTOS_.Item("DIAST").Total)

                diasq_ct = diast + diasq_c

                diasq_ct = IIf(diasq_ct < 0, 0, diasq_ct)


                '---------base de cotizacion incapacidades-------------------
                icpt = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DIASC").Total + .Item("SEPD").Total + .Item("DPXP").Total


                '----------
                pagoc = 0
                ' pagoc adds one day when all of these hold: the month has 31 days, TipoNomina is
                ' 2, the period closes the month, the worker type starts with "C", and the
                ' PagoConfianza setting is on.
                If diasm = 31 And mPERIODO.TipoNomina = 2 And mPERIODO.IsMesFin = True And Mid(mTRABAJADOR_.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                    pagoc = 1
                End If

                '---IMSS
                mCONCEPTO = mCONCEPTOS.Item("52")

                ' Days for the first three parts are the contribution days icpt less incapacity
                ' and absence days. The IV and CV days also subtract diasq_c, which works out to
                ' icpt minus DAUS. Example: icpt 15, DINCAP 2, DAUS 3 gives diasCf 13 and diasIv
                ' 12.
                diasCf = icpt - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                diasPd = icpt - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                diasRt = icpt - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                diasIv = icpt - diasq_c - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                diasCv = icpt - diasq_c - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)

                '-------------------------------------------
                If mCONCEPTO.Capturado = True Then
                    ' Only a captured Cap1 is also added to the "DNOM" total; Cap2 and Cap3 set
                    ' "52" alone.
                    If mCONCEPTO.Cap1 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap1
                        mCONCEPTOS.Item("DNOM").Total += mCONCEPTO.Cap1
                    ElseIf mCONCEPTO.Cap2 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf mCONCEPTO.Cap3 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0
                    End If

                Else
                    ' Below 1.0452 times the minimum wage from gPARAMS02, the quota is 0. With a
                    ' minimum of 100, the threshold is 104.52, so a wage of 104.51 pays nothing.
                    If mTRABAJADOR_.SueldoIntegrado < ihpv * 1.0452 Then
                        .Item("52").Total = 0
                    Else

                        pdinc = (.Item("DVAC").Total * .Item("21").Total + .Item("30").Total) / 365

                        ptdsm = (.Item("10").Total + .Item("19").Total + .Item("18").Total + .Item("17").Total + .Item("45").Total) / icpt

                        mSDINT = mTRABAJADOR_.SueldoIntegrado

                        '--------------------------------------------------------------------
                        drqs = dbPORCIMSS.Select("FECHA<='" & mPeriodo_.FechaFinal & "'", "FECHA DESC")

                        ' Takes the newest rate row dated up to the period's end. A null column counts as
                        ' 0, and if no row exists every rate stays 0, so the result is 0.
                        If drqs.Length > 0 Then
                            drq = drqs(0)
                            cpt = IIf(Not IsDBNull(drq.Item("cpt")), drq.Item("cpt"), 0)
                            pdt = IIf(Not IsDBNull(drq.Item("pdt")), drq.Item("pdt"), 0)
                            crpt = IIf(Not IsDBNull(drq.Item("crpt")), drq.Item("crpt"), 0)
                            ivt = IIf(Not IsDBNull(drq.Item("ivt")), drq.Item("ivt"), 0)
                            cvt = IIf(Not IsDBNull(drq.Item("cvt")), drq.Item("cvt"), 0)
                            ' cvst and ivst are Integer, so the cap multipliers read from the rate
                            ' row are rounded to whole numbers of minimum wages.
                            cvst = IIf(Not IsDBNull(drq.Item("cvst")), drq.Item("cvst"), 0)
                            ivst = IIf(Not IsDBNull(drq.Item("ivst")), drq.Item("ivst"), 0)
                        End If

                        periodosicm = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DIASC").Total + .Item("SEPD").Total + pagoc + .Item("DPXP").Total
                        '----sueldo integrado-----------
                        faltasm = .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total
                        If mPeriodo_.Categoria = "QUINCENAL" And faltasm >= 15 Then
                            periodosicm = periodosicm - pagoc
                        End If
                        diasq_i = .Item("DAUS").Total - faltasm
                        periodosicm = IIf(periodosicm <= 0, 0, periodosicm)
                        faltasm = IIf(faltasm <= 0, 0, faltasm)
                        diasq_i = IIf(diasq_i <= 0, 0, diasq_i)

                        If periodosicm < faltasm + diasq_i Then
                            faltasm = 0
                        End If

                        '----------------------------
                        cfj = (mSDINT - ihpv * 3) * (cpt / 100) * diasCf

                        ' The fixed-fee part applies only to the wage above three minimum wages
                        ' and is floored at 0. Example: wage 400, minimum 100, cpt 20 and 13 days
                        ' give (400-300)*0.2*13 = 520.
                        If cfj < 0 Then
                            cfj = 0
                        End If

                        ' Charges the pdt percentage on the full integrated wage for each of the
                        ' diasPd days.
                        cfp = mSDINT * (pdt / 100) * diasPd


                        ' Charges the crpt percentage on the full integrated wage for each of the
                        ' diasRt days.
                        patrv30 = mSDINT * (crpt / 100) * diasRt

                        '-------------------
                        If mTRABAJADOR_.SueldoIntegrado >= ivst * ihpv Then
                            ' The IV base is capped at ivst minimum wages. For example, with ivst
                            ' 25 and a minimum of 100, any wage of 2500 or more is charged as 2500
                            ' per day.
                            prentv30 = ihpv * ivst * (ivt / 100) * diasIv
                        Else
                            prentv30 = mTRABAJADOR_.SueldoIntegrado * (ivt / 100) * diasIv
                        End If

                        ' Applies the same cap to the CV base, at cvst minimum wages.
                        If mTRABAJADOR_.SueldoIntegrado >= cvst * ihpv Then
                            SatiabVm = ihpv * cvst * (cvt / 100) * diasCv
                        Else
                            SatiabVm = mTRABAJADOR_.SueldoIntegrado * (cvt / 100) * diasCv
                        End If

                        If cfj < 0 Then
                            cfj = 0
                        End If

                        ' "52A" is zeroed whenever the formula path sets "52".
                        .Item("52").Total = cfj + cfp + patrv30 + prentv30 + SatiabVm
                        .Item("52A").Total = 0
                    End If

                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured Cap1 sets both "53" and "45" so the two stay equal. Otherwise "53" copies "45",
    ''' which must already hold its total.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim pcmai As Double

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
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Mirrors "42" into both "54" and "54A". A captured non-zero Cap1 replaces both; a captured
    ''' Cap1 of 0 leaves both totals unchanged.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object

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
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured Cap1 sets "55" directly. Otherwise the worker's kardex is loaded and
    ''' CLS_CONCEPTO.CalculaPensionAlimenticia receives the totals of "PERC", "51", "51A", "52" and
    ''' "NOGR", so those concepts must be computed before this one.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try


            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("55").Capturado Then
                        .Item("55").Total = .Item("55").Cap1
                    Else
                        mTRABAJADOR.LoadKardexBasico()
                        .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, mPERIODO.TipoNomina, mPERIODO.Clave, .Item("PERC").Total, .Item("51").Total, .Item("51A").Total, _
                                                                                    .Item("52").Total, 0, 0, 0, 0, 0, 0, .Item("NOGR").Total)
                    End If
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Computes the Infonavit credit discount "56". A captured value wins. A Tipo_mov_infonavit of
    ''' 1 gives 0. Otherwise credit types 1 to 4 each use their own formula over a day count, and
    ''' any other type leaves the total unchanged.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim mCONCEPTO As CLS_CONCEPTO, mPeriodo_ As CLS_PERIODO, mANUALES_ As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADOR_ As CLS_TRABAJADORc, DiasCalculoI As Double, SalMin As Double, DiasTope As Double, dataR As DataRow(), extra As Double
        Dim DiasFaltas As Integer, sqlF As String, dtF() As DataRow
        Dim mSbc As Double = 0, mdif As Integer
        Dim SalMin2 As Double

        Try
            mPeriodo_ = mPERIODO

            mANUALES_ = mANUALES
            mTRABAJADOR_ = mTRABAJADOR


            DiasTope = System.DateTime.DaysInMonth(mPeriodo_.FechaInicial.Year, mPeriodo_.FechaInicial.Month)

            mCONCEPTO = mCONCEPTOS.Item("56")

            With mCONCEPTO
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
                ElseIf mTRABAJADOR.Tipo_mov_infonavit <> 1 Then

                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then

                        If mTRABAJADOR.InfonavitProporcional Then
                            ' In proportional mode, the worker's DiasCalculoInfonavit is reduced
                            ' by one day for each absence row of type F, O, P, R or S and each
                            ' incapacity row of type I, M or T, dated from the credit start to the
                            ' period end. The result is floored at 0. Example: 15 days with 2
                            ' absences and 1 incapacity gives 12.
                            DiasCalculoI = mTRABAJADOR.DiasCalculoInfonavit

                            sqlF = "(cve146='" & mTRABAJADOR_.Clave.Trim & "') and (fha194>='" & Format(mTRABAJADOR_.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPeriodo_.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            dtF = gdtFALTAS.Select(sqlF)
                            DiasFaltas = dtF.Length

                            sqlF = "(CLAVE_TRABAJADOR='" & mTRABAJADOR_.Clave.Trim & "') and (FECHA>='" & Format(mTRABAJADOR_.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPeriodo_.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            dtF = gdtINCAPACIDADES.Select(sqlF)
                            DiasFaltas += dtF.Length

                            DiasCalculoI -= DiasFaltas
                            If DiasCalculoI <= 0 Then DiasCalculoI = 0
                        Else
                            ' Otherwise the days are the period's DVIG, DVAC, DIASC, DPEND and
                            ' SEPD totals less its DAUS total, with no floor.
                            DiasCalculoI = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
                            DiasCalculoI -= mCONCEPTOS.Item("DAUS").Total
                        End If

                        ' DiasTope, taken from the worker record, sizes extra, the amount for a
                        ' full cap of days; only the type 3 branch uses extra afterward.
                        DiasTope = mTRABAJADOR_.DiasTopeInfonavit

                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            Dim porcentaje As Double = 0, tope As Double, smdf As Double
                            ' Credits granted on or before the cut-off date look up a percentage
                            ' in gdtDESCUENTOsINFONAVIT by the wage expressed in minimum wages,
                            ' with the lower bound exclusive and the upper inclusive. A
                            ' ValorCredito of 20, 25 or 30 selects the matching column; other
                            ' values use ValorCredito itself. If no range matches, the percentage
                            ' stays 0.
                            If mTRABAJADOR_.FechaOtorgamiento <= "30/1/1998" Then
                                SalMin = GetSalarioMinimo_(mTRABAJADOR_, mPeriodo_)

                                tope = mTRABAJADOR_.SueldoIntegrado / SalMin
                                dataR = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & tope & " AND Rango_superior >= " & tope)

                                If dataR.Length > 0 Then
                                    If mTRABAJADOR_.ValorCredito = 20 Then
                                        porcentaje = dataR(0).Item("20%")
                                    ElseIf mTRABAJADOR_.ValorCredito = 25 Then
                                        porcentaje = dataR(0).Item("25%")
                                    ElseIf mTRABAJADOR_.ValorCredito = 30 Then
                                        porcentaje = dataR(0).Item("30%")
                                    Else
                                        porcentaje = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                porcentaje = mTRABAJADOR.ValorCredito
                            End If

                            ' Example: 20 percent on an integrated wage of 500 over 12 days
                            ' charges 1200.
                            mCONCEPTO.Total = (porcentaje * (mTRABAJADOR_.SueldoIntegrado * DiasCalculoI) / 100)


                            extra = (mTRABAJADOR_.SueldoIntegrado * DiasTope * (porcentaje / 100))

                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' Type 2 charges half of the fixed monthly ValorCredito regardless of
                            ' days; for example, 3000 charges 1500.
                            mCONCEPTO.Total = (mTRABAJADOR_.ValorCredito / 30 * 15)

                            extra = (mTRABAJADOR_.ValorCredito)
                            extra = extra / 30 * DiasTope
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            SalMin2 = gPARAMS02.SalarioMinimoDf

                            ' Type 3 charges ValorCredito minimum wages per month, prorated by
                            ' days. Example: a minimum of 100 and ValorCredito 30 give 3000 a
                            ' month, so 12 days charge 1200.
                            mCONCEPTO.Total = (SalMin2 * mTRABAJADOR_.ValorCredito / 30 * DiasCalculoI)

                            extra = (SalMin2 * mTRABAJADOR_.ValorCredito)
                            extra = extra / 30 * DiasTope

                            ' At month end, if DVIG plus SEPD for the month (accumulated plus
                            ' current) reach 30 and this period charged something, the shortfall
                            ' against the full monthly amount is added and recorded in Cap3.
                            ' Example: extra 3000, accumulated 1500 and current 1200 leave 300,
                            ' raising the total to 1500.
                            If mPeriodo_.IsMesFin Then
                                Dim resta As Double

                                If (mANUALES_.Item("DVIG").AcumuladoMensual + mANUALES_.Item("SEPD").AcumuladoMensual + mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total) >= 30 Then
                                    If mCONCEPTO.Total > 0 Then
                                        resta = extra - (mANUALES_.Item("56").AcumuladoMensual + mCONCEPTO.Total)
                                        If resta > 0 Then
                                            '// 1. AGREGA "UNA DIFERENCIA" AL CONCEPTO.
                                            mCONCEPTO.Cap3 = resta
                                            mCONCEPTO.Total += resta
                                        End If
                                    End If
                                End If
                            End If

                        End If

                    End If
                Else
                    ' A Tipo_mov_infonavit of 1 zeroes the discount when "56" is not captured.
                    .Total = 0
                End If
            End With

        Catch ex As Exception

            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)

        End Try

    End Function


    ''' <summary>
    ''' Applies the same first-non-zero Cap override to "56A", keeping the existing total when all
    ''' three are zero.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim mCONCEPTO As CLS_CONCEPTO

        Try

            With mCONCEPTOS
                If .Item("56A").Cap1 Then
                    .Item("56A").Total = .Item("56A").Cap1
                ElseIf .Item("56A").Cap2 Then
                    .Item("56A").Total = .Item("56A").Cap2
                ElseIf .Item("56A").Cap3 Then
                    .Item("56A").Total = .Item("56A").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Applies the same first-non-zero Cap override to "56C" without checking Capturado; all-zero
    ''' Cap values keep the existing total.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim mCONCEPTO As CLS_CONCEPTO
        Dim diast As Double
        Try
            With mCONCEPTOS

                If .Item("56C").Cap1 Then
                    .Item("56C").Total = .Item("56C").Cap1
                ElseIf .Item("56C").Cap2 Then
                    .Item("56C").Total = .Item("56C").Cap2
                ElseIf .Item("56C").Cap3 Then
                    .Item("56C").Total = .Item("56C").Cap3
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try

    End Function


End Class
