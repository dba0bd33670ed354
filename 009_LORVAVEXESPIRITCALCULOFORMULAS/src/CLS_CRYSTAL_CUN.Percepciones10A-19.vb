' Computes payroll earnings concepts keyed "10A" to "19": each routine reads a worker, a period
' and a concept collection, and writes Total, Exento and Gravado on that concept's item. Most
' routines take the amount from Cap1 when Capturado is set (some also add Cap2), add Total into
' the "PGR1" item, and split it into exempt and taxable parts. Several cap the exempt part at a
' multiple of a daily reference, chosen between gPARAMS02.UMA_Diario and gPARAMS02.SalarioMinimoDf
' by the concept's AplicaUma or Exento_UMA flag. Routines share state only through collection
' items and the globals gPARAMS02 and gdtDATOsEXTRAS, so 10C sees the exempt parts of 10, 17 and
' 18 only if those ran first. Each routine catches its own errors and shows them in a message box.
Imports LORVAVEX.ESPIRIT
Imports System.Data
Partial Public Class CLS_CRYSTAL_CUN
    Implements I_FORMULARIO

    ''' <summary>
    ''' Returns a five-slot array: slot 0 is the gross amount (SueldoDiario * 2 * Dias), slot 1 the
    ''' exempt part of this payment, slot 2 the taxable part, and slot 3 the accumulated exempt
    ''' after this payment. Slot 4 is never assigned. The cap is reference * 5 * nExentos. For
    ''' example, reference 100 and nExentos 2 give a cap of 1000. SueldoDiario 300 and Dias 3 give
    ''' gross 1800, and half of that (900) fits under the cap, so 900 is exempt and 900 taxable.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim mRESULT(4) As Double
        Dim MONTOXDIAS As Double
        Dim EXENTOS As Double
        Dim gravados As Double
        Dim mCadena As String
        Dim nEx As Integer

        Dim MONTO_TOPE As Double
        Dim MONTO_EXENTO As Double

        Try

            With mTRABAJADOR
                ' With Dias zero or negative, the array comes back with every slot still 0.
                If Dias > 0 Then
                    MONTO_TOPE = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * nExentos

                    mRESULT(0) = .SueldoDiario * 2 * Dias

                    ' The low-wage test always compares against SalarioMinimoDf, whatever
                    ' ExentoUMA selects for the cap. At or below it, the whole gross is exempt and
                    ' slot 2 stays 0.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        mRESULT(1) = mRESULT(0)
                        mRESULT(3) = mRESULT(0)
                    ElseIf (mRESULT(0) / 2) <= MONTO_TOPE Then
                        mRESULT(1) = mRESULT(0) / 2
                        mRESULT(2) = mRESULT(0) / 2
                        mRESULT(3) = mRESULT(0) / 2
                    Else
                        mRESULT(1) = MONTO_TOPE
                        mRESULT(2) = mRESULT(0) - MONTO_TOPE
                        mRESULT(3) = MONTO_TOPE
                    End If


                    ' The cap also bounds the running total. With AcumEx 200 and 900 exempt this
                    ' time, 1100 exceeds a cap of 1000, so slot 1 shrinks to the 800 of room left
                    ' (floored at 0) and slot 3 becomes the cap itself.
                    If AcumEx + mRESULT(3) > MONTO_TOPE Then
                        mRESULT(1) = MONTO_TOPE - AcumEx
                        If mRESULT(1) < 0 Then
                            mRESULT(1) = 0
                        End If
                        mRESULT(3) = MONTO_TOPE
                    Else
                        mRESULT(3) = AcumEx + mRESULT(3)
                    End If


                End If
            End With
            Return mRESULT
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same split and accumulated-cap logic as SUB_DESCANSO_. The only difference is that the
    ''' incoming nExentos is ignored and recomputed from Dias.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim mRESULT(4) As Double
        Dim MONTOXDIAS As Double
        Dim EXENTOS As Double
        Dim gravados As Double
        Dim mCadena As String
        Dim nEx As Integer

        Dim MONTO_TOPE As Double
        Dim MONTOEXCEDENTE As Double


        Dim MONTO_EXENTO As Double

        Dim Monto10xUMA As Double

        Try

            With mTRABAJADOR
                If Dias > 0 Then
                    Dim mUMA As Double = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                    ' Rounds Dias up to a whole count: 2.5 gives 3, while 3 stays 3. The cap
                    ' therefore scales with every started day.
                    nExentos = CDbl(IIf((Dias - Decimal.Truncate(CDec(Dias)) > 0), Decimal.Truncate(CDec(Dias)) + 1, Decimal.Truncate(CDec(Dias))))
                    MONTO_TOPE = mUMA * 5 * nExentos

                    mRESULT(0) = .SueldoDiario * 2 * Dias

                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        mRESULT(1) = mRESULT(0)
                        mRESULT(3) = mRESULT(0)
                    ElseIf (mRESULT(0) / 2) <= MONTO_TOPE Then
                        mRESULT(1) = mRESULT(0) / 2
                        mRESULT(2) = mRESULT(0) / 2
                        mRESULT(3) = mRESULT(0) / 2
                    Else
                        mRESULT(1) = MONTO_TOPE
                        mRESULT(2) = mRESULT(0) - MONTO_TOPE
                        mRESULT(3) = MONTO_TOPE
                    End If

                    ' As in SUB_DESCANSO_: the exempt slot is reduced to whatever room AcumEx
                    ' leaves under the cap, and slot 3 carries the new accumulated figure.
                    If AcumEx + mRESULT(3) > MONTO_TOPE Then
                        mRESULT(1) = MONTO_TOPE - AcumEx
                        If mRESULT(1) < 0 Then
                            mRESULT(1) = 0
                        End If
                        mRESULT(3) = MONTO_TOPE
                    Else
                        mRESULT(3) = AcumEx + mRESULT(3)
                    End If

                End If

            End With

            Return mRESULT
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Without a capture, Total keeps whatever it already held. Because PGR1 is accumulated with
    ''' +=, calling this twice for one worker adds the amount twice.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            'p_10A_HorasDobles
            With mCONCEPTOS
                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If
                .Item("PGR1").Total += .Item("10A").Total

                .Item("10A").Exento = 0
                ' Exento is forced to 0, so the whole amount is taxable.
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes a captured count (Cap1) at twice the hourly rate, taking SueldoDiario / 7 as that
    ''' rate. The exempt half is limited by a 5x reference cap shared with the exempt parts of
    ''' concepts 10, 17 and 18.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)


        Try

            With mCONCEPTOS

                If .Item("10C").Capturado Then
                    ' Example: Cap1 7 and SueldoDiario 350 give 7 * 50 * 2 = 700.
                    .Item("10C").Total = .Item("10C").Cap1 * (mTRABAJADOR.SueldoDiario / 7) * 2
                    .Item("10C").Exento = 0
                    .Item("10C").Gravado = 0

                    Dim mUMA As Double = CDbl(IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    Dim Monto10xUMA As Double = mUMA * 5
                    Dim MontoAcumExento As Double

                    ' When the total is 0, the routine leaves before touching EX10 or EXEN, with
                    ' Exento and Gravado already zeroed above.
                    If .Item("10C").Total = 0 Then Exit Function

                    ' Here the low-wage test uses the selected reference mUMA, unlike the SUB_
                    ' helpers, which use SalarioMinimoDf.
                    If mTRABAJADOR.SueldoDiario <= mUMA Then
                        .Item("10C").Exento = .Item("10C").Total
                        .Item("10C").Gravado = 0
                    Else
                        ' With reference 100 the cap is 500. A total of 700 splits 350 exempt and
                        ' 350 taxable, while a total of 1400 gives 500 exempt and 900 taxable.
                        If (.Item("10C").Total / 2) <= Monto10xUMA Then
                            .Item("10C").Exento = .Item("10C").Total / 2
                            .Item("10C").Gravado = .Item("10C").Total / 2
                        Else
                            .Item("10C").Exento = Monto10xUMA
                            .Item("10C").Gravado = .Item("10C").Total - Monto10xUMA
                        End If
                        ' Reads the Exento values already stored on 10, 17 and 18, so those
                        ' routines have to run earlier in the same pass.
                        MontoAcumExento = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                        If MontoAcumExento > Monto10xUMA Then
                            ' This branch runs only when the accumulated figure exceeds the cap,
                            ' so the difference is negative. The clamp below then leaves Exento at
                            ' 0 and makes the whole Total taxable.
                            .Item("10C").Exento = Monto10xUMA - MontoAcumExento
                            If .Item("10C").Exento < 0 Then .Item("10C").Exento = 0
                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                        End If

                    End If

                    ' Both buckets accumulate with +=, including the low-wage case where the
                    ' entire Total is exempt. 10C is not added to PGR1.
                    .Item("EX10").Total += .Item("10C").Exento
                    .Item("EXEN").Total += .Item("10C").Exento

                End If
            End With


        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same pattern as 10A: take Cap1 when captured, add it to PGR1, treat it as fully taxable.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("12").Capturado Then
                    .Item("12").Total = .Item("12").Cap1
                End If
                .Item("PGR1").Total += .Item("12").Total

                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try
    End Function

    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim MONTO10xUMA As Double
            Dim MONTO5xUMA As Double

            Dim DIAS_PAGADOS As Double
            Dim DIAS_BAJA As Double
            Dim DIAS_AUSENTES As Double

            Dim TOTAL_DIAS As Double
            Dim DIAS_CAPTURADOS As Double

            Dim EXENTOS As Double
            Dim GRAVADOS As Double
            Dim PAGA_SN As Boolean = False

            With mPERIODO

            End With

            With mCONCEPTOS
                ' Despite its name, this variable holds the single daily reference. The multiplier
                ' is applied later, when the cap Imp is computed.
                MONTO10xUMA = CDbl(IIf(.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                DIAS_CAPTURADOS = 0
                ' Total is reset to 0 before the company check. For workers outside the listed
                ' company keys, Total stays 0 and Exento and Gravado are not written.
                .Item("13").Total = DIAS_CAPTURADOS

                If (mTRABAJADOR.ClaveCompania.Trim = "001") Or
                   (mTRABAJADOR.ClaveCompania.Trim = "002") Or
                   (mTRABAJADOR.ClaveCompania.Trim = "003") Or
                   (mTRABAJADOR.ClaveCompania.Trim = "004") Or
                   (mTRABAJADOR.ClaveCompania.Trim = "005") Then

                    ' A captured nonzero Cap1 is used directly as the amount. A captured zero with
                    ' Cap3 = 1, or no capture at all, falls through to the lookup in
                    ' gdtDATOsEXTRAS. Any other captured zero pays nothing.
                    If mCONCEPTOS("13").Capturado Then
                        If mCONCEPTOS("13").Cap1 <> 0 Then
                            mCONCEPTOS("13").Total = mCONCEPTOS("13").Cap1
                            DIAS_CAPTURADOS = mCONCEPTOS("13").Total
                        Else
                            If mCONCEPTOS("13").Cap3 = 1 Then
                                PAGA_SN = True
                            Else
                                DIAS_CAPTURADOS = 0
                                mCONCEPTOS("13").Total = DIAS_CAPTURADOS
                            End If
                        End If
                    Else
                        PAGA_SN = True
                    End If

                    If PAGA_SN Then
                        'CONSULTA EN DATOS EXTRAS SI TIENE PAGO COMPENSACION EJECUTIVA
                        Dim MyRow() As DataRow
                        Dim PagaSN As Boolean = False
                        Dim PAGÓ As Boolean
                        ' Filters the extra-data table by worker key, doubling single quotes so
                        ' the key cannot break the DataTable filter expression.
                        MyRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                        ' Only the first matching row is read. A missing row or a DBNull
                        ' COMP_EJECUTIVA means no payment.
                        If MyRow.Length > 0 Then PagaSN = IIf(Not IsDBNull(MyRow(0).Item("COMP_EJECUTIVA")), MyRow(0).Item("COMP_EJECUTIVA"), False)

                        If PagaSN Then
                            ' The key must match a whole list entry; an empty key never matches. An
                            ' exit here leaves Exento and Gravado unset.
                            If mTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                            If mTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function

                            'PAGA

                            TOTAL_DIAS = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total
                            ' Counts paid days as DVAC + DIASC + DPEND.
                            DIAS_PAGADOS = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPEND").Total
                            DIAS_AUSENTES = .Item("DAUS").Total
                            ' Overwrites the earlier TOTAL_DIAS sum with DVIG + paid days - DAUS,
                            ' then adds DIASO.
                            TOTAL_DIAS = .Item("DVIG").Total + DIAS_PAGADOS - DIAS_AUSENTES
                            TOTAL_DIAS += .Item("DIASO").Total

                            ' Negative day counts, for example when absences exceed the other
                            ' days, are clamped to 0, which makes the payment 0.
                            If TOTAL_DIAS <= 0 Then TOTAL_DIAS = 0

                            'SACAR IMPORTE

                            Dim Imp As Double = MONTO10xUMA * 10 * 30 * 0.13 / 30 * TOTAL_DIAS
                            ' Pays 13% of daily salary per day, capped at Imp = reference * 1.3 *
                            ' days. With reference 100 and 15 days, Imp is 1950. SueldoDiario 1200
                            ' gives 2340, so the cap applies. SueldoDiario 800 gives 1560, which
                            ' is paid in full.
                            DIAS_CAPTURADOS = (mTRABAJADOR.SueldoDiario * 0.13 * TOTAL_DIAS)


                            If DIAS_CAPTURADOS > Imp Then DIAS_CAPTURADOS = Imp
                            ' Cap2 records the computed amount, alongside Total.
                            .Item("13").Cap2 = DIAS_CAPTURADOS
                            .Item("13").Total = DIAS_CAPTURADOS
                        End If
                    End If

                    ' The whole amount is taxable. Unlike most concepts here, 13 is not added to
                    ' PGR1.
                    .Item("13").Exento = 0
                    .Item("13").Gravado = DIAS_CAPTURADOS

                End If

            End With


        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same captured-amount pattern as 10A: Cap1 when captured, added to PGR1, fully taxable.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("13A").Capturado Then
                    .Item("13A").Total = .Item("13A").Cap1
                End If
                .Item("PGR1").Total += .Item("13A").Total

                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                ' The amount is taken whenever Cap1 is nonzero, whether or not the capture flag is
                ' set. A zero Cap1 keeps the existing Total.
                If .Item("14").Cap1 <> 0 Then
                    .Item("14").Total = .Item("14").Cap1
                End If

                .Item("PGR1").Total += .Item("14").Total

                .Item("14").Exento = 0
                .Item("14").Gravado = .Item("14").Total - .Item("14").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try
    End Function

    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS


                ' When captured, Cap1 is a count of shifts paid at 2 * SueldoDiario, and zero
                ' gives 0. Without a capture the same formula still applies to Cap1.
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If


                ' Cap2 is added as a direct amount on top. For example, Cap1 1, SueldoDiario 300
                ' and Cap2 50 give 650. This concept is not added to PGR1.
                .Item("15").Total += .Item("15").Cap2

                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' When captured, a nonzero Cap1 is taken as days at SueldoDiario. Otherwise Cap2
                ' is taken as a direct amount. Without a capture, Total is left as it was.
                If .Item("16").Capturado Then
                    If .Item("16").Cap1 <> 0 Then
                        .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        .Item("16").Total = .Item("16").Cap2
                    End If
                End If
                ' The whole amount is exempt and nothing is added to PGR1.
                .Item("16").Exento = .Item("16").Total
                .Item("16").Gravado = 0
            End With


        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try
    End Function

    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                ' Cap2 is added even without a capture, onto whatever Total already held. Calling
                ' this again without resetting Total therefore grows it.
                If .Item("16A").Capturado Then
                    .Item("16A").Total = .Item("16A").Cap1
                End If
                .Item("16A").Total += .Item("16A").Cap2

                .Item("PGR1").Total += .Item("16A").Total

                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)

        End Try
    End Function

    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            ' Same Cap1-plus-Cap2 pattern as 16A, added to PGR1 and fully taxable.
            With mCONCEPTOS
                If .Item("16B").Capturado Then
                    .Item("16B").Total = .Item("16B").Cap1
                End If
                .Item("16B").Total += .Item("16B").Cap2

                .Item("PGR1").Total += .Item("16B").Total

                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try
    End Function
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            ' Same Cap1-plus-Cap2 pattern as 16A, added to PGR1 and fully taxable.
            With mCONCEPTOS
                If .Item("17B").Capturado Then
                    .Item("17B").Total = .Item("17B").Cap1
                End If
                .Item("17B").Total += .Item("17B").Cap2

                .Item("PGR1").Total += .Item("17B").Total

                .Item("17B").Exento = 0
                .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim mUMA As Double = CDbl(IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                ' Total is always recomputed here: Cap1 days at double SueldoDiario, plus Cap2.
                ' The capture flag is not consulted.
                .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2
                .Item("PGR1").Total += .Item("17").Total
                .Item("17").Exento = 0
                ' Half the total is exempt, capped at 5x the reference below two days and 10x from
                ' two days on. With reference 100 and SueldoDiario 300, Cap1 1 gives 600, so 300
                ' is exempt. Cap1 3 gives 1800, so 900 is exempt, under the 1000 cap.
                If .Item("17").Cap1 < 2 Then
                    If (.Item("17").Total / 2) > mUMA * 5 Then
                        .Item("17").Exento = mUMA * 5
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
                    End If
                Else
                    If (.Item("17").Total / 2) > mUMA * 10 Then
                        .Item("17").Exento = mUMA * 10
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
                    End If
                End If

                ' EX17 is assigned, not accumulated, so it always holds this concept's exempt
                ' amount. 10C later reads 17's Exento.
                .Item("EX17").Total = .Item("17").Exento
                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim mUMA As Double = CDbl(IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                ' Same computation and day-dependent cap as concept 17, applied to concept 18.
                .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("18").Cap2
                .Item("PGR1").Total += .Item("18").Total
                .Item("18").Exento = 0
                If .Item("18").Cap1 < 2 Then
                    If (.Item("18").Total / 2) > mUMA * 5 Then
                        .Item("18").Exento = mUMA * 5
                    Else
                        .Item("18").Exento = .Item("18").Total / 2
                    End If
                Else
                    If (.Item("18").Total / 2) > mUMA * 10 Then
                        .Item("18").Exento = mUMA * 10
                    Else
                        .Item("18").Exento = .Item("18").Total / 2
                    End If
                End If

                ' EX18 is assigned rather than accumulated. 10C reads 18's Exento afterwards.
                .Item("EX18").Total = .Item("18").Exento
                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                ' Does nothing unless there is a capture or a nonzero Cap1 or Cap2.
                If (.Item("19").Cap1 = 0) And (.Item("19").Cap2 = 0) And (.Item("19").Capturado = False) Then Exit Function


                ' A nonzero Cap2 takes priority and skips every exclusion check below. The amount
                ' is days * SueldoDiario * gPARAMS02.PrimaDominical, with the exempt part capped
                ' at reference * days. For example, if PrimaDominical is 0.25, SueldoDiario 400
                ' and Cap2 2 give 200, and a reference of 100 allows 200 exempt, so all of it is
                ' exempt.
                If .Item("19").Cap2 <> 0 Then
                    .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                    Dim mUMA As Double = CDbl(IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                    If .Item("19").Total > mUMA * .Item("19").Cap2 Then
                        .Item("EX19").Total = mUMA * .Item("19").Cap2
                        .Item("19").Exento = mUMA * .Item("19").Cap2
                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                    Else
                        .Item("EX19").Total = .Item("19").Total
                        .Item("19").Exento = .Item("19").Total
                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                    End If
                ElseIf .Item("19").Cap1 <> 0 Then

                    ' Exclusion lists are searched as stored, without added edge commas or removed
                    ' spaces, so a key matches only where the stored text has commas on both sides
                    ' of it. An excluded worker gets Capturado cleared and keeps the existing
                    ' Total.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                        .Item("19").Capturado = False
                        Exit Function
                    End If

                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                        .Item("19").Capturado = False
                        Exit Function
                    End If

                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                        .Item("19").Capturado = False
                        Exit Function
                    End If

                    ' Workers whose rest day is "DOMINGO" get no payment through the Cap1 path.
                    If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                        .Item("19").Capturado = False
                        Exit Function
                    End If

                    .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                    ' The reference here is chosen by the Boolean Exento_UMA rather than the
                    ' AplicaUma text used by the other concepts. EX19 is assigned, not
                    ' accumulated, and nothing is added to PGR1.
                    Dim mUMA As Double = CDbl(IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    If .Item("19").Total > mUMA * .Item("19").Cap1 Then
                        .Item("EX19").Total = mUMA * .Item("19").Cap1
                        .Item("19").Exento = mUMA * .Item("19").Cap1
                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                    Else
                        .Item("EX19").Total = .Item("19").Total
                        .Item("19").Exento = .Item("19").Total
                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                    End If
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function


End Class
