' Computes payroll concept amounts for one worker and one period. Each method reads the captured
' inputs of a concept (Capturado, Cap1 to Cap3), the worker's daily wage and the global gPARAMS02
' settings, then writes Total, Exento and Gravado on items of the shared mCONCEPTOS collection,
' along with companion EX items and the running taxable accumulators PGR2 and PSGR. Annual and
' monthly accumulators in mANUALES reduce each exemption by the amount already used. Day-count
' concepts such as DNOM, DVIG, DAUS and SEPD must already hold their totals before 40, 41 and 42
' run, and 44 and 44A must run before 44Z. Every method traps its own exceptions and shows them in
' a message box, which can leave items partly updated; none of them returns a value.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CLASES
Imports LORVAVEX.ESPIRIT.ACCESO_DATOS
Imports MINETRA.ESPIRIT.COMPONENTES
Imports LORVAVEX.ESPIRIT.NOMINAS.NEGOCIO.Reglas
Partial Public Class CLS_DISENOS
    Implements I_FORMULARIO
    ''' <summary>
    ''' Sets concept 30 from days times daily wage, or from a captured amount, and splits it into
    ''' exempt and taxable parts against a 30-day ceiling reduced by the exemption already used this
    ''' year.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) 'AGUINALDO (PRIMA VACACIONAL)
        Try

            ' SI EL CONCEPTO 30 FUE CAPTURADO MANUALMENTE...
            If mCONCEPTOS.Item("30").Capturado Then
                ' When the concept is captured, a nonzero Cap1 is read as a number of days and
                ' Cap2 as a direct amount. Cap1 takes priority, so if both are filled, Cap2 is
                ' ignored.
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    ' Worked example: Cap1 = 15 days and SueldoDiario = 200 give a Total of 3000.
                    mCONCEPTOS.Item("30").Total = (mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario)
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0.0
                End If
            Else
                ' PAGO NORMAL DEL CONCEPTO
                mCONCEPTOS.Item("30").Total = (mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario)
            End If
            ' CALCULAR LA EXENCION DEL CONCEPTO 30
            Dim mEXENTO_SD As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA, (gPARAMS02.UMA_Diario * 30), (gPARAMS02.SalarioMinimoDf * 30))
            'Se restan las exenciones acumuladas para sacar el resto de la exencion
            mEXENTO_SD = mEXENTO_SD - mANUALES.Item("EX30").AcumuladoAnual
            ' The remaining exemption is floored at zero so that an annual accumulator larger than
            ' the ceiling cannot make the exempt part negative. Example: 30 × 100 = 3000 minus an
            ' accumulated 1000 leaves 2000.
            mEXENTO_SD = IIf((mEXENTO_SD < 0), 0, mEXENTO_SD)
            If mEXENTO_SD = 0 Then mEXENTO_SD = 0
            ' Continuing the example, a Total of 3000 is above 2000, so EX30 = 2000, PGR2 grows by
            ' 1000, Exento = 2000 and Gravado = 1000.
            If mCONCEPTOS.Item("30").Total > mEXENTO_SD Then
                mCONCEPTOS.Item("EX30").Total = mEXENTO_SD
                ' PGR2 is added to rather than assigned, so it collects taxable amounts from
                ' several concepts. Running this method twice without resetting PGR2 adds the
                ' taxable part again.
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = mEXENTO_SD
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                ' Here the whole Total fits under the ceiling, so EX30 equals Total, PGR2 grows by
                ' zero and Gravado ends at zero.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Exempts concept 31 up to 15 days' worth of the daily reference value, minus the exemption
    ''' already used this year. It compares that ceiling against this period's amount plus the
    ''' amount accumulated earlier in the year.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' SI EL CONCEPTO 31 FUE CAPTURADO MANUALMENTE...
                If .Item("31").Capturado Then
                    ' Only the first nonzero captured field is used, checked in the order Cap1,
                    ' Cap2, Cap3. When the concept is not captured, Total keeps whatever value it
                    ' already had.
                    If .Item("31").Cap1 <> 0 Then
                        .Item("31").Total = .Item("31").Cap1
                    ElseIf .Item("31").Cap2 <> 0 Then
                        .Item("31").Total = .Item("31").Cap2
                    ElseIf .Item("31").Cap3 <> 0 Then
                        .Item("31").Total = .Item("31").Cap3
                    Else
                        .Item("31").Total = 0.0
                    End If
                End If
                ' A zero or negative Total skips the split entirely, so EX31, Exento and Gravado
                ' keep their earlier values and PGR2 is left unchanged.
                If .Item("31").Total > 0 Then
                    ' CALCULAR LA EXENCION DEL CONCEPTO 31
                    ' (15 UMA DIARIO)
                    Dim mEXENTO_UMA As Double = IIf(.Item("31").Exento_UMA, (gPARAMS02.UMA_Diario * 15), (gPARAMS02.SalarioMinimoDf * 15))
                    ' RESTAR LA EXENCION UTILIZADA ANTERIORMENTE...
                    mEXENTO_UMA -= mANUALES.Item("EX31").AcumuladoAnual
                    ' Negative remainders are clamped to zero. Once the yearly exemption is
                    ' exhausted, everything from here on becomes taxable.
                    mEXENTO_UMA = IIf((mEXENTO_UMA < 0), 0, mEXENTO_UMA)
                    ' TOTAL DEL CONCEPTO + ACUMULADO ANUAL PARA SABER SI SE PASA O NO DEL TOPE DE EXENCION
                    Dim mTOTAL_GRAVABLE As Double = (.Item("31").Total + mANUALES.Item("31").AcumuladoAnual)
                    ' Worked example: Total 2000 plus 500 accumulated gives 2500. With a ceiling
                    ' of 15 × 100 = 1500 and nothing used yet, EX31 = 1500, PGR2 grows by 1000 and
                    ' Gravado = 1000. The split covers the combined year amount, not only this
                    ' period.
                    If mTOTAL_GRAVABLE > mEXENTO_UMA Then
                        .Item("EX31").Total = mEXENTO_UMA
                        .Item("PGR2").Total += (mTOTAL_GRAVABLE - .Item("EX31").Total)
                        .Item("31").Exento = mEXENTO_UMA
                        .Item("31").Gravado = mTOTAL_GRAVABLE - .Item("31").Exento
                    Else
                        ' When the combined amount fits under the ceiling, all of it is exempt and
                        ' the taxable increment to PGR2 is zero.
                        .Item("EX31").Total = mTOTAL_GRAVABLE
                        .Item("PGR2").Total += (mTOTAL_GRAVABLE - .Item("EX31").Total)
                        .Item("31").Exento = mTOTAL_GRAVABLE
                        .Item("31").Gravado = mTOTAL_GRAVABLE - .Item("31").Exento
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 31A from the first nonzero captured field and treats it as fully taxable.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capturado is not checked here. If Cap1 to Cap3 are all zero, Total keeps its
                ' prior value and is still split below.
                If .Item("31A").Cap1 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap1
                ElseIf .Item("31A").Cap2 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap2
                ElseIf .Item("31A").Cap3 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap3
                End If
                ' No exemption applies, so Gravado always equals Total after this method.
                .Item("31A").Exento = 0.0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes concept 34A from Cap1 when it is captured and marks the whole amount as taxable.
    ''' </summary>
    Public Function p_34A_CANASTANAVIDENA2020(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' When 34A is not captured, the existing Total is kept and reclassified as fully
                ' taxable.
                If .Item("34A").Capturado Then
                    .Item("34A").Total = .Item("34A").Cap1
                End If
                .Item("34A").Exento = 0.0
                .Item("34A").Gravado = .Item("34A").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_34A_CANASTANAVIDENA2020 : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 40 either as a percentage of the period's wage-based pay or as a fixed
    ''' period amount prorated by worked days. The result is capped at the daily reference value
    ''' times the paid days, and all of it is taxable.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Const DIAS_MES = 30
            ' AplicaUma must be exactly "SI" to pick UMA_Diario. Any other text, including
            ' lowercase, falls back to SalarioMinimoDf.
            Dim mUMA As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mEXENTO_UMA As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' DIAS TS, INCAP STPS
            Dim mST As Double = mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIAST").Total + mCONCEPTOS.Item("DIASM").Total
            ' mST gathers the incapacity-related day counts, which are added to both the paid days
            ' and the worked days below.
            Dim mOT As Double = mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASO").Total + mCONCEPTOS.Item("DIASP").Total + mCONCEPTOS.Item("DIASR").Total + mCONCEPTOS.Item("DIASS").Total
            Dim DNOM As Double = mCONCEPTOS.Item("DNOM").Total + mST
            ' Worked example of the cap: a reference value of 100 with DNOM 13 and mST 2 gives
            ' TOPE = 100 × 15 = 1500.
            Dim TOPE As Double = mUMA * DNOM
            With mCONCEPTOS.Item("40")
                ' A captured Cap1 is taken as the final amount and bypasses both the formulas and
                ' the TOPE cap.
                If .Capturado Then
                    .Total = .Cap1
                Else
                    ' Trab_p_punt is matched as a comma-delimited list with the worker key wrapped
                    ' in commas. The list therefore needs leading and trailing commas for its
                    ' first and last keys to match. A match exits early and leaves Total, Exento,
                    ' Gravado and EX40 untouched.
                    If InStr(gPARAMS02.Trab_p_punt, "," & mTRABAJADOR.Clave.Trim & ",") Then Exit Function
                    Dim DIAS_LAB As Double
                    ' With PagoVigencia set to "NO", absence days (DAUS) reduce the worked days.
                    ' With any other value, absences are ignored.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' DIAS VIGENTES - DESCUENTO POR AUSENCIAS
                        DIAS_LAB = (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + mST - mCONCEPTOS.Item("DAUS").Total)
                    Else
                        ' DIAS VIGENTES - SIN DESCUENTOS
                        DIAS_LAB = (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + mST)
                    End If
                    Dim DIAS_PAGO As Double = 0
                    ' The first letter of the period category selects the length used to prorate
                    ' fixed amounts: Q gives 15 days and S gives 7. Any other letter leaves
                    ' DIAS_PAGO at 0, which the fixed-amount formulas below then divide by.
                    Select Case Mid(mPERIODO.Categoria, 1, 1)
                        Case "Q"
                            DIAS_PAGO = 15
                        Case "S"
                            DIAS_PAGO = 7
                    End Select
                    ' Base pay is daily wage times worked days plus the totals of concepts 21,
                    ' 02G, 02Q and 02R. Example: 200 × 15 = 3000 with no extras.
                    Dim mPAGO_SD As Double = (mTRABAJADOR.SueldoDiario * DIAS_LAB) + mCONCEPTOS.Item("21").Total + mCONCEPTOS.Item("02G").Total + mCONCEPTOS.Item("02Q").Total + mCONCEPTOS.Item("02R").Total
                    ' Category factor "C" uses the Cp and Cc parameters, and every other category
                    ' uses Sp and Sc. In both cases a positive percentage wins over a fixed
                    ' amount. If neither parameter is positive, Total keeps its prior value.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioPuntualidadCp > 0 Then
                            ' Example: 3000 × 0.10 gives 300, which is under a TOPE of 1500 and so
                            ' stays 300.
                            .Total = mPAGO_SD * gPARAMS02.PremioPuntualidadCp
                        ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                            ' Prorating example: a fixed 600 per fortnight with DIAS_PAGO 15 and
                            ' 12 worked days gives 600 / 15 × 12 = 480.
                            .Total = gPARAMS02.PremioPuntualidadCc / DIAS_PAGO * DIAS_LAB
                        End If
                    Else
                        If gPARAMS02.PremioPuntualidadSp > 0 Then
                            .Total = mPAGO_SD * gPARAMS02.PremioPuntualidadSp
                        ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                            .Total = gPARAMS02.PremioPuntualidadSc / DIAS_PAGO * DIAS_LAB
                        End If
                    End If
                    If .Total >= TOPE Then .Total = TOPE '(V2.2.4.16 ENERO 2020)
                End If
                ' Concept 40 carries no exemption, so EX40 is set to zero and Gravado equals
                ' Total.
                .Exento = 0.0
                .Gravado = .Total
                mCONCEPTOS.Item("EX40").Total = .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 41 the same way as concept 40, using the attendance parameters, the
    ''' Trab_p_asis exclusion list and the same TOPE cap.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Const DIAS_MES = 30
            Dim mUMA As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mEXENTO_UMA As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' DIAS TS, INCAP STPS
            Dim mST As Double = mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIAST").Total + mCONCEPTOS.Item("DIASM").Total
            Dim mOT As Double = mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASO").Total + mCONCEPTOS.Item("DIASP").Total + mCONCEPTOS.Item("DIASR").Total + mCONCEPTOS.Item("DIASS").Total
            Dim DNOM As Double = mCONCEPTOS.Item("DNOM").Total + mST
            Dim TOPE As Double = mUMA * DNOM
            With mCONCEPTOS.Item("41")
                If .Capturado Then
                    .Total = .Cap1
                Else
                    '________________________________________________________________
                    'REVISO SI NO ES EMP DE PROG GEO
                    If InStr(gPARAMS02.Trab_p_asis, "," & mTRABAJADOR.Clave.Trim & ",") Then Exit Function
                    '________________________________________________________________
                    Dim DIAS_LAB As Double
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' DIAS VIGENTES - DESCUENTO POR AUSENCIAS
                        DIAS_LAB = (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + mST - mCONCEPTOS.Item("DAUS").Total)
                    Else
                        ' DIAS VIGENTES - SIN DESCUENTOS
                        DIAS_LAB = (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + mST)
                    End If
                    Dim DIAS_PAGO As Double = 0
                    Select Case Mid(mPERIODO.Categoria, 1, 1)
                        Case "Q"
                            DIAS_PAGO = 15
                        Case "S"
                            DIAS_PAGO = 7
                    End Select
                    Dim mPAGO_SD As Double = (mTRABAJADOR.SueldoDiario * DIAS_LAB) + mCONCEPTOS.Item("21").Total + mCONCEPTOS.Item("02G").Total + mCONCEPTOS.Item("02Q").Total + mCONCEPTOS.Item("02R").Total
                    ' For category "C" the percentage (Cp) is tried before the fixed amount (Cc).
                    ' For other categories the order is reversed: the fixed Sc wins over the
                    ' percentage Sp whenever both are positive.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioAsistenciaCp > 0 Then
                            .Total = mPAGO_SD * gPARAMS02.PremioAsistenciaCp
                        ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaCc / DIAS_PAGO * DIAS_LAB
                        End If
                    Else
                        If gPARAMS02.PremioAsistenciaSc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaSc / DIAS_PAGO * DIAS_LAB
                        ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                            .Total = mPAGO_SD * gPARAMS02.PremioAsistenciaSp
                        End If
                    End If
                    ' Only calculated amounts are capped. A captured Cap1 keeps its full value.
                    If .Total >= TOPE Then .Total = TOPE '(V2.2.4.16 ENERO 2020)
                End If
                .Exento = 0.0
                .Gravado = .Total
                mCONCEPTOS.Item("EX41").Total = .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the savings-fund concept 42 as a percentage of wage-based pay for the days worked.
    ''' The amount is capped by a monthly ceiling prorated per day, and the exempt part is limited
    ''' by what remains of the monthly exemption. The taxable remainder is added to PSGR.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        Try
            'NUEVA FORMA DE CALCULAR FONDO DE AHORRO - FEB. 18,2013
            ' 1. EL 13% PAGARLO POR MES SOBRE 10 MESES
            ' 2. DIVIDIRLO DENTRO DE 30 PARA PAGARLO O TOMARLO POR DIA LABORADO
            Const DIAS_MES = 30
            ' TRAB and DIASO are local day counts used only for the recalculated DIAS_LAB below.
            ' MODO mirrors MOD_CALCULO.
            Dim TRAB As Double = 0
            Dim DIASO As Double = 0
            Dim MODO As String = MOD_CALCULO
            With mPERIODO
                With mTRABAJADOR
                    With mANUALES
                        ' Inside these nested With blocks, a bare .Item resolves against
                        ' mCONCEPTOS, the innermost target.
                        With mCONCEPTOS
                            ' mPORCING sets the cap base through AplicaUma = "SI", while
                            ' mEXENTO_UMA sets the exemption base through the Boolean Exento_UMA.
                            ' The two flags are independent and can select different references.
                            Dim mPORCING As Double = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim mEXENTO_UMA As Double = IIf(mCONCEPTOS.Item("42").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim mST As Double = mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIAST").Total + mCONCEPTOS.Item("DIASM").Total
                            Dim mNETO As Double = 0.0
                            Dim DVAC As Double = 0.0
                            Dim mTOPE_MENSUAL As Double = 0.0
                            Dim mEXENTO_MENSUAL As Double = 0.0
                            ' CALCULAR EL TOPE MENSUAL PARA ACUMULAR MES ANTERIOR + MES ACTUAL
                            DVAC = .Item("DVAC").Total
                            ' In mode "F", vacation days are excluded from both the monthly cap
                            ' and the worked days.
                            If MOD_CALCULO = "F" Then
                                DVAC = 0.0
                            End If
                            ' Worked example: with mPORCING = 100, the monthly ceiling is 100 × 30
                            ' × 10 × 0.13 = 3900. That is 130 per day, so 15 counted days give
                            ' mTOPE_MENSUAL = 1950.
                            mTOPE_MENSUAL = ((mPORCING * DIAS_MES) * 10 * 0.13)
                            mTOPE_MENSUAL = ((mTOPE_MENSUAL / 30) * (.Item("DNOM").Total + DVAC + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total))
                            mNETO = ((mEXENTO_UMA * DIAS_MES) * 10 * 0.13)
                            ' mNETO is the exemption still available this month: the full ceiling
                            ' minus the EX42 already accumulated in the month, clamped to zero.
                            mNETO -= mANUALES.Item("EX42").AcumuladoMensual
                            mNETO = IIf(mNETO <= 0, 0, mNETO)
                            ' CALCULAR EL FONDO TOTAL E IMPORTE EXENTO PARA EL MES ACTUAL...
                            Dim mFONDO_TOTAL As Double = 0.0
                            Dim DIASREAL As Integer
                            DIASREAL = mPERIODO.Dias
                            ' A captured Cap1 is used as the amount with no monthly cap. Only its
                            ' exempt part is limited to mNETO.
                            If .Item("42").Capturado Then
                                .Item("42").Total = .Item("42").Cap1
                                mFONDO_TOTAL = .Item("42").Total
                                If mFONDO_TOTAL > mNETO Then
                                    .Item("42").Exento = mNETO
                                Else
                                    .Item("42").Exento = mFONDO_TOTAL
                                End If
                                ' In mode "F", an item not flagged IsFiniquito is zeroed and its
                                ' capture flag cleared, so a later run takes the calculated path.
                                If MOD_CALCULO = "F" And .Item("42").IsFiniquito = False Then
                                    mFONDO_TOTAL = 0.0
                                    .Item("42").Exento = mFONDO_TOTAL
                                    .Item("42").Cap1 = mFONDO_TOTAL
                                    .Item("42").Cap2 = mFONDO_TOTAL
                                    .Item("42").Cap3 = mFONDO_TOTAL
                                    .Item("42").Total = mFONDO_TOTAL
                                    .Item("42").Capturado = False
                                End If
                            Else
                                ' Workers whose department or position key appears in the
                                ' comma-wrapped exclusion lists exit here, leaving 42, EX42 and
                                ' PSGR unchanged.
                                If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then Exit Function
                                If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then Exit Function
                                ' CALCULAR DIAS - ANTES
                                Dim DIAS_LAB As Double = .Item("DVIG").Total + DVAC + .Item("SEPD").Total + .Item("DPEND").Total + mST
                                ' The first DIAS_LAB value is overwritten below. The final count
                                ' adds vacation, DIASC, pending, SEPD and incapacity days to DVIG,
                                ' then subtracts absences net of DIASO days.
                                TRAB = DVAC + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total + mST
                                DIASO = .Item("DAUS").Total - .Item("DIASO").Total

                                ' CALCULAR DIAS - AHORA
                                DIAS_LAB = (.Item("DVIG").Total + TRAB) - DIASO
                                ' Negative day counts are floored so that the fund amount can
                                ' never turn negative through the days factor.
                                If DIAS_LAB <= 0 Then DIAS_LAB = 0
                                '-------------------------------------------------------------------------------
                                ' RQ2379-SE MODIFICA CALCULOS DE BONO POR DISEÑO Y FONDO DE AHORRO
                                ' 01/04/2021
                                '-------------------------------------------------------------------------------
                                Dim CPTE_PORCENTAJE As Double
                                ' A worker type starting with "S" uses FondoAhorroSp, and every
                                ' other type uses FondoAhorroCp.
                                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                    CPTE_PORCENTAJE = gPARAMS02.FondoAhorroSp
                                Else
                                    CPTE_PORCENTAJE = gPARAMS02.FondoAhorroCp
                                End If
                                ' Worked example: (300 × 15 + 0 + 0) × 0.13 = 585, below the
                                ' prorated cap of 1950, so the fund is 585. With nothing used yet,
                                ' mNETO is 3900 and all 585 is exempt.
                                mFONDO_TOTAL = (((mTRABAJADOR.SueldoDiario * DIAS_LAB) + mCONCEPTOS.Item("21").Total + mCONCEPTOS.Item("02R").Total) * CPTE_PORCENTAJE)
                                '-------------------------------------------------------------------------------
                                .Item("42").Cap1 = DIAS_LAB
                                '-------------------------------------------------------------------------------
                                If MOD_CALCULO = "F" And .Item("42").IsFiniquito = False Then
                                    mFONDO_TOTAL = 0.0
                                    .Item("42").Cap1 = mFONDO_TOTAL
                                    .Item("42").Cap2 = mFONDO_TOTAL
                                    .Item("42").Cap3 = mFONDO_TOTAL
                                    .Item("42").Total = mFONDO_TOTAL
                                    .Item("42").Capturado = False
                                End If
                                ' The cap is applied after the finiquito zeroing, so a zeroed fund
                                ' stays at zero and its exempt part becomes zero as well.
                                If mFONDO_TOTAL > mTOPE_MENSUAL Then mFONDO_TOTAL = mTOPE_MENSUAL

                                If mFONDO_TOTAL > mNETO Then
                                    .Item("42").Exento = mNETO
                                Else
                                    .Item("42").Exento = mFONDO_TOTAL
                                End If
                            End If
                            ' Total is assigned here for both paths, which also overwrites the
                            ' zeroed Total in the captured finiquito case with the now-zero
                            ' mFONDO_TOTAL.
                            .Item("42").Total = mFONDO_TOTAL
                            .Item("EX42").Total = .Item("42").Exento
                            ' PSGR is accumulated with +=, adding only the taxable difference
                            ' between the concept and its exemption.
                            mCONCEPTOS.Item("PSGR").Total += (.Item("42").Total - .Item("EX42").Total)


                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 44 from a captured amount or, otherwise, from the balance of saldo "54", with
    ''' no exempt or taxable split.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")
                ' Captured fields are checked in the order Cap1, Cap2, Cap3. If all are zero,
                ' Total is reset to zero.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    ' AQUI TOMAR EL TOTAL - ACUMULADO...YA SE CALCULA EN LA SECCION DE SALDOS
                    If mSALDOS.Item("54") IsNot Nothing Then
                        ' If saldo "54" is missing, Total keeps its prior value.
                        .Total = mSALDOS.Item("54").Saldo
                    End If
                End If
                ' Both Exento and Gravado are zeroed, so this concept feeds neither the exempt nor
                ' the taxable amounts.
                .Exento = 0.0
                .Gravado = 0.0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Mirrors concept 44 for concept 44A, drawing from saldo "54A" when nothing is captured.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                        .Total = 0.0
                    End If
                Else
                    ' AQUI TOMAR EL TOTAL - ACUMULADO...YA SE CALCULA EN LA SECCION DE SALDOS
                    If mSALDOS.Item("54A") IsNot Nothing Then
                        ' A missing "54A" balance leaves the existing Total in place.
                        .Total = mSALDOS.Item("54A").Saldo
                    End If
                End If
                .Exento = 0.0
                .Gravado = 0.0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Consolidates concepts 44, 44A and 28 into 44Z, or takes a captured amount, and then zeroes
    ''' the three source totals.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("44Z").Capturado Then
                    ' If every captured field is zero, 44Z keeps its prior Total, although the
                    ' source concepts are still cleared below.
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' The sum reads whatever 44, 44A and 28 hold at this moment, so p_44 and p_44A
                    ' must have run first for current balances. Example: 1200 + 1200 + 300 gives
                    ' 1500 + 1200 = 2700.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                ' The sources are cleared in both branches, so their amounts appear only once,
                ' under 44Z. Running this method a second time without captures would recompute
                ' 44Z as zero.
                .Item("44").Total = 0.0
                .Item("44A").Total = 0.0
                .Item("28").Total = 0.0
                .Item("44Z").Exento = 0.0
                .Item("44Z").Gravado = 0.0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function
End Class
