' Computes a set of payroll perception concepts for one worker and period by reading and writing
' entries of a shared concept collection keyed by code. Each routine takes the captured inputs of
' its concept (Capturado, Cap1 to Cap3) or, when nothing was captured, derives an amount from
' worker data, global parameters or other concepts, then sets Total, Exento and Gravado. Several
' routines feed running sums in PGR1 or PSGR, and some read or overwrite other concepts (41C
' writes 40B, 44Z gathers and then clears 44, 44A and 28), so the caller's call order decides the
' results. Errors are shown in a message box and not rethrown, so writes made before the failure
' stay in the collection.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports MINETRA_BASE_DATOS
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_CRYSTAL_NORVALIX_032
    Implements I_FORMULARIO

#Region "Percepciones Variables"


    ''' <summary>
    ''' Sets concept 41A from captured values, adds fixed month-end amounts for certain positions in
    ''' company "012", copies the result to 53E and adds it to PGR1. Exento is always zero, so the
    ''' whole amount is taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                ' A nonzero Cap2 takes precedence over Cap1. When nothing is captured, Total keeps
                ' the value it already had, and any bonus below is added on top of it.
                If .Item("41A").Capturado = True Then
                    If .Item("41A").Cap2 <> 0.0# Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If

                ' The bonus applies only when the period is flagged as month end. Each suffix list
                ' is disjoint from the others, so at most one amount is added.
                If mTRABAJADOR.ClaveCompania.Trim = "012" And mPERIODO.IsMesFin Then
                    ' Mid takes the three characters starting at position 5 of the trimmed
                    ' position key. For example, "ABCD610X" yields "610", which adds 150 on the
                    ' next line.
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "605" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "615" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "623" Then .Item("41A").Total += 100.0
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "610" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "628" Then .Item("41A").Total += 150.0
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "612" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "613" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "616" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "601" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "607" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "608" Then .Item("41A").Total += 80.0
                End If

                ' PGR1 is incremented rather than assigned, so running this routine twice in one
                ' pass adds 41A twice.
                .Item("53E").Total = .Item("41A").Total
                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0.0#
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            ' The exception is reported and swallowed. Assignments made before the failing line
            ' are not rolled back.
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets concept 41B from its captured Cap1 or, for company "005" branch "005", from the Cap1
    ''' captured on 40B. It then adds the result to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41B").Capturado = True Then
                    .Item("41B").Total = .Item("41B").Cap1
                ElseIf mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                    .Item("41B").Total = .Item("40B").Cap1
                End If

                .Item("PGR1").Total += .Item("41B").Total
                .Item("41B").Exento = 0.0#
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 41C as a multiple of the daily salary and mirrors the same amount into 40B.
    ''' Both concepts are marked fully taxable, and 41C is added to PGR1.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41C").Capturado = True Then
                    ' Cap1 multiplies the daily salary. For example, Cap1 = 2 and SueldoDiario =
                    ' 400 give 800.
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0.0#
                    .Item("40B").Gravado = -.Item("40B").Exento + .Item("40B").Total
                ElseIf mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.CategoriaFactor = "S" And (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") And (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then
                    .Item("41C").Total = mTRABAJADOR.SueldoDiario
                    ' The day's salary is forfeited whenever DAUS differs from DIASO or DIASR is
                    ' nonzero. For example, DAUS = 1, DIASO = 1 and DIASR = 0 keep the payment.
                    If .Item("DAUS").Total - .Item("DIASO").Total <> 0.0# Or .Item("DIASR").Total <> 0.0# Then
                        .Item("41C").Total = 0.0#
                    End If

                    ' 40B is overwritten only in these two branches. When neither applies, 40B
                    ' keeps whatever it held before.
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0.0#
                    .Item("40B").Gravado = -.Item("40B").Exento + .Item("40B").Total
                End If

                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0.0#
                .Item("41C").Gravado = -.Item("41C").Exento + .Item("41C").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes concept 41D from Cap1 when captured; otherwise Total keeps its prior value. It then
    ''' adds the amount to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41D").Capturado = True Then .Item("41D").Total = .Item("41D").Cap1

                .Item("PGR1").Total += .Item("41D").Total
                .Item("41D").Exento = 0.0#
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same pattern as 41D for concept 41E: captured Cap1 or prior Total, accumulated into PGR1 and
    ''' fully taxable.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41E").Capturado = True Then
                    .Item("41E").Total = .Item("41E").Cap1
                End If

                .Item("PGR1").Total += .Item("41E").Total
                .Item("41E").Exento = 0.0#
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Percepciones"

    ''' <summary>
    ''' Computes the savings fund concept 42, its exempt part EX42, and the taxable remainder added
    ''' to PSGR. MOD_CALCULO "F" marks a settlement-style calculation: it drops vacation days and
    ''' zeroes the concept unless 42 is flagged IsFiniquito.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        Dim Aguinaldo_UMA As Double
        Dim Aguinaldo_Exento As Double
        Dim DiasBase As Double
        Dim Vacaciones As Double
        Dim limite_tope_Exento As Double
        Dim tot_fa, tot_dias_cobrados As Double
        Dim DiasBaseEmpresa As Double
        Dim DIAS_PAGO As Double = 0
        Dim DIAS_PAGO_EMPRESA As Double = 0

        Dim mFACTOR As Double

        Try
            ' Inside the three nested With blocks, a bare .Item resolves against the innermost
            ' block, mCONCEPTOS.
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        ' Selects the daily base used for the cap: UMA_Diario when AplicaUma is
                        ' "SI", otherwise SalarioMinimoDf.
                        Aguinaldo_UMA = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Exento_UMA is used directly as the IIf condition to choose the base for
                        ' the exempt limit.
                        Aguinaldo_Exento = IIf(mCONCEPTOS("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Vacaciones = .Item("DVAC").Total


                        If MOD_CALCULO = "F" Then
                            Vacaciones = 0.0#
                        End If

                        ' The monthly cap is base × 30 × 10 × 0.13, prorated by days worked. With
                        ' a base of 100, the month gives 3900, which is 130 per day, so 15 days
                        ' cap the fund at 1950.
                        DiasBase = (Aguinaldo_UMA * 30.0# * 10.0#) * 0.13
                        DiasBase = (DiasBase / 30.0#) * (.Item("DNOM").Total + Vacaciones + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)

                        ' Same monthly figure on the exempt base. Below, it is reduced by what
                        ' EX42 has already accumulated and floored at zero, so once the yearly
                        ' exemption is used up, later months get no exempt part.
                        limite_tope_Exento = Aguinaldo_Exento * 30.0# * 10.0# * 0.13
                        'Se agrega para validar si supero el limite anual de UMAs y se toma en cuenta para que ya no se les aplique en meses posteriores
                        limite_tope_Exento = limite_tope_Exento - mANUALES.Item("EX42").AcumuladoMensual
                        limite_tope_Exento = IIf(limite_tope_Exento <= 0.0#, 0, limite_tope_Exento)

                        mFACTOR = mPERIODO.Dias

                        ' Captured path: the amount is Cap1 or zero. It is neither prorated nor
                        ' capped by DiasBase.
                        If mCONCEPTOS.Item("42").Capturado = True Then
                            If mCONCEPTOS.Item("42").Cap1 <> 0.0# Then
                                mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                                tot_fa = mCONCEPTOS.Item("42").Total
                            Else
                                tot_fa = 0.0#
                                mCONCEPTOS.Item("42").Total = tot_fa
                            End If

                            ' In "F" mode, a concept not flagged IsFiniquito is wiped, including
                            ' its captures, and marked as not captured.
                            If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                tot_fa = 0.0#
                                mCONCEPTOS.Item("42").Cap1 = tot_fa
                                mCONCEPTOS.Item("42").Cap2 = tot_fa
                                mCONCEPTOS.Item("42").Cap3 = tot_fa

                                mCONCEPTOS.Item("42").Total = tot_fa
                                mCONCEPTOS.Item("42").Capturado = False
                            End If

                            ' On the captured path the whole amount is exempt, without comparison
                            ' to limite_tope_Exento.
                            .Item("42").Exento = tot_fa
                        Else

                            ' The lookup wraps the key in commas, so the parameter lists must be
                            ' comma-delimited with leading and trailing commas, e.g. ",101,304,".
                            ' Exiting here leaves 42, EX42 and PSGR untouched.
                            If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function

                            If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function

                            DiasBaseEmpresa = .Item("DVIG").Total + Vacaciones + .Item("SEPD").Total + .Item("DPEND").Total

                            ' Paid days beyond the regular ones: vacations, DIASC, DPEND and SEPD.
                            DIAS_PAGO = Vacaciones + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total
                            tot_dias_cobrados = .Item("DAUS").Total - .Item("DIASO").Total

                            ' For example, DVIG 15 plus 0 paid extra days minus (DAUS 2 − DIASO 0)
                            ' gives 13 days. A negative result is clamped to zero.
                            DiasBaseEmpresa = .Item("DVIG").Total + DIAS_PAGO - tot_dias_cobrados
                            If DiasBaseEmpresa <= 0.0# Then DiasBaseEmpresa = 0.0#

                            Dim porcentaje_fondo As Double
                            ' Only the first character of the worker type chooses the rate: "S"
                            ' selects FondoAhorroSp, and anything else selects FondoAhorroCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                porcentaje_fondo = gPARAMS02.FondoAhorroSp
                            Else
                                porcentaje_fondo = gPARAMS02.FondoAhorroCp
                            End If


                            ' For example, 500 daily × 13 days × 0.13 gives 845.
                            tot_fa = mTRABAJADOR.SueldoDiario * DiasBaseEmpresa * porcentaje_fondo

                            ' Cap1 is reused to store the computed day count rather than a
                            ' captured value.
                            .Item("42").Cap1 = DiasBaseEmpresa

                            .Item("42").Total = tot_fa


                            If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                tot_fa = 0.0#
                                mCONCEPTOS.Item("42").Cap1 = tot_fa
                                mCONCEPTOS.Item("42").Cap2 = tot_fa
                                mCONCEPTOS.Item("42").Cap3 = tot_fa

                                mCONCEPTOS.Item("42").Total = tot_fa
                                mCONCEPTOS.Item("42").Capturado = False
                            End If

                            ' The fund is capped at the prorated DiasBase. Continuing the
                            ' examples, 845 against a cap of 1950 stays 845.
                            If tot_fa > DiasBase Then
                                tot_fa = DiasBase
                            End If


                            ' The exempt part is the smaller of the capped amount and the
                            ' remaining yearly limit. The rest becomes taxable through PSGR below.
                            If tot_fa > limite_tope_Exento Then
                                .Item("42").Exento = limite_tope_Exento
                            Else
                                .Item("42").Exento = tot_fa
                            End If

                        End If


                        ' This replaces the uncapped Total set earlier, so 42 ends up holding the
                        ' capped amount. Gravado of 42 is not set outside payroll type 6.
                        .Item("42").Total = tot_fa
                        .Item("EX42").Total = .Item("42").Exento
                        ' Only the taxable difference reaches PSGR. 42 is not added to PGR1.
                        .Item("PSGR").Total += .Item("42").Total - .Item("EX42").Total
                        ' Payroll type 6 pays no savings fund, so the taxable part added to
                        ' PSGR is taken back out with the fund it clears.
                        If mPERIODO.TipoNomina = 6 Then
                            .Item("PSGR").Total -= .Item("42").Total - .Item("EX42").Total
                            .Item("42").Total = 0.0#
                            .Item("EX42").Total = 0.0#
                            .Item("42").Exento = 0.0#
                            .Item("42").Gravado = 0.0#
                        End If

                        If mTRABAJADOR.ClaveCompania.Trim = "001" Then
                            ' Single quotes in the worker key are doubled so that the
                            ' DataTable.Select filter expression stays well formed.
                            Dim row() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                            Dim RECIBE_COMPETENCIA As Boolean = False
                            If row.Length > 0 Then
                                ' A DBNull in COMP_EJECUTIVA is read as False, and a missing row
                                ' also leaves False.
                                RECIBE_COMPETENCIA = IIf(IsDBNull(row(0)("COMP_EJECUTIVA")) = False, row(0)("COMP_EJECUTIVA"), False)
                            End If


                            ' For these workers, the fund amount is deducted from a positive
                            ' concept 13, and the remainder of 13 is marked fully taxable.
                            If RECIBE_COMPETENCIA = True Then
                                If .Item("13").Total > 0.0# Then
                                    .Item("13").Total -= .Item("42").Total
                                    .Item("13").Exento = 0.0#
                                    .Item("13").Gravado = -.Item("13").Exento + .Item("13").Total
                                End If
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
    ''' Se graba el interes generado del Fondo de ahorro, no requiere procesos solo se captura
    ''' como en el caso de Infonavit 
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Loads the captured savings fund interest into 42A. When nothing is captured, Total stays
        ' as it was. Exento and Gravado are always zeroed, and 42A is not added to PGR1 or PSGR.
        Try
            With mCONCEPTOS.Item("42A")
                ' The first nonzero of Cap1, Cap2 and Cap3 wins. For example, Cap1 = 0, Cap2 = 250
                ' and Cap3 = 90 give 250; all three zero give 0.
                If .Capturado = True Then
                    If .Cap1 <> 0.0# Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0.0# Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0# Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0#
                    End If

                End If
                .Exento = 0.0#
                .Gravado = 0.0#
            End With

        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 43 from Cap1 when captured and adds it to PGR1 as fully taxable.
    ''' p_43_LiquidacionFondoAhorroTrabajador also writes concept 43.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("43").Capturado = True Then
                    .Item("43").Total = .Item("43").Cap1
                End If

                ' PGR1 is accumulated even when 43 was not captured, using whatever Total it
                ' already held.
                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0.0#
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' SE toma en cuenta la devolucion como concepto ya que el numero humano puede capturar datos para descuentos especiales
    ''' pero tambien para regularizar cuandos e reinscribe un trabajador al fondo de ahorro se sr dan de baja todos los saldos 
    ''' de intereres prestamo y devolcion (este ultimo solo una vez y se deben dar de alta, para ello se requiere el concepto)
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Sets concept 44 from the first nonzero captured value or, when not captured, from the
        ' balance of saldo 54 if that balance exists. Otherwise Total is left as it was.
        Try
            With mCONCEPTOS.Item("44")
                If .Capturado Then
                    If .Cap1 <> 0.0# Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0.0# Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0# Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0#
                    End If

                ElseIf mSALDOS.Item("54") IsNot Nothing Then
                    .Total = mSALDOS.Item("54").Saldo
                End If
                .Exento = 0.0#
                .Gravado = 0.0#
            End With
        Catch ex As Exception

            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' SE toma en cuenta la devolucion como concepto ya que el numero humano puede capturar datos para descuentos especiales
    ''' pero tambien para regularizar cuandos e reinscribe un trabajador al fondo de ahorro se sr dan de baja todos los saldos 
    ''' de intereres prestamo y devolcion (este ultimo solo una vez y se deben dar de alta, para ello se requiere el concepto)
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Mirror of p_44_DevolucionFondoAhorroTrabajador for concept 44A, taking the balance of
        ' saldo 54A.
        Try
            With mCONCEPTOS.Item("44A")
                If .Capturado Then
                    If .Cap1 <> 0.0# Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0.0# Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0# Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0#
                    End If

                ElseIf mSALDOS.Item("54A") IsNot Nothing Then
                    .Total = mSALDOS.Item("54A").Saldo
                End If
                .Exento = 0.0#
                .Gravado = 0.0#
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept 43 from the first nonzero capture or, when not captured, from 54's yearly
    ''' accumulation minus half of 71. Exento and Gravado are not touched here.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("43")
                If .Capturado = True Then
                    If .Cap1 <> 0.0# Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0.0# Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0# Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0#
                    End If

                Else
                    ' Division binds before subtraction. For example, 10000 − 3000 / 2 gives 8500,
                    ' not 3500.
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept 43A the same way as p_43_LiquidacionFondoAhorroTrabajador, using the first
    ''' nonzero capture or a derived amount.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("43A")
                If .Capturado = True Then
                    If .Cap1 <> 0.0# Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0.0# Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0# Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0#
                    End If

                Else
                    ' The worker settlement's formula, on the company's 54A and 71.
                    .Total = mCONCEPTOS.Item("54A").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Combines 44, 44A and 28 into 44Z and then clears those three totals. It must therefore run
    ''' after the routines that fill them, and a second run would find them at zero.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("44Z").Capturado = True Then
                    If .Item("44Z").Cap1 <> 0.0# Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0.0# Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0.0# Then
                        ' Unlike the other capture routines, when all three captures are zero,
                        ' Total here keeps its previous value instead of becoming zero.
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' For example, 44 = 1200, 44A = 1200 and 28 = 150 give 2550.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If

                ' The sources are cleared on both paths, including when 44Z was captured, so their
                ' amounts are not also paid separately.
                .Item("44").Total = 0.0#
                .Item("44A").Total = 0.0#
                .Item("28").Total = 0.0#

                .Item("44Z").Exento = 0.0#
                .Item("44Z").Gravado = 0.0#
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
