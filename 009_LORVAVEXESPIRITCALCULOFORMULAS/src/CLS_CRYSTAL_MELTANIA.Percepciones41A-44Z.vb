' Computes payroll concept amounts for attendance and productivity bonuses, the savings fund and
' its interest, gasoline vouchers, and the savings-fund returns and liquidations used on
' settlement receipts. Every function reads and writes entries of the same concept collection,
' keyed by code strings, so results pass between formulas through those shared entries. When a
' concept is flagged Capturado, its typed-in Cap values win; otherwise the amount comes from
' worker data, period data, other concepts, yearly accumulations or saved balances. Call order
' matters: a formula only sees values that earlier formulas left in concepts such as DAUS, DIASO,
' DVAC, 40B, 44, 44A, 28, 13 and 71, and 44Z clears 44, 44A and 28 after summing them. Exceptions
' are caught and shown in a message box, so a failing formula can leave its concepts partly
' updated.
Option Explicit On
Imports LORVAVEX.ESPIRIT.CALCULO.DEFINICIONES
Imports LORVAVEX.ESPIRIT.CALCULO.CONSULTAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MODELO.DEFINICIONES
Imports LORVAVEX.ESPIRIT.MODELO_NOM.DEFINICIONES
Imports LORVAVEX.ESPIRIT.TABLAS
Imports LORVAVEX.ESPIRIT.TABLAS02
Imports LORVAVEX.ESPIRIT.SERVICIOS02.CONSULTAS
Partial Public Class CLS_CRYSTAL_MELTANIA
    Implements I_FORMULARIO
#Region "Formulas"
#Region "FORMULAS  2008"
#Region "MARZO 2008"

#End Region
#End Region
#Region "Percepciones"
#Region "41A"
    ''' <summary>
    ''' Attendance bonus. When captured, a nonzero Cap2 wins over Cap1. When not captured, Total
    ''' keeps whatever value the collection already held, and the company 012 month-end bonuses
    ''' below are added on top of it.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                '
                ' Crea y aplica el concepto de premio por asitencia normal
                '
                If .Item("41A").Capturado = True Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If
                ' And is not short-circuiting, so both sides are evaluated. All three position
                ' groups are checked independently, but their codes do not overlap, so at most one
                ' amount is added.
                If (mTRABAJADOR.ClaveCompania.Trim = "012" And mPERIODO.IsMesFin = True) Then

                    ' Mid is 1-based and takes three characters starting at the fifth. For a
                    ' trimmed position key "ABCD610X" it yields "610", which matches the +150
                    ' group rather than this one.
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
                ' 53E receives the final 41A amount, including any month-end bonus.
                .Item("53E").Total = .Item("41A").Total
                ' PGR1 is accumulated with +=, so running this formula twice in one calculation
                ' counts 41A twice.
                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " + ex.Message)
        End Try
    End Function
#End Region
#Region "41B"
    ''' <summary>
    ''' Perfect-attendance bonus. Captured Cap1 wins. Otherwise, only company 005 branch 005 copies
    ''' the captured input Cap1 of concept 40B, not its Total. Other workers keep the existing
    ''' Total.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("41B").Capturado = True Then
                    .Item("41B").Total = .Item("41B").Cap1
                ElseIf mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then

                    .Item("41B").Total = .Item("40B").Cap1

                End If
                .Item("PGR1").Total += .Item("41B").Total
                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " + ex.Message)
        End Try
    End Function
