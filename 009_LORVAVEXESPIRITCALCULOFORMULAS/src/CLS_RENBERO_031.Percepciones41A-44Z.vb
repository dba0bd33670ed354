' Computes a group of payroll perception concepts for one worker and period. They cover attendance
' and productivity bonuses, the savings-fund contribution and its interest, and the returns and
' settlements of the savings fund. Each method reads and writes entries of the shared mCONCEPTOS
' collection by concept key, so the order of calls matters: several methods read totals or
' captures that others set, and p_44Z_LIQFAEMPTRAB_ clears the totals it gathers. Most methods add
' their total into the PGR1 or PSGR accumulator and split it into exempt and taxable parts. Any
' exception is reported in a message box and the method returns without rethrowing.
Imports LORVAVEX.ESPIRIT.CALCULO.PERSISTENCIA
Imports System.Data.OleDb
Imports System.Data
Imports System.Data.SqlClient

Partial Public Class CLS_RENBERO_031
    Implements I_FORMULARIO

    ''' <summary>
    ''' A captured value uses Cap2 when it is nonzero and otherwise Cap1. An uncaptured 41A keeps
    ''' whatever Total it already had, and the company bonuses below are added on top of it.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If
                ' The bonus depends on characters 5 to 7 of the trimmed position key. For example,
                ' a key whose 5th to 7th characters are "610" adds 150, so a captured 200 becomes
                ' 350. The three code lists share no code, so at most one bonus is added.
                If mTRABAJADOR.ClaveCompania.Trim = "012" And mPERIODO.IsMesFin = True Then
                    If Mid(CType(mTRABAJADOR, CLS_TRABAJADORc).ClavePuesto.Trim, 5, 3) = "605" Or
                       Mid(CType(mTRABAJADOR, CLS_TRABAJADORc).ClavePuesto.Trim, 5, 3) = "615" Or
                       Mid(CType(mTRABAJADOR, CLS_TRABAJADORc).ClavePuesto.Trim, 5, 3) = "623" Then
                        .Item("41A").Total += 100.0R

                    End If
                    If Mid(CType(mTRABAJADOR, CLS_TRABAJADORc).ClavePuesto.Trim, 5, 3) = "610" Or
                       Mid(CType(mTRABAJADOR, CLS_TRABAJADORc).ClavePuesto.Trim, 5, 3) = "628" Then
                        .Item("41A").Total += 150.0R
                    End If
                    If Mid(CType(mTRABAJADOR, CLS_TRABAJADORc).ClavePuesto.Trim, 5, 3) = "612" Or
                       Mid(CType(mTRABAJADOR, CLS_TRABAJADORc).ClavePuesto.Trim, 5, 3) = "613" Or
                       Mid(CType(mTRABAJADOR, CLS_TRABAJADORc).ClavePuesto.Trim, 5, 3) = "616" Or
                       Mid(CType(mTRABAJADOR, CLS_TRABAJADORc).ClavePuesto.Trim, 5, 3) = "601" Or
                       Mid(CType(mTRABAJADOR, CLS_TRABAJADORc).ClavePuesto.Trim, 5, 3) = "607" Or
                       Mid(CType(mTRABAJADOR, CLS_TRABAJADORc).ClavePuesto.Trim, 5, 3) = "608" Then
                        .Item("41A").Total += 80.0R
                    End If
                End If

                ' 53E mirrors the final 41A total, bonus included. PGR1 accumulates it, so calling
                ' this method twice would add it twice.
                .Item("53E").Total = .Item("41A").Total
                .Item("PGR1").Total += .Item("41A").Total

                ' The whole 41A amount is taxable.
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS
                ' A captured value replaces the total outright. Otherwise only company "005" with
                ' branch "005" receives a value, taken from 40B's first capture rather than its
                ' total, so 40B's captures must already be loaded.
                If .Item("41B").Capturado Then
                    .Item("41B").Total = .Item("41B").Cap1
                Else
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                        .Item("41B").Total = .Item("40B").Cap1
                    End If
                End If

                .Item("PGR1").Total += .Item("41B").Total

                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try
    End Function

    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS
                If .Item("41C").Capturado Then
                    ' Cap1 is a count multiplied by the daily wage. For example, 2 × 300 gives
                    ' 600. The same amount is mirrored into 40B as fully taxable.
                    .Item("41C").Total = .Item("41C").Cap1 * CType(mTRABAJADOR, CLS_TRABAJADORc).SueldoDiario

                    .Item("40B").Total = .Item("41C").Total            ' PARA EFECTOS DE IMSS
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

                Else
                    ' The automatic bonus requires company "002", CategoriaFactor "S", worker type
                    ' SNA or SPA, and department 304 or 1022. It pays one daily wage.
                    If mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.CategoriaFactor = "S" And
                       (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") And
                       (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then

                        .Item("41C").Total = CType(mTRABAJADOR, CLS_TRABAJADORc).SueldoDiario
                        ' The bonus is kept only when DAUS equals DIASO and DIASR is zero. For
                        ' example, DAUS 2 with DIASO 2 and DIASR 0 keeps it, while DIASR 1 cancels
                        ' it. 40B is then set from the result, so a cancelled bonus also zeroes
                        ' 40B.
                        If .Item("DAUS").Total - .Item("DIASO").Total <> 0 Or .Item("DIASR").Total <> 0 Then
                            .Item("41C").Total = 0

                        End If
                        .Item("40B").Total = .Item("41C").Total            ' PARA EFECTOS DE IMSS
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    End If
                End If
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try
    End Function

    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                ' Without a capture, 41D keeps its prior Total, which is still added to PGR1 and
                ' treated as fully taxable.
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

    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS
                ' Same pattern as 41D: a capture overrides the total, and the result is added to
                ' PGR1 as fully taxable.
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

    ''' <summary>
    ''' MOD_CALCULO "F" changes the calculation in two ways. It drops the DVAC days from both caps
    ''' and from the day count, and it clears concept 42 unless the concept is flagged IsFiniquito.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        Try

            Dim TmpDeduccion As Double
            Dim vPeriodo As CLS_PERIODO
            Dim vTrabajador As CLS_TRABAJADORc
            Dim MtotalPercepcionesEx As Double
            Dim vConceptos As CLS_COLLECTION_CONCEPTOS
            Dim vAnuales As CLS_COLLECTION_CONCEPTOS
            Dim mTopeVariableSueldo As Double
            Dim mTopeExentoVariableDiario As Double

            Dim mTopeVariablePeriodo As Double, mExentoVariablePeriodo As Double

            Dim sipa As Double = 0


            Dim vDias As Double

            Dim diasPeriodo As Double = 0
            Dim diasAusent As Double = 0

            vPeriodo = mPERIODO
            vTrabajador = mTRABAJADOR
            vConceptos = mCONCEPTOS
            vAnuales = mANUALES


            ' IIf evaluates both branches, so both parameters are read whichever one is chosen.
            ' AplicaUma picks the base for the period cap, and Exento_UMA picks the base for the
            ' exempt cap.
            mTopeVariableSueldo = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            mTopeExentoVariableDiario = IIf(mCONCEPTOS("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            'DECRETO 13 DE DICIEMBRE DEL 2000
            MtotalPercepcionesEx = vConceptos("DVAC").Total
            If MOD_CALCULO = "F" Then MtotalPercepcionesEx = 0

            ' The period cap is the base × 30 × 10 × 0.13 spread per day, then multiplied by the
            ' paid days. For example, base 100 with 15 days gives 3900 / 30 × 15 = 1950.
            mTopeVariablePeriodo = (mTopeVariableSueldo * 30 * 10 * 0.13)
            mTopeVariablePeriodo = (mTopeVariablePeriodo / 30) * (vConceptos("DNOM").Total + MtotalPercepcionesEx + vConceptos("SEPD").Total + vConceptos("DPEND").Total + vConceptos("DIASO").Total)

            ' The exempt ceiling uses the same 30 × 10 × 0.13 product on its own base, minus the
            ' amount already accumulated in the annual EX42. For example, 3900 − 3000 leaves 900,
            ' and a negative remainder is floored at 0.
            mExentoVariablePeriodo = mTopeExentoVariableDiario * 30 * 10 * 0.13

            mExentoVariablePeriodo = mExentoVariablePeriodo - vAnuales("EX42").AcumuladoMensual
            mExentoVariablePeriodo = IIf(mExentoVariablePeriodo <= 0, 0, mExentoVariablePeriodo)

            vDias = vPeriodo.Dias

            ' Captured branch: the captured Cap1 is used as given, with no cap applied. The whole
            ' amount, or zero after the "F" clearing, becomes exempt.
            If mCONCEPTOS("42").Capturado Then
                If Not mCONCEPTOS("42").Cap1 = 0 Then
                    mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                    TmpDeduccion = mCONCEPTOS("42").Total
                Else
                    TmpDeduccion = 0
                    mCONCEPTOS("42").Total = TmpDeduccion

                End If

                If MOD_CALCULO = "F" And Not mCONCEPTOS("42").IsFiniquito Then
                    TmpDeduccion = 0
                    mCONCEPTOS("42").Cap1 = TmpDeduccion
                    mCONCEPTOS("42").Cap2 = TmpDeduccion
                    mCONCEPTOS("42").Cap3 = TmpDeduccion
                    mCONCEPTOS("42").Total = TmpDeduccion
                    mCONCEPTOS("42").Capturado = False
                End If
                vConceptos("42").Exento = TmpDeduccion
            Else
                ' Each code is wrapped in commas so that only a whole entry of the comma-separated
                ' parameter list matches. A listed department or position leaves the function
                ' before concept 42, EX42 or PSGR are touched.
                If InStr(gPARAMS02.NoPagaFondoDepto, "," + vTrabajador.ClaveDepartamento.Trim + ",") Then Exit Function
                If InStr(gPARAMS02.NoPagaFondoPuesto, "," + vTrabajador.ClavePuesto.Trim + ",") Then Exit Function

                sipa = vConceptos("DVIG").Total + MtotalPercepcionesEx + vConceptos("SEPD").Total + vConceptos("DPEND").Total

                diasPeriodo = MtotalPercepcionesEx + vConceptos("DIASC").Total + vConceptos("DPEND").Total + vConceptos("SEPD").Total

                ' The day count is DVIG plus the vacation, DIASC, DPEND and SEPD days, minus the
                ' net absences (DAUS − DIASO), floored at zero.
                diasAusent = vConceptos("DAUS").Total - vConceptos("DIASO").Total
                sipa = vConceptos("DVIG").Total + diasPeriodo - diasAusent


                If sipa <= 0 Then sipa = 0

                Dim fondoAhorro As Double
                ' Worker types starting with "S" take the FondoAhorroSp rate, and all others take
                ' FondoAhorroCp.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    fondoAhorro = gPARAMS02.FondoAhorroSp
                Else
                    fondoAhorro = gPARAMS02.FondoAhorroCp

                End If

                ' Contribution = daily wage × days × rate. For example, 400 × 15 × 0.1 = 600. Cap1
                ' keeps the day count so it can be seen later.
                TmpDeduccion = vTrabajador.SueldoDiario * sipa * fondoAhorro
                vConceptos("42").Cap1 = sipa
                vConceptos("42").Total = TmpDeduccion


                If MOD_CALCULO = "F" And Not mCONCEPTOS("42").IsFiniquito Then
                    TmpDeduccion = 0
                    mCONCEPTOS("42").Cap1 = TmpDeduccion
                    mCONCEPTOS("42").Cap2 = TmpDeduccion
                    mCONCEPTOS("42").Cap3 = TmpDeduccion
                    mCONCEPTOS("42").Total = TmpDeduccion
                    mCONCEPTOS("42").Capturado = False
                End If


                ' The contribution is first capped at the period cap, and then its exempt part is
                ' limited to the remaining exempt ceiling. For example, with 600 and an exempt
                ' ceiling of 900, all 600 is exempt. With a ceiling of 0, none is.
                If TmpDeduccion > mTopeVariablePeriodo Then
                    TmpDeduccion = mTopeVariablePeriodo
                End If

                If TmpDeduccion > mExentoVariablePeriodo Then
                    vConceptos("42").Exento = mExentoVariablePeriodo
                Else
                    vConceptos("42").Exento = TmpDeduccion
                End If
            End If

            ' Total is rewritten after the cap, so in the uncaptured branch it holds the capped
            ' amount. EX42 then carries the exempt part, and only the difference goes to PSGR.
            vConceptos("42").Total = TmpDeduccion

            vConceptos("EX42").Total = vConceptos("42").Exento

            vConceptos("PSGR").Total += (vConceptos("42").Total - vConceptos("EX42").Total)


            ' Payroll type 6 clears concept 42 and EX42 at this point.
            If vPeriodo.TipoNomina = 6 Then
                vConceptos("42").Total = 0
                vConceptos("EX42").Total = 0
                vConceptos("42").Exento = 0
                vConceptos("42").Gravado = 0
            End If


            If vTrabajador.ClaveCompania.Trim = "001" Then

                Dim mSquery As String
                Dim mFilas() As System.Data.DataRow


                ' Single quotes in the worker key are doubled so that the DataTable.Select filter
                ' expression stays valid.
                mSquery = "CLAVE_TRABAJADOR = '" & Replace(vTrabajador.Clave.Trim, "'", "''") & "'"

                mFilas = MOD_TABLAS.gdtDATOsEXTRAS.Select(mSquery)
                Dim MCompEjec As Boolean = False
                If mFilas.Length > 0 Then
                    ' A missing row or a DBNull COMP_EJECUTIVA counts as False.
                    MCompEjec = IIf(Not IsDBNull(mFilas(0)("COMP_EJECUTIVA")), mFilas(0)("COMP_EJECUTIVA"), False)
                End If


                ' For these workers, a positive concept 13 is reduced by the final 42 total and is
                ' left fully taxable.
                If MCompEjec AndAlso vConceptos("13").Total > 0 Then
                    vConceptos("13").Total -= vConceptos("42").Total
                    vConceptos("13").Exento = 0
                    vConceptos("13").Gravado = vConceptos("13").Total - vConceptos("13").Exento

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("42A")
                ' The first nonzero of Cap1, Cap2 and Cap3 wins, and all three being zero gives 0.
                ' Interest is neither exempt nor taxable here, and it is not added to any
                ' accumulator.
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
                If .Item("43").Capturado Then
                    .Item("43").Total = (.Item("43").Cap1)
                End If
                .Item("PGR1").Total += .Item("43").Total

                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try
    End Function


    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")
                ' If nothing is captured, the total is the worker's balance for saldo key 54. When
                ' no balance entry exists, Total keeps its prior value.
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

                    If Not mSALDOS("54") Is Nothing Then
                        .Total = mSALDOS("54").Saldo
                    End If

                End If
                .Exento = 0
                .Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("44A")
                ' Same capture order as p_44, with the balance taken from saldo key 54A.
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

                    If Not mSALDOS("54A") Is Nothing Then
                        .Total = mSALDOS("54A").Saldo
                    End If

                End If
                .Exento = 0
                .Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


#Region "TERMINO DE RELACION"
    ''' <summary>
    ''' This method and p_43_ValesGasolina_ both set the Total of concept 43, so whichever runs
    ''' later decides the final value.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                    ' Division binds first. For example, an annual 54 of 1000 with a 71 total of
                    ' 400 gives 1000 − 200 = 800. Exento and Gravado are left unchanged.
                    .Total = mCONCEPTOS("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                    ' Division binds first: annual 54A accumulated minus half of 71's total.
                    .Total = mCONCEPTOS("54A").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' When the concept is captured but Cap1 to Cap3 are all zero, 44Z keeps its prior
                ' Total.
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' 44Z consolidates 44, 44A and 28, so those three must already be computed
                    ' before this runs.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                ' The source totals are cleared so that each amount appears only in 44Z. A second
                ' uncaptured run would therefore sum zeros and set 44Z to 0.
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

#End Region


End Class
