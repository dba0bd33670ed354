' Computes payroll deduction concepts "56" through "65B" for one worker and period. Each method
' reads the worker, the period and the concept collection, and writes only its own concept's Total
' (plus Saldo for the loan concepts "57" and "63") back into mCONCEPTOS. Values captured for a
' concept (Capturado, Cap1..Cap3) usually take precedence over the calculated amount. Several
' methods read totals that must already be computed: "56B" reads "56"; "58" and "60" read "PERC"
' and "45"; "59" and "65" read "DVIG" and "DPEND". So callers must run those concepts first. Each
' method catches its own exceptions and shows them in a message box, and none assigns a return
' value, so each returns Nothing.
Option Strict Off
Option Explicit On

Imports System.Data
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.DB
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_VELNENEX
    Implements I_FORMULARIO


    ''' <summary>
    ''' Computes the INFONAVIT credit discount into concept "56", choosing the formula by
    ''' TipoCredito. Types 1 and 4 apply a percentage of the integrated daily wage. Type 2 prorates
    ''' a fixed monthly amount over the days of the month. Type 3 converts wage units to money over
    ''' the bimester. A TipoCredito outside 1–4 leaves the Total as it was. Every formula multiplies
    ''' by the same day count, mDIASTRA + DPEND + DVAC + DPXP. Because mDIASTRA already subtracts
    ''' DVAC and DPXP, that count equals DiasTrabajados + DPEND. Example: DiasTrabajados 7, DVAC 2,
    ''' DPXP 0 gives mDIASTRA 5 and a count of 7 + DPEND.
    ''' </summary>
    Public Function d_56_CREDITO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'IMPORTE
        ' 54 Credito infonavit (cambio de ley)

        Try

            Dim mDIAS As Double
            Dim mDIASTRA As Double
            Dim mDIASPEND As Double

            Dim Dias_Faltas As Double
            Dim Dias_Incapacidades As Double

            Dim iRow As DataRow()
            Dim str As String
            Dim aFaltas_50 As Double = 0

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        mDIAS = .Dias

                        Dim valorBase As Double
                        Dim mDIAS_DEL_MES As Double

                        ' The month is taken from the period's start date, so a period starting in
                        ' a 30-day month prorates type 2 credits by 30 even if the period spans
                        ' into the next month.
                        mDIAS_DEL_MES = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                        ' Vacation and paid-leave days are removed here and added back in each
                        ' formula. The net day count is therefore DiasTrabajados plus pending
                        ' days, not a double count.
                        mDIASTRA = mTRABAJADOR.DiasTrabajados - (mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPXP").Total)  'solo se multiplica dias trabajados por pen

                        ' A captured value wins outright: Cap1 becomes the Total, even when Cap1
                        ' is zero.
                        If mCONCEPTOS.Item("56").Capturado = True Then
                            mCONCEPTOS.Item("56").Total = mCONCEPTOS.Item("56").Cap1
                        Else

                            ' When Tipo_mov_infonavit is 1, the calculation is skipped and the
                            ' Total is set to zero in the Else branch below.
                            If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then

                                ' Filters the global absences table by worker key, by the cut-off
                                ' date range of the period, and by the absence types F, S, P and
                                ' X. The count of matching rows goes to Dias_Faltas.
                                str = "(cve146='" & mTRABAJADOR.Clave & "') and (fha194>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and " & _
                                      "fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S' or tipo='P' or tipo='X')"
                                Dias_Faltas = gdtFALTAS.Select(str).Length 'Falta por injustificadas

                                ' Same date-range filter against the disability table, counting
                                ' rows for this worker.
                                str = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "') and (fecha>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and " & _
                                "fecha<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "')"
                                Dias_Incapacidades = gdtINCAPACIDADES.Select(str).Length 'Falta por incapacidades

                                'No Dias Pend. mas Alta/reingreso
                                If (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") And (mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal) Then
                                    mDIASPEND = 0
                                Else
                                    mDIASPEND = 0
                                End If


                                ' Types 1 and 4 are percentage credits. Credits granted on or
                                ' before the cutoff date use the rate from the discount table;
                                ' later ones use ValorCredito directly as the percentage.
                                If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then

                                    'Aplicar el 50 en el descuento si el credito se otorgo antes de enero 1998
                                    If mTRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998") Then

                                        Dim sm As Double
                                        Dim nocs As Double

                                        ' The wage unit is the daily UMA when the concept's
                                        ' AplicaUma is "SI", and the Mexico City minimum wage
                                        ' otherwise.
                                        sm = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                        ' Expresses the integrated wage in wage units. Example: a
                                        ' wage of 500 with a unit of 100 gives 5.
                                        nocs = mTRABAJADOR.SueldoIntegrado / sm

                                        ' Finds the table row whose range contains nocs: exclusive
                                        ' at the lower bound, inclusive at the upper. With nocs 5,
                                        ' a row spanning 4 to 5 matches, but a row starting at 5
                                        ' does not.
                                        iRow = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & nocs & " AND Rango_superior >= " & nocs)
                                        ' If no row matches, aFaltas_50 stays at its initial 0,
                                        ' and the Total computed below becomes 0.
                                        If iRow.Length > 0 Then

                                            ' ValorCredito of 20, 25 or 30 selects the matching
                                            ' percentage column of the row. Any other value is
                                            ' itself used as the percentage.
                                            If mTRABAJADOR.ValorCredito = 20 Then

                                                aFaltas_50 = iRow(0).Item("20%")

                                            ElseIf mTRABAJADOR.ValorCredito = 25 Then

                                                aFaltas_50 = iRow(0).Item("25%")

                                            ElseIf mTRABAJADOR.ValorCredito = 30 Then

                                                aFaltas_50 = iRow(0).Item("30%")

                                            Else

                                                aFaltas_50 = mTRABAJADOR.ValorCredito

                                            End If

                                        End If

                                        ' Percentage of wage times days, divided by 100. Example:
                                        ' rate 20, wage 500, 7 days gives 20 × 3500 / 100 = 700.
                                        mCONCEPTOS.Item("56").Total = aFaltas_50 * (mTRABAJADOR.SueldoIntegrado * (mDIASTRA + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPXP").Total)) / 100

                                    Else

                                        ' Credits granted after the cutoff use ValorCredito as the
                                        ' percentage directly, with the same wage-times-days
                                        ' formula.
                                        mCONCEPTOS.Item("56").Total = mTRABAJADOR.ValorCredito * (mTRABAJADOR.SueldoIntegrado * (mDIASTRA + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPXP").Total)) / 100

                                    End If

                                ElseIf mTRABAJADOR.TipoCredito = 2 Then

                                    ' ValorCredito is a fixed monthly amount prorated per day.
                                    ' Example: 3000 in a 30-day month over 7 days gives 3000 / 30
                                    ' × 7 = 700.
                                    mCONCEPTOS.Item("56").Total = mTRABAJADOR.ValorCredito / mDIAS_DEL_MES * (mDIASTRA + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPXP").Total)

                                ElseIf mTRABAJADOR.TipoCredito = 3 Then

                                    ' A positive subsidy factor from the parameters replaces the
                                    ' UMA/minimum-wage base for type 3 credits.
                                    If gPARAMS02.FactorSubcidio > 0 Then

                                        Dim FactorSubcidio As Double
                                        FactorSubcidio = gPARAMS02.FactorSubcidio
                                        ' ValorCredito is a count of wage units per month, doubled
                                        ' to a bimester and spread over the bimester's days.
                                        ' Example: factor 100, 15 units, 61 days, 7 days worked
                                        ' gives 100 × 15 × 2 / 61 × 7 ≈ 344.26.
                                        mCONCEPTOS.Item("56").Total = FactorSubcidio * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim * (mDIASTRA + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPXP").Total)

                                    Else

                                        valorBase = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                        ' El importe del credito bimestral se calcula con el SM de la zona
                                        Dim SM_ZONA As Double
                                        SM_ZONA = DiasBimestre_(mPERIODO.FechaInicial)

                                        ' Same bimester formula as the subsidy branch, with the
                                        ' UMA or minimum wage as the base.
                                        mCONCEPTOS.Item("56").Total = valorBase * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim * (mDIASTRA + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPXP").Total)

                                    End If

                                End If

                            Else

                                mCONCEPTOS.Item("56").Total = 0

                            End If

                        End If


                    End With

                End With

            End With

        Catch ex As Exception
            ' On any exception the Total keeps whatever value it had reached before the failure.
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the first non-zero of Cap1, Cap2, Cap3 into the "56A" Total, whether or not the
    ''' concept is flagged as captured. If all three are zero, the Total is left untouched.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' 33 ajuste de infonavit por dia laborado (cambio de ley)

        Try
            With mCONCEPTOS
                If .Item("56A").Cap1 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap1
                ElseIf .Item("56A").Cap2 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap2
                ElseIf .Item("56A").Cap3 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the housing insurance premium "56B". It is charged only when the credit discount
    ''' "56" is non-zero, so "56" must be computed first. Without a captured value, the full premium
    ''' is charged in the first period of a bimester. In later periods only the part not yet charged
    ''' is deducted, using the annual collection's bimester accumulation.
    ''' </summary>
    Public Function d_56B_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) 'IMPORTE
        ' 34a Poliza de seguro de la vivienda

        Try

            With mPERIODO

                With mCONCEPTOS

                    If .Item("56").Total <> 0 Then
                        If .Item("56B").Capturado = True Then
                            ' obtenido al poner la tab sep
                            If .Item("56B").Cap1 <> 0 Then
                                .Item("56B").Total = .Item("56B").Cap1
                            Else

                                If .Item("56B").Cap2 <> 0 Then
                                    .Item("56B").Total = .Item("56B").Cap2
                                Else

                                    If .Item("56B").Cap3 <> 0 Then
                                        .Item("56B").Total = .Item("56B").Cap3
                                    Else
                                        ' At this point Cap1 is known to be zero, so this sets the
                                        ' Total to 0.
                                        .Item("56B").Total = .Item("56B").Cap1
                                    End If
                                End If

                            End If
                        Else
                            ' At bimester start nothing has been charged yet, so the full premium
                            ' from the parameters applies.
                            If mPERIODO.IsBimestreInicio Then
                                .Item("56B").Total = gPARAMS02.PolizaSeguroInfonavit
                            Else
                                If mANUALES.Item("56B").AcumuladoBimestral = 0 Then
                                    .Item("56B").Total = gPARAMS02.PolizaSeguroInfonavit
                                Else
                                    ' Charges the remainder of the premium. Example: premium 15,
                                    ' already charged 10 gives 5 this period.
                                    .Item("56B").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("56B").AcumuladoBimestral
                                End If
                            End If
                        End If

                    Else
                        ' No credit discount this period means no insurance premium.
                        .Item("56B").Total = 0
                    End If

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("d_56B_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the FONACOT loan deduction "57". Captured values take the first non-zero of
    ''' Cap1..Cap3; if all are zero, the Total is left as it was. Otherwise the method adds up the
    ''' scheduled installment of each matching loan balance in mSALDOS.
    ''' </summary>
    Public Function d_57_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' 10 Fonacot = PRESTAMO (FONACOT)
        ' SE OBTIENE DEL PRESTAMO

        Try
            With mCONCEPTOS
                If .Item("57").Capturado = True Then

                    ' obtenido al poner la tab sep
                    If .Item("57").Cap1 <> 0 Then
                        .Item("57").Total = .Item("57").Cap1
                    Else

                        If .Item("57").Cap2 <> 0 Then
                            .Item("57").Total = .Item("57").Cap2
                        Else

                            If .Item("57").Cap3 <> 0 Then
                                .Item("57").Total = .Item("57").Cap3
                            End If

                        End If
                    End If

                Else

                    ' Reset before accumulating, because the loop adds with += for each matching
                    ' balance record.
                    .Item("57").Total = 0
                    Dim Saldo As Double
                    ' With no balance collection, the Total stays at the 0 just set.
                    If Not mSALDOS Is Nothing Then
                        For Each saldo_ As CLS_SALDOS In mSALDOS

                            If saldo_.ClaveConcepto = "57" Then
                                ' Remaining balance after this installment. When it is positive,
                                ' the full installment is charged. Otherwise only the outstanding
                                ' balance is charged and the remainder becomes 0. Example: balance
                                ' 300 with installment 500 charges 300 and leaves 0. Balance 1000
                                ' with installment 500 charges 500 and leaves 500.
                                Saldo = (saldo_.Saldo - saldo_.Descuento)
                                .Item("57").Total += IIf(Saldo > 0, saldo_.Descuento, saldo_.Saldo) '#Agregado
                                ' Saldo is overwritten on each matching record, so with several
                                ' "57" loans it holds the last one's remainder, while Total holds
                                ' the sum of all installments.
                                .Item("57").Saldo = IIf(Saldo > 0, Saldo, 0) '#Agregado
                            End If

                        Next
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_57_FONACOT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the union dues "58". A captured Cap1 is used, or 0 when Cap1 is zero. Otherwise
    ''' only worker types "SA" and "SB" get the fixed dues amount from the parameters. Other types
    ''' keep whatever Total the concept already held. The method is Overridable, so derived classes
    ''' may replace this rule.
    ''' </summary>
    Public Overridable Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'IMPORTE
        ' 51 Cuota sindical

        Try
            With mCONCEPTOS
                If .Item("58").Capturado = True Then
                    If .Item("58").Cap1 <> 0 Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        .Item("58").Total = 0
                    End If
                Else
                    If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If

                    ' Requires "PERC" and "45" to be computed already. When all perceptions come
                    ' from concept "45" (e.g. PERC 1200 and 45 1200), no dues are deducted.
                    If .Item("PERC").Total - .Item("45").Total = 0 Then
                        .Item("58").Total = 0
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Charges the union inscription fee "58A" once on hire. Captured values use Cap1, or 0 when
    ''' Cap1 is zero.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) 'IMPORTE
        ' 35s Cuota de inscripcion sindical

        Try
            With mCONCEPTOS
                If .Item("58A").Capturado = True Then
                    If .Item("58A").Cap1 <> 0 Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        .Item("58A").Total = 0
                    End If
                Else
                    ' VB And binds tighter than Or, so the date test reads: last movement within
                    ' the period, or pending days greater than zero. The worker must also have an
                    ' "A" movement (case-insensitive, null-guarded) and type "SA" or "SB".
                    ' Otherwise the Total is left as it was.
                    If (mTRABAJADOR.UltimoMovimiento IsNot Nothing AndAlso mTRABAJADOR.UltimoMovimiento.ToUpper = "A") And (mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB") And (mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Or .Item("DPEND").Total > 0) Then
                        .Item("58A").Total = gPARAMS02.InscripcionSindical
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Computes the cafeteria deduction "59" as 20% of the daily wage unit per day. It applies only
    ''' to workers whose daily salary exceeds a threshold derived from that unit, and only when the
    ''' cafeteria discount parameter is on.
    ''' </summary>
    Public Function d_59_ALIMENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '32 Alimentos

        Try
            With mCONCEPTOS
                Dim Dias As Double
                With mTRABAJADOR
                    With mPERIODO

                        ' The day base depends on whether concept "50" was captured: worked days
                        ' minus vacation days if so, otherwise the "DVIG" total.
                        If mCONCEPTOS.Item("50").Capturado Then
                            Dias = mTRABAJADOR.DiasTrabajados - mCONCEPTOS.Item("DVAC").Total
                        Else
                            Dias = mCONCEPTOS.Item("DVIG").Total
                        End If

                        Dim faltas As Double = 0
                        faltas = fnGetFaltasPremioPuntualidadAsistencia_WELDETEC(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal)

                        'nuevo concepto.AplicaUMA

                        Dim sm As Double

                        sm = IIf(mCONCEPTOS.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        ' Threshold is the unit × 0.2 / 8.33 × 100, about 2.4 units. Example: unit
                        ' 100 gives about 240.10.
                        Dim Concepto_ As Double = sm * 0.2 / 8.33 * 100

                        If mCONCEPTOS.Item("59").Capturado Then
                            If mCONCEPTOS.Item("59").Cap1 <> 0 Then
                                mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap1
                            Else
                                mCONCEPTOS.Item("59").Total = 0
                            End If
                        Else
                            ' When the salary does not exceed the threshold or the parameter is
                            ' off, the Total is left unchanged rather than zeroed.
                            If mTRABAJADOR.SueldoDiario > Concepto_ AndAlso gPARAMS02.DescuentoComedor = True Then
                                Dim d_ As Double
                                d_ = Dias + mCONCEPTOS.Item("DPEND").Total
                                ' Example: unit 100, 7 days, no pending days gives 100 × 0.2 × 7 =
                                ' 140.
                                mCONCEPTOS.Item("59").Total = sm * 0.2 * d_
                            End If
                        End If


                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_ALIMENTOS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the union life insurance "60". Captured values take the first non-zero of
    ''' Cap1..Cap3; if all are zero, the Total is left as it was. Otherwise "SA" and "SB" workers
    ''' pay the parameter amount and others pay 0. The same "PERC" minus "45" zero check as "58"
    ''' cancels it. The method is Overridable.
    ''' </summary>
    Public Overridable Function d_60_SEG_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'IMPORTE
        ' 52 poliza de seguro de vida CROC

        Try
            With mCONCEPTOS
                If .Item("60").Capturado = True Then
                    ' obtenido al poner la tab sep
                    If .Item("60").Cap1 <> 0 Then
                        .Item("60").Total = .Item("60").Cap1
                    Else
                        If .Item("60").Cap2 <> 0 Then
                            .Item("60").Total = .Item("60").Cap2
                        Else
                            If .Item("60").Cap3 <> 0 Then
                                .Item("60").Total = .Item("60").Cap3
                            End If
                        End If
                    End If
                Else
                    If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                        .Item("60").Total = gPARAMS02.SeguroVidaSindicato
                    Else
                        .Item("60").Total = 0
                    End If

                    If .Item("PERC").Total - .Item("45").Total = 0 Then
                        .Item("60").Total = 0
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_60_SEG_VIDA_CROC_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the first non-zero of Cap1..Cap3 into "60A", ignoring the Capturado flag. If all are
    ''' zero, the Total is untouched.
    ''' </summary>
    Public Function d_60A_SEG_VIDA_CONFI_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' 36m Seguro de vida confianza

        Try
            ' obtenido al poner la tab sep
            With mCONCEPTOS
                If .Item("60A").Cap1 <> 0 Then
                    .Item("60A").Total = .Item("60A").Cap1
                Else
                    If .Item("60A").Cap2 <> 0 Then
                        .Item("60A").Total = .Item("60A").Cap2
                    Else
                        If .Item("60A").Cap3 <> 0 Then
                            .Item("60A").Total = .Item("60A").Cap3
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_60A_SEG_VIDA_CONFI_() : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Same first-non-zero capture rule for "60B"; nothing is calculated.
    ''' </summary>
    Public Function d_60B_DEDUCCION_COMP_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Descuento por aybaleo

        ' obtenido al poner la tab sep

        Try
            With mCONCEPTOS
                If .Item("60B").Cap1 <> 0 Then
                    .Item("60B").Total = .Item("60B").Cap1
                Else
                    If .Item("60B").Cap2 <> 0 Then
                        .Item("60B").Total = .Item("60B").Cap2
                    Else
                        If .Item("60B").Cap3 <> 0 Then
                            .Item("60B").Total = .Item("60B").Cap3
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60B_DEDUCCION_COMP_PTU_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-non-zero capture rule for "61"; nothing is calculated.
    ''' </summary>
    Public Function d_61_PAGO_X_CHEQUE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' 37s pago por cheque

        Try
            With mCONCEPTOS
                If .Item("61").Cap1 <> 0 Then
                    .Item("61").Total = .Item("61").Cap1
                Else
                    If .Item("61").Cap2 <> 0 Then
                        .Item("61").Total = .Item("61").Cap2
                    Else
                        If .Item("61").Cap3 <> 0 Then
                            .Item("61").Total = .Item("61").Cap3
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_PAGO_X_CHEQUE_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only Cap1 is used, with no Capturado check, and a zero Cap1 resets the Total to 0. The
    ''' balance collection is not read.
    ''' </summary>
    Public Function d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        '38 Descuento por prestamo de caja de ahorro (fondo de ahorro)
        Try
            With mCONCEPTOS
                If .Item("62").Cap1 <> 0 Then
                    .Item("62").Total = .Item("62").Cap1
                Else
                    .Item("62").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Savings-fund loan "63": Cap1 when captured, or 0 when Cap1 is zero. Otherwise the
    ''' installments are summed from matching balance records, with the same remaining-balance rule
    ''' as "57".
    ''' </summary>
    Public Function d_63_PRESTAMO_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        ' 97 PRESTAMO

        Try
            Dim Saldo As Double
            With mCONCEPTOS

                If .Item("63").Capturado = True Then
                    '97 PRESTAMO DE AHORRO
                    ' obtenido al poner la tab sep
                    If .Item("63").Cap1 <> 0 Then
                        .Item("63").Total = .Item("63").Cap1
                    Else
                        .Item("63").Total = 0
                    End If
                Else
                    ' Reset before the loop accumulates each matching "63" installment.
                    .Item("63").Total = 0

                    If Not mSALDOS Is Nothing Then
                        For Each saldo_ As CLS_SALDOS In mSALDOS

                            If saldo_.ClaveConcepto = "63" Then
                                Saldo = (saldo_.Saldo - saldo_.Descuento)
                                ' Example: balance 200 with installment 250 gives a remainder of
                                ' −50, so only 200 is charged and Saldo becomes 0.
                                .Item("63").Total += IIf(Saldo > 0, saldo_.Descuento, saldo_.Saldo) '#Agregado
                                ' As with "57", Saldo holds only the last matching record's
                                ' remainder.
                                .Item("63").Saldo = IIf(Saldo > 0, Saldo, 0) '#Agregado
                            End If

                        Next
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRESTAMO_CAJA_AHORRO_ : " & ex.Message)
        End Try

    End Function

    'SECCION AGREGADA
    Public Function d_64_CAJA_DE_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' 99 descuento por caja de ahorros

        Try
            With mCONCEPTOS
                ' Only captured values are used: Cap1, or 0 when Cap1 is zero. Without a capture
                ' the Total keeps its previous value. The balance and annual collections are not
                ' read.
                If .Item("64").Capturado = True Then
                    ' obtenido al poner la tab sep
                    If .Item("64").Cap1 <> 0 Then
                        .Item("64").Total = .Item("64").Cap1
                    Else
                        .Item("64").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_64_CAJA_DE_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' December savings deduction "64A" follows the same captured-only rule as "64": Cap1 or 0,
    ''' otherwise unchanged.
    ''' </summary>
    Public Function d_64A_CAJA_DE_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        ' 71 Descuento especial de caja de ahorros (diciembre)
        Try

            With mCONCEPTOS
                If .Item("64A").Capturado = True Then
                    ' obtenido al poner la tab sep
                    If .Item("64A").Cap1 <> 0 Then
                        .Item("64A").Total = .Item("64A").Cap1
                    Else
                        .Item("64A").Total = 0
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_64A_CAJA_DE_AHORRO_DIC_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the room rent deduction "65". A captured Cap1 is a daily rate multiplied by the
    ''' "DVIG" days. Cap2 or Cap3 are fixed amounts. All zero gives 0.
    ''' </summary>
    Public Function d_65_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' 55 renta de habitacion

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO

                        If mCONCEPTOS.Item("65").Capturado = True Then
                            ' obtenido al poner la tab sep
                            If mCONCEPTOS.Item("65").Cap1 <> 0 Then
                                ' Example: Cap1 50 with DVIG 7 gives 350.
                                mCONCEPTOS.Item("65").Total = mCONCEPTOS.Item("65").Cap1 * mCONCEPTOS.Item("DVIG").Total
                            Else
                                If mCONCEPTOS.Item("65").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("65").Total = mCONCEPTOS.Item("65").Cap2
                                Else
                                    If mCONCEPTOS.Item("65").Cap3 <> 0 Then
                                        mCONCEPTOS.Item("65").Total = mCONCEPTOS.Item("65").Cap3
                                    Else
                                        mCONCEPTOS.Item("65").Total = 0
                                    End If
                                End If
                            End If

                        Else

                            Dim sm As Double

                            ' The base is the daily UMA or minimum wage, chosen by the concept's
                            ' AplicaUma flag.
                            sm = IIf(mCONCEPTOS.Item("65").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            ' Only workers with a non-blank Referencia are charged. Otherwise the
                            ' Total keeps its previous value.
                            If mTRABAJADOR.Referencia.Trim <> "" Then
                                ' Inside the innermost With, .Dias is the period's day count.
                                ' Example: unit 100 over 7 days gives 100 × 0.2 × 7 = 140.
                                mCONCEPTOS.Item("65").Total = sm * 0.2 * .Dias
                            End If

                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_HABITACION_() : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Employee receivables "65A" come only from a captured Cap1, or 0 when Cap1 is zero. Without a
    ''' capture the Total is unchanged, and the balance collection is not read.
    ''' </summary>
    Public Function d_65A_CxC_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        ' 102 Cuentas por cobrar a empleados-varios
        Try
            With mCONCEPTOS
                If .Item("65A").Capturado = True Then
                    ' obtenido al poner la tab sep
                    If .Item("65A").Cap1 <> 0 Then
                        .Item("65A").Total = .Item("65A").Cap1
                    Else
                        .Item("65A").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_CxC_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Badge replacement "65B" takes the first non-zero of Cap1..Cap3, ignoring Capturado. If all
    ''' are zero, the Total is untouched.
    ''' </summary>
    Public Function d_65B_GAFETES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' 48 GAFETES reposiciones

        Try
            With mCONCEPTOS
                If .Item("65B").Cap1 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap1
                Else
                    If .Item("65B").Cap2 <> 0 Then
                        .Item("65B").Total = .Item("65B").Cap2
                    Else
                        If .Item("65B").Cap3 <> 0 Then
                            .Item("65B").Total = .Item("65B").Cap3
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try
    End Function

End Class
