' Computes single payroll concept amounts for one worker in one period: attendance and
' productivity bonuses, the savings fund with its exempt cap, savings-fund interest, refunds and
' liquidation, and fuel vouchers. Every routine reads and writes entries of the shared concept
' collection, keyed by code. Most follow one pattern: a captured value takes precedence over a
' computed one, the Total is added into an accumulator (PGR1, or PSGR for the savings fund),
' Exento is set and Gravado becomes Total minus Exento. Call order matters because routines read
' each other's results. 41B reads 40B, which 41C writes. 42 reads day counters and reduces concept
' 13. 44Z consumes and zeroes 44, 44A and 28. Any exception is shown in a message box and
' swallowed, so writes made before the failure stay in the collection.
Imports System.Data.OleDb
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Data.Common
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_TRABAJADOR

Partial Public Class CLS_CRYSTAL_MOS
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets attendance bonus 41A, adds a fixed month-end amount for company 012 depending on the
    ''' position key, copies the result into 53E and adds it to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' When captured, a nonzero Cap2 wins over Cap1. When not captured, the
                        ' Total already in the concept is kept, and the bonuses below are added to
                        ' it.
                        If mCONCEPTOS.Item("41A").Capturado Then
                            If mCONCEPTOS.Item("41A").Cap2 <> 0 Then
                                mCONCEPTOS.Item("41A").Total = mCONCEPTOS.Item("41A").Cap2
                            Else
                                mCONCEPTOS.Item("41A").Total = mCONCEPTOS.Item("41A").Cap1
                            End If
                        End If

                        ' Mid is 1-based, so this tests characters 5 to 7 of the trimmed position
                        ' key. For example "ABCD610X" yields "610" and adds 150. A key shorter
                        ' than five characters yields an empty string and matches no group.
                        If mTRABAJADOR.ClaveCompania.Trim = "012" And mPERIODO.IsMesFin Then

                            ' The three code groups share no value, so at most one of the amounts
                            ' 100, 150 or 80 is added per call.
                            If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "605" Or
                                Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "615" Or
                                Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "623" Then
                                mCONCEPTOS.Item("41A").Total += 100
                            End If

                            If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "610" Or
                                Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "628" Then
                                mCONCEPTOS.Item("41A").Total += 150
                            End If

                            If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "612" Or
                                Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "613" Or
                                Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "616" Or
                                Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "601" Or
                                Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "607" Or
                                Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "608" Then
                                mCONCEPTOS.Item("41A").Total += 80
                            End If

                        End If

                        ' 53E is overwritten with the final 41A amount, while PGR1 is accumulated,
                        ' so each call adds 41A to PGR1 again.
                        mCONCEPTOS.Item("53E").Total = mCONCEPTOS.Item("41A").Total
                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("41A").Total
                        ' Nothing is exempt, so Gravado always equals Total.
                        mCONCEPTOS.Item("41A").Exento = 0
                        mCONCEPTOS.Item("41A").Gravado = mCONCEPTOS.Item("41A").Total - mCONCEPTOS.Item("41A").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets perfect-attendance concept 41B from its capture or, for company 005 at branch 005, from
    ''' the Cap1 of concept 40B, then adds it to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("41B").Capturado Then
                        mCONCEPTOS.Item("41B").Total = mCONCEPTOS.Item("41B").Cap1
                    ' Inside the inner With, ClaveCompania and ClaveSucursal belong to the worker.
                    ' Workers outside this case keep whatever Total 41B already holds.
                    ElseIf .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005" Then
                        mCONCEPTOS.Item("41B").Total = mCONCEPTOS.Item("40B").Cap1
                    End If

                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("41B").Total
                    mCONCEPTOS.Item("41B").Exento = 0
                    mCONCEPTOS.Item("41B").Gravado = mCONCEPTOS.Item("41B").Total - mCONCEPTOS.Item("41B").Exento
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes attendance bonus 41C as days times daily salary and mirrors the amount into concept
    ''' 40B with no exempt part. Only this concept is added to PGR1.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR

                    ' Captured Cap1 is a day count. For example, Cap1 = 2 with SueldoDiario = 350
                    ' gives 700 for both 41C and 40B.
                    If mCONCEPTOS.Item("41C").Capturado Then
                        mCONCEPTOS.Item("41C").Total = mCONCEPTOS.Item("41C").Cap1 * .SueldoDiario
                        mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("41C").Total
                        mCONCEPTOS.Item("40B").Exento = 0
                        mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento
                    ' Eligible uncaptured workers need all of the following: company 002,
                    ' CategoriaFactor "S", type SNA or SPA, and department 304 or 1022. They get
                    ' one day of salary. Other uncaptured workers leave 41C and 40B unchanged.
                    ElseIf .ClaveCompania.Trim = "002" And .CategoriaFactor = "S" And (.TipoTrabajador.Trim = "SNA" Or .TipoTrabajador.Trim = "SPA") And (.ClaveDepartamento.Trim = "304" Or .ClaveDepartamento.Trim = "1022") Then

                        mCONCEPTOS.Item("41C").Total = .SueldoDiario

                        ' Arithmetic and comparison bind before Or, so this reads as (DAUS - DIASO
                        ' <> 0) Or (DIASR <> 0). DAUS 2 with DIASO 1 cancels the bonus, and DAUS 1
                        ' with DIASO 1 and DIASR 0 keeps it.
                        If mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIASO").Total <> 0 Or mCONCEPTOS.Item("DIASR").Total <> 0 Then
                            mCONCEPTOS.Item("41C").Total = 0
                        End If

                        ' 40B receives only this Total. p_41B reads 40B.Cap1 instead, so the two
                        ' routines do not feed each other through Total.
                        mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("41C").Total
                        mCONCEPTOS.Item("40B").Exento = 0
                        mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento

                    End If

                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("41C").Total
                    mCONCEPTOS.Item("41C").Exento = 0
                    mCONCEPTOS.Item("41C").Gravado = mCONCEPTOS.Item("41C").Total - mCONCEPTOS.Item("41C").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Productivity bonus 41D: a captured Cap1 replaces the Total, which then goes fully taxable
    ''' into PGR1.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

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

    ''' <summary>
    ''' Sales productivity 41E follows the same capture, PGR1 and fully-taxable steps as 41D.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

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
    ''' Computes the savings-fund contribution 42 and its exempt part EX42 and adds the taxable
    ''' remainder to PSGR. MOD_CALCULO "F" drops vacation days and clears the concept unless it is
    ''' marked IsFiniquito.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                     ByVal MOD_CALCULO As String)

        Dim qFONDO_AHORRO As Double = 0
        Dim qDIAS_TOMADOS As Double = 0
        Dim qSuedoFondoAhorro As Double = 0
        Dim qUMA As Double = 0

        Dim qFondoNuevaRegla As Double
        Dim qUma_NomDiarioGravado As Double

        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        With mANUALES

                            ' AplicaUma "SI" selects the UMA daily value for the taxable cap, and
                            ' any other value selects the minimum wage. Exento_UMA makes the same
                            ' choice for the exempt base, but as a boolean test.
                            qUMA = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim qExcentoUma As Double = IIf(mCONCEPTOS("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            Dim qVACACIONES As Double = mCONCEPTOS.Item("DVAC").Total
                            ' Under calculation mode "F", vacation days take no part in any day
                            ' count below.
                            If MOD_CALCULO = "F" Then qVACACIONES = 0

                            ' The monthly cap is base × 30 × 10 × 0.13, then prorated per day.
                            ' With a base of 100 it is 3900 a month, or 130 a day. With 15 paid
                            ' days (DNOM + vacations + SEPD + DPEND + DIASO) the cap is 1950.
                            qUma_NomDiarioGravado = qUMA * 30 * 10 * 0.13

                            qUma_NomDiarioGravado = ((qUma_NomDiarioGravado / 30) * (mCONCEPTOS.Item("DNOM").Total + qVACACIONES + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIASO").Total))


                            ' The exempt room uses the same monthly formula on the exempt base.
                            qFondoNuevaRegla = (qExcentoUma * 30 * 10 * 0.13)

                            ' The innermost With is mANUALES, so this reads EX42 from the annual
                            ' collection and subtracts the exempt amount already granted this
                            ' month. For example, 3900 - 3000 leaves 900, and an accumulated 4000
                            ' is floored to 0.
                            qFondoNuevaRegla -= .Item("EX42").AcumuladoMensual
                            qFondoNuevaRegla = IIf(qFondoNuevaRegla <= 0, 0, qFondoNuevaRegla)

                            Dim qDias As Double = mPERIODO.Dias

                            ' A captured amount is used as given. It skips both caps and is exempt
                            ' in full. A captured Cap1 of 0 yields 0.
                            If mCONCEPTOS("42").Capturado Then
                                If mCONCEPTOS("42").Cap1 <> 0 Then
                                    mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                                    qSuedoFondoAhorro = mCONCEPTOS("42").Total
                                Else
                                    qSuedoFondoAhorro = 0
                                    mCONCEPTOS("42").Total = qSuedoFondoAhorro
                                End If

                                ' In mode "F", unless the concept is a settlement item, all
                                ' capture fields are cleared and Capturado is reset, so later
                                ' steps and screens see no capture.
                                If MOD_CALCULO = "F" And Not mCONCEPTOS("42").IsFiniquito Then
                                    qSuedoFondoAhorro = 0
                                    mCONCEPTOS("42").Cap1 = qSuedoFondoAhorro
                                    mCONCEPTOS("42").Cap2 = qSuedoFondoAhorro
                                    mCONCEPTOS("42").Cap3 = qSuedoFondoAhorro
                                    mCONCEPTOS("42").Total = qSuedoFondoAhorro
                                    mCONCEPTOS("42").Capturado = False
                                End If

                                mCONCEPTOS.Item("42").Exento = qSuedoFondoAhorro
                            Else
                                ' InStr returns a position, and any nonzero value counts as True.
                                ' The key is wrapped in commas so "30" cannot match "304", which
                                ' means the parameter list needs leading and trailing commas for
                                ' its first and last entries to match. Exiting here leaves 42,
                                ' EX42 and PSGR untouched.
                                If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then
                                    Exit Function
                                End If
                                If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                                    Exit Function
                                End If

                                Dim qDiasFondoAhorro As Double = mCONCEPTOS.Item("DVIG").Total + qVACACIONES + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total

                                ' Paid fund days are DVIG plus vacations, DIASC, DPEND and SEPD,
                                ' minus absences net of DIASO (DAUS - DIASO), floored at zero. For
                                ' example, DVIG 15, DAUS 2 and DIASO 1 with the rest 0 gives 14
                                ' days.
                                qFONDO_AHORRO = qVACACIONES + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
                                qDIAS_TOMADOS = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIASO").Total

                                qDiasFondoAhorro = mCONCEPTOS.Item("DVIG").Total + qFONDO_AHORRO - qDIAS_TOMADOS
                                If qDiasFondoAhorro <= 0 Then qDiasFondoAhorro = 0

                                Dim qPorcentaje As Double
                                ' A worker type starting with "S" uses FondoAhorroSp. Any other
                                ' type, including an empty one, uses FondoAhorroCp.
                                If Mid$(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                    qPorcentaje = gPARAMS02.FondoAhorroSp
                                Else
                                    qPorcentaje = gPARAMS02.FondoAhorroCp
                                End If

                                ' With SueldoDiario 400, 14 days and a parameter of 0.13, the
                                ' contribution is 400 × 14 × 0.13 = 728.
                                qSuedoFondoAhorro = mTRABAJADOR.SueldoDiario * qDiasFondoAhorro * qPorcentaje

                                ' Cap1 ends up holding the day count, not an amount.
                                mCONCEPTOS.Item("42").Cap1 = qDiasFondoAhorro
                                mCONCEPTOS.Item("42").Total = qSuedoFondoAhorro

                                If MOD_CALCULO = "F" And Not mCONCEPTOS("42").IsFiniquito Then
                                    qSuedoFondoAhorro = 0
                                    mCONCEPTOS("42").Cap1 = qSuedoFondoAhorro
                                    mCONCEPTOS("42").Cap2 = qSuedoFondoAhorro
                                    mCONCEPTOS("42").Cap3 = qSuedoFondoAhorro
                                    mCONCEPTOS("42").Total = qSuedoFondoAhorro
                                    mCONCEPTOS("42").Capturado = False
                                End If

                                ' The contribution is clipped to the prorated cap first. The
                                ' exempt part is then the lesser of that amount and the remaining
                                ' monthly room. For example, 728 with 900 of room is fully exempt,
                                ' while 728 with 500 of room gives 500 exempt and 228 taxable.
                                If qSuedoFondoAhorro > qUma_NomDiarioGravado Then
                                    qSuedoFondoAhorro = qUma_NomDiarioGravado
                                End If

                                If qSuedoFondoAhorro > qFondoNuevaRegla Then
                                    mCONCEPTOS.Item("42").Exento = qFondoNuevaRegla
                                Else
                                    mCONCEPTOS.Item("42").Exento = qSuedoFondoAhorro
                                End If

                            End If

                            ' Both branches converge here. Total becomes the capped amount, or the
                            ' captured Cap1 (or 0) in the captured branch.
                            mCONCEPTOS.Item("42").Total = qSuedoFondoAhorro

                            ' EX42 mirrors the exempt part, and only the difference between Total
                            ' and EX42 goes to PSGR. Gravado of 42 is assigned only in the
                            ' TipoNomina 6 case below.
                            mCONCEPTOS.Item("EX42").Total = mCONCEPTOS.Item("42").Exento
                            mCONCEPTOS.Item("PSGR").Total += (mCONCEPTOS.Item("42").Total - mCONCEPTOS.Item("EX42").Total)

                            ' Payroll type 6 zeroes the concept, its exempt mirror and its taxable
                            ' part.
                            If mPERIODO.TipoNomina = 6 Then
                                mCONCEPTOS.Item("42").Total = 0
                                mCONCEPTOS.Item("EX42").Total = 0
                                mCONCEPTOS.Item("42").Exento = 0
                                mCONCEPTOS.Item("42").Gravado = 0
                            End If

                            ' Company 001 looks the worker up in the extra-data table. Single
                            ' quotes are doubled so the key is valid inside the DataTable.Select
                            ' filter literal, and only the first matching row is read.
                            If mTRABAJADOR.ClaveCompania.Trim = "001" Then

                                Dim dr() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                                Dim qCOMP_EJECUTIVA As Boolean = False

                                If dr.Length > 0 Then
                                    ' A DBNull COMP_EJECUTIVA, or no matching row at all, counts
                                    ' as False.
                                    qCOMP_EJECUTIVA = IIf(Not IsDBNull(dr(0)(("COMP_EJECUTIVA"))), dr(0)(("COMP_EJECUTIVA")), False)
                                End If

                                ' AndAlso skips the concept-13 test when the flag is False.
                                ' Concept 13 must already be computed, because the fund amount is
                                ' subtracted from its Total and the result is made fully taxable.
                                If qCOMP_EJECUTIVA AndAlso mCONCEPTOS("13").Total > 0 Then
                                    mCONCEPTOS.Item("13").Total -= mCONCEPTOS.Item("42").Total
                                    mCONCEPTOS.Item("13").Exento = 0
                                    mCONCEPTOS.Item("13").Gravado = mCONCEPTOS.Item("13").Total - mCONCEPTOS.Item("13").Exento
                                End If

                            End If

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Interest 42A takes the first nonzero of Cap1, Cap2 and Cap3 when captured, or 0 if all are
    ''' zero. When not captured it keeps its existing Total. It is recorded with zero exempt and
    ''' zero taxable parts, and no accumulator is touched.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS


                With .Item("42A")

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

            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fuel vouchers 43 take a captured Cap1 and are added to PGR1 as fully taxable. This overload
    ''' takes only three parameters.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("43").Capturado Then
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

    ''' <summary>
    ''' Refund 44 uses the first nonzero capture field when captured. Otherwise it takes the balance
    ''' stored under "54" in the balances collection, which is guarded against Nothing. With no such
    ''' balance it keeps its Total. Exento and Gravado are always zeroed.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                         ByVal mPERIODO As CLS_PERIODO,
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                With .Item("44")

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

                    ElseIf mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                    End If

                    .Exento = 0
                    .Gravado = 0

                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Refund 44A works like 44 but reads the balance stored under "54A".
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                       ByVal mPERIODO As CLS_PERIODO,
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                With .Item("44A")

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

                    ElseIf mSALDOS.Item("54A") IsNot Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                    End If

                    .Exento = 0
                    .Gravado = 0

                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes concept "43", the same code the fuel-voucher routine uses. The uncaptured amount is
    ''' the annual accumulation of 54 minus half of concept 71's Total, so 10000 and 2000 give 9000.
    ''' Exento and Gravado are left as they are.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                          ByVal mPERIODO As CLS_PERIODO,
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                With .Item("43")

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
                        .Total = (mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2))
                    End If


                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes concept 43A with the same capture rule and the same 54-and-71 formula as the routine
    ''' above.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                        ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                With .Item("43A")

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
                        .Total = (mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2))
                    End If


                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Combines refunds 44, 44A and concept 28 into 44Z, so it must run after those three are set.
    ''' For example, 5000 + 5000 + 300 gives 10300.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                With .Item("44Z")

                    ' This capture chain has no Else, so when all three capture fields are zero
                    ' the Total already in 44Z is kept instead of being set to 0.
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        End If
                    Else
                        .Total = mCONCEPTOS.Item("44").Total + mCONCEPTOS.Item("44A").Total + mCONCEPTOS.Item("28").Total
                    End If

                    ' The sources are zeroed on both paths so the combined amount is not paid
                    ' again through 44, 44A or 28. After this call their Totals no longer hold the
                    ' original amounts.
                    mCONCEPTOS.Item("44").Total = 0
                    mCONCEPTOS.Item("44A").Total = 0
                    mCONCEPTOS.Item("28").Total = 0

                    .Exento = 0
                    .Gravado = 0

                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function

End Class
