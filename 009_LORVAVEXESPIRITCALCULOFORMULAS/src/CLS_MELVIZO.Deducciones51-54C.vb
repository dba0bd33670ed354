' Payroll formulas for concepts 51 through 54. Each one reads and writes Total, Cap1 to Cap3,
' Capturado and Saldo on entries of a shared concept collection, keyed by strings such as "51B",
' "52" or "890Z". Most methods follow one pattern: when the concept is Capturado, a captured
' amount becomes its Total; otherwise the Total is derived from other concepts' Totals, the
' worker's wages, saldo records or the newest dbPORCIMSS rate row. None of the functions returns a
' value, so results flow only through the collection, and a method that reads another concept's
' Total (53 from 45, 54 from 42, 51B from 30 and 21) must run after that concept is filled. Each
' method catches its own exceptions and shows them in a message box, so a failure leaves any
' Totals already written and lets the caller carry on.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Math
Imports LORVAVEX.ZALBENO.MOD_FUNCIONES
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_MELVIZO
    Implements I_FORMULARIO

#Region "NOMINA INVERT PERIODOS SEMANALES"
    ''' <summary>
    ''' Hands the whole calculation to CalculaISRNominaIncisoCMixto with the concept and annual
    ''' collections unchanged. Like every method here, it returns nothing and reports an exception
    ''' in a message box instead of rethrowing it.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            Call CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Derives 51B from the taxable parts of concepts 30 and 21 by a marginal-rate method. It
    ''' computes the tax on a 30-day base, then the tax on that base plus the item spread over the
    ''' year, and applies the extra tax per peso to the whole taxable item. An item whose Reglamento
    ''' is not 86 contributes zero, and mSALDOS is never read.
    ''' </summary>
    Public Overridable Function d_51B_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mImp1 As New CLS_IMPUESTOS
        Dim mImp2 As New CLS_IMPUESTOS
        Dim mImp3 As New CLS_IMPUESTOS
        Try
            Dim q As CLS_COLLECTION_CONCEPTOS

            With mTRABAJADOR
                q = mCONCEPTOS
                'TAMBIEN SE PUEDE UTILIZAR 360 COMO DIAS DEL PERIODO
                Dim mDiasPeriodo As Integer = 30
                ' mBase is always a 30-day month of SueldoDiario, and mImp1 holds its tax as the
                ' common reference for both the concept 30 and concept 21 calculations below.
                Dim mBase As Double = .SueldoDiario * mDiasPeriodo

                mImp1.CalculoReglamento113SinSubsEmp_(mBase)

                Dim mDif As Double
                Dim mMontoDiario As Double
                Dim mBase2 As Double
                Dim mProporcionISPT As Double
                Dim mDif_imp As Double
                Dim mImpProporcionado As Double
                Dim mImpProporcionado2 As Double

                If q.Item("30").Reglamento = 86 Then
                    'mImpProporcionado = Importe del 51B
                    If q.Item("51B").Capturado = True Then
                        ' A captured 51B takes Cap1 directly as the concept 30 share and skips the
                        ' 890Z/590Z annulment check. The concept 21 share below is still added on
                        ' top of it.
                        mImpProporcionado = q.Item("51B").Cap1
                    Else
                        ' Example: SueldoDiario 300 gives mBase 9000. With a 30 Total of 6000 and
                        ' EX30 of 1000, mDif is 5000 and mMontoDiario is 5000 / 365 * 30 ≈ 410.96,
                        ' so mBase2 ≈ 9410.96. If the two taxes differ by 80, the rate is 80 /
                        ' 410.96 ≈ 0.1947 and the share is 5000 * 0.1947 ≈ 973.33.
                        mDif = (q.Item("30").Total - q.Item("EX30").Total)
                        mMontoDiario = (mDif / 365) * mDiasPeriodo
                        mBase2 = mBase + mMontoDiario
                        mImp2.CalculoReglamento113SinSubsEmp_(mBase2)

                        mDif_imp = (mImp2.ISPT - mImp1.ISPT)
                        ' A zero mDif makes mMontoDiario zero, and without this check the Double
                        ' division 0 / 0 would give NaN and carry into the 51B Total.
                        If mMontoDiario <> 0 Then
                            mProporcionISPT = mDif_imp / mMontoDiario
                            mImpProporcionado = mDif * mProporcionISPT
                        Else
                            mImpProporcionado = 0
                        End If

                        ' The computed share is dropped when either 890Z or 590Z is captured and
                        ' either of their Cap1 values is nonzero. The two tests are independent,
                        ' so a captured 890Z with zero Cap1 still triggers it when 590Z has a
                        ' nonzero Cap1.
                        If ((q.Item("890Z").Capturado = True) Or (q.Item("590Z").Capturado = True)) And ((q.Item("890Z").Cap1 <> 0) Or (q.Item("590Z").Cap1 <> 0)) Then
                            'Anulada
                            mImpProporcionado = 0
                        End If
                    End If

                Else
                    mImpProporcionado = 0
                End If
                'mImpProporcionado2 = Importe del 51B
                If q.Item("21").Reglamento = 86 Then
                    ' Concept 21 repeats the same marginal steps using EX21 and its own mImp3,
                    ' with no capture or annulment check. Its share is added to the concept 30
                    ' share when 51B is written.
                    mDif = (q.Item("21").Total - q.Item("EX21").Total)
                    mMontoDiario = (mDif / 365) * mDiasPeriodo
                    mBase2 = mBase + mMontoDiario
                    mImp3.CalculoReglamento113SinSubsEmp_(mBase2)

                    mDif_imp = (mImp3.ISPT - mImp1.ISPT)
                    If mMontoDiario <> 0 Then
                        mProporcionISPT = mDif_imp / mMontoDiario
                        mImpProporcionado2 = mDif * mProporcionISPT
                    Else
                        mImpProporcionado2 = 0
                    End If
                Else
                    mImpProporcionado2 = 0
                End If

                ' 51B is overwritten on every call, so a captured Cap1 survives only by passing
                ' through mImpProporcionado.
                q.Item("51B").Total = mImpProporcionado + mImpProporcionado2


                ' For a period flagged IsEspecial but not IsEspecial2, the 51A, 51, IMP1 and CRED
                ' totals are cleared after 51B has been set, so among these only 51B keeps a
                ' value.
                If mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False Then
                    q.Item("51A").Total = 0
                    q.Item("51").Total = 0
                    q.Item("IMP1").Total = 0
                    q.Item("CRED").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("CLS_HYATTrm.d_51B_REGLAMENTO_86 : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 51C either from the first nonzero captured amount or by applying the average tax rate
    ''' of a full calendar month's wage to the PGR3 income total; mSALDOS is not read.
    ''' </summary>
    Public Overridable Function d_51C_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mImp2 As New CLS_IMPUESTOS
        Try

            Dim mConceptos51C As CLS_CONCEPTO
            Dim mDiasPeriodo As Integer
            Dim mBase As Double
            Dim mImpPeriodo As Double

            mConceptos51C = mCONCEPTOS.Item("51C")

            ' These If tests treat Cap1, Cap2 and Cap3 as Booleans, so the first nonzero one wins
            ' in that order. A captured 51C with all three at zero gets Total 0.
            If mConceptos51C.Capturado Then
                If mConceptos51C.Cap1 Then
                    mConceptos51C.Total = mConceptos51C.Cap1
                ElseIf mConceptos51C.Cap2 Then
                    mConceptos51C.Total = mConceptos51C.Cap2
                ElseIf mConceptos51C.Cap3 Then
                    mConceptos51C.Total = mConceptos51C.Cap3
                Else
                    mConceptos51C.Total = 0
                End If
            Else
                ' The month length comes from the period's FechaInicial, so a period starting in a
                ' 31-day month uses 31 days and one starting in a 30-day month uses 30.
                mDiasPeriodo = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                mBase = mTRABAJADOR.SueldoDiario * mDiasPeriodo

                mImp2.CalculoReglamento113_(mBase)

                ' This is an average rate, tax over base, not the marginal rate of d_51B, and it
                ' comes from CalculoReglamento113_ rather than the SinSubsEmp_ variant. Example:
                ' SueldoDiario 200 over 31 days is 6200; an ISPT of 500 gives about 0.0806, so a
                ' PGR3 Total of 1000 yields about 80.65.
                Dim mProporcionISPT As Double = mImp2.ISPT / mBase
                Dim mIngresosPeriodo As Double

                mIngresosPeriodo = mCONCEPTOS.Item("PGR3").Total
                mImpPeriodo = mIngresosPeriodo * mProporcionISPT

                mConceptos51C.Total = mImpPeriodo
            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Moves a captured 51D amount into 890Z or 590Z according to its sign, then clears 51D. The
    ''' capture is therefore consumed once, and a second call finds 51D uncaptured and does nothing;
    ''' of the parameters only mCONCEPTOS is used.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCPTto51D As CLS_CONCEPTO = mCONCEPTOS.Item("51D")

            If mCPTto51D.Capturado Then

                If mCPTto51D.Cap1 Then
                    ' A negative Cap1 becomes a positive 890Z Total and a positive one becomes the
                    ' 590Z Total; for example Cap1 -150 sets 890Z to 150. These assignments
                    ' replace the existing Totals rather than add to them, and a zero Cap1 touches
                    ' neither.
                    If mCPTto51D.Cap1 < 0 Then
                        mCONCEPTOS.Item("890Z").Total = (mCPTto51D.Cap1 * -1)
                    ElseIf mCPTto51D.Cap1 > 0 Then
                        mCONCEPTOS.Item("590Z").Total = (mCPTto51D.Cap1)
                    End If
                End If

                ' The reset runs for any captured 51D, even with a zero Cap1, and it also clears
                ' Exento and Capturado.
                mCONCEPTOS.Item("51D").Cap1 = 0
                mCONCEPTOS.Item("51D").Cap2 = 0
                mCONCEPTOS.Item("51D").Cap3 = 0
                mCONCEPTOS.Item("51D").Total = 0
                mCONCEPTOS.Item("51D").Exento = 0
                mCONCEPTOS.Item("51D").Capturado = False

            End If


        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the first nonzero of Cap1, Cap2, Cap3 into the 51B Total without looking at
    ''' Capturado. When all three are zero, the existing Total is left as it was rather than
    ''' cleared.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' When 51C is captured, it takes Cap1. Otherwise it is drawn from 51C saldo records, taking at
    ''' most each record's Descuento and keeping what remains as the 51C Saldo.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mSaldo As CLS_SALDOS
            Dim mSaldoAFavor As Double

            If mCONCEPTOS.Item("51C").Capturado Then

                ' A captured 51C with zero Cap1 gets Total 0, and Cap2 and Cap3 are not consulted
                ' here, unlike in d_51C_REGLAMENTO_79_.
                If mCONCEPTOS.Item("51C").Cap1 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If

            Else
                ' When mSALDOS is Nothing or holds no 51C record, the 51C Total and Saldo keep
                ' whatever values they already had.
                If Not mSALDOS Is Nothing Then

                    For Each mSaldo In mSALDOS
                        If mSaldo.ClaveConcepto = "51C" Then
                            ' Example: Saldo 1000 with Descuento 300 leaves 700, so 300 is added
                            ' to Total and the concept Saldo becomes 700. Saldo 200 with Descuento
                            ' 300 adds 200 and sets Saldo to 0. Total accumulates over matching
                            ' records through +=, but Saldo holds only the last record's
                            ' remainder.
                            mSaldoAFavor = mSaldo.Saldo - mSaldo.Descuento
                            mCONCEPTOS.Item("51C").Total += IIf(mSaldoAFavor > 0, mSaldo.Descuento, mSaldo.Saldo)
                            mCONCEPTOS.Item("51C").Saldo = IIf(mSaldoAFavor > 0, mSaldoAFavor, 0)
                        End If
                    Next

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 52 from the worker's integrated wage, day counts held in concepts and the newest
    ''' dbPORCIMSS rate row. It takes one of three paths: a captured amount, a wage movement inside
    ''' the period split into two segments, or one segment for the whole period. A final low-wage
    ''' test can clear 52 and 52A on every path.
    ''' </summary>
    Public Function d_52_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mPERIODO
                    ' Inside the innermost With, a leading dot refers to mTRABAJADOR, so
                    ' .DiasTrabajados, .SueldoIntegrado and .MovimientoEnPeriodoActual are worker
                    ' members, while period dates are read through mPERIODO by name.
                    With mTRABAJADOR


                        Dim mUMA_Act As Double
                        Dim mSMG_Act As Double

                        ' mUMA_Act takes UMA_Diario when concept 52 has AplicaUma "SI" and
                        ' SalarioMinimoDf otherwise; it scales both the risk threshold and the
                        ' wage caps below.
                        mUMA_Act = IIf(mCONCEPTOS.Item("52").AplicaUma = "SI", _
                                       gPARAMS02.UMA_Diario, _
                                       gPARAMS02.SalarioMinimoDf)

                        mSMG_Act = IIf(mCONCEPTOS.Item("52").AplicaUma = "SI", _
                                       gPARAMS02.UMA_Diario, _
                                       gPARAMS02.SalarioMinimoDf)

                        'DIAS DEL PERIODo CALCULANDO AUSENTISMOS
                        Dim mDiasPeriodo As Double
                        ' With 50 captured, the day count is DiasTrabajados minus the DVAC and
                        ' DPXP totals; otherwise it is the DVIG total. For example, 7 worked days
                        ' with 1 DVAC and 0 DPXP give 6.
                        If mCONCEPTOS.Item("50").Capturado Then
                            mDiasPeriodo = (.DiasTrabajados - (mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPXP").Total))
                        Else
                            mDiasPeriodo = mCONCEPTOS.Item("DVIG").Total
                        End If

                        Dim mImss_PrestDin As Double
                        Dim mImss_RiesTrab As Double
                        Dim mImss_Cesantia As Double
                        Dim mImss_CV_Patron As Double
                        Dim mImss_CV_Trabaj As Double
                        Dim mSBC_Anterior As Double

                        Dim mPESOS_1 As Double
                        Dim mPESOS_2 As Double
                        Dim mPESOS_3 As Double
                        Dim mPESOS_4 As Double
                        Dim mPESOS_5 As Double
                        Dim mUMA_SMG_Vaciva As Integer
                        Dim mUMA_SMG_Vacias As Integer

                        Dim mDr() As DataRow
                        Dim mDr0 As DataRow

                        Dim prjdi_a As Integer
                        Dim prjdincapa As Integer
                        Dim prjdAusentismos As Integer

                        ' A captured 52 takes the first nonzero of Cap1, Cap2, Cap3, or 0, and
                        ' skips every rate calculation, though the wage test at the end can still
                        ' clear it.
                        If mCONCEPTOS.Item("52").Capturado Then

                            If mCONCEPTOS.Item("52").Cap1 Then
                                mCONCEPTOS.Item("52").Total = mCONCEPTOS.Item("52").Cap1
                            ElseIf mCONCEPTOS.Item("52").Cap2 Then
                                mCONCEPTOS.Item("52").Total = mCONCEPTOS.Item("52").Cap2
                            ElseIf mCONCEPTOS.Item("52").Cap3 Then
                                mCONCEPTOS.Item("52").Total = mCONCEPTOS.Item("52").Cap3
                            Else
                                mCONCEPTOS.Item("52").Total = 0
                            End If

                        ElseIf .MovimientoEnPeriodoActual(mTRABAJADOR, mPERIODO.FechaInicial, mPERIODO.FechaFinal) Then

                            ' The period is split at the movement: mDiasTI days (period days minus
                            ' DiasMovimiento) are charged at SalarioIntegradoAnterior, and
                            ' mDiasTI2 days (DiasMovimiento) at SueldoIntegrado. For example, 7
                            ' period days with DiasMovimiento 3 give 4 days at the previous wage
                            ' and 3 at the current one.
                            Dim mDiasTI As Double = (mDiasPeriodo - .DiasMovimiento)
                            Dim mDiasTI2 As Double = .DiasMovimiento

                            Dim projvac As Double = mCONCEPTOS.Item("DVAC").Total
                            Dim pjVacs As Double = mCONCEPTOS.Item("21").Total
                            Dim prjGPrimal As Double = mCONCEPTOS.Item("30").Total

                            Dim primavac As Double = ((projvac * pjVacs) + prjGPrimal) / 365

                            'prima dominical en base a MDTP, Mtto Periodo gravable y promedio pces del pago de vacaciones.


                            Dim prjMDTP As Double = mCONCEPTOS.Item("10").Total
                            Dim prjMtoPgrav As Double = mCONCEPTOS.Item("19").Total
                            Dim prjpv As Double = mCONCEPTOS.Item("18").Total
                            Dim prjpces As Double = mCONCEPTOS.Item("17").Total
                            Dim prjprdominical As Double = mCONCEPTOS.Item("45").Total

                            Dim primadom As Double = (prjMDTP + prjMtoPgrav + prjpv + prjpces + prjprdominical) / .DiasTrabajados

                            mSBC_Anterior = .SalarioIntegradoAnterior

                            '---------------------------------------------------------------------------------------------------
                            'CONSULTAMOS LOS PORCENTAJES DE IMSS A LA FECHA DE HOY (ESTO HA DE INSERTARSE CUANDO CAMBIEN LOS PORCENTAJES DEL IMSS)

                            mDr = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                            'CALCULO IMSS - SI
                            If mDr.Length > 0 Then
                                ' The Select keeps rows with FECHA up to the current moment,
                                ' newest first, and only this first row is used. A null column
                                ' becomes 0, and when no row matches, the percentages keep their
                                ' previous values, which are zero at the first lookup.
                                mDr0 = mDr(0)
                                mPESOS_1 = IIf(Not IsDBNull(mDr0("cpt")), mDr0("cpt"), 0)
                                mPESOS_2 = IIf(Not IsDBNull(mDr0("pdt")), mDr0("pdt"), 0)
                                mPESOS_3 = IIf(Not IsDBNull(mDr0("crpt")), mDr0("crpt"), 0)
                                mPESOS_4 = IIf(Not IsDBNull(mDr0("ivt")), mDr0("ivt"), 0)
                                mPESOS_5 = IIf(Not IsDBNull(mDr0("cvt")), mDr0("cvt"), 0)
                                mUMA_SMG_Vacias = IIf(Not IsDBNull(mDr0("cvst")), mDr0("cvst"), 0)
                                mUMA_SMG_Vaciva = IIf(Not IsDBNull(mDr0("ivst")), mDr0("ivst"), 0)
                            End If


                            ' Math.Round with 0 digits rounds halves to even, so 2.5 days becomes
                            ' 2 and 3.5 becomes 4. The DAUS-based prjdincapa is added to the days
                            ' of the first three parts but not to the two capped parts.
                            prjdi_a = Math.Round(mDiasTI, 0)
                            prjdincapa = Math.Round(mCONCEPTOS.Item("DAUS").Total, 0)
                            prjdAusentismos = Math.Round(mCONCEPTOS.Item("DINCAP").Total, 0)

                            'RISGO DE TRABAJO

                            mImss_RiesTrab = ((mSBC_Anterior - (mUMA_Act * 3)) * (mPESOS_1 / 100)) * (prjdi_a + prjdincapa)
                            ' Each part is wage times percentage over 100 times days, and risk
                            ' charges only the wage above three times mUMA_Act, floored at 0.
                            ' Example: an SBC of 500, mUMA_Act 100 and cpt 1.1 give (500 - 300) *
                            ' 0.011 = 2.2 per day, or 15.4 over 7 days.
                            If mImss_RiesTrab < 0 Then : mImss_RiesTrab = 0 : End If
                            mImss_PrestDin = (mSBC_Anterior * (mPESOS_2 / 100)) * (prjdi_a + prjdincapa)
                            mImss_Cesantia = mSBC_Anterior * (mPESOS_3 / 100) * (prjdi_a + prjdincapa)
                            ' The last two parts cap the wage at the row's multiplier times
                            ' mUMA_Act. With ivst 25 and mUMA_Act 100 the cap is 2500, so an SBC
                            ' of 3000 is charged on 2500 and an SBC of 2000 on itself. The
                            ' multipliers are Integer variables, so a fractional column value is
                            ' rounded when assigned.
                            If .SalarioIntegradoAnterior >= (mUMA_SMG_Vaciva * mUMA_Act) Then
                                mImss_CV_Patron = ((mUMA_Act * mUMA_SMG_Vaciva) * (mPESOS_4 / 100)) * prjdi_a
                            Else
                                mImss_CV_Patron = (.SalarioIntegradoAnterior * (mPESOS_4 / 100)) * prjdi_a
                            End If
                            If .SalarioIntegradoAnterior >= (mUMA_SMG_Vacias * mUMA_Act) Then
                                mImss_CV_Trabaj = ((mUMA_Act * mUMA_SMG_Vacias) * (mPESOS_5 / 100)) * prjdi_a
                            Else
                                mImss_CV_Trabaj = (.SalarioIntegradoAnterior * (mPESOS_5 / 100)) * prjdi_a
                            End If

                            'NUNCA EL IMSS PUEDE SER MENOR A CERO
                            If mImss_RiesTrab < 0 Then : mImss_RiesTrab = 0 : End If

                            'TOTAL DE RUBRO SOLO POR EMPLEADOS
                            Dim mImssRiesgo_Invalidez_Cesant As Double = (mImss_RiesTrab + mImss_PrestDin + mImss_Cesantia + mImss_CV_Patron + mImss_CV_Trabaj)

                            '---------------------------------------------------------------------------------------------------

                            projvac = mCONCEPTOS.Item("DVAC").Total
                            pjVacs = mCONCEPTOS.Item("21").Total
                            prjGPrimal = mCONCEPTOS.Item("30").Total

                            primavac = ((projvac * pjVacs) + prjGPrimal) / 365

                            prjMDTP = mCONCEPTOS.Item("10").Total
                            prjMtoPgrav = mCONCEPTOS.Item("19").Total
                            prjpv = mCONCEPTOS.Item("18").Total
                            prjpces = mCONCEPTOS.Item("17").Total
                            prjprdominical = mCONCEPTOS.Item("45").Total

                            primadom = (prjMDTP + prjMtoPgrav + prjpv + prjpces + prjprdominical) / .DiasTrabajados

                            ' The second segment repeats the lookup and formulas with
                            ' SueldoIntegrado as the wage, mDiasTI2 as the day count and
                            ' prjdincapa fixed at 0, so DAUS days are added only in the first
                            ' segment.
                            mSBC_Anterior = .SueldoIntegrado

                            'CONSULTAMOS LOS PORCENTAJES DE IMSS A LA FECHA DE HOY (ESTO HA DE INSERTARSE CUANDO CAMBIEN LOS PORCENTAJES DEL IMSS)

                            mDr = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                            'CALCULO IMSS - SI
                            If mDr.Length > 0 Then
                                mDr0 = mDr(0)
                                mPESOS_1 = IIf(Not IsDBNull(mDr0("cpt")), mDr0("cpt"), 0)
                                mPESOS_2 = IIf(Not IsDBNull(mDr0("pdt")), mDr0("pdt"), 0)
                                mPESOS_3 = IIf(Not IsDBNull(mDr0("crpt")), mDr0("crpt"), 0)
                                mPESOS_4 = IIf(Not IsDBNull(mDr0("ivt")), mDr0("ivt"), 0)
                                mPESOS_5 = IIf(Not IsDBNull(mDr0("cvt")), mDr0("cvt"), 0)
                                mUMA_SMG_Vacias = IIf(Not IsDBNull(mDr0("cvst")), mDr0("cvst"), 0)
                                mUMA_SMG_Vaciva = IIf(Not IsDBNull(mDr0("ivst")), mDr0("ivst"), 0)
                            End If

                            prjdi_a = Math.Round(mDiasTI2, 0)
                            prjdincapa = 0
                            prjdAusentismos = Math.Round(mCONCEPTOS.Item("DINCAP").Total, 0)

                            mImss_RiesTrab = ((mSBC_Anterior - (mUMA_Act * 3)) * (mPESOS_1 / 100)) * (prjdi_a + prjdincapa)
                            If mImss_RiesTrab < 0 Then : mImss_RiesTrab = 0 : End If
                            mImss_PrestDin = (mSBC_Anterior * (mPESOS_2 / 100)) * (prjdi_a + prjdincapa)
                            mImss_Cesantia = mSBC_Anterior * (mPESOS_3 / 100) * (prjdi_a + prjdincapa)
                            If .SueldoIntegrado >= (mUMA_SMG_Vaciva * mUMA_Act) Then
                                mImss_CV_Patron = ((mUMA_Act * mUMA_SMG_Vaciva) * (mPESOS_4 / 100)) * prjdi_a
                            Else
                                mImss_CV_Patron = (.SueldoIntegrado * (mPESOS_4 / 100)) * prjdi_a
                            End If
                            If .SueldoIntegrado >= (mUMA_SMG_Vacias * mUMA_Act) Then
                                mImss_CV_Trabaj = ((mUMA_Act * mUMA_SMG_Vacias) * (mPESOS_5 / 100)) * prjdi_a
                            Else
                                mImss_CV_Trabaj = (.SueldoIntegrado * (mPESOS_5 / 100)) * prjdi_a
                            End If

                            If mImss_RiesTrab < 0 Then : mImss_RiesTrab = 0 : End If
                            Dim mImssRiesgo_Invalidez_Cesant_2 As Double = (mImss_RiesTrab + mImss_PrestDin + mImss_Cesantia + mImss_CV_Patron + mImss_CV_Trabaj)
                            '---------------------------------------------------------------------------------------------------

                            'CALCULO LA SUMA DE LOS DOS EMPLEADOS
                            'CONDICION PARA EL CALCULO POR PROPROCION
                            mCONCEPTOS.Item("52A").Total = 0

                            ' 52 receives the sum of both segments. 52A was cleared just before,
                            ' so on this path only 52 carries the amount.
                            mCONCEPTOS.Item("52").Total = mImssRiesgo_Invalidez_Cesant + mImssRiesgo_Invalidez_Cesant_2

                        Else

                            ' With no movement in the period, the whole period is charged in one
                            ' segment at SueldoIntegrado.
                            Dim projvac As Double = mCONCEPTOS.Item("DVAC").Total
                            Dim pjVacs As Double = mCONCEPTOS.Item("21").Total
                            Dim prjGPrimal As Double = mCONCEPTOS.Item("30").Total

                            Dim primavac As Double = ((projvac * pjVacs) + prjGPrimal) / 365
                            'prima dominical en base a MDTP, Mtto Periodo gravable y promedio pces del pago de vacaciones.


                            Dim prjMDTP As Double = mCONCEPTOS.Item("10").Total
                            Dim prjMtoPgrav As Double = mCONCEPTOS.Item("19").Total
                            Dim prjpv As Double = mCONCEPTOS.Item("18").Total
                            Dim prjpces As Double = mCONCEPTOS.Item("17").Total
                            Dim prjprdominical As Double = mCONCEPTOS.Item("45").Total

                            Dim primadom As Double = (prjMDTP + prjMtoPgrav + prjpv + prjpces + prjprdominical) / .DiasTrabajados

                            mSBC_Anterior = .SueldoIntegrado

                            '---------------------------------------------------------------------------------------------------
                            'CONSULTAMOS LOS PORCENTAJES DE IMSS A LA FECHA DE HOY (ESTO HA DE INSERTARSE CUANDO CAMBIEN LOS PORCENTAJES DEL IMSS)

                            mDr = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                            'CALCULO IMSS - SI
                            If mDr.Length > 0 Then
                                mDr0 = mDr(0)
                                mPESOS_1 = IIf(Not IsDBNull(mDr0("cpt")), mDr0("cpt"), 0)
                                mPESOS_2 = IIf(Not IsDBNull(mDr0("pdt")), mDr0("pdt"), 0)
                                mPESOS_3 = IIf(Not IsDBNull(mDr0("crpt")), mDr0("crpt"), 0)
                                mPESOS_4 = IIf(Not IsDBNull(mDr0("ivt")), mDr0("ivt"), 0)
                                mPESOS_5 = IIf(Not IsDBNull(mDr0("cvt")), mDr0("cvt"), 0)

                                mUMA_SMG_Vacias = IIf(Not IsDBNull(mDr0("cvst")), mDr0("cvst"), 0)
                                mUMA_SMG_Vaciva = IIf(Not IsDBNull(mDr0("ivst")), mDr0("ivst"), 0)
                            End If


                            ' Here the day count adds DPEND and DVAC to the period days before
                            ' rounding, and DAUS days are added for the first three parts.
                            ' Example: 6 period days with 1 DPEND and 1 DVAC give prjdi_a 8; with
                            ' 1 DAUS, the risk, PrestDin and Cesantia parts use 9 days and the
                            ' capped parts use 8.
                            prjdi_a = Math.Round(mDiasPeriodo + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DVAC").Total, 0)
                            prjdincapa = Math.Round(mCONCEPTOS.Item("DAUS").Total, 0)
                            prjdAusentismos = Math.Round(mCONCEPTOS.Item("DINCAP").Total, 0)

                            'CALCULO IMSS GLOBAL DE PERIODO CON INCAP Y AUSENCIAS

                            mImss_RiesTrab = ((mSBC_Anterior - (mUMA_Act * 3)) * (mPESOS_1 / 100)) * (prjdi_a + prjdincapa)
                            If mImss_RiesTrab < 0 Then : mImss_RiesTrab = 0 : End If
                            mImss_PrestDin = (mSBC_Anterior * (mPESOS_2 / 100)) * (prjdi_a + prjdincapa)
                            mImss_Cesantia = mSBC_Anterior * (mPESOS_3 / 100) * (prjdi_a + prjdincapa)
                            If .SueldoIntegrado >= (mUMA_SMG_Vaciva * mUMA_Act) Then
                                mImss_CV_Patron = ((mUMA_Act * mUMA_SMG_Vaciva) * (mPESOS_4 / 100)) * prjdi_a
                            Else
                                mImss_CV_Patron = (.SueldoIntegrado * (mPESOS_4 / 100)) * prjdi_a
                            End If
                            If .SueldoIntegrado >= (mUMA_SMG_Vacias * mUMA_Act) Then
                                mImss_CV_Trabaj = ((mUMA_Act * mUMA_SMG_Vacias) * (mPESOS_5 / 100)) * prjdi_a
                            Else
                                mImss_CV_Trabaj = (.SueldoIntegrado * (mPESOS_5 / 100)) * prjdi_a
                            End If

                            'NUNCA EL IMSS PUEDE SER MENOR A CERO
                            If mImss_RiesTrab < 0 Then : mImss_RiesTrab = 0 : End If


                            'TOTAL DE RUBRO SOLO POR EMPLEADOS
                            Dim mImssRiesgo_Invalidez_Cesant_3 As Double = (mImss_RiesTrab + mImss_PrestDin + mImss_Cesantia + mImss_CV_Patron + mImss_CV_Trabaj)

                            '----------------------------------------------------

                            If (mCONCEPTOS.Item("PERC").Total - mCONCEPTOS.Item("45").Total) = 0 Then

                                ' Reached when the PERC Total equals the 45 Total; the computed
                                ' amount is then discarded and both 52 and 52A are set to 0.
                                mCONCEPTOS.Item("52").Total = 0 ' Modificación 06/02/2018
                                mCONCEPTOS.Item("52A").Total = 0 'Modificación 06/02/2018
                            Else

                                mCONCEPTOS.Item("52").Total = mImssRiesgo_Invalidez_Cesant_3
                                mCONCEPTOS.Item("52A").Total = 0 'Modificación 06/02/2018

                            End If

                        End If

                        ' This test runs after all three paths, including a captured 52, and
                        ' compares SueldoIntegrado with SalarioMinimoDf times 1.0452. With a
                        ' SalarioMinimoDf of 200 the threshold is 209.04, so an integrated wage of
                        ' 209 zeroes both concepts.
                        If .SueldoIntegrado < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                            mCONCEPTOS.Item("52").Total = 0
                            mCONCEPTOS.Item("52A").Total = 0
                        End If


                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 53 mirrors the 45 Total unless captured, so 45 must already be filled when this runs. A
    ''' captured nonzero Cap1 overwrites both 53 and 45, while a captured 53 with zero Cap1 leaves
    ''' both unchanged.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("53").Capturado Then
                    If .Item("53").Cap1 Then
                        .Item("53").Total = .Item("53").Cap1
                        .Item("45").Total = .Item("53").Cap1
                    End If
                Else
                    .Item("53").Total = .Item("45").Total
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the d_53 pattern: 54 and 54A both copy the 42 Total, or a captured nonzero Cap1 sets
    ''' both. A captured 54 with zero Cap1 changes neither, and mSALDOS and mANUALES are not read.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("54").Capturado Then

                    If .Item("54").Cap1 Then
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
    ''' When captured, 54B gets Cap1, or 0 if Cap1 is zero, and Cap2 and Cap3 are ignored. When not
    ''' captured, its Total is not touched, so any value set elsewhere stands.
    ''' </summary>
    Public Function d_54B_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            If mCONCEPTOS.Item("54B").Capturado Then

                If mCONCEPTOS.Item("54B").Cap1 Then
                    mCONCEPTOS.Item("54B").Total = mCONCEPTOS.Item("54B").Cap1
                Else
                    mCONCEPTOS.Item("54B").Total = 0
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_54B_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same logic as d_54B_DEVOLUCION_FONDO_AHORRO_ to 54C: Cap1 or 0 when captured,
    ''' and no change to the Total otherwise.
    ''' </summary>
    Public Function d_54C_FONDO_AHORRO_DICIEMBRE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            If mCONCEPTOS.Item("54C").Capturado Then

                If mCONCEPTOS.Item("54C").Cap1 Then
                    mCONCEPTOS.Item("54C").Total = mCONCEPTOS.Item("54C").Cap1
                Else
                    mCONCEPTOS.Item("54C").Total = 0
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_54C_FONDO_AHORRO_DICIEMBRE_ : " & ex.Message)
        End Try
    End Function

#End Region
End Class
End Namespace
