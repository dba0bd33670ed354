' Computes the amounts of payroll concepts 56 to 73 by writing the Total of the matching entry in
' mCONCEPTOS, looked up by concept code. Most functions first use values captured by hand (Cap1,
' Cap2, Cap3). Otherwise they derive the amount from the worker, the period, the global gPARAMS02
' parameters and global DataTables such as gdtFALTAS, gdtINCAPACIDADES, gdtDESCUENTOsINFONAVIT and
' gdtDATOsEXTRAS. The concepts collection is the shared state: d_56_CreditoInfonavit and
' d_59_COMEDOREMPLEADOS_ read day-count concepts, d_58_CUOTA_SINDICAL_ reads perception totals,
' and d_66_SEGURO_VIVIENDA_ reads the Total of concept 56. Those inputs must already be filled
' when each function runs. Every function catches its own exceptions and reports them in a message
' box instead of passing them on.
#Region "IMPORTACIONES"

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_TABLAS
Imports System.Data

#End Region

Partial Public Class CLS_TORVAVEX
    Implements I_FORMULARIO

#Region "-----------------INFONAVIT-----------------"


    '*********************************************************************************************************************************
    'FUNCION   : d_56_CreditoInfonavit()
    'SEUCIONA  : Su uso es condicionado a tener creditos INFONAVIT para el trabajador
    'USO       : Calcula el credito INFONAVIT
    'NOTA:      FECHA: 5 de julio 2013
    'NOTA:      FECHA: 13 Nov 2013
    'NOTA:      FECHA: 26 de Noviembre 2013
    'NOTA:      FECHA: 14 de Septiembre de 2015
    '*********************************************************************************************************************************
    Public Function d_56_CreditoInfonavit(mTRABAJADOR As CLS_TRABAJADORc,
                                           mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           mSALDOS As CLS_SALDOS_COLLECTION,
                                           mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Number of days the credit charge is multiplied by. It is filled differently for
        ' proportional and non-proportional workers, and type 2 credits may cut it down.
        Dim DiasCotizadosInfonavit As Double
        ' Starts at 0, so when the discount table has no row for the wage ratio, the type 1 and 4
        ' charge comes out as 0.
        Dim v3 As Double = 0
        Dim drD() As DataRow
        Dim DiasObjeto As Double
        Dim DiasTope As Double
        Dim SD26 As Double
        Dim SMGDF As Double
        Try
            With mPERIODO
                With mTRABAJADOR
                    ' Days in the calendar month of the period start; in the credit-type branch
                    ' this is replaced by the worker's DiasTopeInfonavit.
                    DiasTope = Date.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)
                    With mCONCEPTOS
                        Dim Infonavit() As DataRow
                        Dim IncFaltas As Integer
                        Dim ConsultaIncFaltas As String
                        ' Period length, used as the upper bound for the non-proportional day
                        ' count.
                        DiasObjeto = mPERIODO.Dias
                        ' Captured path: the first nonzero of Cap1, Cap2, Cap3 becomes the Total,
                        ' so Cap1 = 0, Cap2 = 120, Cap3 = 50 gives 120, and all three zero gives
                        ' 0. No automatic calculation runs in this case.
                        If (.Item("56").Capturado) Then
                            If (.Item("56").Cap1 <> 0) Then
                                .Item("56").Total = .Item("56").Cap1
                            ElseIf (.Item("56").Cap2 <> 0) Then
                                .Item("56").Total = .Item("56").Cap2
                            ElseIf (.Item("56").Cap3 <> 0) Then
                                .Item("56").Total = .Item("56").Cap3
                            Else
                                .Item("56").Total = 0
                            End If
                        ElseIf (mTRABAJADOR.Tipo_mov_infonavit <> 1) Then  'Mov. diferente a "DESC. INF. OTORG. CRED."
                            ' Only credit types 1 to 4 are calculated. For any other type this
                            ' function writes nothing, so the Total keeps the value it had on
                            ' entry.
                            If (mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or
                                mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4) Then
                                ' Proportional workers take their days from DiasCalculoInfonavit
                                ' plus the DFXV total, clamped at zero from below; the period
                                ' length is not applied as a cap on this path.
                                If mTRABAJADOR.InfonavitProporcional Then

                                    'Calculando Dias Cotizados para Infonavit---------------
                                    DiasCotizadosInfonavit = mTRABAJADOR.DiasCalculoInfonavit + mCONCEPTOS.Item("DFXV").Total
                                    ' Filter for gdtFALTAS rows of this worker dated from the
                                    ' credit start to the period end with tipo F, O, P, R or S.
                                    ' Single quotes in the key are doubled so the DataTable filter
                                    ' expression stays well formed.
                                    ConsultaIncFaltas = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                                                        "(fha194>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and " &
                                                        "(tipo IN ('F','O','P','R','S'))"

                                    ' DataTable.Select returns the matching rows, and their count
                                    ' becomes IncFaltas.
                                    Infonavit = gdtFALTAS.Select(ConsultaIncFaltas)
                                    IncFaltas = Infonavit.Length

                                    ' Same date window against gdtINCAPACIDADES, matched on
                                    ' CLAVE_TRABAJADOR and FECHA with tipo I, M or T; the count of
                                    ' these rows is added to IncFaltas.
                                    ConsultaIncFaltas = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                                                        "(FECHA>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and " &
                                                        "(tipo in ('I','M','T'))"

                                    Infonavit = gdtINCAPACIDADES.Select(ConsultaIncFaltas)
                                    IncFaltas += Infonavit.Length

                                    ' A negative day sum is clamped to 0, so the day count can
                                    ' never make the charge negative.
                                    If DiasCotizadosInfonavit <= 0 Then
                                        DiasCotizadosInfonavit = 0
                                    End If
                                    '-------------------------------------------------------
                                Else
                                    ' Non-proportional workers sum the day concepts DVIG, DVAC,
                                    ' DIASC, DPEND, SEPD, DFXV and DIASZ from the same collection,
                                    ' so those concepts must already be totalled before this runs.
                                    DiasCotizadosInfonavit = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total + mCONCEPTOS.Item("DFXV").Total + mCONCEPTOS.Item("DIASZ").Total
                                    ' Caps the sum at the period length: 16 summed days in a
                                    ' 15-day period give 15.
                                    DiasCotizadosInfonavit = IIf((DiasCotizadosInfonavit > DiasObjeto), DiasObjeto, DiasCotizadosInfonavit)
                                End If

                                ' From here on, the worker's own limit replaces the calendar-month
                                ' value set at the start.
                                DiasTope = mTRABAJADOR.DiasTopeInfonavit

                                ' Types 1 and 4 charge v3 percent of the integrated daily wage for
                                ' each counted day. For example, v3 = 25, SueldoIntegrado = 400
                                ' and 15 days give 25 * (400 * 15) / 100 = 1500.
                                If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                                    'Siguiente subciclo aplica para todos los trabajadores ya que el credito se da celular por evento





                                    'Otros Formatos sin Descuento-----------------------------------------------------------
                                    If mTRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998") Then
                                        ' Only for credits granted on or before the cutoff in the
                                        ' condition above. The daily base is UMA_Diario when
                                        ' concept 56 has AplicaUma "SI", and SalarioMinimoDf
                                        ' otherwise.
                                        SMGDF = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                        ' Integrated wage expressed as a multiple of that base,
                                        ' e.g. 400 / 100 = 4.
                                        SD26 = mTRABAJADOR.SueldoIntegrado / SMGDF
                                        ' Picks the table row whose range contains the ratio, with
                                        ' the lower bound exclusive and the upper bound inclusive.
                                        ' A ratio of exactly 4 therefore falls in the row ending
                                        ' at 4, not the row starting at 4.
                                        drD = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & SD26 & " AND Rango_superior >= " & SD26)
                                        ' With no matching row, v3 keeps its initial 0.
                                        If (drD.Length > 0) Then
                                            ' A credit value of 20, 25 or 30 selects the
                                            ' percentage column of the same name; any other value
                                            ' is used directly as the percentage.
                                            If mTRABAJADOR.ValorCredito = 20 Then
                                                v3 = drD(0)("20%")
                                            ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                                v3 = drD(0)("25%")
                                            ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                                v3 = drD(0)("30%")
                                            Else
                                                v3 = mTRABAJADOR.ValorCredito
                                            End If
                                        End If

                                    Else
                                        ' For credits granted after the cutoff, the credit value
                                        ' itself is the percentage, with no table lookup.
                                        v3 = mTRABAJADOR.ValorCredito
                                    End If
                                    '------------------------------------------------------------------------------------------

                                    '------------------------
                                    'Definiendo Valor A PAGAR POR INFONAVIT PARA ESTE TRABAJADOR
                                    .Item("56").Total = v3 * (mTRABAJADOR.SueldoIntegrado * DiasCotizadosInfonavit) / 100

                                    Dim SECUENCIA1 As Double = mTRABAJADOR.SueldoIntegrado
                                    Dim SECUENCIA2 As Double = v3 / 100



                                ElseIf mTRABAJADOR.TipoCredito = 2 Then
                                    'El trabajador fija un monto en pesos propios del valor del credito
                                    'La variable v3 Define el valor en PESOS del credito
                                    Dim TotalCredito As Double = mTRABAJADOR.ValorCredito

                                    ' Type 2: ValorCredito is a fixed amount. The charge is twice
                                    ' that amount spread over the bimester's Dias_Bim days, then
                                    ' multiplied by the counted days, e.g. 1500 * 2 / 61 * 15 ≈
                                    ' 737.70. Only when the credit starts inside this period are
                                    ' the days limited by the credit start.
                                    If mTRABAJADOR.FechaIniciaCredito >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIniciaCredito <= mPERIODO.FechaFinal Then
                                        ' DateDiff counts day boundaries, so a credit start on the
                                        ' 10th and a period end on the 15th give 5, not 6.
                                        Dim DiffenceFechas As Double = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIniciaCredito, mPERIODO.FechaFinal, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                                        ' The days charged are limited to those from the credit
                                        ' start to the period end. The per-day formula below then
                                        ' gives, for example, (1000 * 2) / 60 * 5 = 166.67.
                                        DiasCotizadosInfonavit = IIf(DiffenceFechas < DiasCotizadosInfonavit, DiffenceFechas, DiasCotizadosInfonavit)
                                    End If

                                    'Calculando el Monto a pagar de Infonavit
                                    .Item("56").Total = (TotalCredito * 2) / mPERIODO.Dias_Bim * DiasCotizadosInfonavit

                                    Dim SECUENCIA1 As Double = (mTRABAJADOR.ValorCredito / 30)

                                ElseIf mTRABAJADOR.TipoCredito = 3 Then

                                    ' Type 3: the credit value is a number of daily bases. A
                                    ' positive FactorSubcidio is used as that base; otherwise
                                    ' UMA_Diario or SalarioMinimoDf is used, chosen by AplicaUma
                                    ' as for types 1 and 4.
                                    If gPARAMS02.FactorSubcidio > 0 Then
                                        ' The charge is base * ValorCredito * 2 spread over
                                        ' Dias_Bim days, times the counted days. Base 2,
                                        ' ValorCredito 30, Dias_Bim 60 and 15 days give 2 * 30 * 2
                                        ' / 60 * 15 = 30.
                                        Dim salarioexento As Double = gPARAMS02.FactorSubcidio
                                        'Se calculo el sueldo a 30 dias 
                                        .Item("56").Total = (salarioexento * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim) * DiasCotizadosInfonavit

                                        Dim SECUENCIA1 As Double = (salarioexento * mTRABAJADOR.ValorCredito / 30)
                                    Else
                                        Dim SMGDF2 As Double
                                        ' Same bimester formula as the branch above, with this
                                        ' base in place of FactorSubcidio.
                                        SMGDF2 = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                        'Se calculo el sueldo a 30 dias
                                        .Item("56").Total = (SMGDF2 * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim) * DiasCotizadosInfonavit
                                        Dim SECUENCIA1 As Double = (SMGDF2 * mTRABAJADOR.ValorCredito / 30)
                                    End If
                                End If
                            Else
                                'Lo dejamos pasar solo en caso de que tenga un sueldo por insalubridad variable.
                            End If
                        Else    'Mov = DESC. INF. OTORG. CRED.
                            ' Movement type 1 always yields 0 for concept 56.
                            .Item("56").Total = 0
                        End If


                    End With
                End With
            End With
        Catch ex As Exception
            ' On any exception, the message names the function, and concept 56 keeps whatever
            ' Total was written before the failure.
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    '*********************************************************************************************************************************
    'FUNCION   : d_56A_AJUSTE_INFONAVIT_()
    'SEUCIONA  : Su uso es condicionado a tener regularizaciones o prestamos en el sistema
    'USO       : Aplicado para pago de infonavit o Fonacot
    'NOTA:      FECHA: 5 de julio 2013
    '*********************************************************************************************************************************
    Public Function d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With (mCONCEPTOS)
                ' There is no Capturado check: the first nonzero of Cap1, Cap2, Cap3 is used. When
                ' all three are zero nothing is written, so the Total keeps its previous value.
                If (.Item("56A").Cap1 <> 0) Then
                    .Item("56A").Total = .Item("56A").Cap1
                ElseIf (.Item("56A").Cap2 <> 0) Then
                    .Item("56A").Total = .Item("56A").Cap2
                ElseIf (.Item("56A").Cap3 <> 0) Then
                    .Item("56A").Total = .Item("56A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    '*********************************************************************************************************************************
    'FUNCION   : d_56C_ComplementoInfonavit()
    'SEUCIONA  : Su uso es condicionado a tener un credito a tasa del % mas cuota fija en el sistema. (Solo se aplica en DF).
    'USO       : Aplicado para pago de infonavit o Fonacot en cuestiones de cuotas fijas en creditos
    'NOTA:      FECHA: 5 de julio 2013
    'NOTA:      FECHA: 6 de Diciembre de 2013
    '*********************************************************************************************************************************
    Public Function d_56C_ComplementoInfonavit(mTRABAJADOR As CLS_TRABAJADORc,
                                               mPERIODO As CLS_PERIODO,
                                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               mSALDOS As CLS_SALDOS_COLLECTION,
                                               mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With (mCONCEPTOS)
                ' Same first-nonzero rule as concept 56A, applied to 56C; the Total is also left
                ' untouched when all captures are zero.
                If .Item("56C").Cap1 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap1
                ElseIf (.Item("56C").Cap2 <> 0) Then
                    .Item("56C").Total = .Item("56C").Cap2
                ElseIf (.Item("56C").Cap3 <> 0) Then
                    .Item("56C").Total = .Item("56C").Cap3
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function


#End Region


#Region "-----------------PRESTAMOS-----------------"

    '*********************************************************************************************************************************
    'FUNCION   : d_57A_FONACOT2()
    'SEUCIONA  : 
    'USO       : Descuento de prestamos FONACOT
    'NOTA:      FECHA: 27 de July 2013
    '*********************************************************************************************************************************
    Public Function d_57A_FONACOT2(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With (mCONCEPTOS)
                ' Only a captured Cap1 sets the Total; otherwise the existing Total is kept.
                If .Item("57A").Capturado Then
                    .Item("57A").Total = .Item("57A").Cap1
                End If
                ' Whatever Total results, captured or not, is marked wholly exempt, with nothing
                ' taxed.
                .Item("57A").Exento = .Item("57A").Total
                .Item("57A").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_57A_FONACOT2 : " & ex.Message)
        End Try
    End Function


#End Region

#Region "-----------------OTRAS DEDUCCIONES-----------------"


#Region "-----------------CUOTA SINDICAL-----------------"
    '*********************************************************************************************************************************
    'FUNCION   : d_58_CUOTA_SINDICAL_()
    'SEUCIONA  : El otorgamiento de esta prestacion es a ciertos trabajadores, anteriormente los defni el usuario en "Trabajadores sindicalizados"
    'USO       : Aplicado para el estimulo por puntualidad de ciertos trabajadores
    'NOTA:      FECHA: 5 de julio 2013
    'NOTA:      FECHA: 19 feb 2014
    '*********************************************************************************************************************************

    Public Function d_58_CUOTA_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc,
                                         mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim percepciones As Double
        Try
            With mPERIODO
                With mCONCEPTOS
                    ' Reset first, so an uncaptured worker who fails the conditions below ends
                    ' with 0 rather than a value left from before.
                    .Item("58").Total = 0

                    ' A captured value comes only from Cap1: Cap2 and Cap3 are ignored here, and
                    ' Cap1 = 0 gives 0.
                    If (.Item("58").Capturado) Then
                        If .Item("58").Cap1 <> 0 Then
                            .Item("58").Total = .Item("58").Cap1
                        Else
                            .Item("58").Total = 0
                        End If
                    Else
                        ' The automatic charge requires three things: the first character of the
                        ' period category is "S", the worker's trimmed CategoriaFactor is "S", and
                        ' concepts 46A to 46D total zero in this period. AndAlso stops at the
                        ' first failing test.
                        If (Mid(mPERIODO.Categoria, 1, 1) = "S" AndAlso mTRABAJADOR.CategoriaFactor.Trim = "S" AndAlso
                            (.Item("46A").Total + .Item("46B").Total + .Item("46C").Total + .Item("46D").Total) = 0) Then

                            ' When CuotaSindPuesto holds, the charge is based on the summed
                            ' perceptions below; otherwise the flat CuotaSindicalMonto parameter
                            ' is charged.
                            If mTRABAJADOR.CuotaSindPuesto Then
                                ' The perceptions summed are concepts 01, 02 and 20 plus 02A
                                ' through 02K, so all of them must already be computed before this
                                ' function runs.
                                percepciones = .Item("01").Total + .Item("02").Total + .Item("20").Total
                                percepciones = percepciones + .Item("02A").Total + .Item("02B").Total + .Item("02C").Total
                                percepciones = percepciones + .Item("02D").Total + .Item("02E").Total + .Item("02F").Total
                                percepciones = percepciones + .Item("02G").Total + .Item("02H").Total + .Item("02I").Total
                                percepciones = percepciones + .Item("02J").Total + .Item("02K").Total

                                .Item("58").Total = percepciones * mTRABAJADOR.CuotaSindPuesto
                            Else
                                .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If
                        End If
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function

    '*********************************************************************************************************************************
    'FUNCION   : d_58A_CUOTA_INSCRIP_()
    'SEUCION   : La cuota se pasa una sola vez
    'USO       : Pasar cuota solo una vez
    'NOTA:      FECHA: 31 de marzo 2014
    '*********************************************************************************************************************************
    Public Function d_58A_CUOTA_INSCRIP_(mTRABAJADOR As CLS_TRABAJADORc,
                                         mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With (mCONCEPTOS)
                ' The captured path reads only Cap1, and a zero Cap1 gives 0.
                If .Item("58A").Capturado Then
                    If .Item("58A").Cap1 <> 0 Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        .Item("58A").Total = 0
                    End If
                Else
                    ' Uncaptured: the InscripcionSindical parameter is charged only when
                    ' CategoriaFactor is "S" and the annual PERC accumulation is still 0. And
                    ' evaluates both sides. When either test fails, the Total is not written.
                    If (mTRABAJADOR.CategoriaFactor.Trim = "S") And (mANUALES.Item("PERC").AcumuladoAnual = 0) Then
                        .Item("58A").Total = gPARAMS02.InscripcionSindical
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

    '*********************************************************************************************************************************
    'FUNCION   : d_58B_CUOTA_EXTRAORDINARIA_()
    'SEUCION   : La cuota se pasa una sola vez
    'USO       : Pasar cuota solo una vez
    'NOTA:      FECHA: 31 de marzo 2014
    '*********************************************************************************************************************************
    Public Function d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJADOR As CLS_TRABAJADORc,
                                                mPERIODO As CLS_PERIODO,
                                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Reset, so a period with nothing captured yields 0; a captured Cap1 is taken as
                ' it is.
                .Item("58B").Total = 0
                If .Item("58B").Capturado Then
                    .Item("58B").Total = .Item("58B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "----------------------- ENTIDADES LABORALES -----------------------"

    '*********************************************************************************************************************************
    'FUNCION   : d_59_COMEDOREMPLEADOS_()
    'SEUCIONA  : Falta su validaciond e aplicabilidad
    'USO       : Aplicado a todos los trabajaores que lleguen al horario establecido
    'NOTA:      FECHA: 5 de julio 2013
    '*********************************************************************************************************************************

    Public Function d_59_COMEDOREMPLEADOS_(mTRABAJADOR As CLS_TRABAJADORc,
                                           mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim DiasObjeto As Integer
        Dim SMGDF As Double
        Dim DiasCotizados As Integer
        Dim traidaComida As String
        Dim DrComedor() As DataRow
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        SMGDF = IIf(mCONCEPTOS.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        DiasObjeto = mPERIODO.Dias
                        ' Reset, so the automatic path yields 0 whenever the meal condition below
                        ' fails.
                        .Item("59").Total = 0
                        ' Captured path reads only Cap1, and a zero Cap1 gives 0.
                        If .Item("59").Capturado Then 'Caputando comida------------------------------------------
                            If .Item("59").Cap1 <> 0 Then
                                .Item("59").Total = .Item("59").Cap1
                            Else
                                .Item("59").Total = 0
                            End If
                        Else    'Calculo Automatico de Comida
                            'Obtenganos los dias bonificables elegibles para el calculo del DESCUENTO BONOS DE DESPENSA
                            DiasCotizados = .Item("DVIG").Total + .Item("DIASC").Total + .Item("DIASZ").Total + .Item("DVAC").Total
                            ' The base days (DVIG, DIASC, DIASZ, DVAC) are capped at the period
                            ' length before DPEND is added, so DPEND can lift the count past the
                            ' period. For example, 17 base days in a 15-day period become 15, and
                            ' 2 DPEND days make 17. Because DiasCotizados is an Integer,
                            ' fractional day totals are rounded on assignment.
                            DiasCotizados = IIf(DiasCotizados > DiasObjeto, DiasObjeto, DiasCotizados)
                            DiasCotizados = DiasCotizados + mCONCEPTOS.Item("DPEND").Total
                            ' A negative result is clamped to 0.
                            DiasCotizados = IIf(DiasCotizados < 0, 0, DiasCotizados)
                            ' The day count is kept in Cap2 of concept 59 even when the meal
                            ' discount below is not applied.
                            .Item("59").Cap2 = DiasCotizados
                            'Aqui buscamos si le dan comida
                            traidaComida = ""
                            ' Looks up the worker in gdtDATOsEXTRAS, doubling single quotes for
                            ' the filter; only the first matching row is read.
                            DrComedor = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                            If DrComedor.Length > 0 Then
                                ' A DBNull uso_comedor is read as an empty string.
                                traidaComida = IIf(IsDBNull(DrComedor(0)("uso_comedor")) = False, DrComedor(0)("uso_comedor"), "")
                            End If
                            'CUOTA ALIMENTACION PUEDE SER CERO
                            If gPARAMS02.DescuentoComedor = True And Not Mid(traidaComida.Trim.ToUpper, 1, 1) = "N" Then
                                ' Charged when DescuentoComedor is on and the trimmed, upper-cased
                                ' uso_comedor does not start with "N". A missing row or an empty
                                ' value therefore still charges. For example, Alimentos = 20 and
                                ' 17 days give 340.
                                .Item("59").Total = gPARAMS02.Alimentos * DiasCotizados
                            End If
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function


    '*********************************************************************************************************************************
    'FUNCION   : d_60_UNIFORME_ ()
    'SEUCIONA  : 
    'USO       : Aplicado para el estimulo por puntualidad de ciertos trabajadores
    ' Aplica si el trabajador fue de nuevo ingreso
    ' Aplica si el trabajador requiere Uniforme
    'NOTA:      FECHA: 5 de julio 2013
    '*********************************************************************************************************************************

    Public Function d_60_UNIFORME_(mTRABAJADOR As CLS_TRABAJADORc,
                                  mPERIODO As CLS_PERIODO,
                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' A captured Cap1 wins. Otherwise only workers whose FechaIngreso falls
                        ' inside the period are charged; for anyone else the Total is left
                        ' unchanged.
                        If (.Item("60").Capturado) Then
                            .Item("60").Total = .Item("60").Cap1
                        Else
                            'Si el trabajador fue de nuevo ingreso se le descuenta el sueldo de 3 dias
                            If ((mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial) And (mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal)) Then
                                ' Three days of SueldoDiario, capped at 350: 100 a day gives 300,
                                ' while 150 a day gives 450, which is cut to 350.
                                .Item("60").Total = IIf((mTRABAJADOR.SueldoDiario * 3) < 350, mTRABAJADOR.SueldoDiario * 3, 350)
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_60_UNIFORME_ : " & ex.Message)
        End Try
    End Function

    '*********************************************************************************************************************************
    'FUNCION   : d_60A_SEGVIDAMONT_()
    'SEUCIONA  : 
    'USO       : Aplicado para el estimulo por puntualidad de ciertos trabajadores
    ' Aplica si el trabajador fue de nuevo ingreso
    ' Aplica si el trabajador requiere Uniforme
    'NOTA:      FECHA: 5 de julio 2013
    '*********************************************************************************************************************************

    Public Function d_60A_SEGVIDAMONT_(mTRABAJADOR As CLS_TRABAJADORc,
                                  mPERIODO As CLS_PERIODO,
                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a captured Cap1 sets the Total; otherwise it stays as it was.
                If (.Item("60A").Capturado) Then
                    .Item("60A").Total = .Item("60A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGVIDAMONT_() : " & ex.Message)
        End Try
    End Function

#End Region


    '*********************************************************************************************************************************
    'FUNCION   : d_61_ANTICIPO_SUELDO_()
    'SEUCIONA  : Condicionada a estarse solicitando por la captura de anticipos
    'USO       : Aplicado cuando se piden anticipos al trabajador
    'NOTA:      FECHA: 5 de julio 2013
    '*********************************************************************************************************************************

    Public Function d_61_ANTICIPO_SUELDO_(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Cap1 counts days at the worker's daily wage and Cap2 adds a fixed amount, with
                ' no Capturado check. For example, 2 days at 200 plus 50 gives 450.
                .Item("61").Total = (mTRABAJADOR.SueldoDiario * .Item("61").Cap1) + .Item("61").Cap2
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    '----------------FUNCIONES CONCEPTOS IMSS
    '*********************************************************************************************************************************
    'FUNCION   : d_65_OTRAS_DEDUCCIONES_()
    'SEUCIONA  : 
    'USO       : Sirve para darle de bajas prestamos a trabajadores que se atraso en pagos
    'NOTA:      FECHA: 5 de julio 2013
    '*********************************************************************************************************************************

    Public Function d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With (mCONCEPTOS)
                ' First nonzero of Cap1, Cap2, Cap3, with no Capturado check; when all are zero
                ' the Total is unchanged.
                If .Item("65").Cap1 <> 0 Then
                    .Item("65").Total = .Item("65").Cap1
                ElseIf .Item("65").Cap2 <> 0 Then
                    .Item("65").Total = .Item("65").Cap2
                ElseIf .Item("65").Cap3 <> 0 Then
                    .Item("65").Total = .Item("65").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    '*********************************************************************************************************************************
    'FUNCION   : d_65A_Descuento_Tintoreria_()
    'USO       : Descuento de Tintoreria se importa por prestamo
    'NOTA:      FECHA: 19 de Noviembre de 2013
    '*********************************************************************************************************************************
    Public Function d_65A_Descuento_Tintoreria_(mTRABAJADOR As CLS_TRABAJADORc,
                                            mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                ' Only a captured Cap1 sets the Total; an uncaptured concept keeps its Total.
                If (.Item("65A").Capturado = True) Then
                    .Item("65A").Total = .Item("65A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_Descuento_Tintoreria_ :  : " & ex.Message)
        End Try
    End Function


    '*********************************************************************************************************************************
    'FUNCION   : d_65B_GAFETES_()
    'USO       : Descuento de gafetes
    'NOTA:      FECHA: 29-1-2014
    'NOTA:      FECHA: 19 de Agosto de 2014
    '*********************************************************************************************************************************
    Public Function d_65B_Retroactivo_(mTRABAJADOR As CLS_TRABAJADORc,
                                         mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same days-times-wage-plus-amount rule as concept 61, applied to 65B: Cap1 = 1.5
                ' days at 300 plus Cap2 = 20 gives 470.
                .Item("65B").Total = .Item("65B").Cap1 * mTRABAJADOR.SueldoDiario + .Item("65B").Cap2
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try
    End Function

    '*********************************************************************************************************************************
    'FUNCION   : d_65c_DescuentoLlamadas_()
    'SEUCIONA  : 
    'USO       : Descuento por llamadas telefonicas
    'NOTA:      FECHA: 30 MAR 2015
    '*********************************************************************************************************************************
    Public Function d_65C_DescuentoLlamadas_(mTRABAJADOR As CLS_TRABAJADORc,
                                             mPERIODO As CLS_PERIODO,
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a captured Cap1 sets the Total; otherwise it stays as it was.
                If .Item("65C").Capturado = True Then
                    .Item("65C").Total = .Item("65C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function

    '*********************************************************************************************************************************
    'FUNCION   : d65F_ReposicionTarjeta_()
    'SEUCIONA  : 
    'USO       : Descuento por llamadas telefonicas
    'NOTA:      FECHA: 18 MAY 2016
    '*********************************************************************************************************************************
    Public Function d_65F_ReposicionTarjeta_(mTRABAJADOR As CLS_TRABAJADORc,
                                             mPERIODO As CLS_PERIODO,
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Copies Cap1 with no Capturado check.
                .Item("65F").Total = .Item("65F").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function

    '*********************************************************************************************************************************
    'FUNCION   : d_66_SEGURO_VIVIENDA_()
    'SEUCIONA  : 
    'USO       : Poliza de credito infonavit.
    'NOTA:      FECHA: 
    'NOTA:      FECHA: 03AGOSTO2015
    '*********************************************************************************************************************************
    Public Function d_66_SEGURO_VIVIENDA_(mTRABAJADOR As CLS_TRABAJADORc,
                                         mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With (mPERIODO)
                With (mCONCEPTOS)
                    ' Charged only when concept 56 already has a nonzero Total in this collection,
                    ' so the result depends on d_56_CreditoInfonavit having run first for this
                    ' worker; otherwise the Total is 0.
                    If .Item("56").Total <> 0 Then
                        With (mANUALES)
                            ' Captured: the first nonzero of Cap1, Cap2, Cap3 is used. When all
                            ' are zero, the last branch copies Cap1, which is then 0.
                            If mCONCEPTOS.Item("66").Capturado Then
                                If (mCONCEPTOS.Item("66").Cap1 <> 0) Then
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                ElseIf (mCONCEPTOS.Item("66").Cap2 <> 0) Then
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap2
                                ElseIf (mCONCEPTOS.Item("66").Cap3 <> 0) Then
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap3
                                Else
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                End If
                            Else
                                ' Uncaptured: tops the bimester up to PolizaSeguroInfonavit. With
                                ' a policy of 100 and 40 accumulated, the last period and any
                                ' middle period charge 60, while the first period charges the full
                                ' 100 regardless of accumulation. If a period is flagged both
                                ' first and last, the last-period rule wins. An accumulation at or
                                ' above 100 gives 0.
                                If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                    If mPERIODO.IsBimestreFin Then
                                        mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                                    Else
                                        If mPERIODO.IsBimestreInicio Then
                                            mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit
                                        Else
                                            mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                                        End If
                                    End If
                                Else
                                    mCONCEPTOS.Item("66").Total = 0
                                End If
                            End If
                        End With
                    Else
                        mCONCEPTOS.Item("66").Total = 0
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function


#Region "------------ Finiquitos --------------"
    '*********************************************************************************************************************************
    'FUNCION   : d_67A_DEUDORES_DIVERSOS ()
    'SEUCIONA  : Condicionada a estarse solicitando por la captura de nuevo concepto
    'USO       : Descontar cualquier deuda parar finiquito
    'NOTA:      FECHA: 5 de julio 2013
    '***********************************************************************************************************************************
    Public Function d_67A_DEUDORES_DIVERSOS(mTRABAJADOR As CLS_TRABAJADORc,
                                            mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Copies Cap1 unconditionally; there is no capture check or calculation.
                .Item("67A").Total = .Item("67A").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_67A_DEUDORES_DIVERSOS : " & ex.Message)
        End Try
    End Function

    '*********************************************************************************************************************************
    'FUNCION   : d_67B_DEUDORES_DIVERSOS2 ()
    'SEUCIONA  : Condicionada a estarse solicitando por la captura de nuevo concepto
    'USO       : Descontar cualquier deuda parar finiquito
    'NOTA:      FECHA: 5 de julio 2013
    '***********************************************************************************************************************************
    Public Function d_67B_DEUDORES_DIVERSOS2(mTRABAJADOR As CLS_TRABAJADORc,
                                             mPERIODO As CLS_PERIODO,
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Copies Cap1 unconditionally, the same as concept 67A.
                .Item("67B").Total = .Item("67B").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_67B_DEUDORES_DIVERSOS2 : " & ex.Message)
        End Try
    End Function
#End Region

    '*********************************************************************************************************************************
    'FUNCION   : d_69_NotasConsumo_()
    'USO       : Descuento de gafetes
    'NOTA:      6 NOV 2017
    '*********************************************************************************************************************************
    Public Function d_69_NotasConsumo_(mTRABAJADOR As CLS_TRABAJADORc,
                                       mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Copies Cap1 unconditionally.
                .Item("69").Total = .Item("69").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function

    '*********************************************************************************************************************************
    'FUNCION   : d_73_CuotaEMME_()
    'USO       : Descuento cuota sindical
    'NOTA:      4 Jun 2018
    '*********************************************************************************************************************************
    Public Function d_73_CuotaEMME_(mTRABAJADOR As CLS_TRABAJADORc,
                                       mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Copies Cap1 unconditionally, with no category or capture test.
                .Item("73").Total = .Item("73").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function


#End Region

End Class
