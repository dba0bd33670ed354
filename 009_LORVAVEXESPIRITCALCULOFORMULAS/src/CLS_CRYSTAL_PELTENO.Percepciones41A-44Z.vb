' Computes one worker's payroll perception concepts in a shared concept collection: attendance and
' productivity bonuses, savings-fund contributions and interest, and savings-fund refunds and
' liquidations. Each routine works on entries of mCONCEPTOS keyed by concept code. It usually
' fills Total from the captured values Cap1 to Cap3 or from a rule, then sets Exento and Gravado,
' and some routines add into accumulator entries such as PGR1, PSGR or EX44. Several routines read
' totals written by others, so the caller's order matters: 41C writes 40B, and 44Z sums 44, 44A
' and 28 and then zeroes them. Each routine catches its own errors and shows them in a message
' box, and any totals already written stay in place.
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_SUA
Imports Microsoft.VisualBasic
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL02

Partial Public Class CLS_CRYSTAL_PELTENO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Concept 41A takes a captured amount, with Cap2 preferred over Cap1 when Cap2 is nonzero. For
    ''' company "012" in a month-end period it then adds a fixed sum chosen by characters 5 to 7 of
    ''' the trimmed position key. The result is copied to 53E, added to PGR1 and treated as fully
    ''' taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '***********************************************************
        '*   CONCEPTO     : 41A PREMIO DE ASISTENCIA A
        '*   DESCRIPCION  : PREMIO DE ASISTENCIA
        '***********************************************************
        With mCONCEPTOS
            Try
                ' When the concept is not captured, Total keeps whatever value it already held,
                ' and the month-end amounts below are added on top of it.
                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If

                ' Mid(key, 5, 3) takes characters 5 to 7, so a key "ABCD605X" yields "605" and
                ' adds 100. A key shorter than five characters yields an empty string and matches
                ' none of the groups. The three code groups share no values, so at most one
                ' increment applies.
                If (mTRABAJADOR.ClaveCompania.Trim = "012" And mPERIODO.IsMesFin) Then
                    If (Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "605") Or (Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "615") Or (Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "623") Then
                        .Item("41A").Total += 100
                    End If


                    If (Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "610") Or (Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "628") Then
                        .Item("41A").Total += 150
                    End If

                    If (Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "612") Or (Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "613") Or (Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "616") Or (Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "601") Or (Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "607") Or (Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "608") Then
                        .Item("41A").Total += 80
                    End If
                End If
                '16-08-2022
                .Item("53E").Total = .Item("41A").Total
                ' PGR1 is added to rather than assigned, so it sums the contribution of every
                ' routine in this file that feeds it. 53E, by contrast, is overwritten with the
                ' 41A total.
                .Item("PGR1").Total += .Item("41A").Total
                ' Because Exento is forced to zero, Gravado always equals Total for this concept.
                .Item("41A").Exento = 0

                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento

            Catch ex As Exception
                MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
            End Try
        End With

    End Function

    ''' <summary>
    ''' Concept 41B uses its own captured Cap1. Otherwise, for company "005" with branch "005", it
    ''' copies Cap1 of concept 40B. In any other case Total is left as it was.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '***********************************************************
        '*   CONCEPTO     : 41B ASISTENCIA_PERFECTA
        '*   DESCRIPCION  : PREMIO DE ASISTENCIA
        '***********************************************************

        With mCONCEPTOS
            Try
                If .Item("41B").Capturado Then
                    .Item("41B").Total = .Item("41B").Cap1
                ElseIf mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                    ' This reads the captured Cap1 of 40B, not its Total, so the result does not
                    ' depend on whether p_41C has already overwritten 40B.Total.
                    .Item("41B").Total = .Item("40B").Cap1
                End If
                .Item("PGR1").Total += .Item("41B").Total
                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
            Catch ex As Exception
                MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Concept 41C is expressed in days of salary. A captured Cap1 of 2 with SueldoDiario 350 gives
    ''' 700. In both the captured and the automatic path, the same amount is mirrored into 40B as
    ''' fully taxable, replacing 40B's previous total.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '***********************************************************
        '*   CONCEPTO     : 41C PREMIO DE ASISTENCIA CC
        '*   DESCRIPCION  : PREMIO DE ASISTENCIA
        '***********************************************************

        With mCONCEPTOS
            Try
                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                ElseIf mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.CategoriaFactor = "S" And (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") And (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then
                    .Item("41C").Total = mTRABAJADOR.SueldoDiario
                    ' Any difference between the DAUS and DIASO totals, or any nonzero DIASR,
                    ' cancels the award. For example, DAUS 2 with DIASO 0 gives 0, but DAUS 1 with
                    ' DIASO 1 keeps the day when DIASR is 0.
                    If (.Item("DAUS").Total - .Item("DIASO").Total <> 0) Or (.Item("DIASR").Total <> 0) Then
                        .Item("41C").Total = 0
                    End If

                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If

                ' Only 41C is added to PGR1 here; the mirrored 40B amount is not added to PGR1 by
                ' this routine.
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            Catch ex As Exception
                MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Concept 41D comes only from a captured Cap1; otherwise its existing Total is kept. The
    ''' amount is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '***********************************************************
        '*   CONCEPTO     : 41D PREMIO_PRODUCTIVIDAD
        '*   DESCRIPCION  : PREMIO DE ASISTENCIA
        '***********************************************************

        With mCONCEPTOS
            Try
                If .Item("41D").Capturado Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If

                .Item("PGR1").Total += .Item("41D").Total
                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
            Catch ex As Exception
                MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
            End Try
        End With

    End Function

    ''' <summary>
    ''' Concept 41E follows the same pattern as 41D: a captured Cap1 or the existing Total, fully
    ''' taxable, added to PGR1.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '***********************************************************
        '*   CONCEPTO     : 41E_PRODUCTIVIDAD_VENTAS
        '*   DESCRIPCION  : PREMIO DE ASISTENCIA
        '***********************************************************

        With mCONCEPTOS
            Try
                If .Item("41E").Capturado Then
                    .Item("41E").Total = .Item("41E").Cap1
                End If
                .Item("PGR1").Total += .Item("41E").Total
                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento

            Catch ex As Exception
                MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Concept 42, the savings fund. A captured amount is used as is and is wholly exempt.
    ''' Otherwise the amount is salary times integration days times a percentage, limited by a
    ''' prorated ceiling. Its exempt part is capped by what remains of a monthly exempt limit.
    ''' MOD_CALCULO "F" drops vacation days and clears the concept unless it is flagged IsFiniquito.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        'FONDO DE AHORRO
        Dim mFA_MENSUAL As Double = 0.0R
        Dim mFA_TOPE_EX As Double = 0.0R
        Dim mAintegrar As Double = 0.0R
        Dim mDiasIntegracion As Double = 0.0R
        Dim mDiasSus As Double = 0.0R
        Dim mDiasA As Double = 0.0R
        Dim mTopeUMA As Double = 0.0R
        Dim mExentoUMA As Double = 0.0R
        Dim mDiasInfo As Double = 0.0R
        Dim mAcumAnual As Double = 0.0R
        Dim mAcumMensual As Double = 0.0R
        Dim mPorcentajeFondo As Double = 0.0R

        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        ' IIf evaluates both branches and returns Object. AplicaUma "SI" selects
                        ' the UMA daily value as the base for the contribution ceiling; any other
                        ' value selects the minimum-wage parameter.
                        mTopeUMA = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' The exempt limit has its own flag, so the ceiling and the exempt limit
                        ' can use different bases.
                        mExentoUMA = IIf(mCONCEPTOS.Item("42").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        ' DVAC days count toward the ceiling days, and in the automatic path
                        ' toward integration days. In mode "F" they are set to zero.
                        mDiasSus = .Item("DVAC").Total
                        If MOD_CALCULO = "F" Then
                            mDiasSus = 0
                        End If
                        ' The ceiling is base × 30 × 10 × 0.13. A base of 100 gives 3900. The next
                        ' line prorates it per day: 3900 / 30 × 15 days gives 1950.
                        mAintegrar = (mTopeUMA * 30 * 10 * 0.13) 'folio f136 y f137
                        mAintegrar = (mAintegrar / 30) * (.Item("DNOM").Total + mDiasSus + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total) 'f138
                        ' The exempt limit uses the same formula, minus the EX42 amount already
                        ' accumulated this month in mANUALES. With 3900 and 2000 accumulated, 1900
                        ' remains. With 4500 accumulated, the result is floored to 0.
                        mFA_TOPE_EX = (mExentoUMA * 30 * 10 * 0.13) 'f140
                        mFA_TOPE_EX -= mANUALES.Item("EX42").AcumuladoMensual
                        mFA_TOPE_EX = IIf(mFA_TOPE_EX <= 0, 0, mFA_TOPE_EX)

                        mDiasInfo = mPERIODO.Dias

                        ' In the captured path, Cap1 is the amount itself. A zero Cap1 yields a
                        ' zero fund even though the concept is marked captured.
                        If mCONCEPTOS.Item("42").Capturado Then
                            If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                                mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1 'f414
                                mFA_MENSUAL = mCONCEPTOS.Item("42").Total
                            Else
                                mFA_MENSUAL = 0
                                mCONCEPTOS.Item("42").Total = mFA_MENSUAL
                            End If
                            '22-12-2022
                            '21-06-2023
                            If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                ' In mode "F", unless the concept is flagged IsFiniquito, all
                                ' captured values are cleared and Capturado is reset, so the fund
                                ' for this run is zero.
                                mFA_MENSUAL = 0
                                mCONCEPTOS.Item("42").Cap1 = mFA_MENSUAL
                                mCONCEPTOS.Item("42").Cap2 = mFA_MENSUAL
                                mCONCEPTOS.Item("42").Cap3 = mFA_MENSUAL
                                mCONCEPTOS.Item("42").Total = mFA_MENSUAL
                                mCONCEPTOS.Item("42").Capturado = False
                            End If

                            ' The entire captured amount becomes exempt; neither the prorated
                            ' ceiling nor the exempt limit is applied in this path.
                            .Item("42").Exento = mFA_MENSUAL
                        Else
                            ' The parameter is searched for ",key,". This stops "30" from matching
                            ' inside "304", but an entry is found only if the list has commas on
                            ' both sides of it. Exit Function leaves 42 untouched and skips the
                            ' PSGR, payroll type 6 and company "001" steps.
                            If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                                Exit Function
                            End If

                            If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                Exit Function
                            End If

                            mDiasIntegracion = .Item("DVIG").Total + mDiasSus + .Item("SEPD").Total + .Item("DPEND").Total
                            ' mDiasA is built while mDiasSus still holds the DVAC days (or 0 in
                            ' mode "F"). The next line reuses mDiasSus for the absence difference,
                            ' so these two lines cannot swap.
                            mDiasA = mDiasSus + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total
                            mDiasSus = .Item("DAUS").Total - .Item("DIASO").Total
                            ' Integration days are DVIG + DVAC + DIASC + DPEND + SEPD − (DAUS −
                            ' DIASO). With DVIG 15, DAUS 2 and all others 0, this gives 13.
                            ' Negative results are floored to 0.
                            mDiasIntegracion = (.Item("DVIG").Total + mDiasA) - mDiasSus
                            If mDiasIntegracion <= 0 Then
                                mDiasIntegracion = 0
                            End If
                            ' A worker type starting with "S" uses FondoAhorroSp; every other type
                            ' uses FondoAhorroCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                mPorcentajeFondo = gPARAMS02.FondoAhorroSp
                            Else
                                mPorcentajeFondo = gPARAMS02.FondoAhorroCp
                            End If

                            ' With SueldoDiario 300, 13 days and a percentage of 0.13, the fund is
                            ' 300 × 13 × 0.13 = 507.
                            mFA_MENSUAL = (mTRABAJADOR.SueldoDiario * mDiasIntegracion) * mPorcentajeFondo
                            ' In this path Cap1 stores the day count, not an amount.
                            .Item("42").Cap1 = mDiasIntegracion
                            .Item("42").Total = mFA_MENSUAL
                            If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                mFA_MENSUAL = 0
                                mCONCEPTOS.Item("42").Cap1 = mFA_MENSUAL
                                mCONCEPTOS.Item("42").Cap2 = mFA_MENSUAL
                                mCONCEPTOS.Item("42").Cap3 = mFA_MENSUAL
                                mCONCEPTOS.Item("42").Total = mFA_MENSUAL
                                mCONCEPTOS.Item("42").Capturado = False
                            End If

                            ' The fund cannot exceed the prorated ceiling; 507 against 1950 stays
                            ' 507.
                            If mFA_MENSUAL > mAintegrar Then
                                mFA_MENSUAL = mAintegrar
                            End If

                            ' Only up to the remaining exempt limit is exempt; the excess is what
                            ' later flows into PSGR as taxable.
                            If mFA_MENSUAL > mFA_TOPE_EX Then

                                .Item("42").Exento = mFA_TOPE_EX
                            Else
                                .Item("42").Exento = mFA_MENSUAL
                            End If
                        End If
                        ' Total is overwritten with the capped amount, replacing the uncapped
                        ' value set above.
                        .Item("42").Total = mFA_MENSUAL
                        .Item("EX42").Total = .Item("42").Exento

                        ' PSGR receives only the non-exempt part, Total − EX42.
                        .Item("PSGR").Total += (.Item("42").Total - .Item("EX42").Total)
                        ' For payroll type 6 the concept is zeroed after PSGR has been
                        ' incremented, so the PSGR addition remains.
                        If mPERIODO.TipoNomina = 6 Then
                            .Item("42").Total = 0
                            .Item("EX42").Total = 0
                            .Item("42").Exento = 0
                            .Item("42").Gravado = 0
                        End If

                        If mTRABAJADOR.ClaveCompania.Trim = "001" Then  '05/04/2022
                            ' Apostrophes in the worker key are doubled so the DataTable.Select
                            ' filter string stays valid.
                            Dim mFilas() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                            Dim mComp_Ejecutiva As Boolean = False

                            If mFilas.Length > 0 Then
                                ' Only the first matching row is read, and a DBNull COMP_EJECUTIVA
                                ' counts as False.
                                mComp_Ejecutiva = IIf(Not IsDBNull(mFilas(0)("COMP_EJECUTIVA")), mFilas(0)("COMP_EJECUTIVA"), False)
                            End If
                            ' For flagged workers with a positive concept 13, the fund total is
                            ' subtracted from 13 and the remainder is treated as fully taxable.
                            If mComp_Ejecutiva = True AndAlso .Item("13").Total > 0 Then
                                .Item("13").Total -= .Item("42").Total
                                .Item("13").Exento = 0
                                .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 42A takes the first nonzero of Cap1, Cap2 and Cap3, or 0 if all are zero. An
    ''' uncaptured concept keeps its Total. Exento and Gravado are always set to zero, and nothing
    ''' is added to any accumulator.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("42A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 'f414
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2 'f414
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3 'f414
                    Else
                        .Total = 0
                    End If
                End If

                .Exento = 0 '01-06-2023
                .Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 43 is taken from captured Cap1, is fully taxable and is added to PGR1.
    ''' p_43_LiquidacionFondoAhorroTrabajador also writes concept 43, so whichever runs later
    ''' decides its Total.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                If .Item("43").Capturado Then
                    .Item("43").Total = .Item("43").Cap1
                End If
                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            Catch ex As Exception
                MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Concept 44 uses the captured priority Cap1, then Cap2, then Cap3. In that path Exento and
    ''' Gravado keep their prior values.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 'f414
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2 'f414
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3 'f414
                    Else
                        .Total = 0
                    End If
                Else
                    ' Uncaptured, it takes the balance of code "54" when that balance exists. The
                    ' whole amount is exempt and is also added to EX44, which p_44A feeds as well.
                    ' With no balance, Total is unchanged.
                    If mSALDOS("54") IsNot Nothing Then
                        .Total = mSALDOS("54").Saldo
                        .Exento = .Total
                        .Gravado = 0
                        mCONCEPTOS.Item("EX44").Total += .Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 44A mirrors concept 44 but draws on the "54A" balance. It adds into the same EX44
    ''' entry, so EX44 holds both refunds when both are uncaptured.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("44A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 'f414
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2 'f414
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3 'f414
                    Else
                        .Total = 0
                    End If
                Else
                    If mSALDOS("54A") IsNot Nothing Then
                        .Total = mSALDOS("54A").Saldo
                        .Exento = .Total
                        .Gravado = 0
                        mCONCEPTOS.Item("EX44").Total += .Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uncaptured, concept 43 is the annual accumulation of 54 minus half of concept 71's total:
    ''' 12000 − 1000 / 2 = 11500. Exento, Gravado and the accumulators are not touched here.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("43")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 'f414
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2 'f414
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3 'f414
                    Else
                        .Total = 0
                    End If
                Else
                    .Total = (mCONCEPTOS.Item("54").AcumuladoAnual) - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured values follow the same Cap1, Cap2, Cap3 priority as the other liquidation routines.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("43A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 'f414
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2 'f414
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3 'f414
                    Else
                        .Total = 0
                    End If
                Else
                    ' This uses the same formula as concept 43, but built from concepts 54A
                    ' and 71.
                    .Total = (mCONCEPTOS.Item("54A").AcumuladoAnual) - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 44Z combines 44, 44A and 28 into one amount. A captured concept with all three Cap
    ''' values zero keeps its previous Total, unlike the other routines here, which set it to 0.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' The sum reads the current totals, so p_44 and p_44A must already have run
                    ' for their refunds to be included.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If

                ' The three source totals are cleared in both branches, so even a captured 44Z
                ' empties 44, 44A and 28.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0

                ' The combined amount carries zero in both Exento and Gravado.
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            Catch ex As Exception
                MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
            End Try
        End With
    End Function

End Class
