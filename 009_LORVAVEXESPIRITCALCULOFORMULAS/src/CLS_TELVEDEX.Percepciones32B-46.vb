' Computes a series of payroll concepts for one worker and one period, inside a partial class that
' implements I_FORMULARIO. Each method reads and writes entries of the concept collection, which
' are keyed by code. A method either takes a captured value, checking Cap1, Cap2 and Cap3 in that
' order, or derives the amount from day counts, salary and gPARAMS02 parameters, and most then set
' Exento and Gravado. Several methods add to the running totals PGR1, PGR2 and PSGR with +=, and
' some read totals that other concepts write (44Z consumes 44, 44A and 28 and then zeroes them),
' so the caller must keep a fixed order and call each method once. Exceptions are caught and shown
' in a message box instead of being propagated, and no method returns a value.
Imports LORVAVEX.ESPIRIT.CONFIGURACION
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Data.SqlClient
Imports MinetraLogic.v5._2._5._2
Imports Espirit
Imports LORVAVEX

Partial Public Class CLS_TELVEDEX
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO



    ''' <summary>
    ''' Settles concept 32B. When it is captured, the Total takes Cap1, else Cap2, else zero; when
    ''' it is not captured, it keeps the Total it already holds. In both cases the Total is added to
    ''' PGR2 and treated as fully taxable.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If mCONCEPTOS("32B").Capturado Then

                    If mCONCEPTOS("32B").Cap1 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                    ElseIf mCONCEPTOS("32B").Cap2 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2
                    Else
                        mCONCEPTOS("32B").Total = 0
                    End If
                End If

                ' The += makes PGR2 a running sum across concepts, so a second call in the same
                ' calculation would count 32B twice.
                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS("32B").Exento = 0
                mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento

            End With

        Catch ex As Exception
            ' The exception is shown and swallowed, so the calculation goes on with whatever was
            ' assigned before the failure.
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When concept 35 is captured, it takes Cap1 alone, so a zero Cap1 gives a zero Total;
    ''' otherwise its existing Total is used. The full Total joins PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_35_PROPINAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If mCONCEPTOS("35").Capturado Then
                    mCONCEPTOS("35").Total = mCONCEPTOS("35").Cap1
                End If

                .Item("PGR1").Total += .Item("35").Total
                mCONCEPTOS("35").Exento = 0
                mCONCEPTOS("35").Gravado = mCONCEPTOS("35").Total - mCONCEPTOS("35").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_35_PROPINAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 40. A captured value comes from the first nonzero of Cap1, Cap2 and Cap3.
    ''' Otherwise a day count is formed from DVIG, DVAC, DIASC, DIASZ and SEPD, capped at the
    ''' period's days, then adjusted by DPEND and floored at zero, and the result is daily salary
    ''' times count times factor. Example: salary 400 with a 15-day period; a sum of 17 is capped to
    ''' 15, DPEND of -2 leaves 13, and a factor of 0.1 gives 520.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            Dim mSm As Double = CDbl(IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))


            With mCONCEPTOS("40")
                Dim mPremio As Double
                Dim mFactor As Double
                Dim mDiasTrab As Double = mPERIODO.Dias
                Dim mDiasPremio As Double
                Dim mTotalFaltas As Double

                ' Only a trimmed value of exactly "C" picks PremioPuntualidadCp; every other
                ' category, including an empty one, uses PremioPuntualidadSp.
                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then 'CAMPECHE
                    mFactor = gPARAMS02.PremioPuntualidadCp
                Else
                    mFactor = gPARAMS02.PremioPuntualidadSp
                End If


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
                    ' Only the current Total of each of these concepts is read, so they must
                    ' already be computed earlier in the same run.
                    mTotalFaltas = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DIASZ").Total + mCONCEPTOS("SEPD").Total

                    'Descuento en Periodo de Prueba
                    mTotalFaltas = CDbl(IIf(mTotalFaltas > mDiasTrab, mDiasTrab, mTotalFaltas))

                    ' DPEND is added after the cap, so it can lift the count above the period's
                    ' days or, if negative, lower it; the next line keeps the count from going
                    ' below zero.
                    mTotalFaltas += mCONCEPTOS("DPEND").Total
                    mTotalFaltas = CDbl(IIf(mTotalFaltas < 0, 0, mTotalFaltas))

                    mPremio = mTRABAJADOR.SueldoDiario * mTotalFaltas

                    ' Cap3 is overwritten with the derived day count, so the count stays on the
                    ' concept next to the amount.
                    .Cap3 = mTotalFaltas

                    .Total = mPremio * mFactor

                    ' A positive combined DIASF and DIASS total cancels the premium entirely, even
                    ' after it was computed.
                    If mCONCEPTOS("DIASF").Total + mCONCEPTOS("DIASS").Total > 0 Then
                        .Total = 0
                    End If

                End If

                ' Because Exento is forced to zero, Gravado always equals Total.
                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For concept 40A, a captured value takes Cap1; otherwise the existing Total is kept. The full
    ''' amount is added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_40A_DESPENSA_C_MONTO(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS


                If .Item("40A").Capturado Then
                    .Item("40A").Total = .Item("40A").Cap1
                End If

                .Item("PGR1").Total += .Item("40A").Total
                .Item("40A").Exento = 0
                .Item("40A").Gravado = .Item("40A").Total - .Item("40A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_40A_DESPENSA_C_MONTO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same day count as concept 40. The count is multiplied by mSm instead of the daily
    ''' salary, and there is no cancellation for DIASF or DIASS. Example: mSm 100, a count of 10 and
    ''' a factor of 0.2 give 200.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim mPremio As Double
            Dim mFactor As Double
            Dim mDiasTrab As Double = mPERIODO.Dias
            Dim mDiasPremio As Double
            Dim mTotalFaltas As Double

            ' The test against "SI" is an exact string comparison, so any other spelling or case
            ' selects SalarioMinimoDf.
            Dim mSm As Double = CDbl(IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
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
                    mTotalFaltas = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DIASZ").Total + mCONCEPTOS("SEPD").Total
                    'Descuento en Periodo de Prueba
                    mTotalFaltas = CDbl(IIf(mTotalFaltas > mDiasTrab, mDiasTrab, mTotalFaltas))
                    mTotalFaltas += mCONCEPTOS("DPEND").Total
                    mTotalFaltas = CDbl(IIf(mTotalFaltas < 0, 0, mTotalFaltas))


                    mPremio = mSm * mTotalFaltas
                    .Cap3 = mTotalFaltas
                    ' The factor follows the trimmed CategoriaFactor: "C" uses PremioAsistenciaCp,
                    ' and anything else uses PremioAsistenciaSp.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then 'CAMPECHE
                        .Total = mPremio * gPARAMS02.PremioAsistenciaCp
                    Else
                        .Total = mPremio * gPARAMS02.PremioAsistenciaSp
                    End If
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 42 and its exempt part under two limits. mLimite is a per-period ceiling on
    ''' the formula amount. mLimiteFondo is the exempt room left after EX42 already accumulated in
    ''' the month. In MOD_CALCULO "F", a concept not marked IsFiniquito is zeroed and uncaptured.
    ''' The method finally writes EX42 and adds the taxable remainder to PSGR.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                 ByVal MOD_CALCULO As String)
        Try
            Dim mDias As Double
            Dim mFondo As Double
            Dim mFactor As Double
            Dim mExento As Double
            Dim mExentoMes As Double
            Dim mSm As Double
            Dim mTotal As Double = 0
            Dim mTotalAusentismos As Double = 0

            ' mSm feeds the amount ceiling, while mSMex, chosen by the Exento_UMA flag, feeds the
            ' exempt limit, so the two can come from different bases.
            mSm = CDbl(IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            Dim mSMex As Double = CDbl(IIf(mCONCEPTOS("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))


            With mPERIODO
                With mTRABAJADOR

                    With mANUALES
                        With mCONCEPTOS

                            ' DETERMINAR LIMITE EXENTO    EXACTO A LO APLICADO EN CALCULO QUINCENAL
                            Dim mLimite As Double = (mSm * 30.4166 * 10) * 0.13
                            ' Example: mSm 100 gives 100 * 30.4166 * 10 * 0.13 = 3954.158, which
                            ' is halved to 1977.079.
                            mLimite = mLimite / 2 'pago quincenal
                            ' With mSMex 100 this gives 3900; a monthly EX42 accumulation of 1000
                            ' leaves 2900. The floor below keeps it at zero once the room is used
                            ' up.
                            Dim mLimiteFondo As Double = (mSMex * 30 * 10) * 0.13
                            mLimiteFondo = mLimiteFondo - mANUALES.Item("EX42").AcumuladoMensual
                            mLimiteFondo = CDbl(IIf(mLimiteFondo <= 0, 0, mLimiteFondo))

                            mDias = mPERIODO.Dias

                            ' In the captured case, only a nonzero Cap1 counts as the amount. Cap2
                            ' and Cap3 are ignored here, and the amount is not held to mLimite.
                            If mCONCEPTOS("42").Capturado Then ' --------------- CONCEPTOS CAPTURADOS
                                If mCONCEPTOS("42").Cap1 <> 0 Then   'FONDO sobreescrito
                                    mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                                    mFondo = mCONCEPTOS("42").Total

                                Else
                                    mFondo = 0
                                    mCONCEPTOS("42").Total = mFondo
                                End If

                                ' And evaluates both conditions. Clearing Capturado means the next
                                ' run of this concept takes the formula branch.
                                If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                                    mFondo = 0
                                    mCONCEPTOS("42").Cap1 = mFondo
                                    mCONCEPTOS("42").Cap2 = mFondo
                                    mCONCEPTOS("42").Cap3 = mFondo
                                    mCONCEPTOS("42").Total = mFondo


                                    mCONCEPTOS("42").Capturado = False

                                End If

                                ' The exempt part is the smaller of the amount and the remaining
                                ' room.
                                If mFondo > mLimiteFondo Then
                                    .Item("42").Exento = mLimiteFondo
                                Else
                                    .Item("42").Exento = mFondo
                                End If

                            Else ' ------------------------------  CONCEPTOS MOSTRADOS

                                mTotal = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DFXV").Total

                                mTotalAusentismos = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPEND").Total + .Item("DDESC").Total + .Item("SEPD").Total


                                ' The day count is DNOM plus DVAC, DIASC, DPEND, DDESC and SEPD,
                                ' minus DAUS, floored at zero just below.
                                mTotal = mCONCEPTOS("DNOM").Total + mTotalAusentismos - .Item("DAUS").Total 'deduzco ausentismos injustificados (E22)

                                If mTotal <= 0 Then
                                    mTotal = 0
                                End If

                                ' Only the first character of the trimmed TipoTrabajador is
                                ' tested: "S" selects FondoAhorroSp, and anything else, including
                                ' an empty value, selects FondoAhorroCp.
                                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                    mFactor = gPARAMS02.FondoAhorroSp
                                Else
                                    mFactor = gPARAMS02.FondoAhorroCp
                                End If

                                ' Example: salary 500 for 15 days with item 14 at 0 gives 7500,
                                ' and a factor of 0.13 gives 975.
                                mFondo = (mTRABAJADOR.SueldoDiario * mTotal) + .Item("14").Total
                                mFondo = mFondo * mFactor

                                ' In this branch Cap1 receives the day count, whereas the captured
                                ' branch reads Cap1 as an amount.
                                .Item("42").Cap1 = mTotal

                                .Item("42").Total = mFondo

                                If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                                    mFondo = 0
                                    mCONCEPTOS("42").Cap1 = mFondo
                                    mCONCEPTOS("42").Cap2 = mFondo
                                    mCONCEPTOS("42").Cap3 = mFondo
                                    mCONCEPTOS("42").Total = mFondo


                                    mCONCEPTOS("42").Capturado = False

                                End If


                                ' This cap applies only in the formula branch. With the example
                                ' mLimite of 1977.079, an amount of 975 passes unchanged, but 2500
                                ' would be cut to 1977.079.
                                If mFondo > mLimite Then
                                    mFondo = mLimite
                                End If


                                If mFondo > mLimiteFondo Then
                                    .Item("42").Exento = mLimiteFondo
                                Else
                                    .Item("42").Exento = mFondo
                                End If

                            End If
                            ' Total is rewritten from mFondo. In the formula branch it therefore
                            ' becomes the capped amount, and in the finiquito case it becomes
                            ' zero.
                            .Item("42").Total = mFondo


                            ' EX42 holds this period's exempt part. PSGR grows by the taxable
                            ' remainder, which is 975 - 975 = 0 in the example.
                            .Item("EX42").Total = .Item("42").Exento
                            .Item("PSGR").Total += .Item("42").Total - .Item("EX42").Total

                        End With


                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For concept 42A, a captured value is taken from Cap1, Cap2 and Cap3 in priority order;
    ''' otherwise the existing Total is kept. Exento and Gravado are both set to zero, so the amount
    ''' appears in neither part.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS("42A")

                'IF CAPTURADO TOTAL=CAP1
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
    ''' Here concept 43 ignores Capturado. The first nonzero of Cap1 to Cap3 wins, and when all are
    ''' zero the Total keeps its prior value. The whole Total is added to PGR1 as taxable.
    ''' p_43_LiquidacionFondoAhorroTrabajador also writes the Total of item 43, so whichever runs
    ''' later decides it.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                'IF CAPTURADO TOTAL=CAP1
                If .Item("43").Cap1 <> 0 Then
                    .Item("43").Total = .Item("43").Cap1
                ElseIf .Item("43").Cap2 <> 0 Then
                    .Item("43").Total = .Item("43").Cap2
                ElseIf .Item("43").Cap3 <> 0 Then
                    .Item("43").Total = .Item("43").Cap3
                End If

                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For concept 44, a captured value follows the Cap1 to Cap3 priority; otherwise the Total is
    ''' the Saldo of balance "54". When that lookup yields Nothing, the Total is left as it was.
    ''' Exento and Gravado are zero.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS("44")
                'IF CAPTURADO TOTAL=CAP1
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

                    If mSALDOS("54") IsNot Nothing Then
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

    ''' <summary>
    ''' Follows the same rules as concept 44, applied to concept 44A and balance "54A".
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS("44A")
                'IF CAPTURADO TOTAL=CAP1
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

                    If mSALDOS("54A") IsNot Nothing Then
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

    ''' <summary>
    ''' Writes item 43. A captured value follows the Cap1 to Cap3 priority; otherwise the Total is
    ''' the annual accumulation of 54 minus half the Total of 71. Example: 12000 - 800 / 2 = 11600.
    ''' Exento and Gravado are not touched.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS("43")
                'IF CAPTURADO TOTAL=CAP1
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
                    ' Concept 71 must already be computed, because only its current Total is read.
                    .Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same priority and formula to item 43A, and like item 43 it leaves Exento and
    ''' Gravado as they were.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS("43A")

                'IF CAPTURADO TOTAL=CAP1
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
                    ' Same formula as the worker liquidation, but based on item 54A.
                    .Total = mCONCEPTOS("54A").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Merges 44, 44A and 28 into 44Z. A captured value takes the first nonzero Cap, and when all
    ''' Caps are zero the Total is unchanged; otherwise the Total is the sum of the three. Because
    ''' the sources are zeroed afterwards, this must run after they are computed, and a second
    ''' uncaptured run would set 44Z to zero.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS

                If .Item("44Z").Capturado Then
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


                ' The three sources are cleared in both branches, including when 44Z was captured.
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

    ''' <summary>
    ''' Computes concept 45 in four steps. It counts eligible days, derives a daily-based ceiling
    ''' and a monthly exempt limit, takes the amount from Cap1 or a formula, and splits off the
    ''' exempt part. Results are written only when the amount is positive.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        'OBTENER NÚMERO DE DIAS
        'OBTENER TOTAL DE FALTAS SI ES PRODUCCION, RESTAR INCAPACIDAD,  LO MISMO QUE INDIVIDUAL.
        Dim mDiasMes, mDiasTrab, mLimiteDia, mDiasUsado, mFactor As Double
        Dim mLimiteObtenido, mUmaObtenida As Double
        Dim mExento, mLimite, mTotalAusentismos As Double
        Try

            With mPERIODO
                ' This holds the number of days in the month of FechaInicial, for example 31 for a
                ' period starting in a 31-day month.
                Dim mdias = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                With mTRABAJADOR
                    With mCONCEPTOS

                        ' The subtractions below are not floored, so the day count can become
                        ' negative.
                        mDiasTrab = .Item("DNOM").Total + .Item("DVAC").Total + .Item("DFXV").Total + .Item("DPEND").Total + .Item("DIASC").Total + .Item("DIASZ").Total + .Item("SEPD").Total

                        ' Workers whose type does not start with "S" also lose the DINCAP, DIASM
                        ' and DIAST days.
                        If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) <> "S" Then 'NO DESCONTAR INCAPACIDAD A SUELDO BASE
                            mDiasTrab -= (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                        End If

                        mDiasTrab -= mCONCEPTOS("DIASF").Total
                        mDiasTrab -= mCONCEPTOS("DIASJ").Total

                        mDiasTrab -= mCONCEPTOS("DIASP").Total
                        mDiasTrab -= mCONCEPTOS("DIASR").Total

                        mDiasTrab -= mCONCEPTOS("DIASS").Total
                        mDiasTrab -= mCONCEPTOS("DIASX").Total

                        mUmaObtenida = CDbl(IIf(.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                        Dim mUMAex As Double = CDbl(IIf(mCONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                        ' Example: mUmaObtenida 100, mdias 31 and 15 days give 3040 / 31 * 15 ≈
                        ' 1470.97.
                        mLimiteDia = (mUmaObtenida * 30.4)
                        mLimiteDia = (mLimiteDia / mdias) * mDiasTrab

                        ' With mUMAex 100 this starts at 3040, minus EX49 accumulated in the
                        ' month, and is floored at zero.
                        mLimite = (mUMAex * 30.4)
                        mLimite -= mANUALES("EX49").AcumuladoMensual
                        mLimite = CDbl(IIf(mLimite <= 0, 0, mLimite))


                        ' When captured, Cap1 is the amount and is not held to mLimiteDia. The
                        ' exempt part is the smaller of Cap1 and mLimite.
                        If mCONCEPTOS("45").Capturado Then

                            mLimiteObtenido = mCONCEPTOS("45").Cap1

                            If mLimiteObtenido > mLimite Then
                                mExento = mLimite
                            Else
                                mExento = mLimiteObtenido
                            End If


                        Else
                            mLimiteObtenido = 0
                            ' Resetting Total here makes a non-positive formula result leave
                            ' concept 45 at zero. In the captured branch, a non-positive Cap1
                            ' leaves the prior Total in place.
                            mCONCEPTOS("45").Total = 0
                            mCONCEPTOS("45").Cap3 = mDiasTrab
                            mFactor = 0
                            ' For "S" workers, ValesDespensaSc is prorated over the month, for
                            ' example 1000 / 31 * 15 ≈ 483.87. For other workers the amount is
                            ' daily salary times days times ValesDespensaCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                mFactor = gPARAMS02.ValesDespensaSc
                                mLimiteObtenido = (mFactor / mdias) * mDiasTrab


                            Else 'campeche
                                mFactor = gPARAMS02.ValesDespensaCp
                                mLimiteObtenido = mTRABAJADOR.SueldoDiario * mDiasTrab * mFactor
                            End If


                            ' The formula amount is held to mLimiteDia; for example, 2000 would
                            ' drop to 1470.97.
                            If mLimiteObtenido > mLimiteDia Then

                                mLimiteObtenido = mLimiteDia

                            End If


                            If mLimiteObtenido > mLimite Then
                                mExento = mLimite
                            Else
                                mExento = mLimiteObtenido
                            End If

                        End If
                        ' When the amount is zero or negative, EX49, Exento and PSGR are left
                        ' untouched. Gravado is never set in this method.
                        If mLimiteObtenido > 0 Then


                            .Item("45").Total = mLimiteObtenido
                            .Item("EX49").Total = mExento

                            .Item("45").Exento = mExento

                            .Item("PSGR").Total += .Item("45").Total - .Item("45").Exento

                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            ' The message includes the worker's Clave, so the failing worker can be identified.
            MessageBox.Show("p_45_ValesDespensa_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs only when Subsidio_Incap is nonzero, and it ignores Capturado. Cap1 yields 40% of daily
    ''' salary per day, Cap2 yields full daily salary per day, and Cap3 is taken as a literal
    ''' amount. When all three are zero, the prior Total is kept. Example: salary 500 and Cap1 of 3
    ''' give 600.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                'El tipo se asigna pon parametro
                'IF CAPTURADO TOTAL=CAP1
                If gPARAMS02.Subsidio_Incap <> 0 Then

                    'Calcula el subsidio
                    If .Item("46").Cap1 <> 0 Then
                        .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                    ElseIf .Item("46").Cap2 <> 0 Then
                        .Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2
                    ElseIf .Item("46").Cap3 <> 0 Then
                        .Item("46").Total = .Item("46").Cap3
                    End If

                    ' A value of 1 makes the amount fully taxable and 2 makes it fully exempt. Any
                    ' other nonzero value sets Total but leaves Exento and Gravado as they were.
                    If gPARAMS02.Subsidio_Incap = 1 Then
                        .Item("46").Exento = 0
                        .Item("46").Gravado = .Item("46").Total
                    End If

                    If gPARAMS02.Subsidio_Incap = 2 Then
                        .Item("46").Exento = .Item("46").Total
                        .Item("46").Gravado = 0
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function


End Class
