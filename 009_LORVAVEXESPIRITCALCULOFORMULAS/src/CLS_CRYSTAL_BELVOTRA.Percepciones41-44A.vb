' Calculates one worker's attendance, productivity, savings-fund, voucher and fund-refund
' perceptions for a period, each method reading and writing entries of the concept collection by
' code string. Most methods follow one pattern: a captured concept takes its entered amount, and
' otherwise the amount is derived from worker fields, gPARAMS02 settings and day-count concepts
' such as DNOM, DVIG, DAUS and DPEND; Exento and Gravado are then set. Several methods add their
' total into the PGR1 or PSGR accumulators, so a second call on the same collection adds the
' amount again. The functions assign no return value, so results exist only in the collections.
#Region "Imports"

Imports CMAPI.ES
Imports MINETRA.Clases.REGLAS.CLASSES.CORESERVICE
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.NOMINA.ENTIDADES
Imports ESPIRIT_CLASES
Imports MINETRA.CATEGORIES.ENTIDADES

#End Region

Partial Public Class CLS_CRYSTAL_BELVOTRA

    Implements I_FORMULARIO

#Region "Percepciones"

    ''' <summary>
    ''' Attendance bonus 41: a captured concept takes the first nonzero of Cap1, Cap2, Cap3, else 0;
    ''' otherwise a per-day rate or a flat amount is chosen from gPARAMS02 by worker category. Only
    ''' the computed amount is capped at TopeExento; a captured amount is never capped.
    ''' </summary>
    Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            ' Picks the UMA daily value only when AplicaUma is exactly "SI"; any other text,
            ' including "si", picks the DF minimum wage.
            Dim _Uma As Double = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim _Smdf As Double = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim _dNomRef As Double = mCONCEPTOS("DNOM").Total

            ' Cap equals the daily reference times the DNOM days, e.g. 100 × 15 = 1500; a zero
            ' DNOM makes the cap 0.
            Dim TopeExento As Double = _Uma * _dNomRef

            With mCONCEPTOS("41")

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
                    ' For category "C", PremioAsistenciaCp wins over Cc, and Cc is used only when
                    ' Cp is not positive; if neither is positive, Total keeps whatever value it
                    ' already had.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioAsistenciaCp > 0 Then

                            ' Paid days are DVIG − DAUS + DPEND, e.g. _Uma 100, Cp 0.1, DVIG 15,
                            ' DAUS 2, DPEND 1 gives 100 × 0.1 × 14 = 140.
                            .Total = _Uma * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total + mCONCEPTOS("DPEND").Total)
                        ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaCc
                        End If
                    Else
                        If gPARAMS02.PremioAsistenciaSc > 0 Then

                            ' PremioAsistenciaSc is spread over 15 days, e.g. Sc 300 and 14 paid
                            ' days give 20 × 14 = 280; Sp is used only when Sc is not positive.
                            .Total = (gPARAMS02.PremioAsistenciaSc / 15) * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total + mCONCEPTOS("DPEND").Total)
                        ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then

                            .Total = _Uma * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total + mCONCEPTOS("DPEND").Total)
                        End If
                    End If

                    ' With the >= test, a zero cap turns any non-negative computed bonus into 0.
                    If .Total >= TopeExento Then
                        .Total = TopeExento
                    End If


                End If

                ' The whole bonus is taxable: Gravado always ends equal to Total.
                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception

            ' Any exception is shown and swallowed, so values assigned before the failure stay in
            ' the collection and the caller gets no signal.
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Bonus 41A: a captured concept takes Cap2 when nonzero, else Cap1, and Cap3 is ignored; if
    ''' not captured, Total keeps its prior value. Fixed month-end amounts are added on top, so a
    ''' captured amount and a bonus combine.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
       ByVal mPERIODO As CLS_PERIODO, _
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If

                End If

                ' The fixed additions apply only to company "012" in the period flagged IsMesFin.
                If mTRABAJADOR.ClaveCompania.Trim = "012" And mPERIODO.IsMesFin Then

                    ' Mid takes characters 5 to 7 of the trimmed position key; a shorter key
                    ' yields a shorter or empty string and matches no code. The three code groups
                    ' do not overlap, so at most one addition applies, e.g. "ABCD610X" gives "610"
                    ' and adds 150.
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "605" Or _
                        Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "615" Or _
                        Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "623" Then

                        .Item("41A").Total += 100

                    End If

                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "610" Or _
                        Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "628" Then

                        .Item("41A").Total += 150

                    End If

                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "612" Or _
                        Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "613" Or _
                        Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "616" Or _
                        Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "601" Or _
                        Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "607" Or _
                        Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "608" Then

                        .Item("41A").Total += 80

                    End If

                End If

                ' 53E is overwritten with the 41A amount, while PGR1 accumulates it.
                .Item("53E").Total = .Item("41A").Total
                .Item("PGR1").Total += .Item("41A").Total

                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento

            End With

        Catch ex As Exception

            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Bonus 41B: captured takes Cap1; otherwise only company "005" with branch "005" copies 40B's
    ''' entered Cap1, not 40B's computed Total, and all other workers keep the prior Total.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
       ByVal mPERIODO As CLS_PERIODO, _
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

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

    ''' <summary>
    ''' Bonus 41C: a captured Cap1 is a day count paid at SueldoDiario, e.g. 2 × 350 = 700, and the
    ''' amount is mirrored into 40B. If not captured, one daily salary is paid only to the listed
    ''' company, category, worker types and departments.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
       ByVal mPERIODO As CLS_PERIODO, _
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total

                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                Else
                    ' CategoriaFactor is compared without Trim here, so it must be exactly "S".
                    If mTRABAJADOR.ClaveCompania.Trim = "002" And _
                        mTRABAJADOR.CategoriaFactor = "S" And _
                        (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or _
                        mTRABAJADOR.TipoTrabajador.Trim = "SPA") And _
                        (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or _
                        mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then

                        .Item("41C").Total = mTRABAJADOR.SueldoDiario

                        ' The day's pay is forfeited when absences not offset by DIASO are nonzero
                        ' or any DIASR exists, e.g. DAUS 1 with DIASO 1 keeps it, DAUS 2 with
                        ' DIASO 1 loses it; a negative difference also forfeits.
                        If (.Item("DAUS").Total - .Item("DIASO").Total <> 0 Or _
                            .Item("DIASR").Total <> 0) Then

                            .Item("41C").Total = 0

                        End If

                        ' 40B is written only for workers matching the condition; for others it is
                        ' left as it was.
                        .Item("40B").Total = .Item("41C").Total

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

    ''' <summary>
    ''' Productivity 41D has no computed rule: only a captured Cap1 sets Total, and an uncaptured
    ''' prior Total is still added to PGR1.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
      ByVal mPERIODO As CLS_PERIODO, _
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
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
    ''' Like 41D: only a captured Cap1 sets 41E, and whatever Total remains is added to PGR1 and
    ''' taxed in full.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
   ByVal mPERIODO As CLS_PERIODO, _
   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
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
    ''' Savings fund 42: computes the contribution from paid days, salary and a percentage, limits
    ''' it by a prorated base, splits off an exempt part bounded by the monthly limit left after
    ''' EX42's month-to-date accumulation, and adds the taxable rest to PSGR. Pay type 6 clears the
    ''' result, and for company "001" with executive compensation the amount is taken out of concept
    ''' 13.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
       ByVal mPERIODO As CLS_PERIODO, _
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
       ByVal MOD_CALCULO As String)

        'Aplicación del Artículo 93 Vlll de la LISR..

        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODO_ As CLS_PERIODO
        Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS

        Dim _Uma As Double
        Dim _Smdf As Double
        Dim mFAhorro As Double
        Dim mDiasBaseCalculoFondo As Double
        Dim mDiasLaborados As Double

        Dim mTopeExento As Double
        Dim mTopeGravado As Double

        Dim _DiasVac As Double = 0
        Dim mDiasTrabajados As Double = 0
        Dim mFaltas As Double = 0
        Dim mPorcentajeFondo As Double

        Try

            mPERIODO_ = mPERIODO
            mTRABAJADOR_ = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS
            mANUALES_ = mANUALES

            ' The two references use different flags: _Uma follows the AplicaUma text, _Smdf
            ' follows the boolean Exento_UMA.
            _Uma = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            _Smdf = IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            _DiasVac = mCONCEPTOS_.Item("DVAC").Total

            ' In settlement mode "F", vacation days drop out of both the prorated base and the day
            ' count.
            If MOD_CALCULO = "F" Then _DiasVac = 0

            ' Monthly base is 13% of ten 30-day references, e.g. _Uma 100 gives 100 × 30 × 10 ×
            ' 0.13 = 3900.
            mDiasBaseCalculoFondo = _Uma * 30 * 10 * 0.13

            ' Prorated to paid days, e.g. 3900 / 30 × (DNOM 15 + 0 + 0 + 0 + 0) = 1950.
            mDiasBaseCalculoFondo = (mDiasBaseCalculoFondo / 30) * (mCONCEPTOS_.Item("DNOM").Total + _DiasVac + mCONCEPTOS_.Item("SEPD").Total + mCONCEPTOS_.Item("DPEND").Total + mCONCEPTOS_.Item("DIASO").Total)

            ' Exempt limit has the same shape but uses _Smdf, e.g. 100 gives 3900 for the month.
            mTopeExento = _Smdf * 30 * 10 * 0.13

            ' Subtracts exempt already accumulated this month and floors at zero, e.g. 3900 − 2000
            ' = 1900; above 3900 the limit becomes 0.
            mTopeExento = mTopeExento - mANUALES_.Item("EX42").AcumuladoMensual

            mTopeExento = IIf(mTopeExento <= 0, 0, mTopeExento)

            mDiasLaborados = mPERIODO_.Dias

            ' A captured amount comes from Cap1 only and is fully exempt, with neither the
            ' prorated base nor the monthly limit applied.
            If mCONCEPTOS.Item("42").Capturado Then

                If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                    mCONCEPTOS("42").Total = mCONCEPTOS.Item("42").Cap1
                    mFAhorro = mCONCEPTOS("42").Total
                Else
                    mFAhorro = 0
                    mCONCEPTOS("42").Total = mFAhorro
                End If
                'Controlar Cuando Que las percepciones de Finiquito no esten calculadas "Fondo de ahorro"
                If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                    mFAhorro = 0
                    mCONCEPTOS("42").Cap1 = mFAhorro
                    mCONCEPTOS("42").Cap2 = mFAhorro
                    mCONCEPTOS("42").Cap3 = mFAhorro
                    mCONCEPTOS("42").Total = mFAhorro
                    ' Clearing Capturado makes any later call on the same collection take the
                    ' computed path.
                    mCONCEPTOS("42").Capturado = False
                End If

                mCONCEPTOS_.Item("42").Exento = mFAhorro

            Else

                ' InStr returns a position, read as True when nonzero, so a key matches only when
                ' the parameter list wraps it in commas, e.g. ",304,1022," matches "304" but not
                ' "30". Exiting leaves 42, EX42 and PSGR untouched and skips the company "001"
                ' step.
                If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR_.ClaveDepartamento.Trim & ",") Then
                    Exit Function
                End If

                If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR_.ClavePuesto.Trim & ",") Then
                    Exit Function
                End If

                mDiasTrabajados = mCONCEPTOS_.Item("DVIG").Total + _DiasVac + mCONCEPTOS_.Item("SEPD").Total + mCONCEPTOS_.Item("DPEND").Total

                '************************* LORVAVEX Menú TIJUANA **********************************

                'Se modifica el calculo de los dias para que incluya los dias de vacaciones y septimos
                _DiasVac = _DiasVac + mCONCEPTOS_.Item("DIASC").Total + mCONCEPTOS_.Item("DPEND").Total + mCONCEPTOS_.Item("SEPD").Total
                ' Absences are counted net of DIASO days.
                mFaltas = mCONCEPTOS_.Item("DAUS").Total - mCONCEPTOS_.Item("DIASO").Total
                '*****************************************************************************************
                mDiasTrabajados = mCONCEPTOS_.Item("DVIG").Total + _DiasVac - mFaltas

                If mDiasTrabajados <= 0 Then mDiasTrabajados = 0

                ' The first character of the trimmed worker type picks the rate: "S" uses
                ' FondoAhorroSp, anything else FondoAhorroCp.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    mPorcentajeFondo = gPARAMS02.FondoAhorroSp
                Else
                    mPorcentajeFondo = gPARAMS02.FondoAhorroCp
                End If

                ' E.g. salary 400 × 16 days × 0.13 = 832.
                mFAhorro = mTRABAJADOR_.SueldoDiario * mDiasTrabajados * mPorcentajeFondo

                ' On this path Cap1 holds the day count, whereas on the captured path it holds an
                ' amount.
                mCONCEPTOS_.Item("42").Cap1 = mDiasTrabajados
                mCONCEPTOS_.Item("42").Total = mFAhorro

                'Controlar Cuando Que las percepciones de Finiquito no esten calculadas "Fondo de ahorro"
                If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                    mFAhorro = 0
                    mCONCEPTOS("42").Cap1 = mFAhorro
                    mCONCEPTOS("42").Cap2 = mFAhorro
                    mCONCEPTOS("42").Cap3 = mFAhorro
                    mCONCEPTOS("42").Total = mFAhorro
                    mCONCEPTOS("42").Capturado = False
                End If

                ' Total is limited by the prorated base, then the exempt part is the smaller of
                ' that and the remaining monthly limit, e.g. 832 < 1950 and 832 < 1900, so all 832
                ' is exempt.
                If mFAhorro > mDiasBaseCalculoFondo Then
                    mFAhorro = mDiasBaseCalculoFondo
                End If

                If mFAhorro > mTopeExento Then
                    mCONCEPTOS_.Item("42").Exento = mTopeExento
                Else
                    mCONCEPTOS_.Item("42").Exento = mFAhorro
                End If

            End If

            ' Total is overwritten with the limited amount, and EX42 mirrors the exempt part so it
            ' adds to the month-to-date accumulation.
            mCONCEPTOS_.Item("42").Total = mFAhorro
            mCONCEPTOS_.Item("EX42").Total = mCONCEPTOS_.Item("42").Exento

            ' Only the taxable remainder reaches PSGR, e.g. a 2000 total with 1900 exempt adds
            ' 100.
            If mPERIODO_.TipoNomina <> 6 Then
                mCONCEPTOS_.Item("PSGR").Total += (mCONCEPTOS_.Item("42").Total - mCONCEPTOS_.Item("EX42").Total)
            End If

            ' For pay type 6 the taxable part is not added to PSGR, and 42 and EX42 are
            ' cleared.
            If mPERIODO_.TipoNomina = 6 Then

                mCONCEPTOS_.Item("42").Total = 0
                mCONCEPTOS_.Item("EX42").Total = 0
                mCONCEPTOS_.Item("42").Exento = 0
                mCONCEPTOS_.Item("42").Gravado = 0

            End If

            '****************************************************************************************
            'Retenciones Empresas .. Dato extra  COMPENSACION EJECUTIVA.."
            '          LAVADO ANUAL DELAS COMPENSASIONES EJECUTIVAS A FAVOR DEL FONDO DE AHORRO .. 
            '****************************************************************************************
            Dim _Row() As DataRow
            Dim _Compensacion_Ejecutiva As Boolean

            ' For company "001", the worker's extra-data row is found in gdtDATOsEXTRAS, with
            ' single quotes doubled so the key cannot break the filter expression.
            If mTRABAJADOR.ClaveCompania.Trim = "001" Then

                'Validamos directo la compensacion ejecutiva por cada trabajador.
                _Row = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")

                _Compensacion_Ejecutiva = False

                If _Row.Length > 0 Then
                    ' Only the first matching row is read, and a DBNull flag counts as False.
                    _Compensacion_Ejecutiva = IIf(Not IsDBNull(_Row(0).Item("COMP_EJECUTIVA")), _Row(0).Item("COMP_EJECUTIVA"), False)
                End If

                If _Compensacion_Ejecutiva Then

                    '******************************************************************
                    '          LAVADO ANUAL.."
                    '******************************************************************
                    If mCONCEPTOS_.Item("13").Total > 0 Then

                        ' Concept 13 is reduced by the final 42 amount and made fully taxable,
                        ' with no floor, e.g. 1000 − 832 = 168.
                        mCONCEPTOS_.Item("13").Total -= mCONCEPTOS_.Item("42").Total
                        mCONCEPTOS_.Item("13").Exento = 0
                        mCONCEPTOS_.Item("13").Gravado = mCONCEPTOS_.Item("13").Total - mCONCEPTOS_.Item("13").Exento

                    End If

                End If

            End If

        Catch ex As Exception

            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Interest 42A: a captured concept takes the first nonzero of Cap1, Cap2, Cap3, else 0;
    ''' otherwise Total keeps its prior value. Exento and Gravado are always zero, and nothing is
    ''' added to PGR1 or PSGR.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
       ByVal mPERIODO As CLS_PERIODO, _
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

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

                .Exento = 0
                .Gravado = 0

            End With

        Catch ex As Exception

            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Gasoline vouchers 43 take only three parameters; only a captured Cap1 sets Total, which is
    ''' added to PGR1 and taxed in full. This method and the worker settlement method both write
    ''' concept 43, so the later call decides its Total.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
       ByVal mPERIODO As CLS_PERIODO, _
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

