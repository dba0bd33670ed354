' Payroll perception formulas: each function takes a worker, a period and a collection of concepts
' keyed by code, and writes Total, Exento and Gravado on those concepts. Captured values
' (Capturado with Cap1 to Cap3) take precedence, and otherwise an amount is derived from worker
' data, global parameters (gPARAMS02), balances (mSALDOS) or other concepts. Several functions add
' into shared accumulators, such as PGR1 for taxed perceptions and PSGR for the taxed part of the
' savings fund, or copy their result into companion concepts such as 53E, 40B, EX42, EX44 and
' EX44A. The order of calls matters: p_44Z_LIQFAEMPTRAB_ reads 44, 44A and 28 and then zeroes
' them, and two functions both write concept 43. Errors are caught in each function and shown in a
' message box rather than raised to the caller.
Imports MinetraCore.cls_Funciones
Partial Public Class CLS_CRYSTAL_DRANORO_550
    Implements I_FORMULARIO


#Region "formulas "

    ''' <summary>
    ''' The captured amount prefers Cap2 when it is non-zero, otherwise Cap1. For company "012" in a
    ''' month-end period, a fixed bonus is added according to characters 5 to 7 of the trimmed
    ''' position key. For example, a key "ABCD610X" gives "610", which adds 150. The result is
    ''' copied to 53E, added to PGR1 and left fully taxed.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS

                ' When 41A is not captured, Total is not reset here, so the bonus below is added
                ' to whatever value 41A already held.
                If mCONCEPTOS("41A").Capturado Then
                    If mCONCEPTOS("41A").Cap2 <> 0 Then
                        mCONCEPTOS("41A").Total = mCONCEPTOS("41A").Cap2
                    Else
                        mCONCEPTOS("41A").Total = mCONCEPTOS("41A").Cap1
                    End If
                End If

                If (mTRABAJADOR.ClaveCompania.Trim = "012" And mPERIODO.IsMesFin = True) Then
                    ' Mid is 1-based and returns an empty string when the key is shorter than 5
                    ' characters, so such keys match no group. The three code groups do not
                    ' overlap, so at most one bonus applies.
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "605" Or
                    Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "615" Or
                    Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "623" Then
                        mCONCEPTOS("41A").Total += 100
                    End If

                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "610" Or
                    Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "628" Then
                        mCONCEPTOS("41A").Total += 150
                    End If

                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "612" Or
                    Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "613" Or
                    Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "616" Or
                    Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "601" Or
                    Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "607" Or
                    Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "608" Then
                        mCONCEPTOS("41A").Total += 80
                    End If
                End If

                ' 53E is assigned, not accumulated, so it always ends equal to the final 41A
                ' total, bonus included.
                mCONCEPTOS("53E").Total = mCONCEPTOS("41A").Total

                ' PGR1 is accumulated with +=, so running this formula twice in one pass would
                ' count 41A twice.
                mCONCEPTOS("PGR1").Total += mCONCEPTOS("41A").Total

                ''acumuladores
                mCONCEPTOS("41A").Exento = 0
                ' With Exento forced to zero, the whole 41A total is taxed.
                mCONCEPTOS("41A").Gravado = mCONCEPTOS("41A").Total - mCONCEPTOS("41A").Exento
            End With
        Catch ex As Exception
            ' An exception skips the remaining steps, so totals and accumulators may be left
            ' partly updated; the message names the formula so the failing concept can be traced.
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 is used directly. Otherwise only the company "005" / branch "005"
    ''' combination gets a value, copied from 40B. In every other case Total keeps its incoming
    ''' value and is still added to PGR1.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS

                If mCONCEPTOS("41B").Capturado Then
                    mCONCEPTOS("41B").Total = mCONCEPTOS("41B").Cap1

                Else

                    'Incentivo
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                        ' This reads 40B's captured Cap1, not its Total, so the 40B Total written
                        ' by p_41C_PREMIO_ASISTENCIA_CC_ does not feed this value.
                        mCONCEPTOS("41B").Total = mCONCEPTOS("40B").Cap1
                    End If

                End If

                'acumuladores
                mCONCEPTOS("PGR1").Total += mCONCEPTOS("41B").Total

                ''acumuladores
                mCONCEPTOS("41B").Exento = 0
                mCONCEPTOS("41B").Gravado = mCONCEPTOS("41B").Total - mCONCEPTOS("41B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured Cap1 is a multiplier of the daily salary; for example, Cap1 = 2 with SueldoDiario
    ''' 300 gives 600. Without a capture, only company "002" workers with factor "S", type SNA or
    ''' SPA, and department 304 or 1022 get one daily salary, and only with no absences. Whenever
    ''' either branch sets 41C, 40B receives the same amount as a fully taxed copy.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS

                If mCONCEPTOS("41C").Capturado Then
                    mCONCEPTOS("41C").Total = mCONCEPTOS("41C").Cap1 * mTRABAJADOR.SueldoDiario

                    ' 40B is written only inside the two branches; for workers matching neither,
                    ' 40B keeps its incoming values.
                    mCONCEPTOS("40B").Total = mCONCEPTOS("41C").Total
                    mCONCEPTOS("40B").Exento = 0
                    mCONCEPTOS("40B").Gravado = mCONCEPTOS("40B").Total - mCONCEPTOS("40B").Exento


                ElseIf mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.CategoriaFactor = "S" And
                    (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") And
                    (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then

                    mCONCEPTOS("41C").Total = mTRABAJADOR.SueldoDiario

                    ' Subtraction binds before <>, so the test is (DAUS − DIASO) ≠ 0 or DIASR ≠ 0.
                    ' For example, DAUS 2 with DIASO 2 and DIASR 0 keeps the premium, while DAUS 1
                    ' with DIASO 0 cancels it.
                    If mCONCEPTOS("DAUS").Total - mCONCEPTOS("DIASO").Total <> 0 Or mCONCEPTOS("DIASR").Total <> 0 Then
                        mCONCEPTOS("41C").Total = 0
                    End If

                    mCONCEPTOS("40B").Total = mCONCEPTOS("41C").Total
                    mCONCEPTOS("40B").Exento = 0
                    mCONCEPTOS("40B").Gravado = mCONCEPTOS("40B").Total - mCONCEPTOS("40B").Exento

                End If

                'acumuladores
                mCONCEPTOS("PGR1").Total += mCONCEPTOS("41C").Total

                ''acumuladores
                mCONCEPTOS("41C").Exento = 0
                mCONCEPTOS("41C").Gravado = mCONCEPTOS("41C").Total - mCONCEPTOS("41C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets the amount; otherwise Total keeps its incoming value, is added to
    ''' PGR1 and is fully taxed.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS

                If mCONCEPTOS("41D").Capturado Then
                    mCONCEPTOS("41D").Total = mCONCEPTOS("41D").Cap1

                End If

                'acumuladores
                mCONCEPTOS("PGR1").Total += mCONCEPTOS("41D").Total

                ''acumuladores
                mCONCEPTOS("41D").Exento = 0
                mCONCEPTOS("41D").Gravado = mCONCEPTOS("41D").Total - mCONCEPTOS("41D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This follows the same pattern as 41D: a captured Cap1, otherwise the incoming Total, which
    ''' is added to PGR1 and left fully taxed.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS

                If mCONCEPTOS("41E").Capturado Then
                    mCONCEPTOS("41E").Total = mCONCEPTOS("41E").Cap1

                End If

                'acumuladores
                mCONCEPTOS("PGR1").Total += mCONCEPTOS("41E").Total

                ''acumuladores
                mCONCEPTOS("41E").Exento = 0
                mCONCEPTOS("41E").Gravado = mCONCEPTOS("41E").Total - mCONCEPTOS("41E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the savings fund amount and its exempt part under two caps. DenominadorD is a
    ''' per-period cap of vSMDF × 30 × 10 × 0.13 / 30 per counted day. DenominadorH is first an
    ''' annual cap from which the accumulated exempt EX42 is subtracted to give vLIMITE, and is
    ''' later reused as the count of paid days. In mode "F", rest days are dropped and the amount is
    ''' cleared unless 42 is marked IsFiniquito. The taxed part goes to PSGR.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        Try
            Dim DenominadorD, DenominadorH As Double
            Dim vACUMULADO As Double
            Dim vLIMITE As Double
            Dim vDiasAusencias As Double

            Dim vInasistenciasSemanaCompleta As Double = 0

            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        ' IIf evaluates both parameter reads. The per-period base depends on the
                        ' string flag AplicaUma = "SI", while the annual base below depends on
                        ' Exento_UMA, so the two caps can use different bases.
                        Dim vSMDF As Double = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim vSMGEN As Double = IIf(mCONCEPTOS("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        Dim VDESCANSO As Double = mCONCEPTOS("DVAC").Total
                        ' In mode "F", rest days are excluded both from the cap's day count and
                        ' from the paid days computed later.
                        If MOD_CALCULO = "F" Then VDESCANSO = 0

                        'DENOMINADOR DEL DESGLOSE
                        DenominadorD = vSMDF * 30 * 10 * 0.13
                        ' Example: vSMDF 100 gives 3900, which is 130 per day; with 15 counted
                        ' days DenominadorD becomes 1950.
                        DenominadorD = (DenominadorD / 30) * (mCONCEPTOS("DNOM").Total + VDESCANSO + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DIASO").Total)

                        'DENOMINADOR DEL DESGLOSE
                        DenominadorH = vSMGEN * 30 * 10 * 0.13

                        'TOPE ANUAL DE EXENTO DEL FONAC (ACUMULADO MENSUAL DEL EC042)
                        vACUMULADO = mANUALES("EX42").AcumuladoMensual

                        'VALOR MAXIMO QUE PUEDE SER EXENTO DEL ACUMULADO DEL FONDO DE AHORRO
                        vLIMITE = DenominadorH - vACUMULADO
                        ' Example: an annual cap of 3900 with 3000 already exempt leaves 900; with
                        ' 4000 already exempt, the −100 result is clamped to 0.
                        vLIMITE = IIf(vLIMITE <= 0, 0, vLIMITE)

                        'CALCULO DEL FONDO DE AHORRO
                        '//////////////////////////////////////////
                        Dim e09 As Integer = mPERIODO.Dias
                        Dim vIMPORTE As Double

                        ' In the captured branch the Cap1 amount becomes both Total and Exento as
                        ' is; DenominadorD and vLIMITE are applied only in the computed branch.
                        If mCONCEPTOS("42").Capturado Then

                            If .Item("42").Cap1 <> 0 Then
                                mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                                vIMPORTE = mCONCEPTOS("42").Total
                            Else
                                vIMPORTE = 0
                                mCONCEPTOS("42").Total = vIMPORTE
                            End If

                            ' Clearing the captures and the Capturado flag makes a non-finiquito
                            ' 42 count as zero and uncaptured in mode "F".
                            If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                                vIMPORTE = 0
                                mCONCEPTOS("42").Cap1 = vIMPORTE
                                mCONCEPTOS("42").Cap2 = vIMPORTE
                                mCONCEPTOS("42").Cap3 = vIMPORTE
                                mCONCEPTOS("42").Total = vIMPORTE
                                mCONCEPTOS("42").Capturado = False
                            End If

                            mCONCEPTOS("42").Exento = vIMPORTE
                        Else

                            ' The key is wrapped in commas so that "30" cannot match inside
                            ' ",304,"; the parameter lists therefore need leading and trailing
                            ' commas. InStr returns a position, and any non-zero position counts
                            ' as True. The jump leaves the Try and skips every later step, so 42,
                            ' EX42, PSGR and concept 13 keep their incoming values.
                            If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then GoTo ALINEA_9640
                            If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then GoTo ALINEA_9640

                            'CALCULO DEL IMPORTE NORMAL
                            '* VIGENTE + NO INCIDENCIAS + SEPTIMO + PRIMA + INCAPACIDAD
                            DenominadorH = mCONCEPTOS("DVIG").Total + VDESCANSO + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total
                            ' Rest, DIASC, DPEND and SEPD days are added back on top of the vigent
                            ' days.
                            vInasistenciasSemanaCompleta = VDESCANSO + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            vDiasAusencias = mCONCEPTOS("DAUS").Total - mCONCEPTOS("DIASO").Total

                            ' Example: DVIG 7, SEPD 1, other added days 0, DAUS 2 and DIASO 1 give
                            ' 7 + 1 − 1 = 7 paid days.
                            DenominadorH = mCONCEPTOS("DVIG").Total + vInasistenciasSemanaCompleta - vDiasAusencias
                            If DenominadorH <= 0 Then DenominadorH = 0

                            Dim CTYF As Double
                            ' The first letter of the trimmed worker type chooses the rate: "S"
                            ' uses FondoAhorroSp, and anything else, including an empty type, uses
                            ' FondoAhorroCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then CTYF = gPARAMS02.FondoAhorroSp Else CTYF = gPARAMS02.FondoAhorroCp 'CTE * SALARIO DIARIO * DIAS DE PROVISION
                            ' Example: SueldoDiario 500 × 7 days × a rate of 0.1 gives 350.
                            vIMPORTE = mTRABAJADOR.SueldoDiario * DenominadorH * CTYF

                            ' For a computed 42, Cap1 stores the day count rather than an amount.
                            mCONCEPTOS("42").Cap1 = DenominadorH
                            mCONCEPTOS("42").Total = vIMPORTE
                            If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                                vIMPORTE = 0
                                mCONCEPTOS("42").Cap1 = vIMPORTE
                                mCONCEPTOS("42").Cap2 = vIMPORTE
                                mCONCEPTOS("42").Cap3 = vIMPORTE
                                mCONCEPTOS("42").Total = vIMPORTE
                                mCONCEPTOS("42").Capturado = False
                            End If

                            ' The amount itself is capped at DenominadorD, and the exempt part is
                            ' the lesser of that amount and vLIMITE. Example: 2000 against a cap
                            ' of 1950 with vLIMITE 900 gives a Total of 1950, an Exento of 900,
                            ' and 1050 added to PSGR.
                            If vIMPORTE > DenominadorD Then vIMPORTE = DenominadorD
                            If vIMPORTE > vLIMITE Then mCONCEPTOS("42").Exento = vLIMITE Else mCONCEPTOS("42").Exento = vIMPORTE
                        End If
                        mCONCEPTOS("42").Total = vIMPORTE
                        mCONCEPTOS("EX42").Total = mCONCEPTOS("42").Exento
                        ' Only PSGR receives the taxed part; 42's Gravado field is not set on this
                        ' path.
                        .Item("PSGR").Total += (mCONCEPTOS("42").Total - mCONCEPTOS("EX42").Total)

                        'Si es Finiquito anula lo anterior
                        If mPERIODO.TipoNomina = eTipoPeriodo.Finiquito Then
                            ' The taxed part added to PSGR above is taken back out, and the 42 and
                            ' EX42 figures are cleared.
                            .Item("PSGR").Total -= (mCONCEPTOS("42").Total - mCONCEPTOS("EX42").Total)
                            ' The zeroing must follow the subtraction above, which needs the
                            ' current 42 and EX42 values to take back exactly what was added.
                            mCONCEPTOS("42").Total = 0
                            mCONCEPTOS("EX42").Total = 0
                            mCONCEPTOS("42").Exento = 0
                            mCONCEPTOS("42").Gravado = 0
                        End If

                        'CASO ESPECIAL
                        'Esta regla solo se aplica a la empresa 1
                        'Esta regla aplica a los ejecutivos que tienen asignado el concepto "fondo de ahorro" pero toman prestamos y eso no esta dentro de las reglas

                        If mTRABAJADOR.ClaveCompania.Trim = "001" Then

                            Dim vDatos() As DataRow
                            Dim vCOMPE As Boolean

                            ' Single quotes in the key are doubled so the Select filter stays a
                            ' valid string literal. Only the first matching row is read.
                            vDatos = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")

                            vCOMPE = False
                            ' A DBNull flag is treated as False.
                            If vDatos.Length > 0 Then vCOMPE = IIf(Not IsDBNull(vDatos(0)("COMP_EJECUTIVA")), vDatos(0)("COMP_EJECUTIVA"), False)
                            If vCOMPE = True Then
                                ' The fund amount is subtracted only when 13 is positive, and 13
                                ' can end below zero if 42 is larger. After a finiquito reset, 42
                                ' is zero, so nothing is subtracted.
                                If mCONCEPTOS("13").Total > 0 Then
                                    mCONCEPTOS("13").Total -= mCONCEPTOS("42").Total
                                    mCONCEPTOS("13").Exento = 0
                                    mCONCEPTOS("13").Gravado = mCONCEPTOS("13").Total - mCONCEPTOS("13").Exento
                                End If
                            End If

                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
' This label is the target of both exclusion jumps and is also reached after normal completion.
ALINEA_9640:
    End Function

    ''' <summary>
    ''' A captured 42A takes the first non-zero of Cap1, Cap2 or Cap3, or else 0. An uncaptured 42A
    ''' keeps its incoming Total. Both Exento and Gravado are set to zero, and nothing is added to
    ''' PGR1.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim oConcepto As CLS_CONCEPTO

            With mCONCEPTOS
                oConcepto = .Item("42A")

                If oConcepto.Capturado Then
                    If .Item("42A").Cap1 <> 0 Then
                        .Item("42A").Total = .Item("42A").Cap1
                    ElseIf .Item("42A").Cap2 <> 0 Then
                        .Item("42A").Total = .Item("42A").Cap2
                    ElseIf .Item("42A").Cap3 <> 0 Then
                        .Item("42A").Total = .Item("42A").Cap3
                    Else
                        .Item("42A").Total = 0
                    End If
                End If

                'acumuladores
                .Item("42A").Exento = 0
                .Item("42A").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured Cap1 becomes Total. Otherwise the incoming Total is added to PGR1 and taxed in
    ''' full. Concept 43 is also written by p_43_LiquidacionFondoAhorroTrabajador, so whichever runs
    ''' later decides 43's Total.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If mCONCEPTOS("43").Capturado Then
                    mCONCEPTOS("43").Total = mCONCEPTOS("43").Cap1

                End If

                'acumuladores
                mCONCEPTOS("PGR1").Total += mCONCEPTOS("43").Total
                ''acumuladores
                mCONCEPTOS("43").Exento = 0
                mCONCEPTOS("43").Gravado = mCONCEPTOS("43").Total - mCONCEPTOS("43").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try
    End Function


#Region "devolucion fondo ahorro (antes liquidacion"

    ''' <summary>
    ''' A captured 44 takes the first non-zero capture. Otherwise it takes balance 54 from mSALDOS
    ''' when that lookup yields an object; if neither applies, Total keeps its incoming value. The
    ''' result is mirrored to EX44 and treated as fully exempt.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim oConcepto As CLS_CONCEPTO

            With mCONCEPTOS
                oConcepto = .Item("44")

                If oConcepto.Capturado Then
                    If oConcepto.Cap1 <> 0 Then
                        oConcepto.Total = oConcepto.Cap1
                    ElseIf oConcepto.Cap2 <> 0 Then
                        oConcepto.Total = oConcepto.Cap2
                    ElseIf oConcepto.Cap3 <> 0 Then
                        oConcepto.Total = oConcepto.Cap3
                    Else
                        oConcepto.Total = 0
                    End If

                ElseIf mSALDOS("54") IsNot Nothing Then
                    oConcepto.Total = mSALDOS("54").Saldo
                End If

                ' EX44 is assigned, not accumulated, so it always equals 44's final Total.
                mCONCEPTOS("EX44").Total = oConcepto.Total
                'acumuladores
                oConcepto.Exento = oConcepto.Total
                oConcepto.Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This mirrors p_44_DevolucionFondoAhorroTrabajador using balance 54A and companion EX44A, and
    ''' the whole amount is exempt.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim oConcepto As CLS_CONCEPTO

            With mCONCEPTOS
                oConcepto = .Item("44A")

                If oConcepto.Capturado Then
                    If oConcepto.Cap1 <> 0 Then
                        oConcepto.Total = oConcepto.Cap1
                    ElseIf oConcepto.Cap2 <> 0 Then
                        oConcepto.Total = oConcepto.Cap2
                    ElseIf oConcepto.Cap3 <> 0 Then
                        oConcepto.Total = oConcepto.Cap3
                    Else
                        oConcepto.Total = 0
                    End If

                ElseIf mSALDOS("54A") IsNot Nothing Then
                    oConcepto.Total = mSALDOS("54A").Saldo
                End If

                'acumuladores
                mCONCEPTOS("EX44A").Total = oConcepto.Total
                oConcepto.Exento = oConcepto.Total
                oConcepto.Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    '>>>>>>> LIQUIDACION DEL FONDO DE AHORRO TRABAJADOR (AL FINDE PERIODO)

    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' A captured 43 takes the first non-zero capture. Otherwise 43 is the annual accumulation
        ' of 54 minus half of 71. Exento, Gravado and the accumulators are not touched.
        Try

            Dim oConcepto As CLS_CONCEPTO

            With mCONCEPTOS
                oConcepto = .Item("43")

                If oConcepto.Capturado Then
                    If oConcepto.Cap1 <> 0 Then
                        oConcepto.Total = oConcepto.Cap1
                    ElseIf oConcepto.Cap2 <> 0 Then
                        oConcepto.Total = oConcepto.Cap2
                    ElseIf oConcepto.Cap3 <> 0 Then
                        oConcepto.Total = oConcepto.Cap3
                    Else
                        oConcepto.Total = 0
                    End If
                Else
                    ' Example: an annual 54 of 8000 with a 71 of 1000 gives 7500. This reads 54
                    ' from the concept collection, not from mSALDOS as
                    ' p_44_DevolucionFondoAhorroTrabajador does.
                    oConcepto.Total = (mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2))

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This is the company-side counterpart of the liquidation above, based on 54A. It also leaves
    ''' Exento, Gravado and the accumulators untouched.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim oConcepto As CLS_CONCEPTO

            With mCONCEPTOS
                oConcepto = .Item("43A")

                If oConcepto.Capturado Then
                    If oConcepto.Cap1 <> 0 Then
                        oConcepto.Total = oConcepto.Cap1
                    ElseIf oConcepto.Cap2 <> 0 Then
                        oConcepto.Total = oConcepto.Cap2
                    ElseIf oConcepto.Cap3 <> 0 Then
                        oConcepto.Total = oConcepto.Cap3
                    Else
                        oConcepto.Total = 0
                    End If
                Else
                    ' For example, an annual 54A of 12000 with a 71 of 3000 gives 10500.
                    oConcepto.Total = (mCONCEPTOS("54A").AcumuladoAnual - (mCONCEPTOS("71").Total / 2))

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 44Z takes the first non-zero capture. Otherwise it sums the totals of 44, 44A and
    ''' 28; for example, 5000 + 5000 + 300 gives 10300. This must run after the formulas that set
    ''' those three concepts, because it reads and then zeroes them.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If mCONCEPTOS("44Z").Capturado Then

                    If mCONCEPTOS("44Z").Cap1 <> 0 Then
                        mCONCEPTOS("44Z").Total = mCONCEPTOS("44Z").Cap1
                    ElseIf mCONCEPTOS("44Z").Cap2 <> 0 Then
                        mCONCEPTOS("44Z").Total = mCONCEPTOS("44Z").Cap2
                    ElseIf mCONCEPTOS("44Z").Cap3 <> 0 Then
                        ' When captured with all three captures at zero, Total becomes zero.
                        mCONCEPTOS("44Z").Total = mCONCEPTOS("44Z").Cap3
                    Else
                        mCONCEPTOS("44Z").Total = 0
                    End If
                Else
                    mCONCEPTOS("44Z").Total = mCONCEPTOS("44").Total + mCONCEPTOS("44A").Total + mCONCEPTOS("28").Total
                End If

                ' The three totals are zeroed in the captured branch too, so the amount appears
                ' only in 44Z. EX44, EX44A and the Exento fields of 44 and 44A keep their values.
                mCONCEPTOS("44").Total = 0
                mCONCEPTOS("44A").Total = 0
                mCONCEPTOS("28").Total = 0
                mCONCEPTOS("44Z").Exento = 0
                mCONCEPTOS("44Z").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function

#End Region

#End Region
End Class
