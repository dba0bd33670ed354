' Computes the deduction and day-count concepts of a payroll run for one worker and one period.
' Each method writes its result into the Total, and in places the Cap1, of an entry in the shared
' mCONCEPTOS collection. Most methods follow one pattern: a manually captured value (Capturado,
' Cap1 to Cap3) overrides the calculation. Otherwise a rule uses worker fields, period flags,
' gPARAMS02 settings and the global tables gdtINCAPACIDADES, gdtDESCUENTOsINFONAVIT,
' gdtDATOsEXTRAS and gdtFALTAS. Several methods read Totals that other methods produce (56 reads
' DVIG and DINCAP among others, 58 reads 01, 60A reads 23, 66 reads 56, REDO reads TOTA and DEDU),
' so those must run first.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_INCIDENCIAS
Imports System.Data
Imports System.Data.OleDb
Imports LORVAVEX.CONSOFT
Imports LORVAVEX.CSC_CONSOFT
Imports LORVAVEX.ESPIRIT.CALCULO.BD

Partial Public Class CLS_IXRALIO
    'IMPLEMENTACION DE LAS FORMULAS PARA CALCULO DE NOMINA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Works out the INFONAVIT credit deduction for concept 56. A captured concept takes its first
    ''' non-zero capture, and a worker with Tipo_mov_infonavit 1 gets 0. Credit types 1 to 4
    ''' multiply a day count by a per-day amount. Any other type leaves the existing Total
    ''' unchanged, because Total is not reset on entry.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim GDAYS As Double
        Dim v_dias_inc As Double
        Dim DESCUENTO As Double
        Dim SM As Double

        Dim PER As CLS_PERIODO
        Dim TRA As CLS_TRABAJADORc

        Dim CON As CLS_CONCEPTO

        Dim DR As DataRow()

        Try
            DESCUENTO = 0

            PER = mPERIODO
            TRA = mTRABAJADOR
            GDAYS = DateTime.DaysInMonth(PER.FechaInicial.Year, PER.FechaInicial.Month)

            CON = mCONCEPTOS("56")
            ' Cap1 wins over Cap2, which wins over Cap3; if all three are zero the Total is 0.
            If CON.Capturado = True Then
                'revisa cap1,cap2,cap3
                If CON.Cap1 <> 0 Then
                    CON.Total = CON.Cap1
                ElseIf CON.Cap2 <> 0 Then
                    CON.Total = CON.Cap2
                ElseIf CON.Cap3 <> 0 Then
                    CON.Total = CON.Cap3
                Else
                    CON.Total = 0
                End If
            Else
                If mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                    CON.Total = 0
                Else

                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or
                    mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                        'CALCULAR CONFORME A PARAMETROS DINAMICOS ENVIADOS DESDE LA VISTA

                        If mTRABAJADOR.InfonavitProporcional = True Then
                            ' Proportional mode starts from DiasCalculoInfonavit and subtracts one
                            ' for each incapacity row of type I, M or T dated from the credit
                            ' start date to the period end. For example, 15 days with 3 such rows
                            ' leaves 12, and the result is floored at 0.
                            v_dias_inc = mTRABAJADOR.DiasCalculoInfonavit
                            Dim contDias As Integer = 0
                            Dim scondInc As String = "(CLAVE_TRABAJADOR='" & TRA.Clave.Trim &
                                    "') and (FECHA>='" & Format(TRA.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(PER.FechaFinal, "dd/MM/yyyy") &
                                    "') and (tipo in ('" & "I','M','T'))"
                            Dim drIncap() As System.Data.DataRow = gdtINCAPACIDADES.Select(scondInc)
                            contDias = contDias + drIncap.Length
                            v_dias_inc = v_dias_inc - contDias

                            If v_dias_inc <= 0 Then v_dias_inc = 0
                        Else
                            ' Otherwise the days are the sum of the DVIG, DVAC, DIASC, DPEND and
                            ' SEPD totals minus DINCAP, so those concepts must already be computed
                            ' for this worker; for example 7 + 0 + 0 + 0 + 0 - 2 gives 5.
                            v_dias_inc = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            v_dias_inc = v_dias_inc - mCONCEPTOS("DINCAP").Total

                            If v_dias_inc <= 0 Then v_dias_inc = 0
                        End If

                        Dim VTRAB As Double
                        VTRAB = mTRABAJADOR.DiasTopeInfonavit

                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            ' Only credits granted on or before this date look up the discount
                            ' table; later ones use ValorCredito directly as the percentage.
                            If TRA.FechaOtorgamiento <= CDate("30/1/1998") Then
                                Dim SalDiarioBase As Double = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' Rango is the integrated salary as a multiple of the daily base,
                                ' which is the UMA or the minimum wage depending on AplicaUma of
                                ' concept 56. For example, 450 over 150 gives 3, matching the row
                                ' whose lower bound is below 3 and whose upper bound is 3 or more.
                                Dim Rango As Double = TRA.SueldoIntegrado / SalDiarioBase
                                DR = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & Rango & " AND Rango_superior >= " & Rango)
                                If DR.Length > 0 Then
                                    ' A credit value of exactly 20, 25 or 30 picks the matching
                                    ' column of the table row; any other value, or no matching
                                    ' row, falls back to ValorCredito.
                                    If TRA.ValorCredito = 20.0 Then
                                        DESCUENTO = DR(0).Item("20%")
                                    ElseIf TRA.ValorCredito = 25.0 Then
                                        DESCUENTO = DR(0).Item("25%")
                                    ElseIf TRA.ValorCredito = 30.0 Then
                                        DESCUENTO = DR(0).Item("30%")
                                    Else
                                        DESCUENTO = mTRABAJADOR.ValorCredito
                                    End If
                                Else
                                    DESCUENTO = mTRABAJADOR.ValorCredito
                                End If
                            Else
                                DESCUENTO = mTRABAJADOR.ValorCredito
                            End If
                            ' Percentage formula: with DESCUENTO 20, integrated salary 300 and 7
                            ' days, the Total is 20 * 300 * 7 / 100 = 420.
                            CON.Total = (DESCUENTO) * (mTRABAJADOR.SueldoIntegrado * v_dias_inc) / 100
                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' ValorCredito is doubled, spread over the period's PeriodosBimestre,
                            ' then divided by 7 to get a per-day amount. With ValorCredito 1000
                            ' and 4 periods that is 500 / 7, about 71.43, and 7 days give 500.
                            SM = mTRABAJADOR.ValorCredito * 2 / PER.PeriodosBimestre
                            SM = SM / 7
                            CON.Total = SM * v_dias_inc

                        ElseIf mTRABAJADOR.TipoCredito = 3 Then

                            ' Same spread as type 2, but ValorCredito is first multiplied by the
                            ' daily base chosen by AplicaUma, so it acts as a multiplier of that
                            ' base.
                            SM = (IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * mTRABAJADOR.ValorCredito * 2 / PER.PeriodosBimestre

                            SM = SM / 7
                            CON.Total = SM * v_dias_inc
                        End If

                    End If
                End If

            End If


        Catch ex As Exception
            ' A failure is shown to the user and the run continues with whatever Total was set
            ' before the error.
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adjustment concept 56A takes its first non-zero capture in the order Cap1, Cap2, Cap3; when
    ''' all are zero the Total is left as it was.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Concept 56C uses the same first-non-zero capture rule as 56A, again leaving Total untouched
    ''' when every capture is zero.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("56C").Cap1 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap1
                ElseIf .Item("56C").Cap2 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap2
                ElseIf .Item("56C").Cap3 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Union dues for concept 58. Total is reset first, so an uncaptured worker outside a month-end
    ''' period ends at 0.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CON As CLS_COLLECTION_CONCEPTOS
            Dim PER As CLS_PERIODO
            CON = mCONCEPTOS
            PER = mPERIODO

            CON("58").Total = 0
            If CON("58").Capturado = True Then

                ' Only Cap1 counts for a captured 58; Cap2 and Cap3 are ignored.
                If CON("58").Cap1 <> 0 Then
                    CON("58").Total = CON("58").Cap1
                Else
                    CON("58").Total = 0
                End If

            Else
                ' The fixed CuotaSindicalMonto is charged only in a month-end period to workers
                ' whose CategoriaFactor is S and whose concept 01 Total is positive, so concept 01
                ' must be computed before this.
                If PER.IsMesFin = True Then
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And CON("01").Total > 0 Then
                        CON("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Registration fee for concept 58A. Unlike 58 there is no reset, so an uncaptured worker who
    ''' fails the test keeps the previous Total.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CON As CLS_COLLECTION_CONCEPTOS
            CON = mCONCEPTOS

            If CON("58A").Capturado = True Then

                If CON("58A").Cap1 <> 0 Then
                    CON("58A").Total = CON("58A").Cap1
                Else
                    CON("58A").Total = 0
                End If

            Else
                ' The fee applies only to S-category workers whose annual PERC accumulation is
                ' still 0.
                If mTRABAJADOR.CategoriaFactor.Trim = "S" And mANUALES("PERC").AcumuladoAnual = 0 Then
                    CON("58A").Total = gPARAMS02.InscripcionSindical
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 58B has no automatic rule: it is 0 unless captured with a non-zero Cap1.
    ''' </summary>
    Public Function d_58B_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim con As CLS_COLLECTION_CONCEPTOS
            Dim per As CLS_PERIODO
            con = mCONCEPTOS
            per = mPERIODO
            con("58B").Total = 0
            If con("58B").Capturado = True Then

                If con("58B").Cap1 <> 0 Then
                    con("58B").Total = con("58B").Cap1
                Else
                    con("58B").Total = 0
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Dining-room deduction for concept 59, reset to 0 before either path.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CON As CLS_COLLECTION_CONCEPTOS
            Dim TRA As CLS_TRABAJADORc
            Dim PER As CLS_PERIODO
            CON = mCONCEPTOS
            TRA = mTRABAJADOR
            PER = mPERIODO
            Dim SalDiarioBase As Double = IIf(CON("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            CON("59").Total = 0

            If CON("59").Capturado = True Then

                If CON("59").Cap1 <> 0 Then
                    CON("59").Total = CON("59").Cap1
                ElseIf CON("59").Cap2 <> 0 Then
                    If gPARAMS02.DescuentoComedor = False Then
                        CON("59").Total = CON("59").Cap2 * gPARAMS02.Alimentos
                    End If
                Else
                    CON("59").Total = 0
                End If

            Else
                Dim DiasDescuento As Double
                Dim Incidencias() As DataRow
                Dim P_USO As String = ""
                ' The worker's uso_comedor flag comes from the first matching row of
                ' gdtDATOsEXTRAS; a missing row or a DBNull value leaves it empty.
                Incidencias = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & TRA.Clave.Trim & "'")
                If Incidencias.Length > 0 Then
                    P_USO = IIf(IsDBNull(Incidencias(0).Item("uso_comedor")) = False, Incidencias(0).Item("uso_comedor"), "")
                End If

                ' The automatic charge needs DescuentoComedor on, a positive PERC Total and a flag
                ' not starting with N; an empty flag passes this test.
                If gPARAMS02.DescuentoComedor = True And CON("PERC").Total > 0 And Mid(P_USO.Trim.ToUpper(), 1, 1) <> "N" Then
                    ' Days are DVIG + DPEND + SEPD minus DAUS, floored at 0, then reduced by 1 for
                    ' TipoNomina 1 or by 2 for TipoNomina 2. For example, 7 - 1 = 6, TipoNomina 1
                    ' gives 5, and with Alimentos 20 the Total is 100. Zero or fewer days give 0.
                    DiasDescuento = CON("DVIG").Total + CON("DPEND").Total + CON("SEPD").Total
                    DiasDescuento = DiasDescuento - CON("DAUS").Total
                    DiasDescuento = IIf(DiasDescuento < 0, 0, DiasDescuento)

                    If PER.TipoNomina = 1 Then DiasDescuento = DiasDescuento - 1
                    If PER.TipoNomina = 2 Then DiasDescuento = DiasDescuento - 2

                    CON("59").Total = IIf(DiasDescuento > 0, gPARAMS02.Alimentos * DiasDescuento, 0)
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 60A takes Cap1 when captured, even if it is zero, and otherwise copies the Total of
    ''' concept 23, which must therefore be computed first.
    ''' </summary>
    Public Function d_60A_SEGVIDAMONT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CON As CLS_COLLECTION_CONCEPTOS
            CON = mCONCEPTOS
            CON("60A").Total = 0
            If CON("60A").Capturado = True Then
                CON("60A").Total = CON("60A").Cap1
            Else
                CON("60A").Total = CON("23").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_60A_SEGVIDAMONT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Salary advance: Cap1 is scaled by the daily salary and Cap2 is added as a flat amount, e.g.
    ''' 2 * 200 + 50 = 450. Capturado is not checked, so empty captures give 0.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRA As CLS_TRABAJADORc
            Dim PER As CLS_PERIODO
            Dim CON As CLS_COLLECTION_CONCEPTOS
            TRA = mTRABAJADOR
            CON = mCONCEPTOS

            CON("61").Total = (TRA.SueldoDiario * CON("61").Cap1) + CON("61").Cap2

        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Other deductions take the first non-zero of Cap1, Cap2 and Cap3; when all are zero the Total
    ''' is unchanged.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CON As CLS_COLLECTION_CONCEPTOS
            CON = mCONCEPTOS

            If CON("65").Cap1 <> 0 Then
                CON("65").Total = CON("65").Cap1
            ElseIf CON("65").Cap2 <> 0 Then
                CON("65").Total = CON("65").Cap2
            ElseIf CON("65").Cap3 <> 0 Then
                CON("65").Total = CON("65").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 65A is set only when captured, to Cap1 or to 0 if Cap1 is zero; an uncaptured 65A
    ''' keeps its previous Total.
    ''' </summary>
    Public Function d_65A_Descuento_Tintoreria_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim CON As CLS_COLLECTION_CONCEPTOS
            CON = mCONCEPTOS


            If CON("65A").Capturado = True Then
                If CON("65A").Cap1 <> 0 Then
                    CON("65A").Total = CON("65A").Cap1
                Else
                    CON("65A").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_65A_Descuento_Tintoreria_ :  : " & ex.Message)
        End Try
    End Function

    Public Function d_65B_Retroactivo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Retroactivo------------------------------------------------------------------------
        Try
            Dim CON As CLS_COLLECTION_CONCEPTOS
            CON = mCONCEPTOS

            ' Same formula as the salary advance: Cap1 times SueldoDiario plus Cap2, e.g. 1.5 *
            ' 200 + 0 = 300.
            CON("65B").Total = (CON("65B").Cap1 * mTRABAJADOR.SueldoDiario) + CON("65B").Cap2

        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concepts 65C, 65E, 69, 73, 85 and 86 each copy Cap1 straight into Total with no capture-flag
    ''' check, so an empty capture yields 0.
    ''' </summary>
    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CON As CLS_COLLECTION_CONCEPTOS
            CON = mCONCEPTOS
            CON("65C").Total = CON("65C").Cap1

        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function

    Public Function d_65E_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CON As CLS_COLLECTION_CONCEPTOS
            CON = mCONCEPTOS
            CON("65E").Total = CON("65E").Cap1

        Catch ex As Exception
            MessageBox.Show("d_65E_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Housing insurance for concept 66 depends on concept 56, so d_56_CreditoInfonavit must run
    ''' first; with no INFONAVIT deduction the Total is forced to 0.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim PER As CLS_PERIODO
            PER = mPERIODO
            With mCONCEPTOS
                If .Item("56").Total <> 0 Then
                    ' A captured 66 takes the first non-zero capture; if all are zero it falls
                    ' back to Cap1, which is then 0.
                    If .Item("66").Capturado = True Then
                        If .Item("66").Cap1 <> 0 Then
                            .Item("66").Total = .Item("66").Cap1
                        ElseIf .Item("66").Cap2 <> 0 Then
                            .Item("66").Total = .Item("66").Cap2
                        ElseIf .Item("66").Cap3 <> 0 Then
                            .Item("66").Total = .Item("66").Cap3
                        Else
                            .Item("66").Total = .Item("66").Cap1
                        End If
                    Else
                        ' When not captured, the PolizaSeguroInfonavit amount is charged only in
                        ' the period flagged as the start of the bimester; in other periods the
                        ' Total is left as it was.
                        If PER.IsBimestreInicio = True Then
                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit
                        End If
                    End If
                Else
                    .Item("66").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CON As CLS_COLLECTION_CONCEPTOS
            CON = mCONCEPTOS
            CON("69").Total = CON("69").Cap1

        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function

    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CON As CLS_COLLECTION_CONCEPTOS
            CON = mCONCEPTOS
            CON("73").Total = CON("73").Cap1

        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CON As CLS_COLLECTION_CONCEPTOS
            CON = mCONCEPTOS
            CON("85").Total = CON("85").Cap1

        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CON As CLS_COLLECTION_CONCEPTOS
            CON = mCONCEPTOS
            CON("86").Total = CON("86").Cap1

        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRA As CLS_TRABAJADORc
            Dim PER As CLS_PERIODO
            Dim CON As CLS_COLLECTION_CONCEPTOS
            CON = mCONCEPTOS
            TRA = mTRABAJADOR
            PER = mPERIODO


            ' The overdraft amount is fetched by worker key, current sequence and period key, then
            ' stored in both Cap1 and Total so the capture shows the fetched value.
            CON("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(TRA.Clave.Trim, PER.SecuenciaActual, PER.Clave)
            CON("99").Total = CON("99").Cap1


        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounding applies only to cash-paid workers (TipoPago EFECTIVO, any case, trimmed); other
    ''' workers are untouched. This must run after TOTA and DEDU have their final values.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TOTA As Double
        Dim REDO As Double
        Dim CON As CLS_COLLECTION_CONCEPTOS
        TOTA = 0
        REDO = 0
        CON = mCONCEPTOS

        Try

            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                ' Asignamos la parte entera
                TOTA = Math.Round(CON("TOTA").Total, 0)
                ' REDO is the fraction removed from TOTA and may be negative: 1234.56 rounds to
                ' 1235, giving -0.44, while 1234.40 gives +0.40.
                REDO = CON("TOTA").Total - TOTA
                ' Redondeamos la parte decimal hasta el segundo decimal
                REDO = Math.Round(REDO, 2)
                CON("REDO").Total = REDO
                CON("TOTA").Total = TOTA
                ' The removed fraction is added to DEDU, so DEDU changes by the same amount TOTA
                ' lost.
                CON("DEDU").Total += CON("REDO").Total

            End If
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts unjustified absence days for DIASF; derived classes may override this rule. A
    ''' captured value is copied. Otherwise the count runs only when PagoVigencia is NO, and any
    ''' other setting leaves the Total unchanged.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'CALCULA LOS DIAS DE FALTA CUANDO ESTA MARCADO EL PARAMETRO PagoVigencia para no pagar cuando aun no ingresa
        'o ya no trabaja en la empresa.
        Try

            Dim TRA As CLS_TRABAJADORc
            Dim CON As CLS_COLLECTION_CONCEPTOS
            Dim PER As CLS_PERIODO

            TRA = mTRABAJADOR
            CON = mCONCEPTOS
            PER = mPERIODO

            Dim ContRF As Integer = 0

            If CON("DIASF").Capturado = True Then
                CON("DIASF").Total = CON("DIASF").Cap1
            Else
                'gPARAMS02.PagoVigencia ENTONCES AFECTA LAS FALTAS SI SE ENCUENTRA ACTIVO
                If gPARAMS02.PagoVigencia = "NO" Then
                    'gPARAMS02.TipoCorteAusentismo TIPO DE CORTE QUE CONTROLA CUANDO CUENTA Y CUANDO NO FALTAS
                    ' A= ASISTENCIA-ASISTENCIA / V = VIGENCIA-VIGENCIA
                    Dim cond As String
                    Dim FECHA_INI As Date
                    Dim FECHA_FIN As Date
                    ' TipoCorteAusentismo A uses the period's cut-off dates; any other value uses
                    ' the period's own start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FECHA_INI = PER.FechaCorteInicial
                        FECHA_FIN = PER.FechaCorteFinal
                    Else
                        FECHA_INI = PER.FechaInicial
                        FECHA_FIN = PER.FechaFinal
                    End If

                    ' A last movement date inside the window moves the start forward to that date,
                    ' so absences before the movement are not counted.
                    If TRA.FechaUltimoMov >= FECHA_INI And TRA.FechaUltimoMov <= FECHA_FIN Then
                        FECHA_INI = TRA.FechaUltimoMov
                    End If

                    cond = "(cve146='" & TRA.Clave.Trim & "') and (fha194>='" & Format(FECHA_INI, "dd/MM/yyyy") & "' and fha194<='" & Format(FECHA_FIN, "dd/MM/yyyy") & "') and (tipo ='F')"
                    ' Each gdtFALTAS row of type F for the worker inside the window counts as one
                    ' day.
                    ContRF = gdtFALTAS.Select(cond).Length
                    ' Workers with ClaveTipoNomina 1 are capped at 6, e.g. 8 rows give 6; others
                    ' keep the full count, and both Cap1 and Total receive it.
                    If TRA.ClaveTipoNomina.Trim = "1" And ContRF > 6 Then ContRF = 6
                    CON("DIASF").Cap1 = ContRF
                    CON("DIASF").Total = ContRF
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function


End Class
