' Computes one worker's payroll concepts 41A through 44Z. Each function reads capture flags and
' captured amounts (Capturado, Cap1–Cap3) from the shared concept collection, sets the concept's
' Total, and splits it into Exento and Gravado by writing back into that same collection. Several
' functions also add into the aggregates PGR1 or PSGR, so each must run once per worker per
' calculation or those aggregates double. Order matters: 42 needs the day counters (DNOM, DVIG,
' DAUS, DIASO and others) already filled, and 44Z needs 44, 44A and 28 computed first because it
' sums them and then clears them. Exceptions are shown in a message box and swallowed, so values
' written before the failure stay in the collection.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.CALCULOS_NOMINA
Imports LORVAVEX.ESPIRIT.CALCULOS_NOMINA.VARIABLES

Partial Public Class CLS_CRYSTAL_SFO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Attendance bonus 41A. A captured amount is taken first, Cap2 winning over Cap1 when nonzero.
    ''' For company "012" at month end, a fixed amount set by the worker's position key is added on
    ''' top. Without a capture, the addition goes onto whatever Total 41A already held.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        'PREMIO DE ASISTENCIA QUINCENAL         SE ENCUENTRA EN EL RECIBO DE NOMINA 
        'SE PAGA APARTIR DE LA SEGUNDA QUINCENA POR LAS DOS QUINCENAS 

        Try
            Dim mACTUAL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO

            With mACTUAL
                If .Item("41A").Capturado Then
                    ' Example: Cap1 = 200 and Cap2 = 250 gives 250. Cap1 = 200 and Cap2 = 0 gives
                    ' 200.
                    If mACTUAL("41A").Cap2 <> 0 Then
                        .Item("41A").Total = mACTUAL("41A").Cap2
                    Else
                        .Item("41A").Total = mACTUAL("41A").Cap1
                    End If
                End If

                ' Mid takes characters 5 to 7 of the trimmed position key. A key shorter than five
                ' characters yields an empty string and matches none of the groups. The three
                ' groups share no codes, so at most one addition applies.
                If mTRA.ClaveCompania.Trim = "012" And mPER.IsMesFin Then
                    If Mid(mTRA.ClavePuesto.Trim, 5, 3) = "605" Or Mid(mTRA.ClavePuesto.Trim, 5, 3) = "615" Or Mid(mTRA.ClavePuesto.Trim, 5, 3) = "623" Then
                        ' Example: a key whose characters 5–7 are "605" with a captured 200 ends
                        ' at 300.
                        .Item("41A").Total += 100
                    End If

                    If Mid(mTRA.ClavePuesto.Trim, 5, 3) = "610" Or Mid(mTRA.ClavePuesto.Trim, 5, 3) = "628" Then
                        .Item("41A").Total += 150
                    End If

                    If Mid(mTRA.ClavePuesto.Trim, 5, 3) = "612" Or Mid(mTRA.ClavePuesto.Trim, 5, 3) = "613" Or Mid(mTRA.ClavePuesto.Trim, 5, 3) = "616" Or
                     Mid(mTRA.ClavePuesto.Trim, 5, 3) = "601" Or Mid(mTRA.ClavePuesto.Trim, 5, 3) = "607" Or Mid(mTRA.ClavePuesto.Trim, 5, 3) = "608" Then
                        .Item("41A").Total += 80
                    End If
                End If

                ' 53E is overwritten, not added to, so it always mirrors the final 41A amount.
                .Item("53E").Total = .Item("41A").Total
                ' PGR1 accumulates across concepts, so running this function twice for the same
                ' worker adds 41A twice.
                .Item("PGR1").Total += .Item("41A").Total

                ' The whole bonus is taxable: Gravado equals Total.
                .Item("41A").Exento = 0.0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function


    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        'ASISTENCIA PEFECTA SE PAGA SEMANALMENTE YA VIENE LA PARTE PROPORCIONAL SOLO ALIMENTAR EL CONCEPTO
        'SE ENCUENTRA EN EL RECIBO DE NOMINA 

        Try
            Dim mACTUAL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR

            With mACTUAL
                ' Cap1 is used only when 41B is captured. Otherwise, company "005" branch "005"
                ' takes 40B's captured Cap1, not 40B's computed Total. Any other worker keeps the
                ' prior 41B Total.
                If .Item("41B").Capturado = True Then
                    .Item("41B").Total = .Item("41B").Cap1
                ElseIf mTRA.ClaveCompania.Trim = "005" And mTRA.ClaveSucursal.Trim = "005" Then
                    .Item("41B").Total = .Item("40B").Cap1
                End If

                ' Added to PGR1 even when 41B was left untouched, so a stale Total still counts.
                .Item("PGR1").Total += .Item("41B").Total

                .Item("41B").Exento = 0.0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try
    End Function

    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        'PREMIO DE ASISTENCIA CASACUBIERTA      SE ENCUENTRA EN EL RECIBO DE NOMINA
        'SOLO SE PAGA SALARIO POR DIAS TRABAJADOS CUANDO NO HAYA FALTADO EL CONCEPTO 750 FUENTE 112                   

        Try
            Dim mACTUAL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR

            With mACTUAL
                ' When captured, Cap1 is a number of days, not money. Example: Cap1 = 2 and
                ' SueldoDiario = 400 gives 800. 40B is overwritten with the same amount and marked
                ' fully taxable.
                If .Item("41C").Capturado = True Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRA.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0.0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                ElseIf mTRA.ClaveCompania.Trim = "002" And mTRA.CategoriaFactor = "S" And (mTRA.TipoTrabajador.Trim = "SNA" Or mTRA.TipoTrabajador.Trim = "SPA") And (mTRA.ClaveDepartamento.Trim = "304" Or mTRA.ClaveDepartamento.Trim = "1022") Then
                    .Item("41C").Total = mTRA.SueldoDiario
                    ' The day is withdrawn when DAUS differs from DIASO or when DIASR is nonzero.
                    ' Example: DAUS 1, DIASO 1, DIASR 0 keeps the salary. DAUS 2, DIASO 1 sets it
                    ' to 0.
                    If (.Item("DAUS").Total - .Item("DIASO").Total) <> 0 Or .Item("DIASR").Total <> 0 Then .Item("41C").Total = 0
                    ' 40B is copied after the possible zeroing, so it carries the final 41C value.
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0.0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If

                .Item("PGR1").Total += .Item("41C").Total

                .Item("41C").Exento = 0.0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try
    End Function

    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        'PREMIO DE PRODUCTIVIDAD                SE ENCUENTRA EN EL RECIBO DE NOMINA

        Try
            Dim mACTUAL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            With mACTUAL
                ' Captured Cap1 passes straight through. Otherwise the prior Total is kept and
                ' still added to PGR1, fully taxable.
                If .Item("41D").Capturado = True Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If

                .Item("PGR1").Total += .Item("41D").Total

                .Item("41D").Exento = 0.0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        'PREMIO DE PRODuCTIVIDAD VENTAS         SE ENCUENTRA EN EL RECIBO DE NOMINA

        Try
            Dim mACTUAL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            With mACTUAL
                ' Same pass-through rule as 41D: captured Cap1 becomes Total, and the result feeds
                ' PGR1 as fully taxable.
                If .Item("41E").Capturado = True Then
                    .Item("41E").Total = .Item("41E").Cap1
                End If

                .Item("PGR1").Total += .Item("41E").Total

                .Item("41E").Exento = 0.0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Company savings-fund contribution, concept 42. A capture, or the daily salary times eligible
    ''' days times a percentage, is capped by two exemption limits. EX42 and the taxable part feed
    ''' PSGR. MOD_CALCULO "F" drops vacation days and, unless the concept is flagged for that mode,
    ''' wipes the contribution.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                     ByVal MOD_CALCULO As String)

        'FONDO DE AHORRO 10% EMPRESA PRO TRABAJADOR                  SE ENCUENTRA EN EL RECIBO DE NOMINA
        Try
            Dim mACTUAL As CLS_COLLECTION_CONCEPTOS
            Dim mPER As CLS_PERIODO
            Dim mTRA As CLS_TRABAJADORc
            Dim mCAP As CLS_COLLECTION_CONCEPTOS

            mPER = mPERIODO
            mTRA = mTRABAJADOR
            mACTUAL = mCONCEPTOS
            mCAP = mANUALES

            With mACTUAL
                ' Daily base for the prorated limit: UMA when AplicaUma is "SI", otherwise the
                ' minimum wage parameter. IIf evaluates both parameter reads before choosing.
                Dim mSMG As Double = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' Exento_UMA is used directly as the condition and is coerced to Boolean under
                ' Option Strict Off.
                Dim mSMEX As Double = IIf(mCONCEPTOS("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim mVACACIONES As Double = .Item("DVAC").Total
                ' In mode "F", vacation days count neither toward the prorated limit nor toward
                ' the eligible days.
                If MOD_CALCULO = "F" Then mVACACIONES = 0

                ' Thirty-day limit: base × 30 × 10 × 0.13. Example: a base of 100 gives 3900.
                Dim mEXENTO As Double = (mSMG * 30 * 10 * 0.13)
                ' Prorated per day over the days listed. Example: 3900 / 30 × 15 days = 1950.
                mEXENTO = (mEXENTO / 30) * (.Item("DNOM").Total + mVACACIONES + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)
                ' Second limit, possibly on a different base and not prorated. It is reduced by
                ' the exempt amount already accumulated for the month.
                Dim mEXENTOOTROS As Double = (mSMEX * 30 * 10 * 0.13)

                ' EX42's monthly accumulation comes from the annual collection. Example: 3900 −
                ' 3000 leaves 900. A negative result is clamped to 0.
                Dim ACUMULADO_ANTERIOR As Double = mCAP("EX42").AcumuladoMensual
                mEXENTOOTROS = mEXENTOOTROS - ACUMULADO_ANTERIOR
                If mEXENTOOTROS <= 0 Then mEXENTOOTROS = 0

                Dim DIAS As Double = mPER.Dias

                Dim APORTACION_TRABAJADOR As Double
                Dim ACUMULADO_APORTACION_TRABAJADOR As Double
                Dim ACUMULADO_DESCUENTO_TRABAJADOR As Double

                ' Captured path: a nonzero Cap1 is the contribution, and all of it becomes Exento
                ' without applying either limit.
                If mCONCEPTOS("42").Capturado = True Then
                    If mCONCEPTOS("42").Cap1 <> 0 Then
                        mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                        APORTACION_TRABAJADOR = mCONCEPTOS("42").Total
                    Else
                        APORTACION_TRABAJADOR = 0.0
                        mCONCEPTOS("42").Total = APORTACION_TRABAJADOR
                    End If

                    ' In mode "F", a concept with IsFiniquito = 0 has all three captures cleared
                    ' and Capturado set to False in the shared collection, so Total and Exento
                    ' both end at 0.
                    If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = 0 Then
                        APORTACION_TRABAJADOR = 0
                        mCONCEPTOS("42").Cap1 = APORTACION_TRABAJADOR
                        mCONCEPTOS("42").Cap2 = APORTACION_TRABAJADOR
                        mCONCEPTOS("42").Cap3 = APORTACION_TRABAJADOR
                        mCONCEPTOS("42").Total = APORTACION_TRABAJADOR
                        mCONCEPTOS("42").Capturado = False
                    End If

                    mACTUAL("42").Exento = APORTACION_TRABAJADOR
                Else
                    Dim DIAS_AHORRO As Double
                    Dim DIAS_VIGENTES As Double

                    'NO PAGA FONDO A TELEMARKETING CC I2013
                    If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRA.ClaveDepartamento.Trim & ",") Then Exit Function
                    'NO PAGA FONDO DE AHORRO PUESTOS EN EL PARAMETRO ALTO INDICE DE ROTACION
                    If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRA.ClavePuesto.Trim & ",") Then Exit Function

                    DIAS_AHORRO = (.Item("DVIG").Total + mVACACIONES + .Item("SEPD").Total + .Item("DPEND").Total)

                    'ESTA NOMINA SE DESCONOCE SI POR EL MOMENTO HAY FALTAS MENSUAL si se cambio a nomina mensual revisar
                    ' NO VIENEN CON ASISTENCIA EN 0
                    ACUMULADO_DESCUENTO_TRABAJADOR = mVACACIONES + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total
                    ' Absences net of DIASO. These days are subtracted from DVIG in the
                    ' eligible-day count.
                    ACUMULADO_APORTACION_TRABAJADOR = .Item("DAUS").Total - .Item("DIASO").Total

                    ' Example: DVIG 15, all added days 0, DAUS 2, DIASO 1 gives 15 − 1 = 14 days.
                    ' Negative counts are clamped to 0.
                    DIAS_VIGENTES = .Item("DVIG").Total + ACUMULADO_DESCUENTO_TRABAJADOR - ACUMULADO_APORTACION_TRABAJADOR

                    If DIAS_VIGENTES <= 0 Then DIAS_VIGENTES = 0.0


                    Dim PORCIENTO_FONDOAHORRO As Double

                    ' The first character of the trimmed worker type picks the rate: "S" uses
                    ' FondoAhorroSp, anything else FondoAhorroCp.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        PORCIENTO_FONDOAHORRO = gPARAMS02.FondoAhorroSp
                    Else
                        PORCIENTO_FONDOAHORRO = gPARAMS02.FondoAhorroCp
                    End If


                    ' Example: SueldoDiario 400 × 14 days × a rate of 0.1 = 560.
                    APORTACION_TRABAJADOR = mTRA.SueldoDiario * DIAS_VIGENTES * PORCIENTO_FONDOAHORRO


                    ' On this path Cap1 stores the eligible day count, not an amount.
                    mCONCEPTOS("42").Cap1 = DIAS_VIGENTES
                    mCONCEPTOS("42").Total = APORTACION_TRABAJADOR

                    If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = 0 Then
                        APORTACION_TRABAJADOR = 0
                        mCONCEPTOS("42").Cap1 = APORTACION_TRABAJADOR
                        mCONCEPTOS("42").Cap2 = APORTACION_TRABAJADOR
                        mCONCEPTOS("42").Cap3 = APORTACION_TRABAJADOR
                        mCONCEPTOS("42").Total = APORTACION_TRABAJADOR
                        mCONCEPTOS("42").Capturado = False
                    End If

                    ' The contribution itself is capped at the prorated limit, and Total later
                    ' receives this capped value. Exento is the smaller of the capped contribution
                    ' and the remaining monthly limit. Example: 560 with a remaining limit of 300
                    ' gives Exento 300, and 260 goes to PSGR as taxable.
                    If APORTACION_TRABAJADOR > mEXENTO Then APORTACION_TRABAJADOR = mEXENTO
                    If APORTACION_TRABAJADOR > mEXENTOOTROS Then
                        mCONCEPTOS("42").Exento = mEXENTOOTROS
                    Else
                        mCONCEPTOS("42").Exento = APORTACION_TRABAJADOR
                    End If
                End If

                mCONCEPTOS("42").Total = APORTACION_TRABAJADOR
                ' EX42 mirrors the exempt part. PSGR then accumulates Total minus EX42, which is
                ' the taxable part.
                mCONCEPTOS("EX42").Total = mCONCEPTOS("42").Exento
                'PARA EN CASO DE QUE EL REGISTRO EMPRESARIAL ESTE FALSE EN LA HOJA DE TRABAJO
                mCONCEPTOS("PSGR").Total += mCONCEPTOS("42").Total - mCONCEPTOS("EX42").Total


                'si es quincena 3 no pasa fondo de ahorro
                If mPER.TipoNomina = 6 Then
                    ' For TipoNomina 6 the concept is zeroed, but this runs after PSGR has already
                    ' received the taxable part, which stays there.
                    mCONCEPTOS("42").Total = 0.0
                    mCONCEPTOS("EX42").Total = 0.0
                    mCONCEPTOS("42").Exento = 0.0
                    mCONCEPTOS("42").Gravado = 0.0
                End If

                If mTRA.ClaveCompania.Trim = "001" Then
                    ' Single quotes in the worker key are doubled so the DataTable filter
                    ' expression stays valid.
                    Dim mREG_TRAB() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRA.Clave.Trim.Replace("'", "''") & "'")
                    Dim COMP_EJECUTIVA As Boolean = False

                    ' Only the first matching row is read. A DBNull flag, or no row at all, leaves
                    ' COMP_EJECUTIVA False.
                    If mREG_TRAB.Length > 0 Then COMP_EJECUTIVA = IIf(Not IsDBNull(mREG_TRAB(0)("COMP_EJECUTIVA")), mREG_TRAB(0)("COMP_EJECUTIVA"), False)

                    If COMP_EJECUTIVA = True Then
                        ' When concept 13 is positive, 42 is deducted from it and 13 becomes fully
                        ' taxable. If 42 exceeds 13, Total of 13 goes negative.
                        If .Item("13").Total > 0 Then
                            .Item("13").Total -= mCONCEPTOS("42").Total
                            .Item("13").Exento = 0.0
                            .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function



    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            ' Savings-fund interest: the first nonzero of Cap1, Cap2, Cap3 wins. Example: 0, 0, 50
            ' gives 50. All three zero gives 0. Uncaptured keeps the prior Total. Exento and
            ' Gravado are both zeroed, and nothing is added to PGR1.
            With mCONCEPTOS("42A")
                'SE CAPTURO SEPTIEMBRE
                'SE ACORDO QUE SE DESCONTARA DE NOMINA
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

                .Exento = 0.0
                .Gravado = 0.0
            End With

        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes concept "43", the same concept that p_43_LiquidacionFondoAhorroTrabajador writes, so
    ''' whichever runs later sets the final Total. Only this function adds 43 to PGR1 and marks it
    ''' fully taxable.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '<<--- MOVIMIENTO AGREGADO 26/03/2010 ---->>

        'VALES DE GASOLINA              SE ENCUENTRA EN EL RECIBO DE NOMINA

        Try
            Dim mACTUAL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            With mACTUAL
                If .Item("43").Capturado = True Then
                    .Item("43").Total = .Item("43").Cap1
                End If

                .Item("PGR1").Total += .Item("43").Total

                .Item("43").Exento = 0.0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try
    End Function

    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                            ByVal mPERIODO As CLS_PERIODO, _
                                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'DEVOLUCION FONDO DE AHORRO TRABAJADOR      SE ENCUENTRA EN EL RECIBO DE NOMINA
        Try
            ' Captures follow the first-nonzero order. Uncaptured, the Total comes from balance 54
            ' when mSALDOS holds it, otherwise it is left unchanged. Exento and Gravado are zeroed
            ' either way.
            With mCONCEPTOS("44")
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

                ElseIf mSALDOS("54") IsNot Nothing Then
                    .Total = mSALDOS("54").Saldo
                End If

                .Exento = 0.0
                .Gravado = 0.0

            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        'DEVOLUCION FONDO DE AHORRO EMPRESA TRABAJADOR          SE ENCUENTRA EN EL RECIBO DE NOMINA
        Try
            ' Same rules as concept 44, but the uncaptured fallback reads balance 54A.
            With mCONCEPTOS("44A")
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

                ElseIf mSALDOS("54A") IsNot Nothing Then
                    .Total = mSALDOS("54A").Saldo
                End If

                .Exento = 0.0
                .Gravado = 0.0

            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    '    => CAMBIO EN TODAS LAS FORMULAS with mCONCEPTOS() ya estan los ""
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                                ByVal mPERIODO As CLS_PERIODO, _
                                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'LIQUIDACION FONDO DE AHORRO TRABAJADOR         SE ENCUENTRA EN EL RECIBO DE NOMINA

        Try
            ' Captured values use the first-nonzero order of Cap1, Cap2, Cap3.
            With mCONCEPTOS("43")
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
                    ' Division binds before subtraction, so half of 71's Total is subtracted from
                    ' 54's annual accumulation. Example: 10000 − 2000 / 2 = 9000. Exento and
                    ' Gravado are not touched here.
                    .Total = mCONCEPTOS("54").AcumuladoAnual - mCONCEPTOS("71").Total / 2
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                            ByVal mPERIODO As CLS_PERIODO, _
                                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'LIQUIDACION FONDO DE AHORRO EMPRESA        SE ENCUENTRA EN EL RECIBO DE NOMINA

        Try
            ' Captures use the same first-nonzero order. Exento and Gravado are left as they were.
            With mCONCEPTOS("43A")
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
                    ' This uses the same formula as the employee liquidation, based on the
                    ' company-side concept 54A.
                    .Total = mCONCEPTOS("54A").AcumuladoAnual - mCONCEPTOS("71").Total / 2
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '<--- CONCEPTO NUEVO AGREGADO 26/03/2010   --->>

        'LIQ. FA                                SE ENCUENTRA EN EL RECIBO DE NOMINA

        Try

            With mCONCEPTOS
                ' Unlike the other capture chains, there is no final Else: captured with all three
                ' values zero leaves the prior 44Z Total.
                If .Item("44Z").Capturado Then
                    If mCONCEPTOS("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = mCONCEPTOS("44Z").Cap1
                    ElseIf mCONCEPTOS("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = mCONCEPTOS("44Z").Cap2
                    ElseIf mCONCEPTOS("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = mCONCEPTOS("44Z").Cap3
                    End If
                Else
                    ' Sums 44, 44A and 28, so those three must be computed before this function
                    ' runs.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If

                ' The sources are cleared after consolidation, so their amounts appear only in
                ' 44Z. A second uncaptured run would produce 0.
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
