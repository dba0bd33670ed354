' Computes the earnings concepts keyed "10A" through "19" for one worker, writing Total, Exento
' and Gravado onto entries of the shared mCONCEPTOS collection and adding results into aggregate
' entries such as PGR1, EX10, EXEN, EX17, EX18 and EX19. Each public method reads its own
' concept's inputs (Capturado, Cap1, Cap2, and Cap3 for "13") and derives Total from them and the
' worker's SueldoDiario. It then splits Total into an exempt part, usually capped by a multiple of
' gPARAMS02.UMA_Diario or gPARAMS02.SalarioMinimoDf, and a taxed remainder. PGR1, EX10 and EXEN
' grow with +=, so each method must run once per calculation or those sums double.
' p_10C_HORAS_EXTRAS_FIJAS_ reads the Exento already set on "10", "17" and "18", so those must be
' computed before it.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_COMPAÑIA
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_ROTACION
Imports LORVAVEX.ESPIRIT.MOD_VACACIONES
Imports LORVAVEX.ESPIRIT.MOD_INFONAVIT
Imports LORVAVEX.ESPIRIT.MOD_AGUINALDO
Imports LORVAVEX.ESPIRIT.MOD_UTILIDADES
Imports LORVAVEX.ESPIRIT.MOD_CALCULO_IMSS
Imports LORVAVEX.ESPIRIT.MOD_CALCULO_ISR


