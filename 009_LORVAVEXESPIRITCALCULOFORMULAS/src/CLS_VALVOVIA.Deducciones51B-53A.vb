' Computes a group of payroll deduction concepts (51B to 53AR) for one worker and one period, each
' method as a partial member of CLS_VALVOVIA. Every method receives the period's concept
' collection, looks concepts up by key, and writes their Total, and in places Saldo, Exento or
' Gravado, so the methods share state only through that collection and the globals gPARAMS02 and
' dbPORCIMSS. Captured amounts (Cap1 to Cap3, often gated by the Capturado flag) take priority
' over computed values. Methods with an R in their keys mirror their counterparts on the
' R-suffixed concepts. Several read totals of other concepts such as DAUS, DVIG or 45 as they
' stand at call time, and every method shows exceptions in a message box instead of raising them.
Imports LORVAVEX.ESPIRIT
Imports Procnasa.Sistema.Extensions
Imports System.Math
Imports System.Data
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_VALVOVIA
    Implements I_FORMULARIO

#Region "NUEVA IMPLEMENTACION VALVOVIA"


#Region "GIN ISPT  -----------------------------------------------------------------------------------------------"

    ''' <summary>
    ''' Only acts on a captured 51DR: with Cap3 at 0 the total becomes Cap1, and any nonzero Cap3
    ''' overrides it with the fixed amount 0.01. An uncaptured 51DR keeps whatever Total it already
    ''' had.
    ''' </summary>
    Public Function d_51D_R_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTO = mCONCEPTOS.Item("51DR")
            If mCONCEPTO.Capturado = True Then
                If mCONCEPTO.Cap3 = 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                Else
                    mCONCEPTO.Total = 0.01
                End If

            End If

        Catch ex As Exception
            ' The exception is shown with the method name and swallowed, so the caller carries on
            ' with whatever totals were already written.
            MessageBox.Show("d_51D_R_AjusteAnualIspt : " & ex.Message)
        End Try


    End Function


#End Region


#Region "AJUSTES AL ISPT ---------------------------------------------------------------------------------------"


    ''' <summary>
    ''' Picks the first nonzero of Cap1, Cap2 and Cap3 as the 51B total, without checking Capturado.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS 'igualamos la entrada con nuestra con nuestra variable a usar

                ' Nonzero includes negatives: with Cap1 = 0, Cap2 = -50 and Cap3 = 80 the total is
                ' -50. When all three are 0, Total is left untouched rather than reset.
                If .Item("51B").Cap1 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap1
                ElseIf .Item("51B").Cap2 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap2
                ElseIf .Item("51B").Cap3 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap3
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' A captured 51C takes Cap1 (or 0) as its total. Otherwise the amount comes from the worker's
    ''' outstanding balances for key 51C, each paid down by its per-period discount and capped at
    ''' what is still owed.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim mSALDO As CLS_SALDOS
        Dim mNE As Double

        Try

            If mCONCEPTOS.Item("51C").Capturado = True Then


                ' Only Cap1 counts here, so a captured concept with a value only in Cap2 or Cap3
                ' ends up at 0.
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0

                End If


            Else
                ' With no balance collection the concept is left exactly as it was.
                If mSALDOS Is Nothing Then
                Else
                    For Each mSALDO In mSALDOS
                        If mSALDO.ClaveConcepto = "51C" Then
                            ' mNE is what would remain after this period's discount. For example,
                            ' Saldo 500 with Descuento 200 gives mNE = 300, so 200 is charged and
                            ' 300 stays. Saldo 150 with Descuento 200 gives mNE = -50, so only the
                            ' 150 left is charged and the balance drops to 0.
                            mNE = mSALDO.Saldo - mSALDO.Descuento
                            ' Total is added to, not assigned, so each matching balance row adds
                            ' its charge on top of the Total already present.
                            mCONCEPTOS.Item("51C").Total += IIf(mNE > 0, mSALDO.Descuento, mSALDO.Saldo)
                            ' Saldo is overwritten for each matching row, so with several 51C
                            ' balances it keeps only the last row's remainder.
                            mCONCEPTOS.Item("51C").Saldo = IIf(mNE > 0, mNE, 0)
                        End If
                    Next

                End If

            End If


        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Same captured-or-balance logic as d_51C_AJUSTE_CREDITO_, applied to concept 51CR and to
    ''' balances keyed 51CR.
    ''' </summary>
    Public Function d_51C_R_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim mSALDO As CLS_SALDOS
        Dim mNE As Double

        Try

            If mCONCEPTOS.Item("51CR").Capturado = True Then


                If mCONCEPTOS.Item("51CR").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51CR").Total = mCONCEPTOS.Item("51CR").Cap1
                Else
                    mCONCEPTOS.Item("51CR").Total = 0

                End If


            Else
                If mSALDOS Is Nothing Then
                Else
                    For Each mSALDO In mSALDOS
                        If mSALDO.ClaveConcepto = "51CR" Then
                            ' Same example as for 51C: Saldo 500 and Descuento 200 charge 200 and
                            ' leave 300, while Saldo 150 and Descuento 200 charge 150 and leave 0.
                            mNE = mSALDO.Saldo - mSALDO.Descuento
                            mCONCEPTOS.Item("51CR").Total += IIf(mNE > 0, mSALDO.Descuento, mSALDO.Saldo)
                            mCONCEPTOS.Item("51CR").Saldo = IIf(mNE > 0, mNE, 0)
                        End If
                    Next

                End If

            End If


        Catch ex As Exception
            MessageBox.Show("d_51C_R_AJUSTE_CREDITO_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Same first-nonzero rule as 51B for concept 51E: Cap1, then Cap2, then Cap3, with Total
    ''' untouched when all are 0 and no Capturado check.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                If .Item("51E").Cap1 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap1
                ElseIf .Item("51E").Cap2 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap2
                ElseIf .Item("51E").Cap3 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap3
                Else
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same first-nonzero rule applied to 51ER.
    ''' </summary>
    Public Function d_51E_R_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                If .Item("51ER").Cap1 <> 0 Then
                    .Item("51ER").Total = .Item("51ER").Cap1
                ElseIf .Item("51ER").Cap2 <> 0 Then
                    .Item("51ER").Total = .Item("51ER").Cap2
                ElseIf .Item("51ER").Cap3 <> 0 Then
                    .Item("51ER").Total = .Item("51ER").Cap3
                Else
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51E_R_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try

    End Function

#End Region

#Region "IMSS "
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim myCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim myCONCEPTO As CLS_CONCEPTO
            Dim myPERIODO As CLS_PERIODO
            Dim mTRABAJADORc As CLS_TRABAJADORc
            Dim myANUALES As CLS_COLLECTION_CONCEPTOS
            Dim mSALARIO_MINIMO_PAR As Double
            Dim mSueldoMIN As Double
            Dim mDiasDelMes As Integer
            Dim mreturnRows As DataRow()
            Dim mreturnRow As DataRow
            Dim mCUOTA_PATRONAL As Double
            Dim mPRESTACIONES_DINERO As Double
            Dim mGASTOS_MEDICOS_PENSIONADOS As Double
            Dim mIV_PATRONAL As Double
            Dim mCV_PATRONAL As Double
            Dim mSalarioTopeCesantiaPatronal_VeceS_SalMin As Integer
            Dim mTopeCesantiaPatronalVejez As Integer
            Dim mSalarioTopeSeguroInvalidez_VeceS_SalMin As Integer
            Dim mTopeSeguroInvalidezVeces_SalMi As Integer
            Dim mDiasReconocidos As Integer
            Dim mDiasInhabiles, mCalcularPorCotizar, mCalcularPropAsistencias, mCalcularPorFaltas, mCalcularFdasm, mCalcularFdast As Integer
            Dim mDiasIntegrados As Integer
            Dim mFactorPrestacionesEnDinero_Igualmente_Pensionados As Double
            Dim mFactor_Honorarios, mFactorInvalidezVida, mFactorCVejez As Double
            Dim mCotizarCesantiaVejezPatronal, mCotizarInvalidez, mCotizarCvPatronal, mSalarioTAMañoInvalidez, mSalarioTopemanejable As Double
            Dim mSalarioTopeCesantiaPatronal, mSalarioTopeInvalides As Double
            Dim mSalarioTopeCVP As Double
            Dim mDiasTrabajados As Integer
            Dim mPArabonoFaltas As Integer
            Dim mIndice As Integer
            Dim mTeto As Integer
            Dim mDiasAlotorgar As Integer
            Dim mFactorSubsidio As Integer
            Dim mReporceFaltas As Integer

            Dim mDiasDeVacaciones As Integer

            With mCONCEPTOS
                myPERIODO = mPERIODO
                mTRABAJADORc = mTRABAJADOR
                myANUALES = mANUALES
                mSueldoMIN = gPARAMS02.SalarioMinimoDf
                mSALARIO_MINIMO_PAR = GetSalarioMinimo_(mTRABAJADORc, myPERIODO)

                mDiasDelMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' Starts from the yearly monthly accumulation of DAUS and subtracts the
                ' accumulated DINCAP, DIASM and DIAST days.
                mDiasReconocidos = myANUALES("DAUS").AcumuladoMensual
                mDiasReconocidos = (mDiasReconocidos - (myANUALES("DINCAP").AcumuladoMensual + myANUALES("DIASM").AcumuladoMensual + myANUALES("DIAST").AcumuladoMensual))

                ' mDiasDeVacaciones is not assigned before this test, so it holds its default 0
                ' and the Else branch sets mDiasReconocidos to 0.
                If mDiasDeVacaciones >= 7 Then
                    mDiasReconocidos = mDiasReconocidos - 7
                Else
                    mDiasReconocidos = 0
                End If
                ' Absence days for this period minus the DINCAP, DIASM and DIAST days. For
                ' example, DAUS 2 and DINCAP 1 with the others at 0 give 1.
                Dim mDiasTrabajados1 As Integer = .Item("DAUS").Total
                mDiasTrabajados1 = mDiasTrabajados1 - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)


                Dim mDiasTrabajados2 As Integer = mDiasReconocidos + mDiasTrabajados1

                mDiasTrabajados2 = IIf(mDiasTrabajados2 < 0, 0, mDiasTrabajados2)


                mDiasInhabiles = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DIASC").Total + .Item("SEPD").Total + .Item("DPXP").Total


                myCONCEPTOS = mCONCEPTOS

                myCONCEPTO = mCONCEPTOS.Item("52")

                ' Algebraically (mDiasInhabiles - (DAUS - S)) - S reduces to mDiasInhabiles -
                ' DAUS, where S is DINCAP + DIASM + DIAST. With 15 days, DAUS 2 and DINCAP 1, this
                ' and the next two factors are 13.
                mCalcularPorCotizar = (mDiasInhabiles - mDiasTrabajados1) - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                mCalcularPropAsistencias = (mDiasInhabiles - mDiasTrabajados1) - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                mCalcularPorFaltas = (mDiasInhabiles - mDiasTrabajados1) - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                ' These two factors subtract only S, so with the numbers above they are 15 - 1 =
                ' 14.
                mCalcularFdasm = (mDiasInhabiles - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total))
                mCalcularFdast = (mDiasInhabiles - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total))

                ' The reset uses mDiasInhabiles - mDiasTrabajados1, which equals mDiasInhabiles -
                ' DAUS + S. A factor can therefore stay nonzero, even negative, when DAUS exceeds
                ' the day total but S makes up the difference.
                If (mDiasInhabiles - mDiasTrabajados1) <= 0 Then
                    mCalcularPorCotizar = 0
                    mCalcularPropAsistencias = 0
                    mCalcularPorFaltas = 0
                    mCalcularFdasm = 0
                    mCalcularFdast = 0
                End If

                ' A captured 52 takes the first nonzero of Cap1, Cap2 and Cap3, or 0 if all are 0,
                ' and skips the calculation entirely.
                If myCONCEPTO.Capturado = True Then
                    If myCONCEPTO.Cap1 <> 0 Then
                        myCONCEPTO.Total = myCONCEPTO.Cap1
                        ' Only a Cap1 amount is also added to DNOM. Values taken from Cap2 or Cap3
                        ' leave DNOM unchanged.
                        myCONCEPTOS("DNOM").Total += myCONCEPTO.Cap1

                    ElseIf myCONCEPTO.Cap2 <> 0 Then
                        myCONCEPTO.Total = myCONCEPTO.Cap2
                    ElseIf myCONCEPTO.Cap3 <> 0 Then
                        myCONCEPTO.Total = myCONCEPTO.Cap3
                    Else
                        myCONCEPTO.Total = 0


                    End If
                Else

                    ' The threshold is 1.0452 times SalarioMinimoDf. With a minimum of 100 it is
                    ' 104.52, and a lower integrated salary gives 52 a total of 0.
                    If mTRABAJADORc.SueldoIntegrado < (gPARAMS02.SalarioMinimoDf * 1.0452) Then

                        myCONCEPTOS("52").Total = 0
                        ' Leaving here skips the 52A and 52D assignments below, so those keep
                        ' their earlier totals.
                        Exit Function

                    Else

                        mFactor_Honorarios = (.Item("DVAC").Total * .Item("21").Total + .Item("30").Total) / 365

                        mFactorInvalidezVida = (.Item("10").Total + .Item("19").Total + .Item("18").Total + .Item("17").Total + .Item("45").Total) / mDiasInhabiles


                        Dim mSueldoIMSS As Double
                        mSueldoIMSS = mTRABAJADORc.SueldoIntegrado
                        ' Rates come from the newest dbPORCIMSS row dated on or before the period's
                        ' final date. Rows are sorted FECHA DESC and the first is taken. With no
                        ' row, every rate and cap stays 0.
                        mreturnRows = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                        If mreturnRows.Length > 0 Then
                            mreturnRow = mreturnRows(0)
                            mCUOTA_PATRONAL = IIf(Not IsDBNull(mreturnRow.Item("cpt")), mreturnRow.Item("cpt"), 0)
                            mPRESTACIONES_DINERO = IIf(Not IsDBNull(mreturnRow.Item("pdt")), mreturnRow.Item("pdt"), 0)
                            mGASTOS_MEDICOS_PENSIONADOS = IIf(Not IsDBNull(mreturnRow.Item("crpt")), mreturnRow.Item("crpt"), 0)
                            mIV_PATRONAL = IIf(Not IsDBNull(mreturnRow.Item("ivt")), mreturnRow.Item("ivt"), 0)
                            mCV_PATRONAL = IIf(Not IsDBNull(mreturnRow.Item("cvt")), mreturnRow.Item("cvt"), 0)
                            mSalarioTopeCesantiaPatronal_VeceS_SalMin = IIf(Not IsDBNull(mreturnRow.Item("cvst")), mreturnRow.Item("cvst"), 0)
                            mSalarioTopeSeguroInvalidez_VeceS_SalMin = IIf(Not IsDBNull(mreturnRow.Item("ivst")), mreturnRow.Item("ivst"), 0)
                        End If

                        ' The day count adds mDiasAlotorgar, which holds its default 0, to the
                        ' same six concepts that make up mDiasInhabiles.
                        mDiasTrabajados = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DIASC").Total + .Item("SEPD").Total + mDiasAlotorgar + .Item("DPXP").Total

                        mDiasIntegrados = .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total

                        mPArabonoFaltas = .Item("DAUS").Total - mDiasIntegrados

                        ' Each of the three counts is floored at 0. Integrated days then drop to 0
                        ' when the day count is below integrated plus absence days.
                        mDiasTrabajados = IIf(mDiasTrabajados <= 0, 0, mDiasTrabajados)
                        mDiasIntegrados = IIf(mDiasIntegrados <= 0, 0, mDiasIntegrados)
                        mPArabonoFaltas = IIf(mPArabonoFaltas <= 0, 0, mPArabonoFaltas)

                        If mDiasTrabajados < mDiasIntegrados + mPArabonoFaltas Then

                            mDiasIntegrados = 0

                        End If

                        ' Only salary above three times the minimum is charged. For example,
                        ' salary 400, minimum 100, cpt 20 and a factor of 13 give (400 - 300) ×
                        ' 0.20 × 13 = 260. A salary of 250 gives a negative result, which is
                        ' floored at 0.
                        mCotizarCesantiaVejezPatronal = ((mSueldoIMSS - (mSueldoMIN * 3)) * (mCUOTA_PATRONAL / 100)) * mCalcularPorCotizar

                        If mCotizarCesantiaVejezPatronal < 0 Then mCotizarCesantiaVejezPatronal = 0

                        ' Charged on the full integrated salary at rate pdt, times the same day
                        ' factor.
                        mCotizarInvalidez = (mSueldoIMSS * (mPRESTACIONES_DINERO / 100)) * mCalcularPropAsistencias

                        ' Also charged on the full salary, at rate crpt.
                        mCotizarCvPatronal = (mSueldoIMSS * (mGASTOS_MEDICOS_PENSIONADOS / 100)) * mCalcularPorFaltas

                        ' The base is capped at ivst times the minimum. With ivst 25 and minimum
                        ' 100 the cap is 2500, so a salary of 3000 is charged on 2500. With no
                        ' rate row, ivst is 0, the cap is 0 and this term comes out as 0.
                        If mTRABAJADORc.SueldoIntegrado >= (mSalarioTopeSeguroInvalidez_VeceS_SalMin * mSueldoMIN) Then
                            mSalarioTopeCVP = ((mSueldoMIN * mSalarioTopeSeguroInvalidez_VeceS_SalMin) * (mIV_PATRONAL / 100)) * mCalcularFdasm
                        Else
                            mSalarioTopeCVP = ((mTRABAJADORc.SueldoIntegrado) * (mIV_PATRONAL / 100)) * mCalcularFdasm
                        End If

                        ' Same capping scheme with cap multiple cvst, rate cvt and factor
                        ' mCalcularFdast.
                        If mTRABAJADORc.SueldoIntegrado >= (mSalarioTopeCesantiaPatronal_VeceS_SalMin * mSueldoMIN) Then
                            mSalarioTAMañoInvalidez = ((mSueldoMIN * mSalarioTopeCesantiaPatronal_VeceS_SalMin) * (mCV_PATRONAL / 100)) * mCalcularFdast
                        Else
                            mSalarioTAMañoInvalidez = ((mTRABAJADORc.SueldoIntegrado) * (mCV_PATRONAL / 100)) * mCalcularFdast
                        End If


                        If mCotizarCesantiaVejezPatronal < 0 Then mCotizarCesantiaVejezPatronal = 0

                        ' 52 is the sum of the five terms, and 52A is reset on every computed run.
                        myCONCEPTOS("52").Total = mCotizarCesantiaVejezPatronal + mCotizarInvalidez + mCotizarCvPatronal + mSalarioTopeCVP + mSalarioTAMañoInvalidez
                        myCONCEPTOS("52A").Total = 0

                        ' Only for TipoTrabajador SAB in company 003 and branch 043, compared
                        ' after trimming, 52D receives the negated 52 total. Otherwise 52D is not
                        ' touched.
                        If mTRABAJADORc.TipoTrabajador.Trim = "SAB" AndAlso mTRABAJADORc.ClaveCompania.Trim = "003" And mTRABAJADORc.ClaveSucursal.Trim = "043" Then
                            myCONCEPTOS("52D").Total = myCONCEPTOS("52").Total * -1
                        End If

                    End If
                End If 'capturado



            End With

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Mirrors d_52_Imss on the R-suffixed concepts (DAUSR, DVIGR, 52R and so on) with the same day
    ''' factors, threshold, rate lookup and capping. The difference is that it sets no 52D
    ''' counterpart.
    ''' </summary>
    Public Function d_52_R_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim myCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim myCONCEPTO As CLS_CONCEPTO
            Dim myPERIODO As CLS_PERIODO
            Dim mTRABAJADORc As CLS_TRABAJADORc
            Dim myANUALES As CLS_COLLECTION_CONCEPTOS
            Dim mSALARIO_MINIMO_PAR As Double
            Dim mSueldoMIN As Double
            Dim mDiasDelMes As Integer
            Dim mreturnRows As DataRow()
            Dim mreturnRow As DataRow
            Dim mCUOTA_PATRONAL As Double
            Dim mPRESTACIONES_DINERO As Double
            Dim mGASTOS_MEDICOS_PENSIONADOS As Double
            Dim mIV_PATRONAL As Double
            Dim mCV_PATRONAL As Double
            Dim mSalarioTopeCesantiaPatronal_VeceS_SalMin As Integer
            Dim mTopeCesantiaPatronalVejez As Integer
            Dim mSalarioTopeSeguroInvalidez_VeceS_SalMin As Integer
            Dim mTopeSeguroInvalidezVeces_SalMi As Integer
            Dim mDiasReconocidos As Integer
            Dim mDiasInhabiles, mCalcularPorCotizar, mCalcularPropAsistencias, mCalcularPorFaltas, mCalcularFdasm, mCalcularFdast As Integer
            Dim mDiasIntegrados As Integer
            Dim mFactorPrestacionesEnDinero_Igualmente_Pensionados As Double
            Dim mFactor_Honorarios, mFactorInvalidezVida, mFactorCVejez As Double
            Dim mCotizarCesantiaVejezPatronal, mCotizarInvalidez, mCotizarCvPatronal, mSalarioTAMañoInvalide, mSalarioTopemanejable As Double
            Dim mSalarioTopeCesantiaPatronal, mSalarioTopeInvalides As Double
            Dim mSalarioTopeCVP As Double
            Dim mDiasTrabajados As Integer
            Dim mPArabonoFaltas As Integer
            Dim mIndice As Integer
            Dim mTeto As Integer
            Dim mDiasAlotorgar As Integer
            Dim mFactorSubsidio As Integer
            Dim mReporceFaltas As Integer

            Dim mDiasDeVacaciones As Integer

            With mCONCEPTOS
                myPERIODO = mPERIODO
                mTRABAJADORc = mTRABAJADOR
                myANUALES = mANUALES
                mSueldoMIN = gPARAMS02.SalarioMinimoDf
                mSALARIO_MINIMO_PAR = GetSalarioMinimo_(mTRABAJADORc, myPERIODO)

                mDiasDelMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                mDiasReconocidos = myANUALES("DAUSR").AcumuladoMensual
                mDiasReconocidos = (mDiasReconocidos - (myANUALES("DINCAPR").AcumuladoMensual + myANUALES("DIASMR").AcumuladoMensual + myANUALES("DIASTR").AcumuladoMensual))

                If mDiasDeVacaciones >= 7 Then
                    mDiasReconocidos = mDiasReconocidos - 7
                Else
                    mDiasReconocidos = 0
                End If
                Dim mDiasTrabajados1 As Integer = .Item("DAUSR").Total
                mDiasTrabajados1 = mDiasTrabajados1 - (.Item("DINCAPR").Total + .Item("DIASMR").Total + .Item("DIASTR").Total)


                Dim mDiasTrabajados2 As Integer = mDiasReconocidos + mDiasTrabajados1

                mDiasTrabajados2 = IIf(mDiasTrabajados2 < 0, 0, mDiasTrabajados2)

                mDiasInhabiles = .Item("DVIGR").Total + .Item("DVACR").Total + .Item("DPENDR").Total + .Item("DIASCR").Total + .Item("SEPDR").Total + .Item("DPXPR").Total


                myCONCEPTOS = mCONCEPTOS

                myCONCEPTO = mCONCEPTOS.Item("52R")

                mCalcularPorCotizar = (mDiasInhabiles - mDiasTrabajados1) - (.Item("DINCAPR").Total + .Item("DIASMR").Total + .Item("DIASTR").Total)
                mCalcularPropAsistencias = (mDiasInhabiles - mDiasTrabajados1) - (.Item("DINCAPR").Total + .Item("DIASMR").Total + .Item("DIASTR").Total)
                mCalcularPorFaltas = (mDiasInhabiles - mDiasTrabajados1) - (.Item("DINCAPR").Total + .Item("DIASMR").Total + .Item("DIASTR").Total)
                mCalcularFdasm = (mDiasInhabiles - (.Item("DINCAPR").Total + .Item("DIASMR").Total + .Item("DIASTR").Total))
                mCalcularFdast = (mDiasInhabiles - (.Item("DINCAPR").Total + .Item("DIASMR").Total + .Item("DIASTR").Total))

                If (mDiasInhabiles - mDiasTrabajados1) <= 0 Then
                    mCalcularPorCotizar = 0
                    mCalcularPropAsistencias = 0
                    mCalcularPorFaltas = 0
                    mCalcularFdasm = 0
                    mCalcularFdast = 0
                End If

                If myCONCEPTO.Capturado = True Then
                    If myCONCEPTO.Cap1 <> 0 Then
                        myCONCEPTO.Total = myCONCEPTO.Cap1
                        ' As in d_52_Imss, only a Cap1 amount is also added to DNOMR.
                        myCONCEPTOS.Item("DNOMR").Total += myCONCEPTO.Cap1

                    ElseIf myCONCEPTO.Cap2 <> 0 Then
                        myCONCEPTO.Total = myCONCEPTO.Cap2

                    ElseIf myCONCEPTO.Cap3 <> 0 Then
                        myCONCEPTO.Total = myCONCEPTO.Cap3

                    Else
                        myCONCEPTO.Total = 0


                    End If
                Else

                    ' mSueldoMIN holds gPARAMS02.SalarioMinimoDf, so this is the same 1.0452
                    ' threshold as the non-R method.
                    If mTRABAJADORc.SueldoIntegrado < (mSueldoMIN * 1.0452) Then

                        myCONCEPTOS.Item("52R").Total = 0
                        Exit Function

                    Else

                        mFactor_Honorarios = (.Item("DVACR").Total * .Item("2R1").Total + .Item("30R").Total) / 365

                        mFactorInvalidezVida = (.Item("10R").Total + .Item("19R").Total + .Item("18R").Total + .Item("17R").Total + .Item("45R").Total) / mDiasInhabiles


                        Dim mSueldoIMSS As Double
                        mSueldoIMSS = mTRABAJADORc.SueldoIntegrado
                        ' Same dbPORCIMSS lookup as in d_52_Imss: the newest row dated on or
                        ' before FechaFinal, or all rates at 0 when there is none.
                        mreturnRows = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                        If mreturnRows.Length > 0 Then
                            mreturnRow = mreturnRows(0)
                            mCUOTA_PATRONAL = IIf(Not IsDBNull(mreturnRow.Item("cpt")), mreturnRow.Item("cpt"), 0)
                            mPRESTACIONES_DINERO = IIf(Not IsDBNull(mreturnRow.Item("pdt")), mreturnRow.Item("pdt"), 0)
                            mGASTOS_MEDICOS_PENSIONADOS = IIf(Not IsDBNull(mreturnRow.Item("crpt")), mreturnRow.Item("crpt"), 0)
                            mIV_PATRONAL = IIf(Not IsDBNull(mreturnRow.Item("ivt")), mreturnRow.Item("ivt"), 0)
                            mCV_PATRONAL = IIf(Not IsDBNull(mreturnRow.Item("cvt")), mreturnRow.Item("cvt"), 0)
                            mSalarioTopeCesantiaPatronal_VeceS_SalMin = IIf(Not IsDBNull(mreturnRow.Item("cvst")), mreturnRow.Item("cvst"), 0)
                            mSalarioTopeSeguroInvalidez_VeceS_SalMin = IIf(Not IsDBNull(mreturnRow.Item("ivst")), mreturnRow.Item("ivst"), 0)
                        End If

                        mDiasTrabajados = .Item("DVIGR").Total + .Item("DVACR").Total + .Item("DPENDR").Total + .Item("DIASCR").Total + .Item("SEPDR").Total + mDiasAlotorgar + .Item("DPXPR").Total

                        mDiasIntegrados = .Item("DINCAPR").Total + .Item("DIASMR").Total + .Item("DIASTR").Total

                        mPArabonoFaltas = .Item("DAUSR").Total - mDiasIntegrados

                        mDiasTrabajados = IIf(mDiasTrabajados <= 0, 0, mDiasTrabajados)
                        mDiasIntegrados = IIf(mDiasIntegrados <= 0, 0, mDiasIntegrados)
                        mPArabonoFaltas = IIf(mPArabonoFaltas <= 0, 0, mPArabonoFaltas)

                        If mDiasTrabajados < mDiasIntegrados + mPArabonoFaltas Then

                            mDiasIntegrados = 0

                        End If

                        mCotizarCesantiaVejezPatronal = ((mSueldoIMSS - (mSueldoMIN * 3)) * (mCUOTA_PATRONAL / 100)) * mCalcularPorCotizar

                        If mCotizarCesantiaVejezPatronal < 0 Then mCotizarCesantiaVejezPatronal = 0

                        mCotizarInvalidez = (mSueldoIMSS * (mPRESTACIONES_DINERO / 100)) * mCalcularPropAsistencias

                        mCotizarCvPatronal = (mSueldoIMSS * (mGASTOS_MEDICOS_PENSIONADOS / 100)) * mCalcularPorFaltas

                        If mTRABAJADORc.SueldoIntegrado >= (mSalarioTopeSeguroInvalidez_VeceS_SalMin * mSueldoMIN) Then
                            mSalarioTopeCVP = ((mSueldoMIN * mSalarioTopeSeguroInvalidez_VeceS_SalMin) * (mIV_PATRONAL / 100)) * mCalcularFdasm
                        Else
                            mSalarioTopeCVP = ((mTRABAJADORc.SueldoIntegrado) * (mIV_PATRONAL / 100)) * mCalcularFdasm
                        End If

                        If mTRABAJADORc.SueldoIntegrado >= (mSalarioTopeCesantiaPatronal_VeceS_SalMin * mSueldoMIN) Then
                            mSalarioTAMañoInvalide = ((mSueldoMIN * mSalarioTopeCesantiaPatronal_VeceS_SalMin) * (mCV_PATRONAL / 100)) * mCalcularFdast
                        Else
                            mSalarioTAMañoInvalide = ((mTRABAJADORc.SueldoIntegrado) * (mCV_PATRONAL / 100)) * mCalcularFdast
                        End If


                        If mCotizarCesantiaVejezPatronal < 0 Then mCotizarCesantiaVejezPatronal = 0

                        ' 52R is the sum of the five terms, and 52AR is reset alongside it.
                        myCONCEPTOS("52R").Total = mCotizarCesantiaVejezPatronal + mCotizarInvalidez + mCotizarCvPatronal + mSalarioTopeCVP + mSalarioTAMañoInvalide
                        myCONCEPTOS("52AR").Total = 0

                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_52_R_IMSS_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "VALES DE DESPENSA"

    ''' <summary>
    ''' A captured 53 uses Cap1 and also overwrites concept 45 with that amount. Otherwise 53 copies
    ''' the current totals of 45 and 45A, so whatever those hold at call time is what 53 gets.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim myCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim mVALES As Double

            With mCONCEPTOS

                myCONCEPTOS = mCONCEPTOS

                If myCONCEPTOS.Item("53").Capturado = True Then
                    myCONCEPTOS.Item("53").Total = myCONCEPTOS.Item("53").Cap1
                    myCONCEPTOS.Item("45").Total = myCONCEPTOS.Item("53").Cap1

                Else

                    ' For example, 45 at 300 and 45A at 50 give 53 a total of 350.
                    myCONCEPTOS.Item("53").Total = myCONCEPTOS.Item("45").Total + myCONCEPTOS.Item("45A").Total

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same as d_53_VALES_DESPENSA_ for 53R and 45R, except that the computed total takes 45R
    ''' alone, with no 45A counterpart added.
    ''' </summary>
    Public Function d_53_R_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim myCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim mVALES As Double

            With mCONCEPTOS

                myCONCEPTOS = mCONCEPTOS

                If myCONCEPTOS.Item("53R").Capturado = True Then
                    myCONCEPTOS.Item("53R").Total = myCONCEPTOS.Item("53R").Cap1
                    myCONCEPTOS.Item("45R").Total = myCONCEPTOS.Item("53R").Cap1

                Else

                    myCONCEPTOS.Item("53R").Total = myCONCEPTOS.Item("45R").Total

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_53_R_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region "CUOTA SIND EXTRA"
    ''' <summary>
    ''' Sets 53AR to Cap1 only when captured; otherwise its Total is left as found.
    ''' </summary>
    Public Function d_53A_R_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim mCUOTA_SINDICAL As Double

            With mCONCEPTOS
                If .Item("53AR").Capturado = True Then
                    .Item("53AR").Total = .Item("53AR").Cap1
                End If
                ' Exento and Gravado are cleared whether or not the concept was captured.
                .Item("53AR").Exento = 0
                .Item("53AR").Gravado = 0
            End With

        Catch ex As Exception

            MessageBox.Show("d_53A_R_CUOTA_SIND_EXTRAORD_ : " & ex.Message)

        End Try

    End Function

#End Region


#End Region

End Class
