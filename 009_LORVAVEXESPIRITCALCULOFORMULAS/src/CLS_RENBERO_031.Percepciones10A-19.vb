' Computes payroll concepts 10A through 19 for one worker. Each routine reads one concept's
' captured inputs (Capturado, Cap1, Cap2, Cap3) from the concept collection and writes its Total,
' Exento (exempt) and Gravado (taxable) amounts. Several routines also add into shared accumulator
' concepts such as PGR1, EX10, EXEN, EX17, EX18 and EX19, so each should run once per calculation
' pass. Rates and exclusion lists come from the global gPARAMS02. p_10C reads the exempt amounts
' already stored on concepts 10, 17 and 18, so it must run after those are filled. Exceptions are
' shown in a message box and not rethrown.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_FORMULA
Imports LORVAVEX.ESPIRIT.MOD_ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_CALCULOS
Imports LORVAVEX.ESPIRIT.MOD_PROCESOS
Imports LORVAVEX.ESPIRIT.MOD_EMPLEADOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_RENBERO_031 : Implements I_FORMULARIO


    ''' <summary>
    ''' Splits pay for worked rest days into amounts returned by array index: 0 is the total at
    ''' double daily pay, 1 is the exempt amount for this call, 2 is the taxable part, and 3 is the
    ''' running exempt total including AcumEx. The exempt ceiling is five daily rates times
    ''' nExentos. The daily rate is the UMA if ExentoUMA is set, otherwise the minimum wage.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal Dias As Double, ByVal MontoAnterior As Double, _
                               ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

        Dim DESCANSO() As Double
        Dim mTRABAJADOR1 As CLS_TRABAJADORc
        Dim Exento As Double
        ' ReDim DESCANSO(4) creates five zeroed elements, and index 4 is never written. When Dias
        ' is zero or negative, the whole block is skipped and an all-zero array is returned.
        ReDim DESCANSO(4)
        Try
            mTRABAJADOR1 = mTRABAJADOR
            If Dias > 0 Then
                ' Example: a rate of 100 with nExentos of 1 gives a ceiling of 100 × 5 × 1 = 500.
                Exento = CDbl(IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * nExentos
                DESCANSO(0) = mTRABAJADOR1.SueldoDiario * 2 * Dias
                ' At or below the minimum wage the whole double pay is exempt and index 2 stays 0.
                ' This test uses the minimum wage even when the ceiling was built from the UMA.
                If mTRABAJADOR1.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    DESCANSO(1) = DESCANSO(0)
                    DESCANSO(3) = DESCANSO(0)
                Else
                    ' Above the minimum wage, half the pay is exempt up to the ceiling. Example:
                    ' daily pay 300 and 2 days give 1200. Half is 600, which exceeds 500, so index
                    ' 1 = 500, index 2 = 700 and index 3 = 500.
                    If (DESCANSO(0) / 2) <= Exento Then
                        DESCANSO(1) = (DESCANSO(0) / 2)
                        DESCANSO(2) = (DESCANSO(0) / 2)
                        DESCANSO(3) = (DESCANSO(0) / 2)
                    Else
                        DESCANSO(1) = Exento
                        DESCANSO(2) = DESCANSO(0) - Exento
                        DESCANSO(3) = Exento
                    End If
                End If
                ' Caps the combined exemption with earlier use. Continuing the example with AcumEx
                ' 200: 200 + 500 > 500, so index 1 = 300 and index 3 = 500. Index 2 keeps the
                ' value set above. A negative remainder is clamped to 0.
                If AcumEx + DESCANSO(3) > Exento Then
                    DESCANSO(1) = Exento - AcumEx
                    If DESCANSO(1) < 0 Then DESCANSO(1) = 0
                    DESCANSO(3) = Exento
                Else
                    DESCANSO(3) = AcumEx + DESCANSO(3)
                End If
            End If
            Return DESCANSO
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Does the same split as SUB_DESCANSO_ for worked holidays. The only difference is that the
    ''' ceiling multiplier comes from the number of days rather than from the nExentos argument.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim DESCANSO() As Double
        Dim mTRABAJADOR1 As CLS_TRABAJADORc
        Dim Exento As Double
        ReDim DESCANSO(4)
        Try
            mTRABAJADOR1 = mTRABAJADOR
            If Dias > 0 Then
                Dim UmaSM As Double = CDbl(IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                ' Rounds Dias up to a whole count and replaces the caller's nExentos with it. For
                ' example, 2.5 days gives 3 and 2 days gives 2, so the ceiling becomes rate × 5 ×
                ' 3 or rate × 5 × 2.
                nExentos = CDbl(IIf((Dias - Convert.ToDouble(Decimal.Truncate(CDec(Dias))) > 0), Decimal.Truncate(CDec(Dias)) + 1, Decimal.Truncate(CDec(Dias))))
                Exento = UmaSM * 5 * nExentos
                DESCANSO(0) = mTRABAJADOR1.SueldoDiario * 2 * Dias
                If mTRABAJADOR1.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    DESCANSO(1) = DESCANSO(0)
                    DESCANSO(3) = DESCANSO(0)
                Else
                    If (DESCANSO(0) / 2) <= Exento Then
                        DESCANSO(1) = (DESCANSO(0) / 2)
                        DESCANSO(2) = (DESCANSO(0) / 2)
                        DESCANSO(3) = (DESCANSO(0) / 2)
                    Else
                        DESCANSO(1) = Exento
                        DESCANSO(2) = DESCANSO(0) - Exento
                        DESCANSO(3) = Exento
                    End If
                End If
                If AcumEx + DESCANSO(3) > Exento Then
                    DESCANSO(1) = Exento - AcumEx
                    If DESCANSO(1) < 0 Then DESCANSO(1) = 0
                    DESCANSO(3) = Exento
                Else
                    DESCANSO(3) = AcumEx + DESCANSO(3)
                End If
            End If
            Return DESCANSO
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, the total is the amount in Cap1. Otherwise Total keeps whatever value it
    ''' already had. The whole amount is taxable and is added to the PGR1 accumulator.
    ''' </summary>
    Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If

                ' PGR1 is increased with +=, so running this routine twice in one pass would count
                ' the amount twice.
                .Item("PGR1").Total += .Item("10A").Total

                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Overtime paid at a fixed count. The amount is exempt up to half the pay, within a weekly
    ''' ceiling of five daily rates. That ceiling is shared with the exempt amounts of concepts 10,
    ''' 17 and 18. Unlike the neighbouring concepts, 10C is not added to PGR1. When it is not
    ''' captured, nothing on 10C is written.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mTRABAJADOR1 As CLS_TRABAJADORc
            With mCONCEPTOS
                mTRABAJADOR1 = mTRABAJADOR
                If .Item("10C").Capturado Then
                    ' Cap1 counts hours, priced at the daily wage divided by 7 and then doubled.
                    ' Example: Cap1 4 and a daily wage of 700 give 4 × 100 × 2 = 800.
                    .Item("10C").Total = .Item("10C").Cap1 * (mTRABAJADOR1.SueldoDiario / 7) * 2
                    .Item("10C").Exento = 0
                    .Item("10C").Gravado = 0

                    Dim UmaSM As Double = CDbl(IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    Dim Exento As Double = UmaSM * 5
                    If .Item("10C").Total <> 0 Then
                        Dim UsoExento As Double
                        ' A worker earning at or below the chosen daily rate has the whole amount
                        ' exempt, and this branch skips the shared-ceiling check below.
                        If mTRABAJADOR1.SueldoDiario <= UmaSM Then
                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0
                        Else
                            If (.Item("10C").Total / 2) <= Exento Then
                                .Item("10C").Exento = .Item("10C").Total / 2
                                .Item("10C").Gravado = .Item("10C").Total / 2
                            Else
                                .Item("10C").Exento = Exento
                                .Item("10C").Gravado = .Item("10C").Total - Exento
                            End If
                            ' Continuing the example with a rate of 100: the ceiling is 500 and
                            ' half of 800 is 400. If 10, 17 and 18 have already used 300, then 300
                            ' + 400 > 500, so 10C gets 200 exempt and 600 taxable.
                            UsoExento = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                            If UsoExento + .Item("10C").Exento > Exento Then
                                .Item("10C").Exento = Exento - UsoExento
                                If .Item("10C").Exento < 0 Then .Item("10C").Exento = 0
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                            End If
                        End If

                        ' Both accumulators grow by the final exempt amount of 10C.
                        .Item("EX10").Total += .Item("10C").Exento
                        .Item("EXEN").Total += .Item("10C").Exento
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function

    Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("12").Capturado Then
                    .Item("12").Total = .Item("12").Cap1
                End If

                .Item("PGR1").Total += .Item("12").Total

                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Executive compensation for company keys 001 to 005. The amount is either the one entered in
    ''' Cap1 or one computed from day counters. The computed amount is 13% of the daily wage per
    ''' day, capped at 13% of ten daily rates per day. Worker-specific eligibility comes from
    ''' gdtDATOsEXTRAS. The whole amount is taxable.
    ''' </summary>
    Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim bDeLaSeguridad As Boolean = False
        Dim bDeLaComprension As Boolean = False
        Dim PuedeCapturar As Boolean = False

        Dim Aguinaldo As Double
        Dim Eventual As Double = 0
        Dim DiasGenerados As Double
        Dim Exento As Double
        Dim Tope As Double
        Dim nDiasAplicados As Double = 0
        Dim Dias As Double

        Try
            With mPERIODO
                Dim mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
                Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                Exento = CDbl(IIf(mCONCEPTOS1.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                Dias = .Dias

                Aguinaldo = 0
                ' Total starts at 0, so any company key outside the list, or any early exit,
                ' leaves the concept at zero.
                mCONCEPTOS1.Item("13").Total = Aguinaldo
                ' Only these five trimmed company keys reach the calculation. For other keys,
                ' Exento and Gravado are not touched.
                If (mTRABAJADOR1.ClaveCompania.Trim = "001") Or (mTRABAJADOR1.ClaveCompania.Trim = "002") Or (mTRABAJADOR1.ClaveCompania.Trim = "003") Or (mTRABAJADOR1.ClaveCompania.Trim = "004") Or (mTRABAJADOR1.ClaveCompania.Trim = "005") Then

                    ' An entered Cap1 other than 0 is used as the amount. A capture with Cap1 = 0
                    ' and Cap3 = 1, or no capture at all, goes on to the computed path. Any other
                    ' capture forces 0.
                    If mCONCEPTOS.Item("13").Capturado Then
                        If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                            mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                            Aguinaldo = mCONCEPTOS.Item("13").Total
                        Else
                            If mCONCEPTOS.Item("13").Cap3 = 1 Then
                                bDeLaSeguridad = True
                            Else

                                Aguinaldo = 0
                                mCONCEPTOS.Item("13").Total = Aguinaldo
                            End If
                        End If
                    Else
                        bDeLaSeguridad = True
                    End If

                    If bDeLaSeguridad Then

                        ' Single quotes in the worker key are doubled so the DataTable.Select
                        ' filter expression stays well formed. Only the first matching row is
                        ' read, and a DBNull flag counts as False.
                        Dim drEXTRA() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR1.Clave.Trim.Replace("'", "''") & "'")
                        Dim vTIENE_COMP_EJECUTIVO As Boolean = False
                        If drEXTRA.Length > 0 Then
                            vTIENE_COMP_EJECUTIVO = CBool(IIf((Not IsDBNull(drEXTRA(0).Item("COMP_EJECUTIVA"))), drEXTRA(0).Item("COMP_EJECUTIVA"), False))
                        End If

                        If vTIENE_COMP_EJECUTIVO Then
                            ' A department or position key found anywhere in the exclusion strings
                            ' ends the routine before Exento and Gravado are set. Total stays 0 in
                            ' that case.
                            If InStr(gPARAMS02.NoPagaFondoDepto, mTRABAJADOR1.ClaveDepartamento.Trim, CompareMethod.Binary) <> 0 Then Exit Function
                            If InStr(gPARAMS02.NoPagaFondoPuesto, mTRABAJADOR1.ClavePuesto.Trim, CompareMethod.Binary) <> 0 Then Exit Function

                            DiasGenerados = (mCONCEPTOS1.Item("DVIG").Total + mCONCEPTOS1.Item("DVAC").Total + mCONCEPTOS1.Item("SEPD").Total)
                            ' The days used are DVIG + (DVAC + DIASC + DPEND) − DAUS + DIASO, set
                            ' to 0 if the result is negative.
                            Eventual = (mCONCEPTOS1.Item("DVAC").Total + mCONCEPTOS1.Item("DIASC").Total + mCONCEPTOS1.Item("DPEND").Total)
                            nDiasAplicados = mCONCEPTOS1.Item("DAUS").Total
                            DiasGenerados = (mCONCEPTOS1.Item("DVIG").Total) + (Eventual) - nDiasAplicados
                            DiasGenerados = DiasGenerados + mCONCEPTOS1.Item("DIASO").Total
                            If DiasGenerados <= 0 Then DiasGenerados = 0
                            PuedeCapturar = True

                            ' The ceiling reduces to rate × 1.3 × days. Example: a rate of 100 and
                            ' 15 days give a ceiling of 1950. A daily wage of 1200 gives 1200 ×
                            ' 0.13 × 15 = 2340, which is then capped at 1950.
                            Tope = Exento * 10 * 30 * 0.13 / 30 * DiasGenerados
                            Aguinaldo = mTRABAJADOR1.SueldoDiario * 0.13 * DiasGenerados
                            If Aguinaldo > Tope Then Aguinaldo = Tope

                            ' Cap2 keeps the computed amount alongside Total.
                            mCONCEPTOS1.Item("13").Cap2 = Aguinaldo
                            mCONCEPTOS1.Item("13").Total = Aguinaldo
                        End If
                    End If

                    ' The amount is fully taxable. When the capture path set Total but the
                    ' computed path did not run, Gravado takes the value held in Aguinaldo.
                    mCONCEPTOS1.Item("13").Exento = 0
                    mCONCEPTOS1.Item("13").Gravado = Aguinaldo

                End If


            End With
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, the total is the amount in Cap1. It is fully taxable and added to PGR1.
    ''' </summary>
    Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("13A").Capturado Then
                    .Item("13A").Total = .Item("13A").Cap1
                End If

                .Item("PGR1").Total += .Item("13A").Total

                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This routine checks for a nonzero Cap1 rather than Capturado. With Cap1 = 0, Total keeps its
    ''' existing value before being added to PGR1 as fully taxable.
    ''' </summary>
    Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("14").Cap1 <> 0 Then
                    .Item("14").Total = .Item("14").Cap1
                End If

                .Item("PGR1").Total += .Item("14").Total

                .Item("14").Exento = 0
                .Item("14").Gravado = .Item("14").Total - .Item("14").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Double shifts cost two daily wages each, plus the extra amount in Cap2. Example: Cap1 1.5
    ''' and a daily wage of 400 give 1200, and Cap2 of 100 makes 1300. A capture with Cap1 = 0
    ''' zeroes the shift part. The sum is fully taxable and added to PGR1.
    ''' </summary>
    Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If

                .Item("15").Total += .Item("15").Cap2
                .Item("PGR1").Total += .Item("15").Total

                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, a nonzero Cap1 is priced as days at the daily wage, and otherwise Cap2 is
    ''' taken as the amount. The total is fully exempt and is not added to PGR1.
    ''' </summary>
    Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With mCONCEPTOS1
                If .Item("16").Capturado Then
                    If .Item("16").Cap1 <> 0 Then
                        .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR1.SueldoDiario
                    Else
                        .Item("16").Total = .Item("16").Cap2
                    End If
                End If

                .Item("16").Exento = .Item("16").Total
                .Item("16").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The captured Cap1 amount, plus Cap2 in every case, is fully taxable and added to PGR1.
    ''' </summary>
    Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("16A").Capturado Then
                    .Item("16A").Total = .Item("16A").Cap1
                End If

                .Item("16A").Total += .Item("16A").Cap2
                .Item("PGR1").Total += .Item("16A").Total

                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The captured Cap1 amount, plus Cap2 in every case, is fully taxable and added to PGR1.
    ''' </summary>
    Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("16B").Capturado Then
                    .Item("16B").Total = .Item("16B").Cap1
                End If

                .Item("16B").Total += .Item("16B").Cap2
                .Item("PGR1").Total += .Item("16B").Total

                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The captured Cap1 amount, plus Cap2 in every case, is fully taxable and added to PGR1.
    ''' </summary>
    Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("17B").Capturado Then
                    .Item("17B").Total = .Item("17B").Cap1
                End If

                .Item("17B").Total += .Item("17B").Cap2
                .Item("PGR1").Total += .Item("17B").Total

                .Item("17B").Exento = 0
                .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Holidays worked are paid at double the daily wage per day in Cap1, plus the amount in Cap2.
    ''' The total is computed whether or not it was captured, and it is added to PGR1.
    ''' </summary>
    Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Eximen As Double = CDbl(IIf(mCONCEPTOS1.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            With mCONCEPTOS1
                .Item("17").Total = (.Item("17").Cap1 * mTRABAJADOR1.SueldoDiario * 2) + .Item("17").Cap2
                mCONCEPTOS1.Item("PGR1").Total += .Item("17").Total

                .Item("17").Exento = 0
                ' Fewer than 2 days allow up to five daily rates exempt, and otherwise up to ten.
                ' Either way the exemption never exceeds half the total. Example: Cap1 3 and a
                ' daily wage of 400 give 2400, with half being 1200. With a rate of 100 the cap is
                ' 1000, so 1000 is exempt and 1400 is taxable.
                If .Item("17").Cap1 < 2 Then
                    If (.Item("17").Total / 2) > (Eximen * 5) Then
                        .Item("17").Exento = (Eximen * 5)
                    Else
                        .Item("17").Exento = (.Item("17").Total / 2)
                    End If
                Else
                    If (.Item("17").Total / 2) > (Eximen * 10) Then
                        .Item("17").Exento = (Eximen * 10)
                    Else
                        .Item("17").Exento = (.Item("17").Total / 2)
                    End If
                End If
                ' EX17 is assigned rather than added to, so it always holds only this concept's
                ' exemption.
                mCONCEPTOS1.Item("EX17").Total = .Item("17").Exento
                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes rest days worked with the same formula and exemption tiers as concept 17, writing
    ''' the exemption to EX18.
    ''' </summary>
    Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Eximen As Double = CDbl(IIf(mCONCEPTOS1.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            With mCONCEPTOS1
                .Item("18").Total = (.Item("18").Cap1 * mTRABAJADOR1.SueldoDiario * 2) + .Item("18").Cap2
                mCONCEPTOS1.Item("PGR1").Total += .Item("18").Total
                .Item("18").Exento = 0
                If .Item("18").Cap1 < 2 Then
                    If (.Item("18").Total / 2) > (Eximen * 5) Then
                        .Item("18").Exento = (Eximen * 5)
                    Else
                        .Item("18").Exento = (.Item("18").Total / 2)
                    End If
                Else
                    If (.Item("18").Total / 2) > (Eximen * 10) Then
                        .Item("18").Exento = (Eximen * 10)
                    Else
                        .Item("18").Exento = (.Item("18").Total / 2)
                    End If
                End If
                mCONCEPTOS1.Item("EX18").Total = .Item("18").Exento
                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sunday premium: days × daily wage × the PrimaDominical factor. The exemption is capped at
    ''' one daily rate per day. Nothing runs unless Cap1, Cap2 or Capturado is set.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With mCONCEPTOS1
                If (.Item("19").Cap1 <> 0) Or (.Item("19").Cap2 <> 0) Or (.Item("19").Capturado) Then
                    Dim iUMA As Double
                    ' Days in Cap2 take priority, and on that path the exclusion checks for worker
                    ' type, department, position and Sunday rest are not applied.
                    If .Item("19").Cap2 <> 0 Then
                        .Item("19").Total = (.Item("19").Cap2 * mTRABAJADOR1.SueldoDiario) * gPARAMS02.PrimaDominical
                        iUMA = CDbl(IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                        ' Example: 2 days at a daily wage of 500 with a factor of 0.25 give 250.
                        ' With a rate of 100 the cap is 200, so 200 is exempt and EX19 is 200,
                        ' leaving 50 taxable.
                        If .Item("19").Total > (iUMA * .Item("19").Cap2) Then
                            .Item("EX19").Total = (iUMA * .Item("19").Cap2)
                            .Item("19").Exento = (iUMA * .Item("19").Cap2)
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ElseIf .Item("19").Cap1 <> 0 Then
                        ' Each key is wrapped in commas, so only a whole comma-delimited entry in
                        ' the parameter list matches. A match clears Capturado and exits, leaving
                        ' Total unchanged.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR1.TipoTrabajador.Trim & ",", CompareMethod.Binary) <> 0 Then .Item("19").Capturado = False : Exit Function
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR1.ClaveDepartamento.Trim & ",", CompareMethod.Binary) <> 0 Then .Item("19").Capturado = False : Exit Function
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR1.ClavePuesto.Trim & ",", CompareMethod.Binary) <> 0 Then .Item("19").Capturado = False : Exit Function
                        ' Workers whose first or second rest day is DOMINGO get no premium on the
                        ' Cap1 path.
                        If (mTRABAJADOR1.Descanso1.Trim = "DOMINGO") Or (mTRABAJADOR1.Descanso2.Trim = "DOMINGO") Then .Item("19").Capturado = False : Exit Function

                        .Item("19").Total = (.Item("19").Cap1 * mTRABAJADOR1.SueldoDiario) * gPARAMS02.PrimaDominical
                        iUMA = CDbl(IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                        If .Item("19").Total > (iUMA * .Item("19").Cap1) Then
                            .Item("EX19").Total = (iUMA * .Item("19").Cap1)
                            .Item("19").Exento = (iUMA * .Item("19").Cap1)
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function


End Class
