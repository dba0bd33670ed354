' Computes perception concepts 41A through 44Z on the shared concept collection: each method first
' takes a manually captured amount if one exists, otherwise derives a value from the worker, the
' period, global parameters or other concepts, and then sets its Total, Exento and Gravado. Most
' methods add their Total into the running PGR1 accumulator. p_42 instead adds the taxable part of
' concept 42 into PSGR. The liquidation methods read balances or annual accumulations, and p_44Z
' folds 44, 44A and 28 into 44Z and then zeroes them, so it must run after those are filled. Any
' exception is caught and shown in a message box, leaving whatever values were already written in
' place.
Imports System.Math
Partial Public Class CLS_DRATEREL_514
    Implements I_FORMULARIO

    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPer As CLS_PERIODO = mPERIODO
                ' A captured Cap2 takes priority over Cap1. With Cap2 = 0 and Cap1 = 500, Total
                ' becomes 500. When nothing is captured, Total keeps its incoming value before the
                ' bonuses below are added.
                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If

                ' Both conditions are evaluated because And does not short-circuit. The bonus is
                ' added on top of any captured amount, so captured 500 plus puesto code 610 at
                ' month end gives 650.
                If mTrab.ClaveCompania.Trim = "012" And mPer.IsMesFin Then
                    ' Mid is 1-based, so characters 5 to 7 of the trimmed puesto key are compared.
                    ' For a key such as "ABCD610X" that substring is "610". The three groups of
                    ' codes are disjoint, so at most one bonus is added.
                    If Mid(mTrab.ClavePuesto.Trim, 5, 3) = "605" Or Mid(mTrab.ClavePuesto.Trim, 5, 3) = "615" Or Mid(mTrab.ClavePuesto.Trim, 5, 3) = "623" Then
                        .Item("41A").Total += 100
                    End If
                    If Mid(mTrab.ClavePuesto.Trim, 5, 3) = "610" Or Mid(mTrab.ClavePuesto.Trim, 5, 3) = "628" Then
                        .Item("41A").Total += 150
                    End If
                    If Mid(mTrab.ClavePuesto.Trim, 5, 3) = "612" Or Mid(mTrab.ClavePuesto.Trim, 5, 3) = "613" Or Mid(mTrab.ClavePuesto.Trim, 5, 3) = "616" Or _
                        Mid(mTrab.ClavePuesto.Trim, 5, 3) = "601" Or Mid(mTrab.ClavePuesto.Trim, 5, 3) = "607" Or Mid(mTrab.ClavePuesto.Trim, 5, 3) = "608" Then
                        .Item("41A").Total += 80
                    End If
                End If

                ' 53E mirrors the final 41A Total after the bonus, not the captured amount.
                .Item("53E").Total = .Item("41A").Total
                .Item("PGR1").Total += .Item("41A").Total

                ' The whole amount is treated as taxable, so Gravado equals Total.
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try

    End Function

    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
                ' A captured 41B uses only Cap1. Without a capture, only company 005 with branch
                ' 005 copies the captured Cap1 of 40B. Otherwise the incoming Total stays as it
                ' is.
                If .Item("41B").Capturado Then
                    .Item("41B").Total = .Item("41B").Cap1
                Else
                    If mTrab.ClaveCompania.Trim = "005" And mTrab.ClaveSucursal.Trim = "005" Then
                        .Item("41B").Total = .Item("40B").Cap1
                    End If
                End If
                '-------------------
                .Item("PGR1").Total += .Item("41B").Total
                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try

    End Function

    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("41C").Capturado Then
                    ' A captured Cap1 is treated as a count of days and multiplied by the daily
                    ' salary. The result is mirrored into 40B, which becomes fully taxable.
                    .Item("41C").Total = .Item("41C").Cap1 * mTrab.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                Else
                    ' The automatic premium applies only when all filters match: company 002,
                    ' factor category "S", worker type SNA or SPA, and department 304 or 1022.
                    If mTrab.ClaveCompania.Trim = "002" And mTrab.CategoriaFactor = "S" And (mTrab.TipoTrabajador.Trim = "SNA" Or mTrab.TipoTrabajador.Trim = "SPA") And (mTrab.ClaveDepartamento.Trim = "304" Or mTrab.ClaveDepartamento.Trim = "1022") Then
                        .Item("41C").Total = mTrab.SueldoDiario
                        ' The premium is cancelled when DAUS differs from DIASO or when DIASR is
                        ' nonzero. For example, DAUS 2, DIASO 2 and DIASR 0 keep one daily salary.
                        ' DAUS 3 with DIASO 2 drops it to zero, and 40B receives that zero as
                        ' well.
                        If .Item("DAUS").Total - .Item("DIASO").Total <> 0 Or .Item("DIASR").Total <> 0 Then .Item("41C").Total = 0
                        .Item("40B").Total = .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    End If
                End If
                '-------------------
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try

    End Function


    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Without a capture, 41D keeps its incoming Total and only that value is
                ' accumulated into PGR1.
                If .Item("41D").Capturado Then .Item("41D").Total = .Item("41D").Cap1

                .Item("PGR1").Total += .Item("41D").Total

                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try

    End Function


    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Works the same way as 41D: an optional captured Cap1, then accumulation into
                ' PGR1 and a fully taxable split.
                If .Item("41E").Capturado Then .Item("41E").Total = .Item("41E").Cap1
                .Item("PGR1").Total += .Item("41E").Total
                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' MOD_CALCULO "F" excludes vacation days from both the salary cap and the day base. On a
    ''' finiquito run it also clears concept 42 unless that concept is flagged as finiquito.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)

        Dim mDiasBase As Double = 0
        Dim mTmpVac As Double
        Dim vExentoXSalario As Double
        Dim vExentoXUMA As Double
        Dim vDiasBase As Double
        Dim vSDI_UMA As Double
        Dim mTotalFondoAxEmpl As Double
        Dim mPorcFondoAxEmpl As Double
        Dim vDIAS As Double = 0
        Dim mSaldosDias As Double = 0
        Dim mSaldosDiasAus As Double = 0
        Try
            '----------------------------
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim mConc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' The parameters choose whether the daily base is the UMA or the minimum wage. The
            ' base for the salary cap and the base for the exempt ceiling are chosen by separate
            ' flags, so they can differ.
            vSDI_UMA = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            vExentoXUMA = IIf(mCONCEPTOS("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


            mTmpVac = mConc.Item("DVAC").Total

            If MOD_CALCULO = "F" Then mTmpVac = 0

            ' The salary cap is the daily base × 30 × 10 × 0.13, then prorated to the days paid.
            ' With a base of 100 this gives 3900 per month, which is 130 per day. Over 15 paid
            ' days the cap is 1950.
            vExentoXSalario = vSDI_UMA * 30 * 10 * CDbl(0.13)
            vExentoXSalario = (vExentoXSalario / 30) * (mConc.Item("DNOM").Total + mTmpVac + mConc.Item("SEPD").Total + mConc.Item("DPEND").Total + mConc.Item("DIASO").Total)


            vExentoXUMA = vExentoXUMA * 30 * 10 * CDbl(0.13)
            vExentoXUMA = vExentoXUMA - mAnuales.Item("EX42").AcumuladoMensual

            vExentoXUMA = IIf(vExentoXUMA <= 0, 0, vExentoXUMA)

            vDIAS = mPeriodo.Dias

            If mCONCEPTOS.Item("42").Capturado Then
                If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                    mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                    mTotalFondoAxEmpl = mCONCEPTOS.Item("42").Total
                Else
                    mTotalFondoAxEmpl = 0
                    mCONCEPTOS.Item("42").Total = mTotalFondoAxEmpl
                End If

                ' Zeroing all three Cap fields and clearing Capturado means a later recalculation
                ' starts from the automatic path instead of reusing the captured amount.
                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = 0 Then
                    'Initialize the new perception
                    mTotalFondoAxEmpl = 0
                    'Save the new value to preserve it in the next reviews (reactivation)
                    mCONCEPTOS.Item("42").Cap1 = mTotalFondoAxEmpl
                    mCONCEPTOS.Item("42").Cap2 = mTotalFondoAxEmpl
                    mCONCEPTOS.Item("42").Cap3 = mTotalFondoAxEmpl
                    mCONCEPTOS.Item("42").Total = mTotalFondoAxEmpl
                    mCONCEPTOS.Item("42").Capturado = False
                End If

                mConc.Item("42").Exento = mTotalFondoAxEmpl
            Else
                ' The key is wrapped in commas before searching, so it matches only a whole
                ' comma-bounded entry in the parameter list. Department 30, for example, does not
                ' match 304. Exiting here leaves concept 42, EX42 and PSGR untouched and skips the
                ' company 001 adjustment.
                If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                    Exit Function
                End If
                If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                    Exit Function
                End If
                vDiasBase = mConc.Item("DVIG").Total + mTmpVac + mConc.Item("SEPD").Total + mConc.Item("DPEND").Total

                mSaldosDias = mTmpVac + mConc.Item("DIASC").Total + mConc.Item("DPEND").Total + mConc.Item("SEPD").Total
                mSaldosDiasAus = mConc.Item("DAUS").Total - mConc.Item("DIASO").Total

                vDiasBase = mConc.Item("DVIG").Total + mSaldosDias - mSaldosDiasAus

                If vDiasBase <= 0 Then vDiasBase = 0
                ' Worker types whose first letter is "S" use the FondoAhorroSp rate. All other
                ' types use FondoAhorroCp.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then mPorcFondoAxEmpl = gPARAMS02.FondoAhorroSp Else mPorcFondoAxEmpl = gPARAMS02.FondoAhorroCp

                ' For example, a daily salary of 500 × 13 days × 0.13 gives 845.
                mTotalFondoAxEmpl = mTrab.SueldoDiario * vDiasBase * mPorcFondoAxEmpl

                ' Cap1 stores the computed day base, not an amount, even though Capturado stays
                ' false.
                mConc.Item("42").Cap1 = vDiasBase
                mConc.Item("42").Total = mTotalFondoAxEmpl

                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = 0 Then
                    'Initialize the new perception
                    mTotalFondoAxEmpl = 0
                    'Save the new value to preserve it in the next reviews (reactivation)
                    mCONCEPTOS.Item("42").Cap1 = mTotalFondoAxEmpl
                    mCONCEPTOS.Item("42").Cap2 = mTotalFondoAxEmpl
                    mCONCEPTOS.Item("42").Cap3 = mTotalFondoAxEmpl
                    mCONCEPTOS.Item("42").Total = mTotalFondoAxEmpl
                    mCONCEPTOS.Item("42").Capturado = False
                End If

                ' The contribution is capped first by the prorated salary limit. The exempt part
                ' is then the smaller of that capped value and the remaining UMA ceiling. With 845
                ' against a salary cap of 1950 and a remaining ceiling of 900, the whole 845 is
                ' exempt.
                If mTotalFondoAxEmpl > vExentoXSalario Then
                    mTotalFondoAxEmpl = vExentoXSalario
                End If

                If mTotalFondoAxEmpl > vExentoXUMA Then
                    mConc.Item("42").Exento = vExentoXUMA
                Else
                    mConc.Item("42").Exento = mTotalFondoAxEmpl
                End If
            End If
            ' The stored Total is the capped amount, so any excess over the salary limit is
            ' dropped from concept 42 itself.
            mConc.Item("42").Total = mTotalFondoAxEmpl
            ' EX42 receives this period's exempt part. The difference between Total and EX42 is
            ' what gets added into PSGR on the next line.
            mConc.Item("EX42").Total = mConc.Item("42").Exento

            'Deducciones
            mConc.Item("PSGR").Total += (mConc.Item("42").Total - mConc.Item("EX42").Total)

            ' For payroll type 6, concept 42 and EX42 are zeroed. This runs after PSGR has already
            ' been incremented, so that accumulator keeps the earlier addition.
            If mPeriodo.TipoNomina = 6 Then 'Extranormina
                mConc.Item("42").Total = 0
                mConc.Item("EX42").Total = 0
                mConc.Item("42").Exento = 0
                mConc.Item("42").Gravado = 0
            End If

            If mTrab.ClaveCompania.Trim = "001" Then

                Dim mRowsAsisExtras() As System.Data.DataRow
                Dim vMontoExtras As Double
                Dim vCompEjecutivaExtras As Boolean
                ' Single quotes in the worker key are doubled so the DataTable.Select filter
                ' string stays a valid literal.
                mRowsAsisExtras = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & Replace(mTrab.Clave.Trim, "'", "''") & "'")
                vMontoExtras = 0
                vCompEjecutivaExtras = False
                If mRowsAsisExtras.Length > 0 Then
                    ' Only the first matching row is read. A DBNull value in COMP_EJECUTIVA is
                    ' treated as False.
                    vCompEjecutivaExtras = IIf(Not IsDBNull(mRowsAsisExtras(0).Item("COMP_EJECUTIVA")), mRowsAsisExtras(0).Item("COMP_EJECUTIVA"), False)
                End If

                If vCompEjecutivaExtras = True Then
                    ' Concept 13 is reduced by the final 42 Total only when 13 is positive. If 42
                    ' exceeds 13, concept 13 can become negative. The result is fully taxable.
                    If mConc.Item("13").Total > 0 Then
                        mConc.Item("13").Total -= mConc.Item("42").Total
                        mConc.Item("13").Exento = 0  'solo se gravan
                        mConc.Item("13").Gravado = mConc.Item("13").Total - mConc.Item("13").Exento
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            ' Captured values are taken in order Cap1, Cap2, Cap3, using the first nonzero one, or
            ' 0 if all are zero. Without a capture the incoming Total is kept. This concept is not
            ' added to PGR1.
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
                '-------------------------------------------------------------------
                .Exento = 0
                ' Both Exento and Gravado are left at zero, so this interest is split into neither
                ' part here.
                .Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same concept key "43" as p_43_LiquidacionFondoAhorroTrabajador. Whichever runs
    ''' later determines its Total, and only this method adds it into PGR1.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("43").Capturado Then .Item("43").Total = .Item("43").Cap1

                .Item("PGR1").Total += .Item("43").Total

                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try

    End Function

    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            ' A captured value follows the usual Cap1, Cap2, Cap3 priority but leaves Exento and
            ' Gravado as they were. Without a capture, the saldo for key 54 is used only if one
            ' exists.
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
                ElseIf Not mSALDOS.Item("54") Is Nothing Then
                    ' The balance refund is fully exempt.
                    .Total = mSALDOS.Item("54").Saldo
                    .Exento = .Total
                    .Gravado = 0

                    ' EX44 is accumulated rather than assigned, because p_44A adds its own refund
                    ' to the same total. Each call adds again.
                    mCONCEPTOS.Item("EX44").Total += .Total
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' Mirrors p_44 using the 54A balance. It shares the EX44 accumulator with p_44.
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
                ElseIf Not mSALDOS.Item("54A") Is Nothing Then
                    .Total = mSALDOS.Item("54A").Saldo
                    .Exento = .Total
                    .Gravado = 0

                    mCONCEPTOS.Item("EX44").Total += .Total
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Writes concept 43 with the same captured-value priority as the other liquidation methods.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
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
                    ' Without a capture, the value is the annual accumulation of 54 minus half the
                    ' Total of 71. For example, 10000 − 2000 / 2 gives 9000.
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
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
                    ' Uses the same 54 and 71 formula as p_43_LiquidacionFondoAhorroTrabajador,
                    ' but writes concept 43A.
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' If 44Z is captured but Cap1, Cap2 and Cap3 are all zero, its incoming Total is
                ' kept unchanged.
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' For example, 44 = 3000, 44A = 3000 and 28 = 500 consolidate into a 44Z of
                    ' 6500.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If

                ' The source Totals are zeroed even when 44Z was captured. A second uncaptured
                ' call therefore sums zeros and leaves 44Z at 0. EX44 still holds the amounts p_44
                ' and p_44A added.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0

                ' The consolidated amount is split into neither exempt nor taxable here.
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try

    End Function

End Class
