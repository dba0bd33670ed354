' Holds the deduction formulas for concepts 53A through 65A. Each function is a method of the
' partial class CLS_DRATAVO and works on the mCONCEPTOS collection, keyed by concept code. When a
' concept is flagged Capturado, its captured Cap1 (or the first nonzero of Cap1, Cap2 and Cap3)
' normally becomes its Total; otherwise a formula fills it. Those formulas read the totals of
' other concepts, the worker and period objects, the global gPARAMS02 parameters and the global
' data tables gdtFALTAS, gdtINCAPACIDADES and gdtDESCUENTOsINFONAVIT, so the concepts they read
' must be computed first. Any exception is shown in a MessageBox tagged with the function name and
' then swallowed, leaving whatever totals were already written.
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Data
Imports System.Windows.Forms

Partial Public Class CLS_DRATAVO
    Implements I_FORMULARIO


    ''' <summary>
    ''' Copies the captured Cap1 into Total for 53A; when 53A is not captured, Total keeps whatever
    ''' value it already had.
    ''' </summary>
    Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                If .Item("53A").Capturado Then
                    .Item("53A").Total = .Item("53A").Cap1
                End If
                ' Exento and Gravado are reset to zero on every call, whether or not the concept
                ' was captured, so this deduction never carries an exempt or taxed portion.
                .Item("53A").Exento = 0.0
                .Item("53A").Gravado = 0.0
            End With

        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same capture-only rule as 53A: a captured Cap1 becomes the Total, and otherwise Total is
    ''' left untouched.
    ''' </summary>
    Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("53B").Capturado Then
                    .Item("53B").Total = .Item("53B").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Capture-only: Total is overwritten only when 53C is flagged Capturado.
    ''' </summary>
    Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("53C").Capturado Then
                    .Item("53C").Total = .Item("53C").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Without a capture, 53D is derived as one thousandth of concept 53's Total, so 53 must
    ''' already be computed; for example a 53 Total of 10000 gives 10.
    ''' </summary>
    Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("53D").Capturado Then
                    .Item("53D").Total = .Item("53D").Cap1
                Else
                    .Item("53D").Total = .Item("53").Total * 0.001
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sets the savings-fund deduction 54 and its companion 54A to the same amount, taken either
    ''' from the capture or from concept 42's Total.
    ''' </summary>
    Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                With mPERIODO
                    If mCONCEPTOS.Item("54").Capturado Then
                        '----> Para aquellos periodos que nos se captura completamente
                        If mCONCEPTOS.Item("54").Cap1 <> 0 Then
                            mCONCEPTOS.Item("54").Total = mCONCEPTOS.Item("54").Cap1
                            mCONCEPTOS.Item("54A").Total = mCONCEPTOS.Item("54").Cap1
                        End If
                    Else
                        ' Concept 42 must be calculated before this function runs; its Total is
                        ' mirrored into both 54 and 54A.
                        mCONCEPTOS.Item("54").Total = mCONCEPTOS.Item("42").Total
                        mCONCEPTOS.Item("54A").Total = mCONCEPTOS.Item("42").Total

                        ' For TipoNomina 6 the mirrored amounts are discarded and both totals are
                        ' forced to zero; this check is skipped when 54 is captured.
                        If .TipoNomina = 6 Then
                            mCONCEPTOS.Item("54").Total = 0
                            mCONCEPTOS.Item("54A").Total = 0
                        End If

                    End If
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " + ex.Message)
        End Try

    End Function
    Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("54D").Capturado Then
                    .Item("54D").Total = .Item("54D").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Produces concept 55 either from the capture or from CLS_CONCEPTO.CalculaPensionAlimenticia,
    ''' using totals already computed for other concepts.
    ''' </summary>
    Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim t2 As Double

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("55").Capturado Then
                            mCONCEPTOS.Item("55").Total = mCONCEPTOS.Item("55").Cap1
                        Else
                            ' t2 combines the totals of 51, 51B and 51C into one argument; all
                            ' three must already be calculated.
                            t2 = mCONCEPTOS.Item("51").Total + mCONCEPTOS.Item("51B").Total + mCONCEPTOS.Item("51C").Total
                            ' LoadKardexBasico runs on the worker before the shared calculation is
                            ' called; the call below depends on it coming first.
                            mTRABAJADOR.LoadKardexBasico()
                            ' Passes the company and worker keys, the payroll type and period key,
                            ' and the totals of PERC, the 51 group, 51A, 52 and NOGR; six further
                            ' arguments are fixed at zero.
                            mCONCEPTOS.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, mPERIODO.TipoNomina, mPERIODO.Clave, mCONCEPTOS.Item("PERC").Total, t2, mCONCEPTOS.Item("51A").Total, mCONCEPTOS.Item("52").Total, 0, 0, 0, 0, 0, 0, mCONCEPTOS.Item("NOGR").Total)
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the credit deduction 56. A capture takes the first nonzero of Cap1, Cap2 and Cap3.
    ''' Otherwise the result is a per-day amount multiplied by BimLaborado, a count of days to
    ''' charge. The per-day amount depends on TipoCredito and, for types 1 and 4, on a salary-band
    ''' table.
    ''' </summary>
    Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim t2 As Object, salarioMin As Double, BimLaborado As Double, FactorFijo As Double
        Dim rows1, rows2 As DataRow()
        Dim PagoConfianza As Integer
        Dim t0 As Double = 0
        Dim ValorInfonavit As Double
        Dim salarioInfonavit As Double
        Dim difSalariosInfo() As DataRow
        Dim query As String, cnt As Integer

        Try

            With mPERIODO
                With mTRABAJADOR
                    '----> Verificando si aplica pago de confianza
                    FactorFijo = IIf(.CategoriaFactor.Trim = "C", 30, Date.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month))
                    ' FactorFijo is 30 for CategoriaFactor "C" and otherwise the real length of
                    ' the starting month; it is used only by TipoCredito 2. PagoConfianza adds one
                    ' extra day only in a 31-day month, for a period category starting with Q or
                    ' M, at month end, for CategoriaFactor "C" and when gPARAMS02.PagoConfianza is
                    ' set.
                    PagoConfianza = 0
                    If Date.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And .CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                        PagoConfianza = 1
                    End If

                    '----> Cuando la captura es completa
                    With mCONCEPTOS.Item("56")
                        ' Captured values are checked in the order Cap1, Cap2, Cap3 and the first
                        ' nonzero wins; a capture with all three at zero sets Total to 0.
                        If .Capturado Then
                            If .Cap1 <> 0 Then
                                .Total = .Cap1
                            Else
                                If .Cap2 <> 0 Then
                                    .Total = .Cap2
                                Else
                                    If .Cap3 <> 0 Then
                                        .Total = .Cap3
                                    Else
                                        .Total = 0.0
                                    End If
                                End If
                            End If
                        Else


                            ' A Tipo_mov_infonavit of 1 skips the whole calculation and forces
                            ' Total to zero.
                            If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then

                                '----> Cuando son diferentes de Subsidio
                                If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then

                                    ' In the proportional mode, the day count starts from
                                    ' DiasCalculoInfonavit and is reduced by the absences and
                                    ' incapacities recorded since the credit began.
                                    If mTRABAJADOR.InfonavitProporcional Then
                                        BimLaborado = mTRABAJADOR.DiasCalculoInfonavit

                                        '----> Condicion para descontar faltas e incapacidades
                                        'debe contar los dias de faltas e incapacidades que otorga la ley 
                                        '----> Condicion para descontar faltas
                                        query = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                                                "(fha194>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and " &
                                                "(tipo IN ('F','O','P','R','S'))"
                                        ' Each matching row in gdtFALTAS between
                                        ' FechaIniciaCredito and the period's FechaFinal, with an
                                        ' absence type of F, O, P, R or S, counts as one day to
                                        ' remove.
                                        rows1 = gdtFALTAS.Select(query)
                                        cnt = rows1.Length

                                        '----> Condicion para revisar si hay incapacidades
                                        query = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                                                        "(FECHA>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and " &
                                                        "(tipo in ('I','M','T'))"
                                        ' Incapacity rows of type I, M or T in the same date range
                                        ' are added to the same count.
                                        rows2 = gdtINCAPACIDADES.Select(query)
                                        cnt += rows2.Length

                                        ' Example: DiasCalculoInfonavit 61, three absence rows and
                                        ' one incapacity row give 61 minus 4, which is 57 days;
                                        ' the count is floored at zero so the total can never go
                                        ' negative.
                                        BimLaborado -= cnt
                                        If BimLaborado <= 0 Then BimLaborado = 0

                                    Else


                                        ' In the non-proportional mode, the days come from the day
                                        ' concepts of this same payroll (DNOM, DVAC, DIASC, DPEND
                                        ' and SEPD), so those must be computed first.
                                        BimLaborado = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
                                        ' PagoConfianza adds the one extra day worked out above;
                                        ' it applies only in this mode, not in the proportional
                                        ' one.
                                        BimLaborado += PagoConfianza
                                    End If


                                    '----> Cuando el tipo de credito es VSM y VDS
                                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                                        '----> Pagina 3 para el salario minimo y cuota diaria
                                        If mTRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then

                                            ' The base is gPARAMS02.UMA_Diario when concept 56 has
                                            ' AplicaUma set to "SI", and SalarioMinimoDf
                                            ' otherwise.
                                            salarioMin = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                            ' Expresses the integrated salary as a multiple of
                                            ' that base; this ratio selects the band in the
                                            ' discount table.
                                            salarioInfonavit = mTRABAJADOR.SueldoIntegrado / salarioMin


                                            ' Picks the band whose Rango_inferior is strictly
                                            ' below the ratio and whose Rango_superior is at or
                                            ' above it; if no band matches, t0 stays at its
                                            ' initial 0 and the Total below becomes 0.
                                            difSalariosInfo = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & salarioInfonavit & " AND " & "Rango_superior >= " & salarioInfonavit)
                                            If difSalariosInfo.Length > 0 Then

                                                ' A ValorCredito of 20, 25 or 30 selects the table
                                                ' column with that name from the first matching row;
                                                ' any other ValorCredito is used directly as the
                                                ' percentage.
                                                If mTRABAJADOR.ValorCredito = 20 Then
                                                    t0 = difSalariosInfo(0)("20%")
                                                Else

                                                    If mTRABAJADOR.ValorCredito = 25 Then

                                                        t0 = difSalariosInfo(0)("25%")
                                                    Else
                                                        If mTRABAJADOR.ValorCredito = 30 Then

                                                            t0 = difSalariosInfo(0)("30%")
                                                        Else

                                                            t0 = mTRABAJADOR.ValorCredito


                                                        End If

                                                    End If

                                                End If
                                            End If

                                        Else
                                            '----> Pagina 1 y 2 porcentaje  
                                            t0 = mTRABAJADOR.ValorCredito
                                        End If

                                        ' t0 is treated as a percentage of the integrated salary
                                        ' times the days. Example: t0 18, SueldoIntegrado 500 and
                                        ' BimLaborado 15 give 18 × 500 × 15 / 100 = 1350.
                                        .Total = t0 * (mTRABAJADOR.SueldoIntegrado * BimLaborado) / 100

                                        salarioInfonavit = mTRABAJADOR.SueldoIntegrado
                                        ValorInfonavit = t0 / 100


                                    ElseIf mTRABAJADOR.TipoCredito = 2 Then
                                        '----> Cuando el tipo de credito es VSMN
                                        '----> Se debe de tranformar al salario mensual para las cuotas semanales
                                        .Total = (mTRABAJADOR.ValorCredito / FactorFijo) * BimLaborado
                                        ' For TipoCredito 2, the Total just above spreads
                                        ' ValorCredito over FactorFijo days. Example: 3000 / 30 ×
                                        ' 15 days = 1500. ValorInfonavit always divides by 30
                                        ' instead.
                                        ValorInfonavit = mTRABAJADOR.ValorCredito / 30
                                    Else
                                        '----> Cuando el valor del credito es porcentaje
                                        '----> Cuando el tipo de credito es VPM
                                        If mTRABAJADOR.TipoCredito = 3 Then

                                            ' A positive gPARAMS02.FactorSubcidio replaces the UMA
                                            ' or minimum-wage base in the type 3 formula; zero or
                                            ' negative falls back to that base.
                                            If gPARAMS02.FactorSubcidio > 0 Then
                                                t2 = gPARAMS02.FactorSubcidio

                                                ' The amount is doubled and divided by the period's
                                                ' Dias_Bim to give a per-day figure. Example: base
                                                ' 100, ValorCredito 20, Dias_Bim 60 and 15 days give
                                                ' (100 × 20 × 2 / 60) × 15 = 1000.
                                                .Total = ((t2 * mTRABAJADOR.ValorCredito * 2) / mPERIODO.Dias_Bim) * BimLaborado
                                                ValorInfonavit = (t2 * mTRABAJADOR.ValorCredito) / 30

                                            Else
                                                ' Same formula with the UMA or minimum-wage base
                                                ' selected by the AplicaUma flag of concept 56.
                                                salarioMin = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                                .Total = ((salarioMin * mTRABAJADOR.ValorCredito * 2) / mPERIODO.Dias_Bim) * BimLaborado
                                                ValorInfonavit = (salarioMin * mTRABAJADOR.ValorCredito) / 30

                                            End If

                                        End If
                                    End If

                                End If

                            Else
                                ' With Tipo_mov_infonavit equal to 1, the deduction is zero
                                ' regardless of credit type.
                                .Total = 0


                            End If

                        End If
                    End With
                End With

            End With

        Catch ex As Exception

            ' The message tag differs from the function's name; anything assigned before the
            ' exception stays in Total.
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " + ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Capture-only: 56B receives Cap1 when captured, and otherwise keeps its current Total.
    ''' </summary>
    Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("56B").Capturado Then
                    .Item("56B").Total = .Item("56B").Cap1
                End If
            End With

        Catch ex As Exception

            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Ignores the Capturado flag and takes the first nonzero of Cap1, Cap2 and Cap3; if all three
    ''' are zero, Total is left as it was rather than set to zero.
    ''' </summary>
    Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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

            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same first-nonzero rule as 56A, applied to 56C; when all captures are zero, Total keeps its
    ''' previous value.
    ''' </summary>
    Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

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

            MessageBox.Show("p_56C_ComplementoInfonavit : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Fills concept 58 from the capture, or with the flat gPARAMS02.CuotaSindicalMonto for
    ''' CategoriaFactor "S".
    ''' </summary>
    Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim t2 As Double

        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    t2 = IIf(mCONCEPTOS.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' A captured Cap1 wins even when it is zero.
                    If mCONCEPTOS.Item("58").Capturado Then
                        mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1
                    Else
                        '----> Cuando el registro de la nominas de calcula por periodo
                        If .CategoriaFactor.Trim = "S" Then
                            mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        End If
                    End If
                End With
            End With

        Catch ex As Exception

            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Applies only to ClaveCompania "009" or "012" with CategoriaFactor "S"; for anyone else,
    ''' Total is not touched.
    ''' </summary>
    Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR

                            If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                                If .CategoriaFactor.Trim = "S" Then
                                    '----> Cuando el registro de la nominas de calcula por periodo
                                    If mCONCEPTOS.Item("58A").Capturado Then
                                        mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                                        Exit Function
                                    End If

                                    ' Month end tops the month up to 69 from what was already
                                    ' accumulated; every other period charges half. Example:
                                    ' 34.5 already charged gives 34.5 more, nothing charged
                                    ' gives 69. Month end with 69 or more accumulated charges
                                    ' nothing.
                                    If mPERIODO.IsMesFin And mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                        mCONCEPTOS.Item("58A").Total = 69.0 - mANUALES.Item("58A").AcumuladoMensual
                                    ElseIf mPERIODO.IsMesFin Then
                                        mCONCEPTOS.Item("58A").Total = 0
                                    Else
                                        mCONCEPTOS.Item("58A").Total = 34.5
                                    End If

                                End If
                            End If

                        End With

                    End With

                End With

            End With

        Catch ex As Exception

            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Works like 58A for the same companies and factor, but with a monthly amount of 5 split into
    ''' 2.5 per non-month-end period.
    ''' </summary>
    Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR

                            If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                                If .CategoriaFactor.Trim = "S" Then
                                    '----> Cuando el registro de la nominas de calcula por periodo
                                    If mCONCEPTOS.Item("58B").Capturado Then
                                        mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                                        Exit Function
                                    End If

                                    ' Month end charges what is still missing toward 5 from the
                                    ' monthly accumulated amount in mANUALES. Example: 2.5 already
                                    ' charged gives 2.5; 6 already charged gives 0.
                                    If mPERIODO.IsMesFin And mANUALES.Item("58B").AcumuladoMensual < 5 Then
                                        mCONCEPTOS.Item("58B").Total = 5.0 - mANUALES.Item("58B").AcumuladoMensual
                                    ElseIf mPERIODO.IsMesFin Then
                                        mCONCEPTOS.Item("58B").Total = 0
                                    Else
                                        mCONCEPTOS.Item("58B").Total = 2.5
                                    End If

                                End If
                            End If

                        End With
                    End With

                End With

            End With

        Catch ex As Exception

            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " + ex.Message)
        End Try

    End Function

    '2020.03.31
    Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim t2 As Double

        Try

            With mCONCEPTOS
                t2 = IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Total is cleared before anything else, so an uncaptured worker outside the
                ' listed types ends with 0 rather than a stale value.
                .Item("59").Total = 0.0
                If .Item("59").Capturado Then
                    ' Cap1 is taken as an amount; when it is zero, Cap2 is taken as a quantity
                    ' priced at gPARAMS02.Alimentos. Example: Cap2 10 with Alimentos 25 gives 250.
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    Else
                        If .Item("59").Cap2 <> 0 Then
                            .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                        Else
                            .Item("59").Total = 0.0
                        End If
                    End If


                Else
                    ' Only CategoriaFactor "C" with TipoTrabajador CEM, CJG, CAL or SAJ gets an
                    ' automatic charge, equal to the totals of 40 and 41, which must already be
                    ' calculated.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" AndAlso (mTRABAJADOR.TipoTrabajador.Trim = "CEM" Or mTRABAJADOR.TipoTrabajador.Trim = "CJG" Or mTRABAJADOR.TipoTrabajador.Trim = "CAL" Or mTRABAJADOR.TipoTrabajador.Trim = "SAJ") Then
                        .Item("59").Total = .Item("40").Total + .Item("41").Total
                    End If
                End If

            End With

        Catch ex As Exception

            MessageBox.Show("d_59_COMEDOREMPLEADOS_ : " + ex.Message)
        End Try

    End Function

    '2020.04.23
    Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    ' Cleared first, so the result is either the capture, the parameter amount or
                    ' 0, never a leftover value.
                    mCONCEPTOS.Item("60A").Total = 0.0
                    If mCONCEPTOS.Item("60A").Capturado Then
                        mCONCEPTOS.Item("60A").Total = mCONCEPTOS.Item("60A").Cap1
                    Else
                        ' The flat gPARAMS02.SeguroVidaSindicato applies only to CategoriaFactor
                        ' "S" in company "005", branch "005".
                        If .CategoriaFactor.Trim = "S" AndAlso (.ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005") Then
                            mCONCEPTOS.Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                        End If
                    End If
                End With
            End With

        Catch ex As Exception

            MessageBox.Show("d_60A_SEGURO_VIDA_ : " + ex.Message)
        End Try

    End Function

    Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mTRABAJADOR2 As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                ' Computed on every call without checking Capturado: Cap1 counts days at
                ' SueldoDiario and Cap2 adds a fixed amount. Example: SueldoDiario 300, Cap1 2 and
                ' Cap2 100 give 700; zero captures give 0.
                .Item("61").Total = mTRABAJADOR2.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2
            End With

        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " + ex.Message)
        End Try

    End Function

    '----> Calculo del Préstamo a la Caja de Ahorros
    Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                ' Capture-only: an uncaptured 63 keeps whatever Total it already had.
                If .Item("63").Capturado Then
                    .Item("63").Total = .Item("63").Cap1
                End If
            End With

        Catch ex As Exception

            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " + ex.Message)
        End Try

    End Function

    '----> Otras deducciones 
    Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                ' Capture-only: 65 takes Cap1 when captured and is otherwise left unchanged.
                If .Item("65").Capturado Then
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With

        Catch ex As Exception

            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Fills 65A from the capture, or with a flat 5.0 for a narrow group of workers.
    ''' </summary>
    Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("65A").Capturado Then
                        .Item("65A").Total = .Item("65A").Cap1
                    Else
                        ' The flat amount requires CategoriaFactor "S", company "001" and any
                        ' TipoTrabajador except "SMA"; all other uncaptured workers keep their
                        ' previous Total.
                        If mTRABAJADOR.CategoriaFactor.Trim = "S" And mTRABAJADOR.ClaveCompania.Trim = "001" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" Then
                            .Item("65A").Total = 5.0
                        End If
                    End If

                End With

            End With

        Catch ex As Exception

            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " + ex.Message)
        End Try

    End Function


End Class
