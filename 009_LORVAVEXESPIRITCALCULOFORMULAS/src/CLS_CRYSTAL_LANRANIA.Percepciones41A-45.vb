' Calculates payroll perception concepts for one worker and period. Each method reads and writes
' entries of the concept collection by string code, setting Total and, in most cases, Exento and
' Gravado. A captured entry (Capturado with Cap1 to Cap3) takes precedence over the computed
' amount. Several methods add their taxable part to the shared accumulators PGR1 or PSGR, so each
' should run once per calculation. Some read concepts that must already be filled (DVIG, DAUS,
' DIASO, 40B, 44, 44A, 28), and 44Z zeroes 44, 44A and 28, so it must run after them.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_CRYSTAL_LANRANIA
    Implements I_FORMULARIO

#Region "Percepciones"


    'PREMIO DE PUNTUALIDAD
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Any exception is shown in a message box and swallowed, so concepts written before the
        ' failure keep their partial values.
        Try
            With mCONCEPTOS
                If .Item("41A").Capturado Then
                    ' A nonzero Cap2 overrides Cap1. When the entry is not captured, Total keeps
                    ' whatever value it already had, and that value still flows to 53E and PGR1
                    ' below.
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If
                ' 53E is overwritten, not accumulated, so it always equals the current 41A total.
                .Item("53E").Total = .Item("41A").Total
                ' PGR1 is a running sum shared by several premiums, so running this method twice
                ' adds 41A twice.
                .Item("PGR1").Total += .Item("41A").Total
                ' The premium is fully taxable: with Exento at 0, Gravado always equals Total.
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch exp As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & exp.Message)
        End Try
    End Function
    'PREMIO DE ASISTENCIA
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' A captured value uses Cap1 only, with no fallback to Cap2.
                If .Item("41B").Capturado Then
                    .Item("41B").Total = .Item("41B").Cap1
                ElseIf (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005") Then
                    .Item("41B").Total = .Item("40B").Cap1
                End If
                .Item("PGR1").Total += .Item("41B").Total
                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
            End With
        Catch exp As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & exp.Message)
        End Try
    End Function
    'PREMIO DE PUNTUALIDAD
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41C").Capturado Then
                    ' The captured Cap1 is a number of days multiplied by the daily salary; for
                    ' example, Cap1 2 with SueldoDiario 300 gives 600.
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    ' 40B is set to the same amount and is fully taxable, but unlike 41C it is not
                    ' added to PGR1.
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0.0#
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                ElseIf (mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.CategoriaFactor = "S" And (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") And (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022")) Then
                    .Item("41C").Total = mTRABAJADOR.SueldoDiario
                    ' Any net absence (DAUS minus DIASO not zero) or any DIASR value forfeits the
                    ' whole day's salary. For example, DAUS 1 and DIASO 1 give 0, so the premium
                    ' stays as long as DIASR is 0.
                    If (.Item("DAUS").Total - .Item("DIASO").Total <> 0) Or (.Item("DIASR").Total <> 0) Then
                        .Item("41C").Total = 0.0#
                    End If
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0.0#
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If
                ' PGR1 receives the 41C amount whichever branch ran, including the unchanged Total
                ' when neither branch applied.
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0.0#
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch exp As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & exp.Message)
        End Try
    End Function
    'PREMIO DE PRODUCTIVIDAD
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Same pattern as 41A without the Cap2 override: captured Cap1 becomes Total, it
                ' is fully taxable, and it is added to PGR1.
                If .Item("41D").Capturado Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If
                .Item("PGR1").Total += .Item("41D").Total
                .Item("41D").Exento = 0.0#
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
            End With
        Catch exp As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & exp.Message)
        End Try
    End Function
    'PREMIO DE PRODUCTIVIDAD VENTAS
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Same fully taxable pattern, added to the shared PGR1 accumulator.
                If .Item("41E").Capturado Then
                    .Item("41E").Total = .Item("41E").Cap1
                End If
                .Item("PGR1").Total += .Item("41E").Total
                .Item("41E").Exento = 0.0#
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
            End With
        Catch exp As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & exp.Message)
        End Try
    End Function