#End Region
#Region "41C"
    ''' <summary>
    ''' Attendance bonus for specific groups. Captured Cap1 is a multiplier of the daily salary, for
    ''' example Cap1 = 2 with SueldoDiario 300 gives 600. Both branches mirror the result into 40B
    ''' as fully taxable. When neither branch applies, 40B is left untouched.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("41C").Capturado = True Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                ElseIf mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.CategoriaFactor = "S" And (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") And (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then
                    'Verifico que NO tenga INMCAPACIDAD por enfermedad, AUSENTISMO, RETARDOS
                    .Item("41C").Total = mTRABAJADOR.SueldoDiario
                    ' Subtraction binds before <>, so the bonus is lost when DAUS and DIASO differ
                    ' or any DIASR is recorded. DAUS 2 and DIASO 2 keep it; DAUS 3 and DIASO 2
                    ' cancel it.
                    If .Item("DAUS").Total - .Item("DIASO").Total <> 0 Or .Item("DIASR").Total <> 0 Then
                        .Item("41C").Total = 0
                    End If
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " + ex.Message)
        End Try
    End Function
#End Region
#Region "41D"
    ''' <summary>
    ''' Captured Cap1 replaces Total, otherwise the existing Total is kept. The amount is added to
    ''' PGR1 and treated as fully taxable.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("41D").Capturado = True Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If
                .Item("PGR1").Total += .Item("41D").Total
                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " + ex.Message)
        End Try
    End Function
#End Region
#Region "41E"
    ''' <summary>
    ''' Same pattern as 41D: captured Cap1 or the existing Total, added to PGR1 and fully taxable.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("41E").Capturado = True Then
                    .Item("41E").Total = .Item("41E").Cap1
                End If
                .Item("PGR1").Total += .Item("41E").Total
                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " + ex.Message)
        End Try
    End Function
#End Region
#End Region
#Region "Deducciones"
#Region "42"
    ''' <summary>
    ''' Savings fund. It computes the amount, a prorated ceiling and the exempt part, stores the
    ''' exempt part in EX42, and adds the taxable remainder to PSGR. MOD_CALCULO "F" removes
    ''' vacation days and clears concepts not flagged IsFiniquito.
    ''' </summary>
    Public Function p_42_FondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, MOD_CALCULO As String)
        Dim Porcentaje As Double
        Dim vFaMax As Double
        Dim vFa As Double
        Dim dtDays As Double
        Dim dVac As Double
        Dim vExen As Double
        Dim vCalcula As Double = 0.0
        Dim vInca As Double
        Dim dDisfrutadas As Double = 0.0
        Dim vSalarioMinimo As Double
        Dim UAplica As Double
        Try
            mPERIODO = mPERIODO
            mTRABAJADOR = mTRABAJADOR
            mCONCEPTOS = mCONCEPTOS
            mANUALES = mANUALES
            ' AplicaUma is compared to the text "SI", while Exento_UMA is used directly as a
            ' condition. The two settings pick the ceiling base and the exemption base
            ' independently.
            vSalarioMinimo = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            UAplica = IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            dVac = mCONCEPTOS.Item("DVAC").Total
            If MOD_CALCULO = "F" Then dVac = 0
            ' The ceiling scales to the days paid. With a base of 100, 100*30*10*0.13 = 3900, and
            ' for 15 paid days 3900/30*15 = 1950.
            vFaMax = vSalarioMinimo * 30 * 10 * 0.13
            vFaMax = vFaMax / 30 * (mCONCEPTOS("DNOM").Total + dVac + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DIASO").Total)
            vExen = UAplica * 30 * 10 * 0.13

            ' The exemption left this month is the full amount minus the EX42 already accumulated,
            ' floored at zero. For example, 3900 - 2500 = 1400, and 3900 - 4000 = -100 becomes 0.
            vExen = vExen - mANUALES.Item("EX42").AcumuladoMensual
            vExen = IIf(vExen <= 0, 0, vExen)

            dtDays = mPERIODO.Dias
            ' Captured path. Cap1 becomes the amount and is counted entirely as exempt, without
            ' applying vFaMax or vExen.
            If mCONCEPTOS.Item("42").Capturado Then
                If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                    mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                    vFa = mCONCEPTOS("42").Total
                Else
                    vFa = 0
                    mCONCEPTOS("42").Total = vFa
                End If
                If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                    vFa = 0
                    mCONCEPTOS("42").Cap1 = vFa
                    mCONCEPTOS("42").Cap2 = vFa
                    mCONCEPTOS("42").Cap3 = vFa
                    mCONCEPTOS.Item("42").Total = vFa
                    mCONCEPTOS.Item("42").Capturado = False
                End If
                mCONCEPTOS.Item("42").Exento = vFa
            Else

                'Verificar si no existe alguna parametrizacion para no pagar el fondo de ahorro
                If InStr(gPARAMS02.NoPagaFondoDepto, "," + mTRABAJADOR.ClaveDepartamento.Trim + ",") Then GoTo Salir
                ' Jumping to Salir skips the remaining steps, so 42, EX42, PSGR and concept 13
                ' keep their previous values.
                If InStr(gPARAMS02.NoPagaFondoPuesto, "," + mTRABAJADOR.ClavePuesto.Trim + ",") Then GoTo Salir

                vInca = mCONCEPTOS.Item("DVIG").Total + dVac + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total

                ' The days counted are DVIG plus vacation, DIASC, DPEND and SEPD, minus the
                ' absences not offset by DIASO. DVIG 15, DAUS 2 and DIASO 1, with the rest zero,
                ' gives 14.
                vCalcula = dVac + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
                dDisfrutadas = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIASO").Total

                vInca = mCONCEPTOS.Item("DVIG").Total + vCalcula - dDisfrutadas

                If vInca <= 0.0 Then vInca = 0.0

                ' Only the first character of the worker type is checked. A type starting with "S"
                ' uses FondoAhorroSp, and any other uses FondoAhorroCp.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    Porcentaje = gPARAMS02.FondoAhorroSp
                Else
                    Porcentaje = gPARAMS02.FondoAhorroCp
                End If

                ' The amount is daily salary × days × rate. For example, 300 × 14 × 0.13 = 546.
                ' Cap1 then stores the day count, not money.
                vFa = mTRABAJADOR.SueldoDiario * vInca * Porcentaje
                mCONCEPTOS.Item("42").Cap1 = vInca
                mCONCEPTOS.Item("42").Total = vFa
                If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                    vFa = 0
                    mCONCEPTOS("42").Cap1 = vFa
                    mCONCEPTOS("42").Cap2 = vFa
                    mCONCEPTOS("42").Cap3 = vFa
                    mCONCEPTOS.Item("42").Total = vFa
                    mCONCEPTOS.Item("42").Capturado = False
                End If
                ' The ceiling is applied only after Total was stored, and the Total written after
                ' the If blocks replaces it with the capped value.
                If vFa > vFaMax Then
                    vFa = vFaMax
                End If
                ' The exempt part is the smaller of the capped amount and the exemption still
                ' available this month.
                If vFa > vExen Then
                    mCONCEPTOS.Item("42").Exento = vExen
                Else
                    mCONCEPTOS.Item("42").Exento = vFa
                End If
            End If
            mCONCEPTOS.Item("42").Total = vFa
            mCONCEPTOS.Item("EX42").Total = mCONCEPTOS.Item("42").Exento
            ' Only the non-exempt part is added to PSGR. With Total 546 and EX42 400, PSGR grows
            ' by 146.
            mCONCEPTOS.Item("PSGR").Total += mCONCEPTOS.Item("42").Total - mCONCEPTOS.Item("EX42").Total

            ' Finiquito-type payrolls end with 42 and EX42 at zero.
            If mPERIODO.TipoNomina = enuTipoNomina.Finiquito Then
                mCONCEPTOS.Item("42").Total = 0
                mCONCEPTOS.Item("EX42").Total = 0
                mCONCEPTOS.Item("42").Exento = 0
                mCONCEPTOS.Item("42").Gravado = 0
            End If

            If mTRABAJADOR.ClaveCompania.Trim = "001" Then
                ' Single quotes in the key are doubled so the DataTable.Select filter string stays
                ' well formed. Only the first matching row's COMP_EJECUTIVA is read, and DBNull
                ' counts as False.
                Dim drs As DataRow() = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" + mTRABAJADOR.Clave.Trim.Replace("'", "''") + "'")
                Dim Ejecutivo As Boolean = False
                If drs.Length > 0 Then
                    Ejecutivo = IIf(IsDBNull(drs(0)("COMP_EJECUTIVA")) = False, drs(0)("COMP_EJECUTIVA"), False)
                End If
                If Ejecutivo = True Then
                    ' For flagged company 001 workers, a positive concept 13 is reduced by the
                    ' savings-fund amount and recomputed as fully taxable. The result can drop
                    ' below zero if 42 exceeds it.
                    If mCONCEPTOS.Item("13").Total > 0 Then
                        mCONCEPTOS.Item("13").Total -= mCONCEPTOS.Item("42").Total
                        mCONCEPTOS.Item("13").Exento = 0
                        mCONCEPTOS.Item("13").Gravado = mCONCEPTOS.Item("13").Total - mCONCEPTOS.Item("13").Exento
                    End If
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " + ex.Message)
        End Try
' Reached both by the normal flow and by the exclusion jumps above.
Salir:
    End Function
#End Region
#Region "42A"
    ''' <summary>
    ''' Savings-fund interest. When captured, the first nonzero of Cap1, Cap2 and Cap3 is taken, and
    ''' all zero gives 0. When not captured, Total is kept. Exento and Gravado are both set to zero.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS.Item("42A")
                If .Capturado = True Then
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
            MessageBox.Show("p_42A_InteresesFondoAhorro : " + ex.Message)
        End Try
    End Function
#End Region
#End Region
#Region "Otros Ingresos"
#Region "43"
    ''' <summary>
    ''' Takes only the worker, period and concept collection. Captured Cap1 or the existing Total is
    ''' added to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_43_ValesGasolina_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("43").Capturado = True Then
                    .Item("43").Total = .Item("43").Cap1
                End If
                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " + ex.Message)
        End Try

    End Function
#End Region
#Region "44"
    ''' <summary>
    ''' Employee savings return. The captured first nonzero Cap is used; otherwise the saved balance
    ''' 54 is used when the lookup returns an entry, and the existing Total is kept when it does
    ''' not.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS.Item("44")
                'formula del recibo de finiquito
                If .Capturado = True Then 'plan propio
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                ElseIf mSALDOS.Item("54") IsNot Nothing Then
                    .Total = mSALDOS.Item("54").Saldo
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function
#End Region
#Region "44A"
    ''' <summary>
    ''' Mirrors 44, using balance 54A for the company portion.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS.Item("44A")
                'formula del recibo de finiquito
                If .Capturado = True Then 'plan propio
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                ElseIf mSALDOS.Item("54A") IsNot Nothing Then
                    .Total = mSALDOS.Item("54A").Saldo
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " + ex.Message)
        End Try
    End Function

#End Region
#Region "43 LiquidacionFondoAhorroTrabajador"
    ''' <summary>
    ''' Writes the same concept 43 used by the gasoline voucher formula. When not captured, 54
    ''' accumulated for the year 10000 with 71 at 2000 gives 10000 - 1000 = 9000. Exento and Gravado
    ''' are left as they were.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS.Item("43")
                'formula del recibo de finiquito
                If .Capturado = True Then 'plan propio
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
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function
#End Region
#Region "43A LiquidacionFondoAhorroEmpresa"
    ''' <summary>
    ''' Company counterpart of the 43 liquidation, built from the accumulated 54A.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS.Item("43A")
                'formula del recibo de finiquito
                If .Capturado = True Then 'plan propio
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
                    ' Division binds before subtraction, so this is accumulated 54A less half of
                    ' concept 71. Exento and Gravado are not set here.
                    .Total = mCONCEPTOS.Item("54A").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " + ex.Message)
        End Try
    End Function
#End Region
#Region "44Z"
    ''' <summary>
    ''' Combines the two savings-fund returns and concept 28 into one line. It must run after 44,
    ''' 44A and 28 have their totals, for example 5000 + 5000 + 200 = 10200.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("44Z").Capturado = True Then
                    ' Unlike the other captured paths, all three Cap values zero leaves the
                    ' existing Total unchanged instead of setting 0.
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
                ' The sources are cleared in both branches, so their amounts appear only once,
                ' inside 44Z.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " + ex.Message)
        End Try
    End Function
#End Region
#End Region
#End Region
End Class
