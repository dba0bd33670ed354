' Computes a group of per-worker pay concepts by reading and overwriting entries of the shared
' concept collection, keyed by code strings. Most methods follow one pattern. When the concept is
' marked Capturado, the amount comes from a captured value; otherwise it is computed from day
' counts, salary, parameters in gPARAMS02, monthly or annual accumulations, or saldos. Exento and
' Gravado are then set, and running totals such as PGR1 or PSGR are increased. Methods depend on
' each other's output, for example p_44Z_LIQFAEMPTRAB_ consumes and zeroes the totals left by p_44
' and p_44A. Any exception is caught and shown in a MessageBox, so earlier writes stay in place.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Data.SqlClient
Imports LORVAVEX.ZALBENO.CALCULO.FORMULAS.CONCEPTOS
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
    Partial Public Class CLS_VELNOTRO
        Implements I_FORMULARIO


        ''' <summary>
        ''' 41C_PREMIO_ASISTENCIA_CC_
        ''' </summary>
        Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            ' Captured case: Total is Cap1 multiplied by the worker's daily salary, for example
            ' Cap1 2 and SueldoDiario 300 give 600.
            Try
                With mCONCEPTOS
                    Dim TRABAJADOR As CLS_TRABAJADORc
                    TRABAJADOR = mTRABAJADOR

                    If .Item("41C").Capturado = True Then
                        .Item("41C").Total = .Item("41C").Cap1 * TRABAJADOR.SueldoDiario
                        ' The same amount is copied into 40B with no exempt part, so 40B's Gravado
                        ' equals its Total.
                        .Item("40B").Total = .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    End If

                    ' PGR1 is added to on every call, even when 41C is not captured, using
                    ' whatever Total 41C already holds; calling this method twice for one worker
                    ' adds the amount twice.
                    .Item("PGR1").Total += .Item("41C").Total
                    ' Exento is forced to 0, so Gravado always equals Total.
                    .Item("41C").Exento = 0
                    .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' 41D_PREMIO_PRODUCTIVIDAD_
        ''' </summary>
        Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS
                    ' Unlike 41C, the captured Cap1 is taken as the amount itself, not multiplied
                    ' by salary.
                    If .Item("41D").Capturado = True Then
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
        ''' <summary>
        ''' 41E_PRODUCTIVIDAD_VENTAS_
        ''' </summary>
        Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try

                With mCONCEPTOS
                    ' Same pattern as 41D: captured Cap1 becomes Total, the full Total is added to
                    ' PGR1, and all of it is Gravado.
                    If .Item("41E").Capturado = True Then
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
        ''' <summary>
        ''' Computes concept 42 (SDIQ) and its exempt part. A captured amount is used as given.
        ''' Otherwise the amount is computed from days and category parameters, and then capped by a
        ''' prorated ceiling. In both cases the exempt part is limited by a monthly allowance
        ''' reduced by what EX42 already accumulated this month.
        ''' </summary>
        Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
            Dim SDIQ As Double
            Dim mDias As Double
            Dim DiasImss As Double
            Dim UMA_MES As Double
            Dim UMA_DIA As Double
            Dim F_AHO As Double
            Dim CalculoAhorro As Double
            Dim TotalDiasMes As Double
            Dim DiasCapturados As Double
            Dim DiasAumentoIR As Double
            Dim DiasDisminucionIR As Double
            Dim CotizacionIR As Double
            Try
                Dim m_PERIODO As CLS_PERIODO
                Dim cTRABAJADOR As CLS_TRABAJADORc

                Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                Dim cANUALES As CLS_COLLECTION_CONCEPTOS
                m_PERIODO = mPERIODO
                cTRABAJADOR = mTRABAJADOR
                cCONCEPTOS = mCONCEPTOS
                cANUALES = mANUALES

                '----01032007
                UMA_DIA = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' Two separate switches choose the base for the ceiling and for the exempt limit.
                ' AplicaUma is compared to the string "SI", while Exento_UMA is a boolean; each
                ' picks UMA_Diario or SalarioMinimoDf.
                UMA_MES = IIf(mCONCEPTOS.Item("42").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                '----06032007
                CotizacionIR = IIf(Mid(m_PERIODO.Categoria, 1, 1) = "S", 7, 15)

                ' CotizacionIR was just set to 7 when the period category starts with "S", else
                ' 15; it is later used as a divisor in the fixed-amount branches. The month is
                ' always taken as 30 days here.
                TotalDiasMes = 30
                DiasCapturados = 0
                DiasImss = 0
                DiasAumentoIR = 0
                DiasDisminucionIR = 0

                ' DVAC days count toward the fund except in MOD_CALCULO "F", where they are
                ' dropped from both the ceiling and the day count.
                DiasCapturados = cCONCEPTOS.Item("DVAC").Total
                If MOD_CALCULO = "F" Then
                    DiasCapturados = 0
                End If


                ' The ceiling is UMA_DIA × 30 × 10 × 0.13 = UMA_DIA × 39 per month, prorated per
                ' day over DNOM + DVAC + SEPD + DPEND + DIASO. Example: UMA_DIA 100 gives 3900,
                ' 130 per day, and 15 days give 1950.
                CalculoAhorro = UMA_DIA * TotalDiasMes * 10 * 0.13
                CalculoAhorro = (CalculoAhorro / 30) * (cCONCEPTOS.Item("DNOM").Total + DiasCapturados + cCONCEPTOS.Item("SEPD").Total + cCONCEPTOS.Item("DPEND").Total + cCONCEPTOS.Item("DIASO").Total)

                'EXENTO
                F_AHO = UMA_MES * TotalDiasMes * 10 * 0.13
                ' The exempt limit uses the same formula with UMA_MES, minus the EX42 already
                ' accumulated this month, floored at 0. Example: 3900 − 2500 = 1400 still exempt.
                F_AHO = F_AHO - cANUALES.Item("EX42").AcumuladoMensual
                F_AHO = IIf(F_AHO <= 0, 0, F_AHO)

                mDias = m_PERIODO.Dias

                ' Captured path: Cap1 is the amount, and neither the CalculoAhorro ceiling nor the
                ' department and position exclusions apply.
                If mCONCEPTOS.Item("42").Capturado = True Then
                    mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                    SDIQ = mCONCEPTOS.Item("42").Total
                    ' In MOD_CALCULO "F", a concept not flagged IsFiniquito is wiped: all captures
                    ' and Total become 0 and Capturado is cleared, so the exempt part below
                    ' becomes 0.
                    If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                        SDIQ = 0
                        mCONCEPTOS.Item("42").Cap1 = SDIQ
                        mCONCEPTOS.Item("42").Cap2 = SDIQ
                        mCONCEPTOS.Item("42").Cap3 = SDIQ
                        mCONCEPTOS.Item("42").Total = SDIQ
                        mCONCEPTOS.Item("42").Capturado = False
                    End If

                    ' Exento is the smaller of the amount and the remaining monthly limit.
                    If SDIQ > F_AHO Then
                        cCONCEPTOS.Item("42").Exento = F_AHO
                    Else
                        cCONCEPTOS.Item("42").Exento = SDIQ
                    End If
                Else

                    'FONDO DE AHORRO PARA ABAJO DE PUESTO
                    If InStr(gPARAMS02.NoPagaFondoDepto, "," & cTRABAJADOR.ClaveDepartamento.Trim & ",") Then Exit Function
                    ' Exclusion lists are matched as comma-wrapped keys, for example clave "20" is
                    ' found in ",10,20,". For this to work, the list must start and end with a
                    ' comma. A match returns before anything is written, so 42, EX42 and PSGR keep
                    ' their prior values.
                    If InStr(gPARAMS02.NoPagaFondoPuesto, "," & cTRABAJADOR.ClavePuesto.Trim & ",") Then Exit Function

                    DiasImss = cCONCEPTOS.Item("DVIG").Total + DiasCapturados + cCONCEPTOS.Item("SEPD").Total + cCONCEPTOS.Item("DPEND").Total + cCONCEPTOS.Item("DIASO").Total

                    ' Days added are DVAC (zero in "F" mode), DIASC, DPEND and SEPD. Days removed
                    ' are DAUS net of DIASO.
                    DiasAumentoIR = DiasCapturados + cCONCEPTOS.Item("DIASC").Total + cCONCEPTOS.Item("DPEND").Total + cCONCEPTOS.Item("SEPD").Total
                    DiasDisminucionIR = cCONCEPTOS.Item("DAUS").Total - cCONCEPTOS.Item("DIASO").Total


                    ' Example: DVIG 15, nothing added, DAUS 2 and DIASO 1 give 15 − 1 = 14 days,
                    ' and any negative result is floored to 0.
                    DiasImss = (cCONCEPTOS.Item("DVIG").Total + DiasAumentoIR) - DiasDisminucionIR


                    If DiasImss <= 0 Then DiasImss = 0
                    ' Category S has two modes. In percentage mode (Sp > 0, Sc = 0), SDIQ is
                    ' SueldoDiario × days × Sp. In fixed mode (Sp = 0, Sc > 0), Sc is divided by 7
                    ' or 15 to get a daily amount: Sc 150 in an "S" period gives 150 / 7 × 7 days
                    ' = 150. If both or neither are set, SDIQ stays 0.
                    Select Case cTRABAJADOR.CategoriaFactor
                        Case "S"
                            If gPARAMS02.FondoAhorroSp > 0 And gPARAMS02.FondoAhorroSc = 0 Then
                                CotizacionIR = gPARAMS02.FondoAhorroSp
                                SDIQ = cTRABAJADOR.SueldoDiario * DiasImss * CotizacionIR
                            End If
                            If gPARAMS02.FondoAhorroSp = 0 And gPARAMS02.FondoAhorroSc > 0 Then
                                CotizacionIR = gPARAMS02.FondoAhorroSc / CotizacionIR
                                SDIQ = (CotizacionIR) * DiasImss
                            End If
                    End Select

                    ' Category C mirrors the S logic, using FondoAhorroCp and FondoAhorroCc.
                    Select Case cTRABAJADOR.CategoriaFactor
                        Case "C"
                            If gPARAMS02.FondoAhorroCp > 0 And gPARAMS02.FondoAhorroCc = 0 Then
                                CotizacionIR = gPARAMS02.FondoAhorroCp
                                SDIQ = cTRABAJADOR.SueldoDiario * DiasImss * CotizacionIR
                            End If
                            If gPARAMS02.FondoAhorroCp = 0 And gPARAMS02.FondoAhorroCc > 0 Then
                                CotizacionIR = gPARAMS02.FondoAhorroCc / CotizacionIR
                                SDIQ = (CotizacionIR) * DiasImss
                            End If
                    End Select


                    ' Cap1 records the computed day count even though the concept was not
                    ' captured.
                    cCONCEPTOS.Item("42").Cap1 = DiasImss

                    If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                        SDIQ = 0
                        mCONCEPTOS.Item("42").Cap1 = SDIQ
                        mCONCEPTOS.Item("42").Cap2 = SDIQ
                        mCONCEPTOS.Item("42").Cap3 = SDIQ
                        mCONCEPTOS.Item("42").Total = SDIQ
                        mCONCEPTOS.Item("42").Capturado = False
                    End If
                    ' The computed amount never exceeds the prorated ceiling CalculoAhorro.
                    If SDIQ > CalculoAhorro Then
                        SDIQ = CalculoAhorro
                    End If

                    If SDIQ > F_AHO Then
                        cCONCEPTOS.Item("42").Exento = F_AHO
                    Else
                        cCONCEPTOS.Item("42").Exento = SDIQ
                    End If
                End If

                ' Both paths meet here. Example: SDIQ 2000 with a limit of 1400 gives Exento 1400
                ' and EX42 1400, and PSGR grows by the non-exempt 600.
                cCONCEPTOS.Item("42").Total = SDIQ
                'CONCEPTO DE EXENTO PARA EL TOTAL EXENTO DE PER426
                cCONCEPTOS.Item("EX42").Total = cCONCEPTOS.Item("42").Exento

                cCONCEPTOS.Item("PSGR").Total += cCONCEPTOS.Item("42").Total - cCONCEPTOS.Item("EX42").Total

                'LIMPIEZA FINAL DE SIEMPRE EN VACACIONES POR FONDO DE AHORRO
                If m_PERIODO.TipoNomina = 6 Then
                    ' For TipoNomina 6, the 42 and EX42 amounts and the 42 Exento/Gravado split
                    ' are cleared after being computed.
                    cCONCEPTOS.Item("42").Total = 0
                    cCONCEPTOS.Item("EX42").Total = 0
                    cCONCEPTOS.Item("42").Exento = 0
                    cCONCEPTOS.Item("42").Gravado = 0
                End If
            Catch ex As Exception
                MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
            End Try
        End Function


        Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                'Diccionario 42A
                Dim cINTERES As CLS_CONCEPTO = mCONCEPTOS.Item("42A")
                ' Captured Total is the first nonzero of Cap1, Cap2, Cap3, or 0 if all three are
                ' zero. When not captured, the existing Total is kept.
                If cINTERES.Capturado = True Then
                    If cINTERES.Cap1 <> 0 Then
                        cINTERES.Total = cINTERES.Cap1
                    ElseIf cINTERES.Cap2 <> 0 Then
                        cINTERES.Total = cINTERES.Cap2
                    ElseIf cINTERES.Cap3 <> 0 Then
                        cINTERES.Total = cINTERES.Cap3
                    Else
                        cINTERES.Total = 0
                    End If
                End If
                ' Neither an exempt nor a taxed part is assigned, and no running total is
                ' increased.
                cINTERES.Exento = 0
                cINTERES.Gravado = 0
            Catch ex As Exception
                MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
            End Try
        End Function

        Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    ' Same pattern as 41D, with a shorter signature that takes only the worker,
                    ' period and concepts.
                    If .Item("43").Capturado = True Then
                        .Item("43").Total = .Item("43").Cap1
                    End If

                    .Item("PGR1").Total += .Item("43").Total
                    .Item("43").Exento = 0
                    .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
            End Try
        End Function

        Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            'DEVOLUCION DE FONDO DE AHORRO DEL TRABAJADOR
            Try
                Dim cAHO As CLS_CONCEPTO = mCONCEPTOS.Item("44")
                ' Captured: the first nonzero capture wins. Otherwise the amount is the saldo "54"
                ' when that saldo exists; if it does not, Total is left as it was.
                If cAHO.Capturado = True Then
                    If cAHO.Cap1 <> 0 Then
                        cAHO.Total = cAHO.Cap1
                    ElseIf cAHO.Cap2 <> 0 Then
                        cAHO.Total = cAHO.Cap2
                    ElseIf cAHO.Cap3 <> 0 Then
                        cAHO.Total = cAHO.Cap3
                    Else
                        cAHO.Total = 0
                    End If
                Else
                    If mSALDOS.Item("54") IsNot Nothing Then
                        cAHO.Total = mSALDOS.Item("54").Saldo
                    End If
                End If
                cAHO.Exento = 0
                cAHO.Gravado = 0
            Catch ex As Exception
                MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
            End Try
        End Function

        Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            'DEVOLUCION DE FONDO DE AHORRO DE LA EMPRESA
            Try
                ' Same logic as p_44_DevolucionFondoAhorroTrabajador, but it writes concept 44A
                ' and falls back to saldo "54A".
                Dim cAHO As CLS_CONCEPTO = mCONCEPTOS.Item("44A")
                If cAHO.Capturado = True Then
                    If cAHO.Cap1 <> 0 Then
                        cAHO.Total = cAHO.Cap1
                    ElseIf cAHO.Cap2 <> 0 Then
                        cAHO.Total = cAHO.Cap2
                    ElseIf cAHO.Cap3 <> 0 Then
                        cAHO.Total = cAHO.Cap3
                    Else
                        cAHO.Total = 0
                    End If
                Else
                    If mSALDOS.Item("54A") IsNot Nothing Then
                        cAHO.Total = mSALDOS.Item("54A").Saldo
                    End If
                End If
                cAHO.Exento = 0
                cAHO.Gravado = 0
            Catch ex As Exception
                MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
            End Try
        End Function

        Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                ' Concept "43" is also written by p_43_ValesGasolina_, so whichever of the two
                ' runs later decides its Total.
                Dim cAHO As CLS_CONCEPTO = mCONCEPTOS.Item("43")
                If cAHO.Capturado = True Then
                    If cAHO.Cap1 <> 0 Then
                        cAHO.Total = cAHO.Cap1
                    ElseIf cAHO.Cap2 <> 0 Then
                        cAHO.Total = cAHO.Cap2
                    ElseIf cAHO.Cap3 <> 0 Then
                        cAHO.Total = cAHO.Cap3
                    Else
                        cAHO.Total = 0
                    End If
                Else
                    ' Not captured: the annual accumulation of 54 minus half of 71's Total.
                    ' Example: 10000 − 2000 / 2 = 9000. Exento and Gravado are not touched.
                    cAHO.Total = (mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2))
                End If
            Catch ex As Exception
                MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
            End Try
        End Function

        Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                Dim cAHO As CLS_CONCEPTO = mCONCEPTOS.Item("43A")
                If cAHO.Capturado = True Then
                    If cAHO.Cap1 <> 0 Then
                        cAHO.Total = cAHO.Cap1
                    ElseIf cAHO.Cap2 <> 0 Then
                        cAHO.Total = cAHO.Cap2
                    ElseIf cAHO.Cap3 <> 0 Then
                        cAHO.Total = cAHO.Cap3
                    Else
                        cAHO.Total = 0
                    End If
                Else
                    ' This uses the same 54 and 71 sources as
                    ' p_43_LiquidacionFondoAhorroTrabajador, so both give the same figure when
                    ' neither is captured.
                    cAHO.Total = (mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2))
                End If
            Catch ex As Exception
                MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
            End Try
        End Function




        Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    ' Captured: the first nonzero capture wins. If all three are zero, there is no
                    ' else branch, so the prior Total is kept.
                    If .Item("44Z").Capturado = True Then
                        If .Item("44Z").Cap1 <> 0 Then
                            .Item("44Z").Total = .Item("44Z").Cap1
                        ElseIf .Item("44Z").Cap2 <> 0 Then
                            .Item("44Z").Total = .Item("44Z").Cap2
                        ElseIf .Item("44Z").Cap3 <> 0 Then
                            .Item("44Z").Total = .Item("44Z").Cap3
                        End If
                    Else
                        ' Not captured: 44 + 44A + 28, for example 5000 + 5000 + 300 = 10300. This
                        ' needs p_44 and p_44A to have run first.
                        .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                    End If

                    ' The source totals are zeroed whether or not 44Z was captured, so their
                    ' amounts appear only in 44Z. A second uncaptured call yields 0.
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


        Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            ' Declared outside Try so the error handler can include the worker's Clave in its
            ' message.
            Dim cTRABAJADOR As CLS_TRABAJADORc
            Try
                Dim m_PERIODO As CLS_PERIODO
                Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                Dim cANUALES As CLS_COLLECTION_CONCEPTOS

                Dim DiasPagoMes As Double
                Dim DiasTrabajados As Double
                Dim DiasImss As Double

                Dim ValeMes As Double
                Dim ValeCalculado As Double
                Dim ValeDiario As Double
                Dim ValeExento As Double
                Dim ValeSinTope As Double

                Dim Factor As Double
                Dim UMA_DIARIO As Double
                Dim UMA_MES As Double

                m_PERIODO = mPERIODO
                cTRABAJADOR = mTRABAJADOR
                cCONCEPTOS = mCONCEPTOS
                cANUALES = mANUALES

                ' Starts as 7 or 15 from the period category. It becomes either the percentage or
                ' the daily divisor below.
                Factor = IIf(Mid(m_PERIODO.Categoria, 1, 1) = "S", 7, 15)


                ' Days are DVIG + DVAC + SEPD + DPEND − DAUS. Unlike p_45A_ComplementoVales, DIASO
                ' is not netted back, and the result is not floored.
                DiasImss = cCONCEPTOS.Item("DVIG").Total + cCONCEPTOS.Item("DVAC").Total + cCONCEPTOS.Item("SEPD").Total + cCONCEPTOS.Item("DPEND").Total
                DiasImss = DiasImss - cCONCEPTOS.Item("DAUS").Total


                DiasTrabajados = cANUALES.Item("DVIG").AcumuladoMensual + cANUALES.Item("DVAC").AcumuladoMensual + cANUALES.Item("SEPD").AcumuladoMensual + cANUALES.Item("DPEND").AcumuladoMensual
                DiasTrabajados = DiasTrabajados - cANUALES.Item("DAUS").AcumuladoMensual

                DiasPagoMes = System.DateTime.DaysInMonth(Year(m_PERIODO.FechaInicial), Month(m_PERIODO.FechaInicial))

                UMA_DIARIO = IIf(mCONCEPTOS.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                UMA_MES = IIf(mCONCEPTOS.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' ValeMes is the upper bound for a computed voucher: UMA_DIARIO × days, for
                ' example 100 × 14 = 1400.
                ValeMes = UMA_DIARIO * DiasImss

                ' Despite its name, ValeDiario is the monthly exempt limit: UMA_MES × 30 minus the
                ' EX49 already accumulated this month, floored at 0. Example: 3000 − 1000 = 2000.
                ValeDiario = UMA_MES * 30
                ValeDiario = ValeDiario - cANUALES.Item("EX49").AcumuladoMensual

                ValeDiario = IIf(ValeDiario <= 0, 0, ValeDiario)


                ValeCalculado = 0

                ' A captured Cap1 is used without the ValeMes cap; only the exempt part is
                ' limited.
                If cCONCEPTOS.Item("45").Capturado = True Then
                    ValeCalculado = cCONCEPTOS.Item("45").Cap1

                    If ValeCalculado > ValeDiario Then
                        ValeExento = ValeDiario
                    Else
                        ValeExento = ValeCalculado
                    End If
                Else

                    ' Category S, percentage mode: SueldoDiario × days × Sp, minus the 02G and 02T
                    ' totals times Sp. Example: 300 × 14 × 0.1 = 420, then minus 100 × 0.1 gives
                    ' 410. Fixed mode: Sc / (7 or 15) × days.
                    Select Case cTRABAJADOR.CategoriaFactor.Trim
                        Case "S"
                            If gPARAMS02.ValesDespensaSp > 0 And gPARAMS02.ValesDespensaSc = 0 Then
                                Factor = gPARAMS02.ValesDespensaSp
                                ValeCalculado = cTRABAJADOR.SueldoDiario * DiasImss * Factor
                                ValeCalculado = ValeCalculado - (cCONCEPTOS.Item("02G").Total * Factor)
                                ValeCalculado = ValeCalculado - (cCONCEPTOS.Item("02T").Total * Factor)
                            End If
                            If gPARAMS02.ValesDespensaSp = 0 And gPARAMS02.ValesDespensaSc > 0 Then
                                Factor = (gPARAMS02.ValesDespensaSc / Factor)
                                ValeCalculado = Factor * DiasImss
                            End If
                    End Select

                    ' Category C mirrors the S logic, using ValesDespensaCp and ValesDespensaCc.
                    Select Case cTRABAJADOR.CategoriaFactor.Trim
                        Case "C"
                            If gPARAMS02.ValesDespensaCp > 0 And gPARAMS02.ValesDespensaCc = 0 Then
                                Factor = gPARAMS02.ValesDespensaCp
                                ValeCalculado = cTRABAJADOR.SueldoDiario * DiasImss * Factor
                                ValeCalculado = ValeCalculado - (cCONCEPTOS.Item("02G").Total * Factor)
                                ValeCalculado = ValeCalculado - (cCONCEPTOS.Item("02T").Total * Factor)

                            End If
                            If gPARAMS02.ValesDespensaCp = 0 And gPARAMS02.ValesDespensaCc > 0 Then
                                Factor = (gPARAMS02.ValesDespensaCc / Factor)
                                ValeCalculado = Factor * DiasImss
                            End If
                    End Select

                    ' A computed voucher is capped at ValeMes before the exempt split.
                    If ValeCalculado > ValeMes Then
                        ValeCalculado = ValeMes
                    End If

                    If ValeCalculado > ValeDiario Then
                        ValeExento = ValeDiario
                    Else
                        ValeExento = ValeCalculado
                    End If
                End If

                ' Nothing is written when the amount is zero or negative, so 45, 49 and EX49 keep
                ' their earlier values. 49 and EX49 both receive the exempt amount. PSGR gets only
                ' the non-exempt part, and Gravado on 45 is not set here.
                If ValeCalculado > 0 Then
                    cCONCEPTOS.Item("45").Total = ValeCalculado
                    cCONCEPTOS.Item("45").Exento = ValeExento

                    cCONCEPTOS.Item("49").Total = ValeExento
                    cCONCEPTOS.Item("EX49").Total = ValeExento

                    cCONCEPTOS.Item("PSGR").Total += cCONCEPTOS.Item("45").Total - cCONCEPTOS.Item("45").Exento
                End If

            Catch ex As Exception
                MessageBox.Show("p_45_VALES_DESPENSA_ (" & cTRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try
        End Function


        ''' <summary>
        ''' 45 VALES DESPENSA
        ''' </summary>
        Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS
                    Dim cTRABAJADOR As CLS_TRABAJADORc
                    Dim cPeriodo As CLS_PERIODO
                    cTRABAJADOR = mTRABAJADOR
                    Dim cANUALES As CLS_COLLECTION_CONCEPTOS
                    cANUALES = mANUALES
                    cPeriodo = mPERIODO
                    ' Total is reset first, so an uncaptured 45A always ends at 0; only a captured
                    ' Cap1 can make it nonzero.
                    .Item("45A").Total = 0
                    cTRABAJADOR.LoadKardexBasico()

                    Dim mDias As Double = DateTime.DaysInMonth(Year(cPeriodo.FechaInicial), Month(cPeriodo.FechaInicial))

                    Dim DiasImss As Double
                    ' DIASO is netted against absences, so absences that are also DIASO days don't
                    ' reduce the count. Example: 15 + 0 + 0 + 0 − (3 − 1) = 13.
                    DiasImss = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                    DiasImss = DiasImss - (.Item("DAUS").Total - .Item("DIASO").Total)
                    Dim DiasYaPagados As Double
                    DiasYaPagados = cANUALES.Item("DVIG").AcumuladoMensual + cANUALES.Item("DVAC").AcumuladoMensual + cANUALES.Item("SEPD").AcumuladoMensual + cANUALES.Item("DPEND").AcumuladoMensual
                    DiasYaPagados = DiasYaPagados - (cANUALES.Item("DAUS").AcumuladoMensual + cANUALES.Item("DIASO").AcumuladoMensual)

                    '08/OCT/2011
                    Dim UMA_DIARIO As Double
                    Dim TotalMes As Double

                    UMA_DIARIO = IIf(mCONCEPTOS.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The cap is UMA_DIARIO × days, floored at 0, for example 100 × 13 = 1300.
                    TotalMes = (UMA_DIARIO * DiasImss)

                    If TotalMes < 0 Then
                        TotalMes = 0
                    End If

                    If mCONCEPTOS.Item("45A").Capturado = True Then
                        .Item("45A").Total = .Item("45A").Cap1
                    End If

                    ' A captured amount above the cap is cut down to it.
                    If mCONCEPTOS.Item("45A").Total > TotalMes Then
                        .Item("45A").Total = TotalMes
                    End If


                    ' The full amount goes to PGR1 and is entirely Gravado.
                    .Item("PGR1").Total += .Item("45A").Total
                    .Item("45A").Exento = 0
                    .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

                End With
            Catch ex As Exception
                MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
            End Try
        End Function

    End Class
End Namespace