Imports LORVAVEX.ESPIRIT.MOD_PERIODOS_ISR
Imports LORVAVEX.ESPIRIT.MOD_ACTUALIZA
Imports Microsoft.VisualBasic
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_MELTANIA
    Implements I_FORMULARIO

    ' ====================================================================================================================================================================
    ' SUBRUTINAS QUE NO SON CONTEMPLADAS PARA EL CONCEPTO CAPTURADO
    ' ====================================================================================================================================================================
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        ' Returns a five-slot array for a number of days paid at double wage. Slot 0 is the gross
        ' amount, slot 1 the exempt part for this period, slot 2 the taxed part, slot 3 the exempt
        ' total accumulated so far, and slot 4 is never written. When Dias is zero or negative,
        ' every slot stays 0. If an exception occurs, the message is shown and the function
        ' returns Nothing, so a caller gets no array.
        Try
            Dim U_ As CLS_TRABAJADORc
            Dim LimiteExento As Double
            Dim calculo(4) As Double

            U_ = mTRABAJADOR
            If Dias > 0 Then '-------------------------------------------------------------------SI EXISTEN FESTIVOS DOMINGOS O DESCANSO
                ' The cap is five daily base units per exempt day; for example, ExentoUMA True,
                ' UMA_Diario 100 and nExentos 1 give 100 * 5 * 1 = 500.
                LimiteExento = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * nExentos
                ' Days are paid at twice the daily wage, so SueldoDiario 500 and Dias 2 give 2000.
                calculo(0) = U_.SueldoDiario * 2 * Dias '----GLOBAL
                ' At or below the minimum wage the whole amount is exempt, and slot 2 stays 0.
                If U_.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    calculo(1) = calculo(0)
                    calculo(3) = calculo(0)
                Else
                    ' Otherwise half is exempt up to the cap: with 2000 and a cap of 500, half is
                    ' 1000, so slot 1 becomes 500 and slot 2 becomes 1500.
                    If calculo(0) / 2 <= LimiteExento Then
                        calculo(1) = calculo(0) / 2
                        calculo(2) = calculo(0) / 2
                        calculo(3) = calculo(0) / 2
                    Else
                        calculo(1) = LimiteExento
                        calculo(2) = calculo(0) - LimiteExento
                        calculo(3) = LimiteExento
                    End If
                End If
                ' Exemption already used (AcumEx) shares the same cap. Continuing the example,
                ' AcumEx 200 plus 500 exceeds 500, so slot 1 drops to 300 and slot 3 is pinned at
                ' 500. Slot 2 keeps its 1500, so slots 1 and 2 then no longer add up to slot 0.
                If AcumEx + calculo(3) > LimiteExento Then
                    calculo(1) = LimiteExento - AcumEx
                    ' Floors at zero when earlier exemptions already exceed the cap.
                    If calculo(1) < 0 Then calculo(1) = 0
                    calculo(3) = LimiteExento
                Else
                    calculo(3) = AcumEx + calculo(3)
                End If
            End If
            SUB_DESCANSO_ = calculo
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        ' Same split and five-slot result as SUB_DESCANSO_, except that the nExentos argument is
        ' overwritten by Dias rounded up to a whole number of days.
        Try
            Dim U_ As CLS_TRABAJADORc
            Dim LimiteExento As Double
            Dim calculo(4) As Double

            U_ = mTRABAJADOR
            If Dias > 0 Then '-------------------------------------------------------------------SI EXISTEN FESTIVOS DOMINGOS O DESCANSO
                Dim UMA As Double
                UMA = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Rounds Dias up: 2.5 truncates to 2 with a fraction left, giving 3, while exactly
                ' 2 stays 2. With a base of 100 and Dias 2.5, the cap is 100 * 5 * 3 = 1500.
                nExentos = IIf(Dias - Decimal.Truncate(CDec(Dias)) > 0, Decimal.Truncate(CDec(Dias)) + 1, Decimal.Truncate(CDec(Dias)))
                LimiteExento = UMA * 5 * nExentos
                calculo(0) = U_.SueldoDiario * 2 * Dias '----GLOBAL
                If U_.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    calculo(1) = calculo(0)
                    calculo(3) = calculo(0)
                Else
                    If calculo(0) / 2 <= LimiteExento Then
                        calculo(1) = calculo(0) / 2
                        calculo(2) = calculo(0) / 2
                        calculo(3) = calculo(0) / 2
                    Else
                        calculo(1) = LimiteExento
                        calculo(2) = calculo(0) - LimiteExento
                        calculo(3) = LimiteExento
                    End If
                End If
                ' Same accumulation rule as SUB_DESCANSO_: the running exempt total in slot 3
                ' never exceeds the cap, and slot 1 is trimmed to what remains of it.
                If AcumEx + calculo(3) > LimiteExento Then
                    calculo(1) = LimiteExento - AcumEx
                    If calculo(1) < 0 Then calculo(1) = 0
                    calculo(3) = LimiteExento
                Else
                    calculo(3) = AcumEx + calculo(3)
                End If
            End If
            SUB_FESTIVO_ = calculo
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                   , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                   , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                   , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        ' When captured, Total takes Cap1; otherwise the Total already on the entry is kept.
        ' Either way it is added to PGR1 and is fully taxed.
        Try
            With mCONCEPTOS
                If .Item("10A").Capturado = True Then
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
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                   , ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        ' Runs only when "10C" is captured; otherwise the entry and the EX10 and EXEN sums are
        ' left untouched. The exempt part feeds EX10 and EXEN, and nothing is added to PGR1.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("10C").Capturado = True Then
                        ' Cap1 counts units of one seventh of the daily wage, paid double: Cap1 3
                        ' with SueldoDiario 700 gives 3 * 100 * 2 = 600.
                        .Item("10C").Total = .Item("10C").Cap1 * (mTRABAJADOR.SueldoDiario / 7) * 2
                        .Item("10C").Exento = 0
                        .Item("10C").Gravado = 0
                        Dim UMA As Double
                        ' AplicaUma equal to "SI" selects UMA_Diario as the base and anything else
                        ' selects SalarioMinimoDf; the exempt cap is five of that base.
                        UMA = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim ExentoCalculado As Double
                        ExentoCalculado = UMA * 5
                        If .Item("10C").Total <> 0 Then
                            ' The low-wage test compares against the selected base, so the whole
                            ' amount is exempt when the daily wage does not exceed it, and the
                            ' earlier-exemption check below is skipped.
                            If mTRABAJADOR.SueldoDiario <= UMA Then
                                .Item("10C").Exento = .Item("10C").Total
                                .Item("10C").Gravado = 0
                            Else
                                ' Otherwise half is exempt up to the cap: with base 100 the cap is
                                ' 500, and Total 600 gives 300 exempt and 300 taxed.
                                If .Item("10C").Total / 2 <= ExentoCalculado Then
                                    .Item("10C").Exento = .Item("10C").Total / 2
                                    .Item("10C").Gravado = .Item("10C").Total / 2
                                Else
                                    .Item("10C").Exento = ExentoCalculado
                                    .Item("10C").Gravado = .Item("10C").Total - ExentoCalculado
                                End If
                                ' If the exemptions already recorded on "10", "17" and "18" exceed
                                ' the cap, cap minus that sum is negative and is floored to 0, so
                                ' the whole Total becomes taxed. For example, 550 against a cap of
                                ' 500 leaves 10C with 0 exempt and 600 taxed. When the sum is at
                                ' or below the cap, the split above stands.
                                Dim TotalExenoPrevio As Double = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                                If TotalExenoPrevio > ExentoCalculado Then
                                    .Item("10C").Exento = ExentoCalculado - TotalExenoPrevio
                                    If .Item("10C").Exento < 0 Then .Item("10C").Exento = 0
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                End If
                            End If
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
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same steps as p_10A_HorasDobles for concept "12": Cap1 when captured, added to PGR1, all
        ' taxed.
        Try
            With mCONCEPTOS
                If .Item("12").Capturado = True Then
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

    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                        , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Total is reset to 0 first, so for a company key outside the five tested below it ends at
        ' 0 while Exento and Gravado keep their previous values. A nonzero captured Cap1 is used
        ' as is. A captured zero Cap1 with Cap3 equal to 1, or no capture at all, triggers the
        ' computed amount. Any other captured input gives 0. The result is fully taxed and is not
        ' added to PGR1.
        Try

            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim SALARIO_DIARIO As Double
                        Dim DIAS As Double
                        Dim LimiteExcento As Double
                        Dim Calculo As Double
                        Dim Deduccion1 As Double = 0
                        Dim Deduccion2 As Double = 0
                        Dim HayQueTimbrar As Boolean = False
                        Dim UltimoPrevio As Double = 0
                        ' AplicaUma "SI" picks UMA_Diario as the base for the cap, otherwise
                        ' SalarioMinimoDf.
                        SALARIO_DIARIO = IIf(mCONCEPTOS("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        DIAS = mPERIODO.Dias
                        Calculo = 0
                        .Item("13").Total = Calculo
                        '13 COMPENSACION EJECUTIVA CONTRATO COLECTIVO
                        If mTRABAJADOR.ClaveCompania.Trim = "001" Or mTRABAJADOR.ClaveCompania.Trim = "002" Or mTRABAJADOR.ClaveCompania.Trim = "003" Or mTRABAJADOR.ClaveCompania.Trim = "004" Or mTRABAJADOR.ClaveCompania.Trim = "005" Then
                            If mCONCEPTOS("13").Capturado = True Then
                                If mCONCEPTOS("13").Cap1 <> 0 Then
                                    mCONCEPTOS("13").Total = mCONCEPTOS("13").Cap1
                                    Calculo = mCONCEPTOS("13").Total
                                ElseIf mCONCEPTOS("13").Cap3 = 1 Then
                                    HayQueTimbrar = True
                                Else
                                    Calculo = 0
                                    mCONCEPTOS("13").Total = Calculo
                                End If
                            Else
                                HayQueTimbrar = True
                            End If
                            If HayQueTimbrar Then
                                Dim drs() As DataRow

                                ' Looks up the worker's row in the shared extra-data table,
                                ' doubling single quotes in the key so the filter expression stays
                                ' a valid literal. With no row, or a DBNull COMP_EJECUTIVA, the
                                ' flag is False and Calculo stays 0.
                                drs = MOD_TABLAS.gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                                Dim CompEjectuva = False
                                If drs.Length > 0 Then
                                    CompEjectuva = IIf(Not IsDBNull(drs(0)("COMP_EJECUTIVA")), drs(0)("COMP_EJECUTIVA"), False)
                                End If
                                If CompEjectuva = True Then
                                    ' These lists are comma-separated and each entry is compared
                                    ' whole with the key. Leaving here keeps Total at 0 and skips
                                    ' setting Exento and Gravado.
                                    If mTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                                        Exit Function
                                    End If
                                    If mTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                        Exit Function
                                    End If
                                    ' This first sum is replaced two lines below; the day count
                                    ' actually used is DVIG + DVAC + DIASC + DPEND - DAUS + DIASO,
                                    ' floored at 0.
                                    UltimoPrevio = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total
                                    Deduccion1 = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPEND").Total
                                    Deduccion2 = .Item("DAUS").Total
                                    UltimoPrevio = .Item("DVIG").Total + Deduccion1 - Deduccion2
                                    UltimoPrevio = UltimoPrevio + .Item("DIASO").Total
                                    If UltimoPrevio <= 0 Then UltimoPrevio = 0
                                    ' The cap reduces to SALARIO_DIARIO * 1.3 * days, so it binds
                                    ' only when SueldoDiario exceeds ten times the base. Example
                                    ' with 15 days and base 100: SueldoDiario 500 computes 975
                                    ' against a cap of 1950 and stands, while SueldoDiario 2000
                                    ' computes 3900, which is cut to 1950.
                                    LimiteExcento = SALARIO_DIARIO * 10 * 30 * 0.13 / 30 * UltimoPrevio
                                    Calculo = mTRABAJADOR.SueldoDiario * 0.13 * UltimoPrevio
                                    If Calculo > LimiteExcento Then Calculo = LimiteExcento
                                    ' The computed amount is stored in Cap2 as well as in Total.
                                    .Item("13").Cap2 = Calculo
                                    .Item("13").Total = Calculo

                                End If


                            End If
                            '--------------------------------------------------------------
                            '            CALCULO FISCAL DE CONCEPTO                      '
                            '------------------------------------------------------------- 
                            .Item("13").Exento = 0
                            ' Calculo here is Cap1 in the captured case, the computed amount, or
                            ' 0; none of it is exempt.
                            .Item("13").Gravado = Calculo
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same steps as p_10A_HorasDobles for concept "13A".
        Try
            With mCONCEPTOS
                If .Item("13A").Capturado = True Then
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
        ' The trigger is a nonzero Cap1 rather than Capturado; a zero Cap1 leaves the existing
        ' Total, which is still added to PGR1.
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
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Each unit of Cap1 is paid at twice the daily wage, so Cap1 1.5 with SueldoDiario 400
        ' gives 1200. The captured and uncaptured branches use the same product, since a zero Cap1
        ' also yields 0. Cap2 is then added as an extra amount (1200 + 100 = 1300), and the sum
        ' goes to PGR1 fully taxed.
        Try
            With mCONCEPTOS
                If .Item("15").Capturado = True Then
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
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' When captured, a nonzero Cap1 is read as days times the daily wage; otherwise Cap2 is
        ' taken as the amount. When not captured, the existing Total is kept. The whole amount is
        ' exempt and is added to neither PGR1 nor any EX total.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("16").Capturado = True Then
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

    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Cap1 replaces Total only when captured, but Cap2 is always added on top, so when not
        ' captured Cap2 lands on whatever Total already holds. The result goes to PGR1 and is
        ' fully taxed.
        Try
            With mCONCEPTOS
                If .Item("16A").Capturado = True Then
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

        ' Same steps as p_16A_COMPENSACION_GRATIFICACION_ for concept "16B".
        Try
            With mCONCEPTOS
                If .Item("16B").Capturado = True Then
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

        ' Same steps as p_16A_COMPENSACION_GRATIFICACION_ for concept "17B".
        Try
            With mCONCEPTOS
                If .Item("17B").Capturado = True Then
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
        ' Total is recomputed from Cap1 days at double pay plus the extra amount Cap2, whether or
        ' not the concept is captured, and is added to PGR1.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim UMA As Double
                    UMA = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2
                    .Item("PGR1").Total += .Item("17").Total
                    .Item("17").Exento = 0
                    ' Fewer than two days caps the exemption at five base units, and two or more
                    ' at ten; in both cases no more than half of Total is exempt. Example with
                    ' base 100 and SueldoDiario 400: Cap1 1 gives Total 800 and 400 exempt (under
                    ' 500). Cap1 3 gives Total 2400, whose half of 1200 is cut to 1000.
                    If .Item("17").Cap1 < 2 Then
                        If .Item("17").Total / 2 > (UMA * 5) Then
                            .Item("17").Exento = UMA * 5
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    Else
                        If .Item("17").Total / 2 > (UMA * 10) Then
                            .Item("17").Exento = UMA * 10
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    End If
                    ' EX17 is assigned rather than accumulated, so it holds only this concept's
                    ' exemption.
                    .Item("EX17").Total = .Item("17").Exento
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same rules as p_17_FESTIVOTRABAJADO_ applied to "18", with EX18 assigned the exempt
        ' part.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim UMA As Double
                    UMA = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("18").Cap2
                    .Item("PGR1").Total += .Item("18").Total
                    .Item("18").Exento = 0
                    If .Item("18").Cap1 < 2 Then
                        If .Item("18").Total / 2 > (UMA * 5) Then
                            .Item("18").Exento = UMA * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    Else
                        If .Item("18").Total / 2 > (UMA * 10) Then
                            .Item("18").Exento = UMA * 10
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    End If
                    .Item("EX18").Total = .Item("18").Exento
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Runs when either day count is nonzero or the concept is captured. A captured
                    ' entry with both counts zero matches neither branch below and is left
                    ' unchanged.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado = True Then
                        Dim UMA As Double
                        ' A nonzero Cap2 takes precedence over Cap1 and skips every exclusion
                        ' check below.
                        If .Item("19").Cap2 <> 0 Then
                            ' Multiplies days by daily wage and the PrimaDominical factor;
                            ' Exento_UMA here is a flag, not the "SI" text used elsewhere.
                            ' Example: Cap2 2, SueldoDiario 400 and factor 0.25 give 200. With
                            ' base 100 the limit is 100 * 2 = 200, which is not exceeded, so all
                            ' 200 is exempt.
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            UMA = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' The exemption is one base unit per day, and anything above that is
                            ' taxed.
                            If .Item("19").Total > (UMA * .Item("19").Cap2) Then
                                .Item("EX19").Total = UMA * .Item("19").Cap2
                                .Item("19").Exento = UMA * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                            End If
                        Else
                            If .Item("19").Cap1 <> 0 Then
                                ' These parameter strings are searched as stored, neither wrapped
                                ' in commas nor stripped of spaces, so an entry matches only where
                                ' commas surround it inside the string. A match marks the concept
                                ' not captured and leaves Total, Exento and EX19 as they were.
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
                                ' A worker whose first or second rest day is the text "DOMINGO"
                                ' gets nothing from Cap1 days.
                                If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                    .Item("19").Capturado = False
                                    Exit Function
                                End If


                                ' Same formula and per-day exemption as the Cap2 branch, using
                                ' Cap1 as the day count.
                                .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                UMA = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                If .Item("19").Total > (UMA * .Item("19").Cap1) Then
                                    .Item("EX19").Total = UMA * .Item("19").Cap1
                                    .Item("19").Exento = UMA * .Item("19").Cap1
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
