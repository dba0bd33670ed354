' Computes one worker's payroll deduction concepts for one period by reading and writing a shared
' collection of concepts keyed by text codes such as "PGR1", "IMP1", "51", "52" or "55". Most
' methods first let hand-captured values (Cap1, then Cap2, then Cap3) replace the computed Total.
' The methods share data only through that collection: some add into "PGR1", the tax method
' projects "PGR1", and the pension method reads "51", "51A" and "52". The caller's order therefore
' decides what each method sees. Every method traps its own exceptions in a message box and keeps
' whatever it had already written.
#Region " Imports "

Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO

#End Region

Partial Public Class CLS_TORVAVEX
    Implements I_FORMULARIO


#Region " CONSTANTES y VARIABLES Privadas de la Clase "

#End Region


#Region " EVENTOS de la Clase "

#End Region

#Region " METODOS "

#Region " PERIODOS "

#Region " CONCEPTOS "

#Region " CALCULOS "

    ''' <summary>
    ''' Projects the period's taxable base "PGR1" to a fixed span and looks up tax, subsidy and
    ''' credit table rows for that projected amount. It scales each result back to the period's days
    ''' and splits the net into "51" when tax exceeds subsidy plus credit, or into "51A" when it
    ''' does not. Along the way it writes "PGR1", "IMP1", "SUBS", "SUBN", "CRED", "51" and "51A",
    ''' and captured values can replace most of them.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mT_TMP As CLS_TRABAJADORc

        Try
            mT_TMP = mTRABAJADOR
            Dim mC_TMP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim LimInf, CuotaFija, Excedente, Subs, mCuota, ExcedenteImp, CuotaFijaImp As Double
            Dim LimInfImp, LimInfSubs, CuotaFijaSub As Double
            Dim ExcedenteSubs, SubsEmpleo As Double
            Dim ImporteEx As Double
            Dim Credito1 As Double
            Dim Credito2 As Double
            Dim Credito3 As Double
            Dim ISPT, DIFERENCIA As Double

            ' The value read from DiasProyecta is overwritten at once, so every projection and
            ' every scaling in this method uses the constant 30.4166.
            Dim mPeriodoAnual As Double = gPARAMS02.DiasProyecta : mPeriodoAnual = 30.4166

            ' DiasT counts the "DNOM" and "DPEND" days. When it is zero, the IIf picks 0 as the
            ' projected base, whatever the division yields. Example: "PGR1" = 5000 over DNOM 15
            ' and DPEND 0 gives 5000 / 15 * 30.4166 = 10138.87.
            Dim DiasT As Double = mC_TMP("DNOM").Total + mC_TMP("DPEND").Total
            Dim pgr11 As Double = IIf(DiasT <> 0, mC_TMP("PGR1").Total / DiasT * mPeriodoAnual, 0)


            ' A nonzero Cap1 replaces "PGR1".Total, else a nonzero Cap2, else a nonzero Cap3, and
            ' the projection is redone with the replaced amount. When all three are zero, the
            ' computed total stands. This block does not look at Capturado.
            If mC_TMP("PGR1").Cap1 <> 0 Then
                mC_TMP("PGR1").Total = mC_TMP("PGR1").Cap1
                pgr11 = IIf(DiasT <> 0, mC_TMP("PGR1").Total / DiasT * mPeriodoAnual, 0)
            Else
                If mC_TMP("PGR1").Cap2 <> 0 Then
                    mC_TMP("PGR1").Total = mC_TMP("PGR1").Cap2
                    pgr11 = IIf(DiasT <> 0, mC_TMP("PGR1").Total / DiasT * mPeriodoAnual, 0)
                Else
                    If mC_TMP("PGR1").Cap3 <> 0 Then
                        mC_TMP("PGR1").Total = mC_TMP("PGR1").Cap3
                        pgr11 = IIf(DiasT <> 0, mC_TMP("PGR1").Total / DiasT * mPeriodoAnual, 0)
                    End If
                End If
            End If


            ' All three lookups receive the same projected amount, so the rows found depend on the
            ' projection and not on the raw period total.
            Dim mImp As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(pgr11) 'Obtiene los Valores de Impuestos
            Dim mSub As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(pgr11) 'Obtiene los Valores de Subsidios
            Dim mCre As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(pgr11) 'Obtiene los Valores de Creditos

            'x
            LimInfImp = mImp.LimiteInferior
            CuotaFijaImp = mImp.CuotaFija
            ExcedenteImp = mImp.Excedente / 100

            ' Progressive formula: the amount above the row's lower limit times the row's
            ' percentage, plus the row's fixed fee. Example with limit 10000, 20 % and fee 1000:
            ' (10138.87 - 10000) * 0.20 + 1000 = 1027.77. Scaling back by / 30.4166 * 15 gives an
            ' "IMP1" of 506.85.
            mCuota = (pgr11 - LimInfImp) * ExcedenteImp + CuotaFijaImp
            mC_TMP("IMP1").Total = mCuota / mPeriodoAnual * DiasT

            ' The Cap1, Cap2, Cap3 precedence replaces the computed tax only when "IMP1" is
            ' flagged as captured. A flagged concept whose three captures are all zero keeps the
            ' computed value.
            If mC_TMP("IMP1").Capturado Then
                If mC_TMP("IMP1").Cap1 <> 0 Then
                    mC_TMP("IMP1").Total = mC_TMP("IMP1").Cap1

                Else
                    If mC_TMP("IMP1").Cap2 <> 0 Then
                        mC_TMP("IMP1").Total = mC_TMP("IMP1").Cap2

                    Else
                        If mC_TMP("IMP1").Cap3 <> 0 Then
                            mC_TMP("IMP1").Total = mC_TMP("IMP1").Cap3

                        End If
                    End If
                End If
            End If

            'y
            LimInfSubs = mSub.LimiteInferior
            CuotaFijaSub = mSub.CuotaFija
            ExcedenteSubs = mSub.Excedente / 100

            ' The subsidy row's percentage is applied on top of the tax percentage before the
            ' subsidy fee is added, and gPARAMS02.FactorSubcidio then scales the whole figure.
            ' "SUBS" gets the scaled part and "SUBN" the remainder, so together they equal the
            ' unscaled figure. Example: with a factor of 0.8 and an unscaled 200, SUBS takes 160
            ' and SUBN 40, each then multiplied by DiasT / 30.4166.
            SubsEmpleo = (((pgr11 - LimInfSubs) * ExcedenteImp * ExcedenteSubs) + CuotaFijaSub) * gPARAMS02.FactorSubcidio
            mC_TMP("SUBS").Total = SubsEmpleo / mPeriodoAnual * DiasT
            mC_TMP("SUBN").Total = ((((pgr11 - LimInfSubs) * ExcedenteImp * ExcedenteSubs) + CuotaFijaSub) - SubsEmpleo) / mPeriodoAnual * DiasT

            'z
            Credito1 = mCre.CuotaFija
            ' Credit uses only the row's fixed fee, prorated to the period's days like tax. The
            ' Cap precedence below runs without checking Capturado.
            mC_TMP("CRED").Total = Credito1 / mPeriodoAnual * DiasT

            If mC_TMP("CRED").Cap1 <> 0 Then
                mC_TMP("CRED").Total = mC_TMP("CRED").Cap1
            Else
                If mC_TMP("CRED").Cap2 <> 0 Then
                    mC_TMP("CRED").Total = mC_TMP("CRED").Cap2
                Else
                    If mC_TMP("CRED").Cap3 <> 0 Then
                        mC_TMP("CRED").Total = mC_TMP("CRED").Cap3
                    End If
                End If
            End If

            'ISPT DIFERENCIA
            DIFERENCIA = mC_TMP("IMP1").Total - (mC_TMP("SUBS").Total + mC_TMP("CRED").Total)
            ' A positive net goes to "51" and clears "51A". A zero or negative net goes to "51A"
            ' as a negative number and clears "51". Example: IMP1 506.85, SUBS 100 and CRED 450
            ' give -43.15 in "51A".
            If DIFERENCIA > 0 Then
                mC_TMP("51").Total = DIFERENCIA
                mC_TMP("51A").Total = 0
            Else
                mC_TMP("51").Total = 0
                mC_TMP("51A").Total = DIFERENCIA
            End If

            ' A captured "51" replaces only "51", and "51A" is not recalculated to match. Below,
            ' "51A" takes nonzero Cap values whether or not it is flagged as captured.
            If mC_TMP("51").Capturado Then
                If mC_TMP("51").Cap1 <> 0 Then
                    mC_TMP("51").Total = mC_TMP("51").Cap1

                Else
                    If mC_TMP("51").Cap2 <> 0 Then
                        mC_TMP("51").Total = mC_TMP("51").Cap2

                    Else
                        If mC_TMP("51").Cap3 <> 0 Then
                            mC_TMP("51").Total = mC_TMP("51").Cap3

                        End If
                    End If
                End If
            End If

            If mC_TMP("51A").Cap1 <> 0 Then
                mC_TMP("51A").Total = mC_TMP("51A").Cap1

            Else
                If mC_TMP("51A").Cap2 <> 0 Then
                    mC_TMP("51A").Total = mC_TMP("51A").Cap2

                Else
                    If mC_TMP("51A").Cap3 <> 0 Then
                        mC_TMP("51A").Total = mC_TMP("51A").Cap3
                    End If
                End If
            End If

        Catch Ex As Exception
            ' mT_TMP is set as the first statement of the Try so that the worker's key can appear
            ' in this message.
            MessageBox.Show("d_51_ISPT_SA_ (" & mT_TMP.Clave.Trim & "): " & Ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Computes "51B" for concepts "30" and "21" when their Reglamento equals 86. Each concept's
    ''' non-exempt amount is priced at a marginal rate, found by taxing the monthly salary with and
    ''' without a daily share of that amount. A captured "51B" takes Cap1 directly and skips every
    ''' computation, including the clearing of the tax concepts at the end.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mC_TMP As CLS_COLLECTION_CONCEPTOS
        Dim SueldoMensual, ImporteEx As Double
        Dim PgrMensual, CalculoISPT As Double
        Dim ExentoDiario, ExentoMensual, TotalMensual, ISPT_1, ISPT_2 As Double
        Dim ExentoDiario2, ExentoMensual2, TotalMensual2, ISPT_3, ISPT_4 As Double
        Dim DiasT As Double
        Dim mImpuestos As New CLS_IMPUESTOS
        Dim mImpuestos30 As New CLS_IMPUESTOS
        Dim mImpuestos21 As New CLS_IMPUESTOS
        Dim mPeriodoAnual As Double

        Try
            mC_TMP = mCONCEPTOS
            mPeriodoAnual = gPARAMS02.DiasProyecta

            ' SueldoMensual is the daily salary times gPARAMS02.DiasProyecta. mImpuestos holds its
            ' tax as the reference that both concept branches subtract from.
            SueldoMensual = mTRABAJADOR.SueldoDiario * mPeriodoAnual
            mImpuestos.CalculoReglamento113SinSubsEmp_(SueldoMensual)

            If mC_TMP("51B").Capturado Then
                mC_TMP("51B").Total = mC_TMP("51B").Cap1
            Else

                'Punto 30 Régimen Sutilizado en el Empleo (que no se le dio anualización)
                If mC_TMP("30").Reglamento = 86 Then

                    If mC_TMP("51B").Capturado Then
                        ISPT_1 = mC_TMP("51B").Cap1
                    Else
                        ' Example: "30" = 4000 with "EX30" = 350 gives ExentoMensual 3650. With
                        ' DiasProyecta 30, ExentoDiario = 3650 / 365 * 30 = 300. If the tax on
                        ' salary plus 300 is 60 higher than on salary alone, the rate is 60 / 300
                        ' = 0.2 and ISPT_1 = 3650 * 0.2 = 730.
                        ExentoMensual = mC_TMP("30").Total - mC_TMP("EX30").Total
                        ExentoDiario = ExentoMensual / 365 * mPeriodoAnual
                        TotalMensual = SueldoMensual + ExentoDiario

                        mImpuestos30.CalculoReglamento113SinSubsEmp_(TotalMensual)

                        ImporteEx = mImpuestos30.ISPT - mImpuestos.ISPT

                        ' A zero daily share, for example when "30" equals "EX30", skips the
                        ' division and yields 0.
                        If ExentoDiario <> 0 Then
                            CalculoISPT = ImporteEx / ExentoDiario
                            ISPT_1 = ExentoMensual * CalculoISPT
                        Else
                            ISPT_1 = 0
                        End If
                        ' When "890Z" or "590Z" is flagged as captured and either has a nonzero
                        ' Cap1, the concept "30" amount is zeroed. These are the same keys that
                        ' d_51D_AjusteAnualIspt writes.
                        If (mC_TMP("890Z").Capturado Or mC_TMP("590Z").Capturado) And (mC_TMP("890Z").Cap1 <> 0 Or mC_TMP("590Z").Cap1 <> 0) Then
                            ISPT_1 = 0
                        End If
                    End If
                Else
                    ISPT_1 = 0
                End If

                'Punto 21 Régimen Subsidiado en el Empleo (que no se le dio anualización)
                If mC_TMP("21").Reglamento = 86 Then
                    ' Priced the same way as concept "30", except that the daily share uses the
                    ' fixed 30.4 instead of DiasProyecta and there is no "890Z"/"590Z" check.
                    ExentoMensual2 = mC_TMP("21").Total - mC_TMP("EX21").Total 'Exento de Subsidio
                    ExentoDiario2 = ExentoMensual2 / 365 * 30.4
                    TotalMensual2 = SueldoMensual + ExentoDiario2

                    mImpuestos21.CalculoReglamento113SinSubsEmp_(TotalMensual2)

                    ImporteEx = mImpuestos21.ISPT - mImpuestos.ISPT

                    If ExentoDiario2 <> 0 Then
                        CalculoISPT = ImporteEx / ExentoDiario2
                        ISPT_2 = ExentoMensual2 * CalculoISPT
                    Else
                        ISPT_2 = 0
                    End If
                Else
                    ISPT_2 = 0
                End If
                ' The two amounts add, and a concept whose Reglamento is not 86 contributes 0.
                mC_TMP("51B").Total = ISPT_1 + ISPT_2

                ' For periods flagged IsEspecial but not IsEspecial2, this zeroes "51", "51A",
                ' "IMP1" and "CRED", whatever d_51_ISPT_SA_ had written. It runs only when "51B"
                ' was computed here, not when it was captured.
                If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                    mC_TMP("51A").Total = 0
                    mC_TMP("51").Total = 0
                    mC_TMP("IMP1").Total = 0
                    mC_TMP("CRED").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_ZENRANOR.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills "51C" either from its captures or as a share of "PGR3". The month's salary is taxed,
    ''' and that tax divided by the salary gives an effective rate, which is then applied to
    ''' "PGR3".Total.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim mC_TMP As CLS_CONCEPTO
        Dim DiasPeriodo As Integer
        Dim SueldoMensual As Double
        Dim FactorCalculo As Double = 0
        Dim PgrMensual As Double
        Dim mImpuestos As New CLS_IMPUESTOS

        Try
            mC_TMP = mCONCEPTOS("51C")
            ' Unlike most concepts in this class, a captured "51C" whose Cap1, Cap2 and Cap3 are
            ' all zero is set to 0 rather than kept.
            If mC_TMP.Capturado Then
                If mC_TMP.Cap1 <> 0 Then
                    mC_TMP.Total = mC_TMP.Cap1
                Else
                    If mC_TMP.Cap2 <> 0 Then
                        mC_TMP.Total = mC_TMP.Cap2
                    Else
                        If mC_TMP.Cap3 <> 0 Then
                            mC_TMP.Total = mC_TMP.Cap3
                        Else
                            mC_TMP.Total = 0
                        End If
                    End If
                End If
            Else

                ' The month length comes from the period's start date, so a period spanning two
                ' months uses the first month. Example: a daily salary of 300 in a 30-day month
                ' gives 9000. A tax of 900 yields a rate of 0.1, and "PGR3" = 2000 gives "51C" =
                ' 200.
                DiasPeriodo = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                SueldoMensual = mTRABAJADOR.SueldoDiario * DiasPeriodo
                mImpuestos.CalculoReglamento113_(SueldoMensual)

                ' A zero daily salary makes SueldoMensual zero. The Double division then gives NaN
                ' or an infinity rather than an exception, and that value is stored in "51C".
                FactorCalculo = mImpuestos.ISPT / SueldoMensual
                PgrMensual = mCONCEPTOS("PGR3").Total * FactorCalculo
                mC_TMP.Total = PgrMensual
            End If
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Moves a captured "51D" amount into another concept. A negative Cap1 is stored as a positive
    ''' total in "890Z", and a positive one in "590Z", replacing their totals rather than adding.
    ''' Then "51D" is wiped (captures, total, exempt and flag), even when Cap1 was zero. The capture
    ''' is therefore consumed, and a second call finds nothing to move.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mC_TMP As CLS_CONCEPTO

        Try
            mC_TMP = mCONCEPTOS("51D")
            If mC_TMP.Capturado Then
                If mC_TMP.Cap1 <> 0 Then
                    If mC_TMP.Cap1 < 0 Then
                        mCONCEPTOS("890Z").Total = mC_TMP.Cap1 * -1
                    ElseIf mC_TMP.Cap1 > 0 Then
                        mCONCEPTOS("590Z").Total = mC_TMP.Cap1
                    End If
                End If
                mCONCEPTOS("51D").Cap1 = 0
                mCONCEPTOS("51D").Cap2 = 0
                mCONCEPTOS("51D").Cap3 = 0
                mCONCEPTOS("51D").Total = 0
                mCONCEPTOS("51D").Exento = 0
                mCONCEPTOS("51D").Capturado = False
            End If

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Applies only the capture precedence to "51B", whatever the Capturado flag. A nonzero Cap1,
    ''' else Cap2, else Cap3 replaces the total. When all three are zero, the value computed by
    ''' d_51x_REGLAMENTO_86_ stays.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mC_TMP As CLS_COLLECTION_CONCEPTOS
        Try
            mC_TMP = mCONCEPTOS
            If mC_TMP("51B").Cap1 <> 0 Then
                mC_TMP("51B").Total = mC_TMP("51B").Cap1
            Else
                If mC_TMP("51B").Cap2 <> 0 Then
                    mC_TMP("51B").Total = mC_TMP("51B").Cap2
                Else
                    If mC_TMP("51B").Cap3 <> 0 Then
                        mC_TMP("51B").Total = mC_TMP("51B").Cap3
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fills "51C" either from a captured Cap1 (or 0 if Cap1 is zero) or by drawing instalments
    ''' from the worker's balances. Each balance row keyed "51C" adds its discount to the total and
    ''' leaves the remainder as the new balance.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mS_TMP As CLS_SALDOS, Saldo As Double
        Try

            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                ' With no balance collection, "51C" keeps whatever total it already held.
                If Not mSALDOS Is Nothing Then
                    For Each mS_TMP In mSALDOS
                        If mS_TMP.ClaveConcepto = "51C" Then
                            ' Example: a balance of 500 with a discount of 200 leaves 300, so 200
                            ' is added and "51C".Saldo becomes 300. A balance of 150 with a
                            ' discount of 200 would go negative, so only the remaining 150 is
                            ' added and Saldo becomes 0.
                            Saldo = mS_TMP.Saldo - mS_TMP.Descuento
                            ' The total accumulates with +=, so several matching rows add up on
                            ' top of any existing total. Saldo, however, keeps only the last
                            ' matching row's remainder.
                            mCONCEPTOS("51C").Total += IIf(Saldo > 0, mS_TMP.Descuento, mS_TMP.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(Saldo > 0, Saldo, 0)
                        End If
                    Next
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Applies only the capture precedence to "51E" and computes nothing. Without a nonzero
    ''' capture, the total stays whatever it already held.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mC_TMP As CLS_COLLECTION_CONCEPTOS

        Try

            mC_TMP = mCONCEPTOS

            If mC_TMP("51E").Cap1 <> 0 Then
                mC_TMP("51E").Total = mC_TMP("51E").Cap1

            Else
                If mC_TMP("51E").Cap2 <> 0 Then
                    mC_TMP("51E").Total = mC_TMP("51E").Cap2

                Else
                    If mC_TMP("51E").Cap3 <> 0 Then
                        mC_TMP("51E").Total = mC_TMP("51E").Cap3

                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function

#Region " IMSS - (V.2.2.0.6 : 20170518) "

    ''' <summary>Se cambio de salario minimo a uma</summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' The method computes the worker's "52" contribution from a rate row of dbPORCIMSS. Each
        ' part applies a percentage to the integrated daily salary, or to a capped base, times an
        ' adjusted day count. The sum goes to "52", or to "PCOSM" for low daily salaries.
        Dim mC_TMP As CLS_CONCEPTO
        Dim mT_TMP As CLS_TRABAJADORc
        Dim mCC_TMP As CLS_COLLECTION_CONCEPTOS
        Dim mAA_TMP As CLS_COLLECTION_CONCEPTOS

        Dim mFILAS As DataRow()
        Dim mR_TMP As DataRow
        Dim dev, prestacionesInf, gmt, ctrInvalidezVida, gma, cesVejezleImporte, cyvImporte As Double
        Dim gmaImporte, ProvInFV, infonavit, giir As Double
        Dim RiesgoTrabajo As Double

        Dim DiasMes As Double
        Dim TopeInvalidez As Integer
        Dim tIMSS As Integer
        Dim DiasBono As Integer

        Dim SalarioMinimo As Double
        Dim diasp As Double

        Dim lufacd As Double
        Dim lufar As Double
        Dim lufavd As Double
        Dim lufav As Double

        Dim diasp15 As Double

        Dim dias5b As Double
        Dim diasp15Diario As Double

        Dim base As Double
        Dim limiteCalculo As Double

        Dim diasxcreditar As Double
        Dim mCantidadDaysOfMonth As Integer

        Dim diasp2 As Double

        Dim sumos_ As Double
        Dim salarioB As Double

        Dim imsspGanadoAbs As Double
        Dim imsspPresupuestada As Double
        Dim imssConDif As Double
        Dim gmaNuevo As Double

        Dim CalculaCeyAdd As Boolean = True
        Dim diasAgDic As Double

        Dim diasAgin As Double

        Try

            mT_TMP = mTRABAJADOR
            mCC_TMP = mCONCEPTOS
            mAA_TMP = mANUALES

            ' When "52" has AplicaUma "SI", the reference daily amount is gPARAMS02.UMA_Diario;
            ' otherwise it is SalarioMinimoDf. This reference sets the excess threshold and the
            ' two caps below.
            SalarioMinimo = IIf(mCC_TMP("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim SalarioMinimoFrontera As Double = IIf(mCC_TMP("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim DiasFaltas As Double
            Dim FijoFaltas As Double
            DiasMes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim AcumuladoFaltas As Double = mAA_TMP("DAUS").AcumuladoMensual - mAA_TMP("DIASP").AcumuladoMensual
            AcumuladoFaltas = AcumuladoFaltas - (mAA_TMP("DIASM").AcumuladoMensual + mAA_TMP("DIAST").AcumuladoMensual)

            If FijoFaltas >= 7 Then
                AcumuladoFaltas = AcumuladoFaltas - 7
            Else
                AcumuladoFaltas = 0
            End If

            Dim Faltas As Double = mCC_TMP("DAUS").Total
            Dim FaltasSisad As Double = AcumuladoFaltas + Faltas

            FaltasSisad = IIf(FaltasSisad < 0, 0, FaltasSisad)
            'Bloquear para los calculos 2006
            FaltasSisad = 0
            ' DiasIMSS sums the day concepts counted for the contribution. dias52,
            ' DiasBaseCotrolFar and diasFar subtract "DINCAP", "DIASM" and "DIAST", and diasFar2
            ' and diasFar3 also subtract the "DAUS" days.
            Dim DiasIMSS As Double = mCC_TMP("DNOM").Total + mCC_TMP("DVAC").Total + mCC_TMP("DPEND").Total + mCC_TMP("DIASC").Total + mCC_TMP("SEPD").Total
            DiasIMSS = DiasIMSS + mCC_TMP("DFXV").Total + mCC_TMP("DPXP").Total + mCC_TMP("DIASZ").Total
            Dim TrabajoPesado As Boolean = (DiasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mT_TMP.TipoTrabajador.Trim, 1, 1) = "C") And gPARAMS02.PagoConfianza

            mC_TMP = mCONCEPTOS("52")

            Dim DiasAdj As Double
            Dim dias52 As Double = DiasIMSS - (mCC_TMP("DINCAP").Total + mCC_TMP("DIASM").Total + mCC_TMP("DIAST").Total)
            Dim DiasBaseCotrolFar As Double = DiasIMSS - (mCC_TMP("DINCAP").Total + mCC_TMP("DIASM").Total + mCC_TMP("DIAST").Total)
            DiasAdj = dias52
            Dim diasFar As Double = DiasIMSS - (mCC_TMP("DINCAP").Total + mCC_TMP("DIASM").Total + mCC_TMP("DIAST").Total)
            Dim diasFar2 As Double = DiasIMSS - Faltas - (mCC_TMP("DINCAP").Total + mCC_TMP("DIASM").Total + mCC_TMP("DIAST").Total)
            Dim diasFar3 As Double = DiasIMSS - Faltas - (mCC_TMP("DINCAP").Total + mCC_TMP("DIASM").Total + mCC_TMP("DIAST").Total)


            ' A captured "52" takes Cap1 as is, which skips the rate lookup and leaves "PCOSM" and
            ' "52A" untouched.
            If mC_TMP.Capturado Then
                mC_TMP.Total = mC_TMP.Cap1

            Else
                'Calculos

                Dim sbc As Double = mT_TMP.SueldoIntegrado

                'Tabla de impuestos
                Dim dr() As DataRow = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                ' The rate row is the latest one dated on or before the period's final date. With
                ' no row, all rates and caps stay 0.
                If dr.Length > 0 Then
                    Dim dr3 As DataRow = dr(0)
                    ' A DBNull column becomes 0. After this block the variables hold percentages,
                    ' except that cvst and ivst hold multiples of the reference amount; the lines
                    ' below then overwrite the percentages with amounts.
                    prestacionesInf = IIf(IsDBNull(dr3("cpt")) = False, dr3("cpt"), 0)
                    gmt = IIf(IsDBNull(dr3("pdt")) = False, dr3("pdt"), 0)
                    ctrInvalidezVida = IIf(IsDBNull(dr3("crpt")) = False, dr3("crpt"), 0)

                    gma = IIf(IsDBNull(dr3("ivt")) = False, dr3("ivt"), 0)
                    'Invalido Diario
                    cesVejezleImporte = IIf(IsDBNull(dr3("cvt")) = False, dr3("cvt"), 0)
                    TopeInvalidez = IIf(IsDBNull(dr3("cvst")) = False, dr3("cvst"), 0)
                    tIMSS = IIf(IsDBNull(dr3("ivst")) = False, dr3("ivst"), 0)

                End If
                ' Only the part of the integrated salary above three times the reference amount is
                ' charged, and a negative result is floored at 0. Example: sbc 500, reference 100,
                ' rate 1.1 and 15 days give (500 - 300) * 0.011 * 15 = 33.
                prestacionesInf = (sbc - (SalarioMinimo * 3)) * (prestacionesInf / 100) * dias52
                If prestacionesInf < 0 Then
                    prestacionesInf = 0
                End If
                ' gmt and ctrInvalidezVida have no cap: each is sbc times rate times days, and
                ' their day counts equal dias52.
                gmt = sbc * (gmt / 100) * DiasBaseCotrolFar

                'Pensionado

                ctrInvalidezVida = sbc * (ctrInvalidezVida / 100) * diasFar
                ' The salary base is capped at tIMSS times the reference amount. Example: tIMSS 25
                ' and a reference of 100 cap the base at 2500. An integrated salary of 3000 is
                ' charged as 2500, while 2000 is charged as is.
                If mT_TMP.SueldoIntegrado >= tIMSS * SalarioMinimo Then
                    gma = SalarioMinimo * tIMSS * (gma / 100) * diasFar2
                Else
                    gma = mT_TMP.SueldoIntegrado * (gma / 100) * diasFar2
                End If
                ' The same capping applies here, with TopeInvalidez as the multiple and diasFar3,
                ' which excludes the "DAUS" days, as the day count.
                If mT_TMP.SueldoIntegrado >= TopeInvalidez * SalarioMinimo Then
                    cesVejezleImporte = SalarioMinimo * TopeInvalidez * (cesVejezleImporte / 100) * diasFar3
                Else
                    cesVejezleImporte = mT_TMP.SueldoIntegrado * (cesVejezleImporte / 100) * diasFar3
                End If

                If prestacionesInf < 0 Then
                    prestacionesInf = 0
                End If

                ' This threshold always uses SalarioMinimoDf, even when the amounts above were
                ' based on the UMA. At or below it, the sum goes to "PCOSM" and "52" is zeroed.
                ' Above it, the sum goes to "52" and "52A" is cleared.
                If mT_TMP.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    mCC_TMP("52").Total = 0
                    mCC_TMP("PCOSM").Total = prestacionesInf + gmt + ctrInvalidezVida + gma + cesVejezleImporte
                Else
                    mCC_TMP("52").Total = prestacionesInf + gmt + ctrInvalidezVida + gma + cesVejezleImporte
                    mCC_TMP("52A").Total = 0
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try

    End Function


#End Region

    ''' <summary>
    ''' A captured "53" takes Cap1 and also copies it into "45". Otherwise "53" mirrors "45", so
    ''' "45" must already hold this period's value when this runs.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mC_TMP As CLS_COLLECTION_CONCEPTOS
        Try
            mC_TMP = mCONCEPTOS

            If mC_TMP("53").Capturado Then
                mC_TMP("53").Total = mC_TMP("53").Cap1
                mC_TMP("45").Total = mC_TMP("53").Cap1 'Promedio cuando no alcanza el salario minimo
            Else
                mC_TMP("53").Total = mC_TMP("45").Total
            End If


        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Adds "53A" (its Cap1 when captured) into "PGR1", the base that d_51_ISPT_SA_ projects, and
    ''' zeroes Exento so the whole amount counts as Gravado. Each call adds again, so two calls in
    ''' one calculation add it to "PGR1" twice.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mC_TMP As CLS_COLLECTION_CONCEPTOS

        Try

            mC_TMP = mCONCEPTOS

            If mC_TMP("53A").Capturado Then
                mC_TMP("53A").Total = mC_TMP("53A").Cap1
            End If

            mC_TMP("PGR1").Total += mC_TMP("53A").Total

            mC_TMP("53A").Exento = 0
            mC_TMP("53A").Gravado = mC_TMP("53A").Total - mC_TMP("53A").Exento

        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for "53B": Cap1 is used when captured, the total is added into "PGR1" on every
    ''' call, and Gravado equals Total.
    ''' </summary>
    Public Function d_53B_C_SINDICAL_ORDINARIA(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mC_TMP As CLS_COLLECTION_CONCEPTOS

        Try

            mC_TMP = mCONCEPTOS

            If mC_TMP("53B").Capturado Then
                mC_TMP("53B").Total = mC_TMP("53B").Cap1
            End If

            mC_TMP("PGR1").Total += mC_TMP("53B").Total

            mC_TMP("53B").Exento = 0
            mC_TMP("53B").Gravado = mC_TMP("53B").Total - mC_TMP("53B").Exento

        Catch ex As Exception
            MessageBox.Show("d_53B_C_SINDICAL_ORDINARIA : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only copies a captured Cap1 into "53C"; otherwise the total is left untouched.
    ''' </summary>
    Public Function d_53C_CUOTASINDPRODEFUNCION(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mC_TMP As CLS_COLLECTION_CONCEPTOS

        Try

            mC_TMP = mCONCEPTOS

            If mC_TMP("53C").Capturado Then
                mC_TMP("53C").Total = mC_TMP("53C").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_53C_CUOTASINDPRODEFUNCION : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Sets "54" and "54A" to the same amount, either a nonzero captured Cap1 or the total of "42".
    ''' A captured "54" with Cap1 zero leaves both totals as they were.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mC_TMP As CLS_CONCEPTO, mCC_TMP As CLS_COLLECTION_CONCEPTOS
        Dim mSUELDO_NORMAL As Double, FondoAhorro As Double
        Try

            mCC_TMP = mCONCEPTOS

            If mCC_TMP("54").Capturado Then
                If mCC_TMP("54").Cap1 <> 0 Then
                    mCC_TMP("54").Total = mCC_TMP("54").Cap1
                    mCC_TMP("54A").Total = mCC_TMP("54").Cap1
                End If
            Else
                mCC_TMP("54").Total = mCC_TMP("42").Total
                mCC_TMP("54A").Total = mCC_TMP("42").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses a captured Cap1, or else loads the worker's basic kardex and calls
    ''' CLS_CONCEPTO.CalculaPensionAlimenticia. The call receives company, worker, payroll type and
    ''' period, plus the current totals of "PERC", "51", "51A", "52" and "NOGR", so those concepts
    ''' must already be calculated. The six middle arguments are fixed zeros.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mC_TMP As CLS_CONCEPTO, mCC_TMP As CLS_COLLECTION_CONCEPTOS, mPP_TMP As CLS_PERIODO
        Dim mT_TMP As CLS_TRABAJADORc
        Try
            mT_TMP = mTRABAJADOR
            mCC_TMP = mCONCEPTOS
            mPP_TMP = mPERIODO

            If mCC_TMP("55").Capturado Then
                mCC_TMP("55").Total = mCC_TMP("55").Cap1
            Else
                mT_TMP.LoadKardexBasico()
                mCC_TMP("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mT_TMP.ClaveCompania, mT_TMP.Clave, mPP_TMP.TipoNomina, mPP_TMP.Clave, mCC_TMP("PERC").Total, mCC_TMP("51").Total, mCC_TMP("51A").Total, mCC_TMP("52").Total, 0, 0, 0, 0, 0, 0, mCC_TMP("NOGR").Total)
            End If

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for "55A": Cap1 is used when captured, the total is added into "PGR1" on every
    ''' call, and with Exento at 0 Gravado equals Total.
    ''' </summary>
    Public Function d_55A_PENSION_ALIMENTICIA2(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mC_TMP As CLS_COLLECTION_CONCEPTOS

        Try

            mC_TMP = mCONCEPTOS

            If mC_TMP("55A").Capturado Then
                mC_TMP("55A").Total = mC_TMP("55A").Cap1
            End If

            mC_TMP("PGR1").Total += mC_TMP("55A").Total

            mC_TMP("55A").Exento = 0
            mC_TMP("55A").Gravado = mC_TMP("55A").Total - mC_TMP("55A").Exento

        Catch ex As Exception
            MessageBox.Show("d_55A_PENSION_ALIMENTICIA2 : " & ex.Message)
        End Try
    End Function

#End Region

#End Region

#End Region

#Region " FUNCIONES Auxiliares "

#End Region

#End Region

End Class
