' Payroll earning concepts for one worker and period are computed here, each routine writing
' Total, Exento and Gravado onto named entries of the concepts collection. Most routines also add
' their Total to the "PGR1" running total, and some feed exemption accumulators such as "EX10",
' "EX17", "EX18", "EX19" and "EXEN". Exemptions are capped from a daily base chosen per concept,
' either gPARAMS02.UMA_Diario or gPARAMS02.SalarioMinimoDf, and two private helpers apply the same
' half-exempt, capped split to double-pay days and return the pieces in an array.
' p_10C_HORAS_EXTRAS_FIJAS_ reads the Exento values of concepts "10", "17" and "18", so it sees
' whatever those entries hold when it runs. Every routine catches its own exceptions and shows
' them in a message box instead of passing them to the caller.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GENERALES
Imports System.Data.OleDb
Imports System.Windows.Forms

Partial Public Class CLS_DRATEREL
    Implements I_FORMULARIO

#Region "Subrutinas"

    ''' <summary>
    ''' Returns slot 0 = double pay (SueldoDiario × 2 × Dias), slot 1 = exempt part, slot 2 =
    ''' taxable part, slot 3 = accumulated exemption after this amount. The cap is base × 5 ×
    ''' nExentos. For example, with SueldoDiario 300, Dias 1, base 100, nExentos 1 and AcumEx 0, the
    ''' cap is 500 and slot 0 is 600. Half of that, 300, fits under the cap, so slots 1, 2 and 3 are
    ''' all 300.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim mTRASLADO(4) As Double
        Try

            Dim mMonto As Double
            Dim mTOTAL As Double
            Dim mEXCENTO As Double
            Dim mGRAVADO As Double
            Dim mTOTAL_AP As Double

            With mTRABAJADOR


                '----ACUMULADO EXCENTO
                If Dias > 0 Then
                    'UMA_Diario = 80 x 30.4 x 2 x 1 = 4,864

                    mMonto = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * nExentos

                    ' Every split below works from this double-pay figure, so slot 0 always holds
                    ' the gross amount whichever branch runs.
                    mTRASLADO(0) = .SueldoDiario * 2 * Dias

                    '22 / 04 / 2021, lo dejo en UMMA igual en salario minimo porque sino hay que cambiar el gravado a gravado y exento para que agarre.

                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        ' At or below minimum wage the whole double pay is exempt and slot 2 stays
                        ' 0. This comparison always uses the minimum wage, even when ExentoUMA
                        ' chose the UMA for the cap.
                        mTRASLADO(1) = mTRASLADO(0)
                        mTRASLADO(3) = mTRASLADO(0)
                    Else
                        ' Half of the double pay is exempt as long as that half fits under the
                        ' cap; otherwise the exemption is the cap and the rest is taxable.
                        If mTRASLADO(0) / 2 <= mMonto Then
                            mTRASLADO(1) = mTRASLADO(0) / 2 'exento
                            mTRASLADO(2) = mTRASLADO(0) / 2 'gravado
                            mTRASLADO(3) = mTRASLADO(0) / 2
                        Else
                            mTRASLADO(1) = mMonto 'exento
                            mTRASLADO(2) = mTRASLADO(0) - mMonto 'gravado
                            mTRASLADO(3) = mMonto
                        End If
                    End If

                    'Antes UMA_Diario = 70 x 30.4 x 2 x 1 = 4,256

                    If (AcumEx + mTRASLADO(3)) > mMonto Then
                        'Si es 11,307 +  3,456 se seta a lo que tope
                        mTRASLADO(1) = mMonto - AcumEx 'exento
                        ' AcumEx can already be above the cap, which makes mMonto − AcumEx
                        ' negative, so the exemption is held at zero rather than going below it.
                        If mTRASLADO(1) < 0 Then
                            mTRASLADO(1) = 0
                        End If
                        ' Once the combined exemption reaches the cap, the running total is pinned
                        ' at the cap instead of the sum.
                        mTRASLADO(3) = mMonto
                    Else
                        mTRASLADO(3) = AcumEx + mTRASLADO(3)
                    End If

                End If

            End With

            ' When Dias is zero or negative no slot is written, so the array comes back all zeros.
            Return mTRASLADO
        Catch ex As Exception
            ' After an exception the message is shown and the function ends without a Return, so
            ' the caller receives Nothing instead of an array.
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like SUB_DESCANSO_, except that the passed nExentos is ignored and recomputed from
    ''' Dias, so the cap grows with each started day.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim mTRASLADO(4) As Double
        Try

            Dim mMonto As Double
            Dim mTOTAL As Double
            Dim mEXCENTO As Double
            Dim mGRAVADO As Double
            Dim mTOTAL_AP As Double

            With mTRABAJADOR

                '----ACUMULADO EXCENTO
                If Dias > 0 Then
                    Dim mSalario As Double
                    mSalario = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' Rounds a positive Dias up to a whole count. For example, 2.5 gives Fix 2
                    ' with a fraction of 0.5, so the count is 3, while exactly 2 stays 2.
                    nExentos = IIf((Dias - Fix(CDec(Dias))) > 0, Fix(CDec(Dias)) + 1, Fix(CDec(Dias)))

                    ' With a base of 100 and Dias 2.5, the cap is 100 × 5 × 3 = 1,500.
                    mMonto = mSalario * 5 * nExentos

                    mTRASLADO(0) = .SueldoDiario * 2 * Dias
                    ' As in SUB_DESCANSO_, the minimum-wage test ignores ExentoUMA, and the
                    ' branches and the AcumEx clamp below repeat that helper's rules.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        mTRASLADO(1) = mTRASLADO(0)
                        mTRASLADO(3) = mTRASLADO(0)
                    Else
                        If mTRASLADO(0) / 2 <= mMonto Then
                            mTRASLADO(1) = mTRASLADO(0) / 2 'exento
                            mTRASLADO(2) = mTRASLADO(0) / 2 'gravado
                            mTRASLADO(3) = mTRASLADO(0) / 2
                        Else
                            mTRASLADO(1) = mMonto 'exento
                            mTRASLADO(2) = mTRASLADO(0) - mMonto 'gravado
                            mTRASLADO(3) = mMonto
                        End If
                    End If
                    'Antes UMA_Diario = 70 x 30.4 x 2 x 1 = 4,256

                    If (AcumEx + mTRASLADO(3)) > mMonto Then
                        'Si es 11,307 +  3,456 se seta a lo que tope
                        mTRASLADO(1) = mMonto - AcumEx 'exento
                        If mTRASLADO(1) < 0 Then
                            mTRASLADO(1) = 0
                        End If
                        mTRASLADO(3) = mMonto
                    Else
                        mTRASLADO(3) = AcumEx + mTRASLADO(3)
                    End If

                End If

            End With


            Return mTRASLADO
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' A captured Cap1 replaces Total; otherwise the Total already on the entry is kept. The amount
    ''' is fully taxable and is added to PGR1, so each extra call adds it to PGR1 again.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If
                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Only captured entries are computed; otherwise the entry is left untouched. Total is Cap1 ×
    ''' (one seventh of SueldoDiario) × 2. For example, Cap1 3 with SueldoDiario 700 gives 3 × 100 ×
    ''' 2 = 600.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("10C").Capturado Then
                        .Item("10C").Total = .Item("10C").Cap1 * (mTRABAJADOR.SueldoDiario / 7) * 2
                        .Item("10C").Exento = 0
                        .Item("10C").Gravado = 0
                        'UMA_Diario = 75 x 30.4
                        'UMA_Diario = 80 x 30.4
                        'UMA_Diario = 84.49 x 30.4
                        'UMA_Diario = 89.62 x 30.4

                        Dim Exento As Double = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' The cap is five times the chosen daily base. With a base of 100 the cap
                        ' is 500, so a Total of 600 splits 300 exempt and 300 taxable.
                        Dim UMA As Double = Exento * 5
                        If .Item("10C").Total <> 0 Then
                            ' Unlike the private helpers, the full-exemption test here compares
                            ' the daily wage with the same base used for the cap, which may be the
                            ' UMA.
                            If mTRABAJADOR.SueldoDiario <= Exento Then
                                .Item("10C").Exento = .Item("10C").Total
                                .Item("10C").Gravado = 0
                            Else
                                If .Item("10C").Total / 2 <= UMA Then
                                    .Item("10C").Exento = .Item("10C").Total / 2
                                    .Item("10C").Gravado = .Item("10C").Total / 2
                                Else
                                    .Item("10C").Exento = UMA
                                    .Item("10C").Gravado = .Item("10C").Total - UMA
                                End If

                                ' Exemptions already given to concepts "10", "17" and "18" are
                                ' summed. If they exceed the cap, this concept loses its exemption
                                ' and becomes fully taxable, with no partial share of the
                                ' remaining room.
                                Dim mEXENTO As Double = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento

                                If mEXENTO > UMA Then
                                    .Item("10C").Exento = 0
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                End If
                            End If

                            ' Both accumulators are added to, not set, so each call adds this
                            ' exemption again.
                            .Item("EX10").Total += .Item("10C").Exento
                            .Item("EXEN").Total += .Item("10C").Exento
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 replaces Total, the amount is fully taxable, and it is added to PGR1 on
    ''' every call.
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
    ''' <summary>
    ''' Either takes a captured amount or computes 13% of the daily wage per eligible day, capped at
    ''' 1.3 × the daily base per day, and the result is always fully taxable.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mValorUMA As Double
        Dim mMontoTotal As Double
        Dim mDiasBase As Double
        Dim mMontoMaximo As Double
        Dim mVacaciones As Double = 0
        Dim mAusentismos As Double = 0
        Dim mCalcular As Boolean = False
        Try

            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        mValorUMA = IIf(.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        mDiasBase = mPERIODO.Dias
                        mMontoTotal = 0
                        ' Total is reset at the start, so every early exit and every non-matching
                        ' company leaves it at 0.
                        .Item("13").Total = mMontoTotal

                        ' Only these company keys are processed. For any other key, Exento and
                        ' Gravado are not written at all.
                        If mTRABAJADOR.ClaveCompania.Trim = "001" Or mTRABAJADOR.ClaveCompania.Trim = "002" Or mTRABAJADOR.ClaveCompania.Trim = "003" Or mTRABAJADOR.ClaveCompania.Trim = "004" Or mTRABAJADOR.ClaveCompania.Trim = "005" Then

                            ' A nonzero captured Cap1 is used as the amount. A captured zero with
                            ' Cap3 = 1 asks for the calculation, and any other captured zero gives
                            ' 0. An uncaptured entry is always calculated.
                            If mCONCEPTOS.Item("13").Capturado Then
                                If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                                    mMontoTotal = mCONCEPTOS.Item("13").Total
                                Else
                                    If mCONCEPTOS.Item("13").Cap3 = 1 Then
                                        mCalcular = True
                                    Else
                                        mMontoTotal = 0
                                        mCONCEPTOS.Item("13").Total = mMontoTotal
                                    End If
                                End If
                            Else
                                mCalcular = True
                            End If

                            If mCalcular Then
                                ' Apostrophes in the key are doubled so the DataTable.Select
                                ' filter stays a valid quoted string literal.
                                Dim FIL1() As System.Data.DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")

                                Dim aCalcula As Boolean = False
                                ' Only the first matching row counts. A missing row or a DBNull
                                ' flag means no calculation.
                                If FIL1.Length > 0 Then
                                    aCalcula = IIf(Not IsDBNull(FIL1(0).Item("COMP_EJECUTIVA")), FIL1(0).Item("COMP_EJECUTIVA"), False)
                                End If

                                If aCalcula Then

                                    ' A listed department or position exits with Total at 0. The
                                    ' key must equal a whole comma-separated entry, and a blank
                                    ' key is never listed.
                                    If mTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                                    If mTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function


                                    mDiasBase = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total

                                    mVacaciones = (.Item("DVAC").Total + .Item("DIASC").Total + .Item("DPEND").Total)

                                    mAusentismos = .Item("DAUS").Total

                                    ' Eligible days are DVIG + (DVAC + DIASC + DPEND) − DAUS +
                                    ' DIASO, floored at zero. For example, 15 + 2 − 1 + 0 gives
                                    ' 16.
                                    mDiasBase = .Item("DVIG").Total + mVacaciones - mAusentismos
                                    mDiasBase = mDiasBase + .Item("DIASO").Total

                                    If mDiasBase <= 0 Then mDiasBase = 0
                                    'Monto Anual
                                    mMontoMaximo = mValorUMA * 10 * 30 * 0.13 / 30 * mDiasBase

                                    'Monto mensual

                                    mMontoTotal = mTRABAJADOR.SueldoDiario * 0.13 * mDiasBase

                                    ' The maximum simplifies to base × 1.3 × days. With a base of
                                    ' 100, 16 days and a daily wage of 1,200, the calculation
                                    ' gives 2,496, which is above the cap of 2,080, so the amount
                                    ' becomes 2,080.
                                    If mMontoTotal > mMontoMaximo Then
                                        mMontoTotal = mMontoMaximo
                                    End If
                                    ' Cap2 keeps the calculated amount alongside Total, and is
                                    ' written only in this calculated path.
                                    .Item("13").Cap2 = mMontoTotal
                                    .Item("13").Total = mMontoTotal

                                End If
                            End If

                            ' mMontoTotal covers both the captured and the calculated path, so
                            ' Gravado matches Total in either case, and no amount is added to
                            ' PGR1.
                            .Item("13").Exento = 0
                            .Item("13").Gravado = mMontoTotal

                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured Cap1 replaces Total, the amount is fully taxable, and it is added to PGR1 on
    ''' every call.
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
    ''' <summary>
    ''' Unlike the neighbouring concepts, this one keys on Cap1 being nonzero rather than on
    ''' Capturado, so a zero Cap1 keeps whatever Total the entry already held.
    ''' </summary>
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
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

    ''' <summary>
    ''' Total is Cap1 shifts at double the daily wage plus Cap2 as a flat amount. For example, Cap1
    ''' 1, SueldoDiario 300 and Cap2 50 give 650. A captured zero Cap1 leaves only Cap2.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                .Item("15").Total += .Item("15").Cap2
                .Item("PGR1").Total += .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 days at the daily wage are used when nonzero, otherwise the Cap2 amount. The whole
    ''' Total is exempt, and nothing is added to PGR1 or to any exemption accumulator. An uncaptured
    ''' entry keeps its Total.
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("16").Capturado Then
                        If .Item("16").Cap1 <> 0 Then
                            .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
                        Else
                            .Item("16").Total = .Item("16").Cap2
                        End If
                    End If

                    .Item("16").Exento = .Item("16").Total
                    .Item("16").Gravado = 0
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap2 is always added on top of Total. When the entry is not captured, that is the Total it
    ''' already held, so a repeated call grows Total as well as PGR1.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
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
    ''' <summary>
    ''' Same rule as concept 16A: a captured Cap1 sets the base, Cap2 is always added on top, and
    ''' the amount is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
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
    ''' <summary>
    ''' Same rule as concepts 16A and 16B: a captured Cap1 sets the base, Cap2 is added on top, and
    ''' the amount is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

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
    ''' <summary>
    ''' Runs whether or not the entry is captured. Half of Total is exempt, capped at 5 × base when
    ''' Cap1 is below 2, otherwise at 10 × base.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'SALARIO MINIMO 2022  172.87 x 2 x 5 = 1,728
            'UMA_Diario 89.62 x 30 = 2,688.66 * 10 * 1.09

            'SALARIO MINIMO 2023 207.44 x 2 =  298.65 x 5 = 2,073
            'UMA_Diario 108.57 x 30.4            '1,695.12
            'UMA_Diario 89.62 x 30    '2,688.66

            'UMA_Diario = 4864
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mValorUMA As Double

                    ' AplicaUma is compared as the text "SI". Any other value falls back to the
                    ' minimum wage.
                    mValorUMA = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' For example, Cap1 1, SueldoDiario 600 and Cap2 0 give 1,200. Half is 600,
                    ' which is above 5 × 100, so 500 is exempt and 700 is taxable. With Cap1 3,
                    ' the Total is 3,600, the half is 1,800 and the 10 × base cap of 1,000
                    ' applies.
                    .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2
                    .Item("PGR1").Total += .Item("17").Total
                    .Item("17").Exento = 0

                    If .Item("17").Cap1 < 2 Then
                        'Aquí va la Constante de UMA por 5
                        If (.Item("17").Total / 2) > mValorUMA * 5 Then
                            .Item("17").Exento = mValorUMA * 5
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    Else
                        If (.Item("17").Total / 2) > mValorUMA * 10 Then
                            .Item("17").Exento = mValorUMA * 10
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    End If

                    ' EX17 is overwritten, not accumulated, so it always equals this concept's own
                    ' exemption. p_10C_HORAS_EXTRAS_FIJAS_ reads that exemption back from the
                    ' entry.
                    .Item("EX17").Total = .Item("17").Exento
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Applies the same formula and caps as concept 17 to concept "18", and likewise runs whether
    ''' or not the entry is captured.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mValorUMA As Double = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("18").Cap2
                    .Item("PGR1").Total += .Item("18").Total
                    .Item("18").Exento = 0

                    If .Item("18").Cap1 < 2 Then
                        If (.Item("18").Total / 2) > mValorUMA * 5 Then
                            .Item("18").Exento = mValorUMA * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    Else
                        If (.Item("18").Total / 2) > mValorUMA * 10 Then
                            .Item("18").Exento = mValorUMA * 10
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    End If

                    ' EX18 is set, not added to, so a repeated call leaves it equal to the latest
                    ' exemption while PGR1 keeps growing.
                    .Item("EX18").Total = .Item("18").Exento
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays worked Sundays as days × SueldoDiario × PrimaDominical, with an exemption of up to one
    ''' base per day. Nothing happens when Cap1 and Cap2 are zero and the entry is not captured.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mUMA_Diario As Double
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                        ' A nonzero Cap2 takes precedence over Cap1 and skips all the exclusion
                        ' checks below.
                        If .Item("19").Cap2 <> 0 Then
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            ' The choice of base here reads the Boolean Exento_UMA, not the
                            ' AplicaUma text that the other concepts use.
                            mUMA_Diario = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' For example, 2 days at a wage of 400 with a factor of 0.25 give 200.
                            ' The cap of 100 × 2 is also 200, and since 200 is not above it, the
                            ' whole amount is exempt.
                            If .Item("19").Total > mUMA_Diario * .Item("19").Cap2 Then
                                .Item("EX19").Total = mUMA_Diario * .Item("19").Cap2
                                .Item("19").Exento = mUMA_Diario * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        Else
                            If .Item("19").Cap1 <> 0 Then
                                ' A nonzero InStr result counts as True. The key matches only
                                ' where it appears between commas inside the parameter string. An
                                ' excluded worker gets Capturado cleared and the entry's amounts
                                ' are left untouched.
                                If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then
                                    .Item("19").Capturado = False
                                    Exit Function
                                End If

                                If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then
                                    .Item("19").Capturado = False
                                    Exit Function
                                End If

                                If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                                    .Item("19").Capturado = False
                                    Exit Function
                                End If

                                ' Workers whose rest day is Sunday are excluded in the same way,
                                ' by clearing Capturado and leaving the amounts as they were.
                                If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                    .Item("19").Capturado = False
                                    Exit Function
                                End If

                                ' The cap is one base per Sunday, so the taxable part is whatever
                                ' Total exceeds the base × Cap1.
                                .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                mUMA_Diario = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                If .Item("19").Total > mUMA_Diario * .Item("19").Cap1 Then
                                    .Item("EX19").Total = mUMA_Diario * .Item("19").Cap1
                                    .Item("19").Exento = mUMA_Diario * .Item("19").Cap1
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function
End Class
