' Computes the payroll deductions 56C through 75 for one worker and one period by writing each
' concept's Total into the mCONCEPTOS collection, looked up by concept code. Most methods first
' honour captured values (Capturado, Cap1 to Cap3). Otherwise they apply rules based on the
' worker's CategoriaFactor, company key, branch key and TipoTrabajador, the period's month and
' bimester flags, global amounts in gPARAMS02, and accumulations in mANUALES. Several formulas
' read the Totals of other concepts (DNOM, DVAC, DPEND, 40, 41, 56), so those must already be
' filled before these methods run. Each method catches its own exceptions and shows them in a
' message box, so the run continues and any Totals set before the failure stay as they are.
Imports LORVAVEX.ESPIRIT.MOD_ENUMERADOS
Imports LORVAVEX.ESPIRIT.MOD_COMPUTOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_CRYSTAL_CIS
	Implements I_FORMULARIO

#Region "Deducciones"
    ''' <summary>
    ''' Takes the first nonzero field in the order Cap1, Cap2, Cap3 as the complement amount,
    ''' without checking Capturado. For example, Cap1 = 0, Cap2 = 150 and Cap3 = 80 gives a Total of
    ''' 150. When all three fields are zero, no branch runs and Total keeps whatever value it
    ''' already had.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                 , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)



        'Crear un descuento EXCLUSIVO
        '' Que Sea del Tipo ImporteTotal, en Capturados, 
        '' Se analiza el valor de cada campo, el primero que tenga valor de mayor a 0 tiene la prioridad
        Try
            ' Revision y carga de importe CAPTURADO/MANUAL
            With mCONCEPTOS
                If .Item("56C").Cap1 <> 0 Then
                    ' Campo 1 contiene el importe del complemento
                    .Item("56C").Total = .Item("56C").Cap1
                ElseIf .Item("56C").Cap2 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap2
                ElseIf .Item("56C").Cap3 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap3
                End If


            End With
        Catch ex As Exception
            ' The exception is reported and not rethrown, so the caller goes on to the next
            ' concept.
            Windows.Forms.MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the union fee in concept 58. A captured Cap1 wins over everything else. Next comes a
    ''' flat global amount for the companies not handled individually. After that, per-company rules
    ''' apply to category "S" workers, and they depend on salary, days worked, UMA or the position
    ''' in the month.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The multiplier defaults to the minimum-wage figure and switches to the daily UMA
                ' only when the concept is flagged "SI". Only the company 012 rule below uses it.
                Dim MultiploUMA As Double = gPARAMS02.SalarioMinimoDf


                If .Item("58").AplicaUma = "SI" Then
                    MultiploUMA = gPARAMS02.UMA_Diario
                End If

                ' A captured amount overrides every rule below, including the category and company
                ' checks.
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" And Not gPARAMS02.CuotaSindicalMonto = 0 And (mTRABAJADOR.ClaveCompania.Trim <> "001" And mTRABAJADOR.ClaveCompania.Trim <> "002" And _
                       mTRABAJADOR.ClaveCompania.Trim <> "003" And mTRABAJADOR.ClaveCompania.Trim <> "004" And mTRABAJADOR.ClaveCompania.Trim <> "005" And mTRABAJADOR.ClaveCompania.Trim <> "006" And mTRABAJADOR.ClaveCompania.Trim <> "012") _
                       Or (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim <> "005") Then
                    ' A flat fee taken from gPARAMS02.CuotaSindicalMonto. The companies listed in
                    ' the exclusion fall through to the per-company rules that follow.
                    .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    ' The rules below are separate Ifs, not ElseIfs, so a later match would
                    ' overwrite an earlier one. A company that none of them covers leaves Total
                    ' unchanged. Company 001 charges 3% of the daily salary for each DNOM day,
                    ' unless TipoTrabajador begins with "SM". For example, SueldoDiario 300 and
                    ' DNOM 7 give 300 × 0.03 × 7 = 63.
                    If (mTRABAJADOR.ClaveCompania.Trim = "001") And (Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM") Then
                        .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.03) * .Item("DNOM").Total
                    End If
                    ' Same form as company 001 but at 2%: 300 × 0.02 × 7 = 42.
                    If mTRABAJADOR.ClaveCompania.Trim = "002" And (Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM") Then
                        .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.02) * .Item("DNOM").Total
                    End If
                    ' Company 003 also counts vacation and pending days. For example, 300 × 0.03 ×
                    ' (5 + 2 + 0) = 63. All three day concepts must be computed first.
                    If mTRABAJADOR.ClaveCompania.Trim = "003" Then
                        .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.03) * (.Item("DNOM").Total + .Item("DVAC").Total + .Item("DPEND").Total)
                    End If
                    ' Company 004 charges the flat fee in the first period of a month, except for
                    ' type "SMA".
                    If mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mPERIODO.IsMesInicio Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If
                    ' At month end, company 004 charges again only when mANUALES shows nothing
                    ' accumulated for 58 this month. A month that was already charged at its start
                    ' is therefore not charged twice, and when one period is both start and end
                    ' the same amount is simply written again.
                    If (mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mANUALES.Item("58").AcumuladoMensual = 0 And mPERIODO.IsMesFin) Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If
                    ' Company 005 in branch 005 pays the flat fee only in the closing period of
                    ' the month.
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" And mPERIODO.IsMesFin Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If
                    ' Company 006 uses 2% of the daily salary per DNOM day, with no worker-type
                    ' exclusion.
                    If mTRABAJADOR.ClaveCompania.Trim = "006" Then
                        .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.02) * .Item("DNOM").Total
                    End If
                    ' Company 012 pays half the chosen multiplier. For example, a daily UMA of 100
                    ' with AplicaUma "SI" gives 50.
                    If mTRABAJADOR.ClaveCompania.Trim = "012" Then
                        .Item("58").Total = MultiploUMA / 2
                    End If
                End If
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fills concept 58A only for category "S" workers of companies 009 or 012, spreading a monthly
    ''' amount of 69 across the month's periods. Workers outside that filter keep their existing
    ''' Total.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'Crear la Formula de CUOTA SINDICAL de CROC, que se almacene en CONCEPTOS[58A]
                ''Validar la Cia., si es 009 o 012 se aplica en Todas.
                ''Validar si el Complemento Capturado [58A] tiene Valor, Si no se toma el tomado por el sistema.
                ''Validar si el Trabajador tiene la [CategoriaFactor] = S, si es así se cobra la cuota sindical.

                If (mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012") AndAlso mTRABAJADOR.CategoriaFactor.Trim = "S" Then

                    ' A captured Cap1 replaces the formula.
                    If .Item("58A").Capturado Then
                        .Item("58A").Total = .Item("58A").Cap1
                    ElseIf mPERIODO.IsMesFin Then
                        ' The month-end period charges whatever remains of 69 after the month's
                        ' accumulation, never below zero. An accumulation of 34.5 leaves 34.5,
                        ' while an accumulation of 80 gives 0.
                        .Item("58A").Total = Math.Max(0.0, 69.0 - mANUALES.Item("58A").AcumuladoMensual)
                    Else
                        ' Other periods charge half the monthly amount, 34.5. In a month with
                        ' three or more periods, the closing one is clamped to 0 by the Max above.
                        .Item("58A").Total = 69.0 / 2
                    End If
                End If
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same scheme as 58A applied to concept 58B, with a monthly amount of 5 and the same company
    ''' and category filter.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'Crear la Formula de CUOTA SINDICAL de CROC, que se almacene en CONCEPTOS[58B]
                ''Validar la Cia., si es 009 o 012 se aplica en Todas.
                ''Validar si el Complemento Capturado [58B] tiene Valor, Si no se toma el tomado por el sistema.
                ''Validar si el Trabajador tiene la [CategoriaFactor] = S, si es así se cobra la cuota sindical.
                If (mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012") AndAlso mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    If .Item("58B").Capturado Then
                        .Item("58B").Total = .Item("58B").Cap1
                    ElseIf mPERIODO.IsMesFin Then
                        ' Month-end top-up to 5. For example, 2.5 already accumulated leaves 2.5,
                        ' and 6 accumulated gives 0.
                        .Item("58B").Total = Math.Max(0.0, 5 - mANUALES.Item("58B").AcumuladoMensual)
                    Else
                        ' Non-closing periods charge 2.5 each.
                        .Item("58B").Total = 5 / 2
                    End If
                End If
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets the dining-room retention in concept 59, either from captured data or, for category "C"
    ''' workers, by copying the meal concepts already computed.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '4	D RETENCION_DE_EMPLEADOS_EN_COMEDOR
        '" Retenci.pdf"

        Try
            With mCONCEPTOS
                Dim MultiploUMA As Double = gPARAMS02.SalarioMinimoDf


                If .Item("59").AplicaUma = "SI" Then MultiploUMA = gPARAMS02.UMA_Diario

                ' Clearing first guarantees that a worker who is not captured and not in category
                ' "C" ends with zero instead of a value left from earlier.
                .Item("59").Total = 0
                If .Item("59").Capturado Then

                    ' Cap1 is a direct amount and has priority. Cap2 counts meals, which are
                    ' priced below.
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1 'Comedor
                    ElseIf .Item("59").Cap2 <> 0 Then
                        ' The meal count is multiplied by the global meal price. For example, Cap2
                        ' = 3 with Alimentos = 40 gives 120.
                        .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos ' Comida
                    Else
                        .Item("59").Total = 0
                    End If
                Else
                    ' Reglas para calcular la retencion de alimentos 

                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        ' Concepts 40 and 41 must be calculated before this one, or their stale or
                        ' zero Totals are summed.
                        .Item("59").Total = .Item("40").Total + .Item("41").Total   ' desayunos y comidas.
                    End If
                End If

            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets the life-insurance deduction in 60A from a captured amount, or from the global
    ''' SeguroVidaSindicato for category "S" workers of company 005, branch 005.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Seguro_FUNERARIO                              62.10")
        'Seguro_VidaCROC                               19.00")
        Try
            With mCONCEPTOS
                ' Resetting to zero means every worker who is not captured and not matched ends
                ' with no deduction.
                .Item("60A").Total = 0
                If .Item("60A").Capturado Then
                    .Item("60A").Total = .Item("60A").Cap1
                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" AndAlso (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005") Then
                    .Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                End If
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the salary advance in concept 61 from two captured inputs, whether or not the
    ''' concept is flagged Capturado.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Viene Capturado Cantidad y Porcentaje
        'Formula
        'Total = Sueldo Diario * Porcentaje + Cantidad.")
        Try
            With mCONCEPTOS
                ' Cap1 acts as a number of days or a fraction of the daily salary, and Cap2 is a
                ' fixed amount added on top. For example, 250 × 0.5 + 100 = 225. Both inputs at
                ' zero give 0.
                .Item("61").Total = mTRABAJADOR.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2

            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Purely captured deduction: Cap1 becomes Total. When the concept is not captured, Total is
    ''' left untouched rather than zeroed.
    ''' </summary>
    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Prestamo_HClinico                             13.2")
        Try
            With mCONCEPTOS
                If .Item("63").Capturado Then
                    .Item("63").Total = .Item("63").Cap1
                End If
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured-only concept, with the same pass-through as 63.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65").Capturado Then
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Takes a captured amount, or else a fixed 5.0 for category "S" workers of company 001 whose
    ''' TipoTrabajador is not "SMA". Everyone else keeps the existing Total.
    ''' </summary>
    Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        'Gastos_Funerales_PGTA                         5")
        Try
            With mCONCEPTOS
                If .Item("65A").Capturado Then
                    .Item("65A").Total = .Item("65A").Cap1
                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" And mTRABAJADOR.ClaveCompania.Trim = "001" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" Then
                    .Item("65A").Total = 5.0
                End If
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Petty-cash advance, copied from Cap1 only when captured.
    ''' </summary>
    Public Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Anticipo_Caja_Chica                           62.0")
        Try
            With mCONCEPTOS
                If .Item("65B").Capturado Then
                    .Item("65B").Total = .Item("65B").Cap1
                End If
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Call-charge deduction, taken only from the captured Cap1.
    ''' </summary>
    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("65C").Capturado Then
                    .Item("65C").Total = .Item("65C").Cap1
                End If
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Card-replacement charge, taken from the captured Cap1. There is no rule for workers who are
    ''' not captured.
    ''' </summary>
    Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65F").Capturado Then
                    .Item("65F").Total = .Item("65F").Cap1
                End If
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Housing insurance in concept 66 applies only while the housing-credit retention in concept
    ''' 56 is nonzero, so concept 56 must be computed first. The amount comes from captured fields,
    ''' or else spreads the global policy amount over the bimester and tops it up in the final
    ''' period.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        'Só1lo se debe realizar el cálculo del seguro de vivienda
        'si la retención para INFONAVIT es mayor a cero
        'debido a que ya se está otorgando el préstamo. 
        'En caso de que el INFONAVIT sea Cero no se debe de cobrar el Seguro de Vivienda. 
        Try
            With mPERIODO
                With mCONCEPTOS
                    ' When concept 56 is zero, the else branch forces 66 to zero, even if it was
                    ' captured.
                    If .Item("56").Total <> 0 Then
                        If .Item("66").Capturado Then
                            ' The first nonzero field wins, in the order Cap1, Cap2, Cap3. If all
                            ' three are zero, the final else assigns Cap1, which is zero, so Total
                            ' becomes 0.
                            If .Item("66").Cap1 <> 0 Then         ' Cantidad Unico
                                .Item("66").Total = .Item("66").Cap1
                            ElseIf .Item("66").Cap2 <> 0 Then    ' Cantidad Total de bimestre
                                .Item("66").Total = .Item("66").Cap2
                            ElseIf .Item("66").Cap3 <> 0 Then   'Prorrateo Bimestral
                                .Item("66").Total = .Item("66").Cap3
                            Else
                                ' Default Cantidad Total de Bimestre
                                .Item("66").Total = .Item("66").Cap1
                            End If
                        Else
                            'Regla: 
                            'Si la Retención Acumulada de Bimestre es Menor que el importe de la Poliza
                            If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                ' The closing period of the bimester charges the remaining
                                ' balance. For example, a policy of 120 with 90 accumulated
                                ' charges 30.
                                If mPERIODO.IsBimestreFin Then
                                    .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                                Else
                                    ' Earlier periods charge an even share. For example, 120 / 4
                                    ' periods gives 30 each. When the accumulation has already
                                    ' reached the policy amount, the else below charges nothing.
                                    .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre
                                End If
                            Else
                                '' Entonces Hay algo mal con las polizas
                                .Item("66").Total = 0
                            End If
                        End If
                    Else
                        .Item("66").Total = 0
                    End If
                End With
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Housing deduction, copied from Cap1 when captured and otherwise left as is.
    ''' </summary>
    Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("67").Capturado Then
                    .Item("67").Total = .Item("67").Cap1
                End If
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Liability charges come only from the captured Cap1.
    ''' </summary>
    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try ' Responsabilidades
            With mCONCEPTOS
                If .Item("68").Capturado Then
                    .Item("68").Total = .Item("68").Cap1
                End If
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Dentist deduction, captured pass-through.
    ''' </summary>
    Public Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try    'Descuento_Dentista                           2")
            With mCONCEPTOS
                If .Item("68A").Capturado Then
                    .Item("68A").Total = .Item("68A").Cap1
                End If
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Store deduction, captured pass-through. No default applies.
    ''' </summary>
    Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Descuento_Tienda                            90.20")
            With mCONCEPTOS
                If .Item("69").Capturado Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Car-insurance deduction, taken from the captured Cap1 only.
    ''' </summary>
    Public Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            'Seguro_Automovil                             11.0")
            With mCONCEPTOS
                If .Item("70").Capturado Then
                    .Item("70").Total = .Item("70").Cap1
                End If
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Footwear deduction, copied from Cap1 when the concept is captured.
    ''' </summary>
    Public Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Descuento_Calzado                           16.50")

            With mCONCEPTOS
                If .Item("71D").Capturado Then
                    .Item("71D").Total = .Item("71D").Cap1
                End If
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Staff-services deduction, captured pass-through.
    ''' </summary>
    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            'Empleados_Servicios                           45.0")
            With mCONCEPTOS
                If .Item("72").Capturado Then
                    .Item("72").Total = .Item("72").Cap1
                End If
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Equipment-replacement fee, set only from the captured Cap1.
    ''' </summary>
    Public Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Cuota_Reposicion_Equipo                     372.34")
            With mCONCEPTOS
                If .Item("73").Capturado Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uniform deduction, captured pass-through. When it is not captured, Total keeps its previous
    ''' value.
    ''' </summary>
    Public Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Uniformes                                   23.8")
            With mCONCEPTOS
                If .Item("74").Capturado Then
                    .Item("74").Total = .Item("74").Cap1
                End If
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Dining-room discount in concept 75 is captured only. It is independent of the rule-based
    ''' retention in concept 59.
    ''' </summary>
    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Descuentos_Comedor                            36.8")
        Try
            With mCONCEPTOS
                If .Item("75").Capturado Then
                    .Item("75").Total = .Item("75").Cap1
                End If
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "FORMULARIO : CREAR PARCIAL"

#End Region

#Region "F x MetodosX"

#End Region

 End Class
