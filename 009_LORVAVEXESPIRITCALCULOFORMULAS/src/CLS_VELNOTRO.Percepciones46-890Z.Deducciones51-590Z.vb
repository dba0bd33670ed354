' Computes payroll concept amounts for one worker and one period by reading and writing items of a
' shared concept collection keyed by code such as "46", "PGR1", "IMP1" or "51". The income methods
' take an amount from the first nonzero capture (Cap1, then Cap2, then Cap3) and two of them also
' add it to "PGR1", so they must run before the tax methods that read "PGR1". The tax methods
' combine "PGR1", day counters and the month's accumulations in mANUALES with the 113, 114 and 115
' brackets from CLS_TABLAS_IMPUESTOS, then put a positive net in "51" and a negative one in "51A",
' while the regulation 86 and 79 methods fill "51B" and "51C". Every method catches its own
' exceptions and shows them in a MessageBox instead of rethrowing, so a missing key stops that
' method partway and leaves the totals written so far. None of the functions declares a return
' type or has a Return statement, so each returns Nothing and does its work only by changing the
' collection.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT.CALCULO.PROCESO
Imports System.Windows.Forms

Partial Public Class CLS_VELNOTRO : Implements I_FORMULARIO
#Region "Conceptos de Percepción"

    ''' <summary>
    ''' Sets the "46" amount only when gPARAMS02.Subsidio_Incap is nonzero. Cap1 is multiplied by
    ''' 40% of the daily wage, Cap2 by the full daily wage, and Cap3 is taken as a fixed amount. For
    ''' example, SueldoDiario 500 with Cap1 3 gives 500 * 0.4 * 3 = 600. Unlike "50" and "56B", this
    ''' amount is not added to "PGR1".
    ''' </summary>
    Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' When the parameter is zero, nothing here runs, so Total, Exento and Gravado keep
                ' whatever values they held before.
                If gPARAMS02.Subsidio_Incap <> 0 Then 'Si aplica subsidio 
                    ' The first nonzero capture wins. If all three captures are zero, Total is
                    ' left as it was and not reset.
                    If .Item("46").Cap1 <> 0 Then
                        .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                    ElseIf .Item("46").Cap2 <> 0 Then
                        .Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2
                    ElseIf .Item("46").Cap3 <> 0 Then
                        .Item("46").Total = .Item("46").Cap3
                    End If

                    ' The value 1 makes the whole amount taxable. Any nonzero value other than 1
                    ' or 2 computes Total but leaves the exempt/taxable split untouched.
                    If gPARAMS02.Subsidio_Incap = 1 Then 'El concepto es 100% gravable
                        .Item("46").Exento = 0
                        .Item("46").Gravado = .Item("46").Total
                    End If

                    If gPARAMS02.Subsidio_Incap = 2 Then  'El concepto es 100% Exento
                        .Item("46").Exento = .Item("46").Total
                        .Item("46").Gravado = 0
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Takes the "50" amount from the first nonzero capture, adds it to "PGR1" and treats all of it
    ''' as taxable.
    ''' </summary>
    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1    'Importe capturado
                ElseIf .Item("50").Cap2 <> 0 Then       'Importe capturado
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then       'Importe capturado
                    .Item("50").Total = .Item("50").Cap3
                End If
                ' The add is cumulative, so running this method twice in one calculation counts
                ' the amount twice in "PGR1". It must run before the ISPT methods read "PGR1".
                .Item("PGR1").Total += .Item("50").Total     'Suma la percepcion gravable a la terminada
                .Item("50").Exento = 0
                ' Exento is zeroed first, so Gravado always equals Total.
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Applies the same capture precedence, "PGR1" accumulation and fully taxable split as
    ''' p_50_AJUSTE_SUELDOS_NETOS_, here to concept "56B".
    ''' </summary>
    Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("56B").Cap1 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap1    'Importe capturado
                ElseIf .Item("56B").Cap2 <> 0 Then       'Importe capturado
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 <> 0 Then       'Importe capturado
                    .Item("56B").Total = .Item("56B").Cap3
                End If
                ' If no capture is nonzero, the previous "56B" Total is what gets added to "PGR1".
                .Item("PGR1").Total += .Item("56B").Total     'Suma la percepcion gravable a la terminada
                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Copies Cap1 into the "890Z" Total only when the concept is flagged as captured. Cap2 and
    ''' Cap3 are ignored, and an uncaptured item keeps its previous Total. d_51x_REGLAMENTO_86_
    ''' checks this capture to drop the concept "30" portion of "51B".
    ''' </summary>
    Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("890Z").Capturado Then
                    .Item("890Z").Total = .Item("890Z").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Mirrors p_890Z_AJUSTE_ for "590Z": Cap1 becomes Total only when the item is captured. The
    ''' same capture is checked by d_51x_REGLAMENTO_86_.
    ''' </summary>
    Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("590Z").Capturado Then
                    .Item("590Z").Total = .Item("590Z").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

#Region "Calculos de Impuestos "

    ''' <summary>
    ''' Builds "51B" as the extra tax caused by concepts "08A", "31" and "31A" when each is flagged
    ''' Reglamento 86. A baseline tax is computed on 30 days of wage. For each income, its monthly
    ''' share is added to that wage, the tax is recomputed, and the tax difference divided by the
    ''' monthly share gives a rate that is then applied to the whole amount. For example,
    ''' SueldoDiario 300 gives 9000. An "08A" amount of 3650 has a monthly share of 3650 / 365 *
    ''' 30.4 = 304. If the tax rises by 30.4, the rate is 0.1 and the retention is 365.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mSUELDOMENSUALINGRESO As Double
        Dim mISPTCONSTRIBUTARIO As Double

        Dim mIMPUESTO = New CLS_IMPUESTOS
        Dim mIMPUESTO1 = New CLS_IMPUESTOS
        Dim mIMPUESTO13 = New CLS_IMPUESTOS


        Dim mIMPORTE As Double
        Dim mIMPORTEMENSUAL As Double
        Dim mIMPORTEANUAL As Double
        Dim mIMPORTEMENSUAL3 As Double
        Dim mIMPORTEMENSUAL5 As Double

        Try

            With mCONCEPTOS

                Dim mDiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' The wage is projected over a flat 30 days, whatever the month length.
                Dim mSUELDOMENSUAL As Double = mTRABAJADOR.SueldoDiario * 30 'Se esta proyectando el sueldo a 30 dias

                mIMPORTEMENSUAL3 = 0
                mIMPORTEMENSUAL5 = 0

                ' The baseline is computed once and subtracted in each of the three marginal
                ' calculations below, so it must come before them.
                mIMPUESTO.CalculoReglamento113SinSubsEmp_(mSUELDOMENSUAL)
                'EN PTU NO ESTOY INCLUYENDO EL FALTANTE DE PAGO DE ISR DEBI FUERO DE PTU

                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    '=================================================================================================================================================

                    If .Item("08A").Reglamento = 86 Then
                        mIMPORTE = .Item("08A").Total
                        ' Converts the amount into its monthly share using 30.4 days.
                        ' d_51x_REGLAMENTO_86_ uses 30 here instead.
                        mIMPORTEANUAL = mIMPORTE / 365 * 30.4
                        mSUELDOMENSUALINGRESO = mSUELDOMENSUAL + mIMPORTEANUAL
                        mIMPUESTO1.CalculoReglamento113SinSubsEmp_(mSUELDOMENSUALINGRESO)
                        ' This is the marginal tax attributable only to the added income.
                        mISPTCONSTRIBUTARIO = mIMPUESTO1.ISPT - mIMPUESTO.ISPT
                        ' The zero guard avoids dividing by zero. An income of zero contributes
                        ' nothing.
                        If mIMPORTEANUAL <> 0 Then
                            mIMPORTEMENSUAL = mISPTCONSTRIBUTARIO / mIMPORTEANUAL
                            ' "08A" is kept in its own variable with assignment, while "31" and
                            ' "31A" accumulate into mIMPORTEMENSUAL3.
                            mIMPORTEMENSUAL5 = mIMPORTE * mIMPORTEMENSUAL
                        Else
                            mIMPORTEMENSUAL5 = 0
                        End If
                    Else
                        mIMPORTEMENSUAL5 = 0
                    End If

                    '=================================================================================================================================================
                    If .Item("31").Reglamento = 86 Then
                        ' Only the non-exempt part of "31" is used, by subtracting the "EX31"
                        ' total. "31A" below is taken whole.
                        mIMPORTE = .Item("31").Total - .Item("EX31").Total
                        mIMPORTEANUAL = mIMPORTE / 365 * 30.4
                        mSUELDOMENSUALINGRESO = mSUELDOMENSUAL + mIMPORTEANUAL
                        ' mIMPUESTO1 is reused for each concept, and its ISPT is read immediately
                        ' after each calculation so that the previous concept's result is not
                        ' carried over.
                        mIMPUESTO1.CalculoReglamento113SinSubsEmp_(mSUELDOMENSUALINGRESO)
                        mISPTCONSTRIBUTARIO = mIMPUESTO1.ISPT - mIMPUESTO.ISPT
                        If mIMPORTEANUAL <> 0 Then
                            mIMPORTEMENSUAL = mISPTCONSTRIBUTARIO / mIMPORTEANUAL
                            mIMPORTEMENSUAL3 += mIMPORTE * mIMPORTEMENSUAL
                        Else
                            mIMPORTEMENSUAL3 += 0
                        End If
                    Else
                        mIMPORTEMENSUAL3 += 0
                    End If

                    If .Item("31A").Reglamento = 86 Then
                        mIMPORTE = .Item("31A").Total
                        mIMPORTEANUAL = mIMPORTE / 365 * 30.4
                        mSUELDOMENSUALINGRESO = mSUELDOMENSUAL + mIMPORTEANUAL
                        mIMPUESTO1.CalculoReglamento113SinSubsEmp_(mSUELDOMENSUALINGRESO)
                        mISPTCONSTRIBUTARIO = mIMPUESTO1.ISPT - mIMPUESTO.ISPT
                        If mIMPORTEANUAL <> 0 Then
                            mIMPORTEMENSUAL = mISPTCONSTRIBUTARIO / mIMPORTEANUAL
                            mIMPORTEMENSUAL3 += mIMPORTE * mIMPORTEMENSUAL
                        Else
                            mIMPORTEMENSUAL3 += 0
                        End If
                    Else
                        mIMPORTEMENSUAL3 += 0
                    End If

                    ' The sum of the per-concept retentions is floored at zero, so a negative
                    ' marginal difference can never produce a refund here.
                    .Item("51B").Total = mIMPORTEMENSUAL3 + mIMPORTEMENSUAL5
                    If .Item("51B").Total < 0 Then .Item("51B").Total = 0

                End If
                '=================================================================================================================================================
            End With

        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates the whole table-based tax calculation to CalculaISRNominaSegunTabla, adding only
    ''' the error message wrapper.
    ''' </summary>
    Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Calculates monthly table tax and credit for "PGR1" plus "PSGR". Month-to-date amounts come
    ''' from mANUALES and current amounts from mCONCEPTOS. At month end it settles the full month
    ''' minus what was already withheld. Before month end it projects a monthly base and prorates
    ''' the tax by this period's days. The net of "IMP1" minus "CRED" is routed to "51" or "51A". At
    ''' month end a negative "IMP1" is either refunded through "800" or cleared, and captured "51"
    ''' or "51A" values override everything else.
    ''' </summary>
    Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mLimiteInferior, mCuotaFija, mExcedente, mImpuestoMarginal, mCredito, mIsptFinal As Double
                    Dim mPercepcionGravable As Double
                    ' DiasProyecta is the number of days that a monthly figure represents when
                    ' projecting and prorating.
                    Dim mDIASPAGO As Double = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.DiasProyecta
                    Dim DiasOperacion As Double
                    Dim mAcumDiasOperacion As Double

                    ' Worked days for this period are the sum of the day counters minus absences
                    ' ("DAUS").
                    DiasOperacion = (.Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + _
                                   .Item("DVAC").Total + .Item("DIASC").Total)
                    DiasOperacion = DiasOperacion - .Item("DAUS").Total

                    ' Month-to-date worked days are built the same way from the AcumuladoMensual
                    ' values. Together with the current days, they form the divisor of the
                    ' projection.
                    mAcumDiasOperacion = (mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DIASC").AcumuladoMensual)
                    mAcumDiasOperacion = mAcumDiasOperacion - mANUALES.Item("DAUS").AcumuladoMensual

                    ' When "PGR1" is zero or negative, no tax or credit is computed and "IMP1",
                    ' "SUBS" and "CRED" are zeroed.
                    If .Item("PGR1").Total > 0 Then
                        'Obtengo la tabla que corresponde para calcular el ISPT
                        If mPERIODO.IsMesFin Then
                            ' At month end the real month total is used without projection. The
                            ' base is zero when this period has no worked days.
                            mPercepcionGravable = IIf(DiasOperacion > 0, mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANUALES.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total, 0)
                        Else
                            ' Before month end the summed income is turned into a monthly figure:
                            ' divided by the month's days so far (mAcumDiasOperacion plus
                            ' DiasOperacion) and multiplied by DiasProyecta. Example:
                            ' 6000 over 15 days with DiasProyecta 30.4 gives 12160.
                            mPercepcionGravable = IIf(DiasOperacion > 0, (mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANUALES.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total) / (DiasOperacion + mAcumDiasOperacion) * mDIASPAGO, 0)
                        End If

                        ' A nonzero capture replaces both the "PGR1" Total and the taxable base
                        ' directly, bypassing the month-to-date sum and the projection.
                        If .Item("PGR1").Cap1 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap1
                            mPercepcionGravable = .Item("PGR1").Total
                        ElseIf .Item("PGR1").Cap2 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap2
                            mPercepcionGravable = .Item("PGR1").Total
                        ElseIf .Item("PGR1").Cap3 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap3
                            mPercepcionGravable = .Item("PGR1").Total
                        End If

                        ' The brackets are chosen by the projected monthly base, not by this
                        ' period's amount.
                        Dim mTablaDeImpuestos113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113( _
                        mPercepcionGravable)
                        Dim mTablaDeImpuestos114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mPercepcionGravable)
                        Dim mTablaDeImpuestos115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115( _
                        mPercepcionGravable)

                        mLimiteInferior = mTablaDeImpuestos113.LimiteInferior
                        mCuotaFija = mTablaDeImpuestos113.CuotaFija
                        ' Excedente is stored as a percentage. For example, a base of 12000 with
                        ' LimiteInferior 10000, Excedente 20 and CuotaFija 1000 gives 2000 * 0.2 +
                        ' 1000 = 1400.
                        mExcedente = mTablaDeImpuestos113.Excedente / 100

                        mImpuestoMarginal = (mPercepcionGravable - mLimiteInferior) * mExcedente + mCuotaFija
                        'Sustraigo el Acumulado de ISPT para saber cual es la retencion que me falta 
                        If mPERIODO.IsMesFin Then
                            ' At month end, tax already withheld this month is subtracted, so only
                            ' the remaining amount is charged. The result can be negative.
                            mImpuestoMarginal = mImpuestoMarginal - mANUALES.Item("IMP1").AcumuladoMensual
                        Else
                            ' Before month end, the monthly tax is prorated to this period's days.
                            ' For example, 1400 / 30.4 * 15 ≈ 690.79.
                            mImpuestoMarginal = mImpuestoMarginal / mDIASPAGO * DiasOperacion  'Se proyectan los dias
                        End If
                        .Item("IMP1").Total = mImpuestoMarginal
                        ' A captured "IMP1" overrides the computed tax, after the accumulated
                        ' amount has been subtracted.
                        If .Item("IMP1").Capturado Then .Item("IMP1").Total = .Item("IMP1").Cap1
                        .Item("SUBS").Total = 0
                        mCredito = mTablaDeImpuestos115.CuotaFija

                        If mPERIODO.IsMesFin Then
                            mCredito = mCredito - mANUALES.Item("CRED").AcumuladoMensual
                            ' At month end, the remaining credit is prorated by worked days over
                            ' the period's Dias, not over DiasProyecta.
                            mCredito = mCredito / mPERIODO.Dias * DiasOperacion
                        Else
                            mCredito = mCredito / mDIASPAGO * DiasOperacion
                        End If
                        .Item("CRED").Total = mCredito

                        If .Item("CRED").Capturado Then .Item("CRED").Total = .Item("CRED").Cap1
                    Else

                        .Item("IMP1").Total = 0
                        .Item("SUBS").Total = 0
                        .Item("CRED").Total = 0
                    End If
                    ' A net of exactly zero matches neither branch, so "51" and "51A" keep their
                    ' previous values.
                    mIsptFinal = .Item("IMP1").Total - .Item("CRED").Total
                    If mIsptFinal > 0 Then
                        .Item("51").Total = mIsptFinal
                        .Item("51A").Total = 0
                    ElseIf mIsptFinal < 0 Then
                        .Item("51").Total = 0
                        .Item("51A").Total = mIsptFinal
                    End If

                    ' Month-end adjustment applies only when there is income ("PERC" > 0) and only
                    ' to a negative "IMP1", which happens when earlier withholdings exceed the
                    ' month's tax.
                    If mPERIODO.IsMesFin And .Item("PERC").Total > 0 Then
                        ' Here the real calendar length of the month is used, not DiasProyecta.
                        Dim mDiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim mdiasMensualesDeduccion As Double

                        mdiasMensualesDeduccion = 0
                        ' Deduction days leave out "DIASC", unlike DiasOperacion, and subtract
                        ' "DINCAP" as an absolute value along with "DAUS", for both the current
                        ' period and the month-to-date figures.
                        mdiasMensualesDeduccion += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total
                        mdiasMensualesDeduccion = mdiasMensualesDeduccion - (.Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total))
                        mdiasMensualesDeduccion += mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                        mdiasMensualesDeduccion = mdiasMensualesDeduccion - (mANUALES.Item("DAUS").AcumuladoMensual + IIf(mANUALES.Item("DINCAP").AcumuladoMensual < 0, mANUALES.Item("DINCAP").AcumuladoMensual * -1, mANUALES.Item("DINCAP").AcumuladoMensual))

                        ' With refund enabled, the overpaid tax goes to "800" as a positive
                        ' amount. "51A" becomes the credit spread over deduction days. For
                        ' example, "CRED" 300 in a 31-day month with 31 deduction days gives -300.
                        If mTRABAJADOR.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                            .Item("800").Total = .Item("IMP1").Total * -1
                            .Item("51").Total = 0
                            .Item("51A").Total = ((.Item("CRED").Total / mDiasMes) * mdiasMensualesDeduccion) * -1
                            If .Item("PERC").Total <= 0 Then
                                .Item("IMP1").Total = 0
                                .Item("CRED").Total = 0
                                .Item("800").Total = 0
                            End If
                        ElseIf mTRABAJADOR.Aplica_Dev_ISR = False And .Item("IMP1").Total < 0 Then
                            .Item("IMP1").Total = 0
                            .Item("CRED").Total = 0
                            .Item("51").Total = 0
                            .Item("51A").Total = 0
                        End If
                    End If


                    'Se captura el importe del 51
                    If .Item("51").Capturado Then
                        .Item("51").Total = .Item("51").Cap1
                        .Item("51A").Total = 0
                    End If

                    If .Item("51A").Capturado Then
                        .Item("51").Total = 0
                        .Item("51A").Total = .Item("51A").Cap1
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Projects the month's taxable base from the sequences still to be paid. The base is the
    ''' current "PGR1" times the remaining sequences plus the month's accumulated "PGR1". Tax and
    ''' credit are computed on that base, month-to-date amounts are subtracted, and the remainder is
    ''' split evenly over the remaining sequences. For example, SecuenciasMes 4 and SecuenciaActual
    ''' 2 give 3. With "PGR1" 2500 and 2500 accumulated, the base is 10000. A tax of 1000 minus 200
    ''' accumulated, divided by 3, gives 266.67 for this period.
    ''' </summary>
    Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' variables para calcular Impuestos / subsidio/credito  al empleo
                    Dim mLimiteInferior, mCuotaFija, mExcedente, mImpuestoMarginal, mCredito As Double
                    Dim mPercepcionGravable As Double
                    Dim mTablaDeImpuestos113, mTablaDeImpuestos115 As CLS_TABLAS_IMPUESTOS
                    Dim mSobreOrden As Integer
                    'Para proyectar la PG actual 
                    mSobreOrden = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1 'Se Obtienen las secuencias que faltan pagar en el mes
                    ' The count is clamped to 1 so that a period past the month's last sequence
                    ' neither inflates the base with zero or negative factors nor divides by zero
                    ' later.
                    If mSobreOrden <= 0 Then mSobreOrden = 1

                    'Proyecto la Percepcion Gravable
                    If .Item("PGR1").Capturado Then 'Si el concepto esta capturado, no proyectar, tomar el valor ya calculado
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        mPercepcionGravable = .Item("PGR1").Total
                    Else
                        mPercepcionGravable = .Item("PGR1").Total * mSobreOrden + mANUALES.Item("PGR1").AcumuladoMensual
                    End If

                    ' The guard tests this period's "PGR1" Total, not the projected base, so a
                    ' zero current income skips the tax even when there is month-to-date income.
                    If .Item("PGR1").Total > 0 Then
                        mTablaDeImpuestos113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mPercepcionGravable)
                        Dim mTablaDeImpuestos114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mPercepcionGravable)
                        mTablaDeImpuestos115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mPercepcionGravable)
                        'PROYECTO EL IMPUESTO 113 
                        If .Item("IMP1").Capturado Then 'Si el concepto esta capturado no proyectar, tomar el valor ya calculado
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        Else
                            mLimiteInferior = mTablaDeImpuestos113.LimiteInferior
                            mCuotaFija = mTablaDeImpuestos113.CuotaFija
                            mExcedente = mTablaDeImpuestos113.Excedente / 100
                            mImpuestoMarginal = (mPercepcionGravable - mLimiteInferior) * mExcedente + mCuotaFija
                            ' Subtracting the month's accumulated tax spreads only the outstanding
                            ' amount over the remaining payments.
                            .Item("IMP1").Total = mImpuestoMarginal - mANUALES.Item("IMP1").AcumuladoMensual
                        End If

                        'PROYECTO EL CREDITO
                        If .Item("CRED").Capturado Then 'Si el concepto esta capturado no proyectar, tomar el valor ya calculado
                            .Item("CRED").Total = .Item("CRED").Cap1
                        Else
                            mCredito = mTablaDeImpuestos115.CuotaFija
                            .Item("CRED").Total = mCredito - mANUALES.Item("CRED").AcumuladoMensual
                        End If

                        ' Dividing by the remaining sequences gives this period's even share of
                        ' what is left for the month.
                        .Item("IMP1").Total = .Item("IMP1").Total / mSobreOrden
                        .Item("CRED").Total = .Item("CRED").Total / mSobreOrden
                    Else

                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                        .Item("SUBS").Total = 0

                    End If

                    ' As in d_51_ISPT_, a zero net leaves "51" and "51A" unchanged.
                    Dim mIMPUESTO_A_PAGAR As Double = .Item("IMP1").Total - .Item("CRED").Total
                    If mIMPUESTO_A_PAGAR > 0 Then
                        .Item("51").Total = mIMPUESTO_A_PAGAR
                        .Item("51A").Total = 0
                    ElseIf mIMPUESTO_A_PAGAR < 0 Then
                        .Item("51").Total = 0
                        .Item("51A").Total = mIMPUESTO_A_PAGAR
                    End If

                    ' A captured "51" takes its first nonzero capture and clears "51A". If all
                    ' three captures are zero, the computed "51" stays but "51A" is still cleared.
                    If .Item("51").Capturado Then
                        If .Item("51").Cap1 <> 0 Then
                            .Item("51").Total = .Item("51").Cap1
                        ElseIf .Item("51").Cap2 <> 0 Then
                            .Item("51").Total = .Item("51").Cap2
                        ElseIf .Item("51").Cap3 <> 0 Then
                            .Item("51").Total = .Item("51").Cap3
                        End If
                        .Item("51A").Total = 0
                    End If
                    ' Checked after "51", so a captured "51A" prevails when both are captured.
                    If .Item("51A").Capturado Then
                        If .Item("51A").Cap1 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap1
                        ElseIf .Item("51A").Cap2 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap2
                        ElseIf .Item("51A").Cap3 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap3
                        End If
                        .Item("51").Total = 0
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates to CalculaISRNominaIncisoCMixto, passing all arguments including Operacion
    ''' unchanged, and only adds the error message.
    ''' </summary>
    Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try

            CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses an average-wage method. The period's "PGR1" is scaled to a monthly wage over "DNOM"
    ''' plus "DPEND" days. Tax (113), subsidy (114) and credit (115) are computed monthly and then
    ''' scaled back to those days. The net is "IMP1" minus "SUBS" and "CRED". For example, "PGR1"
    ''' 6000 over 15 days gives 6000 / 15 * 30.4166 ≈ 12166.4 as the monthly wage.
    ''' </summary>
    Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mDIASPAGO As Double = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.DiasProyecta
                    ' variables para calcular Impuestos / subsidio/credito  al empleo
                    Dim mLimiteInferior, mCuotaFija, mExcedente, mExcedenteSubsidio, mImpuestoMarginal, mSubsidio, mCredito As Double
                    Dim mSueldoMedio, mDiasQuincenales As Double

                    ' The fixed 30.4166 replaces the DiasProyecta value read just above for every
                    ' use in this method.
                    mDIASPAGO = 30.4166
                    mDiasQuincenales = .Item("DNOM").Total + .Item("DPEND").Total
                    ' If "DNOM" plus "DPEND" is zero, the Double division yields Infinity or NaN
                    ' rather than raising an exception.
                    mSueldoMedio = (.Item("PGR1").Total / mDiasQuincenales) * mDIASPAGO

                    ' A nonzero capture replaces "PGR1", and the monthly wage is recomputed from
                    ' it over the same days.
                    If .Item("PGR1").Cap1 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        mSueldoMedio = (.Item("PGR1").Total / mDiasQuincenales) * mDIASPAGO
                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        mSueldoMedio = (.Item("PGR1").Total / mDiasQuincenales) * mDIASPAGO
                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        mSueldoMedio = (.Item("PGR1").Total / mDiasQuincenales) * mDIASPAGO
                    End If

                    Dim mTablaDeImpuestos113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mSueldoMedio)
                    Dim mTablaDeImpuestos114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mSueldoMedio)
                    Dim mTablaDeImpuestos115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mSueldoMedio)

                    mLimiteInferior = mTablaDeImpuestos113.LimiteInferior
                    mCuotaFija = mTablaDeImpuestos113.CuotaFija
                    mExcedente = mTablaDeImpuestos113.Excedente / 100

                    mImpuestoMarginal = (mSueldoMedio - mLimiteInferior) * mExcedente + mCuotaFija

                    ' The monthly tax is turned back into the period's share, for example (tax /
                    ' 30.4166) * 15.
                    .Item("IMP1").Total = (mImpuestoMarginal / mDIASPAGO) * mDiasQuincenales

                    If .Item("IMP1").Capturado Then
                        If .Item("IMP1").Cap1 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        ElseIf .Item("IMP1").Cap2 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap2
                        ElseIf .Item("IMP1").Cap3 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap3
                        End If
                    End If

                    mLimiteInferior = mTablaDeImpuestos114.LimiteInferior
                    mCuotaFija = mTablaDeImpuestos114.CuotaFija
                    mExcedenteSubsidio = mTablaDeImpuestos114.Excedente / 100

                    ' The subsidy base multiplies the excess over the 114 lower limit by the 113
                    ' rate and then by the 114 percentage before adding the 114 CuotaFija. This
                    ' overwrites mImpuestoMarginal, which is no longer needed for "IMP1".
                    mImpuestoMarginal = (mSueldoMedio - mLimiteInferior) * mExcedente * mExcedenteSubsidio + mCuotaFija
                    ' gPARAMS02.FactorSubcidio splits this amount: the factored part goes to
                    ' "SUBS" and the rest to "SUBN", both prorated to the period's days.
                    mSubsidio = (mImpuestoMarginal * gPARAMS02.FactorSubcidio)
                    .Item("SUBS").Total = (mSubsidio / mDIASPAGO) * mDiasQuincenales
                    .Item("SUBN").Total = ((mImpuestoMarginal - mSubsidio) / mDIASPAGO) * mDiasQuincenales

                    mCredito = mTablaDeImpuestos115.CuotaFija
                    .Item("CRED").Total = (mCredito / mDIASPAGO) * mDiasQuincenales
                    ' Unlike "IMP1", the credit takes any nonzero capture without checking
                    ' Capturado.
                    If .Item("CRED").Cap1 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    ElseIf .Item("CRED").Cap2 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap2
                    ElseIf .Item("CRED").Cap3 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap3
                    End If

                    ' Here a net of zero or less always goes to "51A", so zero clears "51" instead
                    ' of keeping the old values.
                    Dim mIMPUESTO_A_PAGAR = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)
                    If mIMPUESTO_A_PAGAR > 0 Then
                        .Item("51").Total = mIMPUESTO_A_PAGAR
                        .Item("51A").Total = 0
                    Else
                        .Item("51").Total = 0
                        .Item("51A").Total = mIMPUESTO_A_PAGAR
                    End If

                    ' A captured "51" does not clear "51A" in this method.
                    If .Item("51").Capturado Then
                        If .Item("51").Cap1 <> 0 Then
                            .Item("51").Total = .Item("51").Cap1
                        ElseIf .Item("51").Cap2 <> 0 Then
                            .Item("51").Total = .Item("51").Cap2
                        ElseIf .Item("51").Cap3 <> 0 Then
                            .Item("51").Total = .Item("51").Cap3
                        End If
                    End If
                    ' Nonzero "51A" captures are applied without checking Capturado.
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    'Calculo de las B-C s( Regla5.286 y 5.289)
    'Este calculo se usa:
    '       Cuando la BC tiene vigencía 02/09/2013 o Anterior Y
    '       Cuando el reglamento del ingreso es 86 (Regla 5.285 fracción III) 
    Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Builds "51B" from the marginal tax of concepts "30" (less "EX30"), "21" (less "EX21")
        ' and "29" when each is flagged Reglamento 86. This uses the same difference-of-taxes rate
        ' as d_51x_REGLAMENTO_86_PTU_, but with a 30-day divisor. For example, an amount of 3650
        ' gives 3650 / 365 * 30 = 300 per month. The marginal tax divided by 300 gives the rate
        ' applied to 3650.
        Dim mSUELDOMENSUALINGRESO As Double
        Dim mISPTCONSTRIBUTARIO As Double

        Dim mIMPUESTO = New CLS_IMPUESTOS
        Dim mIMPUESTO1 = New CLS_IMPUESTOS
        Dim mIMPUESTO13 = New CLS_IMPUESTOS
        'CALCULO DEL IMPUESTO SIN AGREGAR EL INGRESO GRAVABLE DEL PAGO ASUMIDO POR EL PATRON
        Dim mIMPORTE As Double
        Dim mIMPORTEMENSUAL As Double
        Dim mIMPORTEANUAL As Double
        Dim mIMPORTEMENSUAL1 As Double
        Dim mIMPORTEMENSUAL2 As Double
        Dim mIMPORTEMENSUAL3 As Double

        Try

            With mCONCEPTOS
                ' Both the wage projection and the monthly share use 30 days, so the rate is
                ' measured on a flat 30-day month.
                Dim mDiasMes As Integer = 30
                Dim mSUELDOMENSUAL As Double = mTRABAJADOR.SueldoDiario * mDiasMes
                ' The baseline tax without the extra income is computed once and subtracted in all
                ' three marginal calculations.
                mIMPUESTO.CalculoReglamento113SinSubsEmp_(mSUELDOMENSUAL)

                If .Item("30").Reglamento = 86 Then
                    ' When "51B" is captured, its Cap1 is used for the "30" part. The final "51B"
                    ' still becomes Cap1 below regardless.
                    If .Item("51B").Capturado Then
                        mIMPORTEMENSUAL = .Item("51B").Cap1
                    Else
                        mIMPORTE = .Item("30").Total - .Item("EX30").Total
                        mIMPORTEANUAL = mIMPORTE / 365 * mDiasMes
                        mSUELDOMENSUALINGRESO = mSUELDOMENSUAL + mIMPORTEANUAL
                        mIMPUESTO1.CalculoReglamento113SinSubsEmp_(mSUELDOMENSUALINGRESO)
                        mISPTCONSTRIBUTARIO = mIMPUESTO1.ISPT - mIMPUESTO.ISPT
                        If mIMPORTEANUAL <> 0 Then
                            mIMPORTEMENSUAL1 = mISPTCONSTRIBUTARIO / mIMPORTEANUAL
                            mIMPORTEMENSUAL = mIMPORTE * mIMPORTEMENSUAL1
                        Else
                            mIMPORTEMENSUAL = 0
                        End If
                        ' A captured "890Z" or "590Z" with a nonzero Cap1 drops only the concept
                        ' "30" portion. The "21" and "29" portions still count.
                        If (.Item("890Z").Capturado Or .Item("590Z").Capturado) And (.Item("890Z").Cap1 <> 0 Or .Item("590Z").Cap1 <> 0) Then
                            mIMPORTEMENSUAL = 0
                        End If
                    End If
                Else
                    mIMPORTEMENSUAL = 0
                End If
                '=================================================================================================================================================
                If .Item("21").Reglamento = 86 Then
                    ' "21" is taxed net of "EX21", while "29" below is taken whole.
                    mIMPORTE = .Item("21").Total - .Item("EX21").Total
                    mIMPORTEANUAL = mIMPORTE / 365 * mDiasMes
                    mSUELDOMENSUALINGRESO = mSUELDOMENSUAL + mIMPORTEANUAL
                    ' mIMPUESTO13 is shared by "21" and "29". Its ISPT is read right after each
                    ' calculation, before the next call recomputes it.
                    mIMPUESTO13.CalculoReglamento113SinSubsEmp_(mSUELDOMENSUALINGRESO)
                    mISPTCONSTRIBUTARIO = mIMPUESTO13.ISPT - mIMPUESTO.ISPT
                    If mIMPORTEANUAL <> 0 Then
                        mIMPORTEMENSUAL1 = mISPTCONSTRIBUTARIO / mIMPORTEANUAL
                        mIMPORTEMENSUAL2 = mIMPORTE * mIMPORTEMENSUAL1
                    Else
                        mIMPORTEMENSUAL2 = 0
                    End If
                Else
                    mIMPORTEMENSUAL2 = 0
                End If
                '=================================================================================================================================================
                If .Item("29").Reglamento = 86 Then
                    mIMPORTE = .Item("29").Total
                    mIMPORTEANUAL = mIMPORTE / 365 * mDiasMes
                    mSUELDOMENSUALINGRESO = mSUELDOMENSUAL + mIMPORTEANUAL
                    mIMPUESTO13.CalculoReglamento113SinSubsEmp_(mSUELDOMENSUALINGRESO)
                    mISPTCONSTRIBUTARIO = mIMPUESTO13.ISPT - mIMPUESTO.ISPT
                    If mIMPORTEANUAL <> 0 Then
                        mIMPORTEMENSUAL1 = mISPTCONSTRIBUTARIO / mIMPORTEANUAL
                        mIMPORTEMENSUAL3 = mIMPORTE * mIMPORTEMENSUAL1
                    Else
                        mIMPORTEMENSUAL3 = 0
                    End If
                Else
                    mIMPORTEMENSUAL3 = 0
                End If
                '=================================================================================================================================================
                'REGLA 5.289 
                '
                'El texto de la REGLA 5.289 es el siguiente: 
                '
                '"5.289 Causación de Rentas Semanas,quincenales o mensuales.(VIGENTE HASTA EL 31 DE ENERO DE 2014) Para determinar una retención de manera quincenal o mensual, debe aplicarse el procedimiento establecido en la Regla 
                '5.286
                'en los siguientes términos: 
                'I.Sumar al ingreso gravable, sobre el cual se calculará la retención, el importe que reciban los trabajadores por concepto de horas extraordinarias, descansos laborados, gratificación anual, primas vacacionales, bono anual y prima de antigüedad exentos.
                'II.Determinar el triple de los ingresos acumulados en el mes o periodo en el que se generan y los subsecuentes. La cantidad que resulte en cada uno de ellos representará el citado promedio.
                'III.El promedio obtenido en la fracción anterior, disminuido por el salario obtenido por la Secretaría de Hacienda y Crédito Público en términos del artículo 303 de la Ley Federal del Trabajo, se adicionará al ingreso gravable, determinándose sobre el nuevo ingreso, la tarifa del Artículo 113 de la Ley.
                'En un meso periodo que comprende días del año próximo anterior, no puede hacerse una nueva escala de tarifa sobre ingresos anuales, pues ésta es acumulada.
                'IV.Al impuesto correspondiente al meso periodo que se determine adicionando el promedio, se le resta el impuesto determinado en la fracción III, proporción que se multiplica por el importe del producto de que se trate, del ingreso gravable del meso periodo, de donde se desprende la retención que debe efectuarse por cada tipo de ingreso."
                '
                'La BC en cuestión requiere cumplir con lo establecido en la REGLA 5.26 Fracc. II "...Las retenciones 
                'mensuales que efectúen estos contribuyentes les serán aceptadas como definitivas..."
                '
                'REGLA5.26 Fracción II (actualmente 5.18 Fracción I.-.	.	.	. Se acredite haber entregado a los trabajadores que lo soliciten, sin costo alguno, dentro de los plazos legalmente previstos, la información de las percepciones y deducciones del trabajador, clasificándolos en gravado y exento al desglosar el entero correspondiente.
                '
                'Este procedimiento convenido entre la C.H. y el Instituto está avalado por la 2a. Sala de la SCJN en lo establecido en la tesis con:
                '"Novena Época. Registro: 167949 Instancia: Segunda Sala Tipo de Tesis: Tesis Cuarta Fecha de Publicación: agosto de 2009 Materia(s): Fiscal Tesis: 2a.XCIII/2009 página 600 Semanario Judicial de la Federación y su Gaceta  Tomo XXX, Septiembre de 2009 
                'RETENCIONES POR CONCEPTO DE IMPUESTO ADICIONAL SOBRE SALARIOS OBTENIDOS EN UN TIEMPO MAYOR A UN MES. CUANDO LAS AUTORIDADES HACENDARIAS ADMINISTRATIVAMENTE AUTORICEN AL PATRÓN O RETENEDOR A CALCULARLAS POR UN PERIODO MÁS LARGO, SE CONVIERTEN EN EL UNICO IMPUESTO DEFINITIVO."

                '=================================================================================================================================================

                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else

                    ' The three portions are summed and floored at zero, so this method never
                    ' yields a negative "51B".
                    .Item("51B").Total = mIMPORTEMENSUAL + mIMPORTEMENSUAL2 + mIMPORTEMENSUAL3
                    If .Item("51B").Total < 0 Then .Item("51B").Total = 0

                End If

                ' In periods that are IsEspecial but not IsEspecial2, the regular tax concepts are
                ' cleared, leaving "51B" as the only tax. This clearing holds only if the method
                ' runs after the methods that fill "51", "51A", "IMP1" and "CRED".
                If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                    .Item("51A").Total = 0
                    .Item("51").Total = 0
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills "51C" by applying the worker's effective tax rate on a full month of wage to the
    ''' "PGR3" total. For example, SueldoDiario 400 in a 30-day month gives 12000. A tax of 1200
    ''' means a rate of 0.1, so a "PGR3" of 5000 yields 500.
    ''' </summary>
    Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mDiasMes As Integer
        Dim mSueldoMensual As Double
        Dim mPorcentajeImpuesto As Double = 0
        Dim mISPT_PGR3 As Double
        Dim mIMPUESTO = New CLS_IMPUESTOS


        Try

            With mCONCEPTOS.Item("51C")
                ' A captured "51C" takes its first nonzero capture. Unlike most concepts here, it
                ' is reset to zero when all three captures are zero.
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
                Else
                    mDiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    ' The monthly wage uses the calendar length of the period's starting month,
                    ' not 30 days.
                    mSueldoMensual = mTRABAJADOR.SueldoDiario * mDiasMes
                    mIMPUESTO.CalculoReglamento113_(mSueldoMensual)
                    ' When SueldoDiario is zero, this Double division gives NaN, and that NaN
                    ' flows into "51C".
                    mPorcentajeImpuesto = mIMPUESTO.ISPT / mSueldoMensual
                    mISPT_PGR3 = mCONCEPTOS.Item("PGR3").Total * mPorcentajeImpuesto
                    .Total = mISPT_PGR3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)

        End Try
    End Function
#End Region

End Class