#End Region

#Region "FALTANTES"

    ''' <summary>
    ''' Worker fund refund 44: a captured concept takes the first nonzero of Cap1, Cap2, Cap3;
    ''' otherwise the balance of 54 is paid when the lookup returns an entry, and Total is kept when
    ''' it returns Nothing. Exento and Gravado are always zero.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
       ByVal mPERIODO As CLS_PERIODO, _
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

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
                Else
                    If Not IsNothing(mSALDOS.Item("54")) Then
                        .Total = mSALDOS.Item("54").Saldo
                    End If

                End If

                .Exento = 0
                .Gravado = 0

            End With

        Catch ex As Exception

            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Company fund refund 44A: same precedence as concept 44, but the uncaptured amount is the
    ''' balance of 54A.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
              ByVal mPERIODO As CLS_PERIODO, _
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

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

                Else
                    If Not IsNothing(mSALDOS.Item("54A")) Then
                        .Total = mSALDOS.Item("54A").Saldo
                    End If

                End If

                .Exento = 0
                .Gravado = 0

            End With

        Catch ex As Exception

            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Worker settlement 43: a captured concept takes the first nonzero of Cap1, Cap2, Cap3;
    ''' otherwise Total is 54's annual accumulation less half of 71. Exento and Gravado are not set
    ''' here.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
       ByVal mPERIODO As CLS_PERIODO, _
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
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
                    ' Division binds before subtraction, so only 71 is halved, e.g. 10000 − 3000 /
                    ' 2 = 8500; 71 needs its Total computed before this runs.
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2

                End If

            End With

        Catch ex As Exception

            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Company settlement 43A: captured precedence matches concept 43, and Exento and Gravado are
    ''' left unchanged.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
       ByVal mPERIODO As CLS_PERIODO, _
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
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
                    ' This uses the worker's settlement formula and precedence, on the company's
                    ' 54A and 71.
                    .Total = mCONCEPTOS.Item("54A").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2

                End If

            End With

        Catch ex As Exception

            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)

        End Try

    End Function

#End Region

End Class
