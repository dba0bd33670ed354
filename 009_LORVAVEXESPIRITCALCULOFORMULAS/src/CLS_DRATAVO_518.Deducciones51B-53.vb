' Computes payroll deduction concepts in the 51, 52 and 53 families by reading and writing entries
' of one shared concept collection, keyed by concept code. Most methods follow one pattern: a
' hand-captured value becomes the concept's Total, and otherwise a formula derives it from other
' concepts, balances or the period dates. Several formulas read totals that other methods produce:
' 51F reads 51J, 51xx reads PGR3, and 52 reads day counters and earnings concepts. The caller must
' therefore run the producers first. Every method catches any exception and shows it in a message
' box instead of propagating it, so concepts written before the failure keep their new values.
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports Procnasa.TablasGlobales.MOD_PRESTAMOS
Imports Procnasa.TablasGlobales.MOD_DESCUENTOS

Imports System.Data.SqlClient
Imports Procnasa.ProcesosGlobales.MOD_FUNC_PROCNASA
Imports Procnasa.ObjG_Intercambio
Imports System.Runtime.InteropServices
Imports Procnasa.Logica.ReglasNegocio.NOMINA
Imports Procnasa.DataAccess.Usuarios
Imports Procnasa.Logica.ReglasNegocio
Imports Procnasa.ProcesosGlobales
Imports Procnasa.DataAccess

Imports MinetraCore.v5._2._5._2
Imports MinetraLogic.v5._2._5._2



Partial Public Class CLS_DRATAVO_518                                                   'IMPLEMENTACION INTERFACE DE FORMULAS
    Implements I_FORMULARIO

#Region "****************FUNCIONES DE FORMULAS CRYSTAL 518"

#Region "SYMERIO"

