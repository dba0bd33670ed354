' Computes payroll deduction concepts 52 through 65D for one worker in one period. It reads and
' writes Total, Saldo and Cap3 on entries of a shared concept collection keyed by code. Most
' methods follow the same pattern: manually captured amounts in Cap1, Cap2 or Cap3 win, and
' otherwise a formula runs over other concept totals, worker salary fields and gPARAMS02
' parameters. Several formulas read totals that other concepts produce, so day counts, perceptions
' and d_52_Imss must already have run for the period before d_55 and the day-based deductions are
' called. No method sets a return value, and each catches its own exceptions and shows them in a
' message box, keeping any totals written before the failure.
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL.CnnSQL_
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.PERCEPCIONES

Partial Public Class CLS_WELNOMEX
    Implements I_FORMULARIO
#Region "Percepciones"

    ''' <summary>
    ''' Computes concept 52 from the integrated daily salary and the newest dbPORCIMSS rate row by
    ''' summing five components. One is a fee on the salary above three minimums, two are flat
    ''' percentage fees, and two are fees whose salary base is capped at a multiple of
    ''' SalarioMinimoDf.
    ''' </summary>
    Public Function d_52_Imss _
    ( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
    )

        Try
            ' These initializers run before any branch, so anything GetSalarioMinimo_ or the DVIG
            ' lookup throws goes straight to the Catch before concept 52 is touched.
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS, _
            mPERIODO_ As CLS_PERIODO = mPERIODO, _
            mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR, _
            mCONCEPTO_ As CLS_CONCEPTO, _
            mSALARIO_MINIMO As Double = gPARAMS02.SalarioMinimoDf, _
            mSALARIO_MINIMO_GENERAL As Double = GetSalarioMinimo_(mTRABAJADOR_, mPERIODO_), _
            mMESDIASxMES As Double = _
                                       DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial)), _
            mTOTAL_DIAS_TRABAJADOS_IMMS As Integer = CInt(mCONCEPTOS_.Item("DVIG").Total), _
            mSUELDOS As Double, mSUELDOS_ANTES_SEPTIMO_DIA, mTOTAL_SEPTIMO_DIA As Double, _
            mSDOB As Double, mtotal_ded_a As Double

            Dim mDIAS_AUSENCIA_IMSS As Integer, _
            mTOTAL_DIAS_TRABAJADOS_MENSUAL As Integer, _
            mDIAS_INCAPACIDAD As Integer, mPCT_BASICA As Double, mPCT_RIESGO As Double, _
            mPCT_CAPITAL As Double, mPCT_INVALIDEZT As Double, mPCTCUOTASIMSSATRABAJADOR As Double, _
            mVEZES_SALARIO_MINIMO_DF As Integer, mMESES_ANO_TRABAJADOS As Integer, _
            rsPORCIMSS_() As DataRow

            mCONCEPTO_ = mCONCEPTOS.Item("52")
            Dim mDaMinimo As Double = 0, _
               mDivisor1 As Double, mDivisor As Double = 0 _
               , mMENSUAL As Double = 0, mFormula As String, mDias As Double = 0


            ' Captured amounts take precedence in the order Cap1, Cap2, Cap3, and the first
            ' non-zero one becomes the total; if all three are zero the total is forced to 0
            ' rather than left as it was.
            If mCONCEPTO_.Capturado Then
                If mCONCEPTO_.Cap1 <> 0 Then

                    mCONCEPTO_.Total = mCONCEPTO_.Cap1

                ElseIf mCONCEPTO_.Cap2 <> 0 Then
                    mCONCEPTO_.Total = mCONCEPTO_.Cap2
                ElseIf mCONCEPTO_.Cap3 <> 0 Then
                    mCONCEPTO_.Total = mCONCEPTO_.Cap3
                Else
                    mCONCEPTO_.Total = 0
                End If
            ElseIf mTRABAJADOR_.SueldoDiario <= mSALARIO_MINIMO_GENERAL Then
                mCONCEPTOS_.Item("52").Total = 0
            Else


                mMENSUAL = ((mCONCEPTOS_("DVAC").Total * mCONCEPTOS_("21").Total) + mCONCEPTOS_("30").Total) / 365 'Prima dominical

                mDivisor = ((mCONCEPTOS_("10").Total + mCONCEPTOS_("19").Total + mCONCEPTOS_("18").Total + _
                          mCONCEPTOS_("17").Total + mCONCEPTOS_("45").Total) / (mTRABAJADOR_.DiasTrabajados))


                ' Every component below uses the integrated daily salary as its daily base.
                Dim mSEPTIMO_DIA As Double = mTRABAJADOR_.SueldoIntegrado

                Dim mFECHA As String = CStr(Now)
                ' The filter keeps rate rows dated no later than the current moment, newest first,
                ' so row 0 is the set in force now and the period dates play no part in choosing
                ' it. If no row matches, every percentage and multiplier stays 0 and every
                ' component comes out 0.
                rsPORCIMSS_ = dbPORCIMSS.Select("FECHA<='" & mFECHA & "'", "FECHA DESC")
                If rsPORCIMSS_.Length > 0 Then
                    With rsPORCIMSS_(0)
                        ' Each column falls back to 0 when null; cvst and ivst are read as
                        ' integers and used below as multiples of SalarioMinimoDf that cap the
                        ' salary base.
                        mPCT_BASICA = CDbl(IIf(Not IsDBNull(.Item("cpt")), .Item("cpt"), 0))
                        mPCT_RIESGO = CDbl(IIf(Not IsDBNull(.Item("pdt")), .Item("pdt"), 0))
                        mPCT_CAPITAL = CDbl(IIf(Not IsDBNull(.Item("crpt")), .Item("crpt"), 0))
                        mPCTCUOTASIMSSATRABAJADOR = CDbl(IIf(Not IsDBNull(.Item("ivt")), .Item("ivt"), 0))
                        mPCT_INVALIDEZT = CDbl(IIf(Not IsDBNull(.Item("cvt")), .Item("cvt"), 0))
                        mMESES_ANO_TRABAJADOS = CInt(IIf(Not IsDBNull(.Item("cvst")), .Item("cvst"), 0))
                        mVEZES_SALARIO_MINIMO_DF = CInt(IIf(Not IsDBNull(.Item("ivst")), .Item("ivst"), 0))
                    End With
                End If

                ' Paid days are DVIG + DPEND + DVAC + DPXP. CInt rounds the sum to the nearest
                ' integer with ties to even, so 14.5 becomes 14.
                mTOTAL_DIAS_TRABAJADOS_MENSUAL = CInt(mCONCEPTOS_.Item("DVIG").Total + mCONCEPTOS_.Item("DPEND").Total + mCONCEPTOS_.Item("DVAC").Total + mCONCEPTOS_.Item("DPXP").Total)
                ' DAUS absences are added to paid days for the first three components only; the
                ' two capped components charge paid days alone.
                mDIAS_AUSENCIA_IMSS = CInt(mCONCEPTOS_("DAUS").Total)
                mDIAS_INCAPACIDAD = CInt(mCONCEPTOS_("DINCAP").Total)

                ' Only the part of the daily base above three minimums is charged. With a base of
                ' 500, a minimum of 100, cpt 0.4, 15 paid days and no absences: (500 - 300) ×
                ' 0.004 × 15 = 12. A base below 300 would make this negative, hence the clamp to
                ' 0.
                mtotal_ded_a = (((mSEPTIMO_DIA - (mSALARIO_MINIMO * 3)) * (mPCT_BASICA / 100)) * (mTOTAL_DIAS_TRABAJADOS_MENSUAL + mDIAS_AUSENCIA_IMSS))

                If mtotal_ded_a < 0 Then
                    mtotal_ded_a = 0
                End If

                ' Both fees charge their percentage on the full daily base over paid days plus
                ' absences. With a base of 500, pdt 0.25 and 15 days, mSDOB = 500 × 0.0025 × 15 =
                ' 1.875.
                mSDOB = (mSEPTIMO_DIA * (mPCT_RIESGO / 100) * ((mTOTAL_DIAS_TRABAJADOS_MENSUAL + mDIAS_AUSENCIA_IMSS)))
                mSUELDOS = (mSEPTIMO_DIA * (mPCT_CAPITAL / 100) * ((mTOTAL_DIAS_TRABAJADOS_MENSUAL + mDIAS_AUSENCIA_IMSS)))

                ' The base for the ivt fee is capped at ivst times the minimum. With ivst 25 and a
                ' minimum of 100 the cap is 2500, so a base of 3000 is charged as 2500 × ivt% ×
                ' paid days, while a base of 500 is charged as 500 × ivt% × paid days.
                If mTRABAJADOR_.SueldoIntegrado >= (mVEZES_SALARIO_MINIMO_DF * mSALARIO_MINIMO) Then
                    mSUELDOS_ANTES_SEPTIMO_DIA = (mSALARIO_MINIMO * mVEZES_SALARIO_MINIMO_DF * (mPCTCUOTASIMSSATRABAJADOR / 100) * (mTOTAL_DIAS_TRABAJADOS_MENSUAL))

                Else
                    mSUELDOS_ANTES_SEPTIMO_DIA = (mTRABAJADOR_.SueldoIntegrado * (mPCTCUOTASIMSSATRABAJADOR / 100) * (mTOTAL_DIAS_TRABAJADOS_MENSUAL))

                End If

                ' This applies the same capping rule with cvst as the multiple and cvt as the
                ' rate. With cvst 0 from a missing rate row, the comparison always passes and the
                ' result is 0.
                If mTRABAJADOR_.SueldoIntegrado >= (mMESES_ANO_TRABAJADOS * mSALARIO_MINIMO) Then
                    mTOTAL_SEPTIMO_DIA = (mSALARIO_MINIMO * mMESES_ANO_TRABAJADOS * (mPCT_INVALIDEZT / 100) * (mTOTAL_DIAS_TRABAJADOS_MENSUAL))
                Else
                    mTOTAL_SEPTIMO_DIA = (mTRABAJADOR_.SueldoIntegrado * (mPCT_INVALIDEZT / 100) * (mTOTAL_DIAS_TRABAJADOS_MENSUAL))
                End If

                If mtotal_ded_a < 0 Then
                    mtotal_ded_a = 0
                End If
                ' The stored total is the sum of all five components, and 52A is reset to 0
                ' whenever the formula path runs.
                mCONCEPTOS_("52").Total = mtotal_ded_a + mSDOB + mSUELDOS + mSUELDOS_ANTES_SEPTIMO_DIA + mTOTAL_SEPTIMO_DIA
                mCONCEPTOS_("52A").Total = 0
            End If
        Catch ex As Exception
            ' The error is only reported, and concept 52 keeps whatever value it held when the
            ' failure happened.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the total of concept 45 into 53 unless 53 is captured. A captured non-zero Cap1 is
    ''' written to both 53 and 45, so the two end up equal either way, while a captured zero Cap1
    ''' leaves both totals unchanged.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_ _
    ( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
    )

        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTOS_.Item("53").Capturado Then
                If mCONCEPTOS_.Item("53").Cap1 <> 0 Then
                    mCONCEPTOS_.Item("53").Total = mCONCEPTOS_.Item("53").Cap1
                    mCONCEPTOS_.Item("45").Total = mCONCEPTOS_.Item("53").Cap1
                End If
            Else

                ' Concept 45 must already hold its final total for the period, since it is copied
                ' as is.
                mCONCEPTOS_.Item("53").Total = mCONCEPTOS_.Item("45").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concepts 54 and 54A both take the total of concept 42 unless 54 is captured. When captured,
    ''' a non-zero Cap1 goes to both and a zero Cap1 changes nothing. Saldo is refreshed only on the
    ''' formula path.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_ _
    ( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
    )

        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTOS_.Item("54").Capturado Then
                If mCONCEPTOS_.Item("54").Cap1 <> 0 Then
                    mCONCEPTOS_.Item("54").Total = mCONCEPTOS_.Item("54").Cap1
                    mCONCEPTOS_.Item("54A").Total = mCONCEPTOS_.Item("54").Cap1
                End If
            Else

                mCONCEPTOS_.Item("54").Total = mCONCEPTOS_.Item("42").Total
                mCONCEPTOS_.Item("54A").Total = mCONCEPTOS_.Item("42").Total


                ' Saldo is the annual accumulation plus this period's total, so 1200 accumulated
                ' plus 100 now gives 1300. Without an annual entry for 54, saldo is just this
                ' period's total. The lookup of 54 also decides the branch taken for 54A.
                If Not mANUALES.Item("54") Is Nothing Then
                    mCONCEPTOS_.Item("54").Saldo = mANUALES.Item("54").AcumuladoAnual + mCONCEPTOS_("54").Total
                    mCONCEPTOS_.Item("54A").Saldo = mANUALES.Item("54A").AcumuladoAnual + mCONCEPTOS_.Item("54A").Total
                Else
                    mCONCEPTOS_.Item("54").Saldo = mCONCEPTOS_("54").Total
                    mCONCEPTOS_.Item("54A").Saldo = mCONCEPTOS_("54A").Total
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured 55 takes Cap1 as is, even when it is zero. Otherwise the amount comes from
    ''' CLS_CONCEPTO.CalculaPensionAlimenticia, which receives the worker and period keys plus the
    ''' current totals of PERC, 51, 51A, 52 and NOGR, so those concepts must already be computed.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_ _
    ( _
       ByVal mTRABAJADOR As CLS_TRABAJADORc, _
         ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
    )
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS, _
                  mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR, _
                  mPERIODO_ As CLS_PERIODO = mPERIODO

            If mCONCEPTOS_.Item("55").Capturado Then
                mCONCEPTOS_.Item("55").Total = mCONCEPTOS_.Item("55").Cap1
            Else
                ' The basic kardex is loaded on the worker object only on the formula path, right
                ' before the shared calculation is invoked.
                mTRABAJADOR_.LoadKardexBasico()

                mCONCEPTOS_.Item("55").Total = _
                    CLS_CONCEPTO.CalculaPensionAlimenticia _
                    ( _
                        mTRABAJADOR_.ClaveCompania, _
                        mTRABAJADOR_.Clave, _
                        mPERIODO_.TipoNomina, _
                        mPERIODO_.Clave, _
                        mCONCEPTOS_.Item("PERC").Total, _
                        mCONCEPTOS_.Item("51").Total, _
                        mCONCEPTOS_.Item("51A").Total, _
                        mCONCEPTOS_.Item("52").Total, _
                        0, _
                        0, _
                        0, _
                        0, _
                        0, _
                        0, _
                        mCONCEPTOS_.Item("NOGR").Total _
                    )
            End If
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 56 from the worker's credit type and ValorCredito. It then tops the amount
    ''' up to the full monthly charge and adds the insurance parameter in the first period of a
    ''' bimester. Captured amounts follow Cap1, Cap2, Cap3 precedence, with 0 when all are zero.
    ''' </summary>
    Public Function d_56_CreditoInfonavit _
    ( _
             ByVal mTRABAJADOR As CLS_TRABAJADORc, _
             ByVal mPERIODO As CLS_PERIODO, _
             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
    )

        Try

            Dim mPERIODO_ As CLS_PERIODO = mPERIODO, mANUALES_ As CLS_COLLECTION_CONCEPTOS = mANUALES, mSUELDO As Double, mSALARIO_MINIMO As Double, _
            mMESDIAS As Double = Date.DaysInMonth(mPERIODO_.FechaInicial.Year, mPERIODO_.FechaInicial.Month), mTOTALCARGO As Double, mCONCEPTO_ As CLS_CONCEPTO, _
            mDIAS_INCAPACIDAD As Double

            mCONCEPTO_ = mCONCEPTOS.Item("56")



            If mCONCEPTO_.Capturado Then
                If mCONCEPTO_.Cap1 <> 0 Then
                    mCONCEPTO_.Total = mCONCEPTO_.Cap1
                ElseIf mCONCEPTO_.Cap2 <> 0 Then
                    mCONCEPTO_.Total = mCONCEPTO_.Cap2
                ElseIf mCONCEPTO_.Cap3 <> 0 Then
                    mCONCEPTO_.Total = mCONCEPTO_.Cap3
                Else
                    mCONCEPTO_.Total = 0


                End If
            Else

                ' DVIG days drive types 2 and 3, while types 1 and 4 use DVIG plus DVAC. Any other
                ' type leaves the total as it was and mTOTALCARGO at 0, so no top-up follows.
                mDIAS_INCAPACIDAD = mCONCEPTOS.Item("DVIG").Total
                If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                    ' Types 1 and 4 treat ValorCredito as a percentage of integrated salary. A
                    ' value of 20 on a daily 500 over 15 days gives 20 × 500 × 15 / 100 = 1500,
                    ' and the monthly charge for a 31-day month is 500 × 31 × 0.2 = 3100.
                    mCONCEPTO_.Total = (((mTRABAJADOR.ValorCredito) * (mTRABAJADOR.SueldoIntegrado * (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total))) / 100)
                    mTOTALCARGO = (mTRABAJADOR.SueldoIntegrado * (mMESDIAS) * (mTRABAJADOR.ValorCredito / 100))
                ElseIf mTRABAJADOR.TipoCredito = 2 Then

                    ' Type 2 prorates a fixed monthly amount by DVIG over the days of the month:
                    ' 900 / (30 / 15) = 450. With 0 DVIG days the inner Double division yields
                    ' infinity, so the total becomes 0 instead of raising.
                    mCONCEPTO_.Total = (mTRABAJADOR.ValorCredito / ((mMESDIAS) / mDIAS_INCAPACIDAD))
                    mTOTALCARGO = (mTRABAJADOR.ValorCredito)
                ElseIf mTRABAJADOR.TipoCredito = 3 Then
                    mSALARIO_MINIMO = gPARAMS02.SalarioMinimoDf
                    ' Type 3 treats ValorCredito as a count of minimums per month prorated by
                    ' DVIG. A minimum of 100, a value of 25, a 31-day month and 15 days give 2500
                    ' / 31 × 15 ≈ 1209.68.
                    mCONCEPTO_.Total = ((mSALARIO_MINIMO * mTRABAJADOR.ValorCredito) / (mMESDIAS)) * mDIAS_INCAPACIDAD
                    mTOTALCARGO = (mSALARIO_MINIMO * mTRABAJADOR.ValorCredito)
                End If

                Dim mTOPE_CARGO_MENSUAL As Double, mTOPE_DESCUENTO_MENSUAL As Double
                If mCONCEPTO_.Total > 0 Then

                    ' The shortfall is the monthly charge minus the month's accumulated deduction
                    ' and this period's amount. In the type 1 example with nothing accumulated it
                    ' is 3100 - 1500 = 1600, which is kept in Cap3 and added, bringing the total
                    ' to 3100.
                    mTOPE_DESCUENTO_MENSUAL = mTOTALCARGO - (mANUALES_.Item("56").AcumuladoMensual + mCONCEPTO_.Total)

                    If mTOPE_DESCUENTO_MENSUAL > 0 Then
                        mCONCEPTO_.Cap3 = mTOPE_DESCUENTO_MENSUAL
                        mCONCEPTO_.Total += mTOPE_DESCUENTO_MENSUAL
                    End If




                End If

                ' The bimester insurance amount is added after the top-up and only when something
                ' is deducted, so it never counts toward the monthly charge.
                If mPERIODO_.IsBimestreInicio AndAlso mCONCEPTO_.Total > 0 Then
                    mCONCEPTO_.Total += gPARAMS02.PolizaSeguroInfonavit
                End If

            End If
        Catch exc As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1, Cap2 and Cap3 are tried in that order and the first non-zero one becomes the total.
    ''' Capturado is not consulted, and when all three are zero the previous total stays.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_ _
    ( _
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
    )
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTOS_.Item("56A").Cap1 <> 0 Then
                mCONCEPTOS_.Item("56A").Total = mCONCEPTOS_.Item("56A").Cap1
            ElseIf mCONCEPTOS_.Item("56A").Cap2 <> 0 Then
                mCONCEPTOS_.Item("56A").Total = mCONCEPTOS_.Item("56A").Cap2
            ElseIf mCONCEPTOS_.Item("56A").Cap3 <> 0 Then
                mCONCEPTOS_.Item("56A").Total = mCONCEPTOS_.Item("56A").Cap3
            End If
        Catch exc As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & exc.Message)
        End Try
    End Function


    ''' <summary>
    ''' Cap1 wins when it is non-zero or the concept is captured, so a captured entry with Cap1 of 0
    ''' sets the total to 0 even if Cap2 or Cap3 hold values. An uncaptured entry with all caps at
    ''' zero keeps its previous total.
    ''' </summary>
    Public Function d_57_FONACOT_ _
    ( _
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
    )
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTOS_.Item("57").Cap1 <> 0 Or mCONCEPTOS_.Item("57").Capturado Then
                mCONCEPTOS_.Item("57").Total = mCONCEPTOS_.Item("57").Cap1
            ElseIf mCONCEPTOS_.Item("57").Cap2 <> 0 Then
                mCONCEPTOS_.Item("57").Total = mCONCEPTOS_.Item("57").Cap2
            ElseIf mCONCEPTOS_.Item("57").Cap3 <> 0 Then
                mCONCEPTOS_.Item("57").Total = mCONCEPTOS_.Item("57").Cap3
            End If
        Catch exc As Exception
            MessageBox.Show("d_57_FONACOT_ : " & exc.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured entry uses Cap1, or 0 when Cap1 is zero. Otherwise the fixed CuotaSindicalMonto
    ''' is charged only in the last period of the month, to workers whose trimmed type is "SA" and
    ''' whose concept 01 total is positive; in every other case the total is not written.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_ _
    ( _
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
    )
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS, mPERIODO_ As CLS_PERIODO = mPERIODO

            If mCONCEPTOS_.Item("58").Capturado Then
                If mCONCEPTOS_.Item("58").Cap1 <> 0 Then
                    mCONCEPTOS_.Item("58").Total = mCONCEPTOS_.Item("58").Cap1
                Else

                    mCONCEPTOS_.Item("58").Total = 0
                End If

            Else

                If mPERIODO_.IsMesFin Then
                    If mTRABAJADOR.TipoTrabajador.Trim = "SA" And mCONCEPTOS_("01").Total > 0 Then
                        mCONCEPTOS_.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If
                End If

            End If
        Catch exc As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uncaptured entries charge InscripcionSindical only to "SA" workers whose annual accumulated
    ''' PERC is still 0. Captured entries use Cap1, or 0 when it is zero.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_ _
    ( _
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
    )
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTOS_.Item("58A").Capturado Then
                If mCONCEPTOS_.Item("58A").Cap1 <> 0 Then
                    mCONCEPTOS_.Item("58A").Total = mCONCEPTOS_.Item("58A").Cap1
                Else

                    mCONCEPTOS_.Item("58A").Total = 0
                End If

            Else

                If mTRABAJADOR.TipoTrabajador.Trim = "SA" And mANUALES.Item("PERC").AcumuladoAnual = 0 Then
                    mCONCEPTOS_.Item("58A").Total = gPARAMS02.InscripcionSindical
                End If

            End If
        Catch exc As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured entry uses Cap1, or 0 when Cap1 is zero. The threshold is twice the minimum plus
    ''' 20%, that is 2.4 × SalarioMinimoDf.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_ _
    ( _
          ByVal mTRABAJADOR As CLS_TRABAJADORc, _
          ByVal mPERIODO As CLS_PERIODO, _
          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
    )
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS, _
            mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR, _
            mSALARIO_MINIMO As Double = gPARAMS02.SalarioMinimoDf, _
            mNOMINA_MINIMO_ESTABLECIDO As Double = (mSALARIO_MINIMO * 2) * 1.2, _
            totdiast As Integer
            If mCONCEPTOS_.Item("59").Capturado Then
                If mCONCEPTOS_.Item("59").Cap1 <> 0 Then
                    mCONCEPTOS_.Item("59").Total = mCONCEPTOS_.Item("59").Cap1
                Else

                    mCONCEPTOS_.Item("59").Total = 0
                End If
            Else

                ' With a minimum of 100, a daily salary above 240 and the DescuentoComedor flag
                ' set, the charge is 20 per DVIG + DPEND day, so 15 days cost 300. Otherwise the
                ' total is not written.
                If (mTRABAJADOR_.SueldoDiario > mNOMINA_MINIMO_ESTABLECIDO) AndAlso gPARAMS02.DescuentoComedor Then
                    totdiast = CInt(mCONCEPTOS_("DVIG").Total + mCONCEPTOS_("DPEND").Total)
                    mCONCEPTOS_("59").Total = (mSALARIO_MINIMO * 0.2) * totdiast
                End If
            End If
        Catch exc As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uncaptured entries charge a fixed 30 to "SA" workers with any DVIG, DVAC or DPEND days; all
    ''' other workers keep their previous total.
    ''' </summary>
    Public Function d_60_SEGVIDAMONT_ _
    ( _
             ByVal mTRABAJADOR As CLS_TRABAJADORc, _
             ByVal mPERIODO As CLS_PERIODO, _
             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
    )

        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            If mCONCEPTOS_.Item("60").Capturado Then
                If mCONCEPTOS_.Item("60").Cap1 <> 0 Then
                    mCONCEPTOS_.Item("60").Total = mCONCEPTOS_.Item("60").Cap1
                Else

                    mCONCEPTOS_.Item("60").Total = 0
                End If
            Else

                If mTRABAJADOR.TipoTrabajador.Trim = "SA" Then
                    Dim _DIASTRABAJADOS As Double = mCONCEPTOS_("DVIG").Total + mCONCEPTOS_("DVAC").Total + mCONCEPTOS_("DPEND").Total
                    If _DIASTRABAJADOS > 0 Then
                        mCONCEPTOS_.Item("60").Total = 30
                    End If
                End If

            End If
        Catch exc As Exception
            MessageBox.Show("d_60_SEGVIDAMONT_() : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1, Cap2 and Cap3 are tried in order without checking Capturado, and all zeros leave the
    ''' total unchanged.
    ''' </summary>
    Public Function d_60A_SEG_VIDA_CONFI_ _
    ( _
             ByVal mTRABAJADOR As CLS_TRABAJADORc, _
             ByVal mPERIODO As CLS_PERIODO, _
             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
    )
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTOS_.Item("60A").Cap1 <> 0 Then
                mCONCEPTOS_.Item("60A").Total = mCONCEPTOS_.Item("60A").Cap1
            ElseIf mCONCEPTOS_.Item("60A").Cap2 <> 0 Then
                mCONCEPTOS_.Item("60A").Total = mCONCEPTOS_.Item("60A").Cap2
            ElseIf mCONCEPTOS_.Item("60A").Cap3 <> 0 Then
                mCONCEPTOS_.Item("60A").Total = mCONCEPTOS_.Item("60A").Cap3
            End If
        Catch exc As Exception
            MessageBox.Show("d_60A_SEG_VIDA_CONFI_() : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' This uses the same Cap1, Cap2, Cap3 precedence as 60A, and the previous total stays when all
    ''' three are zero.
    ''' </summary>
    Public Function d_60B_DEDUCCION_COMP_PTU_ _
    ( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
    )
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTOS_.Item("60B").Cap1 <> 0 Then
                mCONCEPTOS_.Item("60B").Total = mCONCEPTOS_.Item("60B").Cap1
            ElseIf mCONCEPTOS_.Item("60B").Cap2 <> 0 Then
                mCONCEPTOS_.Item("60B").Total = mCONCEPTOS_.Item("60B").Cap2
            ElseIf mCONCEPTOS_.Item("60B").Cap3 <> 0 Then
                mCONCEPTOS_.Item("60B").Total = mCONCEPTOS_.Item("60B").Cap3
            End If
        Catch exc As Exception
            MessageBox.Show("d_60B_DEDUCCION_COMP_PTU_() : " & exc.Message)
        End Try
    End Function


    ''' <summary>
    ''' The advance is Cap1 days of daily salary plus a flat Cap2, recomputed on every call
    ''' regardless of Capturado. Two days at 400 plus 150 gives 950, and both caps at zero set the
    ''' total to 0.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_ _
    ( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
    )
        Try
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR, mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            mCONCEPTOS_.Item("61").Total = (mTRABAJADOR_.SueldoDiario * mCONCEPTOS_.Item("61").Cap1) + _
                                             mCONCEPTOS_.Item("61").Cap2
        Catch exc As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only Cap1 counts; Cap2, Cap3 and Capturado are ignored, and a zero Cap1 sets the total to 0.
    ''' </summary>
    Public Function d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_ _
    ( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION _
    )
        Try
            If mCONCEPTOS.Item("62").Cap1 <> 0 Then
                mCONCEPTOS.Item("62").Total = mCONCEPTOS.Item("62").Cap1
            Else
                mCONCEPTOS.Item("62").Total = 0
            End If
        Catch exc As Exception
            MessageBox.Show("d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_ : " & exc.Message)
        End Try
    End Function


    ''' <summary>
    ''' Acts only on captured entries, using Cap1 or 0 when Cap1 is zero; an uncaptured 64A keeps
    ''' the total it already had.
    ''' </summary>
    Public Function d_64A_CAJA_DE_AHORRO_DIC_ _
    ( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION _
    )
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTOS_.Item("64A").Capturado Then
                If mCONCEPTOS_.Item("64A").Cap1 <> 0 Then
                    mCONCEPTOS_.Item("64A").Total = mCONCEPTOS_.Item("64A").Cap1
                Else
                    mCONCEPTOS_.Item("64A").Total = 0
                End If
            End If
        Catch exc As Exception
            MessageBox.Show("d_64A_CAJA_DE_AHORRO_DIC_ : " & exc.Message)
        End Try
    End Function

