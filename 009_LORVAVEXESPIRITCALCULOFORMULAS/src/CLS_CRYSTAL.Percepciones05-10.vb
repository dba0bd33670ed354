' Fills payroll perception concepts for one worker and period by reading and writing entries of
' the shared concept collection, keyed by codes such as "05", "10" or "PGR1". Each public routine
' sets a concept's Total, adds it to a running group total ("PGR1" or "PGR2") and splits it into
' Exento and Gravado, so group totals grow with every call and depend on the order of calls. The
' overtime routine first merges time-extra records per week. It then prices double hours, triple
' hours, worked rest and holiday days and fixed hours for each week through private helpers that
' return a small array of amounts. Those pricings share a weekly exempt ceiling, carried between
' helper calls as AcumEx and Topetotal, and every error is shown in a message box instead of being
' raised.
#Region "IMPORTS"

Imports LORVAVEX.ESPIRIT.INTERFACES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.CATALOGOS
Imports ConsoftLogic


#End Region

Partial Public Class CLS_CRYSTAL
    Implements I_FORMULARIO

#Region "P_05_DIAS_PENDIENTES"

    ''' <summary>
    ''' Sets pending days ("DPEND") and their pay ("05"). A captured, nonzero Cap1 is taken as the
    ''' day count. Otherwise days are derived only for a worker whose last movement was A or R
    ''' inside the previous period and whose PercPeriodoAnt is 0. Pay is days times SueldoDiario and
    ''' is fully taxable.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                ' Reset so a stale day count never carries over; "05" itself is not reset, so when
                ' no branch below assigns it, its existing Total is what flows into PGR1.
                .Item("DPEND").Total = 0

                If .Item("DPEND").Capturado Then
                    ' A captured zero assigns nothing: the automatic branch is skipped and DPEND
                    ' stays 0.
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else

                    ' VB And/Or do not short-circuit, so every operand is evaluated. Payroll type
                    ' "6" is excluded, and the movement date must lie within the previous period's
                    ' start and end dates, both inclusive.
                    If mPERIODO.TipoNomina.ToString().Trim() <> "6" _
                    And mTRABAJADOR.PercPeriodoAnt = 0 _
                    And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") _
                    And mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt _
                    And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then

                        ' DayOfYear counts calendar days between the dates, e.g. a last movement
                        ' on the 3rd and a period start on the 10th give 7; a movement after the
                        ' start gives a negative count, clamped to 0 below.
                        .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)

                        If .Item("DPEND").Total < 0 Then
                            .Item("DPEND").Total = 0
                        End If

                        .Item("05").Cap1 = .Item("DPEND").Total
                        ' Example: 7 days at a SueldoDiario of 200 give a "05" Total of 1400.
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario

                    End If


                End If

                ' Added to PGR1 on every call, so calling this twice in one run counts "05" twice.
                .Item("PGR1").Total += .Item("05").Total
                ' No part is exempt, so Gravado always equals Total.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try

    End Function

#End Region

#Region "P_06_REMBOLSO_INFONAVIT"

    ''' <summary>
    ''' Takes a captured Cap1 for concept "06" as its Total; when not captured, whatever Total "06"
    ''' already holds is kept and is still added to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("06").Capturado Then
                    .Item("06").Total = .Item("06").Cap1
                End If

                .Item("PGR1").Total += .Item("06").Total
                .Item("06").Exento = 0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_07_NivelacionPuesto_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region "P_07_COMPENSACION_RET"

    ''' <summary>
    ''' Same pattern as concept "06", applied to concept "07": captured Cap1 becomes Total, which is
    ''' added to PGR1 and left fully taxable.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1
                End If

                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function

#End Region

#Region "P_08_COMPENSACION_EXT"

    ''' <summary>
    ''' Same pattern as concept "06", applied to concept "08".
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("08").Capturado Then
                    .Item("08").Total = .Item("08").Cap1
                End If

                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try

    End Function

#End Region

#Region "P_08A_COMPENSACION_CCT"

    ''' <summary>
    ''' Computes concept "08A" either from a captured amount or from a multiple of the zone minimum
    ''' wage less concept "31", and adds it to PGR2 rather than PGR1.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                .Item("08A").Total = 0
                ' LoadKardexBasico runs before the company, category and type fields below are
                ' read, on every call, whether or not the concept was captured.
                oTRABAJADOR.LoadKardexBasico()
                If .Item("08A").Capturado Then

                    ' A captured amount is honoured only for companies "004" and "002"; for any
                    ' other company the Total stays at the 0 set above.
                    If oTRABAJADOR.ClaveCompania.Trim = "004" Or oTRABAJADOR.ClaveCompania.Trim = "002" Then
                        .Item("08A").Total = .Item("08A").Cap1
                    End If
                Else
                    ' The automatic case needs company "001", CategoriaFactor "S", a type other
                    ' than "SMA" and an active worker.
                    If oTRABAJADOR.ClaveCompania.Trim = "001" And oTRABAJADOR.CategoriaFactor.Trim = "S" And oTRABAJADOR.TipoTrabajador.Trim <> "SMA" And oTRABAJADOR.Activo = True Then
                        ' Example: a SalarioMinimoZona of 250 gives 4000, and with concept "31" at
                        ' 3500 the Total becomes 500; if "31" exceeds the product, the result is
                        ' negative and is not clamped.
                        Dim Temporal As Double = gPARAMS02.SalarioMinimoZona * 16
                        ' Concept "31" must already be computed for this worker when this runs; a
                        ' zero "31" leaves "08A" at 0.
                        If .Item("31").Total <> 0 Then
                            .Item("08A").Total = Temporal - .Item("31").Total
                        End If
                    End If
                End If

                .Item("PGR2").Total += .Item("08A").Total
                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Prices overtime, worked rest days and holidays from the time-extra records. Hours go into
    ''' Cap1 and amounts into concepts "10", "11", "17", "18" and "10C"; exempt shares go into
    ''' "EX10", "EX17" and "EX18" and finally "EXEN". A null record collection makes the whole
    ''' routine do nothing.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        If mCONCEPTOSHrs IsNot Nothing Then
            Try
                Dim oPERIODO As CLS_PERIODO = mPERIODO
                Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

                Dim detalleHE As CLS_TIEMPoEXTRA
                Dim CONCEPTO_HrsExtra As CLS_TIEMPoEXTRA

                ' Only these three Totals are reset; every Cap1, the Exento of "10", "17", "18"
                ' and "10C", and the Totals of "17", "18", "10C", "EX17" and "EX18" keep earlier
                ' values and are added to below.
                oCONCEPTOS.Item("10").Total = 0
                oCONCEPTOS.Item("EX10").Total = 0
                oCONCEPTOS.Item("11").Total = 0
                Dim exentos As Double()
                Dim AcumEx As Double = 0
                Dim _coll As New CLS_TIEMPoEXTRA_COLLECTION
                ' Item counts the raw records and is later passed to the helpers as Topesem.
                Dim Item As Integer = 0
                Dim Semana As Integer
                Dim TopeHorasSem As Integer
                Dim Topesem As Double
                ' First pass: merges records into one CLS_TIEMPoEXTRA per week, keyed by the week
                ' number as a string. Grouping relies on records of the same week arriving
                ' consecutively, since only the previous record's week is compared.
                For Each CONCEPTO_HrsExtra In mCONCEPTOSHrs

                    Item += 1

                    ' Semana starts at 0, so the first record opens a new week unless its own week
                    ' is 0.
                    If CONCEPTO_HrsExtra.Semana <> Semana Then
                        detalleHE = New CLS_TIEMPoEXTRA With {
                       .ClaveConcepto = CONCEPTO_HrsExtra.Semana.ToString
                       }
                    Else
                        detalleHE = _coll(CONCEPTO_HrsExtra.Semana.ToString)
                    End If

                    With detalleHE
                        .DescansoActuales += CONCEPTO_HrsExtra.DescansoActuales
                        .DescansoAnteriores += CONCEPTO_HrsExtra.DescansoAnteriores
                        .DescansoTotal += CONCEPTO_HrsExtra.DescansoTotal
                        .FestivoActual += CONCEPTO_HrsExtra.FestivoActual
                        .FestivoAnteriores += CONCEPTO_HrsExtra.FestivoAnteriores
                        .FestivoTotal += CONCEPTO_HrsExtra.FestivoTotal
                        .HorasExtraActuales += CONCEPTO_HrsExtra.HorasExtraActuales
                        .HorasExtraAnteriores += CONCEPTO_HrsExtra.HorasExtraAnteriores
                        .HorasExtraTotales += CONCEPTO_HrsExtra.HorasExtraTotales
                        .HorasExtra_fijas += CONCEPTO_HrsExtra.HorasExtra_fijas
                        .ClavePeriodo = CONCEPTO_HrsExtra.ClavePeriodo
                        .Semana = CONCEPTO_HrsExtra.Semana
                        ' A merged week is truncated if any of its records is.
                        .IsSemanaTrunca = .IsSemanaTrunca Or CONCEPTO_HrsExtra.IsSemanaTrunca
                        ' Added only when first created; later records of the same week update
                        ' that object through the lookup above.
                        If CONCEPTO_HrsExtra.Semana <> Semana Then _coll.Add(detalleHE)
                    End With
                    Semana = CONCEPTO_HrsExtra.Semana
                Next

                ' Reset so the second pass treats the first week as new and clears AcumEx.
                Semana = 0

                Dim SalarioMinimo As Double = GetSalarioMinimo_(oTRABAJADOR, oPERIODO)
                Dim DiasExentos As Integer
                Dim Topetotal As Double
                For Each CONCEPTO_HrsExtra In _coll

                    ' Categories beginning with "Q" get a 10-day ceiling and 18 double hours,
                    ' others 5 days and 9 hours. Topetotal is rebuilt for each week, e.g. a
                    ' minimum of 250 gives 1250 for a non-"Q" period.
                    DiasExentos = IIf(Mid(oPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                    Topetotal = SalarioMinimo * DiasExentos

                    ' AcumEx, the exempt amount already granted this week, restarts when the week
                    ' changes; Semana is updated only for non-truncated weeks.
                    If CONCEPTO_HrsExtra.Semana <> Semana Then
                        AcumEx = 0
                    End If

                    ' Topesem is the raw record count from the first pass, not a per-week value.
                    Topesem = Item
                    TopeHorasSem = IIf(Mid(oPERIODO.Categoria, 1, 1) = "Q", 18, 9)

                    With CONCEPTO_HrsExtra

                        ' Hours up to the weekly cap are doubles and the rest are triples, e.g. 12
                        ' actual hours with a cap of 9 give 9 double and 3 triple hours.
                        .HorasExtraDobles += IIf(CONCEPTO_HrsExtra.HorasExtraActuales >= TopeHorasSem, TopeHorasSem, CONCEPTO_HrsExtra.HorasExtraActuales)
                        .HorasExtraTriples += IIf(CONCEPTO_HrsExtra.HorasExtraActuales >= TopeHorasSem, CONCEPTO_HrsExtra.HorasExtraActuales - TopeHorasSem, 0)

                        ' Truncated weeks get their double/triple split but are not priced or
                        ' added to any concept.
                        If Not CONCEPTO_HrsExtra.IsSemanaTrunca Then

                            'horas extras 2 veces la normal ---------------------------
                            exentos = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, CONCEPTO_HrsExtra.HorasExtraDobles, 0, Topesem, AcumEx)

                            oCONCEPTOS.Item("10").Cap1 += CONCEPTO_HrsExtra.HorasExtraDobles
                            oCONCEPTOS.Item("10").Total += exentos(0)
                            ' The helper returns exentos(3) as a running total that already
                            ' includes the AcumEx passed in.
                            AcumEx += exentos(3)

                            Dim Total10 As Double = exentos(1)

                            ' When the helper's exempt amount reaches the remaining ceiling, only
                            ' the ceiling is exempted, it is used up, and no taxable share goes to
                            ' PGR1 in this branch. Otherwise the whole exempt amount counts, the
                            ' taxable share exentos(2) goes to PGR1, and Topetotal shrinks by the
                            ' exempt amount, floored at 0.
                            If Total10 >= Topetotal Then
                                oCONCEPTOS.Item("EX10").Total += Topetotal
                                oCONCEPTOS.Item("10").Exento += Topetotal
                                oCONCEPTOS.Item("10").Gravado = oCONCEPTOS.Item("10").Total - oCONCEPTOS.Item("10").Exento
                                Topetotal = 0
                            Else
                                oCONCEPTOS.Item("EX10").Total += exentos(1)
                                oCONCEPTOS.Item("PGR1").Total += exentos(2)
                                oCONCEPTOS.Item("10").Exento += exentos(1)
                                oCONCEPTOS.Item("10").Gravado = oCONCEPTOS.Item("10").Total - oCONCEPTOS.Item("10").Exento

                                ' Example: a ceiling of 1250 and 450 exempt leave 800 for the
                                ' holiday, rest-day and fixed-hour amounts priced next.
                                Topetotal -= exentos(1)
                                Topetotal = IIf(Topetotal <= 0, 0, Topetotal)
                            End If

                            'Horas extras 3 veces la normal ---------------------
                            exentos = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, CONCEPTO_HrsExtra.HorasExtraTriples)
                            oCONCEPTOS.Item("11").Cap1 += CONCEPTO_HrsExtra.HorasExtraTriples
                            oCONCEPTOS.Item("11").Total += exentos(0)
                            oCONCEPTOS.Item("PGR1").Total += exentos(2)
                            ' Triple hours are never exempt: the full amount goes to PGR1 and
                            ' Exento is overwritten with 0.
                            oCONCEPTOS.Item("11").Exento = 0
                            oCONCEPTOS.Item("11").Gravado = oCONCEPTOS.Item("11").Total - oCONCEPTOS.Item("11").Exento

                            'dias de descanso laborados --> 2 veces la normal ------------------------------------------------
                            exentos = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, CONCEPTO_HrsExtra.FestivoActual, 0, Topesem, AcumEx)

                            oCONCEPTOS.Item("17").Cap1 += CONCEPTO_HrsExtra.FestivoActual
                            oCONCEPTOS.Item("17").Total += exentos(0)
                            ' Math.Max keeps the larger running total rather than adding, since
                            ' the helper's exentos(3) already includes the AcumEx it was given.
                            AcumEx = Math.Max(AcumEx, exentos(3))

                            Dim Total17 As Double = exentos(1)

                            If Total17 >= Topetotal Then
                                oCONCEPTOS.Item("EX17").Total += Topetotal
                                oCONCEPTOS.Item("17").Exento += Topetotal
                                oCONCEPTOS.Item("17").Gravado = oCONCEPTOS.Item("17").Total - oCONCEPTOS.Item("17").Exento
                                Topetotal = 0
                            Else
                                oCONCEPTOS.Item("EX17").Total += exentos(1)
                                oCONCEPTOS.Item("PGR1").Total += exentos(2)
                                oCONCEPTOS.Item("17").Exento += exentos(1)
                                oCONCEPTOS.Item("17").Gravado = oCONCEPTOS.Item("17").Total - oCONCEPTOS.Item("17").Exento

                                Topetotal -= exentos(1)
                                Topetotal = IIf(Topetotal <= 0, 0, Topetotal)
                            End If


                            'dias de descanso - prima dominical (33% aguinaldo) -------------------------------------------------
                            exentos = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, CONCEPTO_HrsExtra.DescansoActuales, 0, Topesem, AcumEx)
                            ' Rest days pass Topesem, the raw record count, as nExentos, which
                            ' multiplies the helper's own ceiling.
                            oCONCEPTOS.Item("18").Cap1 += CONCEPTO_HrsExtra.DescansoActuales
                            oCONCEPTOS.Item("18").Total += exentos(0)
                            AcumEx = Math.Max(AcumEx, exentos(3))

                            Dim Total18 As Double = exentos(1)

                            If Total18 >= Topetotal Then
                                oCONCEPTOS.Item("EX18").Total += Topetotal
                                oCONCEPTOS.Item("18").Exento += Topetotal
                                oCONCEPTOS.Item("18").Gravado = oCONCEPTOS.Item("18").Total - oCONCEPTOS.Item("18").Exento
                                Topetotal = 0
                            Else
                                oCONCEPTOS.Item("EX18").Total += exentos(1)
                                oCONCEPTOS.Item("PGR1").Total += exentos(2)
                                oCONCEPTOS.Item("18").Exento += exentos(1)
                                oCONCEPTOS.Item("18").Gravado = oCONCEPTOS.Item("18").Total - oCONCEPTOS.Item("18").Exento

                                Topetotal -= exentos(1)
                                Topetotal = IIf(Topetotal <= 0, 0, Topetotal)
                            End If

                            'Horas Extras dobles FIJAS para confianza
                            exentos = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, CONCEPTO_HrsExtra.HorasExtra_fijas, 0, Topesem, AcumEx, oCONCEPTOS.Item("10C").Exento_UMA)

                            ' The UMA flag on concept "10C" decides whether the helper's ceiling
                            ' uses UMA_Diario or SalarioMinimoDf; exempt fixed hours are counted
                            ' in EX10.
                            oCONCEPTOS.Item("10C").Cap1 += CONCEPTO_HrsExtra.HorasExtra_fijas
                            oCONCEPTOS.Item("10C").Total += exentos(0)
                            AcumEx += exentos(1)

                            ' Three cases. The exempt amount fills a positive remaining ceiling,
                            ' or it fits inside it. Otherwise, when the ceiling is already 0 or
                            ' nothing is exempt and "10C" is nonzero, Gravado is recomputed with
                            ' Exento unchanged and the ceiling is set to 0. None of these adds to
                            ' PGR1.
                            If exentos(1) >= Topetotal And Topetotal > 0 Then
                                oCONCEPTOS.Item("EX10").Total += Topetotal
                                oCONCEPTOS.Item("10C").Exento += Topetotal
                                oCONCEPTOS.Item("10C").Gravado = oCONCEPTOS.Item("10C").Total - oCONCEPTOS.Item("10C").Exento
                                Topetotal = 0

                            ElseIf exentos(1) > 0 And Topetotal > 0 And exentos(1) < Topetotal Then
                                oCONCEPTOS.Item("EX10").Total += exentos(1)
                                oCONCEPTOS.Item("10C").Exento += exentos(1)
                                oCONCEPTOS.Item("10C").Gravado = oCONCEPTOS.Item("10C").Total - oCONCEPTOS.Item("10C").Exento

                                Topetotal -= exentos(1)
                                Topetotal = IIf(Topetotal <= 0, 0, Topetotal)

                            ElseIf oCONCEPTOS.Item("10C").Total <> 0 And exentos(1) >= 0 Then
                                oCONCEPTOS.Item("EX10").Total += 0
                                oCONCEPTOS.Item("10C").Exento += 0
                                oCONCEPTOS.Item("10C").Gravado = oCONCEPTOS.Item("10C").Total - oCONCEPTOS.Item("10C").Exento
                                Topetotal = 0

                            End If

                            Semana = CONCEPTO_HrsExtra.Semana
                        End If

                    End With

                Next

                ' EXEN is only added to here and never reset, and EX17 and EX18 still include any
                ' Totals they held before this routine ran.
                oCONCEPTOS.Item("EXEN").Total += oCONCEPTOS.Item("EX10").Total
                oCONCEPTOS.Item("EXEN").Total += oCONCEPTOS.Item("EX17").Total
                oCONCEPTOS.Item("EXEN").Total += oCONCEPTOS.Item("EX18").Total

            Catch ex As Exception
                MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
            End Try
        End If
    End Function

#Region "CALCULO HORAS EXTRAS"


    'exentos (0)MontoCalculadoOriginal,(1)MontoExento, (2)Porcrembolso 
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal Horas As Double) As Double()
        Try
            Dim iTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            ' Four slots, 0 to 3; only 0 and 2 are filled, so exentos(1) is always 0 and nothing
            ' is exempt. Zero or negative hours return all zeros.
            Dim Exentos(3) As Double

            If Horas > 0 Then

                ' Triple rate on an 8-hour day: a SueldoDiario of 400 and 3 hours give 50 × 3 × 3
                ' = 450.
                Exentos(0) = ((iTrabajador.SueldoDiario / 8) * 3) * Horas
                Exentos(2) = Exentos(0)
                Exentos(2) = Exentos(0)
            End If

            Return Exentos

        Catch ex As Exception
            ' After the message the function returns Nothing, so the caller's indexing of the
            ' result fails and lands in the caller's own handler.
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try

    End Function

    'exentos (0)MontoCalculadoOriginal,(1)MontoExento, (2)Porcrembolso 
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal Horas As Double,
                                             ByVal MontoAnterior As Double,
                                             ByVal nExentos As Integer,
                                             ByVal AcumEx As Double) As Double()
        Try

            Dim iTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim iPeriodo As CLS_PERIODO = mPERIODO
            ' Five slots; index 3 carries the running weekly exempt total back to the caller, and
            ' index 4 stays 0.
            Dim Exentos(4) As Double
            Dim SalarioMinimo As Double
            Dim TopeHoras As Double

            If Horas > 0 Then
                SalarioMinimo = GetSalarioMinimo_(iTrabajador, iPeriodo)

                ' Same ceiling as the caller's Topetotal: 10 or 5 minimum daily wages, depending
                ' on a "Q" category.
                Dim DiasExentos As Double = IIf(Mid(iPeriodo.Categoria, 1, 1) = "Q", 10, 5)
                TopeHoras = SalarioMinimo * DiasExentos

                ' Double rate on an 8-hour day: 400 daily and 9 hours give 900.
                Exentos(0) = ((iTrabajador.SueldoDiario / 8) * 2) * Horas

                ' At or below the minimum wage the whole amount is exempt, and exentos(2) stays 0.
                If iTrabajador.SueldoDiario <= SalarioMinimo Then
                    Exentos(1) = Exentos(0)
                    Exentos(3) = Exentos(0)
                Else

                    ' Above it, half is exempt up to the ceiling: with a 1250 ceiling, 900 gives
                    ' 450 exempt and 450 taxable, while 3000 halves to 1500, so 1250 is exempt and
                    ' 1750 taxable.
                    If Exentos(0) / 2 <= TopeHoras Then
                        Exentos(1) = Exentos(0) / 2
                        Exentos(2) = Exentos(0) / 2
                        Exentos(3) = Exentos(0) / 2
                    Else
                        Exentos(1) = TopeHoras
                        Exentos(2) = Exentos(0) - TopeHoras
                        Exentos(3) = TopeHoras
                    End If

                End If

                ' The week's earlier exempt amount then limits this one: with AcumEx 1000 and 450
                ' new against 1250, only 250 is exempt and exentos(3) becomes 1250. exentos(2) is
                ' not adjusted here.
                If AcumEx + Exentos(3) > TopeHoras Then
                    Exentos(1) = TopeHoras - AcumEx
                    If Exentos(1) < 0 Then Exentos(1) = 0
                    Exentos(3) = TopeHoras
                Else
                    Exentos(3) = AcumEx + Exentos(3)
                End If

            End If

            Return Exentos

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function


    'exentos (0)MontoCalculadoOriginal,(1)MontoExento, (2)Porcrembolso 
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal Horas As Double,
                                             ByVal MontoAnterior As Double,
                                             ByVal nExentos As Integer,
                                             ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim iTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Exentos(4) As Double
            Dim TopeHoras As Double

            If Horas > 0 Then

                ' The ceiling is five times either UMA_Diario or SalarioMinimoDf, chosen by the
                ' flag; CDbl converts the Object that IIf returns.
                TopeHoras = (CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5)

                ' Fixed hours use a 7-hour divisor: 350 daily and 7 hours give 50 × 2 × 7 = 700.
                Exentos(0) = ((iTrabajador.SueldoDiario / 7) * 2) * Horas

                ' The all-exempt test compares with SalarioMinimoDf even when the ceiling is
                ' UMA-based. No AcumEx limit is applied here, so exentos(3) is this call's exempt
                ' amount only.
                If iTrabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Exentos(1) = Exentos(0)
                    Exentos(3) = Exentos(0)
                Else

                    If Exentos(0) / 2 <= TopeHoras Then
                        Exentos(1) = Exentos(0) / 2
                        Exentos(2) = Exentos(0) / 2
                        Exentos(3) = Exentos(0) / 2
                    Else
                        Exentos(1) = TopeHoras
                        Exentos(2) = Exentos(0) - TopeHoras
                        Exentos(3) = TopeHoras
                    End If

                End If

            End If

            Return Exentos

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function

    'exentos (0)MontoCalculadoOriginal,(1)MontoExento, (2)Porcrembolso 
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal Dias As Double,
                                             ByVal MontoAnterior As Double,
                                             ByVal nExentos As Double,
                                             ByVal AcumEx As Double) As Double()
        Try
            Dim iTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim iPeriodo As CLS_PERIODO = mPERIODO
            Dim Exentos(4) As Double
            Dim SalarioMinimo As Double
            Dim TopeDescanso As Double

            If Dias > 0 Then

                SalarioMinimo = GetSalarioMinimo_(iTrabajador, iPeriodo)
                ' nExentos multiplies the ceiling; the caller passes its raw record count, so a
                ' minimum of 250 and 4 records give 5000.
                TopeDescanso = (SalarioMinimo * 5) * nExentos

                ' Each rest day pays double the full daily wage: 400 daily and 1 day give 800, of
                ' which 400 is exempt when the wage is above the minimum.
                Exentos(0) = (iTrabajador.SueldoDiario * 2) * Dias

                If iTrabajador.SueldoDiario <= SalarioMinimo Then
                    Exentos(1) = Exentos(0)
                    Exentos(3) = Exentos(0)
                Else

                    If Exentos(0) / 2 <= TopeDescanso Then
                        Exentos(1) = Exentos(0) / 2
                        Exentos(2) = Exentos(0) / 2

                        Exentos(3) = Exentos(0) / 2
                    Else
                        Exentos(1) = TopeDescanso
                        Exentos(2) = Exentos(0) - TopeDescanso

                        Exentos(3) = TopeDescanso
                    End If

                End If

                ' Same weekly limit as the double-hours helper, but measured against this helper's
                ' own ceiling rather than the caller's Topetotal.
                If AcumEx + Exentos(3) > TopeDescanso Then
                    Exentos(1) = TopeDescanso - AcumEx
                    If Exentos(1) < 0 Then Exentos(1) = 0
                    Exentos(3) = TopeDescanso
                Else
                    Exentos(3) = AcumEx + Exentos(3)
                End If

            End If

            Return Exentos

        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    'exentos (0)MontoCalculadoOriginal,(1)MontoExento, (2)Porcrembolso 
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal Dias As Double,
                                             ByVal MontoAnterior As Double,
                                             ByVal nExentos As Double,
                                             ByVal AcumEx As Double) As Double()
        Dim Exentos(4) As Double
        Dim SalarioMinimo, TopeDescanso As Double

        Try
            Dim iTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim iPeriodo As CLS_PERIODO = mPERIODO


            If Dias > 0 Then

                SalarioMinimo = GetSalarioMinimo_(iTrabajador, iPeriodo)

                ' Rounds the day count up for the ceiling, replacing the nExentos argument: 1.5
                ' days count as 2 and 2 days as 2; Dias reaches Decimal.Truncate through an
                ' implicit Double-to-Decimal conversion.
                nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                ' Example: a minimum of 250 and 2 counted days give a ceiling of 2500; 1.5 days at
                ' 400 pay 1200, of which 600 is exempt.
                TopeDescanso = (SalarioMinimo * 5) * nExentos

                Exentos(0) = (iTrabajador.SueldoDiario * 2) * Dias

                If iTrabajador.SueldoDiario <= SalarioMinimo Then
                    Exentos(1) = Exentos(0)
                    Exentos(3) = Exentos(0)
                Else

                    If Exentos(0) / 2 <= TopeDescanso Then
                        Exentos(1) = Exentos(0) / 2
                        Exentos(2) = Exentos(0) / 2

                        Exentos(3) = Exentos(0) / 2

                    Else

                        Exentos(1) = TopeDescanso
                        Exentos(2) = Exentos(0) - TopeDescanso

                        Exentos(3) = TopeDescanso
                    End If

                End If

                ' Caps this amount against the week's accumulated exempt total and returns the new
                ' running total in exentos(3).
                If AcumEx + Exentos(3) > TopeDescanso Then

                    Exentos(1) = TopeDescanso - AcumEx
                    If Exentos(1) < 0 Then Exentos(1) = 0
                    Exentos(3) = TopeDescanso

                Else : Exentos(3) = AcumEx + Exentos(3)

                End If

            End If

            Return Exentos

        Catch ex As Exception
            ' Returns Nothing after the message, and the caller's indexing then fails into its own
            ' handler.
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

#End Region


End Class