#Region "OBLIGACIONES TRIBUTARIAS"
    ''' <summary>
    ''' Sets 51C. A captured entry takes the first nonzero of Cap1, Cap2 and Cap3, or 0 if all are
    ''' zero. Otherwise the daily wage is projected to a full month and taxed, giving an effective
    ''' rate. That rate is applied to the PGR3 total, and a negative result is moved to concept 800
    ''' as a positive amount.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mImpu As New CLS_IMPUESTOS
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTO = mCONCEPTOS("51C")

            ' Captured values take priority, and the early exit leaves PGR3, 800 and the tax
            ' object untouched.
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
                Exit Function
            End If
            ' The month comes from FechaInicial only, so a period that spans two months uses the
            ' length of its first month, for example 28 for a non-leap February.
            Dim daysOfMonth As Integer = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
            Dim SM As Double = mTRABAJADOR.SueldoDiario * daysOfMonth
            ' This call must come before ISPT is read on the next line, because the rate is taken
            ' from what it leaves in mImpu.
            mImpu.CalculoReglamento113SinSubsEmp_(SM)
            ' Example: SueldoDiario 500 in a 30-day month gives SM 15000. If ISPT is 1500, mPorc
            ' is 0.10, and a PGR3 total of 2000 gives 200. If SueldoDiario is 0, SM is 0 and the
            ' rate is taken as 0.
            Dim mPorc As Double = If(SM <> 0, mImpu.ISPT / SM, 0)

            ' Example: a PGR3 total of -1000 at mPorc 0.10 gives -100, so 800 receives 100 and 51C
            ' is set to 0.
            Dim mISRMIXTO As Double = mCONCEPTOS("PGR3").Total * mPorc
            If mISRMIXTO < 0 Then
                ' Concept 800 is overwritten, not added to, so any earlier value in it is lost.
                mCONCEPTOS("800").Total = mISRMIXTO * -1
                mCONCEPTO.Total = 0
            Else
                mCONCEPTO.Total = mISRMIXTO
            End If
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Acts only on a captured 51D. The sign of Cap1 routes the amount, and then 51D is cleared
    ''' completely. A zero Cap1 routes nothing, but the clearing still happens.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTO = mCONCEPTOS("51D")

            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    If mCONCEPTO.Cap1 < 0 Then
                        ' Example: Cap1 -250 gives 890Z a Total of 250, and Cap1 400 gives 590Z a
                        ' Total of 400. In both cases the target is overwritten.
                        mCONCEPTOS("890Z").Total = mCONCEPTO.Cap1 * -1

                    ElseIf mCONCEPTO.Cap1 > 0 Then
                        mCONCEPTOS("590Z").Total = mCONCEPTO.Cap1

                    End If

                End If
                ' Clearing Capturado means later methods such as d_51D_ISR_AJUSTE_ANUAL_ see 51D
                ' as not captured and skip their copy. Any captured Cap2 or Cap3 is discarded
                ' unused.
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
    ''' Does not check Capturado; the first nonzero of Cap1, Cap2 and Cap3 becomes 51B's Total. When
    ''' all three are zero, Total keeps whatever it held before, unlike d_51xx_REGLAMENTO_79_, which
    ''' sets 0.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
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
    ''' A captured 51C uses Cap1 only, with Cap2 and Cap3 ignored. Otherwise 51C is filled from the
    ''' worker's balance entries for code 51C, taking this period's installment and the remaining
    ''' balance.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            If mCONCEPTOS.Item("51C").Capturado Then
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If
                Exit Function
            End If

            ' With no balance collection, 51C's Total and Saldo are left as they were.
            If Not mSALDOS Is Nothing Then
                For Each oSALDO As CLS_SALDOS In mSALDOS
                    If oSALDO.ClaveConcepto = "51C" Then
                        ' Example: Saldo 300 and Descuento 100 leave 200, so Total gains 100 and
                        ' Saldo becomes 200. Saldo 80 and Descuento 100 leave -20, so Total gains
                        ' only the 80 still owed and Saldo becomes 0. Equal values, 100 and 100,
                        ' leave 0, which is not above zero, so Total gains 100 and Saldo becomes
                        ' 0.
                        Dim mSaldoAnterior As Double = oSALDO.Saldo - oSALDO.Descuento
                        ' Total accumulates with += across every matching entry and onto its prior
                        ' value. Saldo is assigned instead, so when several entries match, the
                        ' last one wins.
                        mCONCEPTOS.Item("51C").Total += IIf(mSaldoAnterior > 0, oSALDO.Descuento, oSALDO.Saldo)
                        mCONCEPTOS.Item("51C").Saldo = IIf(mSaldoAnterior > 0, mSaldoAnterior, 0)
                    End If
                Next
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same selection as d_51B_AJUSTE_ISPT_, applied to 51E without a Capturado check. When all
    ''' captures are zero, the previous Total remains.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51E").Cap1 <> 0 Then 'RO
                    .Item("51E").Total = .Item("51E").Cap1
                ElseIf .Item("51E").Cap2 <> 0 Then  'RE
                    .Item("51E").Total = .Item("51E").Cap2
                ElseIf .Item("51E").Cap3 <> 0 Then  'MO
                    .Item("51E").Total = .Item("51E").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies Cap1 into Total only when 51B is captured, and clears Exento and Gravado in every
    ''' case. 51B is also written by d_51B_AJUSTE_ISPT_, so whichever of the two runs later decides
    ''' its Total.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                End If
                .Item("51B").Exento = 0
                .Item("51B").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same capture-copy pattern for 51C. A captured 51C is also handled by the two other 51C
    ''' methods, and each overwrites Total.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51C").Capturado Then
                    .Item("51C").Total = .Item("51C").Cap1
                End If
                .Item("51C").Exento = 0
                .Item("51C").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' If d_51D_AjusteAnualIspt ran first, 51D is no longer captured, so only the clearing of
    ''' Exento and Gravado takes effect here.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51D").Capturado Then
                    .Item("51D").Total = .Item("51D").Cap1
                End If
                .Item("51D").Exento = 0
                .Item("51D").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies Cap1 into Total only for a captured 51E; an uncaptured 51E keeps its Total while its
    ''' exempt and taxed parts are zeroed.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51E").Capturado Then
                    .Item("51E").Total = .Item("51E").Cap1
                End If
                .Item("51E").Exento = 0
                .Item("51E").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Always computed, since capture is not checked: 10 percent of the 01A total. Example: 01A
    ''' 10000 gives 51G 1000.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mImporte As Double
                mImporte = .Item("01A").Total * 0.1
                mCONCEPTOS.Item("51G").Total = mImporte
            End With
        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-copy pattern for 51H; with no capture, Total is left for other code to set.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51H").Capturado Then
                    .Item("51H").Total = .Item("51H").Cap1
                End If
                .Item("51H").Exento = 0
                .Item("51H").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-copy pattern for 51I, with Exento and Gravado always cleared.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51I").Capturado Then
                    .Item("51I").Total = .Item("51I").Cap1
                End If
                .Item("51I").Exento = 0
                .Item("51I").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Without a capture, 51J is 16 percent of 01A stored as a negative amount. Example: 01A 10000
    ''' gives -1600.
    ''' </summary>
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51J").Capturado Then
                    .Item("51J").Total = .Item("51J").Cap1
                Else
                    .Item("51J").Total = .Item("01A").Total * 0.16 * -1
                End If
                .Item("51J").Exento = 0
                .Item("51J").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Without a capture, 51F depends on 51J's current Total, so 51J must be computed first.
    ''' Example: 51J -1600 gives -1600 / 3 * 2 * -1 = 1066.67, a positive amount.
    ''' </summary>
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51F").Capturado Then
                    .Item("51F").Total = .Item("51F").Cap1
                Else
                    .Item("51F").Total = .Item("51J").Total / 3 * 2 * -1
                End If
                .Item("51F").Exento = 0
                .Item("51F").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "CONCEPTOS DE ISR"

    ''' <summary>
    ''' Computes the worker's IMSS deduction into 52 and the invalidity and old-age part into 52A.
    ''' First it chooses a daily base (UMA or minimum wage) and derives several day counts from
    ''' absences and incapacities. It then handles a captured value and the minimum-wage exemption.
    ''' Finally it reads the dated rate row and sums five fees, each as a daily amount times a
    ''' percentage times a day count.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal operacion As String)
        Try
            Dim mCONCEPTOS52 As CLS_CONCEPTO
            With mCONCEPTOS

                Dim UMA_Dg As Double
                Dim SalarioMinimoDf As Double
                ' Only the exact text "SI" selects the UMA. Any other value, including empty,
                ' selects the minimum wage.
                UMA_Dg = IIf(.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                SalarioMinimoDf = IIf(.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim daysOfMonth As Integer = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))

                'DiasTrSbsNoIntegraQ= DIAS DE AUNSENCIA NOA SE INTEGRAN A BASE DE CALCULO
                Dim DiasTrSbsNoIntegraQ As Integer = mANUALES.Item("DAUS").AcumuladoMensual
                ' Monthly absence days net of incapacity days and the DIASM and DIAST counters,
                ' taken from the accumulated concepts.
                DiasTrSbsNoIntegraQ = DiasTrSbsNoIntegraQ - (mANUALES.Item("DINCAP").AcumuladoMensual + mANUALES.Item("DIASM").AcumuladoMensual + mANUALES.Item("DIAST").AcumuladoMensual)

                Dim DiasTolerancia As Integer
                If DiasTolerancia >= 7 Then
                    DiasTrSbsNoIntegraQ = DiasTrSbsNoIntegraQ - 7
                Else
                    DiasTrSbsNoIntegraQ = 0
                End If

                ' Current-period absences net of the same three counters. The result feeds the day
                ' counts for the two capped fees below.
                Dim DiasIncap As Integer = .Item("DAUS").Total
                DiasIncap = DiasIncap - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)

                Dim DiasTrSbsNoIntegraS As Integer = 0

                DiasTrSbsNoIntegraS = DiasTrSbsNoIntegraQ + DiasIncap
                DiasTrSbsNoIntegraS = IIf(DiasTrSbsNoIntegraS < 0, 0, DiasTrSbsNoIntegraS)
                ' Base paid days, from the DVIG and DPEND totals.
                Dim daysTrabajados As Integer = .Item("DVIG").Total + .Item("DPEND").Total


                Dim pagofin As Integer = 0

                ' Adds one day only when every condition holds: a 31-day month, a category
                ' starting with Q or M, a month-end period, worker factor C, PagoConfianza on and
                ' operation "N". Example: 15 base days in such a period become 16.
                If daysOfMonth = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And operacion = "N" Then
                    pagofin = 1
                End If

                Dim diasTrSbsS As Integer
                Dim diasTrSbsM As Integer
                Dim diasTrSbsXV As Integer
                Dim diasTrSbsMXV As Integer
                Dim DiastrbEncubierto As Integer

                ' esta variable pagofin ayudara a calcular el cmpl de sueldo en caso que sea mes de 31 dias o sea un trabajador q cobre mas de 15 dias en el mes


                mCONCEPTOS52 = mCONCEPTOS.Item("52")
                daysTrabajados = daysTrabajados + pagofin

                ' Example: 16 days with DINCAP 2 and the other counters 0 give 14 for the three
                ' uncapped fees. With DiasIncap 1, the two capped fees get 13 days.
                diasTrSbsS = daysTrabajados - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                diasTrSbsM = daysTrabajados - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                diasTrSbsXV = daysTrabajados - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)

                diasTrSbsMXV = daysTrabajados - DiasIncap - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)

                DiastrbEncubierto = daysTrabajados - DiasIncap - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)


                ' Every day count is clamped at zero, so large deductions cannot drive a fee
                ' negative through its days.
                diasTrSbsS = IIf(diasTrSbsS < 0, 0, diasTrSbsS)
                diasTrSbsM = IIf(diasTrSbsM < 0, 0, diasTrSbsM)
                diasTrSbsXV = IIf(diasTrSbsXV < 0, 0, diasTrSbsXV)
                diasTrSbsMXV = IIf(diasTrSbsMXV < 0, 0, diasTrSbsMXV)
                DiastrbEncubierto = IIf(DiastrbEncubierto < 0, 0, DiastrbEncubierto)


                ' A captured value short-circuits the formula. Only a nonzero Cap1 is also added
                ' to DNOM, and the early exit leaves 52A unwritten.
                If mCONCEPTOS52.Capturado Then
                    If mCONCEPTOS52.Cap1 <> 0 Then
                        mCONCEPTOS52.Total = mCONCEPTOS52.Cap1
                        mCONCEPTOS("DNOM").Total += mCONCEPTOS52.Cap1
                    ElseIf mCONCEPTOS52.Cap2 <> 0 Then
                        mCONCEPTOS52.Total = mCONCEPTOS52.Cap2
                    ElseIf mCONCEPTOS52.Cap3 <> 0 Then
                        mCONCEPTOS52.Total = mCONCEPTOS52.Cap3
                    Else
                        mCONCEPTOS52.Total = 0
                    End If

                    Exit Function
                End If

                ' Workers earning below 1.0452 times the minimum wage pay nothing here, and 52A is
                ' left untouched. Example: a minimum of 200 gives a threshold of 209.04, so a
                ' daily wage of 205 yields 52 = 0.
                If mTRABAJADOR.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                    mCONCEPTOS("52").Total = 0
                    Exit Function
                End If

                Dim mPromedioVar As Double = (mCONCEPTOS("DVAC").Total * (mCONCEPTOS("21").Total) + mCONCEPTOS("30").Total) / 365
                Dim mPromedioFac As Double = (mCONCEPTOS("10").Total + mCONCEPTOS("19").Total + mCONCEPTOS("18").Total + mCONCEPTOS("17").Total + mCONCEPTOS("45").Total) / daysTrabajados

                Dim mSbint As Double = mTRABAJADOR.SueldoIntegrado

                Dim cpt As Double = 0
                Dim pdt As Double = 0
                Dim crpt As Double = 0
                Dim ivt As Double = 0
                Dim cvt As Double = 0


                Dim cvst As Integer = 0
                Dim ivst As Integer = 0

                ' Takes the rate row with the latest FECHA on or before the period's final date, so
                ' recalculating an old period uses the rates in force for that period.
                Dim primeror As DataRow() = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")

                ' If no rate row is dated on or before the period end, every rate stays 0. All
                ' fees are then 0, and 52 and 52A become 0.
                If primeror.Length > 0 Then
                    Dim primer As DataRow = primeror(0)
                    ' A DBNull column is read as 0, which zeroes the fee that uses it.
                    cpt = IIf(Not IsDBNull(primer.Item("cpt")), primer.Item("cpt"), 0)
                    pdt = IIf(Not IsDBNull(primer.Item("pdt")), primer.Item("pdt"), 0)
                    crpt = IIf(Not IsDBNull(primer.Item("crpt")), primer.Item("crpt"), 0)
                    ivt = IIf(Not IsDBNull(primer.Item("ivt")), primer.Item("ivt"), 0)
                    cvt = IIf(Not IsDBNull(primer.Item("cvt")), primer.Item("cvt"), 0)
                    cvst = IIf(Not IsDBNull(primer.Item("cvst")), primer.Item("cvst"), 0)
                    ivst = IIf(Not IsDBNull(primer.Item("ivst")), primer.Item("ivst"), 0)
                End If

                Dim primeraCuota As Double
                Dim segundaCuota As Double
                Dim terceraCuota As Double
                Dim CuotaInvModul1 As Double
                Dim CuotaInvModul2 As Double


                ' Charged only on the part of the integrated wage above three times the daily
                ' base, and floored at zero. Example: wage 400, base 100, cpt 0.4 and 14 days give
                ' (400 - 300) * 0.004 * 14 = 5.6.
                primeraCuota = (mSbint - UMA_Dg * 3) * (cpt / 100) * diasTrSbsS
                If primeraCuota < 0 Then primeraCuota = 0
                ' These two fees use the full integrated wage with no ceiling.
                segundaCuota = (mSbint) * (pdt / 100) * diasTrSbsM
                terceraCuota = (mSbint) * (crpt / 100) * diasTrSbsXV


                ' The wage is capped at ivst times the daily base. Example: ivst 25 and base 100
                ' cap the wage at 2500, so a wage of 3000 is charged as 2500.
                If mTRABAJADOR.SueldoIntegrado >= ivst * UMA_Dg Then
                    CuotaInvModul1 = UMA_Dg * ivst * (ivt / 100) * diasTrSbsMXV
                Else
                    CuotaInvModul1 = mTRABAJADOR.SueldoIntegrado * (ivt / 100) * diasTrSbsMXV
                End If

                ' Same ceiling rule with cvst and cvt, applied over the DiastrbEncubierto days.
                If mTRABAJADOR.SueldoIntegrado >= cvst * UMA_Dg Then
                    CuotaInvModul2 = UMA_Dg * cvst * (cvt / 100) * DiastrbEncubierto
                Else
                    CuotaInvModul2 = mTRABAJADOR.SueldoIntegrado * (cvt / 100) * DiastrbEncubierto
                End If

                If primeraCuota < 0 Then primeraCuota = 0

                ' 52 includes the 52A part as well. 52A is overwritten here, so
                ' d_52A_IMSS_CESENTIA_VEJEZ_ replaces it only when 52A is captured.
                mCONCEPTOS("52").Total = (primeraCuota + segundaCuota + terceraCuota + CuotaInvModul1 + CuotaInvModul2)

                mCONCEPTOS("52A").Total = (CuotaInvModul1 + CuotaInvModul2)

            End With
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-copy pattern for 52A. An uncaptured 52A keeps the value d_52_Imss wrote, while its
    ''' exempt and taxed parts are cleared.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("52A").Capturado Then
                    .Item("52A").Total = .Item("52A").Cap1
                End If
                .Item("52A").Exento = 0
                .Item("52A").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-copy pattern for 52D, with Exento and Gravado always cleared.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("52D").Capturado Then
                    .Item("52D").Total = .Item("52D").Cap1
                End If
                .Item("52D").Exento = 0
                .Item("52D").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Keeps 53 and 45 equal. A captured Cap1 is written to both, and otherwise 53 copies 45's
    ''' Total as it stands when this runs.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
#End Region
#End Region
#End Region

End Class
