' Payroll concept formulas for a partial class that implements I_FORMULARIO. Each public p_ method
' reads the captured inputs (Capturado, Cap1, Cap2, Cap3) of one concept code in the concept
' collection, sets its Total and splits it into Exento and Gravado, and several of them add into
' shared accumulator concepts such as PGR1, EXEN, EX10, EX17, EX18 and EX19. Exemption caps are
' multiples of gPARAMS02.UMA_Diario or gPARAMS02.SalarioMinimoDf, chosen per concept by its
' AplicaUma or Exento_UMA flag. p_10C reads the exempt amounts of concepts 10, 17 and 18, so those
' must be computed before it, and accumulators are added to, so each formula should run once per
' calculation. Any exception is shown in a message box and swallowed, leaving the concept partly
' updated.
Imports Espirit_INVERT.Class_A_Object
Imports LORVAVEX.MODELO.SQL
Imports Microsoft.VisualBasic
Imports MinetraLogic
Imports MinetraCore
Imports System.Data.SqlClient
Partial Public Class CLS_CRYSTAL_SHAM
    Implements I_FORMULARIO
    ''' <summary>
    ''' Splits pay for worked rest days into a five-slot array without touching the concept
    ''' collection: DV(0) is the double-pay total, DV(1) the exempt part, DV(2) the taxed part and
    ''' DV(3) the exempt amount accumulated so far including this one, while DV(4) is left at zero.
    ''' On an exception it shows a message and returns Nothing.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double,
                                     ByVal MontoAnterior As Double,
                                     ByVal nExentos As Double, ByVal AcumEx As Double,
                                     ByVal ExentoUMA As Boolean) As Double()
        Try
            'INICIO VARIABLES PROPIAS DEL CALCULO'
            Dim SalMiExe As Double
            Dim TrabajadorX As CLS_TRABAJADORc

            '   COnstantes
            Dim DV(4) As Double

            TrabajadorX = mTRABAJADOR
            ' With no days the array comes back all zeros and no exemption cap is computed.
            If Dias <= 0 Then
                Return DV
            Else
                ' The cap is five times the daily base per exempt unit, where ExentoUMA picks the
                ' UMA and otherwise the minimum wage; for example, a base of 100 with nExentos 2
                ' gives 100 * 5 * 2 = 1000.
                SalMiExe = CDbl(IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * nExentos
            End If
            ' Worked rest days are paid at twice the daily salary; for example, a salary of 500
            ' over 2 days gives 2000.
            DV(0) = TrabajadorX.SueldoDiario * 2 * Dias

            ' A worker at or below the minimum wage has the whole amount exempt and DV(2) stays
            ' zero. This test always uses SalarioMinimoDf, even when ExentoUMA selected the UMA
            ' for the cap.
            If TrabajadorX.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                DV(1) = DV(0)
                DV(3) = DV(0)
            ElseIf DV(0) / 2 <= SalMiExe Then
                DV(1) = DV(0) / 2
                DV(2) = DV(0) / 2
                DV(3) = DV(0) / 2
            Else
                DV(1) = SalMiExe
                DV(2) = DV(0) - SalMiExe
                DV(3) = SalMiExe
            End If

            'REVISAR EXENTOS
            If AcumEx + DV(3) > SalMiExe Then
                DV(1) = SalMiExe - AcumEx
                If DV(1) < 0 Then DV(1) = 0
                DV(3) = SalMiExe
            Else
                DV(3) = AcumEx + DV(3)
            End If
            Return DV
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same split as SUB_DESCANSO_ for worked holidays, returning the same array layout, except
    ''' that the nExentos argument is ignored and recomputed from Dias.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double,
                                ByVal MontoAnterior As Double,
                                ByVal nExentos As Double, ByVal AcumEx As Double,
                                ByVal ExentoUMA As Boolean) As Double()
        Try
            'INICIO VARIABLES PROPIAS DEL CALCULO'
            Dim SalMiExe As Double
            Dim TrabajadorX As CLS_TRABAJADORc

            '   COnstantes
            Dim DV(4) As Double

            TrabajadorX = mTRABAJADOR
            If Dias <= 0 Then
                Return DV
            Else
                Dim pSMI As Double = (IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                ' nExentos is rounded up to whole days, so 2.5 days counts as 3 exempt units and 2
                ' days stays 2; the Double is converted implicitly to Decimal for Truncate.
                nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                SalMiExe = pSMI * 5 * nExentos
            End If
            DV(0) = TrabajadorX.SueldoDiario * 2 * Dias

            If TrabajadorX.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                DV(1) = DV(0)
                DV(3) = DV(0)
            ElseIf DV(0) / 2 <= SalMiExe Then
                DV(1) = DV(0) / 2
                DV(2) = DV(0) / 2
                DV(3) = DV(0) / 2
            Else
                DV(1) = SalMiExe
                DV(2) = DV(0) - SalMiExe
                DV(3) = SalMiExe
            End If

            'REVISAR EXENTOS
            If AcumEx + DV(3) > SalMiExe Then
                DV(1) = SalMiExe - AcumEx
                If DV(1) < 0 Then DV(1) = 0
                DV(3) = SalMiExe
            Else
                DV(3) = AcumEx + DV(3)
            End If
            Return DV
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Double hours: a captured Cap1 becomes the Total, which is fully taxed and added into PGR1.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                ' When not captured, Total keeps whatever value it already had and that value
                ' still flows into PGR1.
                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If
                ' PGR1 is added to rather than assigned, so running this twice on the same
                ' collection counts the amount twice.
                .Item("PGR1").Total += .Item("10A").Total

                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fixed overtime: only a captured 10C is computed, as Cap1 units at twice a seventh of the
    ''' daily salary. Its exempt amount is limited by the exemptions already held by concepts 10, 17
    ''' and 18, and it is added to EX10 and EXEN rather than PGR1.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        Dim SalMiExe As Double


        Try
            Dim trabajador As CLS_TRABAJADORc

            With mCONCEPTOS

                trabajador = mTRABAJADOR
                If .Item("10C").Capturado Then
                    ' For example, Cap1 3 with a daily salary of 700 gives 3 * (700 / 7) * 2 =
                    ' 600.
                    .Item("10C").Total = .Item("10C").Cap1 * (trabajador.SueldoDiario / 7) * 2
                    .Item("10C").Exento = 0
                    .Item("10C").Gravado = 0
                    ' Only the exact string "SI" selects the UMA, and SalMiExeS is five of those
                    ' daily amounts.
                    SalMiExe = (IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    Dim SalMiExeS As Double = SalMiExe * 5

                    'PROCESO
                    If .Item("10C").Total <> 0 Then
                        ' A worker earning no more than the selected base has the whole amount
                        ' exempt. The later cross-concept limit does not apply here because it
                        ' sits in the Else branch.
                        If trabajador.SueldoDiario <= SalMiExe Then
                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0
                        Else
                            ' Half the total is exempt up to SalMiExeS; for example, a total of
                            ' 600 with a base of 100 gives 300 exempt and 300 taxed, since 300 is
                            ' at or below 500.
                            If .Item("10C").Total / 2 <= SalMiExeS Then
                                .Item("10C").Exento = .Item("10C").Total / 2
                                .Item("10C").Gravado = .Item("10C").Total / 2
                            Else
                                .Item("10C").Exento = SalMiExeS
                                .Item("10C").Gravado = .Item("10C").Total - SalMiExeS

                            End If
                            Dim Exentos As Double = 0
                            ' These exempt amounts are read as they stand, so concepts 10, 17 and
                            ' 18 must already be computed for the limit to see them.
                            Exentos = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                            ' This branch is taken only when Exentos is above SalMiExeS, so the
                            ' difference is negative and the next line turns it into 0. When
                            ' Exentos is at or below the cap, the earlier exemption is kept.
                            If Exentos > SalMiExeS Then .Item("10C").Exento = SalMiExeS - Exentos
                            If .Item("10C").Exento < 0 Then .Item("10C").Exento = 0
                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                        End If

                        'SUMA ACUMULADOS
                        .Item("EX10").Total += .Item("10C").Exento
                        .Item("EXEN").Total += .Item("10C").Exento
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Salary compensation: a captured Cap1 becomes the Total, which is fully taxed and added into
    ''' PGR1; an uncaptured Total keeps its prior value.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("12").Capturado Then .Item("12").Total = .Item("12").Cap1
                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Executive compensation for companies 001 to 005 only. A nonzero captured Cap1 is used as is.
    ''' Otherwise, for workers flagged COMP_EJECUTIVA in gdtDATOsEXTRAS, it is 13% of the daily
    ''' salary per day worked, capped at the same rate on ten times the daily base. The result is
    ''' fully taxed and is not added to PGR1.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim eDiasTrabajados As Double
        Dim fSalMinDF As Double
        Dim TrabajadorX As CLS_TRABAJADORc
        Dim CncptosX As CLS_COLLECTION_CONCEPTOS
        Dim TotalFijo As Double
        Dim DiasTrabJornada As Double
        Dim agng As Double
        Dim capturado13 As Boolean = False
        Try
            With mPERIODO

                TrabajadorX = mTRABAJADOR
                CncptosX = mCONCEPTOS
                ' The base for the cap follows AplicaUma, with "SI" selecting the UMA.
                fSalMinDF = (IIf(CncptosX.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                Dim Dias As Double = .Dias
                TotalFijo = 0
                ' Total is zeroed first, so any worker outside the listed companies, or any early
                ' exit below, ends with a Total of 0.
                CncptosX.Item("13").Total = TotalFijo

                ' Only these company keys, compared after trimming, get the concept; all other
                ' companies also skip the Exento and Gravado assignment at the end.
                If TrabajadorX.ClaveCompania.Trim() = "001" Or
                    TrabajadorX.ClaveCompania.Trim() = "002" Or
                        TrabajadorX.ClaveCompania.Trim() = "003" Or
                            TrabajadorX.ClaveCompania.Trim() = "004" Or
                                TrabajadorX.ClaveCompania.Trim() = "005" Then

                    'CAPTURA
                    If mCONCEPTOS.Item("13").Capturado Then
                        ' A nonzero Cap1 is taken as a fixed amount, and no calculation is made.
                        If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                            mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                            TotalFijo = mCONCEPTOS.Item("13").Total
                        Else
                            ' With Cap1 at zero, Cap3 = 1 asks for the calculated amount; any
                            ' other Cap3 forces a Total of 0.
                            If mCONCEPTOS.Item("13").Cap3 = 1 Then
                                capturado13 = True
                            Else
                                TotalFijo = 0
                                mCONCEPTOS.Item("13").Total = TotalFijo
                            End If
                        End If
                    Else
                        ' When nothing is captured, the amount is always calculated.
                        capturado13 = True
                    End If

                    If capturado13 Then
                        ' Single quotes in the worker key are doubled so the DataTable.Select
                        ' filter expression stays valid.
                        Dim drExtra As DataRow() = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" + TrabajadorX.Clave.Trim().Replace("'", "''") + "'")
                        Dim COMP_EJECUTIVA As Boolean = False

                        If drExtra.Length > 0 Then
                            ' Only the first matching row is used, and a DBNull flag counts as
                            ' False.
                            COMP_EJECUTIVA = IIf(Not IsDBNull(drExtra(0)!COMP_EJECUTIVA), drExtra(0)!COMP_EJECUTIVA, False)
                        End If

                        If COMP_EJECUTIVA Then

                            ' The exclusion lists are wrapped in commas with spaces removed, so
                            ' department "1" does not match an entry "10". An excluded worker
                            ' exits with a Total of 0, and Exento and Gravado are left as they
                            ' were.
                            If TrabajadorX.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & TrabajadorX.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                            If TrabajadorX.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & TrabajadorX.ClavePuesto.Trim & ",") <> 0 Then Exit Function

                            agng = 0
                            Dim auseno As Double = 0

                            'ACUMULADOS
                            Dim avdjo As Double = 0


                            avdjo = CncptosX.Item("DVIG").Total + CncptosX.Item("DVAC").Total + CncptosX.Item("SEPD").Total
                            ' agng collects the vacation, DIASC and DPEND day counts that are
                            ' added to the current days.
                            agng = CncptosX.Item("DVAC").Total + CncptosX.Item("DIASC").Total + CncptosX.Item("DPEND").Total
                            auseno = CncptosX.Item("DAUS").Total

                            ' Days worked are DVIG plus agng, minus absences in DAUS, plus DIASO,
                            ' and are floored at zero.
                            DiasTrabJornada = CncptosX.Item("DVIG").Total + agng - auseno

                            DiasTrabJornada += CncptosX.Item("DIASO").Total
                            If DiasTrabJornada <= 0 Then DiasTrabJornada = 0
                            eDiasTrabajados = DiasTrabJornada
                            Dim SMGA As Double
                            Dim SMSA As Double
                            ' SMGA reduces to base * 1.3 per day. For example, a base of 100 and
                            ' 15 days gives SMSA 30000 and SMGA 30000 * 0.13 / 30 * 15 = 1950,
                            ' while a salary of 2000 gives 2000 * 0.13 * 15 = 3900, which is
                            ' capped to 1950.
                            SMSA = fSalMinDF * 10 * 30
                            SMGA = (SMSA * 0.13) / 30 * eDiasTrabajados
                            TotalFijo = TrabajadorX.SueldoDiario * 0.13 * eDiasTrabajados

                            ' The cap applies only when the daily salary is more than ten times
                            ' the base.
                            If TotalFijo > SMGA Then TotalFijo = SMGA

                            ' The calculated amount is also stored in Cap2 alongside the Total.
                            CncptosX.Item("13").Cap2 = TotalFijo
                            CncptosX.Item("13").Total = TotalFijo

                        End If

                    End If

                    ' The whole amount is taxed. This runs for the listed companies whether the
                    ' amount was captured, calculated or zeroed.
                    CncptosX.Item("13").Exento = 0
                    CncptosX.Item("13").Gravado = TotalFijo

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Executive compensation paid by capture: a captured Cap1 becomes the Total, which is fully
    ''' taxed and added into PGR1.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("13A").Capturado Then .Item("13A").Total = .Item("13A").Cap1
                .Item("PGR1").Total += .Item("13A").Total

                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rent compensation is triggered by a nonzero Cap1 rather than by Capturado, so a zero Cap1
    ''' leaves the prior Total in place, and that Total is still added into PGR1.
    ''' </summary>
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("14").Cap1 <> 0 Then .Item("14").Total = .Item("14").Cap1
                .Item("PGR1").Total += .Item("14").Total
                .Item("14").Exento = 0
                .Item("14").Gravado = .Item("14").Total - .Item("14").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Double shifts: Total is Cap1 shifts at twice the daily salary plus the amount in Cap2. For
    ''' example, Cap1 2, a salary of 300 and Cap2 50 give 2 * 600 + 50 = 1250. The Total is fully
    ''' taxed and added into PGR1.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CnctpsX As CLS_COLLECTION_CONCEPTOS
        Try
            With mCONCEPTOS
                CnctpsX = mCONCEPTOS
                If CnctpsX.Item("15").Capturado Then
                    If CnctpsX.Item("15").Cap1 <> 0 Then
                        CnctpsX.Item("15").Total = CnctpsX.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        CnctpsX.Item("15").Total = 0
                    End If
                Else
                    CnctpsX.Item("15").Total = CnctpsX.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                ' Cap2 is added after either branch, so it is included even when Cap1 is zero.
                .Item("15").Total += .Item("15").Cap2
                .Item("PGR1").Total += .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' FONACOT refund: a captured Cap1 counts days at the daily salary, and a captured Cap1 of zero
    ''' uses the amount in Cap2 instead.
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TrabajadorX As CLS_TRABAJADORc
        Try
            With mCONCEPTOS
                TrabajadorX = mTRABAJADOR
                If .Item("16").Capturado Then
                    If .Item("16").Cap1 <> 0 Then
                        .Item("16").Total = .Item("16").Cap1 * TrabajadorX.SueldoDiario
                    Else
                        .Item("16").Total = .Item("16").Cap2
                    End If
                End If
                ' The whole amount is exempt and is not added into PGR1, unlike the taxed concepts
                ' here.
                .Item("16").Exento = .Item("16").Total
                .Item("16").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Bonus compensation: a captured Cap1 sets the Total, and Cap2 is added on top.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("16A").Capturado Then .Item("16A").Total = .Item("16A").Cap1
                ' Cap2 is added on every call, including when nothing is captured and Total holds
                ' its prior value.
                .Item("16A").Total += .Item("16A").Cap2
                .Item("PGR1").Total += .Item("16A").Total
                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Temporary compensation follows the same Cap1 plus Cap2 rule as 16A, and the result is fully
    ''' taxed and added into PGR1.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("16B").Capturado Then .Item("16B").Total = .Item("16B").Cap1
                .Item("16B").Total += .Item("16B").Cap2
                .Item("PGR1").Total += .Item("16B").Total
                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Union holiday follows the same Cap1 plus Cap2 rule, and the result is fully taxed and added
    ''' into PGR1.
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("17B").Capturado Then .Item("17B").Total = .Item("17B").Cap1
                .Item("17B").Total += .Item("17B").Cap2
                .Item("PGR1").Total += .Item("17B").Total
                .Item("17B").Exento = 0
                .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Worked holiday: Total is Cap1 days at double salary plus Cap2, whether or not it was
    ''' captured. Half of it is exempt up to five times the daily base for fewer than 2 days, or up
    ''' to ten times the base otherwise.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CnctpsX As CLS_COLLECTION_CONCEPTOS
        Dim TrabajadorX As CLS_TRABAJADORc
        Try
            TrabajadorX = mTRABAJADOR
            CnctpsX = mCONCEPTOS
            With mPERIODO
                Dim fSalMinDF As Double = (IIf(CnctpsX.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                ' For example, Cap1 1, a salary of 400 and Cap2 0 give 800. Half is 400, which is
                ' under the 500 cap for a base of 100, so 400 is exempt and 400 taxed.
                CnctpsX.Item("17").Total = CnctpsX.Item("17").Cap1 * TrabajadorX.SueldoDiario * 2 + CnctpsX.Item("17").Cap2
                CnctpsX.Item("PGR1").Total += CnctpsX.Item("17").Total
                CnctpsX.Item("17").Exento = 0
                ' From 2 days on, the cap doubles. For example, Cap1 3 gives 2400, whose half of
                ' 1200 is over the cap of 1000, so 1000 is exempt and 1400 taxed.
                If CnctpsX.Item("17").Cap1 < 2 Then
                    If (CnctpsX.Item("17").Total / 2) > fSalMinDF * 5 Then
                        CnctpsX.Item("17").Exento = fSalMinDF * 5
                    Else
                        CnctpsX.Item("17").Exento = CnctpsX.Item("17").Total / 2
                    End If
                Else
                    If (CnctpsX.Item("17").Total / 2) > fSalMinDF * 10 Then
                        CnctpsX.Item("17").Exento = fSalMinDF * 10
                    Else
                        CnctpsX.Item("17").Exento = CnctpsX.Item("17").Total / 2
                    End If
                End If
                ' EX17 is assigned rather than added to, so it always holds this concept's
                ' exemption only.
                CnctpsX.Item("EX17").Total = CnctpsX.Item("17").Exento
                CnctpsX.Item("17").Gravado = CnctpsX.Item("17").Total - CnctpsX.Item("17").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Worked rest day: the same calculation as the worked holiday, with the exemption capped at
    ''' five or ten times the daily base depending on whether Cap1 is below 2, and its result is
    ''' recorded in EX18.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CnctpsX As CLS_COLLECTION_CONCEPTOS
        Dim TrabajadorX As CLS_TRABAJADORc
        Try
            TrabajadorX = mTRABAJADOR
            CnctpsX = mCONCEPTOS
            With mPERIODO
                Dim fSalMinDF As Double = (IIf(CnctpsX.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                CnctpsX.Item("18").Total = CnctpsX.Item("18").Cap1 * TrabajadorX.SueldoDiario * 2 + CnctpsX.Item("18").Cap2
                CnctpsX.Item("PGR1").Total += CnctpsX.Item("18").Total
                CnctpsX.Item("18").Exento = 0
                If CnctpsX.Item("18").Cap1 < 2 Then
                    If (CnctpsX.Item("18").Total / 2) > fSalMinDF * 5 Then
                        CnctpsX.Item("18").Exento = fSalMinDF * 5
                    Else
                        CnctpsX.Item("18").Exento = CnctpsX.Item("18").Total / 2
                    End If
                Else
                    If (CnctpsX.Item("18").Total / 2) > fSalMinDF * 10 Then
                        CnctpsX.Item("18").Exento = fSalMinDF * 10
                    Else
                        CnctpsX.Item("18").Exento = CnctpsX.Item("18").Total / 2
                    End If
                End If
                ' EX18 is overwritten on each call rather than accumulated.
                CnctpsX.Item("EX18").Total = CnctpsX.Item("18").Exento
                CnctpsX.Item("18").Gravado = CnctpsX.Item("18").Total - CnctpsX.Item("18").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sunday premium: a nonzero Cap2 counts Sundays without any exclusion checks, while a Cap1
    ''' count is first checked against the worker-type, department and position exclusion lists and
    ''' the worker's rest days. Each Sunday's exemption is capped at one daily base.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TrabajadorC As CLS_TRABAJADORc
            Dim CncptsC As CLS_COLLECTION_CONCEPTOS

            With mPERIODO
                TrabajadorC = mTRABAJADOR
                CncptsC = mCONCEPTOS
                ' If only Capturado is set and both counts are zero, nothing is computed and the
                ' concept is left as it was.
                If CncptsC.Item("19").Cap1 <> 0 Or CncptsC.Item("19").Cap2 <> 0 Or CncptsC.Item("19").Capturado Then
                    ' Cap2 takes precedence over Cap1.
                    If CncptsC.Item("19").Cap2 <> 0 Then
                        CncptsC.Item("19").Total = CncptsC.Item("19").Cap2 * TrabajadorC.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim pExento As Double = (IIf(CncptsC.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                        ' For example, Cap2 2, a salary of 500 and a premium factor of 0.25 give a
                        ' Total of 250, which is over the cap of 200 for a base of 100, so 200 is
                        ' exempt and 50 taxed.
                        If CncptsC.Item("19").Total > pExento * CncptsC.Item("19").Cap2 Then
                            CncptsC.Item("EX19").Total = pExento * CncptsC.Item("19").Cap2
                            CncptsC.Item("19").Exento = pExento * CncptsC.Item("19").Cap2
                            CncptsC.Item("19").Gravado = CncptsC.Item("19").Total - CncptsC.Item("19").Exento
                        Else
                            CncptsC.Item("EX19").Total = CncptsC.Item("19").Total
                            CncptsC.Item("19").Exento = CncptsC.Item("19").Total
                            CncptsC.Item("19").Gravado = CncptsC.Item("19").Total - CncptsC.Item("19").Exento
                        End If
                    ElseIf CncptsC.Item("19").Cap1 <> 0 Then
                        ' Only the worker's key is wrapped in commas, so a list entry matches only
                        ' when the parameter string has a comma on both sides of it. An excluded
                        ' worker gets Capturado cleared and keeps the prior Total.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," + TrabajadorC.TipoTrabajador.Trim() + ",") <> 0 Then
                            CncptsC.Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," + TrabajadorC.ClaveDepartamento.Trim() + ",") <> 0 Then
                            CncptsC.Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," + TrabajadorC.ClavePuesto.Trim() + ",") <> 0 Then
                            CncptsC.Item("19").Capturado = False
                            Exit Function
                        End If
                        ' A worker whose first or second rest day is "DOMINGO" gets no premium,
                        ' and the concept is uncaptured.
                        If TrabajadorC.Descanso1.Trim = "DOMINGO" Or
                            TrabajadorC.Descanso2.Trim = "DOMINGO" Then
                            CncptsC.Item("19").Capturado = False
                            Exit Function
                        End If
                        ' Cap1 Sundays are paid at the daily salary times the PrimaDominical
                        ' factor, and EX19 is assigned rather than added to.
                        CncptsC.Item("19").Total = CncptsC.Item("19").Cap1 * TrabajadorC.SueldoDiario * gPARAMS02.PrimaDominical

                        Dim pExento As Double = (IIf(CncptsC.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                        If CncptsC.Item("19").Total > pExento * CncptsC.Item("19").Cap1 Then
                            CncptsC.Item("EX19").Total = pExento * CncptsC.Item("19").Cap1
                            CncptsC.Item("19").Exento = pExento * CncptsC.Item("19").Cap1
                            CncptsC.Item("19").Gravado = CncptsC.Item("19").Total - CncptsC.Item("19").Exento
                        Else
                            CncptsC.Item("EX19").Total = CncptsC.Item("19").Total
                            CncptsC.Item("19").Exento = CncptsC.Item("19").Total
                            CncptsC.Item("19").Gravado = CncptsC.Item("19").Total - CncptsC.Item("19").Exento

                        End If


                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " + ex.Message)
        End Try
    End Function

End Class
