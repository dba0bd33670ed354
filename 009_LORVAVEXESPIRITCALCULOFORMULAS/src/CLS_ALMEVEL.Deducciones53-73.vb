' Works out the totals of payroll deduction concepts in a shared concepts collection, keyed by
' concept code strings such as "53", "56" or "66". Most methods put a manually captured amount
' (Capturado with Cap1 to Cap3) first. Otherwise they derive the total from other concepts, worker
' fields, the gPARAMS02 parameters or the global data tables. Several methods read totals that
' other concepts fill in, so the caller must run those first: 45 and 45A before 53, 42 before 54,
' PERC before 55, 58A and 59, and 56 before 66. Each method shows any exception in a message box
' and swallows it, so totals set before the failure stay as they are.
Imports System.Math
Imports Calculos.FORMULAS.CLS_CONCEPTO
Imports CONFIGURACION.CONTABILIDAD
Imports DAL = LORVAVEX.ESPIRIT.DB.CLS_DAL
Imports Database = LORVAVEX.ESPIRIT.DB.CLS_DAL.CLS_DB
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CLASES
Imports LORVAVEX.ESPIRIT.FORMULAS
Imports LORVAVEX.ESPIRIT.MOD_VARIABLES

Partial Public Class CLS_ALMEVEL
    Implements I_FORMULARIO


    ''' <summary>
    ''' When the amount is captured it overrides both concept 53 and concept 45. Otherwise 53 is the
    ''' sum of 45 and 45A as they stand, so those two must already be computed. For example, 45 =
    ''' 300 and 45A = 50 give 53 = 350.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                    .Item("45").Total = .Item("53").Cap1
                Else
                    ' An uncaptured 53 depends on the current totals of 45 and 45A. If either
                    ' hasn't been computed yet, the sum uses whatever value it holds.
                    .Item("53").Total = .Item("45").Total + .Item("45A").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 53B is written. When it is not captured, Total keeps whatever value it
    ''' already had.
    ''' </summary>
    Function d_53B_CUOTA_SINDICAL_B_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53B").Capturado Then
                    .Item("53B").Total = .Item("53B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_B_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same rule as 53B: a captured amount becomes the total, and an uncaptured one leaves Total
    ''' untouched.
    ''' </summary>
    Function d_53C_CUOTA_SINDICAL_C_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53C").Capturado Then
                    .Item("53C").Total = .Item("53C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53C_CUOTA_SINDICAL_C_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Keeps concept 54 and its companion 54A equal, either to a captured amount or to concept 42.
    ''' </summary>
    Function d_54_FONDO_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc,
                                mPERIODO As CLS_PERIODO,
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                mSALDOS As CLS_SALDOS_COLLECTION,
                                mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("54").Capturado Then
                    ' A captured zero writes nothing, so 54 and 54A keep their previous totals
                    ' instead of being set to zero.
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    ' Without a capture, both totals mirror concept 42, which must be computed
                    ' before this runs.
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Inside the nested With blocks, the dotted .Item calls bind to the innermost block,
    ''' mCONCEPTOS, so the worker and period are named explicitly.
    ''' </summary>
    Function d_55_PENSION_ALIMENTICIA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("55").Capturado Then
                            .Item("55").Total = .Item("55").Cap1
                        Else
                            ' The worker's basic kardex is loaded before the calculation call,
                            ' which reads the worker by company and worker key.
                            mTRABAJADOR.LoadKardexBasico()
                            ' Passes the perceptions total (PERC), concepts 51, 51A and 52, six
                            ' zero amounts and NOGR. All of these totals must be computed before
                            ' this concept.
                            .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, mPERIODO.TipoNomina, mPERIODO.Clave, .Item("PERC").Total,
                                                                      .Item("51").Total, .Item("51A").Total, .Item("52").Total,
                                                                      0, 0, 0, 0, 0, 0, .Item("NOGR").Total)
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Sets concept 56, either from a capture or from the worker's credit type, value and a count
    ''' of days. The day count is either proportional to recorded absences or built from the
    ''' period's day concepts. A suspended discount movement forces zero. An unrecognized credit
    ''' type leaves Total untouched.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim stipo As String
        Dim dCred, dVacAc As Double
        Dim lngDiasBim As Integer
        Dim rs As DataRow()

        Dim mCONCEPTO As CLS_CONCEPTO
        Dim oPERIODO As CLS_PERIODO
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim dbDiasBimestre As Double
        Dim dbDiasTope As Double
        Dim dSalarioMinimo, dSalMin As Double
        Dim dSueldoIntegrado As Double
        Dim porcent As Double = 0
        Try
            oPERIODO = mPERIODO
            oTRABAJADOR = mTRABAJADOR

            ' Days in the month of the period start. The value is replaced by DiasTopeInfonavit
            ' further down before any use.
            dbDiasBimestre = Date.DaysInMonth(oPERIODO.FechaInicial.Year, oPERIODO.FechaInicial.Month)

            mCONCEPTO = mCONCEPTOS.Item("56")
            With mCONCEPTO
                ' For a capture, the first nonzero of Cap1, Cap2 and Cap3 wins. When all three are
                ' zero, Total is 0.
                If .Capturado Then
                    If .Cap1 Then
                        .Total = .Cap1
                    ElseIf .Cap2 Then
                        .Total = .Cap2
                    ElseIf .Cap3 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' A movement type of 1 zeroes the deduction and skips the credit calculation
                    ' entirely.
                    If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then ' Diferente a Suspension temporal de descuento
                        ' Only credit types 1 to 4 are calculated. Any other type leaves Total
                        ' with its previous value.
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                            ' In proportional mode, DiasCalculoInfonavit is reduced by one day for
                            ' each absence row and each incapacity row dated from the credit start
                            ' to the period end.
                            If mTRABAJADOR.InfonavitProporcional Then
                                'CALCULAR FALTAS

                                dbDiasTope = mTRABAJADOR.DiasCalculoInfonavit
                                ' The row filter compares fha194 against dates formatted as
                                ' day/month/year text. Absence types F, O, P, R and S are counted.
                                stipo = "(cve146='" & oTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(oTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(oPERIODO.FechaFinal, "dd/MM/yyyy") & "')"
                                stipo = stipo & " and (tipo IN ('F','O','P','R','S'))"


                                ' Each matching row counts as one day. For example, 2 absences and
                                ' 1 incapacity out of 15 days leave 12.
                                rs = gdtFALTAS.Select(stipo)
                                lngDiasBim = rs.Length
                                'CALCULAR INCAPACIDADES
                                stipo = "(CLAVE_TRABAJADOR='" & oTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(oTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(oPERIODO.FechaFinal, "dd/MM/yyyy") & "')"
                                stipo = stipo & " and (tipo in ('I','M','T'))"

                                ' Incapacity rows of types I, M and T, over the same date range,
                                ' are added to the same counter.
                                rs = gdtINCAPACIDADES.Select(stipo)
                                lngDiasBim = lngDiasBim + rs.Length
                                dbDiasTope = dbDiasTope - lngDiasBim

                                ' Absences can't make the day count negative, so it is floored at
                                ' zero.
                                If dbDiasTope <= 0 Then
                                    dbDiasTope = 0
                                End If

                            Else
                                ' In non-proportional mode, the days are the sum of the DVIG,
                                ' DVAC, DIASC, DPEND and SEPD totals minus DAUS. This branch has
                                ' no zero floor.
                                dbDiasTope = mCONCEPTOS.Item("DVIG").Total +
                                mCONCEPTOS.Item("DVAC").Total +
                                mCONCEPTOS.Item("DIASC").Total +
                                mCONCEPTOS.Item("DPEND").Total +
                                mCONCEPTOS.Item("SEPD").Total
                                dbDiasTope = dbDiasTope - mCONCEPTOS.Item("DAUS").Total
                            End If

                            dbDiasBimestre = mTRABAJADOR.DiasTopeInfonavit
                            ' Types 1 and 4 charge a percentage of the integrated salary over the
                            ' counted days.
                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then '% del Salario
                                ' For credits granted on or before a fixed cutoff date, the
                                ' percentage comes from the discount table instead of the credit
                                ' value.
                                If (oTRABAJADOR.FechaOtorgamiento <= New Date(1998, 1, 30)) Then
                                    dSalMin = GetSalarioMinimo_(oTRABAJADOR, oPERIODO)
                                    ' The integrated salary is expressed as a multiple of the
                                    ' minimum wage, so it can be matched against the table's
                                    ' ranges.
                                    dSueldoIntegrado = oTRABAJADOR.SueldoIntegrado / dSalMin
                                    ' Picks the row whose range contains the ratio: the lower
                                    ' bound is exclusive and the upper bound inclusive. If no row
                                    ' matches, porcent stays 0 and the total becomes 0.
                                    Dim filas As DataRow() = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & dSueldoIntegrado & " AND Rango_superior >= " & dSueldoIntegrado)
                                    If filas.Length > 0 Then
                                        ' Credit values of exactly 20, 25 or 30 select the column
                                        ' with that name. Any other value is used directly as the
                                        ' percentage.
                                        If oTRABAJADOR.ValorCredito = 20.0 Then
                                            porcent = filas(0)("20%")
                                        ElseIf oTRABAJADOR.ValorCredito = 25.0 Then
                                            porcent = filas(0)("25%")
                                        ElseIf oTRABAJADOR.ValorCredito = 30.0 Then
                                            porcent = filas(0)("30%")
                                        Else
                                            porcent = mTRABAJADOR.ValorCredito
                                        End If
                                    End If

                                Else
                                    porcent = mTRABAJADOR.ValorCredito
                                End If

                                ' Percentage of salary times days. For example, 20% of 500 over 12
                                ' days is 20 × 6000 / 100 = 1200.
                                .Total = (porcent * (mTRABAJADOR.SueldoIntegrado * dbDiasTope)) / 100
                                dCred = mTRABAJADOR.SueldoIntegrado
                                dVacAc = porcent / 100
                            ElseIf mTRABAJADOR.TipoCredito = 2 Then 'Pesos
                                ' Type 2 is a monthly peso amount prorated over a 30-day month.
                                ' For example, 3000 / 30 × 12 = 1200.
                                .Total = mTRABAJADOR.ValorCredito / 30 * dbDiasTope
                                dCred = mTRABAJADOR.ValorCredito / 30
                            ElseIf mTRABAJADOR.TipoCredito = 3 Then '% de Salario Minimo D.F.
                                dSalarioMinimo = gPARAMS02.SalarioMinimoDf
                                ' Type 3 multiplies the minimum wage by the credit value, then
                                ' prorates it the same way. For example, 100 × 25 / 30 × 12 =
                                ' 1000.
                                .Total = dSalarioMinimo * mTRABAJADOR.ValorCredito / 30 * dbDiasTope
                                dCred = dSalarioMinimo * mTRABAJADOR.ValorCredito / 30
                            End If
                        End If
                    Else
                        ' Suspended discounts yield zero whether or not a credit type applies.
                        .Total = 0
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Doesn't check Capturado. The first nonzero of Cap1, Cap2 and Cap3 becomes the total, and
    ''' when all three are zero Total is left untouched.
    ''' </summary>
    Function d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56A").Cap1 Then
                    .Item("56A").Total = .Item("56A").Cap1
                ElseIf .Item("56A").Cap2 Then
                    .Item("56A").Total = .Item("56A").Cap2
                ElseIf .Item("56A").Cap3 Then
                    .Item("56A").Total = .Item("56A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-nonzero rule as 56A, applied to concept 56C. With no nonzero capture, the
    ''' previous Total stays.
    ''' </summary>
    Function d_56C_ComplementoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        mSALDOS As CLS_SALDOS_COLLECTION,
                                        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("56C").Cap1 Then
                    .Item("56C").Total = .Item("56C").Cap1
                ElseIf .Item("56C").Cap2 Then
                    .Item("56C").Total = .Item("56C").Cap2
                ElseIf .Item("56C").Cap3 Then
                    .Item("56C").Total = .Item("56C").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 58 takes Cap1, or zero when Cap1 is zero. Without a capture, workers in category
    ''' factor "S" get the flat union fee when one is configured. Everyone else keeps the previous
    ''' Total.
    ''' </summary>
    Function d_58_CUOTA_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Both operands of the following non-short-circuit And are evaluated, so
                ' CategoriaFactor is trimmed even when the fee is zero.
                If .Item("58").Capturado Then
                    If .Item("58").Cap1 Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        .Item("58").Total = 0
                    End If

                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 Then
                    .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured amount wins, as with 58. Otherwise category "S" workers are charged the
    ''' registration fee only while their annual PERC accumulation is still zero.
    ''' </summary>
    Function d_58A_CUOTA_INSCRIP_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("58A").Capturado Then
                    'afecta el total el capturado
                    If .Item("58A").Cap1 Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        .Item("58A").Total = 0
                    End If
                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" And mANUALES.Item("PERC").AcumuladoAnual = 0 Then
                    ' Applies only while no perceptions have accumulated this year, so the fee
                    ' lands in the worker's first paid period.
                    .Item("58A").Total = gPARAMS02.InscripcionSindical
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reset to zero first, so without a capture the total is always zero rather than a leftover
    ''' value.
    ''' </summary>
    Function d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("58B").Total = 0
                If .Item("58B").Capturado Then
                    .Item("58B").Total = .Item("58B").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " & ex.Message)
        End Try
    End Function

#Region "COMEDOR"

    ''' <summary>
    ''' Meal discount: with a capture it takes Cap1 as an amount or Cap2 as a day count. Otherwise
    ''' it charges the daily meal price times the days worked in the period, minus rest days for
    ''' weekly and semimonthly payrolls.
    ''' </summary>
    Function d_59_COMEDOREMPLEADOS_(mTRABAJADOR As CLS_TRABAJADORc,
                                    mPERIODO As CLS_PERIODO,
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                    )

        Dim dbSalarioDiversos As Double
        Dim dImporteComedor As Double
        Dim FilasDatos() As DataRow
        Dim sUsoComedor As String = ""
        Try
            With mTRABAJADOR
                'Definir los valores del objeto
                With mCONCEPTOS
                    'variables locales de cada concepto.
                    dbSalarioDiversos = gPARAMS02.SalarioMinimoDf
                    ' The zero reset means any path that writes nothing below ends with a total of
                    ' 0.
                    .Item("59").Total = 0

                    ' Cap1 is taken as an amount, while Cap2 is a day count multiplied by the
                    ' daily meal price. For example, Cap2 = 5 at 40 a day gives 200.
                    If .Item("59").Capturado Then
                        If .Item("59").Cap1 Then
                            .Item("59").Total = .Item("59").Cap1
                        ElseIf .Item("59").Cap2 Then
                            'Formula = $AlimentosPorDia * $DiasDescuentoAlimentos
                            .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                        Else
                            .Item("59").Total = 0
                        End If
                    Else

                        Dim DiasModificacion As Integer = 0
                        ' The month of the period's start date decides the February adjustment
                        ' below.
                        Dim iNumDiasMes As Integer = Date.DaysInMonth(year(mPeriodo.FechaInicial), Month(mPeriodo.FechaInicial))

                        'si el mes es de 28 o 29 dias (Febrero), la nomina es quincenal (categoria que inicia con Q),
                        'es la nomina final del mes y el trabajador es de confianza
                        If iNumDiasMes = 28 And
                            Mid(mPeriodo.Categoria, 1, 1) = "Q" And
                                                   mPeriodo.IsMesFin And
                                                    Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And
                                                    gPARAMS02.PagoConfianza Then
                            ' In a 28-day February, a month-end semimonthly payroll for type "C"
                            ' workers subtracts 2 extra rest days when PagoConfianza is on.
                            DiasModificacion = 2
                        End If

                        If iNumDiasMes = 29 And
                           Mid(mPeriodo.Categoria, 1, 1) = "Q" And
                                                      mPeriodo.IsMesFin And
                                                       Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And
                                                       gPARAMS02.PagoConfianza Then
                            ' A 29-day February subtracts 1 extra day under the same conditions.
                            DiasModificacion = 1
                        End If

                        ' Looks up the worker's extra data. If there is no row, sUsoComedor stays
                        ' empty and the worker is treated as a meal user.
                        FilasDatos = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "'")
                        If FilasDatos.Length > 0 Then
                            ' A null uso_comedor becomes an empty string. Only a value starting
                            ' with "N" opts the worker out.
                            sUsoComedor = IIf(IsDBNull(FilasDatos(0).Item("uso_comedor")) = False, FilasDatos(0).Item("uso_comedor"), "")
                        End If


                        'si el descuento de comedor esta prendido, el trabajador percibe dinero y usa comedor
                        If gPARAMS02.DescuentoComedor And .Item("PERC").Total > 0 And Mid(sUsoComedor.Trim.ToUpper, 1, 1) <> "N" Then

                            ' Despite its name, this variable holds a day count, not an amount,
                            ' until the final multiplication.
                            dImporteComedor = .Item("DVIG").Total _
                                            + .Item("DPEND").Total _
                                            + .Item("SEPD").Total

                            ' Absence days are subtracted from the days worked.
                            dImporteComedor = dImporteComedor - .Item("DAUS").Total

                            ' Negative day counts are clamped to zero before the rest days are
                            ' removed.
                            dImporteComedor = IIf(dImporteComedor < 0, 0, dImporteComedor)

                            ' Weekly categories ("S") discount one rest day.
                            If Mid(mPeriodo.Categoria, 1, 1) = "S" Then
                                dImporteComedor = dImporteComedor - 1
                            End If

                            ' Semimonthly categories ("Q") discount 2 rest days plus the February
                            ' adjustment. For example, 15 days in a 28-day month end with type "C"
                            ' give 15 − 4 = 11 days.
                            If Mid(mPeriodo.Categoria, 1, 1) = "Q" Then
                                dImporteComedor = dImporteComedor - (2 + DiasModificacion)
                            End If

                            'Formula = $AlimentosPorDia * $DiasDescuentoAlimentos
                            .Item("59").Cap3 = dImporteComedor
                            ' Cap3 keeps the final day count. The total charges the daily meal
                            ' price only when that count is positive. For example, 11 days at 40 a
                            ' day give 440.
                            .Item("59").Total = IIf(dImporteComedor > 0, gPARAMS02.Alimentos * dImporteComedor, 0)
                        End If

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Reset to zero, then set to Cap1 only when the amount is captured.
    ''' </summary>
    Function d_60A_SEGVIDAMONT_(mTRABAJADOR As CLS_TRABAJADORc,
                                mPERIODO As CLS_PERIODO,
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                )

        Try
            With mCONCEPTOS
                ' Without a capture, the reset guarantees a zero total.
                .Item("60A").Total = 0
                If .Item("60A").Capturado Then
                    If .Item("60A").Cap1 Then
                        .Item("60A").Total = .Item("60A").Cap1
                    Else
                        .Item("60A").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGVIDAMONT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies regardless of Capturado: days of salary plus a fixed amount.
    ''' </summary>
    Function d_61_ANTICIPO_SUELDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            With mTRABAJADOR
                oCONCEPTOS = mCONCEPTOS
                With oCONCEPTOS
                    ' Cap1 is a day count and Cap2 a flat amount. For example, 400 a day × 2 + 100
                    ' = 900.
                    .Item("61").Total = mTRABAJADOR.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' First nonzero of Cap1, Cap2 and Cap3, without checking Capturado. All zero leaves the
    ''' previous Total.
    ''' </summary>
    Function d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR As CLS_TRABAJADORc,
                mPERIODO As CLS_PERIODO,
                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65").Cap1 Then
                    .Item("65").Total = .Item("65").Cap1
                ElseIf .Item("65").Cap2 Then
                    .Item("65").Total = .Item("65").Cap2
                ElseIf .Item("65").Cap3 Then
                    .Item("65").Total = .Item("65").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured amount takes Cap1, or zero. When nothing is captured, the previous Total remains.
    ''' </summary>
    Function d_65A_Descuento_Tintoreria_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65A").Capturado Then
                    If .Item("65A").Cap1 Then
                        .Item("65A").Total = .Item("65A").Cap1
                    Else
                        .Item("65A").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_Descuento_Tintoreria_ :  : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same formula as the salary advance, with no capture check: Cap1 days times the daily salary
    ''' plus Cap2.
    ''' </summary>
    Function d_65B_Retroactivo_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' For example, 3 days at 400 plus 50 gives 1250.
                .Item("65B").Total = .Item("65B").Cap1 * mTRABAJADOR.SueldoDiario + .Item("65B").Cap2
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Copies Cap1 unconditionally, so no capture means a total of Cap1, typically zero.
    ''' </summary>
    Function d_65C_DescuentoLlamadas_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("65C").Total = .Item("65C").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Copies Cap1 unconditionally, like 65C.
    ''' </summary>
    Function d_65E_ReposicionTarjeta_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("65E").Total = .Item("65E").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65E_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Bills the housing insurance premium only for workers whose concept 56 total is nonzero, so
    ''' 56 must be computed first. The configured premium is spread over each bimester using the
    ''' amount already accumulated.
    ''' </summary>
    Function d_66_SEGURO_VIVIENDA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    'definir los valores del objeto
                    If .Item("56").Total <> 0 Then
                        ' For a capture, the first nonzero of Cap1, Cap2 and Cap3 wins.
                        If .Item("66").Capturado Then
                            If .Item("66").Cap1 Then 'decide como repartir la aportacion a traves de la captura manual
                                .Item("66").Total = .Item("66").Cap1
                            ElseIf .Item("66").Cap2 Then
                                .Item("66").Total = .Item("66").Cap2
                            ElseIf .Item("66").Cap3 Then
                                .Item("66").Total = .Item("66").Cap3
                            Else
                                ' This branch runs only when all captures are zero, so the total
                                ' ends up as zero.
                                .Item("66").Total = .Item("66").Cap1
                            End If

                        ElseIf mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            'pagar el total del bimestre segun la poliza
                            If mPERIODO.IsBimestreFin Then
                                'descontar lo que falta para completar el bimestre
                                .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                            ElseIf mPERIODO.IsBimestreInicio Then
                                ' At the start of a bimester the full premium is charged, whatever
                                ' has accumulated.
                                .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit

                            Else
                                ' At a bimester's end or in the middle, only the remainder is
                                ' charged. For example, a premium of 30 with 10 accumulated gives
                                ' 20.
                                .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                            End If
                        Else
                            ' Once the accumulated bimester amount reaches the premium, nothing
                            ' more is charged.
                            .Item("66").Total = 0
                        End If
                    Else
                        ' Workers with no credit deduction in this period pay no housing
                        ' insurance.
                        .Item("66").Total = 0
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Only a captured amount sets the total. Otherwise the previous value stays.
    ''' </summary>
    Function d_69_NotasConsumo_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Capturado Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured 73 takes Cap1. Without a capture, Total is not modified.
    ''' </summary>
    Function d_73_CuotaEMME_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("73").Capturado Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

End Class
