' Computes one worker's payroll earning concepts 41A through 45 for a period. Each method reads
' and writes entries of the shared concept collection, keyed by code, and sets their Total, Exento
' (exempt) and Gravado (taxable) amounts. Several methods add into the running accumulators PGR1
' and PSGR, so calling one twice on the same collection counts it twice. Some methods depend on
' call order: 41C writes 40B, 42 changes 13, 45 writes 49, and 44Z consumes and clears 44, 44A and
' 28, so those concepts must be filled before 44Z runs. Errors are shown in a message box and
' swallowed, and any fields already written stay as they are.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_RENVOTIX
    Implements I_FORMULARIO

    ''' <summary>
    ''' When captured, Total takes Cap2 if it is nonzero and otherwise Cap1; for example, Cap1=500
    ''' and Cap2=0 give 500. When not captured, Total keeps whatever value it already held, and that
    ''' value still flows into 53E and PGR1 below.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("41A").Capturado = True Then
                If CONCEPTOS("41A").Cap2 <> 0 Then
                    CONCEPTOS("41A").Total = CONCEPTOS("41A").Cap2
                Else
                    CONCEPTOS("41A").Total = CONCEPTOS("41A").Cap1
                End If
            End If

            ' 53E is overwritten, not added to, so it only ever holds 41A's latest total.
            CONCEPTOS("53E").Total = CONCEPTOS("41A").Total
            CONCEPTOS("PGR1").Total += CONCEPTOS("41A").Total

            CONCEPTOS("41A").Exento = 0
            ' Exento is forced to zero, so the whole total is taxable.
            CONCEPTOS("41A").Gravado = CONCEPTOS("41A").Total - CONCEPTOS("41A").Exento

        Catch ex As Exception
            ' The exception is not rethrown, so the calling loop goes on to the next concept with
            ' 41A possibly half-filled.
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured Cap1 wins. Otherwise only company "005" with branch "005" gets a value, and it
    ''' copies 40B's captured Cap1, not the 40B Total that p_41C writes. Every other uncaptured case
    ''' keeps the previous 41B total.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            If CONCEPTOS("41B").Capturado = True Then
                CONCEPTOS("41B").Total = CONCEPTOS("41B").Cap1

            ElseIf TRABAJADOR.ClaveCompania.Trim = "005" And TRABAJADOR.ClaveSucursal.Trim = "005" Then

                CONCEPTOS("41B").Total = CONCEPTOS("40B").Cap1

            End If

            CONCEPTOS("PGR1").Total += CONCEPTOS("41B").Total

            CONCEPTOS("41B").Exento = 0
            CONCEPTOS("41B").Gravado = CONCEPTOS("41B").Total - CONCEPTOS("41B").Exento

        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured Cap1 is a number of days multiplied by the daily salary; for example, Cap1=2 and
    ''' SueldoDiario=300 give 600. The result is mirrored into 40B as a fully taxable amount.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            If CONCEPTOS("41C").Capturado = True Then

                CONCEPTOS("41C").Total = CONCEPTOS("41C").Cap1 * TRABAJADOR.SueldoDiario
                CONCEPTOS("40B").Total = CONCEPTOS("41C").Total
                CONCEPTOS("40B").Exento = 0
                CONCEPTOS("40B").Gravado = CONCEPTOS("40B").Total - CONCEPTOS("40B").Exento

            ElseIf TRABAJADOR.ClaveCompania.Trim = "002" And TRABAJADOR.CategoriaFactor = "S" And (TRABAJADOR.TipoTrabajador.Trim = "SNA" Or TRABAJADOR.TipoTrabajador.Trim = "SPA") And (TRABAJADOR.ClaveDepartamento.Trim = "304" Or TRABAJADOR.ClaveDepartamento.Trim = "1022") Then


                ' This is the automatic case for company 002, factor category S, worker type SNA
                ' or SPA, and department 304 or 1022. It starts from one day of salary.
                CONCEPTOS("41C").Total = TRABAJADOR.SueldoDiario

                ' The day is kept only when DAUS minus DIASO is zero and DIASR is zero. For
                ' example, DAUS=1, DIASO=1 and DIASR=0 keep it, while DAUS=2 and DIASO=1 zero it.
                If Not (CONCEPTOS("DAUS").Total - CONCEPTOS("DIASO").Total = 0 And CONCEPTOS("DIASR").Total = 0) Then
                    CONCEPTOS("41C").Total = 0
                End If

                ' 40B is mirrored even when the award was zeroed, so it never keeps an older value
                ' in this branch.
                CONCEPTOS("40B").Total = CONCEPTOS("41C").Total
                CONCEPTOS("40B").Exento = 0
                CONCEPTOS("40B").Gravado = CONCEPTOS("40B").Total - CONCEPTOS("40B").Exento

            End If

            ' Workers matching neither branch still add their pre-existing 41C total to PGR1.
            CONCEPTOS("PGR1").Total += CONCEPTOS("41C").Total
            CONCEPTOS("41C").Exento = 0
            CONCEPTOS("41C").Gravado = CONCEPTOS("41C").Total - CONCEPTOS("41C").Exento

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured Cap1 becomes Total. Otherwise the prior Total is kept. The result goes fully
    ''' taxable into PGR1.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("41D").Capturado = True Then
                CONCEPTOS("41D").Total = CONCEPTOS("41D").Cap1

            End If

            CONCEPTOS("PGR1").Total += CONCEPTOS("41D").Total
            CONCEPTOS("41D").Exento = 0
            CONCEPTOS("41D").Gravado = CONCEPTOS("41D").Total - CONCEPTOS("41D").Exento

        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as 41D: captured Cap1 or the existing total, added in full to PGR1 as taxable.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("41E").Capturado = True Then
                CONCEPTOS("41E").Total = CONCEPTOS("41E").Cap1

            End If

            CONCEPTOS("PGR1").Total += CONCEPTOS("41E").Total
            CONCEPTOS("41E").Exento = 0
            CONCEPTOS("41E").Gravado = CONCEPTOS("41E").Total - CONCEPTOS("41E").Exento

        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' MOD_CALCULO "F" removes DVAC days from the period cap. It also zeroes the result and the
    ''' captures unless concept 42 is flagged IsFiniquito.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        Try
            'INITIALIZE VARS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            ' TopeFondo0 picks the base from the text flag AplicaUma = "SI" and drives the
            ' per-period cap. TopeFondo picks it from the boolean Exento_UMA and drives the annual
            ' cap.
            Dim TopeFondo0 As Double = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim TopeFondo As Double = IIf(mCONCEPTOS("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            'Topeo1L
            Dim DiasTope As Double

            DiasTope = CONCEPTOS("DVAC").Total
            If MOD_CALCULO = "F" Then DiasTope = 0
            ' TopeConcepto1 is base × 39 per 30 days, i.e. 1.3 × base per day. For example, base
            ' 100 and 15 days give 3900 / 30 × 15 = 1950.
            Dim TopeConcepto1 As Double = TopeFondo0 * 30 * 10 * 0.13
            TopeConcepto1 = TopeConcepto1 / 30 * (CONCEPTOS("DNOM").Total + DiasTope + CONCEPTOS("SEPD").Total + CONCEPTOS("DPEND").Total + CONCEPTOS("DIASO").Total)

            'Topeo2L
            Dim TopeConcepto2 As Double = TopeFondo * 30 * 10 * 0.13
            ' The annual cap of base × 39 is reduced by the EX42 already accumulated and floored
            ' at zero. For example, 3900 − 3000 = 900, while an accumulated 4200 leaves 0.
            TopeConcepto2 = TopeConcepto2 - ANUALES("EX42").AcumuladoMensual
            TopeConcepto2 = IIf(TopeConcepto2 <= 0, 0, TopeConcepto2)

            Dim DiasPeriodo As Integer = PERIODO.Dias
            Dim ValorCalculado As Double
            Dim DiasPagados As Double
            Dim DiasAusentismo As Double = 0

            ' A captured Cap1 is taken as the amount and is made fully exempt. Neither cap is
            ' applied to it, and a zero Cap1 yields 0.
            If mCONCEPTOS("42").Capturado = True Then

                'Fondo Ahorro Capturado
                If mCONCEPTOS("42").Cap1 <> 0 Then
                    mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                    ValorCalculado = mCONCEPTOS("42").Total
                Else
                    ValorCalculado = 0
                    mCONCEPTOS("42").Total = ValorCalculado
                End If

                ' The reset also clears Capturado on the concept object, so it stays uncaptured
                ' afterwards. Exento then becomes 0.
                If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                    ValorCalculado = 0
                    mCONCEPTOS("42").Cap1 = ValorCalculado
                    mCONCEPTOS("42").Cap2 = ValorCalculado
                    mCONCEPTOS("42").Cap3 = ValorCalculado
                    mCONCEPTOS("42").Total = ValorCalculado
                    mCONCEPTOS("42").Capturado = False
                End If
                CONCEPTOS("42").Exento = ValorCalculado

            ElseIf InStr(gPARAMS02.NoPagaFondoDepto, "," & TRABAJADOR.ClaveDepartamento.Trim() & ",") Then
                ' The department list is searched for ",code,", so it needs leading and trailing
                ' commas; ",304,1022," matches 304 but never 30. The GoTo skips everything through
                ' the Catch, so 42, EX42 and PSGR keep their prior values.
                GoTo exit_function

            ElseIf InStr(gPARAMS02.NoPagaFondoPuesto, "," & TRABAJADOR.ClavePuesto.Trim() & ",") Then
                ' Same comma-delimited match against the position list, with the same jump to the
                ' exit label.
                GoTo exit_function

            Else

                'CONCEPTOS
                'Dias Trabajados
                DiasPagados = CONCEPTOS("DVIG").Total + DiasTope + CONCEPTOS("SEPD").Total + CONCEPTOS("DPEND").Total

                ' Paid days are DVIG plus the absence-type days minus (DAUS − DIASO), floored at
                ' zero. For example, DVIG=15, the other days 0, DAUS=2 and DIASO=1 give 14.
                DiasAusentismo = DiasTope + CONCEPTOS("DIASC").Total + CONCEPTOS("DPEND").Total + CONCEPTOS("SEPD").Total
                Dim DiasPagadosReal As Double = CONCEPTOS("DAUS").Total - CONCEPTOS("DIASO").Total
                DiasPagados = CONCEPTOS("DVIG").Total + DiasAusentismo - DiasPagadosReal
                If DiasPagados <= 0 Then DiasPagados = 0

                Dim FondoAhorro As Double

                ' A trimmed worker type starting with "S" uses the FondoAhorroSp rate, and any
                ' other type uses FondoAhorroCp.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    FondoAhorro = gPARAMS02.FondoAhorroSp
                Else
                    FondoAhorro = gPARAMS02.FondoAhorroCp
                End If

                'VALOR CALCULADO
                ValorCalculado = TRABAJADOR.SueldoDiario * DiasPagados * FondoAhorro

                'VALOR CAPTURADO
                CONCEPTOS("42").Cap1 = DiasPagados
                ' The amount is daily salary × paid days × rate; for example, 300 × 14 × 0.1 =
                ' 420. In this branch Cap1 stores days, whereas in the captured branch it holds an
                ' amount.
                CONCEPTOS("42").Total = ValorCalculado

                ' Same mode-F reset as in the captured branch, applied before the caps so that
                ' Exento also ends at zero.
                If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                    ValorCalculado = 0
                    mCONCEPTOS("42").Cap1 = ValorCalculado
                    mCONCEPTOS("42").Cap2 = ValorCalculado
                    mCONCEPTOS("42").Cap3 = ValorCalculado
                    mCONCEPTOS("42").Total = ValorCalculado
                    mCONCEPTOS("42").Capturado = False
                End If


                'CALCULAR EXENTO
                If ValorCalculado > TopeConcepto1 Then ValorCalculado = TopeConcepto1

                ' The value is first clipped to the period cap, and Exento is the smaller of that
                ' and the annual remainder. For example, 2000 with caps 1950 and 900 gives 1950
                ' and 900.
                If ValorCalculado > TopeConcepto2 Then
                    CONCEPTOS("42").Exento = TopeConcepto2
                Else
                    CONCEPTOS("42").Exento = ValorCalculado
                End If

            End If

            'COMPLETAR REGISTRO CONCEPTOS
            CONCEPTOS("42").Total = ValorCalculado
            ' Total was just set from ValorCalculado, so in the calculated branch Total itself is
            ' the capped amount, not the raw product.
            CONCEPTOS("EX42").Total = CONCEPTOS("42").Exento
            ' PSGR accumulates only the taxable part, e.g. 1950 − 900 = 1050.
            CONCEPTOS("PSGR").Total += CONCEPTOS("42").Total - CONCEPTOS("EX42").Total

            ' Payroll type 6 zeroes 42 and EX42, but the amount already added to PSGR above stays
            ' there.
            If PERIODO.TipoNomina = 6 Then
                CONCEPTOS("42").Total = 0
                CONCEPTOS("EX42").Total = 0
                CONCEPTOS("42").Exento = 0
                CONCEPTOS("42").Gravado = 0
            End If

            ' For company 001, the worker is looked up in the extra-data table, with quotes
            ' doubled for the Select filter. A missing row or a DBNull flag counts as not
            ' executive.
            If TRABAJADOR.ClaveCompania.Trim = "001" Then
                Dim DatosEXtras As DataRow() = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                Dim EJECUTIVA As Boolean = False
                If DatosEXtras.Length > 0 Then
                    EJECUTIVA = IIf(Not IsDBNull(DatosEXtras(0).Item("COMP_EJECUTIVA")), DatosEXtras(0).Item("COMP_EJECUTIVA"), False)
                End If
                If EJECUTIVA = True Then
                    'CLAVE_COMPAÑIA = '001' AND E.COMP_EJECUTIVA = 1 and D7.TOTAL > 0
                    If CONCEPTOS("13").Total > 0 Then
                        ' Concept 13 must already be computed, since 42's total is subtracted from
                        ' it and 13 is recomputed as fully taxable.
                        CONCEPTOS("13").Total -= CONCEPTOS("42").Total
                        CONCEPTOS("13").Exento = 0
                        CONCEPTOS("13").Gravado = CONCEPTOS("13").Total - CONCEPTOS("13").Exento
                    End If
                End If


            End If


        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
' Target of the excluded department and position jumps, so those workers leave the method with
' concept 42 untouched.
exit_function:
    End Function

    ''' <summary>
    ''' A captured concept takes the first nonzero of Cap1, Cap2 and Cap3, or 0. Exento and Gravado
    ''' are both zeroed and nothing is added to PGR1 or PSGR.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'INITIALIZE VARS
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("42A")

            If CONCEPTO.Capturado = True Then
                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            End If
            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 43 is also written by p_43_LiquidacionFondoAhorroTrabajador, so whichever of the two
    ''' runs later decides its Total.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("43").Capturado = True Then
                CONCEPTOS("43").Total = CONCEPTOS("43").Cap1
            End If
            CONCEPTOS("PGR1").Total += CONCEPTOS("43").Total


            CONCEPTOS("43").Exento = 0
            CONCEPTOS("43").Gravado = CONCEPTOS("43").Total - CONCEPTOS("43").Exento

        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured concept takes the first nonzero Cap and leaves Exento, Gravado and EX44
    ''' untouched. Otherwise the method falls back to balance 54 if present.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("44")
            If CONCEPTO.Capturado = True Then
                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If

            ElseIf Not mSALDOS("54") Is Nothing Then
                ' The balance is paid fully exempt, and with no balance and no capture the
                ' previous Total is kept.
                CONCEPTO.Total = mSALDOS("54").Saldo
                CONCEPTO.Exento = CONCEPTO.Total
                CONCEPTO.Gravado = 0

                ' EX44 accumulates both this and the 44A balance, so it holds their sum.
                mCONCEPTOS("EX44").Total += CONCEPTO.Total

            End If

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Mirror of p_44 using company balance 54A, adding into the same EX44.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("44A")
            If CONCEPTO.Capturado = True Then
                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If

            ElseIf Not mSALDOS("54A") Is Nothing Then
                CONCEPTO.Total = mSALDOS("54A").Saldo
                CONCEPTO.Exento = CONCEPTO.Total
                CONCEPTO.Gravado = 0

                mCONCEPTOS("EX44").Total += CONCEPTO.Total
            End If

        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("43")
            If CONCEPTO.Capturado = True Then
                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                ' Division binds before subtraction, so half of 71 is subtracted; for example,
                ' 10000 − 2000 / 2 = 9000.
                CONCEPTO.Total = (mCONCEPTOS("54").AcumuladoAnual) - mCONCEPTOS("71").Total / 2
            End If

        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured concepts take the first nonzero Cap or 0. Exento and Gravado are not set here.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("43A")
            If CONCEPTO.Capturado = True Then
                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                ' Uses the company balance 54A and the same concept 71 as the worker settlement.
                CONCEPTO.Total = (mCONCEPTOS("54A").AcumuladoAnual) - mCONCEPTOS("71").Total / 2
            End If

        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' If captured but all three Caps are zero, Total is left unchanged instead of being
            ' set to 0.
            If CONCEPTOS("44Z").Capturado = True Then
                If CONCEPTOS("44Z").Cap1 <> 0 Then
                    CONCEPTOS("44Z").Total = CONCEPTOS("44Z").Cap1
                ElseIf CONCEPTOS("44Z").Cap2 <> 0 Then
                    CONCEPTOS("44Z").Total = CONCEPTOS("44Z").Cap2
                ElseIf CONCEPTOS("44Z").Cap3 <> 0 Then
                    CONCEPTOS("44Z").Total = CONCEPTOS("44Z").Cap3
                End If
            Else
                ' The uncaptured total is the sum of 44, 44A and 28, so those must be calculated
                ' before this call.
                CONCEPTOS("44Z").Total = CONCEPTOS("44").Total + CONCEPTOS("44A").Total + CONCEPTOS("28").Total
            End If

            ' The source totals are cleared in every case, so a second uncaptured call yields 0.
            ' Their Exento values and EX44 are not cleared.
            CONCEPTOS("44").Total = 0
            CONCEPTOS("44A").Total = 0
            CONCEPTOS("28").Total = 0

            CONCEPTOS("44Z").Exento = 0
            CONCEPTOS("44Z").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' TRABAJADOR is declared outside Try so that the Catch can name the worker's key.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            'INITIALIZE VARS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            'Calcular Dias Trabajados
            'DIAS PAGADOS EN EL PERIODO
            Dim DiasNormales As Double = CONCEPTOS("DVIG").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DPEND").Total
            ' Paid days are DVIG + DVAC + SEPD + DPEND − (DAUS − DIASO).
            DiasNormales = DiasNormales - (CONCEPTOS("DAUS").Total - CONCEPTOS("DIASO").Total)

            ' A hire date inside the period, bounds inclusive, replaces the count with the days
            ' from hire to period end inclusive, ignoring absences; a hire on the 10th with the
            ' period ending on the 15th gives 6.
            If TRABAJADOR.FechaIngreso >= PERIODO.FechaInicial And TRABAJADOR.FechaIngreso <= PERIODO.FechaFinal Then
                DiasNormales = DateDiff(DateInterval.Day, TRABAJADOR.FechaIngreso, PERIODO.FechaFinal) + 1
            End If

            Dim DiasAnuales As Double = ANUALES("DVIG").AcumuladoMensual + ANUALES("DVAC").AcumuladoMensual + ANUALES("SEPD").AcumuladoMensual + ANUALES("DPEND").AcumuladoMensual
            DiasAnuales = DiasAnuales - (ANUALES("DAUS").AcumuladoMensual - ANUALES("DIASO").AcumuladoMensual)

            Dim DiasPorMes As Integer = Date.DaysInMonth(PERIODO.FechaInicial.Year, PERIODO.FechaInicial.Month)


            'DEFINIR VALOR UMA o SMG
            Dim TopeConcepto0 As Double = IIf(CONCEPTOS("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            'TOPEO1 Ley
            Dim TopeFondo As Double = IIf(mCONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' The per-period cap is base × (period days + DPEND); for example, 100 × (15 + 0) =
            ' 1500.
            Dim TopeConcepto1 As Double = TopeConcepto0 * (PERIODO.Dias + CONCEPTOS("DPEND").Total)

            'TOPEO LEY EXENTO TOT 30*UMA MENSUAL (UNICA VEZ EN EL AÑO)
            Dim TopeConcepto2 As Double = TopeFondo * 30
            ' The annual cap of 30 × base is reduced by the EX49 already accumulated and floored
            ' at zero; for example, 3000 − 2500 = 500.
            TopeConcepto2 = TopeConcepto2 - ANUALES("EX49").AcumuladoMensual
            TopeConcepto2 = IIf(TopeConcepto2 <= 0, 0, TopeConcepto2)

            Dim VALOR_CALCULADO As Double
            Dim VALOR_CAPTURADO As Double = 0
            ' A captured Cap1 amount is limited only by the annual cap for the exempt split. The
            ' per-period cap does not apply to it.
            If CONCEPTOS("45").Capturado = True Then
                If CONCEPTOS("45").Cap1 <> 0 Then
                    VALOR_CAPTURADO = CONCEPTOS("45").Cap1
                Else
                    VALOR_CAPTURADO = 0
                End If

                If VALOR_CAPTURADO > TopeConcepto2 Then
                    VALOR_CALCULADO = TopeConcepto2
                Else
                    VALOR_CALCULADO = VALOR_CAPTURADO
                End If

            Else

                ' Trimmed category S prorates the fixed ValesDespensaSc amount by paid days over
                ' period days; for example, 600 / 15 × 14 = 560.
                If TRABAJADOR.CategoriaFactor.Trim = "S" Then
                    VALOR_CAPTURADO = gPARAMS02.ValesDespensaSc / PERIODO.Dias * DiasNormales
                Else
                    Dim PCategoria As Double = gPARAMS02.ValesDespensaCp
                    ' Other categories get daily salary × paid days × the ValesDespensaCp factor.
                    VALOR_CAPTURADO = TRABAJADOR.SueldoDiario * DiasNormales * PCategoria
                End If


                'APLICAR TOPES FACTOR DE INTEGRACION
                If VALOR_CAPTURADO > TopeConcepto1 Then VALOR_CAPTURADO = TopeConcepto1

                ' The amount was already clipped to the period cap, so Total is capped as well.
                ' For example, 2000 becomes 1500, and with 500 of annual room Exento is 500,
                ' putting 1000 into PSGR.
                If VALOR_CAPTURADO > TopeConcepto2 Then
                    VALOR_CALCULADO = TopeConcepto2
                Else
                    VALOR_CALCULADO = VALOR_CAPTURADO
                End If

            End If


            ' A zero or negative amount writes nothing, so 45, 49, EX49 and PSGR keep their
            ' previous values. Concepts 49 and EX49 both receive only the exempt part.
            If VALOR_CAPTURADO > 0 Then
                CONCEPTOS("45").Total = VALOR_CAPTURADO
                CONCEPTOS("45").Exento = VALOR_CALCULADO
                CONCEPTOS("49").Total = VALOR_CALCULADO
                CONCEPTOS("EX49").Total = VALOR_CALCULADO
                CONCEPTOS("PSGR").Total += CONCEPTOS("45").Total - CONCEPTOS("45").Exento
            End If


        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

End Class