#End Region

#Region "Deducciones_"

    ''' <summary>
    ''' Uncaptured entries are charged 20% of SalarioMinimoDf per period day, and only when the
    ''' worker's trimmed Referencia is non-empty. A minimum of 100 over a 15-day period gives 300,
    ''' and an empty Referencia leaves the total unwritten.
    ''' </summary>
    Public Function d_65_HABITACION_ _
    ( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
    )
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS, mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR, _
            mPERIODO_ As CLS_PERIODO = mPERIODO

            If mCONCEPTOS_.Item("65").Capturado Then
                If mCONCEPTOS_.Item("65").Cap1 <> 0 Then
                    mCONCEPTOS_.Item("65").Total = mCONCEPTOS_.Item("65").Cap1
                Else

                    mCONCEPTOS_.Item("65").Total = 0
                End If

            Else

                Dim mSALARIO_MINIMO As Double = gPARAMS02.SalarioMinimoDf
                If mTRABAJADOR_.Referencia.Trim <> "" Then
                    mCONCEPTOS_.Item("65").Total = mSALARIO_MINIMO * 0.2 * mPERIODO_.Dias
                End If
            End If
        Catch exc As Exception
            MessageBox.Show("d_65_HABITACION_() : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Like 64A, this only writes captured entries (Cap1, or 0 when it is zero) and leaves
    ''' uncaptured ones untouched.
    ''' </summary>
    Public Function d_65A_CxC_EMPLEADOS_ _
    ( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION _
    )
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTOS_.Item("65A").Capturado Then
                If mCONCEPTOS_.Item("65A").Cap1 <> 0 Then
                    mCONCEPTOS_.Item("65A").Total = mCONCEPTOS_.Item("65A").Cap1
                Else

                    mCONCEPTOS_.Item("65A").Total = 0
                End If
            End If
        Catch exc As Exception
            MessageBox.Show("d_65A_CxC_EMPLEADOS_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1, Cap2 and Cap3 are tried in order without checking Capturado, and all zeros leave the
    ''' total unchanged.
    ''' </summary>
    Public Function d_65B_GAFETES_ _
    ( _
  ByVal mTRABAJADOR As CLS_TRABAJADORc, _
  ByVal mPERIODO As CLS_PERIODO, _
  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
    )
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTOS_.Item("65B").Cap1 <> 0 Then
                mCONCEPTOS_.Item("65B").Total = mCONCEPTOS_.Item("65B").Cap1
            ElseIf mCONCEPTOS_.Item("65B").Cap2 <> 0 Then
                mCONCEPTOS_.Item("65B").Total = mCONCEPTOS_.Item("65B").Cap2
            ElseIf mCONCEPTOS_.Item("65B").Cap3 <> 0 Then
                mCONCEPTOS_.Item("65B").Total = mCONCEPTOS_.Item("65B").Cap3
            End If
        Catch exc As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & exc.Message)
        End Try
    End Function


    ''' <summary>
    ''' The amount is Cap1 days at the daily salary plus a flat Cap2, recomputed on every call: 3
    ''' days at 400 with Cap2 of 0 gives 1200.
    ''' </summary>
    Public Function d_65C_DIAS_PAGADOS_EXE_ _
    ( _
      ByVal mTRABAJADOR As CLS_TRABAJADORc, _
      ByVal mPERIODO As CLS_PERIODO, _
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
    )
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS, mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            mCONCEPTOS_.Item("65C").Total = _
                                            (mCONCEPTOS_.Item("65C").Cap1 * mTRABAJADOR_.SueldoDiario) _
                                            + (mCONCEPTOS_.Item("65C").Cap2)
        Catch exc As Exception
            MessageBox.Show("d_65C_DIAS_PAGADOS_EXE_() : " & exc.Message)
        End Try
    End Function


    ''' <summary>
    ''' This uses the same Cap1, Cap2, Cap3 precedence as 65B, keeping the previous total when all
    ''' three are zero.
    ''' </summary>
    Public Function d_65D_CLASES_INGLES_ _
    ( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
    )
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTOS_.Item("65D").Cap1 <> 0 Then
                mCONCEPTOS_.Item("65D").Total = mCONCEPTOS_.Item("65D").Cap1
            ElseIf mCONCEPTOS_.Item("65D").Cap2 <> 0 Then
                mCONCEPTOS_.Item("65D").Total = mCONCEPTOS_.Item("65D").Cap2
            ElseIf mCONCEPTOS_.Item("65D").Cap3 <> 0 Then
                mCONCEPTOS_.Item("65D").Total = mCONCEPTOS_.Item("65D").Cap3
            End If
        Catch exc As Exception
            MessageBox.Show("d_65D_CLASES_INGLES_() : " & exc.Message)
        End Try
    End Function
#End Region


End Class