#End Region

#Region "Otras Percepciones"
    'FONDO DE AHORRO
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, MOD_CALCULO As String)
        ' Computes the savings-fund contribution (concept 42). It derives a prorated ceiling and a
        ' remaining monthly exempt limit, then takes either the captured amount or salary times
        ' days times a percentage. It writes the exempt part to 42 and EX42, adds the taxable
        ' remainder to PSGR, and finally applies the payroll-type and executive adjustments.
        ' MOD_CALCULO "F" switches to settlement behaviour.
        Dim mTRABAJADOR1, mTRABAJADOR2 As CLS_TRABAJADORc
        Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODO1 As CLS_PERIODO
        Dim mANUALES1 As CLS_COLLECTION_CONCEPTOS
        Dim VAR_VIGENTES, VAR_AUSENTES, GRAVADO, VAR_PROMEDIO, EXENTO, PROPORCION, PoVaPr, FALTAS, DIAS_MES, EXENTO_UMA, DIAS_VACACIONES As Double
        Dim SUELDO_BASE_COTIZACION As Double = 0
        Dim TOTAL_DIAS_REALES As Double = 0
        Dim DIAS_AJUSTE_REALES As Double = 0
        Dim valor_uma As Double
        Dim exento_ As Double
        Try
            mPERIODO1 = mPERIODO
            mTRABAJADOR1 = mTRABAJADOR
            mCONCEPTOS1 = mCONCEPTOS
            mANUALES1 = mANUALES
            'si aplica uma, calculamos con la uma
            valor_uma = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            exento_ = IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            'Determinamos el Sueldo Promedio en base a Vales y Vacaciones
            DIAS_VACACIONES = mCONCEPTOS1.Item("DVAC").Total

            ' In "F" mode vacation days are left out of the ceiling's day count and of the days
            ' used for the computed amount.
            If MOD_CALCULO = "F" Then DIAS_VACACIONES = 0
            'determinamos el gravado ('10')
            GRAVADO = valor_uma * 30 * 10 * 0.13 'FACTOR DE IMSS FIJO PARA CALCULO
            ' The ceiling is prorated over paid days (DNOM, vacation, SEPD, DPEND and DIASO) out
            ' of 30. For example, 3900/30*15 gives 1950.
            GRAVADO = GRAVADO / 30 * (mCONCEPTOS1.Item("DNOM").Total + DIAS_VACACIONES + mCONCEPTOS1.Item("SEPD").Total + mCONCEPTOS1.Item("DPEND").Total + mCONCEPTOS1.Item("DIASO").Total)
            'determinamos el exento ('UMA')
            EXENTO = ((exento_ * 30) * 10 * 0.13)
            ' The month-to-date exempt already accumulated on EX42 is subtracted, and the next
            ' line floors the result at 0. For example, 3900 minus 2000 leaves 1900, while 3900
            ' minus 4000 leaves 0.
            EXENTO = EXENTO - mANUALES1.Item("EX42").AcumuladoMensual
            EXENTO = IIf(EXENTO <= 0, 0, EXENTO)

            DIAS_MES = mPERIODO1.Dias

            'FONDO DE AHORRO CALCULADO 
            If mCONCEPTOS.Item("42").Capturado Then
                ' A captured nonzero Cap1 is the amount, and a zero Cap1 yields 0. Cap2 and Cap3
                ' are ignored here.
                If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                    mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                    PoVaPr = mCONCEPTOS.Item("42").Total
                Else
                    PoVaPr = 0
                    mCONCEPTOS.Item("42").Total = PoVaPr
                End If
                ' In settlement mode, a concept not flagged IsFiniquito is wiped: all captures
                ' cleared and Capturado turned off, so the next calculation treats it as not
                ' captured.
                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = 0 Then
                    PoVaPr = 0
                    mCONCEPTOS.Item("42").Cap1 = PoVaPr
                    mCONCEPTOS.Item("42").Cap2 = PoVaPr
                    mCONCEPTOS.Item("42").Cap3 = PoVaPr
                    mCONCEPTOS.Item("42").Total = PoVaPr
                    mCONCEPTOS.Item("42").Capturado = False
                End If
                ' A captured amount is treated as entirely exempt and is not limited by GRAVADO or
                ' EXENTO, so it adds nothing to PSGR.
                mCONCEPTOS1.Item("42").Exento = PoVaPr
            Else
                ' Matching uses a comma-wrapped key, so the parameter lists need leading and
                ' trailing commas for their first and last entries to match; for example,
                ' ",304,1022," matches department 304. Exiting here leaves 42, EX42 and PSGR
                ' untouched.
                If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR1.ClaveDepartamento.Trim & ",") Then Exit Function
                If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR1.ClavePuesto.Trim & ",") Then Exit Function

                VAR_VIGENTES = mCONCEPTOS1.Item("DVIG").Total + DIAS_VACACIONES + mCONCEPTOS1.Item("SEPD").Total + mCONCEPTOS1.Item("DPEND").Total
                ' Despite its name, this variable holds a day count: vacation plus DIASC, DPEND
                ' and SEPD.
                SUELDO_BASE_COTIZACION = DIAS_VACACIONES + mCONCEPTOS1.Item("DIASC").Total + mCONCEPTOS1.Item("DPEND").Total + mCONCEPTOS1.Item("SEPD").Total
                ' Net absence days are absences (DAUS) minus those offset by DIASO.
                DIAS_AJUSTE_REALES = mCONCEPTOS1.Item("DAUS").Total - mCONCEPTOS1.Item("DIASO").Total
                ' For example, DVIG 15 with no extra days and DAUS 2, DIASO 0 gives 13 days.
                VAR_VIGENTES = mCONCEPTOS1.Item("DVIG").Total + SUELDO_BASE_COTIZACION - DIAS_AJUSTE_REALES

                ' A negative day count would produce a negative contribution, so it is clamped to
                ' 0.
                If VAR_VIGENTES <= 0 Then
                    VAR_VIGENTES = 0
                End If
                Dim porcentaje As Double
                ' Worker types starting with "S" use the FondoAhorroSp rate, and all others use
                ' FondoAhorroCp.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    porcentaje = gPARAMS02.FondoAhorroSp
                Else
                    porcentaje = gPARAMS02.FondoAhorroCp
                End If

                ' For example, SueldoDiario 300 times 13 days times a 0.13 rate gives 507.
                PoVaPr = mTRABAJADOR1.SueldoDiario * VAR_VIGENTES * porcentaje
                ' Cap1 records the days used, not the amount, for the computed case.
                mCONCEPTOS1.Item("42").Cap1 = VAR_VIGENTES

                mCONCEPTOS1.Item("42").Total = PoVaPr
                ' The settlement wipe runs again here, because this branch recomputed Total and
                ' Cap1 above.
                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = 0 Then
                    PoVaPr = 0
                    mCONCEPTOS.Item("42").Cap1 = PoVaPr
                    mCONCEPTOS.Item("42").Cap2 = PoVaPr
                    mCONCEPTOS.Item("42").Cap3 = PoVaPr
                    mCONCEPTOS.Item("42").Total = PoVaPr
                    mCONCEPTOS.Item("42").Capturado = False
                End If

                ' The amount is capped at the prorated ceiling. The exempt part is then the
                ' smaller of the amount and the remaining exempt limit, e.g. 507 against 1900 is
                ' fully exempt.
                If PoVaPr > GRAVADO Then
                    PoVaPr = GRAVADO
                End If
                If PoVaPr > EXENTO Then
                    mCONCEPTOS1.Item("42").Exento = EXENTO
                Else
                    mCONCEPTOS1.Item("42").Exento = PoVaPr
                End If

            End If

            ' The final Total is the capped amount, replacing the uncapped value written earlier
            ' in the computed branch.
            mCONCEPTOS1.Item("42").Total = PoVaPr
            ' EX42 mirrors the exempt part so it can be read alongside 42. Only the excess over it
            ' is added to PSGR on the next line.
            mCONCEPTOS1.Item("EX42").Total = mCONCEPTOS1.Item("42").Exento
            mCONCEPTOS1.Item("PSGR").Total += mCONCEPTOS1.Item("42").Total - mCONCEPTOS1.Item("EX42").Total
            'modificacion para el fondo de ahorro para la empresa para que no lo grabe 
            If mPERIODO.TipoNomina = 6 Then
                ' Payroll type 6 clears the concept after PSGR was already increased, so the
                ' taxable part added above is taken back out of PSGR first.
                mCONCEPTOS1.Item("PSGR").Total -= mCONCEPTOS1.Item("42").Total - mCONCEPTOS1.Item("EX42").Total
                mCONCEPTOS1.Item("42").Total = 0
                mCONCEPTOS1.Item("EX42").Total = 0
                mCONCEPTOS1.Item("42").Exento = 0
                mCONCEPTOS1.Item("42").Gravado = 0
            End If
            ' Company 001 looks up the worker's extra-data row. Doubling apostrophes keeps a key
            ' containing a quote from breaking the filter expression.
            If (mTRABAJADOR1.ClaveCompania.Trim = "001") Then
                Dim var_DATOS_EXTRAS() = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR1.Clave.Trim.Replace("'", "''") & "'")
                Dim COMP_EJECUTIVA = False
                If var_DATOS_EXTRAS.Length > 0 Then
                    ' Only the first matching row is used, and a DBNull flag counts as False.
                    COMP_EJECUTIVA = IIf(IsDBNull(var_DATOS_EXTRAS(0)!COMP_EJECUTIVA) = False, var_DATOS_EXTRAS(0)!COMP_EJECUTIVA, False)
                End If
                If COMP_EJECUTIVA = True Then
                    ' For executive compensation, a positive concept 13 is reduced by the fund
                    ' amount and recalculated as fully taxable, so the fund is paid out of it
                    ' rather than on top of it.
                    If (mCONCEPTOS1.Item("13").Total > 0) Then
                        mCONCEPTOS1.Item("13").Total -= mCONCEPTOS1.Item("42").Total
                        mCONCEPTOS1.Item("13").Exento = 0
                        mCONCEPTOS1.Item("13").Gravado = mCONCEPTOS1.Item("13").Total - mCONCEPTOS1.Item("13").Exento
                    End If
                End If


            End If
        Catch exp As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & exp.Message)
        End Try

    End Function

    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' The interest amount is the first nonzero of Cap1, Cap2 and Cap3, or 0 if all are
            ' zero. An uncaptured entry keeps its existing Total.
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
                ' Both Exento and Gravado are always zeroed and nothing is added to an
                ' accumulator, so this concept never affects the taxable totals computed here.
                .Exento = 0
                .Gravado = 0
            End With
        Catch exp As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & exp.Message)
        End Try
    End Function
    'VALES DE GASOLINA
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Concept 43 is also written by p_43_LiquidacionFondoAhorroTrabajador, so
                ' whichever of the two runs later determines its Total.
                If .Item("43").Capturado Then
                    .Item("43").Total = .Item("43").Cap1
                End If
                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0.0#
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With
        Catch exp As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & exp.Message)
        End Try
    End Function
    'DEVOLUCION DE FONDO DE AHORRO DEL TRABAJADOR
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")
                ' A captured value takes the first nonzero Cap, but leaves Exento, Gravado and
                ' EX44 as they were.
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
                    ' When no balance 54 exists, Item returns Nothing and Total keeps its prior
                    ' value. Otherwise the whole balance is paid as exempt.
                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = .Total
                        .Gravado = 0
                        ' EX44 accumulates the exempt refunds of both 44 and 44A, so each may add
                        ' to it only once per calculation.
                        mCONCEPTOS.Item("EX44").Total += .Total
                    End If
                End If
            End With
        Catch exp As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & exp.Message)
        End Try
    End Function
    'DEVOLUCION DE FONDO DE AHORRO DEL EMPRESA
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
                        .Total = 0
                    End If
                Else
                    ' Same as 44, but it reads the company balance 54A and adds to the shared EX44
                    ' total.
                    If Not mSALDOS.Item("54A") Is Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = .Total
                        .Gravado = 0
                        mCONCEPTOS.Item("EX44").Total += .Total
                    End If
                End If
            End With
        Catch exp As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & exp.Message)
        End Try
    End Function
    'LIQUIDACION DE FONDO DE AHORRO DEL TRABAJADOR
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("43")
                ' Captured values take the first nonzero Cap. Neither branch touches Exento or
                ' Gravado.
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
                    ' The computed amount is the annual accumulation of 54 minus half of 71's
                    ' total; for example, 10000 minus 800/2 gives 9600.
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With
        Catch exp As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & exp.Message)
        End Try
    End Function
    'LIQUIDACION DE FONDO DE AHORRO DEL EMPRESA
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("43A")
                ' Captured handling is the same as for 43: the first nonzero Cap, otherwise 0.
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
                    ' This is the same formula as concept 43, reading the company's 54A
                    ' accumulation and the same 71 value.
                    .Total = mCONCEPTOS.Item("54A").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With
        Catch exp As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & exp.Message)
        End Try
    End Function
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' When captured but all three Caps are zero, Total is left unchanged, unlike the
                ' other liquidation methods, which set it to 0.
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' The combined settlement is the sum of the current totals of 44, 44A and 28,
                    ' so those must be computed before this method runs.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                ' The source concepts are zeroed in both branches so their amounts appear only
                ' under 44Z. EX44 is not cleared.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0
                .Item("44Z").Exento = 0.0#
                .Item("44Z").Gravado = 0.0#
            End With
        Catch exp As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & exp.Message)
        End Try
    End Function
    'VALES DE DESPENSA
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Computes food vouchers (45) from worked days with a ceiling and a 30-day exempt limit.
        ' The exempt part is also recorded on 49 and EX49, and only the taxable remainder is added
        ' to PSGR.
        Try
            Dim mPERIODO1 As CLS_PERIODO
            Dim mTRABAJADOR1 As CLS_TRABAJADORc
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS
            Dim mANUALES1 As CLS_COLLECTION_CONCEPTOS
            Dim VAR_VIGENTES, GRAVADO, VAR_PROMEDIO, EXENTO, PROPORCION, PoVaPr, VAR_AUSENTES, DIAS_MES, EXENTO_UMA, GRAVADO_ACUM, DIAS_ACUM_REALES, GRAVADO_ACUM_REALES, DIAS_REALES, DIAS_ACUM, PERIODOS, DIAS_PERIODO, EXENTO_VALES As Double
            mPERIODO1 = mPERIODO
            mTRABAJADOR1 = mTRABAJADOR
            mCONCEPTOS1 = mCONCEPTOS
            mANUALES1 = mANUALES
            ' Days are DVIG, vacation, SEPD and DPEND minus net absences (DAUS minus DIASO).
            VAR_VIGENTES = mCONCEPTOS1.Item("DVIG").Total + mCONCEPTOS1.Item("DVAC").Total + mCONCEPTOS1.Item("SEPD").Total + mCONCEPTOS1.Item("DPEND").Total
            VAR_VIGENTES = VAR_VIGENTES - (mCONCEPTOS1.Item("DAUS").Total - mCONCEPTOS1.Item("DIASO").Total)
            ' A hire date inside the period replaces the day count with calendar days from hire to
            ' period end, inclusive; for example, hire on the 10th with the period ending on the
            ' 15th gives 6.
            If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                VAR_VIGENTES = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            End If
            VAR_PROMEDIO = mANUALES1.Item("DVIG").AcumuladoMensual + mANUALES1.Item("DVAC").AcumuladoMensual + mANUALES1.Item("SEPD").AcumuladoMensual + mANUALES1.Item("DPEND").AcumuladoMensual
            VAR_PROMEDIO = VAR_PROMEDIO - (mANUALES1.Item("DAUS").AcumuladoMensual - mANUALES1.Item("DIASO").AcumuladoMensual)

            DIAS_MES = Date.DaysInMonth(Year(mPERIODO1.FechaInicial), Month(mPERIODO1.FechaInicial))
            'si aplica uma, calculamos con la uma
            Dim valor_uma As Double = IIf(mCONCEPTOS.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim exento_ As Double = IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' The ceiling is the daily base times the period days plus DPEND; for example,
            ' 100*(15+0) gives 1500.
            GRAVADO = valor_uma * (mPERIODO1.Dias + mCONCEPTOS1.Item("DPEND").Total)
            ' The exempt limit is 30 days of the exempt base minus the month-to-date EX49, floored
            ' at 0 on the following lines.
            EXENTO = exento_ * 30
            EXENTO = EXENTO - mANUALES1.Item("EX49").AcumuladoMensual
            EXENTO = IIf(EXENTO <= 0, 0, EXENTO)
            PoVaPr = 0.0#
            ' A captured Cap1 is not limited by the GRAVADO ceiling, only split against the exempt
            ' limit.
            If mCONCEPTOS.Item("45").Capturado Then
                If mCONCEPTOS.Item("45").Cap1 <> 0 Then
                    PoVaPr = mCONCEPTOS.Item("45").Cap1
                Else
                    PoVaPr = 0
                End If
                If PoVaPr > EXENTO Then
                    EXENTO_VALES = EXENTO
                Else
                    EXENTO_VALES = PoVaPr
                End If
            Else
                ' Factor "S" workers get the fixed ValesDespensaSc amount prorated per period day;
                ' for example, 1000/15*13 is about 866.67. Others get salary times days times
                ' ValesDespensaCp.
                If (mTRABAJADOR1.CategoriaFactor.Trim = "S") Then
                    PoVaPr = (gPARAMS02.ValesDespensaSc / mPERIODO1.Dias) * VAR_VIGENTES
                Else
                    Dim porcentaje As Double = gPARAMS02.ValesDespensaCp
                    PoVaPr = mTRABAJADOR1.SueldoDiario * VAR_VIGENTES * porcentaje
                End If

                If PoVaPr > GRAVADO Then
                    PoVaPr = GRAVADO
                End If
                If PoVaPr > EXENTO Then
                    EXENTO_VALES = EXENTO
                Else
                    EXENTO_VALES = PoVaPr
                End If
            End If

            ' Only a positive amount is written, so a zero result leaves the previous values of
            ' 45, 49, EX49 and PSGR in place.
            If PoVaPr > 0 Then
                mCONCEPTOS1.Item("45").Total = PoVaPr
                mCONCEPTOS1.Item("45").Exento = EXENTO_VALES

                ' The exempt part goes to 49 and EX49, and EX49's month-to-date value is what
                ' reduces the exempt limit above.
                mCONCEPTOS1.Item("49").Total = EXENTO_VALES
                mCONCEPTOS1.Item("EX49").Total = EXENTO_VALES
                mCONCEPTOS1.Item("PSGR").Total += mCONCEPTOS1.Item("45").Total - mCONCEPTOS1.Item("45").Exento
            End If

        Catch exp As Exception
            ' The message includes the worker key so a failure can be traced to the employee being
            ' processed.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & exp.Message)
        End Try
    End Function
#End Region

End Class
