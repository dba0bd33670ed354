' Computes the tax withholding concepts of a payroll run. Every method reads the employee, the
' period and the keyed concept collection mCONCEPTOS (plus, in some, the accumulated collection
' mANUALES or the balances mSALDOS), and writes its results back into the concepts' Total fields.
' Tax is taken from the table GetTablaImpuestos113 as (base - LimiteInferior) * Excedente% +
' CuotaFija, and the credit is the CuotaFija of table 115. Most methods then let a captured amount
' replace the computed one, where the first nonzero of Cap1, Cap2, Cap3 wins, and split the net
' IMP1 - SUBS - CRED into 51 when positive or 51A when negative. Some methods read concepts that
' others write (51B, 890Z, 590Z, 800), so their results depend on the order the caller runs them.
' Every method catches its own exceptions and shows them in a message box without rethrowing, so
' the caller goes on with whatever totals were already written.
Option Strict Off
Imports VB = Microsoft.VisualBasic
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.DATOS


Partial Public Class CLS_REEF
    Implements I_FORMULARIO


    ''' <summary>
    ''' Computes IMP1, CRED and the net 51/51A for the current period by projecting the month's
    ''' gravable income (accumulated PGR1+PSGR plus current) to a full month, taxing it, and
    ''' subtracting what was already withheld this month in mANUALES. At the month end (IsMesFin)
    ''' the actual monthly total is taxed with no projection.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    Dim LimiteInferior, cuotafija, Excedente As Double
                    Dim Impuesto, CREDITO As Double
                    ' Number of days one projected month is treated as having; it scales income up
                    ' to a month and scales tax back down to the days worked.
                    Dim DiasProyecta As Double = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.DiasProyecta
                    Dim DiasTrab, DiasTrabAcum As Double
                    Dim DiasPeriodo, PGRAV_Proyecta As Double
                    Dim DIMP1, DISUB, DCRED As Double

                    Dim mPERIODO_ As CLS_PERIODO = mPERIODO
                    Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                    Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS = mANUALES

                    ' Days counted for the current period; SEPD and DIASC count here but not in
                    ' the accumulated days on the next line, so the two sums do not use the same
                    ' concepts.
                    DiasTrab = mCONCEPTOS_("DVIG").Total + mCONCEPTOS_("DPEND").Total + mCONCEPTOS_("DVAC").Total + mCONCEPTOS_("DIASC").Total + mCONCEPTOS_("SEPD").Total
                    DiasTrabAcum = mANUALES_("DVIG").AcumuladoMensual + mANUALES_("DPEND").AcumuladoMensual + mANUALES_("DVAC").AcumuladoMensual
                    DiasPeriodo = DiasTrab + DiasTrabAcum
                    '
                    If mCONCEPTOS_("PGR1").Total > 0 Then
                        ' Month end taxes the real accumulated gravable total; other periods
                        ' project it. Example: accumulated 5000 plus current 5000 over 15+15 days
                        ' with DiasProyecta 30.4 gives 10000 / 30 * 30.4 = 10133.33.
                        If mPERIODO_.IsMesFin Then
                            ' IIf is an ordinary function, so both of its branches are evaluated;
                            ' when DiasTrab is 0 the result is 0 whatever the other branch
                            ' produced.
                            PGRAV_Proyecta = IIf(DiasTrab > 0, mANUALES_("PGR1").AcumuladoMensual + mCONCEPTOS_("PGR1").Total + mANUALES_("PSGR").AcumuladoMensual + mCONCEPTOS_("PSGR").Total, 0)
                        Else
                            PGRAV_Proyecta = IIf(DiasTrab > 0, (mANUALES_("PGR1").AcumuladoMensual + mCONCEPTOS_("PGR1").Total + mANUALES_("PSGR").AcumuladoMensual + mCONCEPTOS_("PSGR").Total) / DiasPeriodo _
                                            * DiasProyecta, 0)
                        End If
                        ' A nonzero captured PGR1 (Cap1, else Cap2, else Cap3) replaces both the
                        ' total and the taxable base. It is used as given, with no projection, and
                        ' this runs whether or not PGR1 is flagged Capturado.
                        If mCONCEPTOS_("PGR1").Cap1 <> 0 Then
                            mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Cap1
                            PGRAV_Proyecta = mCONCEPTOS_("PGR1").Total
                        Else
                            If mCONCEPTOS_("PGR1").Cap2 <> 0 Then
                                mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Cap2
                                PGRAV_Proyecta = mCONCEPTOS_("PGR1").Total
                            Else
                                If mCONCEPTOS_("PGR1").Cap3 <> 0 Then
                                    mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Cap3
                                    PGRAV_Proyecta = mCONCEPTOS_("PGR1").Total
                                End If
                            End If
                        End If
                        ' Only the tax (113) and credit (115) tables are read below; the lookup
                        ' picks the bracket that contains the projected base.
                        Dim Nom As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGRAV_Proyecta)
                        Dim Grav As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGRAV_Proyecta)
                        Dim Cred As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGRAV_Proyecta)

                        LimiteInferior = Nom.LimiteInferior
                        cuotafija = Nom.CuotaFija
                        Excedente = Nom.Excedente / 100#
                        ' Tax on the projected month: for example, base 10133.33 with
                        ' LimiteInferior 9000, Excedente 20 and CuotaFija 500 gives 1133.33 * 0.20
                        ' + 500 = 726.67.
                        Impuesto = ((PGRAV_Proyecta - LimiteInferior) * Excedente) + cuotafija
                        ' The month's tax minus what was already withheld leaves this period's
                        ' share, and the result may be negative. Outside the month end the monthly
                        ' tax is first prorated to the days so far: 726.67 / 30.4 * 30 = 717.11.
                        If mPERIODO_.IsMesFin Then
                            Impuesto = Impuesto - mANUALES_("IMP1").AcumuladoMensual
                        Else
                            Impuesto = (Impuesto / DiasProyecta) * DiasPeriodo
                            Impuesto = Impuesto - mANUALES_("IMP1").AcumuladoMensual
                        End If
                        '
                        mCONCEPTOS_("IMP1").Total = Impuesto
                        ' A captured IMP1 overrides the computed tax only when the concept is
                        ' flagged Capturado and one of its caps is nonzero.
                        If mCONCEPTOS_("IMP1").Capturado Then
                            If mCONCEPTOS_("IMP1").Cap1 <> 0 Then
                                mCONCEPTOS_("IMP1").Total = mCONCEPTOS_("IMP1").Cap1
                            Else
                                If mCONCEPTOS_("IMP1").Cap2 <> 0 Then
                                    mCONCEPTOS_("IMP1").Total = mCONCEPTOS_("IMP1").Cap2
                                Else
                                    If mCONCEPTOS_("IMP1").Cap3 <> 0 Then
                                        mCONCEPTOS_("IMP1").Total = mCONCEPTOS_("IMP1").Cap3
                                    End If
                                End If
                            End If
                        End If
                        ' This method computes no subsidy; SUBS is zeroed so the net below reduces
                        ' to IMP1 - CRED.
                        mCONCEPTOS_("SUBS").Total = 0
                        '
                        DCRED = Cred.CuotaFija
                        ' The credit follows the same month-end/prorate rule as the tax, so both
                        ' sides of the net are measured over the same days.
                        If mPERIODO_.IsMesFin Then
                            DCRED = DCRED - mANUALES_("CRED").AcumuladoMensual
                        Else
                            ' Outside the month end the credit is prorated to the days so
                            ' far. As with the tax, the accumulated credit is subtracted here.
                            DCRED = (DCRED / DiasProyecta) * DiasPeriodo
                            DCRED = DCRED - mANUALES_("CRED").AcumuladoMensual
                        End If
                        ' Any nonzero CRED cap then overrides the computed credit, without
                        ' checking the Capturado flag.
                        mCONCEPTOS_("CRED").Total = DCRED
                        '
                        If mCONCEPTOS_("CRED").Cap1 <> 0 Then
                            mCONCEPTOS_("CRED").Total = mCONCEPTOS_("CRED").Cap1
                        Else
                            If mCONCEPTOS_("CRED").Cap2 <> 0 Then
                                mCONCEPTOS_("CRED").Total = mCONCEPTOS_("CRED").Cap2
                            Else
                                If mCONCEPTOS_("CRED").Cap3 <> 0 Then
                                    mCONCEPTOS_("CRED").Total = mCONCEPTOS_("CRED").Cap3
                                End If
                            End If
                        End If
                        '
                    Else
                        ' With no current gravable income nothing is withheld or credited, and the
                        ' net below becomes 0.
                        mCONCEPTOS_("IMP1").Total = 0
                        mCONCEPTOS_("SUBS").Total = 0
                        mCONCEPTOS_("CRED").Total = 0
                    End If

                    ' A positive net is withheld in 51; a negative net is paid out through 51A.
                    ' When the net is exactly 0 neither branch runs, so 51 and 51A keep whatever
                    ' Totals they already had.
                    Dim ISPT As Double = mCONCEPTOS_("IMP1").Total - (mCONCEPTOS_("SUBS").Total + mCONCEPTOS_("CRED").Total)
                    '
                    If ISPT > 0 Then
                        mCONCEPTOS_("51").Total = ISPT
                        mCONCEPTOS_("51A").Total = 0
                    ElseIf ISPT < 0 Then
                        mCONCEPTOS_("51").Total = 0
                        mCONCEPTOS_("51A").Total = ISPT
                    End If
                    ' Outside the month end, a negative tax share with no credit is neither
                    ' withheld nor paid back; both results are cleared.
                    If Not mPERIODO_.IsMesFin And mCONCEPTOS_("IMP1").Total < 0 And mCONCEPTOS_("CRED").Total = 0 Then
                        mCONCEPTOS_("51").Total = 0
                        mCONCEPTOS_("51A").Total = 0
                    End If
                    ' At the month end a negative 51A is rescaled by the DVIG days of the month
                    ' over DiasProyecta. Example: -300 with 15 accumulated plus 15 current days
                    ' and 30.4 gives -300 / 30.4 * 30 = -296.05.
                    If mPERIODO_.IsMesFin And mCONCEPTOS_("51A").Total < 0 Then
                        mCONCEPTOS_("51A").Total = (mCONCEPTOS_("51A").Total / DiasProyecta) * (mANUALES_("DVIG").AcumuladoMensual + DiasTrab)
                        If mCONCEPTOS_("51A").Total <> 0 Then
                            mCONCEPTOS_("51").Total = 0
                        End If
                    End If
                    '=====================================
                    ' Con Perspectiva
                    '=====================================
                    If mPERIODO_.IsMesFin And mCONCEPTOS_("PERC").Total > 0 Then
                        ' Calendar days of the month that holds the period's start date, used
                        ' below to prorate the credit at the month end.
                        Dim DiasMes As Integer = DateTime.DaysInMonth(VB.DateAndTime.Year(mPERIODO_.FechaInicial), VB.DateAndTime.Month(mPERIODO_.FechaInicial))
                        Dim DiasTrabMes As Double = 0
                        ' Days actually worked in the month: current plus accumulated DVIG, SEPD,
                        ' DPEND and DVAC, minus absences (DAUS) and incapacity (DINCAP). DINCAP is
                        ' taken as its absolute value, so its sign never adds days back.
                        DiasTrabMes += mCONCEPTOS_("DVIG").Total + mCONCEPTOS_("SEPD").Total + mCONCEPTOS_("DPEND").Total + mCONCEPTOS_("DVAC").Total
                        '
                        DiasTrabMes -= (mCONCEPTOS_("DAUS").Total + IIf(mCONCEPTOS_("DINCAP").Total < 0, mCONCEPTOS_("DINCAP").Total * -1, mCONCEPTOS_("DINCAP").Total))
                        '
                        DiasTrabMes += mANUALES_("DVIG").AcumuladoMensual + mANUALES_("SEPD").AcumuladoMensual + mANUALES_("DPEND").AcumuladoMensual + mANUALES_("DVAC").AcumuladoMensual
                        '
                        DiasTrabMes -= (mANUALES_("DAUS").AcumuladoMensual + IIf(mANUALES_("DINCAP").AcumuladoMensual < 0, mANUALES_("DINCAP").AcumuladoMensual * -1, mANUALES_("DINCAP").AcumuladoMensual))
                        '
                        If mTRABAJADOR.Aplica_Dev_ISR And mCONCEPTOS_("IMP1").Total < 0 Then
                            ' For an employee with Aplica_Dev_ISR, a negative tax is returned
                            ' through 800 and the credit is paid through 51A, prorated to the days
                            ' worked. Example: CRED 400, 30-day month, 28 days worked gives 51A =
                            ' -373.33.
                            mCONCEPTOS_("800").Total = mCONCEPTOS_("IMP1").Total * -1
                            mCONCEPTOS_("51").Total = 0
                            mCONCEPTOS_("51A").Total = (mCONCEPTOS_("CRED").Total / DiasMes * DiasTrabMes) * -1
                            If mCONCEPTOS_("PERC").Total <= 0 Then
                                mCONCEPTOS_("IMP1").Total = 0
                                mCONCEPTOS_("CRED").Total = 0
                                mCONCEPTOS_("800").Total = 0
                            End If
                        Else
                            ' Without Aplica_Dev_ISR, a negative month-end tax is dropped
                            ' entirely: tax, credit and both results are zeroed.
                            If Not mTRABAJADOR.Aplica_Dev_ISR And mCONCEPTOS_("IMP1").Total < 0 Then
                                mCONCEPTOS_("IMP1").Total = 0
                                mCONCEPTOS_("CRED").Total = 0
                                mCONCEPTOS_("51").Total = 0
                                mCONCEPTOS_("51A").Total = 0
                            End If
                        End If
                    End If
                    '
                    If mCONCEPTOS_("51").Capturado Then
                        ' A captured 51 clears 51A and replaces the computed withholding. The 51A
                        ' block that follows runs last, so when both are captured 51A wins and 51
                        ' ends at 0.
                        mCONCEPTOS_("51A").Total = 0
                        If mCONCEPTOS_("51").Cap1 <> 0 Then
                            mCONCEPTOS_("51").Total = mCONCEPTOS_("51").Cap1
                        Else
                            If mCONCEPTOS_("51").Cap2 <> 0 Then
                                mCONCEPTOS_("51").Total = mCONCEPTOS_("51").Cap2
                            Else
                                If mCONCEPTOS_("51").Cap3 <> 0 Then
                                    mCONCEPTOS_("51").Total = mCONCEPTOS_("51").Cap3
                                End If
                            End If
                        End If
                    End If
                    '
                    If mCONCEPTOS_("51A").Capturado Then
                        ' A captured 51A clears 51, so only one of the two results is ever left
                        ' nonzero by a capture.
                        mCONCEPTOS_("51").Total = 0
                        If mCONCEPTOS_("51A").Cap1 <> 0 Then
                            mCONCEPTOS_("51A").Total = mCONCEPTOS_("51A").Cap1
                        Else
                            If mCONCEPTOS_("51A").Cap2 <> 0 Then
                                mCONCEPTOS_("51A").Total = mCONCEPTOS_("51A").Cap2
                            Else
                                If mCONCEPTOS_("51A").Cap3 <> 0 Then
                                    mCONCEPTOS_("51A").Total = mCONCEPTOS_("51A").Cap3
                                End If
                            End If
                        End If
                    End If
                    '
                End With
            End With
        Catch ex As Exception
            ' The message uses the employee key to show which worker failed; the remaining
            ' concepts stay at whatever this method had written so far.
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Variant that projects by remaining pay sequences in the month instead of by days. It taxes
    ''' current income times the remaining sequences plus the month's accumulation, subtracts what
    ''' was already withheld, and spreads the rest evenly over the remaining sequences.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    Dim LimiteInferior, cuotafija, Excedente As Double
                    Dim Impuesto, CREDITO As Double
                    Dim PGRAV_Proyecta As Double
                    Dim DiasPeriodoMes As Integer
                    Dim Nom As CLS_TABLAS_IMPUESTOS
                    Dim Grav As CLS_TABLAS_IMPUESTOS
                    Dim Cred As CLS_TABLAS_IMPUESTOS

                    Dim mPERIODO_ As CLS_PERIODO = mPERIODO
                    Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                    Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS = mANUALES

                    ' Remaining sequences in the month, counting the current one: with 4 sequences
                    ' and the current one being 2, this gives 3. Values of zero or below are
                    ' raised to 1, so the division below never divides by zero.
                    DiasPeriodoMes = mPERIODO_.SecuenciasMes - mPERIODO_.SecuenciaActual + 1
                    If DiasPeriodoMes <= 0 Then DiasPeriodoMes = 1
                    ' Percepciones Gravables
                    If mCONCEPTOS_("PGR1").Capturado Then
                        ' A captured PGR1 takes Cap1 as given, even when it is zero, and uses it
                        ' as the whole base without adding the accumulated amount.
                        mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Cap1
                        PGRAV_Proyecta = mCONCEPTOS_("PGR1").Total
                    Else
                        ' Example: current 2500 over 3 remaining sequences plus 2500 accumulated
                        ' gives a projected month of 10000.
                        PGRAV_Proyecta = mCONCEPTOS_("PGR1").Total * DiasPeriodoMes + mANUALES_("PGR1").AcumuladoMensual
                    End If

                    ' The check uses PGR1 after any capture, so a captured Cap1 of 0 zeroes all
                    ' three results.
                    If mCONCEPTOS_("PGR1").Total > 0 Then
                        Nom = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGRAV_Proyecta)
                        Grav = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGRAV_Proyecta)
                        Cred = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGRAV_Proyecta)
                        ' impuesto
                        If mCONCEPTOS_("IMP1").Capturado Then
                            mCONCEPTOS_("IMP1").Total = mCONCEPTOS_("IMP1").Cap1
                        Else
                            LimiteInferior = Nom.LimiteInferior
                            cuotafija = Nom.CuotaFija
                            Excedente = Nom.Excedente / 100#
                            Impuesto = ((PGRAV_Proyecta - LimiteInferior) * Excedente) + cuotafija
                            ' Tax on the projected month minus what was already withheld gives
                            ' what is still owed across the remaining sequences.
                            mCONCEPTOS_("IMP1").Total = Impuesto - mANUALES_("IMP1").AcumuladoMensual
                        End If

                        ' Credito
                        If mCONCEPTOS_("CRED").Capturado Then
                            mCONCEPTOS_("CRED").Total = mCONCEPTOS_("CRED").Cap1
                        Else
                            CREDITO = Cred.CuotaFija
                            ' The credit is handled the same way: the full monthly credit minus
                            ' the credit already given this month.
                            mCONCEPTOS_("CRED").Total = CREDITO - mANUALES_("CRED").AcumuladoMensual
                        End If

                        ' Captured and computed amounts alike are divided by the remaining
                        ' sequences. Example: 300 still owed with 3 sequences left gives 100 this
                        ' period.
                        mCONCEPTOS_("IMP1").Total = mCONCEPTOS_("IMP1").Total / DiasPeriodoMes
                        mCONCEPTOS_("CRED").Total = mCONCEPTOS_("CRED").Total / DiasPeriodoMes
                    Else
                        mCONCEPTOS_("IMP1").Total = 0
                        mCONCEPTOS_("CRED").Total = 0
                        mCONCEPTOS_("SUBS").Total = 0
                    End If

                    ' SUBS does not enter the net here, unlike in the other calculations in this
                    ' file.
                    Dim ISPT As Double = mCONCEPTOS_("IMP1").Total - mCONCEPTOS_("CRED").Total
                    '
                    If ISPT > 0 Then
                        mCONCEPTOS_("51").Total = ISPT
                        mCONCEPTOS_("51A").Total = 0
                    ElseIf ISPT < 0 Then
                        mCONCEPTOS_("51").Total = 0
                        mCONCEPTOS_("51A").Total = ISPT
                    End If
                    '
                    If mCONCEPTOS_("51").Capturado Then
                        If mCONCEPTOS_("51").Cap1 <> 0 Then
                            mCONCEPTOS_("51").Total = mCONCEPTOS_("51").Cap1
                        Else
                            If mCONCEPTOS_("51").Cap2 <> 0 Then
                                mCONCEPTOS_("51").Total = mCONCEPTOS_("51").Cap2
                            Else
                                If mCONCEPTOS_("51").Cap3 <> 0 Then
                                    mCONCEPTOS_("51").Total = mCONCEPTOS_("51").Cap3
                                End If
                            End If
                        End If
                        ' A captured 51 clears 51A after its override. The 51A block below runs
                        ' last, so it wins when both are captured.
                        mCONCEPTOS_("51A").Total = 0
                    End If
                    '
                    If mCONCEPTOS_("51A").Capturado Then
                        If mCONCEPTOS_("51A").Cap1 <> 0 Then
                            mCONCEPTOS_("51A").Total = mCONCEPTOS_("51A").Cap1
                        Else
                            If mCONCEPTOS_("51A").Cap2 <> 0 Then
                                mCONCEPTOS_("51A").Total = mCONCEPTOS_("51A").Cap2
                            Else
                                If mCONCEPTOS_("51A").Cap3 <> 0 Then
                                    mCONCEPTOS_("51A").Total = mCONCEPTOS_("51A").Cap3
                                End If
                            End If
                        End If
                        mCONCEPTOS_("51").Total = 0
                    End If
                    '
                End With
            End With
        Catch ex As Exception
            ' Errors are shown with the employee key and are not rethrown.
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            ' All the work, including how Operacion is used, is done by
            ' CalculaISRNominaIncisoCMixto; this method only adds error display, and its message
            ' has no employee key.
            CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Period-only calculation with no accumulated amounts: it projects this period's gravable
    ''' income to a month, taxes it, splits the subsidy into SUBS and SUBN, and prorates all amounts
    ''' back to the period's days.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim LimiteInferior, cuotafija, Excedente As Double
                    Dim Impuesto, CREDITO As Double
                    ' This value from the parameters is overwritten with 30.4166 below, so the
                    ' parameter has no effect in this method.
                    Dim DiasProyecta As Double = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.DiasProyecta
                    Dim DiasPeriodo, PGRAV_Proyecta As Double
                    Dim LimiteInferiorS, cuotafijaS, ExcedenteS As Double
                    Dim LimiteInferiorC, cuotafijaC, ExcedenteC As Double
                    Dim DISUB, DCRED As Double
                    '
                    DiasProyecta = 30.4166
                    '
                    DiasPeriodo = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total
                    ' Days come only from DVIG, DVAC and DPEND of the current period. Example:
                    ' 3000 over 15 days gives 3000 / 15 * 30.4166 = 6083.32.
                    PGRAV_Proyecta = (.Item("PGR1").Total / DiasPeriodo) * DiasProyecta
                    '
                    If .Item("PGR1").Cap1 <> 0 Then
                        ' Unlike d_51_ISPT_, a captured PGR1 here is projected like the computed
                        ' one, and the caps are applied without checking Capturado.
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        PGRAV_Proyecta = (.Item("PGR1").Total / DiasPeriodo) * DiasProyecta
                    Else
                        If .Item("PGR1").Cap2 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap2
                            PGRAV_Proyecta = (.Item("PGR1").Total / DiasPeriodo) * DiasProyecta
                        Else
                            If .Item("PGR1").Cap3 <> 0 Then
                                .Item("PGR1").Total = .Item("PGR1").Cap3
                                PGRAV_Proyecta = (.Item("PGR1").Total / DiasPeriodo) * DiasProyecta
                            End If
                        End If
                    End If
                    '
                    Dim Nom As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGRAV_Proyecta)
                    Dim Grav As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGRAV_Proyecta)
                    Dim Cred As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGRAV_Proyecta)
                    '
                    LimiteInferior = Nom.LimiteInferior
                    cuotafija = Nom.CuotaFija
                    Excedente = Nom.Excedente / 100#
                    Impuesto = ((PGRAV_Proyecta - LimiteInferior) * Excedente) + cuotafija
                    ' The monthly tax is prorated back to the period, for example 500 / 30.4166 *
                    ' 15 = 246.58.
                    .Item("IMP1").Total = (Impuesto / DiasProyecta) * DiasPeriodo
                    If .Item("IMP1").Capturado Then
                        If .Item("IMP1").Cap1 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        Else
                            If .Item("IMP1").Cap2 <> 0 Then
                                .Item("IMP1").Total = .Item("IMP1").Cap2
                            Else
                                If .Item("IMP1").Cap3 <> 0 Then
                                    .Item("IMP1").Total = .Item("IMP1").Cap3
                                End If
                            End If
                        End If
                    End If
                    '
                    LimiteInferiorS = Grav.LimiteInferior
                    cuotafijaS = Grav.CuotaFija
                    ExcedenteS = Grav.Excedente / 100#
                    ' The subsidy uses the 114 bracket and also multiplies by the Excedente rate
                    ' of the 113 bracket, then takes the FactorSubcidio share. Example: base
                    ' 10000, LimiteInferiorS 9000, rates 0.2 and 0.5, cuotafijaS 100 gives 200,
                    ' and with factor 0.8 DISUB = 160.
                    DISUB = ((((PGRAV_Proyecta - LimiteInferiorS) * Excedente * ExcedenteS) + cuotafijaS) * LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.FactorSubcidio)
                    .Item("SUBS").Total = (DISUB / DiasProyecta) * DiasPeriodo
                    ' SUBN holds the part of the same subsidy amount left out by the factor (40 in
                    ' the example), prorated like SUBS.
                    .Item("SUBN").Total = (((((PGRAV_Proyecta - LimiteInferiorS) * Excedente * ExcedenteS) + cuotafijaS) - DISUB) / DiasProyecta) * DiasPeriodo
                    '
                    DCRED = Cred.CuotaFija
                    ' The credit is the 115 CuotaFija prorated to the period's days. Any nonzero
                    ' cap then replaces it without checking Capturado.
                    .Item("CRED").Total = DCRED / DiasProyecta * DiasPeriodo
                    If .Item("CRED").Cap1 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else
                        If .Item("CRED").Cap2 <> 0 Then
                            .Item("CRED").Total = .Item("CRED").Cap2
                        Else
                            If .Item("CRED").Cap3 <> 0 Then
                                .Item("CRED").Total = .Item("CRED").Cap3
                            End If
                        End If
                    End If
                    '
                    Dim ISPT As Double = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)
                    ' A net of exactly 0 falls into the Else branch, so here 51A is written as 0
                    ' rather than left as it was.
                    If ISPT > 0 Then
                        .Item("51").Total = ISPT
                        .Item("51A").Total = 0
                    Else
                        ' The net goes to 51A with its negative sign.
                        .Item("51").Total = 0
                        .Item("51A").Total = ISPT
                    End If
                    If .Item("51").Capturado Then
                        If .Item("51").Cap1 <> 0 Then
                            .Item("51").Total = .Item("51").Cap1
                        Else
                            If .Item("51").Cap2 <> 0 Then
                                .Item("51").Total = .Item("51").Cap2
                            Else
                                If .Item("51").Cap3 <> 0 Then
                                    .Item("51").Total = .Item("51").Cap3
                                End If
                            End If
                        End If
                    End If
                    '
                    If .Item("51A").Cap1 <> 0 Then
                        ' The 51A caps override regardless of Capturado and do not clear 51, so a
                        ' captured 51A can sit next to a nonzero 51.
                        .Item("51A").Total = .Item("51A").Cap1
                    Else
                        If .Item("51A").Cap2 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap2
                        Else
                            If .Item("51A").Cap3 <> 0 Then
                                .Item("51A").Total = .Item("51A").Cap3
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the tax on concepts 30, 21 and 24 when their Reglamento is 86. Each amount is
    ''' spread over a year, its monthly share is added to a base monthly salary, and the extra tax
    ''' this causes gives an effective rate. That rate is applied to the whole amount, and the sum
    ''' goes to 51B.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '
        Dim Concepto30 As Double
        Dim FondoAhorro As Double
        '
        Dim P21 As Double
        Dim GP21 As Double
        Dim Esp21 As Double
        '
        Dim Esp30, GP30, P30 As Double
        Dim EX21, P21_ As Double
        Dim P24, GP24, P24_ As Double
        Dim IC, TE As Double
        '
        Dim TasaEFecto As Double
        Dim P30_21_24 As Double
        Dim DiasBase As Integer
        '
        Dim ISPT24 As Double
        Dim ISPT21 As Double
        Dim ISPT30 As Double
        Dim DiasTrab As Integer
        Dim ISPT As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim ISPTR30 As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim ISPTR21 As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Try
            '
            With mCONCEPTOS
                ' CInt rounds the projection days to a whole number (30.4 becomes 30).
                DiasTrab = CInt(LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.DiasProyecta)

                ' Base monthly salary and its tax. The three extra-tax calculations below subtract
                ' this base tax.
                P21 = (mTRABAJADOR.SueldoDiario * DiasTrab)
                ISPT.CalculoReglamento113SinSubsEmp_(P21)

                ' Only concept 30 with Reglamento 86 and a nonzero total is taxed. A captured 51B
                ' replaces the computed amount with its Cap1.
                If .Item("30").Reglamento = 86 And .Item("30").Total <> 0 Then
                    If mCONCEPTOS("51B").Capturado Then
                        ISPT30 = mCONCEPTOS("51B").Cap1
                    Else
                        Esp30 = .Item("30").Total - .Item("EX30").Total
                        '
                        GP30 = (Esp30 / 365) * DiasTrab
                        '
                        P30 = P21 + GP30
                        ' Example: gravable 3650 gives a monthly share of 3650 / 365 * 30 = 300;
                        ' if the tax on the base is 1000 and with the share 1060, the rate is 60 /
                        ' 300 = 0.2 and ISPT30 = 3650 * 0.2 = 730.
                        ISPTR30.CalculoReglamento113SinSubsEmp_(P30)

                        IC = ISPTR30.ISPT - ISPT.ISPT
                        If GP30 <> 0 Then
                            TE = IC / GP30
                            ISPT30 = Esp30 * TE
                        Else
                            ISPT30 = 0
                        End If
                        ' The tax on concept 30 is kept only when exactly one side applies:
                        ' 890Z/590Z Cap1 are both zero while PGR2 is nonzero. When all three are
                        ' zero it is 0.
                        If .Item("890Z").Cap1 = 0 And .Item("590Z").Cap1 = 0 And .Item("PGR2").Total = 0 Then
                            ISPT30 = 0
                        Else
                            ' A captured nonzero 890Z Cap1 or a nonzero 590Z Cap1 cancels the tax
                            ' on concept 30 and resets 890Z, leaving Cap3 at 1 and the capture
                            ' flag off.
                            If (.Item("890Z").Capturado And .Item("890Z").Cap1 <> 0) Or (.Item("590Z").Cap1 <> 0) Then
                                ISPT30 = 0
                                .Item("890Z").Cap1 = 0
                                .Item("890Z").Cap3 = 1
                                .Item("890Z").Total = 0
                                .Item("890Z").Capturado = False
                            End If
                        End If
                    End If
                Else
                    ISPT30 = 0
                End If
                '
                If .Item("21").Reglamento = 86 And .Item("21").Total <> 0 Then
                    ' The same capture rule as for concept 30: each qualifying concept takes the
                    ' whole 51B Cap1, so with two qualifying concepts and Cap1 500, 51B totals
                    ' 1000.
                    If mCONCEPTOS("51B").Capturado Then
                        ISPT21 = mCONCEPTOS("51B").Cap1
                    Else
                        ' The gravable part of concept 21 is its total minus EX21, and it is taxed
                        ' with the same effective-rate steps as concept 30.
                        EX21 = .Item("21").Total - .Item("EX21").Total
                        GP21 = (EX21 / 365) * DiasTrab
                        P21_ = P21 + GP21
                        ISPTR21.CalculoReglamento113SinSubsEmp_(P21_)
                        IC = ISPTR21.ISPT - ISPT.ISPT
                        If GP21 <> 0 Then
                            TE = IC / GP21
                            ISPT21 = EX21 * TE
                        Else
                            ISPT21 = 0
                        End If
                    End If
                Else
                    ISPT21 = 0
                End If
                '
                If .Item("24").Reglamento = 86 And .Item("24").Total <> 0 Then
                    If mCONCEPTOS("51B").Capturado Then
                        ISPT24 = mCONCEPTOS("51B").Cap1
                    Else
                        ' Concept 24 uses its full total with no exempt part subtracted. It reuses
                        ' the ISPTR21 object, whose ISPT is overwritten by the new base.
                        P24 = .Item("24").Total
                        GP24 = (P24 / 365) * DiasTrab
                        P24_ = P21 + GP24
                        ISPTR21.CalculoReglamento113SinSubsEmp_(P24_)
                        IC = ISPTR21.ISPT - ISPT.ISPT
                        If GP24 <> 0 Then
                            TE = IC / GP24
                            ISPT24 = P24 * TE
                        Else
                            ISPT24 = 0
                        End If
                    End If
                Else
                    ISPT24 = 0
                End If
                '
                mCONCEPTOS("51B").Total = ISPT30 + ISPT21 + ISPT24
                ' A period with IsEspecial set but not IsEspecial2 keeps only 51B; the ordinary
                ' tax, credit and results are cleared.
                If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then 'periodo especial
                    mCONCEPTOS("51A").Total = 0
                    mCONCEPTOS("51").Total = 0
                    mCONCEPTOS("IMP1").Total = 0
                    mCONCEPTOS("CRED").Total = 0
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("CLS_REEF.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes 51C as PGR3 times the effective tax rate of one month of daily salary, or takes the
    ''' captured amount. A negative result goes to concept 800 instead.
    ''' </summary>
    Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim DiasBase As Integer
        Dim SueldoReferencia As Double
        Dim TasaEfectoImpuesto As Double = 0
        Dim P30_21_24 As Double
        Dim ISPTR30 As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Try
            Dim Conc51C As CLS_CONCEPTO = mCONCEPTOS("51C")

            ' When captured, the first nonzero cap is used, or 0 when all three caps are zero.
            If Conc51C.Capturado Then
                If Conc51C.Cap1 <> 0 Then
                    Conc51C.Total = Conc51C.Cap1
                Else
                    If Conc51C.Cap2 <> 0 Then
                        Conc51C.Total = Conc51C.Cap2
                    Else
                        If Conc51C.Cap3 <> 0 Then
                            Conc51C.Total = Conc51C.Cap3
                        Else
                            Conc51C.Total = 0
                        End If
                    End If
                End If
            Else
                ' The reference month has as many days as the calendar month of the period's start
                ' date.
                DiasBase = DateTime.DaysInMonth(VB.DateAndTime.Year(mPERIODO.FechaInicial), VB.DateAndTime.Month(mPERIODO.FechaInicial))
                SueldoReferencia = (mTRABAJADOR.SueldoDiario * DiasBase)
                ISPTR30.CalculoReglamento113SinSubsEmp_(SueldoReferencia)
                ' Effective rate of the reference salary. Example: daily 500 over 31 days gives
                ' 15500; with a tax of 1550 the rate is 0.1.
                TasaEfectoImpuesto = ISPTR30.ISPT / SueldoReferencia
                ' With the rate 0.1, a PGR3 of 2000 gives 200; a negative PGR3 gives a negative
                ' amount.
                P30_21_24 = mCONCEPTOS("PGR3").Total * TasaEfectoImpuesto
                'si el valor resulta Negativo aplica Devolucion del impuesto
                If P30_21_24 < 0 Then
                    ' A negative amount is returned through 800 as a positive value, and 51C
                    ' withholds nothing.
                    mCONCEPTOS("800").Total = P30_21_24 * -1
                    Conc51C.Total = 0
                Else
                    '
                    Conc51C.Total = P30_21_24
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function
    'Ajuste Anual ISPT
    Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Moves a captured annual adjustment out of 51D: a negative Cap1 becomes a positive 890Z
        ' and a positive Cap1 becomes 590Z. Both are marked Capturado so later calculations treat
        ' them as captured.
        Try
            Dim Conc51D As CLS_CONCEPTO = mCONCEPTOS("51D")
            If Conc51D.Capturado Then
                If (Conc51D.Cap1 <> 0) Then
                    If (Conc51D.Cap1 < 0) Then
                        mCONCEPTOS("890Z").Total = Conc51D.Cap1 * -1
                        mCONCEPTOS("890Z").Capturado = True
                    ElseIf (Conc51D.Cap1 > 0) Then
                        mCONCEPTOS("590Z").Total = Conc51D.Cap1
                        mCONCEPTOS("590Z").Capturado = True
                    End If
                End If
                ' 51D is fully cleared and uncaptured afterwards, so a capture is transferred only
                ' once. A zero Cap1 just clears it.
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
    'AJUSTE_ISPT_
    Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Any nonzero 51B cap replaces the Total, whatever the capture flag is. With all
                ' caps zero, the Total written earlier (for example by d_51x_REGLAMENTO_86_) stays
                ' as it was.
                If .Item("51B").Cap1 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    If .Item("51B").Cap2 <> 0 Then
                        .Item("51B").Total = .Item("51B").Cap2
                    Else
                        If .Item("51B").Cap3 <> 0 Then
                            .Item("51B").Total = .Item("51B").Cap3
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes 51C from its capture or, if not captured, from the balances for 51C. Each balance pays
    ''' its scheduled discount, or what is left when that is smaller.
    ''' </summary>
    Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim sdo As CLS_SALDOS
        Dim Pago As Double
        Try
            ' Only Cap1 counts for a captured 51C; when it is zero the Total is 0.
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                ' With no balance collection the Total is left unchanged.
                If Not mSALDOS Is Nothing Then
                    For Each sdo In mSALDOS
                        If sdo.ClaveConcepto = "51C" Then
                            ' Example: Saldo 1000 and Descuento 300 give Pago 700, so 300 is added
                            ' and 700 remains; Saldo 200 and Descuento 300 add 200 and leave 0.
                            Pago = sdo.Saldo - sdo.Descuento
                            With mCONCEPTOS("51C")
                                ' The Total grows with +=, so it starts from its existing value
                                ' and adds up across several 51C balances.
                                .Total += IIf(Pago > 0, sdo.Descuento, sdo.Saldo)
                            End With
                            ' Saldo is assigned, not added, so with several 51C balances it keeps
                            ' only the remainder of the last one.
                            mCONCEPTOS("51C").Saldo = IIf(Pago > 0, Pago, 0)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function
End Class
