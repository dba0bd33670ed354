' Payroll deduction formulas for a partial class. They cover the income-tax withholding and
' employment subsidy (IMP1, CRED, net 51 or 51A), the extra ISR concepts 51B, 51C and 51D, and the
' social-security deduction (52, with its 52A share), plus 52S. Every method works only on the
' concept collection it is handed, keyed by concept code, so a method that runs later sees and can
' overwrite totals an earlier one wrote; for example, d_51x clears IMP1, CRED, 51 and 51A in
' special periods. Wherever a concept is flagged Capturado, its captured amount replaces the
' computed total. Every method returns Nothing, and any exception is caught and shown in a message
' box instead of being rethrown.
Imports System.Globalization
Imports LORVAVEX.ESPIRIT.CLASES
Imports LORVAVEX.ESPIRIT.CALCULO.TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_BRIDANIA
    Implements I_FORMULARIO

    '--------------------------------------------------------------------------------
    ' PRIMER PAQUETE DE IMPUESTOS: Util para la Mayoria de las CatNom.
    '--------------------------------------------------------------------------------
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR As CLS_TRABAJADORc, _
                                                                mPERIODO As CLS_PERIODO, _
                                                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                                mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                                Operacion As String) As Object

        ' Local aliases for the arguments; every read and write below goes through the shared
        ' concept collections, so the results live in mCONCEPTOS after the call.
        Dim mTrab As CLS_TRABAJADORc
        Dim mCONS As CLS_COLLECTION_CONCEPTOS
        Dim mPer As CLS_PERIODO

        Dim colManuales As CLS_COLLECTION_CONCEPTOS
        Dim rowImpu As CLS_TABLAS_IMPUESTOS
        Dim rowSubs As CLS_TABLAS_IMPUESTOS

        Dim percep As Double
        Dim LimInfer As Double
        Dim CuotaFija As Double
        Dim Excede As Double
        Dim impuesto As Double
        Dim DiasMes As Double
        Dim DiasPeriodo As Double
        Dim DiasPopotecional As Double
        Dim dIsr As Double
        Dim dSub As Double
        Dim TopeCred As Double
        Dim DiasPeriodoSEM As Integer
        Dim DiasPeriodoQuin As Double
        Dim DiasPeriodoQuin_ As Double
        Dim DIASDESCUENTO As Integer
        Dim ACUMULDIASDESCUENTO As Integer
        Dim DiasTrab As Double
        Dim DiasTrabIsr As Integer
        Dim imp As Double
        Dim sub_ As Double

        Try
            mTrab = mTRABAJADOR
            mCONS = mCONCEPTOS
            mPer = mPERIODO
            colManuales = mANUALES

            ' Monthly ceiling on the accumulated subsidy, applied further down after CRED is
            ' computed.
            TopeCred = CLS_TABLAS_IMPUESTOS.GetTopeCRED

            ' Number of days a month is projected to; used both to project income and to prorate
            ' the tax per period.
            DiasPopotecional = gPARAMS02.DiasProyecta

            ' Periods left in the month, counting the current one; for example, with 4 weekly
            ' periods and the 2nd in progress this gives 3, and it is held at least at 1 so the
            ' divisions below never see zero.
            DiasPeriodo = mPer.SecuenciasMes - mPer.SecuenciaActual + 1
            If DiasPeriodo <= 0 Then DiasPeriodo = 1
            '--------------------------------
            DiasPeriodoSEM = IIf(mPer.Categoria = "SEMANAL", 7, 15)
            ' Weekly periods count 7 days; every other category counts 15.
            DiasPeriodoQuin = IIf(mPer.IsMesFin, 0, DiasPeriodo * DiasPeriodoSEM)  'DIAS DEL MES PROYECTADO Q
            If DiasPeriodoQuin > 0 Then DiasPeriodoQuin = DiasPeriodoQuin - DiasPeriodoSEM
            ' Days from this period to month end, for example 2 quincenas left × 15 = 30; it is
            ' zero at month end, but it is only used as a divisor in the non-month-end quincenal
            ' branches, so it is never divided by there.
            DiasPeriodoQuin_ = IIf(mPer.IsMesFin, 0, DiasPeriodo * DiasPeriodoSEM)  'DIAS DEL MES PROYECTADO Q
            DiasMes = mPer.SecuenciasMes * DiasPeriodoSEM
            '--------------------------------

            DIASDESCUENTO = CInt(mCONS("DIASM").Total + mCONS("DIAST").Total + mCONS("DINCAP").Total)
            ' Discount days (DIASM, DIAST, DINCAP) are taken out of worked days, both for this
            ' period and for what the month has accumulated so far.
            ACUMULDIASDESCUENTO = CInt(mANUALES("DIASM").AcumuladoMensual + mANUALES("DIAST").AcumuladoMensual + mANUALES("DINCAP").AcumuladoMensual)

            ' Days actually worked in this period: paid day concepts minus absences (DAUS) and the
            ' discount days.
            DiasTrab = mCONS("DVIG").Total + mCONS("DPEND").Total + mCONS("DVAC").Total + mCONS("SEPD").Total + mCONS("DIASC").Total - (mCONS("DAUS").Total + DIASDESCUENTO)
            ' Worked days for the whole month so far, this period included; it is the divisor when
            ' income is projected.
            DiasTrabIsr = CInt(DiasTrab + mANUALES("DVIG").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mANUALES("DIASC").AcumuladoMensual - (mANUALES("DAUS").AcumuladoMensual + ACUMULDIASDESCUENTO))

            '*************************************** PROYECTAR PERCEPCION *********************************************
            If mCONS("PGR1").Capturado Or mCONS("PSGR").Capturado Then
                ' The first matching case sets percep. Captured PGR1 or PSGR overwrite both
                ' totals, with 0 for the one not captured. At month end, the real accumulated plus
                ' current income is used. For quincenal periods with more worked days than
                ' DiasProyecta, the current period alone is used. Otherwise income is projected to
                ' DiasProyecta days, for example 7000 over 14 days × 30 = 15000.
                mCONS("PGR1").Total = IIf(mCONS("PGR1").Capturado, mCONS("PGR1").Cap1, 0)
                mCONS("PSGR").Total = IIf(mCONS("PSGR").Capturado, mCONS("PSGR").Cap1, 0)
                percep = mCONS("PGR1").Total + mCONS("PSGR").Total

            ElseIf mPer.IsMesFin Then
                ' 3- NO PROYECTAR EN MES DE FIN
                percep = mANUALES("PGR1").AcumuladoMensual + mCONS("PGR1").Total + _
                         mANUALES("PSGR").AcumuladoMensual + mCONS("PSGR").Total

            ElseIf DiasTrabIsr > 0 And DiasTrabIsr > DiasPopotecional And Mid(mPer.Categoria.Trim, 1, 1) = "Q" Then
                '----------------------------------
                ' 4- PROYECTAR SOLO QUINCENAL
                percep = (mCONS("PGR1").Total + mCONS("PSGR").Total)
                '----------------------------------

            ElseIf DiasTrabIsr > 0 Then
                '----------------------------------
                ' 5- PROYECTAR NORMAL
                percep = (mANUALES("PGR1").AcumuladoMensual + mCONS("PGR1").Total + mANUALES("PSGR").AcumuladoMensual + mCONS("PSGR").Total) / DiasTrabIsr * DiasPopotecional
                '----------------------------------

            ElseIf DiasTrabIsr = 0 And (mCONS("PGR1").Total + mCONS("PSGR").Total) > 0 Then
                ' With no month days yet but positive current income, the current income is taxed
                ' as is; if no case matches, percep stays 0 and the tax and subsidy are cleared
                ' below.
                percep = (mCONS("PGR1").Total + mCONS("PSGR").Total)
            End If
            '**********************************************************************************************************

            If percep > 0 And DiasTrab > 0 Then
                ' Both table rows are picked by the same taxable income; the first gives the tax
                ' bracket and the second gives the subsidy amount.
                rowImpu = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(percep)
                rowSubs = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(percep)

                ' ------------------------------------------------------
                If mCONS("IMP1").Capturado Then
                    '----------------------------------
                    mCONS("IMP1").Total = mCONS("IMP1").Cap1
                    '----------------------------------
                Else
                    '----------------------------------
                    LimInfer = rowImpu.LimiteInferior
                    CuotaFija = rowImpu.CuotaFija
                    Excede = rowImpu.Excedente / 100
                    ' Bracket formula: (income − lower limit) × rate + fixed fee, for example
                    ' (15000 − 10000) × 20% + 1000 = 2000.
                    dIsr = percep - LimInfer
                    impuesto = (dIsr * Excede) + CuotaFija
                    ' imp keeps the full monthly tax before proration, for the annual adjustment
                    ' further down.
                    imp = impuesto
                    '********************************************* ISPT Proporcional en Impuesto
                    If mPer.Categoria = "SEMANAL" Then
                        ' At month end the weekly tax is whatever the month still owes after the
                        ' IMP1 already withheld.
                        If mPer.IsMesFin Then
                            If (DiasTrabIsr + DiasTrab) = 0.0 Then
                                mCONS("IMP1").Total = 0.0
                            Else
                                mCONS("IMP1").Total = impuesto - mANUALES("IMP1").AcumuladoMensual
                            End If
                        Else
                            If (DiasTrabIsr + DiasTrab) = 0.0 Then
                                mCONS("IMP1").Total = 0.0
                            Else
                                ' Before month end the remaining monthly tax is spread over the
                                ' periods left, for example (2000 − 500) / 3 = 500.
                                mCONS("IMP1").Total = (impuesto - mANUALES("IMP1").AcumuladoMensual) / DiasPeriodo
                            End If
                        End If
                    End If
                    '********************************************* QUINCENA PROPORCIONAL
                    If mPer.Categoria = "QUINCENAL" Then
                        ' Quincenal periods follow the same month-end rule; categories other than
                        ' SEMANAL and QUINCENAL leave IMP1.Total as it was.
                        If mPer.IsMesFin Then
                            If (DiasTrabIsr + DiasTrab) = 0.0 Then
                                mCONS("IMP1").Total = 0.0
                            Else
                                mCONS("IMP1").Total = impuesto - mANUALES("IMP1").AcumuladoMensual
                            End If
                        Else
                            If (DiasTrabIsr + DiasTrab) = 0.0 Then
                                mCONS("IMP1").Total = 0.0
                            ElseIf DiasTrab > 0 And DiasTrab <= DiasPopotecional Then
                                ' Tax prorated by worked days over the days left in the month, for
                                ' example 2000 / 30 × 15 = 1000; unlike the weekly case, the
                                ' accumulated IMP1 is not subtracted.
                                mCONS("IMP1").Total = impuesto / DiasPeriodoQuin_ * DiasTrab
                            ElseIf DiasTrab > DiasPopotecional Then
                                ' When more days were worked than the projection length, the whole
                                ' bracket tax is charged; if DiasTrab is not positive, IMP1.Total
                                ' is left unchanged.
                                mCONS("IMP1").Total = impuesto
                            End If
                        End If
                    End If
                    '----------------------------------
                End If
                '-------------------------------------------------------

                ' ------------------------------------------------------
                If mCONS("CRED").Capturado Then
                    '----------------------------------
                    mCONS("CRED").Total = mCONS("CRED").Cap1
                    '----------------------------------
                Else
                    '----------------------------------
                    CuotaFija = rowSubs.CuotaFija
                    ' sub_ keeps the full subsidy amount for the annual adjustment, just as imp
                    ' keeps the tax.
                    sub_ = CuotaFija
                    If CuotaFija > 0 Then

                        '****************************************** PROYECTAR EL CREDITO POR DIAS PROYECTADOS
                        If mPer.Categoria = "SEMANAL" Then
                            If mPer.IsMesFin Then
                                If (DiasTrabIsr + DiasTrab) = 0.0 Then
                                    mCONS("CRED").Total = 0.0
                                Else
                                    ' The month-end subsidy is the table amount minus the subsidy
                                    ' already given this month; this can be negative when earlier
                                    ' periods gave more.
                                    mCONS("CRED").Total = CuotaFija - mANUALES("CRED").AcumuladoMensual
                                End If
                            Else
                                If (DiasTrabIsr + DiasTrab) = 0.0 Then
                                    mCONS("CRED").Total = 0.0
                                Else
                                    ' Before month end the remaining subsidy is spread evenly over
                                    ' the periods left, the same way as the weekly tax.
                                    mCONS("CRED").Total = (CuotaFija - mANUALES("CRED").AcumuladoMensual) / DiasPeriodo
                                End If
                            End If
                        End If
                        '****************************************** QUINCENA PROPORCIONAL
                        'ISPT_PROPORCIONAL
                        If mPer.Categoria = "QUINCENAL" Then
                            If mPer.IsMesFin Then
                                If (DiasTrabIsr + DiasTrab) = 0.0 Then
                                    mCONS("CRED").Total = 0.0
                                Else
                                    mCONS("CRED").Total = CuotaFija - mANUALES("CRED").AcumuladoMensual
                                End If
                            Else
                                If (DiasTrabIsr + DiasTrab) = 0.0 Then
                                    mCONS("CRED").Total = 0.0
                                Else
                                    ' The quincenal subsidy is prorated by worked days over the
                                    ' days left, for example 400 / 30 × 15 = 200, without
                                    ' subtracting what has already been given.
                                    mCONS("CRED").Total = CuotaFija / DiasPeriodoQuin_ * DiasTrab
                                End If
                            End If
                        End If
                        '******************************************
                        If mANUALES("CRED").AcumuladoMensual + mCONS("CRED").Total > TopeCred Then
                            ' When the month's subsidy would pass TopeCred, this period's subsidy
                            ' becomes only the room left under the cap. Example: accumulated 300,
                            ' computed 200, cap 400 gives 100.
                            mCONS("CRED").Total = TopeCred - mANUALES("CRED").AcumuladoMensual
                        End If
                        '----------------------------------
                    Else
                        '----------------------------------
                        mCONS("CRED").Total = 0
                        ' When the table grants no subsidy but the month already paid some, at
                        ' month end that amount is taken back as a negative CRED, for example an
                        ' accumulated 150 gives −150.
                        If mPer.IsMesFin And mANUALES("CRED").AcumuladoMensual > 0.0 Then
                            mCONS("CRED").Total = mANUALES("CRED").AcumuladoMensual * -1
                        End If
                        '----------------------------------
                    End If
                    '----------------------------------
                End If
                '-------------------------------------------------------

            Else
                ' No taxable income or no worked days in this period means neither tax nor
                ' subsidy.
                mCONS("IMP1").Total = 0
                mCONS("CRED").Total = 0
            End If

            'primas no cobradas
            If mCONS("890Z").Capturado Then mCONS("890Z").Total = mCONS("890Z").Cap1
            ' Captured amounts for 890Z and 590Z replace their totals; 890Z can still be
            ' overwritten by the month-end adjustment below.
            If mCONS("590Z").Capturado Then mCONS("590Z").Total = mCONS("590Z").Cap1

            Dim ajuste_anual_ As Double = 0.0
            ' The annual adjustment runs only when the month already holds PGR1 and concept 51,
            ' and neither IMP1 nor CRED is captured.
            ' Example: imp 1500, sub_ 200 and accumulated 51 of 1500 give -200, refunded as 200
            ' through 890Z at month end.
            If mANUALES("PGR1").AcumuladoMensual > 0 And mANUALES("51").AcumuladoMensual > 0 And Not mCONS("IMP1").Capturado And Not mCONS("CRED").Capturado Then
                'CALCULO DEL AJUSTE ANUAL
                ajuste_anual_ = (imp - sub_)
                ajuste_anual_ = ajuste_anual_ - mANUALES("51").AcumuladoMensual

            End If
            '-------------------------------------------------------
            ' ------------------------------------------------------
            dSub = mCONS("IMP1").Total - mCONS("CRED").Total
            ' Net result = tax minus subsidy. Only the first matching case applies. A month-end
            ' refund through 890Z takes precedence and leaves 51 and 51A untouched. A net of
            ' exactly zero writes neither concept.
            If mPer.IsMesFin And ajuste_anual_ < 0 And mTrab.Aplica_Dev_ISR Then
                mCONS("890Z").Total = ajuste_anual_ * -1

            ElseIf mPer.IsMesFin And dSub > 0 Then
                mCONS("51").Total = dSub
                mCONS("51A").Total = 0

            ElseIf mPer.IsMesFin And dSub < 0 Then
                mCONS("51").Total = 0
                ' A negative month-end net becomes subsidy paid out (51A), prorated by worked
                ' days, for example −100 / 30 × 15 = −50.
                dSub = (dSub / gPARAMS02.DiasProyecta) * DiasTrabIsr
                mCONS("51A").Total = dSub

            ElseIf Not mPer.IsMesFin And dSub < 0 Then
                mCONS("51A").Total = 0
                ' Before month end a net subsidy is not paid out; CRED is cut to equal IMP1, so
                ' the period nets to zero.
                mCONS("CRED").Total = mCONS("IMP1").Total
            ElseIf Not mPer.IsMesFin And dSub > 0 Then
                mCONS("51").Total = dSub
            End If

            ' Captured 51 or 51A overrides everything above and zeroes the other one; if both are
            ' captured, 51A is applied last and wins.
            If mCONS("51").Capturado Then
                mCONS("51").Total = mCONS("51").Cap1
                mCONS("51A").Total = 0
            End If
            If mCONS("51A").Capturado Then
                mCONS("51A").Total = mCONS("51A").Cap1
                mCONS("51").Total = 0
            End If

        Catch ex As Exception
            ' Errors are reported with the worker's key and swallowed, so the concepts keep
            ' whatever was written before the failure.
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & mTrab.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    'SEGUN TABLA
    Public Overridable Function d_51_ISPT_SegunTabla(mTRABAJADOR As CLS_TRABAJADORc, _
                                                                mPERIODO As CLS_PERIODO, _
                                                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        ' Variant without projection or month accumulation: the tax and subsidy come straight from
        ' the table the period names, applied to this period's PGR1.
        Dim mTrab As CLS_TRABAJADORc
        Dim mCONS As CLS_COLLECTION_CONCEPTOS

        Dim percep As Double
        Dim ISPT As Double
        Dim SUBS As Double
        Dim imp As Double

        Try
            mTrab = mTRABAJADOR
            mCONS = mCONCEPTOS

            ' Only PGR1 is taxed here; PSGR is not included.
            percep = mCONS("PGR1").Total

            ISPT = 0 : SUBS = 0
            If percep > 0 Then
                ' With no positive income, both tax and subsidy are written as 0.
                ISPT = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, percep)
                SUBS = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, percep)
            End If

            mCONS("IMP1").Total = ISPT
            mCONS("CRED").Total = SUBS

            ' A positive net goes to 51 and a negative one to 51A as a negative amount; a net of
            ' exactly zero leaves both as they were.
            imp = mCONS("IMP1").Total - mCONS("CRED").Total

            If imp > 0 Then
                mCONS("51").Total = imp 'Aumenta lo del ISPT Normal
                mCONS("51A").Total = 0
            ElseIf imp < 0 Then
                mCONS("51").Total = 0
                mCONS("51A").Total = imp ' Disminuye lo del ISPT Normal
            End If

            ' For a captured 51 the first non-zero of Cap1, Cap2, Cap3 is used; if all are zero
            ' the computed 51 stays, but 51A is still zeroed.
            If mCONS("51").Capturado Then
                mCONS("51A").Total = 0
                If mCONS("51").Cap1 <> 0.0 Then
                    mCONS("51").Total = mCONS("51").Cap1
                ElseIf mCONS("51").Cap2 <> 0.0 Then
                    mCONS("51").Total = mCONS("51").Cap2
                ElseIf mCONS("51").Cap3 <> 0.0 Then
                    mCONS("51").Total = mCONS("51").Cap3
                End If
            End If
            ' Same rule for 51A; because this block runs second, it wins over a captured 51 when
            ' both are captured.
            If mCONS("51A").Capturado Then
                mCONS("51").Total = 0
                If mCONS("51A").Cap1 <> 0.0 Then
                    mCONS("51A").Total = mCONS("51A").Cap1
                ElseIf mCONS("51A").Cap2 <> 0.0 Then
                    mCONS("51A").Total = mCONS("51A").Cap2
                ElseIf mCONS("51A").Cap3 <> 0.0 Then
                    mCONS("51A").Total = mCONS("51A").Cap3
                End If
            End If

        Catch ex As Exception
            ' Errors are reported with the worker's key and swallowed.
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTrab.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Public Function d_51B_ISR_RLISR_ART_148142_(mTRABAJADOR As CLS_TRABAJADORc, _
                                            mPERIODO As CLS_PERIODO, _
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            mSALDOS As CLS_SALDOS_COLLECTION, _
                                            mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                ' Only a captured amount sets 51B.Total; Exento and Gravado are zeroed on every
                ' call whether or not it is captured.
                If .Item("51B").Capturado Then .Item("51B").Total = .Item("51B").Cap1
                .Item("51B").Exento = 0
                .Item("51B").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51C_ISR_INDEM_(mTRABAJADOR As CLS_TRABAJADORc, _
                                       mPERIODO As CLS_PERIODO, _
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       mSALDOS As CLS_SALDOS_COLLECTION, _
                                       mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS
                ' Same pattern as 51B: a captured Cap1 becomes the total, and the exempt and
                ' taxable parts are always zeroed.
                If .Item("51C").Capturado Then .Item("51C").Total = .Item("51C").Cap1
                .Item("51C").Exento = 0
                .Item("51C").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR As CLS_TRABAJADORc, _
                                       mPERIODO As CLS_PERIODO, _
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       mSALDOS As CLS_SALDOS_COLLECTION, _
                                       mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS
                ' Same pattern for 51D; d_51D_AjusteAnualIspt, by contrast, moves a captured 51D
                ' into 890Z or 590Z and clears it.
                If .Item("51D").Capturado Then .Item("51D").Total = .Item("51D").Cap1
                .Item("51D").Exento = 0
                .Item("51D").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51x_REGLAMENTO_86_(mTRABAJADOR As CLS_TRABAJADORc, _
                                           mPERIODO As CLS_PERIODO, _
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim mCONS As CLS_COLLECTION_CONCEPTOS
        Dim aguinaldo As Double
        Dim aguinaldo_proy As Double
        Dim ISPTProyectado As Double
        Dim AguinaldoRLISR As Double
        Dim PrimaVacRLISR As Double
        Dim PrimaAntigRLISR As Double
        Dim prima_vacacional As Double
        Dim prima_antig As Double
        Dim impx As New CLS_IMPUESTOS
        Dim implis As New CLS_IMPUESTOS
        Dim impx86 As New CLS_IMPUESTOS
        Dim DiasPeriodo As Integer
        Dim SueldoDiarioProyecta As Double
        Dim Diferencia86 As Double
        Dim Diferencia21 As Double
        Dim SinTar21 As Double
        Dim SinTar29 As Double
        Dim Diferencia29 As Double
        Dim IspAguin86 As Double
        Try

            mCONS = mCONCEPTOS

            ' A fixed 30-day month is the projection base for the three extra payments.
            DiasPeriodo = 30

            SueldoDiarioProyecta = mTRABAJADOR.SueldoDiario * DiasPeriodo
            ' Tax on the projected monthly salary alone; each payment's tax is measured against
            ' this baseline.
            impx.CalculoReglamento113SinSubsEmp_(SueldoDiarioProyecta)

            ' Only concepts marked with reglamento 86 get the marginal-rate treatment; the others
            ' add 0 to 51B.
            If mCONS("30").Reglamento = 86 Then

                If mCONS("51B").Capturado Then
                    AguinaldoRLISR = mCONS("51B").Cap1
                Else

                    ' The taxable aguinaldo (total minus exempt part) is turned into its monthly
                    ' share of a year: amount / 365 × 30.
                    aguinaldo = mCONS("30").Total - mCONS("EX30").Total
                    aguinaldo_proy = (aguinaldo / 365 * DiasPeriodo)
                    ISPTProyectado = SueldoDiarioProyecta + aguinaldo_proy
                    implis.CalculoReglamento113SinSubsEmp_(ISPTProyectado)

                    ' Effective rate = extra tax caused by the monthly share ÷ that share, then
                    ' applied to the whole payment. Example: salary base 9000 taxes 800, base plus
                    ' 600 taxes 920, so the rate is 120 / 600 = 0.2 and an aguinaldo of 7300 is
                    ' charged 1460.
                    Diferencia86 = implis.ISPT - impx.ISPT
                    If aguinaldo_proy <> 0.0 Then
                        IspAguin86 = Diferencia86 / aguinaldo_proy
                        AguinaldoRLISR = aguinaldo * IspAguin86
                    Else
                        AguinaldoRLISR = 0
                    End If

                    ' A non-zero captured refund (890Z) or charge (590Z) cancels the aguinaldo tax
                    ' computed here.
                    If mCONS("890Z").Capturado Or mCONS("590Z").Capturado Then
                        If mCONS("890Z").Cap1 <> 0 Or mCONS("590Z").Cap1 <> 0 Then
                            AguinaldoRLISR = 0
                        End If
                    End If

                End If

            Else
                AguinaldoRLISR = 0
            End If

            If mCONS("21").Reglamento = 86 Then

                ' The vacation premium uses the same marginal-rate method, on its total minus the
                ' EX21 exempt part.
                SinTar21 = mCONS("21").Total - mCONS("EX21").Total
                prima_vacacional = (SinTar21 / 365 * DiasPeriodo)
                ISPTProyectado = SueldoDiarioProyecta + prima_vacacional
                impx86.CalculoReglamento113SinSubsEmp_(ISPTProyectado)


                Diferencia21 = impx86.ISPT - impx.ISPT
                If prima_vacacional <> 0.0 Then
                    IspAguin86 = Diferencia21 / prima_vacacional
                    PrimaVacRLISR = SinTar21 * IspAguin86
                Else
                    PrimaVacRLISR = 0
                End If
            Else
                PrimaVacRLISR = 0
            End If

            If mCONS("29").Reglamento = 86 Then

                ' The seniority premium uses its full total, with no exempt part subtracted,
                ' otherwise the same method as above.
                SinTar29 = mCONS("29").Total
                prima_antig = (SinTar29 / 365 * DiasPeriodo)
                ISPTProyectado = SueldoDiarioProyecta + prima_antig
                ' impx86 is shared by the vacation and seniority calculations; its ISPT is read
                ' right after each call, before it is reused.
                impx86.CalculoReglamento113SinSubsEmp_(ISPTProyectado)

                Diferencia29 = impx86.ISPT - impx.ISPT
                If prima_antig <> 0.0 Then
                    IspAguin86 = Diferencia29 / prima_antig
                    PrimaAntigRLISR = SinTar29 * IspAguin86
                Else
                    PrimaAntigRLISR = 0
                End If
            Else
                PrimaAntigRLISR = 0
            End If

            If mCONS("51B").Capturado Then
                mCONS("51B").Total = mCONS("51B").Cap1
            Else
                ' 51B is the sum of the three attributed taxes, held at 0 when negative; a
                ' captured 51B replaces it with Cap1.
                mCONS("51B").Total = AguinaldoRLISR + PrimaVacRLISR + PrimaAntigRLISR
                If mCONS("51B").Total < 0 Then mCONS("51B").Total = 0
            End If

            'ESPECIAL DE ISPT COMPLEMENTARIO
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                ' In a special period that is not of the second special kind, only 51B remains:
                ' the regular tax, subsidy and their net concepts are cleared.
                mCONS("51A").Total = 0
                mCONS("51").Total = 0
                mCONS("IMP1").Total = 0
                mCONS("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    'AJUSTE ANUAL Y RLISR
    Public Function d_51D_AjusteAnualIspt(mTRABAJADOR As CLS_TRABAJADORc, _
                                        mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        mSALDOS As CLS_SALDOS_COLLECTION, _
                                        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim mCONC As CLS_CONCEPTO

        Try

            ' A captured annual adjustment is moved into a concept that pays or charges it, then
            ' erased so a repeated call does nothing more.
            mCONC = mCONCEPTOS.Item("51D")
            If mCONC.Capturado Then
                If mCONC.Cap1 <> 0 Then
                    ' A negative adjustment becomes a refund in 890Z as a positive amount, for
                    ' example −350 gives 350; a positive one becomes a charge in 590Z.
                    If mCONC.Cap1 < 0 Then
                        mCONCEPTOS.Item("890Z").Total = mCONC.Cap1 * -1
                    ElseIf mCONC.Cap1 > 0 Then
                        mCONCEPTOS.Item("590Z").Total = mCONC.Cap1
                    End If
                End If
                ' All captures, totals and the Capturado flag of 51D are reset, so this method,
                ' like the 51D formula above, finds nothing captured on a later call.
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
    '--------------------------------------------------------------------------------

    'ARTICULO 16-1 REGLAMENTO DE IMSS
    Public Function d_52_Imss(mTRABAJADOR As CLS_TRABAJADORc, _
                                       mPERIODO As CLS_PERIODO, _
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       mSALDOS As CLS_SALDOS_COLLECTION, _
                                       mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim mCONC As CLS_CONCEPTO
        Dim mTRAb As CLS_TRABAJADORc
        Dim mCONS As CLS_COLLECTION_CONCEPTOS
        Dim mMAnu As CLS_COLLECTION_CONCEPTOS

        Dim SalMin As Double

        Dim MesDias As Integer
        Dim mes_30 As Integer

        Try

            mCONS = mCONCEPTOS
            mTRAb = mTRABAJADOR
            mMAnu = mANUALES
            ' The daily base is UMA when concept 52 is marked "SI" for it, otherwise the minimum
            ' wage.
            SalMin = IIf(mCONS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            SalMin = IIf(mCONS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Length of the month that holds the period's start date; only a 31-day month can add
            ' the extra day below.
            MesDias = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            'CASO_1
            Dim CASO_1 As Integer
            'DAUS ANUAL:
            CASO_1 = mMAnu("DAUS").AcumuladoMensual
            ' Month-accumulated absences not explained by incapacity or discount days; only the
            ' days beyond 7 count, for example 10 absences with 1 incapacity day give 9 and then
            ' 2.
            CASO_1 = CInt(CASO_1 - (mMAnu("DINCAP").AcumuladoMensual + mMAnu("DIASM").AcumuladoMensual + mMAnu("DIAST").AcumuladoMensual))
            If CASO_1 >= 7 Then
                CASO_1 = CASO_1 - 7
            Else
                CASO_1 = 0
            End If
            'DAUS MES:
            '****************************************************** SS PROPORCIONAL
            Dim CASO_2 As Integer = 0
            ' This period's absences minus its incapacity and discount days; this can come out
            ' negative.
            CASO_2 = CInt(mCONS("DAUS").Total)
            CASO_2 = CInt(CASO_2 - (mCONS("DINCAP").Total + mCONS("DIASM").Total + mCONS("DIAST").Total))
            Dim DiasTrabIMSS As Integer = CASO_1 + CASO_2
            DiasTrabIMSS = IIf(DiasTrabIMSS < 0, 0, DiasTrabIMSS)
            '-------------------------------------------------------------------------------------------------------

            'DIAS DEL TRABAJADOR EN ESTE PERIODO A CONSIDERAR PARA IMSS
            mes_30 = CInt(mCONS("DVIG").Total + mCONS("DPEND").Total)

            ' ¿Se trata de un mes completo de 31 días y el trabajador es de confianza? 
            Dim Dias_Complemento_CI As Integer = 0
            ' The extra 31st day applies only to quincenal or monthly categories, at month end,
            ' for workers of factor C, and when the confianza payment parameter is on.
            If (MesDias = 31) And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") Then
                If mPERIODO.IsMesFin Then
                    ' ¿Se paga la gratificación de confianza proporcional?.
                    If mTRAb.CategoriaFactor = "C" Then
                        If gPARAMS02.PagoConfianza Then
                            Dias_Complemento_CI = 1
                        End If
                    End If
                End If
            End If
            '-------------------------------------------------------
            mCONC = mCONCEPTOS("52")
            mes_30 = mes_30 + Dias_Complemento_CI
            ' Contribution days per branch: period days (DVIG + DPEND, plus the extra day) minus
            ' incapacity and discount days.
            Dim DiasTotIMSS As Integer = CInt(mes_30 - (mCONS("DINCAP").Total + mCONS("DIASM").Total + mCONS("DIAST").Total))
            Dim DiasTot5152IMSS As Integer = CInt(mes_30 - (mCONS("DINCAP").Total + mCONS("DIASM").Total + mCONS("DIAST").Total))
            Dim DiasTot18IMSS As Integer = CInt(mes_30 - (mCONS("DINCAP").Total + mCONS("DIASM").Total + mCONS("DIAST").Total))
            ' The invalidity and retirement branches also subtract this period's absence days, for
            ' example 15 − 2 − 1 = 12 where the other branches get 13.
            Dim DiasTot1017_45IMSS As Integer = CInt(mes_30 - CASO_2 - (mCONS("DINCAP").Total + mCONS("DIASM").Total + mCONS("DIAST").Total))
            Dim DiasTot1017_45IMSS_ISSS As Integer = CInt(mes_30 - CASO_2 - (mCONS("DINCAP").Total + mCONS("DIASM").Total + mCONS("DIAST").Total))

            ' Negative day counts are held at 0 so that no branch contributes negatively.
            DiasTotIMSS = IIf(DiasTotIMSS < 0, 0, DiasTotIMSS)
            DiasTot5152IMSS = IIf(DiasTot5152IMSS < 0, 0, DiasTot5152IMSS)
            DiasTot18IMSS = IIf(DiasTot18IMSS < 0, 0, DiasTot18IMSS)

            DiasTot1017_45IMSS = IIf(DiasTot1017_45IMSS < 0, 0, DiasTot1017_45IMSS)
            DiasTot1017_45IMSS_ISSS = IIf(DiasTot1017_45IMSS_ISSS < 0, 0, DiasTot1017_45IMSS_ISSS)

            If mCONC.Capturado Then

                ' The first non-zero of Cap1, Cap2, Cap3 is used, and 0 if all are zero.
                If mCONC.Cap1 <> 0 Then
                    mCONC.Total = mCONC.Cap1
                    ' Only a Cap1 amount is also added to DNOM; Cap2 and Cap3 are not.
                    mCONS("DNOM").Total += mCONC.Cap1
                ElseIf mCONC.Cap2 <> 0 Then
                    mCONC.Total = mCONC.Cap2
                ElseIf mCONC.Cap3 <> 0 Then
                    mCONC.Total = mCONC.Cap3
                Else
                    mCONC.Total = 0
                End If

            Else

                ' Workers earning under 1.0452 times the daily base owe nothing; the early exit
                ' leaves 52A unchanged.
                If mTRAb.SueldoDiario < (SalMin * 1.0452) Then
                    mCONS("52").Total = 0
                    Exit Function
                End If

                ' Cálculo de acumulados base IMSS (cotización).
                Dim bI_Base As Double = (mCONS("DVAC").Total * mCONS("21").Total + mCONS("30").Total) / 365

                Dim bD_Base As Double = (mCONS("10").Total + mCONS("19").Total + mCONS("18").Total + mCONS("17").Total + mCONS("45").Total) / mes_30

                '-------------------------------------------
                'ENfermedades no laborales
                'EXCEDENTE
                Dim CapSal As Double = mTRAb.SueldoIntegrado

                '-------------------------------------
                Dim cpt As Double
                Dim pdt As Double
                Dim crpt As Double
                Dim ivt As Double
                Dim cvt As Double
                Dim cvst As Integer
                Dim ivst As Integer
                '-------------------------------------

                'EL SMGV HA CAMBIADO 
                '---------------------------------------------------------------------
                Dim DT_IMSS_ As DataRow()
                Dim ROW_IMSS_ As DataRow
                'FECHA ACTUAL DEL DESCUENTO DE IMSS
                DT_IMSS_ = MOD_TABLAS.dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                ' The rates come from the newest rate row dated on or before the period start; the
                ' date is written in invariant MM/dd/yyyy form for the DataTable filter. With no
                ' matching row every rate stays 0, and missing columns also read as 0.
                If DT_IMSS_.Length > 0 Then
                    'FECHA ACTUAL DEL DESCUENTO DE IMSS
                    ROW_IMSS_ = DT_IMSS_.First
                    cpt = IIf(Not IsDBNull(ROW_IMSS_("cpt")), ROW_IMSS_("cpt"), 0)
                    pdt = IIf(Not IsDBNull(ROW_IMSS_("pdt")), ROW_IMSS_("pdt"), 0)
                    crpt = IIf(Not IsDBNull(ROW_IMSS_("crpt")), ROW_IMSS_("crpt"), 0)
                    ivt = IIf(Not IsDBNull(ROW_IMSS_("ivt")), ROW_IMSS_("ivt"), 0)
                    cvt = IIf(Not IsDBNull(ROW_IMSS_("cvt")), ROW_IMSS_("cvt"), 0)
                    cvst = IIf(Not IsDBNull(ROW_IMSS_("cvst")), ROW_IMSS_("cvst"), 0)
                    ivst = IIf(Not IsDBNull(ROW_IMSS_("ivst")), ROW_IMSS_("ivst"), 0)

                End If
                '----------------------------------------------------------------------

                Dim eisSE As Double = (CapSal - (SalMin * 3)) * (cpt / 100) * DiasTotIMSS
                ' Surplus contribution only on the integrated salary above three times the base,
                ' for example (500 − 300) × 0.4% × 15 = 12; below that it is 0.
                If eisSE < 0 Then eisSE = 0
                'EnfVidaPros
                Dim deisSE As Double = CapSal * (pdt / 100) * DiasTot5152IMSS
                'RyCV
                Dim ensV As Double = CapSal * (crpt / 100) * DiasTot18IMSS
                'IV
                '-------------------------------------
                'INVBase
                Dim invb As Double = 0
                ' The invalidity base is capped at ivst times the daily base, for example 25 × 100
                ' = 2500 when the integrated salary is 3000.
                If mTRAb.SueldoIntegrado >= (ivst * SalMin) Then
                    invb = SalMin * ivst * (ivt / 100) * DiasTot1017_45IMSS
                Else
                    invb = (mTRAb.SueldoIntegrado * (ivt / 100) * DiasTot1017_45IMSS)
                End If
                '-------------------------------------

                Dim Esis0 As Double = 0
                ' The retirement base is capped the same way, at cvst times the daily base.
                If mTRAb.SueldoIntegrado >= SalMin * cvst Then
                    Esis0 = ((SalMin * cvst) * (cvt / 100) * DiasTot1017_45IMSS_ISSS)
                Else
                    Esis0 = (mTRAb.SueldoIntegrado * (cvt / 100) * DiasTot1017_45IMSS_ISSS)
                End If

                If eisSE < 0 Then eisSE = 0
                ' 52 is the sum of all five branches.
                mCONS("52").Total = eisSE + deisSE + ensV + invb + Esis0
                ' 52A records just the invalidity and retirement part of 52.
                mCONS("52A").Total = invb + Esis0

            End If
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    Public Function d_52S_COSTOPREVSOCIAL_(mTRABAJADOR As CLS_TRABAJADORc, _
                                      mPERIODO As CLS_PERIODO, _
                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim mCONS As CLS_COLLECTION_CONCEPTOS
        Try

            mCONS = mCONCEPTOS
            ' The total is reset first, so a failed calculation leaves 0 rather than an old
            ' amount.
            mCONS("52S").Total = 0

            If mCONS("52S").Capturado Then
                mCONS("52S").Total = mCONS("52S").Cap1
            Else
                ' Uncaptured, it is 5% of the PERC total, for example 10000 gives 500.
                mCONS("52S").Total = mCONS("PERC").Total * 0.05
            End If

        Catch ex As Exception
            MessageBox.Show("d_52S_COSTOPREVSOCIAL_ : " & ex.Message)
        End Try
    End Function

    '--------------------------------------------------------------------------------

End Class
