' Works out payroll perception and deduction concepts for one worker in one period, writing Total,
' Exento and Gravado into the shared concept collection mCONCEPTOS. Each function first checks for
' a captured value (Capturado with Cap1 to Cap3). Otherwise it derives the amount from worker
' fields, period flags, global parameters, saldos or other concepts' totals. Most perceptions then
' add into accumulator concepts such as PGR1 or PSGR with +=, so calling a function twice in one
' run counts it twice. Call order matters because several functions read totals that others must
' already have set, such as DAUS, DIASO, 13, 40B, 44, 44A, 28 and 71. Any exception is shown in a
' message box and the rest of that function is skipped, so the collection can be left partly
' updated.
Imports System.Math
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_CONEXION
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TRABAJADOR
Imports LORVAVEX.ESPIRIT.MOD_PERIODO
Imports LORVAVEX.ESPIRIT.MOD_CONCEPTOS
Imports LORVAVEX.ESPIRIT.MOD_FORMULAS
Imports LORVAVEX.ESPIRIT.MOD_ARCHIVOS_TEXTO
Imports LORVAVEX.ESPIRIT
Partial Public Class CLS_PELRELIA
    Implements I_FORMULARIO
#Region "PERCEPCIONES"

    ''' <summary>
    ''' Captured amounts prefer Cap2 over Cap1 when Cap2 is nonzero. When nothing is captured, Total
    ''' keeps whatever value it already had, and the month-end bonus for company 012 is added on top
    ''' of it.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS


                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If

                ' The bonus depends on characters 5 to 7 of the trimmed position key. For example,
                ' "ABCD610X" gives "610" and adds 150. If the key is shorter than five characters,
                ' Mid returns an empty string and no bonus applies. Each code falls into only one
                ' of the three groups, so at most one bonus is added.
                If mTRABAJADOR.ClaveCompania.Trim = "012" And mPERIODO.IsMesFin Then
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "605" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "615" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "623" Then
                        .Item("41A").Total += 100
                    End If

                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "610" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "628" Then
                        .Item("41A").Total += 150
                    End If

                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "612" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "613" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "616" Or _
                            Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "601" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "607" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "608" Then
                        .Item("41A").Total += 80
                    End If
                End If

                ' 53E is overwritten with the same amount, not added to, while PGR1 accumulates
                ' it.
                .Item("53E").Total = .Item("41A").Total
                .Item("PGR1").Total += .Item("41A").Total

                'EXENCIONES para 41A
                .Item("41A").Exento = 0
                ' Exento is forced to zero, so the whole 41A amount is taxable.
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured Cap1 wins. Otherwise, workers of company 005 in branch 005 get the captured Cap1 of
    ''' concept 40B, not its Total. Everyone else keeps the existing Total.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS


                If .Item("41B").Capturado Then
                    .Item("41B").Total = .Item("41B").Cap1
                ElseIf mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                    .Item("41B").Total = .Item("40B").Cap1

                End If

                ' The amount is added to PGR1 as fully taxable, whichever branch set it.
                .Item("PGR1").Total += .Item("41B").Total

                'EXENCIONES para 41B
                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured Cap1 is treated as a count multiplied by the daily salary, for example 2 × 350 =
    ''' 700. The result is also written into 40B as fully taxable. This replaces any 40B Total set
    ''' earlier, so 40B's final value depends on this function running after whatever else sets it.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS


                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total

                    'EXENCIONES
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

                ElseIf mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.CategoriaFactor = "S" And _
                    (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") And _
                    (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then

                    .Item("41C").Total = mTRABAJADOR.SueldoDiario

                    ' The day is cancelled if DAUS differs from DIASO or if DIASR is nonzero. For
                    ' example, DAUS 3 and DIASO 2 gives 1, so the result is 0, while DAUS 2, DIASO
                    ' 2 and DIASR 0 keeps the day. These concepts must already be calculated.
                    If (.Item("DAUS").Total - .Item("DIASO").Total) <> 0 Or .Item("DIASR").Total <> 0 Then
                        .Item("41C").Total = 0
                    End If

                    .Item("40B").Total = .Item("41C").Total
                    'EXENCIONES
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

                End If

                ' PGR1 receives 41C in every branch. When neither branch applies, this is the
                ' existing Total.
                .Item("PGR1").Total += .Item("41C").Total


                'EXENCIONES
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets the amount. Otherwise the existing Total is kept, added to PGR1
    ''' and treated as fully taxable.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                If .Item("41D").Capturado Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If

                .Item("PGR1").Total += .Item("41D").Total

                'EXENCIONES
                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same pattern as 41D: captured Cap1 or the existing Total, added to PGR1 with no
    ''' exemption.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                If .Item("41E").Capturado Then
                    .Item("41E").Total = .Item("41E").Cap1
                End If

                .Item("PGR1").Total += .Item("41E").Total

                'EXENCIONES
                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes the savings fund amount for concept 42, its exempt part (mirrored to EX42) and adds
    ''' the taxable remainder to PSGR. When MOD_CALCULO is "F", vacation days are left out, and the
    ''' concept is zeroed unless it is flagged IsFiniquito. For company 001 executives, the final 42
    ''' Total is also subtracted from concept 13.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)

        Try

            Dim mPERIODO_X As CLS_PERIODO = mPERIODO
            Dim mTRABAJADOR_X As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOS_X As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mANUALES_X As CLS_COLLECTION_CONCEPTOS = mANUALES

            '.-------------------------------------------------
            'SALDOS.
            Dim VAR_UMA_DIARIO As Double = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' The cap base and the exemption base are chosen separately. The cap base uses UMA
            ' when AplicaUma is "SI", and the exemption base uses UMA when Exento_UMA is True.
            ' Otherwise each falls back to SalarioMinimoDf.
            Dim VAR_UMA_DIARIO_EX As Double = IIf(mCONCEPTOS.Item("42").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            '.-------------------------------------------------

            '---------------------------------------------------------------------
            'VAR_BASE_ISR_ANUAL
            Dim VAR_DVAC As Double = mCONCEPTOS_X.Item("DVAC").Total
            ' In an "F" calculation, vacation days count toward neither the cap nor the
            ' contribution days.
            If MOD_CALCULO = "F" Then VAR_DVAC = 0

            ' The cap starts as 13% of ten 30-day months of the daily base, which equals 39 daily
            ' bases.
            Dim VAR_BASE_ISR_ANUAL As Double = VAR_UMA_DIARIO * 30 * 10 * 0.13
            ' The cap is converted to a per-day rate and scaled by the paid days. For example, a
            ' base of 100 gives 3900, which is 130 per day, and with DNOM 15 and the other day
            ' concepts at 0 the cap is 1950.
            VAR_BASE_ISR_ANUAL = ((VAR_BASE_ISR_ANUAL / 30) * (mCONCEPTOS_X.Item("DNOM").Total + VAR_DVAC + mCONCEPTOS_X.Item("SEPD").Total + mCONCEPTOS_X.Item("DPEND").Total + mCONCEPTOS_X.Item("DIASO").Total))
            '---------------------------------------------------------------------

            '-----------------------------------------------------------------------
            'EXENCIONES
            Dim VAR_EXENTO_UMA_ANUAL As Double = VAR_UMA_DIARIO_EX * 30 * 10 * 0.13
            ' The remaining annual exemption is the full amount minus the exemption already
            ' accumulated in EX42. For example, 3900 − 3000 = 900.
            VAR_EXENTO_UMA_ANUAL -= mANUALES_X.Item("EX42").AcumuladoMensual 'Exento_UMA
            ' If the accumulated exemption already exceeds the full amount, the remainder is
            ' clamped to 0 rather than going negative.
            VAR_EXENTO_UMA_ANUAL = IIf(VAR_EXENTO_UMA_ANUAL <= 0, 0, VAR_EXENTO_UMA_ANUAL)
            Dim Dias As Integer = mPERIODO_X.Dias
            '-----------------------------------------------------------------------

            Dim VAR_DAYS_FA As Double = 0
            Dim VAR_DIAS_2 As Double = 0
            Dim VAR_DIAS_3 As Double = 0

            Dim VAR_COTIZ As Double = 0
            Dim VAR_FondoAhorro_Porcentaje As Double = 0

            With mCONCEPTOS
                ' In the captured path, a nonzero Cap1 is the amount and all of it is exempt. The
                ' base cap and the remaining-exemption limit are not applied here.
                If .Item("42").Capturado Then

                    If .Item("42").Cap1 <> 0 Then
                        .Item("42").Total = .Item("42").Cap1
                        VAR_COTIZ = .Item("42").Total

                    Else
                        VAR_COTIZ = 0
                        mCONCEPTOS.Item("42").Total = VAR_COTIZ
                    End If

                    ' In an "F" run, a concept not flagged for finiquito has its captures and its
                    ' Capturado flag cleared. Any later pass over concept 42 therefore no longer
                    ' sees the capture.
                    If MOD_CALCULO = "F" And .Item("42").IsFiniquito = False Then
                        VAR_COTIZ = 0
                        mCONCEPTOS.Item("42").Cap1 = VAR_COTIZ
                        mCONCEPTOS.Item("42").Cap2 = VAR_COTIZ
                        mCONCEPTOS.Item("42").Cap3 = VAR_COTIZ
                        mCONCEPTOS.Item("42").Total = VAR_COTIZ
                        mCONCEPTOS.Item("42").Capturado = False
                    End If

                    mCONCEPTOS_X.Item("42").Exento = VAR_COTIZ
                Else

                    ' The parameter lists are matched with commas around the key, so they must
                    ' start and end with commas. For example, ",304,1022," matches 304 but not 30.
                    ' Leaving here skips everything below, so 42, EX42, PSGR and the concept-13
                    ' adjustment are untouched.
                    If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR_X.ClaveDepartamento.Trim & ",") Then Exit Function
                    If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR_X.ClavePuesto.Trim & ",") Then Exit Function


                    '**********************************************************************
                    'ANUAL
                    '(NOMINAL + VAC + PEN + DESD + INC + PRI1 + INF1 - DESA - PRI4 - SIN4 - FAL4 - INF4 + 30 - DIAS QUINCENA)

                    VAR_DAYS_FA = mCONCEPTOS_X.Item("DVIG").Total + VAR_DVAC + mCONCEPTOS_X.Item("SEPD").Total + mCONCEPTOS_X.Item("DPEND").Total

                    'QUINCENA
                    VAR_DIAS_2 = VAR_DVAC + mCONCEPTOS_X.Item("DIASC").Total + mCONCEPTOS_X.Item("DPEND").Total + mCONCEPTOS_X.Item("SEPD").Total
                    ' Absence days are DAUS minus DIASO. Contribution days are DVIG plus vacation,
                    ' DIASC, DPEND and SEPD, minus these absences. For example, 15 + 0 − (3 − 1) =
                    ' 13.
                    VAR_DIAS_3 = mCONCEPTOS_X.Item("DAUS").Total - mCONCEPTOS_X.Item("DIASO").Total

                    'Usando las variables, prepar
                    VAR_DAYS_FA = mCONCEPTOS_X.Item("DVIG").Total + VAR_DIAS_2 - VAR_DIAS_3
                    ' Heavy absences cannot produce a negative contribution.
                    If VAR_DAYS_FA <= 0 Then
                        VAR_DAYS_FA = 0
                    End If

                    ' A worker type starting with "S" uses the FondoAhorroSp rate, and any other
                    ' type uses FondoAhorroCp.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        VAR_FondoAhorro_Porcentaje = gPARAMS02.FondoAhorroSp
                    Else
                        VAR_FondoAhorro_Porcentaje = gPARAMS02.FondoAhorroCp
                    End If


                    'Usando las variables , preparar la ecuacion de FONDO DE AHORRO
                    VAR_COTIZ = (mTRABAJADOR_X.SueldoDiario * VAR_DAYS_FA) * VAR_FondoAhorro_Porcentaje
                    ' In this path Cap1 holds the computed day count, not an amount. For example,
                    ' 300 daily × 13 days × 0.05 gives a Total of 195.
                    .Item("42").Cap1 = VAR_DAYS_FA
                    .Item("42").Total = VAR_COTIZ

                    ' Applies the same finiquito zeroing as the captured path, after the computed
                    ' days were stored.
                    If MOD_CALCULO = "F" And .Item("42").IsFiniquito = False Then
                        VAR_COTIZ = 0
                        mCONCEPTOS.Item("42").Cap1 = VAR_COTIZ
                        mCONCEPTOS.Item("42").Cap2 = VAR_COTIZ
                        mCONCEPTOS.Item("42").Cap3 = VAR_COTIZ
                        mCONCEPTOS.Item("42").Total = VAR_COTIZ
                        mCONCEPTOS.Item("42").Capturado = False
                    End If
                    '**********************************************************************

                    '-----------------------------------------------------
                    'Exceto:30 UMAS ANUAL
                    If VAR_COTIZ > VAR_BASE_ISR_ANUAL Then
                        VAR_COTIZ = VAR_BASE_ISR_ANUAL
                    End If
                    '-----------------------------------------------------
                    'EXENTO-UDI ANUAL
                    If VAR_COTIZ > (VAR_EXENTO_UMA_ANUAL) Then
                        mCONCEPTOS_X.Item("42").Exento = VAR_EXENTO_UMA_ANUAL
                    Else
                        mCONCEPTOS_X.Item("42").Exento = VAR_COTIZ
                    End If
                End If

            End With
            ' This runs for both paths. In the captured path, VAR_COTIZ is the captured amount or
            ' 0.
            mCONCEPTOS_X.Item("42").Total = VAR_COTIZ
            mCONCEPTOS_X.Item("EX42").Total = mCONCEPTOS_X.Item("42").Exento
            ' Only the taxable part, Total minus EX42, accumulates into PSGR.
            mCONCEPTOS_X.Item("PSGR").Total += (mCONCEPTOS_X.Item("42").Total - mCONCEPTOS_X.Item("EX42").Total)

            ' Payroll type 6 clears concept 42 and EX42 after PSGR has already received its share.
            ' The concept-13 subtraction below then uses a Total of 0.
            If mPERIODO_X.TipoNomina = 6 Then
                mCONCEPTOS_X.Item("42").Total = 0
                mCONCEPTOS_X.Item("EX42").Total = 0
                mCONCEPTOS_X.Item("42").Exento = 0
                mCONCEPTOS_X.Item("42").Gravado = 0
            End If

            '-----------------------------------------
            If mTRABAJADOR_X.ClaveCompania.Trim = "001" Then
                ' Single quotes in the worker key are doubled so the key stays a valid literal in
                ' the DataTable.Select filter.
                Dim arrDATOS_ADICIONALES() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & Replace(mTRABAJADOR_X.Clave.Trim, "'", "''") & "'")
                Dim VAR_EJECUTIVA As Boolean = False

                If arrDATOS_ADICIONALES.Length > 0 Then
                    ' Only the first matching row is read. A DBNull flag counts as not executive.
                    VAR_EJECUTIVA = IIf(Not IsDBNull(arrDATOS_ADICIONALES(0).Item("COMP_EJECUTIVA")), arrDATOS_ADICIONALES(0).Item("COMP_EJECUTIVA"), False)
                End If

                ' For executives, concept 13 must already be calculated. When it is positive, the
                ' final 42 Total is deducted from it and the result is made fully taxable. It can
                ' go below zero if 42 exceeds it.
                If VAR_EJECUTIVA = True Then
                    If mCONCEPTOS.Item("13").Total > 0 Then
                        mCONCEPTOS.Item("13").Total -= mCONCEPTOS_X.Item("42").Total
                        mCONCEPTOS.Item("13").Exento = 0
                        mCONCEPTOS.Item("13").Gravado = mCONCEPTOS.Item("13").Total - mCONCEPTOS.Item("13").Exento
                    End If
                End If
            End If
            '.-----------------------------------------

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A capture uses the first nonzero of Cap1, Cap2 and Cap3, or 0 if all are zero. Exento and
    ''' Gravado are both set to 0 in every case, and no accumulator receives this concept.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("42A")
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
                End If
                .Exento = 0
                .Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets the amount, which is added to PGR1 as fully taxable. Concept 43 is
    ''' also written by p_43_LiquidacionFondoAhorroTrabajador, so the value added here depends on
    ''' which of the two ran first.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("43").Capturado Then
                    .Item("43").Total = .Item("43").Cap1
                End If

                .Item("PGR1").Total += .Item("43").Total

                'EXENCIONES
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region "DEDUCCIONES"

    ''' <summary>
    ''' A capture uses the first nonzero of Cap1 to Cap3. Without a capture, the 54 saldo is used
    ''' when it exists, and otherwise the existing Total is kept. The amount is mirrored to EX44 and
    ''' is fully exempt.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("44")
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
                ElseIf (mSALDOS.Item("54") IsNot Nothing) Then
                    .Total = mSALDOS.Item("54").Saldo
                End If
                mCONCEPTOS.Item("EX44").Total = .Total
                .Exento = .Total
                .Gravado = 0
            End With


        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Follows the same rules as p_44, using the 54A saldo and mirroring into EX44A.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("44A")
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
                ElseIf (mSALDOS.Item("54A") IsNot Nothing) Then
                    .Total = mSALDOS.Item("54A").Saldo
                End If
                mCONCEPTOS.Item("EX44A").Total = .Total
                .Exento = .Total
                .Gravado = 0
            End With


        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Without a capture, the amount is the annual accumulation of concept 54 minus half of concept
    ''' 71's Total. For example, 10000 − 2000 / 2 = 9000. Exento and Gravado are left as they were.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("43")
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
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same formula as the worker liquidation, also based on concept 54's annual
    ''' accumulation and half of concept 71.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("43A")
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
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured values are all zero, Total is left unchanged. Otherwise it sums 44, 44A and
    ''' 28, for example 5000 + 5000 + 1200 = 11200.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total

                End If
                ' The three source totals are cleared in both paths, so this must run after p_44
                ' and p_44A. A second computed call would yield 0. EX44 and EX44A are not cleared.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0

                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function
#End Region
End Class
