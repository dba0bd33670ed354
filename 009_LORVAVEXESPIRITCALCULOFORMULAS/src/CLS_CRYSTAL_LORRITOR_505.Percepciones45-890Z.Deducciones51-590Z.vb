' Computes payroll concepts for one worker and period by reading and writing entries of a concept
' collection keyed by code. Each method reads this period's entries, and where needed the
' month-to-date accumulations (AcumuladoMensual of mANUALES) and the global parameters gPARAMS02,
' then sets Total, Exento and Gravado on specific codes. Several methods feed shared running
' totals: the voucher method adds its taxed part to PSGR, and the 50 and 56B methods add to PGR1.
' d_51_ISPT_ reads PGR1 and PSGR to build the tax base, so those methods must run before it for
' their amounts to count. Captured values (Capturado, Cap1 to Cap3) replace or override computed
' ones. Each method catches its own errors and shows a message box, and any writes made before the
' error stay in place.
Imports LORVAVEX.DATOS
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.Core
Imports LORVAVEX.CALCULO.UTILIDADES
Imports LORVAVEX.CALCULO.FORMULAS
Imports ARCHIVOS_LL

Partial Public Class CLS_CRYSTAL_LORRITOR_505
    Implements I_FORMULARIO
    ''' <summary>
    ''' Sets concept 45 (total voucher amount) and its exempt part. It copies the exempt part into
    ''' 49 and EX49 and adds the taxed remainder to PSGR. Day counts come from this period's entries
    ''' (mDIASN) and from month-to-date accumulations (mDIASP).
    ''' </summary>
    Public Function p_45_ValesDespensa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mPERIODO1 As CLS_PERIODO = mPERIODO
            Dim mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mANUALES1 As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim mSBMNMDF, mEXENTO_UMA, mEXENTO_SBMNMDF, mGRAVADO_SBMNMDF, mDIARIO_MENSUAL As Double
            Dim mDIASP, mDIASN As Double
            Dim mACUMULADO As Double
            Dim mLIMITE_VAL_DESP, mIMPORTE_VAL_DESP, mACUMULADO_VAL_DESP As Double
            Dim mDATO As Double
            Dim mFACTOR_IMSS As Double
            Dim mDIAS_MES As Integer

            ' Days paid this period: DVIG + DVAC + SEPD + DPEND.
            mDIASN = (mCONCEPTOS1("DVIG").Total + mCONCEPTOS1("DVAC").Total + mCONCEPTOS1("SEPD").Total + mCONCEPTOS1("DPEND").Total)
            ' Subtracts absences net of DIASO. Example: DVIG 15, DAUS 2, DIASO 1 gives 15 - (2 -
            ' 1) = 14.
            mDIASN = mDIASN - (mCONCEPTOS1("DAUS").Total - mCONCEPTOS1("DIASO").Total)

            ' A hire date inside the period replaces the day count with calendar days from hire to
            ' period end, inclusive. Example: hired on the 10th, period ends on the 15th, gives 6.
            If mTRABAJADOR1.FechaIngreso >= mPERIODO1.FechaInicial And mTRABAJADOR1.FechaIngreso <= mPERIODO1.FechaFinal Then
                mDIASN = DateDiff(DateInterval.Day, mTRABAJADOR1.FechaIngreso, mPERIODO1.FechaFinal) + 1
            End If

            ' Uses the same formula on the month's earlier periods, giving the days already paid
            ' this month.
            mDIASP = mANUALES1("DVIG").AcumuladoMensual + mANUALES1("DVAC").AcumuladoMensual + mANUALES1("SEPD").AcumuladoMensual + mANUALES1("DPEND").AcumuladoMensual
            mDIASP = mDIASP - (mANUALES1("DAUS").AcumuladoMensual - mANUALES1("DIASO").AcumuladoMensual)

            ' Month total of days so far, used only by the month-end branches for codes 006, 002
            ' and 003.
            Dim mDIAS_MES2 As Double = mDIASN + mDIASP

            ' Calendar days in the month of the period start, 28 to 31.
            mDIAS_MES = Date.DaysInMonth(Year(mPERIODO1.FechaInicial), Month(mPERIODO1.FechaInicial))
            ' The daily reference is UMA_Diario when AplicaUma is "SI", and SalarioMinimoDf
            ' otherwise. It sets the cap below.
            mSBMNMDF = IIf(mCONCEPTOS1("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' This second daily reference drives the monthly exemption and follows the Exento_UMA
            ' flag instead.
            mEXENTO_UMA = IIf(mCONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            mFACTOR_IMSS = 15 + mCONCEPTOS1("DPEND").Total

            ' Caps the computed amount at daily reference × (15 + DPEND days). Example: reference
            ' 100 with no DPEND gives 1500.
            mLIMITE_VAL_DESP = mSBMNMDF * mFACTOR_IMSS

            ' The monthly exemption is 30 daily references.
            mEXENTO_SBMNMDF = mEXENTO_UMA * 30.0#

            ' Removes exemption already granted this month through EX49 and floors the result at
            ' zero. Example: 3000 - 1800 = 1200. If 3500 was already used, the result is 0.
            mEXENTO_SBMNMDF = mEXENTO_SBMNMDF - mANUALES1("EX49").AcumuladoMensual
            mEXENTO_SBMNMDF = IIf(mEXENTO_SBMNMDF <= 0, 0, mEXENTO_SBMNMDF)


            mACUMULADO = 0
            mACUMULADO_VAL_DESP = 0
            mIMPORTE_VAL_DESP = 0

            ' A captured Cap1 is taken as the amount with no cap from mLIMITE_VAL_DESP. Only its
            ' exempt part is limited.
            If mCONCEPTOS1("45").Capturado Then
                If mCONCEPTOS1("45").Cap1 <> 0 Then
                    mIMPORTE_VAL_DESP = mCONCEPTOS1("45").Cap1
                Else
                    mIMPORTE_VAL_DESP = 0
                End If

                If mIMPORTE_VAL_DESP > mEXENTO_SBMNMDF Then
                    mDATO = mEXENTO_SBMNMDF
                Else
                    mDATO = mIMPORTE_VAL_DESP
                End If
            Else
                ' The uncaptured amount depends on CategoriaFactor and company code. A combination
                ' that no branch below matches leaves the amount at 0, and nothing is then
                ' written.
                If mTRABAJADOR1.CategoriaFactor.Trim = "S" Then


                    ' Companies outside the five listed codes get daily salary × days × the
                    ' ValesDespensaSp rate.
                    If mTRABAJADOR1.ClaveCompania.Trim <> "009" And mTRABAJADOR1.ClaveCompania.Trim <> "012" And mTRABAJADOR1.ClaveCompania.Trim <> "002" And mTRABAJADOR1.ClaveCompania.Trim <> "003" And mTRABAJADOR1.ClaveCompania.Trim <> "006" Then
                        mACUMULADO_VAL_DESP = gPARAMS02.ValesDespensaSp
                        mIMPORTE_VAL_DESP = mTRABAJADOR1.SueldoDiario * mDIASN * mACUMULADO_VAL_DESP
                    Else

                        ' For code 009, the fixed monthly amount is prorated by calendar days.
                        ' Example: 135 / 30 × 14 = 63. A TipoFactor other than SPB or SNB leaves
                        ' 0.
                        If mTRABAJADOR1.ClaveCompania.Trim = "009" And mTRABAJADOR1.TipoFactor.Trim = "SPB" Then
                            mIMPORTE_VAL_DESP = (135.0# / mDIAS_MES) * mDIASN
                        End If

                        If mTRABAJADOR1.ClaveCompania.Trim = "009" And mTRABAJADOR1.TipoFactor.Trim = "SNB" Then
                            mIMPORTE_VAL_DESP = (350.0# / mDIAS_MES) * mDIASN
                        End If

                        If mTRABAJADOR1.ClaveCompania.Trim = "012" Then
                            ' For 012, ValesDespensaSc is divided by the period's days and
                            ' multiplied by days plus DIASO.
                            mIMPORTE_VAL_DESP = (gPARAMS02.ValesDespensaSc / mPERIODO1.Dias) * (mDIASN + mCONCEPTOS1("DIASO").Total)
                        End If

                        If mTRABAJADOR1.ClaveCompania.Trim = "006" And mPERIODO1.IsMesFin Then
                            ' Month-end only: what remains of 250 after concept 45 already paid
                            ' this month, prorated by month-to-date days plus the month's DIASO days.
                            mIMPORTE_VAL_DESP = ((250.0# - mANUALES1("45").AcumuladoMensual) / mDIAS_MES) * (mDIAS_MES2 + mCONCEPTOS1("DIASO").Total + mANUALES1("DIASO").AcumuladoMensual)
                        End If

                        ' For 002 the flat amounts apply only at month end. SPA needs 21 or more
                        ' days, while SNA needs more than 21, so exactly 21 days pays SPA but not
                        ' SNA.
                        If mTRABAJADOR1.ClaveCompania.Trim = "002" And mPERIODO1.IsMesFin And mTRABAJADOR1.TipoFactor.Trim = "SPA" And mDIAS_MES2 >= 21 Then
                            mIMPORTE_VAL_DESP = 440.0#
                        End If

                        If mTRABAJADOR1.ClaveCompania.Trim = "002" And mPERIODO1.IsMesFin And mTRABAJADOR1.TipoFactor.Trim = "SNA" And mDIAS_MES2 > 21 Then
                            mIMPORTE_VAL_DESP = 470.0#
                        End If

                        ' For 003 at month end, 530 is prorated by month-to-date days. Example:
                        ' 530 / 30 × 15 = 265.
                        If mTRABAJADOR1.ClaveCompania.Trim = "003" And mPERIODO1.IsMesFin Then
                            mIMPORTE_VAL_DESP = (530 / mDIAS_MES) * mDIAS_MES2
                        End If
                    End If
                Else

                    ' For categories other than S, every code except 009 uses the ValesDespensaCp
                    ' rate on salary × (days + DIASO). Code 009 uses 0.08 on mDIASN alone.
                    If mTRABAJADOR1.ClaveCompania.Trim <> "009" Then
                        mACUMULADO_VAL_DESP = gPARAMS02.ValesDespensaCp
                        mIMPORTE_VAL_DESP = (mTRABAJADOR1.SueldoDiario * (mDIASN + mCONCEPTOS1("DIASO").Total)) * mACUMULADO_VAL_DESP
                    ElseIf mTRABAJADOR1.ClaveCompania.Trim = "009" Then
                        mIMPORTE_VAL_DESP = mTRABAJADOR1.SueldoDiario * 0.08 * mDIASN
                    End If
                End If

                ' The cap applies only to computed amounts, never to captured ones.
                If mIMPORTE_VAL_DESP > mLIMITE_VAL_DESP Then mIMPORTE_VAL_DESP = mLIMITE_VAL_DESP

                ' The exempt part is the lower of the amount and the remaining monthly exemption.
                ' Example: amount 1500 with 1200 remaining gives 1200 exempt, and 300 goes to
                ' PSGR.
                If mIMPORTE_VAL_DESP > mEXENTO_SBMNMDF Then
                    mDATO = mEXENTO_SBMNMDF
                Else
                    mDATO = mIMPORTE_VAL_DESP
                End If

            End If

            ' A zero or negative amount writes nothing, so the previous values of 45, 49, EX49 and
            ' PSGR stay as they were.
            If mIMPORTE_VAL_DESP > 0 Then
                mCONCEPTOS1("45").Total = mIMPORTE_VAL_DESP
                mCONCEPTOS1("45").Exento = mDATO

                mCONCEPTOS1("49").Total = mDATO
                mCONCEPTOS1("EX49").Total = mDATO

                ' This adds to PSGR rather than setting it, because PSGR is a shared taxable total
                ' that d_51_ISPT_ reads.
                mCONCEPTOS1("PSGR").Total += mCONCEPTOS1("45").Total - mCONCEPTOS1("45").Exento
            End If

        Catch ex As Exception
            ' The message includes the worker's key. Steps after the failing line are skipped.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the voucher complement 45A. The total is reset first, so any worker who matches no
    ''' branch ends with 0, and the whole amount is taxable.
    ''' </summary>
    Public Function p_45A_ComplementoVales(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mANUALES1 As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mPERIODO1 As CLS_PERIODO = mPERIODO
            mCONCEPTOS1("45A").Total = 0
            mTRABAJADOR1.LoadKardexBasico()

            Dim mDIAS_NORMAL, mDIAS_PAGO As Double
            Dim mDIAS_MES As Double = Date.DaysInMonth(Year(mPERIODO1.FechaInicial), Month(mPERIODO1.FechaInicial))

            ' Current days are the sum of day concepts minus DAUS plus DIASO.
            mDIAS_NORMAL = mCONCEPTOS1("DVIG").Total + mCONCEPTOS1("DVAC").Total + mCONCEPTOS1("SEPD").Total + mCONCEPTOS1("DPEND").Total
            mDIAS_NORMAL = mDIAS_NORMAL - mCONCEPTOS1("DAUS").Total
            mDIAS_NORMAL = mDIAS_NORMAL + mCONCEPTOS1("DIASO").Total


            mDIAS_PAGO = mANUALES1("DVIG").AcumuladoMensual + mANUALES1("DVAC").AcumuladoMensual + mANUALES1("SEPD").AcumuladoMensual + mANUALES1("DPEND").AcumuladoMensual
            mDIAS_PAGO = mDIAS_PAGO - mANUALES1("DAUS").AcumuladoMensual
            mDIAS_PAGO = mDIAS_PAGO + mANUALES1("DIASO").AcumuladoMensual

            ' This reference × days value is rebuilt inside the uncaptured branch before it is
            ' used.
            Dim mSBMN_MDF As Double = IIf(mCONCEPTOS1("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            mSBMN_MDF = mSBMN_MDF * mDIAS_NORMAL

            ' A captured Cap1 is treated as a monthly amount and prorated by days. Category C
            ' divides by 30, others by calendar days. Example: Cap1 600 over 14 days gives 280 for
            ' C, and 270.97 for others in a 31-day month.
            If mCONCEPTOS1("45A").Capturado Then

                If mTRABAJADOR1.ClaveCompania.Trim = "001" Or mTRABAJADOR1.ClaveCompania.Trim = "004" Then 'Expertos
                    If mTRABAJADOR1.CategoriaFactor.Trim = "C" Then
                        mCONCEPTOS1("45A").Total = (mCONCEPTOS1("45A").Cap1 / 30) * mDIAS_NORMAL
                    Else
                        mCONCEPTOS1("45A").Total = (mCONCEPTOS1("45A").Cap1 / mDIAS_MES) * mDIAS_NORMAL
                    End If
                End If

                ' Company 005 is handled only for branch codes 005 and 012. Other 005 branches
                ' keep 0.
                If mTRABAJADOR1.ClaveCompania.Trim = "005" And mTRABAJADOR1.ClaveSucursal.Trim = "005" Then 'PROMOCION
                    If mTRABAJADOR1.CategoriaFactor.Trim = "C" Then
                        mCONCEPTOS1("45A").Total = (mCONCEPTOS1("45A").Cap1 / 30) * mDIAS_NORMAL
                    Else
                        mCONCEPTOS1("45A").Total = (mCONCEPTOS1("45A").Cap1 / mDIAS_MES) * mDIAS_NORMAL
                    End If
                End If

                If mTRABAJADOR1.ClaveCompania.Trim = "005" And mTRABAJADOR1.ClaveSucursal.Trim = "012" Then 'PROMOCION ADMINISTRATIVO
                    If mTRABAJADOR1.CategoriaFactor.Trim = "C" Then
                        mCONCEPTOS1("45A").Total = (mCONCEPTOS1("45A").Cap1 / 30) * mDIAS_NORMAL
                    Else
                        mCONCEPTOS1("45A").Total = (mCONCEPTOS1("45A").Cap1 / mDIAS_MES) * mDIAS_NORMAL
                    End If
                End If

                ' Codes 002 and 003 share the same proration rule.
                If mTRABAJADOR1.ClaveCompania.Trim = "002" Or mTRABAJADOR1.ClaveCompania.Trim = "003" Then
                    If mTRABAJADOR1.CategoriaFactor.Trim = "C" Then
                        mCONCEPTOS1("45A").Total = (mCONCEPTOS1("45A").Cap1 / 30) * mDIAS_NORMAL
                    Else
                        mCONCEPTOS1("45A").Total = (mCONCEPTOS1("45A").Cap1 / mDIAS_MES) * mDIAS_NORMAL
                    End If
                End If

                ' For 006, only category S is prorated when captured, and always by calendar days.
                If mTRABAJADOR1.ClaveCompania.Trim = "006" AndAlso mTRABAJADOR1.CategoriaFactor.Trim = "S" Then
                    mCONCEPTOS1("45A").Total = (mCONCEPTOS1("45A").Cap1 / mDIAS_MES) * mDIAS_NORMAL
                End If

            Else  'NO CAPTURADO
                ' Without capture, only company 006 category C gets an amount. It is 10% of daily
                ' salary per day, capped at the reference × days. Example: salary 500 over 14 days
                ' gives 700. With a reference of 100 the cap is 1400, so 700 stands.
                If mTRABAJADOR1.ClaveCompania.Trim = "006" AndAlso mTRABAJADOR1.CategoriaFactor.Trim = "C" Then
                    mSBMN_MDF = IIf(mCONCEPTOS1("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    mSBMN_MDF = mSBMN_MDF * mDIAS_NORMAL
                    ' Math.Round with no mode rounds halves to the nearest even whole number.
                    mSBMN_MDF = Math.Round(mSBMN_MDF, 0)
                    mCONCEPTOS1("45A").Total = (mTRABAJADOR1.SueldoDiario * 0.1) * mDIAS_NORMAL
                    If mCONCEPTOS1("45A").Total > mSBMN_MDF Then mCONCEPTOS1("45A").Total = mSBMN_MDF
                End If
            End If
            mCONCEPTOS1("45A").Exento = 0
            mCONCEPTOS1("45A").Gravado = mCONCEPTOS1("45A").Total - mCONCEPTOS1("45A").Exento

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes 46 only when Subsidio_Incap is nonzero. The first nonzero capture wins: Cap1 is
    ''' days at 40% of daily salary, Cap2 is days at full salary, and Cap3 is a direct amount.
    ''' Example: salary 400 with Cap1 = 3 gives 480.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
            If gPARAMS02.Subsidio_Incap <> 0 Then
                If mCONCEPTOS1("46").Cap1 <> 0 Then
                    mCONCEPTOS1("46").Total = mTRABAJADOR1.SueldoDiario * 0.4 * mCONCEPTOS1("46").Cap1
                ElseIf mCONCEPTOS1("46").Cap2 <> 0 Then
                    mCONCEPTOS1("46").Total = mTRABAJADOR1.SueldoDiario * mCONCEPTOS1("46").Cap2
                ElseIf mCONCEPTOS1("46").Cap3 <> 0 Then
                    mCONCEPTOS1("46").Total = mCONCEPTOS1("46").Cap3
                End If

                ' Mode 1 makes it fully taxable and mode 2 fully exempt. Any other value leaves
                ' Exento and Gravado untouched. The amount is not added to PGR1 or PSGR here.
                If gPARAMS02.Subsidio_Incap = 1 Then
                    mCONCEPTOS1("46").Exento = 0
                    mCONCEPTOS1("46").Gravado = mCONCEPTOS1("46").Total
                End If

                If gPARAMS02.Subsidio_Incap = 2 Then
                    mCONCEPTOS1("46").Exento = mCONCEPTOS("46").Total
                    mCONCEPTOS1("46").Gravado = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 50 takes the first nonzero capture. If all captures are zero, Total keeps its
    ''' previous value and is still added to PGR1.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTOS1("50").Cap1 <> 0 Then
                mCONCEPTOS1("50").Total = mCONCEPTOS1("50").Cap1
            ElseIf mCONCEPTOS1("50").Cap2 <> 0 Then
                mCONCEPTOS1("50").Total = mCONCEPTOS1("50").Cap2
            ElseIf mCONCEPTOS1("50").Cap3 <> 0 Then
                mCONCEPTOS1("50").Total = mCONCEPTOS1("50").Cap3
            End If
            ' Adding to PGR1 puts this amount into the taxable base that d_51_ISPT_ builds.
            mCONCEPTOS1("PGR1").Total += mCONCEPTOS("50").Total
            mCONCEPTOS1("50").Exento = 0
            mCONCEPTOS1("50").Gravado = mCONCEPTOS1("50").Total - mCONCEPTOS1("50").Exento

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same capture order as concept 50, and likewise adds the result to PGR1 as fully
    ''' taxable.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTOS1("56B").Cap1 <> 0 Then
                mCONCEPTOS1("56B").Total = mCONCEPTOS1("56B").Cap1
            ElseIf mCONCEPTOS1("56B").Cap2 <> 0 Then
                mCONCEPTOS1("56B").Total = mCONCEPTOS1("56B").Cap2
            ElseIf mCONCEPTOS1("56B").Cap3 <> 0 Then
                mCONCEPTOS1("56B").Total = mCONCEPTOS1("56B").Cap3
            End If

            mCONCEPTOS1("PGR1").Total += mCONCEPTOS("56B").Total
            mCONCEPTOS1("56B").Exento = 0
            mCONCEPTOS1("56B").Gravado = mCONCEPTOS1("56B").Total - mCONCEPTOS1("56B").Exento
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies Cap1 into 890Z only when captured. Exento and Gravado are not set.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTOS1("890Z").Capturado Then
                mCONCEPTOS1("890Z").Total = mCONCEPTOS1("890Z").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like 890Z, but for the 590Z deduction.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTOS1("590Z").Capturado Then
                mCONCEPTOS1("590Z").Total = mCONCEPTOS1("590Z").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets 51B, the tax on concepts 08A, 31 and 31A whose Reglamento is 86. For each one, the
    ''' monthly share of the amount is added to the monthly salary. The extra tax that share causes,
    ''' divided by the share, gives a rate, and that rate is applied to the whole amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mIMPUESTO1 As New CLS_IMPUESTOS     'INSTANCIA IMPUESTOS
        Dim mIMPUESTO2 As New CLS_IMPUESTOS     'INSTANCIA IMPUESTOS
        Dim mIMPUESTO3 As New CLS_IMPUESTOS     'INSTANCIA IMPUESTOS
        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mDIAS_MES As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            ' The monthly salary is taken as 30 daily salaries, whatever the calendar month
            ' length.
            Dim mSUELDO_NORMAL As Double = mTRABAJADOR.SueldoDiario * 30
            Dim mACUMULADO_PTU As Double = 0

            Dim mISPT, mIMPORTE, mIMPORTE_MENSUAL, mSUELDO_MES, mSUELDO_MES_PTU, mBASE_ISPT_PTU, mISPT_BASE, mISPT_BASE_PTU, mTASA_PTU As Double
            Dim mISPTx, mISPT_PCP As Double
            Dim mTOTAL_PTU_REGLAMENTO_86 As Double
            Dim mTOTAL_PCP_REGLAMENTO_86 As Double
            mTOTAL_PTU_REGLAMENTO_86 = 0
            mTOTAL_PCP_REGLAMENTO_86 = 0

            ' Tax on the salary alone is the baseline that each concept's tax is compared against.
            mIMPUESTO1.CalculoReglamento113SinSubsEmp_(mSUELDO_NORMAL)


            ' A captured Cap1 becomes 51B directly and skips every calculation below.
            If mCONCEPTOS1("51B").Capturado Then
                mCONCEPTOS1("51B").Total = mCONCEPTOS1("51B").Cap1
            Else


                If mCONCEPTOS1("08A").Reglamento = 86 Then
                    mIMPORTE = mCONCEPTOS1("08A").Total
                    ' Monthly share of the amount. Example: 3650 / 365 × 30.4 = 304.
                    mIMPORTE_MENSUAL = mIMPORTE / 365 * 30.4
                    mSUELDO_MES_PTU = mSUELDO_NORMAL + mIMPORTE_MENSUAL
                    mIMPUESTO2.CalculoReglamento113SinSubsEmp_(mSUELDO_MES_PTU)
                    ' Example: if the extra tax on that 304 is 60, the rate is about 0.197, and
                    ' 3650 × 0.197 ≈ 720.
                    mBASE_ISPT_PTU = mIMPUESTO2.ISPT - mIMPUESTO1.ISPT

                    ' A zero monthly share would divide by zero, so it contributes nothing
                    ' instead.
                    If mIMPORTE_MENSUAL <> 0 Then
                        mTASA_PTU = mBASE_ISPT_PTU / mIMPORTE_MENSUAL
                        ' The 08A result goes into its own PCP total. The 31 and 31A results add
                        ' into the PTU total, and the two totals are summed at the end.
                        mTOTAL_PCP_REGLAMENTO_86 = mIMPORTE * mTASA_PTU
                    Else
                        mTOTAL_PCP_REGLAMENTO_86 = 0

                    End If
                Else
                    mTOTAL_PCP_REGLAMENTO_86 = 0
                End If

                If mCONCEPTOS1("31").Reglamento = 86 Then
                    ' For 31, only the part not exempted through EX31 is taxed.
                    mIMPORTE = mCONCEPTOS1("31").Total - mCONCEPTOS1("EX31").Total
                    mIMPORTE_MENSUAL = mIMPORTE / 365 * 30.4

                    mSUELDO_MES_PTU = mSUELDO_NORMAL + mIMPORTE_MENSUAL
                    mIMPUESTO2.CalculoReglamento113SinSubsEmp_(mSUELDO_MES_PTU)
                    mBASE_ISPT_PTU = mIMPUESTO2.ISPT - mIMPUESTO1.ISPT

                    If mIMPORTE_MENSUAL <> 0 Then
                        mTASA_PTU = mBASE_ISPT_PTU / mIMPORTE_MENSUAL
                        mTOTAL_PTU_REGLAMENTO_86 = mTOTAL_PTU_REGLAMENTO_86 + (mIMPORTE * mTASA_PTU)
                    Else
                        mTOTAL_PTU_REGLAMENTO_86 = mTOTAL_PTU_REGLAMENTO_86 + 0
                    End If
                Else
                    mTOTAL_PTU_REGLAMENTO_86 = mTOTAL_PTU_REGLAMENTO_86 + 0
                End If

                If mCONCEPTOS1("31A").Reglamento = 86 Then
                    mIMPORTE = mCONCEPTOS1("31A").Total
                    mIMPORTE_MENSUAL = mIMPORTE / 365 * 30.4
                    mSUELDO_MES_PTU = mSUELDO_NORMAL + mIMPORTE_MENSUAL
                    mIMPUESTO2.CalculoReglamento113SinSubsEmp_(mSUELDO_MES_PTU)
                    mBASE_ISPT_PTU = mIMPUESTO2.ISPT - mIMPUESTO1.ISPT

                    If mIMPORTE_MENSUAL <> 0 Then
                        mTASA_PTU = mBASE_ISPT_PTU / mIMPORTE_MENSUAL
                        mTOTAL_PTU_REGLAMENTO_86 = mTOTAL_PTU_REGLAMENTO_86 + (mIMPORTE * mTASA_PTU)
                    Else
                        mTOTAL_PTU_REGLAMENTO_86 = mTOTAL_PTU_REGLAMENTO_86 + 0
                    End If
                Else
                    mTOTAL_PTU_REGLAMENTO_86 = mTOTAL_PTU_REGLAMENTO_86 + 0
                End If
                mCONCEPTOS1("51B").Total = mTOTAL_PTU_REGLAMENTO_86 + mTOTAL_PCP_REGLAMENTO_86
                ' A negative result is floored at zero.
                If mCONCEPTOS1("51B").Total < 0 Then mCONCEPTOS1("51B").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Passes the work to CalculaISRNominaSegunTabla. Because the method is Overridable, a derived
    ''' class can replace it.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the tax IMP1 and the subsidy credit CRED from PGR1 + PSGR. It then nets them into
    ''' 51 (tax to withhold) or 51A (a negative credit). At month end it reconciles against what
    ''' earlier periods already charged.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODO1 As CLS_PERIODO = mPERIODO
            Dim mANUALES1 As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mLIMITE_INF, mCUOTA_FIJA, mEXCEDENTE, mISPT_EXCEDENTE, mCUOTA_FIJA_SUBSIDIO, mPERCEPCIONES, mCRED As Double
            Dim mISPT_PCP As Double
            Dim mISPT_PCP1 As Double
            Dim mIMPORTE_SUBSIDIO As Double
            Dim mDIAS_PERIODO, mDIAS_NORMAL As Double
            Dim mDAUS1 As Double

            ' DiasProyecta is the period length used to project the base to a month and scale it
            ' back.
            mDIAS_PERIODO = gPARAMS02.DiasProyecta
            ' This day count adds DIASC, unlike the voucher methods, which use DIASO.
            mDIAS_NORMAL = (mCONCEPTOS1("DVIG").Total + mCONCEPTOS1("SEPD").Total + mCONCEPTOS1("DPEND").Total + mCONCEPTOS1("DVAC").Total)
            mDIAS_NORMAL = mDIAS_NORMAL + mCONCEPTOS1("DIASC").Total
            mDIAS_NORMAL = mDIAS_NORMAL - mCONCEPTOS1("DAUS").Total

            Dim mDIAS_NORMAL_MENSUAL As Double
            mDIAS_NORMAL_MENSUAL = (mANUALES1("DVIG").AcumuladoMensual + mANUALES1("SEPD").AcumuladoMensual + mANUALES1("DPEND").AcumuladoMensual + mANUALES1("DVAC").AcumuladoMensual + mANUALES1("DIASC").AcumuladoMensual)
            mDIAS_NORMAL_MENSUAL = mDIAS_NORMAL_MENSUAL - mANUALES1("DAUS").AcumuladoMensual


            ' With no taxable income, IMP1, SUBS and CRED are cleared.
            If mCONCEPTOS1("PGR1").Total + mCONCEPTOS1("PSGR").Total > 0 Then
                If mPERIODO1.IsMesFin Then
                    ' Month end taxes the real month total (earlier periods plus this one). Other
                    ' periods project it: the sum is divided by this period's days plus the month's
                    ' earlier days and multiplied by the projection days. Example on a month's first
                    ' period: 6000 / 15 x 30 = 12000. Zero days give a base of 0.
                    mPERCEPCIONES = IIf(mDIAS_NORMAL > 0, mANUALES1("PGR1").AcumuladoMensual + mCONCEPTOS1("PGR1").Total + mANUALES1("PSGR").AcumuladoMensual + mCONCEPTOS1("PSGR").Total, 0)
                Else
                    mPERCEPCIONES = IIf(mDIAS_NORMAL > 0, ((mANUALES1("PGR1").AcumuladoMensual + mCONCEPTOS1("PGR1").Total + mANUALES1("PSGR").AcumuladoMensual + mCONCEPTOS1("PSGR").Total) / (mDIAS_NORMAL + mDIAS_NORMAL_MENSUAL)) * mDIAS_PERIODO, 0)
                End If

                ' A captured PGR1 replaces both the PGR1 total and the base, with no projection
                ' and no PSGR.
                If mCONCEPTOS1("PGR1").Cap1 <> 0 Then
                    mCONCEPTOS1("PGR1").Total = mCONCEPTOS1("PGR1").Cap1
                    mPERCEPCIONES = mCONCEPTOS1("PGR1").Total
                ElseIf mCONCEPTOS1("PGR1").Cap2 <> 0 Then
                    mCONCEPTOS1("PGR1").Total = mCONCEPTOS1("PGR1").Cap2
                    mPERCEPCIONES = mCONCEPTOS1("PGR1").Total
                ElseIf mCONCEPTOS1("PGR1").Cap3 <> 0 Then
                    mCONCEPTOS1("PGR1").Total = mCONCEPTOS1("PGR1").Cap3
                    mPERCEPCIONES = mCONCEPTOS1("PGR1").Total
                End If
                ' Tables 113 and 115 are looked up by the base and supply the tax bracket and the
                ' subsidy quota.
                Dim mTABLA1 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mPERCEPCIONES)
                Dim mTABLA2 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mPERCEPCIONES)
                Dim mTABLA3 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mPERCEPCIONES)

                mLIMITE_INF = mTABLA1.LimiteInferior
                mCUOTA_FIJA = mTABLA1.CuotaFija
                mEXCEDENTE = (mTABLA1.Excedente / 100) 'Porciento

                ' Tax = (base - lower limit) × rate + fixed fee. Example: base 12000, limit 10000,
                ' rate 20 and fee 1000 give 2000 × 0.20 + 1000 = 1400.
                mISPT_EXCEDENTE = ((mPERCEPCIONES - mLIMITE_INF) * mEXCEDENTE) + mCUOTA_FIJA

                ' At month end, IMP1 already charged this month is subtracted. Otherwise the
                ' projected tax is scaled back to this period's days. Example: 1400 / 30 × 15 =
                ' 700.
                If mPERIODO1.IsMesFin Then
                    mISPT_EXCEDENTE = mISPT_EXCEDENTE - mANUALES1("IMP1").AcumuladoMensual
                Else
                    mISPT_EXCEDENTE = (mISPT_EXCEDENTE / mDIAS_PERIODO) * mDIAS_NORMAL
                End If

                mCONCEPTOS1("IMP1").Total = mISPT_EXCEDENTE
                ' A captured IMP1 overrides the computed tax.
                If mCONCEPTOS1("IMP1").Capturado Then mCONCEPTOS1("IMP1").Total = mCONCEPTOS1("IMP1").Cap1

                mCONCEPTOS1("SUBS").Total = 0

                mCUOTA_FIJA_SUBSIDIO = mTABLA3.CuotaFija

                If mPERIODO1.IsMesFin Then
                    ' At month end, credit already given is removed and the rest is prorated by
                    ' this period's days. Example: 300 - 150 = 150, and 150 / 15 × 15 = 150.
                    mCUOTA_FIJA_SUBSIDIO = mCUOTA_FIJA_SUBSIDIO - mANUALES1("CRED").AcumuladoMensual
                    mCUOTA_FIJA_SUBSIDIO = (mCUOTA_FIJA_SUBSIDIO / mPERIODO1.Dias) * mDIAS_NORMAL
                Else
                    mCUOTA_FIJA_SUBSIDIO = (mCUOTA_FIJA_SUBSIDIO / mDIAS_PERIODO) * mDIAS_NORMAL
                End If
                mCONCEPTOS1("CRED").Total = mCUOTA_FIJA_SUBSIDIO

                ' A captured CRED overrides the computed credit.
                If mCONCEPTOS1("CRED").Capturado Then mCONCEPTOS1("CRED").Total = mCONCEPTOS1("CRED").Cap1
            Else
                mCONCEPTOS1("IMP1").Total = 0
                mCONCEPTOS1("SUBS").Total = 0
                mCONCEPTOS1("CRED").Total = 0
            End If

            ' A positive net goes to 51. A negative net stays negative in 51A. A net of exactly
            ' zero leaves both as they were.
            mISPT_PCP = mCONCEPTOS1("IMP1").Total - mCONCEPTOS1("CRED").Total

            If mISPT_PCP > 0 Then
                mCONCEPTOS1("51").Total = mISPT_PCP
                mCONCEPTOS1("51A").Total = 0
            ElseIf mISPT_PCP < 0 Then
                mCONCEPTOS1("51").Total = 0
                mCONCEPTOS1("51A").Total = mISPT_PCP
            End If

            ' The month-end adjustment runs only when PERC is positive.
            If mPERIODO1.IsMesFin And mCONCEPTOS1("PERC").Total > 0 Then
                Dim mDIAS_MES As Integer
                mDIAS_MES = Date.DaysInMonth(Year(mPERIODO1.FechaInicial), Month(mPERIODO1.FechaInicial))
                Dim mDIAS_TRABAJADOS As Double
                mDIAS_TRABAJADOS = 0

                ' Worked days cover this period and the month's earlier periods, minus absences
                ' and incapacity days. Incapacity days are taken as absolute values, so negative
                ' entries still reduce the count.
                mDIAS_TRABAJADOS = mDIAS_TRABAJADOS + mCONCEPTOS1("DVIG").Total + mCONCEPTOS1("SEPD").Total + mCONCEPTOS1("DPEND").Total + mCONCEPTOS1("DVAC").Total
                mDIAS_TRABAJADOS = (mDIAS_TRABAJADOS) - (mCONCEPTOS1("DAUS").Total + IIf(mCONCEPTOS1("DINCAP").Total < 0, mCONCEPTOS1("DINCAP").Total * -1, mCONCEPTOS1("DINCAP").Total))
                mDIAS_TRABAJADOS = mDIAS_TRABAJADOS + mANUALES1("DVIG").AcumuladoMensual + mANUALES1("SEPD").AcumuladoMensual + mANUALES1("DPEND").AcumuladoMensual + mANUALES1("DVAC").AcumuladoMensual
                mDIAS_TRABAJADOS = (mDIAS_TRABAJADOS) - (mANUALES1("DAUS").AcumuladoMensual + IIf(mANUALES1("DINCAP").AcumuladoMensual < 0, mANUALES1("DINCAP").AcumuladoMensual * -1, mANUALES1("DINCAP").AcumuladoMensual))


                ' When month-end tax goes negative and the worker has Aplica_Dev_ISR, the excess
                ' is refunded through 800, and 51A becomes the credit prorated by worked days.
                ' Example: CRED 300 in a 31-day month with 31 worked days gives -300.
                If mTRABAJADOR1.Aplica_Dev_ISR And mCONCEPTOS1("IMP1").Total < 0 Then
                    mCONCEPTOS1("800").Total = mCONCEPTOS1("IMP1").Total * -1
                    mCONCEPTOS1("51").Total = 0
                    mCONCEPTOS1("51A").Total = (mCONCEPTOS1("CRED").Total / mDIAS_MES) * mDIAS_TRABAJADOS * -1
                    If mCONCEPTOS1("PERC").Total <= 0 Then
                        mCONCEPTOS1("IMP1").Total = 0
                        mCONCEPTOS1("CRED").Total = 0
                        mCONCEPTOS1("800").Total = 0
                    End If
                ElseIf Not mTRABAJADOR1.Aplica_Dev_ISR And mCONCEPTOS1("IMP1").Total < 0 Then
                    mCONCEPTOS1("IMP1").Total = 0
                    mCONCEPTOS1("CRED").Total = 0
                    mCONCEPTOS1("51").Total = 0
                    mCONCEPTOS1("51A").Total = 0
                End If
            End If

            ' Captured 51 or 51A override everything above. If both are captured, 51A wins because
            ' it is applied last.
            If mCONCEPTOS1("51").Capturado Then
                mCONCEPTOS1("51").Total = mCONCEPTOS1("51").Cap1
                mCONCEPTOS1("51A").Total = 0
            End If

            If mCONCEPTOS1("51A").Capturado Then
                mCONCEPTOS1("51").Total = 0
                mCONCEPTOS1("51A").Total = mCONCEPTOS1("51A").Cap1
            End If


        Catch ex As Exception
            ' The message includes the worker's key.
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

End Class
