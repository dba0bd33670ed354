' Computes payroll earnings and two deductions for one worker in one period, and writes each
' result into the concept collection it is given. Each method reads day counts and totals from
' other concepts, rates and limits from gPARAMS02, and month-to-date sums from the annual
' collection, then sets its own concept's Total and usually its Exento and Gravado. A captured
' concept takes its entered amount in place of the formula. Order matters: p_44Z reads and then
' zeroes 44, 44A and 28, d_53 reads or overwrites concept 45, and p_42 and p_45 add their taxed
' part to PSGR on every run. Any exception is shown in a message box, and whatever the method had
' written before it failed stays in the collection.
Imports System
Imports System.Math
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO
Partial Public Class CLS_SOLBENO


#Region "INGRESOS"

    '*******************************************************************************
    '  PRIMA DE PUNTUALIDAD
    '*******************************************************************************
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' No value is ever assigned to the function's return, so the caller gets Nothing and the
        ' result lives only in concept 40.
        Try

            With mTRABAJADOR

                ' When AplicaUma is "SI" the daily UMA is the unit for the limit, and otherwise
                ' the minimum wage is.
                Dim kUma As Double = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim kSMG As Double = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' PROPORCIONAL
                Dim mDNOM As Double = mCONCEPTOS.Item("DNOM").Total  'DIAS DE SUELDO + PRIMApv + PRIMAda
                ' The limit is one unit per paid day. For example, kUma 100 and DNOM 15 give a
                ' limit of 1500.
                Dim mTOPES As Double = kUma * mDNOM

                With mCONCEPTOS.Item("40")


                    ' Inside this block a leading dot refers to concept 40, not to the worker from
                    ' the outer With.
                    If .Capturado Then
                        .Total = .Cap1

                    Else

                        '--- BUSCANDO EXCLUSIONES
                        Dim ubicaP As Integer = 0
                        ' The exclusion list must be comma-delimited with a leading and trailing
                        ' comma. For example, ",12,34," matches worker key 12, but worker key 1
                        ' gets no match because ",1," is searched for.
                        ubicaP = InStr(gPARAMS02.Trab_p_punt, "," & mTRABAJADOR.Clave.Trim & ",")
                        ' An excluded worker leaves concept 40 untouched, so Total, Exento and
                        ' Gravado keep whatever values they had before this call.
                        If ubicaP <> 0 Then Exit Function

                        Dim mDVIG As Double  'DIAS TRABAJADOS

                        ' When PagoVigencia is "NO", absence days (DAUS) are taken off the days
                        ' counted.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            mDVIG = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total - mCONCEPTOS.Item("DAUS").Total
                        Else
                            mDVIG = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                        End If

                        Dim mDINC As Double = mCONCEPTOS.Item("01").Total
                        Dim mDINCS As Double = mCONCEPTOS.Item("02").Total

                        ' The premium days are the sum of the totals of concepts 01 and 02.
                        Dim mDiasPunt As Double = mDINC + mDINCS
                        ' CategoriaFactor "C" selects the C parameters and any other value selects
                        ' the S parameters. A positive per-day rate is multiplied by the days, and
                        ' a rate of zero or less falls back to the flat amount.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioPuntualidadCp > 0 Then
                                .Total = mDiasPunt * gPARAMS02.PremioPuntualidadCp
                            Else
                                .Total = gPARAMS02.PremioPuntualidadCc
                            End If
                        Else
                            If gPARAMS02.PremioPuntualidadSp > 0 Then
                                .Total = mDiasPunt * gPARAMS02.PremioPuntualidadSp
                            Else
                                .Total = gPARAMS02.PremioPuntualidadSc
                            End If
                        End If

                        ' A result equal to the limit or above it is cut to the limit. For
                        ' example, 20 days at 90 gives 1800, which becomes 1500 with the limit
                        ' above.
                        If .Total >= mTOPES Then .Total = mTOPES

                    End If

                    ' The whole premium is taxed, and this also applies to a captured amount.
                    .Exento = 0
                    .Gravado = .Total - .Exento

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try

    End Function

    '*******************************************************************************
    '  PRIMA DE ASISTENCIA
    '*******************************************************************************
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mTRABAJADOR

                ' As in p_40, AplicaUma "SI" picks the daily UMA as the unit and anything else
                ' picks the minimum wage, multiplied by DNOM for the limit.
                Dim kUma As Double = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim kSMG As Double = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' PROPORCIONALES
                Dim mDNOM As Double = mCONCEPTOS.Item("DNOM").Total  'DIAS DE SUELDO + PRIMApv + PRIMAda
                Dim mTOPES As Double = kUma * mDNOM

                With mCONCEPTOS.Item("41")
                    If .Capturado Then
                        .Total = .Cap1
                    Else
                        '--- BUSCANDO EXCLUSIONES
                        Dim ubicaE As Integer = 0
                        ubicaE = InStr(gPARAMS02.Trab_p_asis, "," & mTRABAJADOR.Clave.Trim & ",")

                        ' An excluded worker returns here, and concept 41 keeps the values it
                        ' already had.
                        If ubicaE <> 0 Then Exit Function

                        Dim mDVIG As Double  'DIAS TRABAJADOS

                        ' When PagoVigencia is "NO", DAUS is subtracted. For example, DVIG 15,
                        ' SEPD 0, DPEND 0 and DAUS 1 give 14 days.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            mDVIG = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total - mCONCEPTOS.Item("DAUS").Total
                        Else
                            mDVIG = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                        End If

                        If Mid$(mPERIODO.Categoria, 1, 1) = "Q" Then
                        ElseIf Mid$(mPERIODO.Categoria, 1, 1) = "S" Then
                        End If

                        ' The base is the daily wage times the counted days. For example, 400 × 14
                        ' = 5600.
                        Dim mTOTAL As Double = mTRABAJADOR.SueldoDiario * mDVIG

                        ' A positive rate is applied to the wage base, for example 5600 × 0.1 =
                        ' 560. A rate of zero or less pays the flat amount for the worker's
                        ' category.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioAsistenciaCp > 0 Then
                                .Total = mTOTAL * gPARAMS02.PremioAsistenciaCp
                            Else
                                .Total = gPARAMS02.PremioAsistenciaCc
                            End If

                        Else
                            If gPARAMS02.PremioAsistenciaSp > 0 Then
                                .Total = mTOTAL * gPARAMS02.PremioAsistenciaSp
                            Else
                                .Total = gPARAMS02.PremioAsistenciaSc
                            End If
                        End If

                        ' The amount is capped at kUma × DNOM, so with 100 × 15 = 1500 the 560
                        ' above is kept.
                        If .Total >= mTOPES Then .Total = mTOPES

                    End If
                    ' All of concept 41 is taxed, whether it was captured or computed.
                    .Exento = 0
                    .Gravado = .Total - .Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

    '*******************************************************************************
    '  FONDO DE AHORRO
    '*******************************************************************************
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        Dim Importe As Double = 0
        Try

            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        With mANUALES

                            ' The limit on the paid amount uses AplicaUma, while the limit on the
                            ' exempt part uses the separate Exento_UMA flag.
                            Dim kUma As Double = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim kUmaEx As Double = IIf(mCONCEPTOS("42").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            Dim mDAUS As Double
                            Dim mDVAC As Double

                            Dim mDVIG As Double
                            Dim mDIASC As Double

                            Dim JMSS As Double

                            mDVAC = mCONCEPTOS.Item("DVAC").Total
                            ' In mode "F", vacation days are not counted in either the paid limit
                            ' or the days.
                            If MOD_CALCULO = "F" Then mDVAC = 0

                            ' TOPES MAXIMOS
                            Dim sTOPE As Double = kUma * 30.4 * 10 * 0.13
                            ' The paid limit is kUma × 30.4 × 10 × 0.13 spread over 30 days and
                            ' applied to the period's counted days. For example, kUma 100 gives
                            ' 3952, and over 15 days that becomes 1976.
                            sTOPE = sTOPE / 30 * (mCONCEPTOS.Item("DNOM").Total + mDVAC + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIASO").Total)

                            ' The exempt limit is the same product on a 30-day basis, less what
                            ' concept EX42 has already accumulated this month. For example, 3900
                            ' less 1000 leaves 2900.
                            Dim xTOPE As Double = kUmaEx * 30 * 10 * 0.13
                            xTOPE = xTOPE - mANUALES.Item("EX42").AcumuladoMensual
                            ' An exempt limit that is already used up becomes 0, never negative.
                            xTOPE = IIf(xTOPE <= 0, 0, xTOPE)
                            Dim mDiasPeriodo = mPERIODO.Dias

                            ' A captured amount is not capped by sTOPE, and only its exempt part
                            ' is limited by xTOPE.
                            If mCONCEPTOS.Item("42").Capturado = True Then
                                mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                                Importe = mCONCEPTOS.Item("42").Total
                                ' In mode "F", a concept not marked IsFiniquito has its captures
                                ' cleared and its capture flag reset, so the amount and the exempt
                                ' part both end at 0.
                                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                    Importe = 0
                                    mCONCEPTOS.Item("42").Cap1 = Importe
                                    mCONCEPTOS.Item("42").Cap2 = Importe
                                    mCONCEPTOS.Item("42").Cap3 = Importe
                                    mCONCEPTOS.Item("42").Total = Importe
                                    mCONCEPTOS("42").Capturado = False
                                End If

                                ' Tope de exenciones
                                If Importe > xTOPE Then
                                    mCONCEPTOS("42").Exento = xTOPE
                                Else
                                    mCONCEPTOS("42").Exento = Importe
                                End If
                            Else
                                ' EXCLUSIONES
                                Dim ubicaDep As Integer = 0
                                Dim ubicaPue As Integer = 0
                                ' The department and position lists follow the same ",key,"
                                ' matching as the other exclusions. A match returns before the
                                ' final lines, so 42, EX42 and PSGR are left unchanged.
                                ubicaDep = InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",")
                                If ubicaDep <> 0 Then Exit Function
                                ubicaPue = InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",")
                                If ubicaPue <> 0 Then Exit Function

                                ' VARIABLES
                                mDVIG = mCONCEPTOS.Item("DVIG").Total + mDVAC + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                                mDIASC = mDVAC + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
                                mDAUS = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIASO").Total
                                ' Counted days are DVIG + DVAC + DIASC + DPEND + SEPD − (DAUS −
                                ' DIASO). For example, 15 + 0 + 0 + 0 + 0 − (2 − 0) = 13.
                                mDVIG = mCONCEPTOS.Item("DVIG").Total + mDIASC - mDAUS

                                ' More absences than days give zero days rather than a negative
                                ' amount.
                                If mDVIG <= 0 Then mDVIG = 0
                                ' Only the first character of TipoTrabajador is tested, and "S"
                                ' selects FondoAhorroSp while any other value selects
                                ' FondoAhorroCp.
                                If Mid$(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                    Dim mFAS As Double = gPARAMS02.FondoAhorroSp 'sindicalizados protegidos
                                    JMSS = mFAS
                                Else
                                    Dim mFAC As Double = gPARAMS02.FondoAhorroCp
                                    JMSS = mFAC
                                End If
                                ' With a daily wage of 500, 13 days and a rate of 0.1, the amount
                                ' is 650.
                                Importe = mTRABAJADOR.SueldoDiario * mDVIG * JMSS
                                ' Cap1 keeps the counted days rather than an amount, so a later
                                ' capture read from Cap1 would treat them as money.
                                mCONCEPTOS.Item("42").Cap1 = mDVIG
                                mCONCEPTOS.Item("42").Total = Importe

                                ' This is the same mode "F" reset as in the captured branch,
                                ' applied after the formula.
                                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                    Importe = 0
                                    mCONCEPTOS.Item("42").Cap1 = Importe
                                    mCONCEPTOS.Item("42").Cap2 = Importe
                                    mCONCEPTOS.Item("42").Cap3 = Importe
                                    mCONCEPTOS.Item("42").Total = Importe
                                    mCONCEPTOS("42").Capturado = False
                                End If

                                ' TOPE EXENCION
                                If Importe > sTOPE Then
                                    ' The cap changes only the local amount. Concept 42's Total is
                                    ' overwritten with it below.
                                    Importe = sTOPE
                                End If

                                ' Controla limite de Exencion
                                If Importe > xTOPE Then
                                    mCONCEPTOS("42").Exento = xTOPE
                                Else
                                    mCONCEPTOS("42").Exento = Importe
                                End If
                            End If

                        End With
                    End With
                End With
            End With

            ' Both branches end here, so the final Total is the amount after the caps and resets
            ' above.
            mCONCEPTOS("42").Total = Importe
            ' EX42 receives the exempt part. Its monthly accumulation is what later calls subtract
            ' from xTOPE.
            mCONCEPTOS("EX42").Total = mCONCEPTOS("42").Exento

            ' Only the taxed part is added to PSGR, and because it is added rather than assigned,
            ' each extra run in the same calculation adds it again.
            mCONCEPTOS("PSGR").Total += mCONCEPTOS("42").Total - mCONCEPTOS("EX42").Total


        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

    ' ***********************************************************************
    ' DEVOLUCION FONDO AHORRO TRABABAJADOR
    '***************************
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' The concept object is read once and changed in place, so the changes are seen
            ' through mCONCEPTOS.
            Dim concepto As CLS_CONCEPTO = mCONCEPTOS("44")
            ' For a captured concept, the first nonzero capture among Cap1, Cap2 and Cap3 is used,
            ' and 0 is used when all three are zero.
            If concepto.Capturado Then
                If concepto.Cap1 <> 0 Then
                    concepto.Total = concepto.Cap1
                ElseIf concepto.Cap2 <> 0 Then
                    concepto.Total = concepto.Cap2
                ElseIf concepto.Cap3 <> 0 Then
                    concepto.Total = concepto.Cap3
                Else
                    concepto.Total = 0
                End If
            Else
                ' Without a captured amount, the balance of saldo 54 is paid. When that balance is
                ' missing, Total keeps its prior value.
                If mSALDOS("54") IsNot Nothing Then
                    concepto.Total = mSALDOS("54").Saldo
                End If
            End If
            ' Both the exempt part and the taxed part are set to zero, so this payment adds to
            ' neither.
            concepto.Exento = 0
            concepto.Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' This is the same logic as p_44, applied to concept 44A and balance 54A.
            Dim concepto As CLS_CONCEPTO = mCONCEPTOS("44A")
            If concepto.Capturado Then
                If concepto.Cap1 <> 0 Then
                    concepto.Total = concepto.Cap1
                ElseIf concepto.Cap2 <> 0 Then
                    concepto.Total = concepto.Cap2
                ElseIf concepto.Cap3 <> 0 Then
                    concepto.Total = concepto.Cap3
                Else
                    concepto.Total = 0
                End If
            Else
                If mSALDOS("54A") IsNot Nothing Then
                    concepto.Total = mSALDOS("54A").Saldo
                End If
            End If
            concepto.Exento = 0
            concepto.Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    '********************************************************************************************************
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A capture whose three amounts are all zero leaves Total unchanged here, while
                ' p_44 would set it to 0.
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' Without a capture, concept 44Z collects the current totals of 44, 44A and
                    ' 28, so those must already be computed before this runs.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If

                ' After they are collected, these three are zeroed, and the amounts remain only in
                ' 44Z.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0

                ' The collected amount has both its exempt part and its taxed part set to zero.
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function

    ' ***********************************************************************
    ' VALES DE DESPENSA
    ' ***********************************************************************
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        With mANUALES

                            'MENSUALES
                            Dim mDVIG As Double
                            Dim mDVAC As Double
                            Dim mDPEND As Double
                            Dim mSEPD As Double

                            ' VARIABLES
                            mDVIG = mCONCEPTOS.Item("DVIG").Total  'DIAS TRABAJADOS
                            mDVAC = mCONCEPTOS.Item("DVAC").Total   'DIAS DE VACACIONES
                            mSEPD = mCONCEPTOS.Item("SEPD").Total    '% INICIO DE FALTAS O PERMISOS

                            mDPEND = mCONCEPTOS.Item("DPEND").Total  ' DIAS PENDIENTES DE GOZAR OT PAGADOS

                            ' DIASO reduces the absences, so those days count as paid.
                            Dim mDAUS As Double = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIASO").Total
                            Dim mDNOM As Double = mDVIG + mDVAC + mSEPD + mDPEND - mDAUS

                            ' When the worker was hired within the period, the days become the
                            ' calendar days from hire to period end, inclusive. For example, hired
                            ' on the 10th with the period ending on the 15th gives 6 days.
                            If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                                mDNOM = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                            End If

                            ' These are the same day counts accumulated earlier in the month, read
                            ' from the annual collection.
                            Dim mDVIGA As Double = mANUALES.Item("DVIG").AcumuladoMensual   'DIAS Pagados
                            Dim mDVACA As Double = mANUALES.Item("DVAC").AcumuladoMensual   'DIAS Pendientes
                            Dim mSEPDA As Double = mANUALES.Item("SEPD").AcumuladoMensual   'DIAS Pendientes
                            Dim mDPENDA As Double = mANUALES.Item("DPEND").AcumuladoMensual  ' DIAS PENDIENTES DE GOZAR OT PAGADOS

                            Dim mDAUSA As Double = mANUALES.Item("DAUS").AcumuladoMensual - mANUALES.Item("DIASO").AcumuladoMensual
                            Dim mDNOMA As Double = mDVIGA + mDVACA + mSEPDA + mDPENDA - mDAUSA

                            ' The days cover the whole month so far, meaning this period plus the
                            ' earlier periods of the same month.
                            Dim mSUMA As Double = mDNOM + mDNOMA
                            Dim dInicioMes As Date = mPERIODO.FechaInicial
                            Dim dXX As Double = DateTime.DaysInMonth(Year(dInicioMes), Month(dInicioMes))

                            ' TOPES MAXIMOS
                            Dim kUma As Double = IIf(mCONCEPTOS("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim kUmaEx As Double = IIf(mCONCEPTOS("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                            ' TOPES MAXIMOS MENSUALES
                            Dim sTOPE As Double = kUma * 30.4
                            ' The paid limit is kUma × 30.4 per 30 days. For example, kUma 100 and
                            ' 30 days give 3040.
                            sTOPE = sTOPE / 30 * mSUMA
                            ' The exempt limit is kUmaEx × 30 less the exempt amount EX49 has
                            ' accumulated this month, and it is floored at 0 on the next lines.
                            Dim xTOPE As Double = kUmaEx * 30
                            xTOPE = xTOPE - mANUALES.Item("EX49").AcumuladoMensual
                            xTOPE = IIf(xTOPE <= 0, 0, xTOPE)

                            Dim Importe As Double = 0
                            Dim mPORC As Double

                            ' A capture on either concept 45 or deduction 53 replaces the formula.
                            If mCONCEPTOS.Item("45").Capturado Or mCONCEPTOS.Item("53").Capturado Then

                                ' A captured amount is not capped by sTOPE. Only its exempt part
                                ' is limited. A captured deduction 53 is the amount d_53 pays on 45.
                                Importe = IIf(mCONCEPTOS.Item("53").Capturado, mCONCEPTOS.Item("53").Cap1, mCONCEPTOS.Item("45").Cap1)

                                ' Controla limite de Exencion
                                If Importe > xTOPE Then
                                    mCONCEPTOS("45").Exento = xTOPE
                                Else
                                    mCONCEPTOS("45").Exento = Importe
                                End If

                            Else
                                ' The formula pays only in a period flagged IsMesFin. Any other
                                ' period leaves Importe at 0, and nothing is written.
                                If mPERIODO.IsMesFin Then 'para quincenales y quincena de aguinaldo

                                    ' CategoriaFactor "C" uses ValesDespensaCp and any other value
                                    ' uses ValesDespensaSp. For example, 400 × 30 × 0.1 = 1200,
                                    ' which is below the 3040 limit.
                                    mPORC = IIf(mTRABAJADOR.CategoriaFactor.Trim = "C", gPARAMS02.ValesDespensaCp, gPARAMS02.ValesDespensaSp)
                                    Importe = mTRABAJADOR.SueldoDiario * mSUMA * mPORC

                                    ' TOPE EXENCION
                                    If Importe > sTOPE Then
                                        Importe = sTOPE
                                    End If


                                    ' Controla limite de Exencion
                                    If Importe > xTOPE Then
                                        mCONCEPTOS("45").Exento = xTOPE
                                    Else
                                        mCONCEPTOS("45").Exento = Importe
                                    End If

                                End If
                            End If

                            '*******************************************

                            If Importe > 0 Then
                                ' An amount of zero or less leaves concept 45, EX49 and PSGR
                                ' untouched, even when an exempt part was set above.
                                mCONCEPTOS("45").Total = Importe
                                mCONCEPTOS("EX49").Total = mCONCEPTOS("45").Exento
                                ' The taxed part is added to PSGR cumulatively, so p_45 should run
                                ' only once per calculation.
                                mCONCEPTOS("PSGR").Total += mCONCEPTOS.Item("45").Total - mCONCEPTOS.Item("45").Exento
                            End If


                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ' ************************************************************************
    ' SUBSIDIO POR INCAPACIDAD
    ' SUBSIDIO ENFERMEDAD
    ' ************************************************************************
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Without a capture, Total keeps whatever value it had before this call.
                If .Item("46").Capturado Then
                    .Item("46").Total = .Item("46").Cap1
                End If
                ' The whole amount is treated as taxed.
                .Item("46").Exento = 0
                .Item("46").Gravado = .Item("46").Total - .Item("46").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)

        End Try

    End Function

    ' ************************************************************************
    ' AJUSTE 
    ' Incapacidades
    ' ************************************************************************
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a captured amount is applied here, and Exento and Gravado are not touched.
                If .Item("890Z").Capturado Then
                    .Item("890Z").Total = .Item("890Z").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    '**************************************************************************************************
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' As with 890Z, only a captured amount sets Total, and otherwise the prior value
                ' is kept.
                If .Item("590Z").Capturado Then
                    .Item("590Z").Total = .Item("590Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    '*******************************************************************************
    '* CREDITO AL PAGO DE SUELDO NETO Art 80
    '*******************************************************************************
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Without a capture, the prior Total is kept, and all of it is treated as taxed.
                If .Item("50").Capturado Then
                    .Item("50").Total = .Item("50").Cap1
                End If
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_ : " & ex.Message)
        End Try
    End Function

    '**************************************************************************************************
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                    ' A captured deduction also overwrites the voucher earning so the two match.
                    ' p_45_ValesDespensa has already split this amount.
                    .Item("45").Total = .Item("53").Cap1
                Else
                    ' Without a capture, the deduction mirrors concept 45's Total, so
                    ' p_45_ValesDespensa must run first.
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
