' Works out payroll concepts 41A to 44Z for one worker. These cover attendance and productivity
' bonuses, savings-fund contributions and their exempt part, and fund refunds and settlements.
' Every method reads and writes entries of the shared concepts collection, keyed by code. It
' either takes the manually captured values (Capturado with Cap1/Cap2/Cap3) or computes an amount,
' and most then split Total into Exento and Gravado. Several methods feed running totals such as
' PGR1 and EX44, or read totals that others set (40B, 44, 44A, 28), so p_44Z must run after p_44,
' p_44A and whatever sets concept 28. Each method catches its own errors and shows a message box,
' which can leave the collection partly updated; none returns a value.
Imports LORVAVEX.ESPIRIT.DB_MINETRA
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.CALCULO.DB_INVERT
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_PROCESOS

Partial Public Class CLS_CRYSTAL_CUN2_029
    Implements I_FORMULARIO
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As Calculo.CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                ' When captured, a nonzero Cap2 wins over Cap1. When not captured, Total keeps
                ' whatever value it already had before the bonuses below are added.
                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then .Item("41A").Total = .Item("41A").Cap2 Else .Item("41A").Total = .Item("41A").Cap1
                End If

                ' Company 012 gets a month-end bonus chosen by characters 5 to 7 of the trimmed
                ' position key. For example, "ABCD610X" gives "610" and adds 150. Keys shorter
                ' than five characters give an empty Mid and add nothing.
                If mTRABAJADOR.ClaveCompania.Trim = "012" And mPERIODO.IsMesFin Then
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "605" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "615" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "623" Then
                        .Item("41A").Total += 100
                    End If
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "610" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "628" Then
                        .Item("41A").Total += 150
                    End If
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "612" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "613" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "616" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "601" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "607" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "608" Then
                        .Item("41A").Total += 80
                    End If
                End If

                ' The final amount is mirrored into 53E and added to the PGR1 running total. With
                ' Exento at zero, all of it is taxable.
                .Item("53E").Total = .Item("41A").Total
                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function

    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As Calculo.CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                ' A captured value uses Cap1 only. Company 005, branch 005, instead copies the
                ' captured Cap1 of 40B rather than its Total. Any other case leaves Total
                ' unchanged.
                If .Item("41B").Capturado Then
                    .Item("41B").Total = .Item("41B").Cap1
                ElseIf mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                    .Item("41B").Total = .Item("40B").Cap1
                End If

                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try
    End Function

    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As Calculo.CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                ' A captured Cap1 is a day count multiplied by the daily wage. For example, 2 days
                ' at 350 gives 700. The same amount is also written to 40B as fully taxable.
                If .Item("41C").Capturado Then
                    .Item("41C").Total = (.Item("41C").Cap1 * mTRABAJADOR.SueldoDiario)
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                ElseIf mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.CategoriaFactor = "S" And (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") And (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then
                    .Item("41C").Total = mTRABAJADOR.SueldoDiario

                    ' The bonus is cancelled unless DAUS equals DIASO and DIASR is zero. With a
                    ' wage of 300, DAUS 2 and DIASO 2 keep 300, while DAUS 3 and DIASO 2 give 0.
                    If ((.Item("DAUS").Total - .Item("DIASO").Total) = 0) = False Or .Item("DIASR").Total <> 0 Then .Item("41C").Total = 0

                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If

                ' Whatever 41C ends with, including a value left from before, is added to PGR1 and
                ' treated as fully taxable.
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try
    End Function

    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As Calculo.CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                ' Without a capture, Total keeps its previous value. Either way it is added to
                ' PGR1 and treated as fully taxable.
                If .Item("41D").Capturado Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If
                .Item("PGR1").Total += .Item("41D").Total
                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As Calculo.CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                ' Same pattern as 41D: the captured Cap1 or the existing Total is added to PGR1
                ' and is fully taxable.
                If .Item("41E").Capturado Then
                    .Item("41E").Total = .Item("41E").Cap1
                End If
                .Item("PGR1").Total += .Item("41E").Total
                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try
    End Function

    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As Calculo.CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        Try
            ' Both exempt caps are base rate × 30 × 10 × 0.13. The monthly cap is then scaled to
            ' the days worked.
            Const mDIAS_MENSUAL = 30
            Const mDIAS_ANUAL = 10

            Dim lTRABAJADOR As CLS_TRABAJADORc, lCONCEPTOS As CLS_COLLECTION_CONCEPTOS, lPERIODO As CLS_PERIODO, lANUALES As CLS_COLLECTION_CONCEPTOS
            Dim mSALARIO_MINIMO, mIMGR, mEXCENTO_MENSUAL, mEXENTO_ANUAL, mDEV_VACACIONES As Double
            Dim mDIAS_MES, mDIAS_MENSUALES As Double

            Dim mDIAS_IMPORTE As Double = 0
            Dim mDIAS_EXENTO_MENSUAL As Double = 0
            Dim mFondoFactor As Double

            lPERIODO = mPERIODO
            lTRABAJADOR = mTRABAJADOR
            lCONCEPTOS = mCONCEPTOS
            lANUALES = mANUALES

            ' AplicaUma is compared to the string "SI" and picks the base for the monthly cap.
            ' Exento_UMA is used as a boolean and picks the base for the annual cap.
            mSALARIO_MINIMO = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mSALARIO_MINIMO_EXENTO As Double = IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            '*****CALCULO DE EXENTO MENSUAL****************************************************************************************
            mDEV_VACACIONES = lCONCEPTOS.Item("DVAC").Total
            ' In mode "F", returned vacation days count neither in the monthly cap nor in the
            ' computed days.
            If MOD_CALCULO = "F" Then mDEV_VACACIONES = 0
            mEXCENTO_MENSUAL = mSALARIO_MINIMO * mDIAS_MENSUAL * mDIAS_ANUAL * 0.13
            ' The monthly cap works out to base × 130 / 30 per day of DNOM + DVAC + SEPD + DPEND +
            ' DIASO. For example, a base of 100 and 15 days gives 3900 / 30 × 15 = 1950.
            mEXCENTO_MENSUAL = mEXCENTO_MENSUAL / mDIAS_MENSUAL * (lCONCEPTOS.Item("DNOM").Total + mDEV_VACACIONES + lCONCEPTOS.Item("SEPD").Total + lCONCEPTOS.Item("DPEND").Total + lCONCEPTOS.Item("DIASO").Total)
            '*****CALCULO DE EXENTO MENSUAL****************************************************************************************

            '*****CALCULO DE EXENTO ANUAL******************************************************************************************
            mEXENTO_ANUAL = mSALARIO_MINIMO_EXENTO * mDIAS_MENSUAL * mDIAS_ANUAL * 0.13

            ' What has already been exempted this year under EX42 is subtracted, and the remainder
            ' is floored at zero. This keeps the yearly exempt total within the annual cap.
            mEXENTO_ANUAL -= lANUALES("EX42").AcumuladoMensual
            mEXENTO_ANUAL = IIf(mEXENTO_ANUAL <= 0, 0, mEXENTO_ANUAL)
            '*****CALCULO DE EXENTO ANUAL******************************************************************************************
            mDIAS_MENSUALES = lPERIODO.Dias
            ' With a capture, Cap1 becomes the amount, and all of it is exempt with neither cap
            ' applied. A zero Cap1 gives a zero amount.
            If mCONCEPTOS.Item("42").Capturado Then
                If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                    mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                    mIMGR = mCONCEPTOS.Item("42").Total
                Else
                    mIMGR = 0
                    mCONCEPTOS.Item("42").Total = mIMGR
                End If

                ' In mode "F", the fund is not paid unless the concept is flagged IsFiniquito. The
                ' captures are cleared so nothing carries into the settlement.
                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                    mIMGR = 0
                    mCONCEPTOS.Item("42").Cap1 = 0
                    mCONCEPTOS.Item("42").Cap2 = 0
                    mCONCEPTOS.Item("42").Cap3 = 0
                    mCONCEPTOS.Item("42").Total = 0
                    mCONCEPTOS.Item("42").Capturado = 0
                End If

                lCONCEPTOS.Item("42").Exento = mIMGR
            Else
                ' Both lists are matched as ",key," so a key such as "30" does not match "304".
                ' This needs the parameter strings to have leading and trailing commas. A match
                ' leaves concept 42 untouched and also skips the compensation step at the end.
                If InStr(gPARAMS02.NoPagaFondoDepto, "," & lTRABAJADOR.ClaveDepartamento.Trim & ",") Then Exit Function
                If InStr(gPARAMS02.NoPagaFondoPuesto, "," & lTRABAJADOR.ClavePuesto.Trim & ",") Then Exit Function

                '*****************************************************************************************************
                '*****************************************************************************************************
                '****  CORRECCION DE FONDO DE AHORRO PARA CORREGIR LOS DIAS             ****
                '*****************************************************************************************************
                mDIAS_MES = lCONCEPTOS.Item("DVIG").Total + mDEV_VACACIONES + lCONCEPTOS.Item("SEPD").Total + lCONCEPTOS.Item("DPEND").Total
                ' Payable days = DVIG + (DVAC + DIASC + DPEND + SEPD) − (DAUS − DIASO). For
                ' example, DVIG 15, DAUS 2 and DIASO 1 give 14 days. A negative result is floored
                ' at zero.
                mDIAS_EXENTO_MENSUAL = mDEV_VACACIONES + lCONCEPTOS.Item("DIASC").Total + lCONCEPTOS.Item("DPEND").Total + lCONCEPTOS.Item("SEPD").Total
                mDIAS_IMPORTE = lCONCEPTOS.Item("DAUS").Total - lCONCEPTOS.Item("DIASO").Total
                mDIAS_MES = lCONCEPTOS.Item("DVIG").Total + mDIAS_EXENTO_MENSUAL - mDIAS_IMPORTE

                If mDIAS_MES <= 0 Then mDIAS_MES = 0
                '*****************************************************************************************************
                '*****************************************************************************************************

                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    mFondoFactor = gPARAMS02.FondoAhorroSp
                Else
                    mFondoFactor = gPARAMS02.FondoAhorroCp
                End If

                ' Amount = daily wage × days × factor. For example, 400 × 14 × 0.1 = 560. The day
                ' count is kept in Cap1 beside the amount.
                mIMGR = lTRABAJADOR.SueldoDiario * mDIAS_MES * mFondoFactor
                lCONCEPTOS.Item("42").Cap1 = mDIAS_MES
                lCONCEPTOS.Item("42").Total = mIMGR

                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                    mIMGR = 0
                    mCONCEPTOS.Item("42").Cap1 = 0
                    mCONCEPTOS.Item("42").Cap2 = 0
                    mCONCEPTOS.Item("42").Cap3 = 0
                    mCONCEPTOS.Item("42").Total = 0
                    mCONCEPTOS.Item("42").Capturado = 0
                End If

                ' The amount itself is lowered to the monthly cap, so the Total written below is
                ' capped too. The exempt part is then the smaller of that and the remaining annual
                ' cap.
                If mIMGR > mEXCENTO_MENSUAL Then mIMGR = mEXCENTO_MENSUAL
                If mIMGR > mEXENTO_ANUAL Then
                    lCONCEPTOS.Item("42").Exento = mEXENTO_ANUAL
                Else
                    lCONCEPTOS.Item("42").Exento = mIMGR
                End If
            End If

            ' PSGR is rebuilt as Total − EX42, which is the taxable part of the fund. It is zero
            ' whenever all of the amount was exempt.
            lCONCEPTOS.Item("42").Total = mIMGR
            lCONCEPTOS.Item("EX42").Total = lCONCEPTOS.Item("42").Exento
            lCONCEPTOS.Item("PSGR").Total = 0
            lCONCEPTOS.Item("PSGR").Total = lCONCEPTOS.Item("42").Total - lCONCEPTOS.Item("EX42").Total
            ' Payroll type 6 clears the fund amount and its exempt and taxable parts after PSGR
            ' has already been set.
            If lPERIODO.TipoNomina = 6 Then
                lCONCEPTOS.Item("42").Total = 0

                lCONCEPTOS.Item("EX42").Total = 0

                lCONCEPTOS.Item("42").Exento = 0
                lCONCEPTOS.Item("42").Gravado = 0
            End If

            ' The worker key has its single quotes doubled so it stays a valid literal inside the
            ' DataTable.Select filter. Only the first matching row is read, and a DBNull flag
            ' counts as False.
            Dim mCOMPENSACION = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & lTRABAJADOR.Clave.Trim().Replace("'", "''") & "'")
            Dim mCOMPENSACION_EXENTA As Boolean = False
            If mCOMPENSACION.Length > 0 Then
                mCOMPENSACION_EXENTA = IIf(Not IsDBNull(mCOMPENSACION(0)!COMP_EJECUTIVA), mCOMPENSACION(0)!COMP_EJECUTIVA, False)
            End If
            If mCOMPENSACION_EXENTA Then
                ' For workers with the COMP_EJECUTIVA flag, the fund amount is taken out of a
                ' positive concept 13. The remainder of 13 is then treated as fully taxable.
                If lCONCEPTOS.Item("13").Total > 0 Then
                    lCONCEPTOS.Item("13").Total -= lCONCEPTOS.Item("42").Total
                    lCONCEPTOS.Item("13").Exento = 0
                    lCONCEPTOS.Item("13").Gravado = lCONCEPTOS.Item("13").Total - lCONCEPTOS.Item("13").Exento
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As Calculo.CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("42A")
                ' A capture takes the first nonzero of Cap1, Cap2 and Cap3, or 0 if all are zero.
                ' Without a capture, Total is unchanged. Both Exento and Gravado are always
                ' zeroed.
                If .Capturado Then
                    If .Cap1 <> 0 Then .Total = .Cap1 Else If .Cap2 <> 0 Then .Total = .Cap2 Else If .Cap3 <> 0 Then .Total = .Cap3 Else .Total = 0
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function

    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same pattern as 41D, using only Cap1. Without a capture, the existing Total is
                ' added to PGR1.
                If .Item("43").Capturado Then .Item("43").Total = .Item("43").Cap1
                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try
    End Function

    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As Calculo.CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")
                ' The captured path only sets Total and does not touch Exento, Gravado or EX44.
                ' Without a capture, the balance of saldo 54 is refunded if it exists, made fully
                ' exempt and added to EX44.
                If .Capturado Then
                    If .Cap1 <> 0 Then .Total = .Cap1 Else If .Cap2 <> 0 Then .Total = .Cap2 Else If .Cap3 <> 0 Then .Total = .Cap3 Else .Total = 0
                ElseIf mSALDOS.Item("54") IsNot Nothing Then
                    .Total = mSALDOS.Item("54").Saldo
                    .Exento = .Total
                    .Gravado = 0
                    mCONCEPTOS.Item("EX44").Total += .Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As Calculo.CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("44A")
                ' Mirrors p_44 using saldo 54A. Both methods add into EX44, so after both run it
                ' holds the sum of the two refunds.
                If .Capturado Then
                    If .Cap1 <> 0 Then .Total = .Cap1 Else If .Cap2 <> 0 Then .Total = .Cap2 Else If .Cap3 <> 0 Then .Total = .Cap3 Else .Total = 0
                ElseIf mSALDOS.Item("54A") IsNot Nothing Then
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

    '********EN ESTE CONCEPTO SE CONSIDERAN LOS IMPORTES CAPTURADOS MANUALMENTE
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As Calculo.CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Writes the same concept 43 as p_43_ValesGasolina_. Without a capture, the amount is the
        ' year's accumulation of 54 minus half of concept 71. Division binds first, so 5000 and
        ' 800 give 5000 − 400 = 4600.
        Try
            With mCONCEPTOS.Item("43")
                If .Capturado Then
                    If .Cap1 <> 0 Then .Total = .Cap1 Else If .Cap2 <> 0 Then .Total = .Cap2 Else If .Cap3 <> 0 Then .Total = .Cap3 Else .Total = 0
                Else
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    '********EN ESTE CONCEPTO SE CONSIDERAN LOS IMPORTES CAPTURADOS MANUALMENTE
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As Calculo.CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' Same first-nonzero capture rule as the trabajador variant.
            With mCONCEPTOS.Item("43A")
                If .Capturado Then
                    If .Cap1 <> 0 Then .Total = .Cap1 Else If .Cap2 <> 0 Then .Total = .Cap2 Else If .Cap3 <> 0 Then .Total = .Cap3 Else .Total = 0
                Else
                    ' This reads concept 54A, the company fund accumulation.
                    .Total = mCONCEPTOS.Item("54A").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Unlike the other captured paths, all-zero captures leave Total unchanged instead
                ' of setting it to 0. Without a capture, 44Z is the sum of the current totals of
                ' 44, 44A and 28.
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then .Item("44Z").Total = .Item("44Z").Cap1 Else If .Item("44Z").Cap2 <> 0 Then .Item("44Z").Total = .Item("44Z").Cap2 Else If .Item("44Z").Cap3 <> 0 Then .Item("44Z").Total = .Item("44Z").Cap3
                Else
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                ' The three components are zeroed after being combined, so their amounts remain
                ' only in 44Z. This happens even when 44Z was captured.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0

                ' The combined settlement carries neither an exempt nor a taxable split. The
                ' exempt part already accumulated in EX44 by p_44 and p_44A is not changed here.
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function
End Class
