' Computes income concepts for one worker's payroll period by reading the captured values
' (Capturado, Cap1 to Cap3) of items in the concept collection and writing Total, Exento and
' Gravado back into those same items. The public functions declare no return type and return
' nothing, so every result travels only through the mutated items. Several of them also add their
' item's Total into "PGR1" with +=, so that accumulator is correct only if each runs once per
' calculation. The overtime function walks weekly overtime records and passes hours or days to
' private helpers, which turn the daily salary and gPARAMS02 values into arrays of total, exempt
' and taxed amounts. Each function catches its own exceptions and shows them in a message box,
' which leaves items written before the failure as they are.
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_WELDETEC
    Implements I_FORMULARIO

    ''' <summary>
    ''' Picks the "01" total from one of three sources. Captured Cap1 is a day count multiplied by
    ''' the daily salary. Captured Cap2 is a fixed amount. Without a capture, the day count comes
    ''' from "DVIG". Example: SueldoDiario 300 and Cap1 7 give a Total of 2100, and DVIG.Total
    ''' becomes 7.
    ''' </summary>
    Public Function p_01_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal modo As String)
        Try
            ' The inner With on mCONCEPTOS takes over, so every .Item below reads the concept
            ' collection, and worker members are named explicitly.
            With mTRABAJADOR
                With mCONCEPTOS
                    'CONCEPTO DE PERCEPCION
                    If .Item("01").Capturado = True Then
                        ' When both are set, Cap1 (days) wins over Cap2 (amount). When neither is
                        ' set, the total is forced to 0 rather than left over from a previous run.
                        If .Item("01").Cap1 <> 0 Then
                            'DIAS VIGENCIAS
                            .Item("DVIG").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ElseIf .Item("01").Cap2 <> 0 Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If

                    Else
                        'si esta capturado en dias vigencia
                        If .Item("DVIG").Capturado = True Then
                            .Item("01").Cap1 = .Item("DVIG").Total
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        Else
                            ' DVIG.Total is read as it stands, so whatever earlier step filled it
                            ' decides the days paid here.
                            .Item("01").Cap1 = .Item("DVIG").Total
                            mTRABAJADOR.LoadKardexBasico()
                            ' The plain And evaluates both sides, so
                            ' GetValidaSueldosVigenciaMovimiento runs even when modo is not "N".
                            If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim) = True And modo = "N" Then
                                'SI HAY MOVIMIENTO EN EL PERIODO
                                mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim)
                                ' The total is taken whole from vig_sueldo_diario after the call
                                ' above fills it, not from days times salary, although Cap1 still
                                ' holds the DVIG days.
                                .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                            Else
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                            End If
                        End If

                    End If
                    ' With no exempt share, Gravado always equals Total for this concept.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                    ' Running this function twice in one calculation adds the salary to PGR1
                    ' twice.
                    .Item("PGR1").Total += .Item("01").Total
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured Cap1 is taken as the amount. Otherwise the DVIG days are paid at SalarioMinimoDf.
    ''' Example: 5 days at 250 give 1250. Unlike "01", this total is not added to PGR1.
    ''' </summary>
    Public Function p_01C_Sueldo_Contingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal modo As String)
        Try
            With mCONCEPTOS
                'CONCEPTO DE PERCEPCION
                If .Item("01C").Capturado = True Then
                    .Item("01C").Total = .Item("01C").Cap1
                Else
                    .Item("01C").Total = gPARAMS02.SalarioMinimoDf * .Item("DVIG").Total
                End If
                .Item("01C").Exento = 0
                .Item("01C").Gravado = .Item("01C").Total - .Item("01C").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_01C_Sueldo_Contingencia : " & ex.Message)
        End Try
    End Function
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            ' The item is fetched once into a local variable, so the With block below writes
            ' directly to the "02P" entry of the collection.
            mCONCEPTO = mCONCEPTOS("02P")
            With mCONCEPTO
                'CONCEPTO DE PERCEPCION
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without a capture, Cap1 records the "DPXP" day count, and the total is those
                    ' days times the daily salary. Example: 5 days at 300 give 1500.
                    .Cap1 = mCONCEPTOS("DPXP").Total
                    .Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario

                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 as the amount, without checking Capturado. If
    ''' all three are zero, Total keeps whatever value it already had and that value is still added
    ''' to PGR1.
    ''' </summary>
    Public Function p_03_BONIFICACION_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'CONCEPTO DE PERCEPCION
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_BONIFICACION_ANUAL_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays only when the item is captured with a nonzero Cap1, as Cap1 times
    ''' gPARAMS02.CuartosExtras. Example: 3 times 150 gives 450. Otherwise the existing Total is
    ''' added to PGR1 unchanged.
    ''' </summary>
    Public Function p_04_CUARTOS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'CONCEPTO DE PERCEPCION
                If .Item("04").Capturado = True Then
                    If .Item("04").Cap1 <> 0 Then
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    End If
                End If
                .Item("PGR1").Total += .Item("04").Total
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured Cap1 is the amount as entered. An uncaptured item keeps its prior Total, which is
    ''' still added to PGR1.
    ''' </summary>
    Public Function p_04A_BINIFICACION_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'CONCEPTO DE PERCEPCION
                If .Item("04A").Capturado = True Then
                    .Item("04A").Total = .Item("04A").Cap1
                End If
                .Item("PGR1").Total += .Item("04A").Total
                .Item("04A").Exento = 0
                .Item("04A").Gravado = .Item("04A").Total - .Item("04A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04A_BINIFICACION_ANUAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The pending-days count comes either from a captured "DPEND" or from the date of the worker's
    ''' last "A" or "R" movement. In both cases "05" becomes those days times the daily salary.
    ''' </summary>
    Public Function p_05_DIAS_PENDIENTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DPEND").Capturado = True Then
                    ' A captured DPEND with Cap1 of 0 leaves both DPEND and "05" untouched.
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else

                    ' Days are derived only when nothing was received in the previous period and
                    ' the last movement falls inside that period's date range.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' DateDiff with DayOfYear counts whole days, the same as
                            ' DateInterval.Day. Example: a movement on the 10th and a period
                            ' starting on the 16th give 6 days, and 6 times 300 gives 1800.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                End If
                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works on the same "03" item, in the same way as p_03_BONIFICACION_ANUAL_. Each call adds
    ''' "03" to PGR1 again.
    ''' </summary>
    Public Function p_03_COMISIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'CONCEPTO DE PERCEPCION
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds concepts 10, 11, 17 and 18 and their EX items from weekly overtime records. A
    ''' normal week uses the current hours and days, and a week flagged IsSemanaTrunca uses the
    ''' previous-period fields. Within a week, hours up to 9 are paid double and any excess is paid
    ''' triple.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' A Nothing collection returns before the reset below, so earlier overtime values stay in
        ' the items.
        If mCONCEPTOSHrs Is Nothing Then
            Exit Function
        End If
        Try

            Dim HEXTRAS As CLS_TIEMPoEXTRA
            With mCONCEPTOS
                ' These values restart from zero because the loop adds with +=. Without this, a
                ' second run would double them. Captured triple hours of concept 11 are set
                ' aside first and paid once, in the first week.
                .Item("10").Cap1 = 0
                .Item("10").Total = 0
                .Item("10").Exento = 0
                .Item("10").Gravado = 0
                .Item("EX10").Total = 0
                ' The captured triple hours must be read before the next line clears Cap1 of "11";
                ' read afterwards, they would always be 0.
                Dim TRIPLES_CAPTURADAS As Double = IIf(.Item("11").Capturado = True, .Item("11").Cap1, 0)
                .Item("11").Cap1 = 0
                .Item("11").Total = 0
                .Item("11").Gravado = 0
                .Item("17").Total = 0
                .Item("17").Exento = 0
                .Item("17").Gravado = 0
                .Item("EX17").Total = 0
                .Item("18").Total = 0
                .Item("18").Exento = 0
                .Item("18").Gravado = 0
                .Item("EX18").Total = 0
                .Item("BIMS").Total = 0
                ' A single HEXTRAS object is reused for all records. Most fields are overwritten
                ' on each pass, but HorasExtraTotales is added with +=, so it grows into a running
                ' sum across the records.
                HEXTRAS = New CLS_TIEMPoEXTRA
                For Each CAP1 As CLS_TIEMPoEXTRA In mCONCEPTOSHrs

                    HEXTRAS.DescansoActuales = CAP1.DescansoActuales
                    HEXTRAS.DescansoAnteriores = CAP1.DescansoAnteriores
                    HEXTRAS.DescansoTotal = CAP1.DescansoTotal
                    HEXTRAS.FestivoActual = CAP1.FestivoActual
                    HEXTRAS.FestivoAnteriores = CAP1.FestivoAnteriores
                    HEXTRAS.FestivoTotal = CAP1.FestivoTotal
                    HEXTRAS.HorasExtraActuales = CAP1.HorasExtraActuales
                    HEXTRAS.HorasExtraAnteriores = CAP1.HorasExtraAnteriores
                    HEXTRAS.HorasExtraTotales += CAP1.HorasExtraTotales
                    HEXTRAS.ClavePeriodo = CAP1.ClavePeriodo

                    HEXTRAS.Total = IIf(HEXTRAS.Semana = CAP1.Semana, 0, 1)
                    HEXTRAS.Semana = CAP1.Semana
                    ' Clearing the loop variable does not change the collection, and HEXTRAS
                    ' already holds copies of its fields.
                    CAP1 = Nothing
                    Dim WELDETECHE_DOBLES As Double = 0
                    Dim HE_DOBLES() As Double
                    ' Declared with an upper bound of 3, the array has four elements. The helpers
                    ' fill only indexes 0 to 2: total, exempt and taxed.
                    Dim FESTIVO_WELDETEC(3) As Double
                    Dim PRIMERAS_DOBLES As Double = 0
                    Dim WELDETEC_EXEN As Double = 0
                    ' Example at a daily salary of 400 with 12 current hours. Nine hours double
                    ' give 9 times 100, which is 900. Three hours triple give 3 times 150, which
                    ' is 450.
                    Dim LIMITE_H_EXTRAS As Integer = 9

                    Dim HE_TRIPLES() As Double
                    Dim VARH() As Double
                    Dim PRIMAS_EXEN As Double = 0
                    ' Passed as nExentos, so the exempt cap for double hours and rest days is five
                    ' times the chosen daily base.
                    Dim RANGO_EXEPTO As Double = 1

                    HEXTRAS.Total = 0
                    ' A normal week fills all four fields of each concept (Cap1, Total, Exento and
                    ' Gravado). A truncated week accumulates only Cap1, Total and the EX items.
                    If Not HEXTRAS.IsSemanaTrunca Then
                        '-----------------------------------------------------------------------------------------------------
                        If HEXTRAS.HorasExtraActuales > LIMITE_H_EXTRAS Then
                            WELDETECHE_DOBLES = LIMITE_H_EXTRAS
                            HE_DOBLES = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, WELDETECHE_DOBLES, PRIMERAS_DOBLES, RANGO_EXEPTO, mCONCEPTOS.Item("10").Exento_UMA)

                            .Item("10").Cap1 += WELDETECHE_DOBLES
                            .Item("10").Total += HE_DOBLES(0)
                            .Item("EX10").Total += HE_DOBLES(1)
                            .Item("10").Exento += HE_DOBLES(1)
                            .Item("10").Gravado += (HE_DOBLES(0) - HE_DOBLES(1))
                            ' The hours variable is reused to carry the hours above the limit into
                            ' the triple-rate helper.
                            WELDETECHE_DOBLES = HEXTRAS.HorasExtraActuales - LIMITE_H_EXTRAS
                            '-----------TRIPLES ---------

                            If TRIPLES_CAPTURADAS <> 0 Then
                                ' Captured triple hours take the place of the computed excess over
                                ' 9, once.
                                WELDETECHE_DOBLES = TRIPLES_CAPTURADAS
                                TRIPLES_CAPTURADAS = 0
                            End If
                            ' Triple hours get no exempt part, so all of their amount goes to
                            ' Gravado of "11".
                            HE_TRIPLES = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, WELDETECHE_DOBLES)

                            .Item("11").Cap1 += WELDETECHE_DOBLES
                            .Item("11").Total += HE_TRIPLES(0)
                            .Item("11").Exento = 0
                            .Item("11").Gravado += HE_TRIPLES(0)
                        Else


                            ' Nine hours or fewer are all paid double. Triple hours appear only if
                            ' they were captured, and those are paid on this record only.
                            WELDETECHE_DOBLES = HEXTRAS.HorasExtraActuales
                            HE_DOBLES = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, WELDETECHE_DOBLES, PRIMERAS_DOBLES, RANGO_EXEPTO, mCONCEPTOS.Item("10").Exento_UMA)
                            .Item("10").Cap1 += WELDETECHE_DOBLES
                            .Item("10").Total += HE_DOBLES(0)
                            .Item("EX10").Total += HE_DOBLES(1)
                            .Item("10").Exento += HE_DOBLES(1)
                            .Item("10").Gravado += (HE_DOBLES(0) - HE_DOBLES(1))

                            If TRIPLES_CAPTURADAS <> 0 Then
                                WELDETECHE_DOBLES = TRIPLES_CAPTURADAS
                                TRIPLES_CAPTURADAS = 0
                                HE_TRIPLES = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, WELDETECHE_DOBLES)

                                .Item("11").Cap1 += WELDETECHE_DOBLES
                                .Item("11").Total += HE_TRIPLES(0)
                                .Item("11").Exento = 0
                                .Item("11").Gravado += HE_TRIPLES(0)

                            End If
                        End If
                        '-----------------------------------------------------------------------------------------------------
                        'CALCULO DE DOMINGOS FESTIVOS
                        '-----------------------------------------------------------------------------------------------------
                        If .Item("17").Cap2 <> 0 Then
                            WELDETECHE_DOBLES = HEXTRAS.FestivoActual
                            ' HE_DOBLES(1), the exempt share of this week's double hours, is
                            ' passed as MontoAnterior.
                            FESTIVO_WELDETEC = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, WELDETECHE_DOBLES, HE_DOBLES(1), RANGO_EXEPTO, mCONCEPTOS.Item("17").Exento_UMA)
                            .Item("17").Total = .Item("17").Cap2
                            .Item("EX17").Total += FESTIVO_WELDETEC(1)
                            .Item("17").Exento += FESTIVO_WELDETEC(1)
                            .Item("17").Gravado = (.Item("17").Total - .Item("17").Exento)
                        Else
                            WELDETECHE_DOBLES = HEXTRAS.FestivoActual
                            FESTIVO_WELDETEC = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, WELDETECHE_DOBLES, HE_DOBLES(1), RANGO_EXEPTO, mCONCEPTOS.Item("17").Exento_UMA)
                            .Item("17").Cap1 += WELDETECHE_DOBLES
                            .Item("17").Total += FESTIVO_WELDETEC(0)
                            .Item("EX17").Total += FESTIVO_WELDETEC(1)
                            .Item("17").Exento += FESTIVO_WELDETEC(1)
                            .Item("17").Gravado += (FESTIVO_WELDETEC(0) - FESTIVO_WELDETEC(1))
                        End If
                        '-----------------------------------------------------------------------------------------------------
                        WELDETECHE_DOBLES = HEXTRAS.DescansoActuales
                        ' The exempt parts of both the double hours and the holidays go in as
                        ' MontoAnterior. Rest days use the same half-or-cap split as the double
                        ' hours.
                        VARH = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, WELDETECHE_DOBLES, HE_DOBLES(1) + FESTIVO_WELDETEC(1), RANGO_EXEPTO, mCONCEPTOS.Item("18").Exento_UMA)
                        .Item("18").Cap1 += WELDETECHE_DOBLES
                        .Item("18").Total += VARH(0)
                        .Item("EX18").Total += VARH(1)
                        .Item("18").Exento += VARH(1)
                        .Item("18").Gravado += (VARH(0) - VARH(1))
                    Else
                        ' A truncated week applies the same 9-hour split to HorasExtraAnteriores.
                        ' Only Cap1, Total and EX10 accumulate here, so Exento and Gravado of "10"
                        ' keep what the normal weeks gave them.
                        If HEXTRAS.HorasExtraAnteriores > LIMITE_H_EXTRAS Then
                            WELDETECHE_DOBLES = LIMITE_H_EXTRAS
                            HE_DOBLES = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, WELDETECHE_DOBLES, PRIMERAS_DOBLES, RANGO_EXEPTO, mCONCEPTOS.Item("10").Exento_UMA)
                            PRIMERAS_DOBLES = HE_DOBLES(0)
                            PRIMAS_EXEN = HE_DOBLES(1)
                            WELDETEC_EXEN = HE_DOBLES(2)
                            ' The helper runs a second time on the same hours, with the first
                            ' call's exempt share as MontoAnterior, and only this second result is
                            ' accumulated.
                            HE_DOBLES = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, WELDETECHE_DOBLES, PRIMAS_EXEN, RANGO_EXEPTO, mCONCEPTOS.Item("10").Exento_UMA)
                            .Item("10").Cap1 += WELDETECHE_DOBLES
                            .Item("10").Total += HE_DOBLES(0)
                            .Item("EX10").Total += HE_DOBLES(1)
                            WELDETECHE_DOBLES = (HEXTRAS.HorasExtraAnteriores - LIMITE_H_EXTRAS)
                            HE_TRIPLES = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, WELDETECHE_DOBLES)
                            .Item("11").Cap1 += WELDETECHE_DOBLES
                            .Item("11").Total += HE_TRIPLES(0)
                            WELDETEC_EXEN = HE_TRIPLES(0)
                            WELDETEC_EXEN = HE_TRIPLES(1)
                            WELDETEC_EXEN = HE_TRIPLES(2)
                        Else
                            WELDETECHE_DOBLES = HEXTRAS.HorasExtraAnteriores
                            HE_DOBLES = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, WELDETECHE_DOBLES, PRIMERAS_DOBLES, RANGO_EXEPTO, mCONCEPTOS.Item("10").Exento_UMA)
                            PRIMERAS_DOBLES = HE_DOBLES(0)
                            PRIMAS_EXEN = HE_DOBLES(1)
                            WELDETEC_EXEN = HE_DOBLES(2)
                            HE_DOBLES = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, WELDETECHE_DOBLES, PRIMAS_EXEN, RANGO_EXEPTO, mCONCEPTOS.Item("10").Exento_UMA)
                            .Item("10").Cap1 += WELDETECHE_DOBLES
                            .Item("10").Total += HE_DOBLES(0)
                            .Item("EX10").Total += HE_DOBLES(1)
                        End If
                        ' With Cap2 set, no holiday split is computed, so FESTIVO_WELDETEC stays
                        ' at zeros and adds nothing to the rest-day MontoAnterior below.
                        If .Item("17").Cap2 <> 0 Then
                            .Item("17").Total = .Item("17").Cap2
                        Else
                            WELDETECHE_DOBLES = HEXTRAS.FestivoAnteriores
                            FESTIVO_WELDETEC = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, WELDETECHE_DOBLES, HE_DOBLES(1), RANGO_EXEPTO, mCONCEPTOS.Item("17").Exento_UMA)
                            PRIMERAS_DOBLES = FESTIVO_WELDETEC(0)
                            PRIMAS_EXEN = FESTIVO_WELDETEC(1)
                            WELDETEC_EXEN = FESTIVO_WELDETEC(2)
                            ' The second call uses the first call's total as MontoAnterior, and
                            ' its result is what gets accumulated for "17".
                            FESTIVO_WELDETEC = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, WELDETECHE_DOBLES, PRIMERAS_DOBLES, RANGO_EXEPTO, mCONCEPTOS.Item("17").Exento_UMA)
                            .Item("17").Cap1 += WELDETECHE_DOBLES
                            .Item("17").Total += FESTIVO_WELDETEC(0)
                            .Item("EX17").Total += FESTIVO_WELDETEC(1)
                        End If
                        WELDETECHE_DOBLES = HEXTRAS.DescansoAnteriores
                        VARH = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, WELDETECHE_DOBLES, HE_DOBLES(1) + FESTIVO_WELDETEC(1), RANGO_EXEPTO, mCONCEPTOS.Item("18").Exento_UMA)
                        PRIMERAS_DOBLES = VARH(0)
                        PRIMAS_EXEN = VARH(1)
                        WELDETEC_EXEN = VARH(2)
                        ' As with the hours and holidays, only the second SUB_DESCANSO_ result is
                        ' added to "18" and EX18.
                        VARH = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, WELDETECHE_DOBLES, PRIMERAS_DOBLES, RANGO_EXEPTO, mCONCEPTOS.Item("18").Exento_UMA)
                        .Item("18").Cap1 += WELDETECHE_DOBLES
                        .Item("18").Total += VARH(0)
                        .Item("EX18").Total += VARH(1)
                    End If
                Next
            End With
        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    '-----------HORAS EXTRAS TRIPLES ---------
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal Horas As Double) As Double()
        ' Returns a four-element array with an hourly rate of SueldoDiario/8 at triple rate. Index
        ' 0 is the total, index 2 repeats it as taxed, and index 1 (exempt) stays 0. Example:
        ' salary 400 and 2 hours give 50 times 3 times 2, which is 300. Zero or negative hours
        ' return all zeros. An exception returns Nothing, and the caller's indexing then throws
        ' inside its own handler.
        SUB_HORAS_EXTRAS_TRIPLES_01_ = Nothing
        Dim mTT As CLS_TRABAJADORc
        Dim HETRIPLES(3) As Double
        Try
            mTT = mTRABAJADOR
            If Horas > 0 Then
                HETRIPLES(0) = ((mTT.SueldoDiario / 8) * 3) * Horas
                'GRAVADO
                HETRIPLES(2) = HETRIPLES(0)
                HETRIPLES(2) = HETRIPLES(0)
            End If
            SUB_HORAS_EXTRAS_TRIPLES_01_ = HETRIPLES
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
    '-----------HORAS EXTRAS DOBLES---------
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                              ByVal Horas As Double,
                                              ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal ExentoUMA As Boolean) As Double()
        ' Index 0 is (SueldoDiario/8) times 2 times Horas. The exempt cap is UMA_Diario or
        ' SalarioMinimoDf times 5 times nExentos. Example: salary 400, 9 hours and a minimum of
        ' 250 give a total of 900 and a cap of 1250; half is 450, within the cap, so 450 is exempt
        ' and 450 taxed. At salary 1200 the total is 2700, half is 1350, so 1250 is exempt and
        ' 1450 taxed.
        SUB_HORAS_EXTRAS_DOBLES_P_ = Nothing
        Dim mTT As CLS_TRABAJADORc
        Dim HEDOBLES(3) As Double
        Dim EXENTODOBLES As Double
        Try
            mTT = mTRABAJADOR
            If Horas > 0 Then

                EXENTODOBLES = (IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5) * nExentos
                'TOTAL
                HEDOBLES(0) = ((mTT.SueldoDiario / 8) * 2) * Horas

                ''EXENTO----------------------------------------------------------------------------
                ''SI EL SUELDO DIARIO ES MENOR O IGUAL AL SALARIO MINIMO ENTONCES SE PAGA TODO EXENTO
                If mTT.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    ' At or below the minimum salary, the whole amount is exempt and index 2 stays
                    ' 0. Callers derive taxed as index 0 minus index 1, which gives 0 in this
                    ' case.
                    HEDOBLES(1) = HEDOBLES(0)

                ElseIf (HEDOBLES(0) / 2) <= EXENTODOBLES Then
                    HEDOBLES(1) = HEDOBLES(0) / 2
                    HEDOBLES(2) = HEDOBLES(0) / 2
                Else
                    HEDOBLES(1) = EXENTODOBLES
                    HEDOBLES(2) = HEDOBLES(0) - EXENTODOBLES
                End If
            End If


            SUB_HORAS_EXTRAS_DOBLES_P_ = HEDOBLES
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same split as the double hours, applied to whole days at twice the daily salary. Example: 1
    ''' day at 400 gives 800; half is 400, within a cap of 1250, so 400 is exempt and 400 taxed.
    ''' Zero days return all zeros.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal ExentoUMA As Boolean) As Double()
        SUB_DESCANSO_ = Nothing
        Dim mTT As CLS_TRABAJADORc
        Dim HEDOBLES(3) As Double
        Dim EXENTODOBLES As Double
        Try
            mTT = mTRABAJADOR
            If Dias > 0 Then

                EXENTODOBLES = (IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5) * nExentos
                'TOTAL
                HEDOBLES(0) = mTT.SueldoDiario * 2 * Dias

                ''EXENTO----------------------------------------------------------------------------
                ''SI EL SUELDO DIARIO ES MENOR O IGUAL AL SALARIO MINIMO ENTONCES SE PAGA TODO EXENTO
                If mTT.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    HEDOBLES(1) = HEDOBLES(0)

                ElseIf (HEDOBLES(0) / 2) <= EXENTODOBLES Then
                    HEDOBLES(1) = HEDOBLES(0) / 2
                    HEDOBLES(2) = HEDOBLES(0) / 2
                Else
                    HEDOBLES(1) = EXENTODOBLES
                    HEDOBLES(2) = HEDOBLES(0) - EXENTODOBLES
                End If
            End If
            SUB_DESCANSO_ = HEDOBLES
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rule as SUB_DESCANSO_, except that the incoming nExentos is replaced by the day count
    ''' rounded up, so the cap grows with each started day.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal ExentoUMA As Boolean) As Double()
        SUB_FESTIVO_ = Nothing
        Dim mTT As CLS_TRABAJADORc
        Dim HEDOBLES(3) As Double

        Dim EXENTODOBLES As Double
        Try
            mTT = mTRABAJADOR
            If Dias > 0 Then
                Dim VUMA As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' Rounds fractional days up. Example: 2.5 days give 3, so the cap is the base
                ' times 5 times 3, and 2 days stay 2.
                nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                EXENTODOBLES = (VUMA * 5) * nExentos

                HEDOBLES(0) = mTT.SueldoDiario * 2 * Dias

                ''EXENTO----------------------------------------------------------------------------
                ''SI EL SUELDO DIARIO ES MENOR O IGUAL AL SALARIO MINIMO ENTONCES SE PAGA TODO EXENTO
                If mTT.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    HEDOBLES(1) = HEDOBLES(0)

                ElseIf (HEDOBLES(0) / 2) <= EXENTODOBLES Then
                    HEDOBLES(1) = HEDOBLES(0) / 2
                    HEDOBLES(2) = HEDOBLES(0) / 2
                Else
                    HEDOBLES(1) = EXENTODOBLES
                    HEDOBLES(2) = HEDOBLES(0) - EXENTODOBLES
                End If
            End If
            SUB_FESTIVO_ = HEDOBLES
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The first nonzero of Cap1, Cap2 and Cap3 becomes the amount, regardless of Capturado. With
    ''' all three at zero, the prior Total is kept and added to PGR1 again.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'CONCEPTO DE PERCEPCION
                If .Item("12").Cap1 <> 0 Then
                    .Item("12").Total = .Item("12").Cap1
                ElseIf .Item("12").Cap2 <> 0 Then
                    .Item("12").Total = .Item("12").Cap2
                ElseIf .Item("12").Cap3 <> 0 Then
                    .Item("12").Total = .Item("12").Cap3
                End If
                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

End Class
