' Computes a worker's payroll perception concepts "10A" through "19" on a concept collection keyed
' by concept code. Each method sets one item's Total from its captured values (Cap1, Cap2, Cap3)
' or from the worker's SueldoDiario. It then splits that Total into Exento and Gravado. Many
' methods also add the Total into the shared "PGR1" item, and several write exempt amounts into
' "EX.." items. Exemption caps use gPARAMS02.UMA_Diario or gPARAMS02.SalarioMinimoDf, picked per
' concept, and p_10C reads the Exento already set on items "10", "17" and "18", so those must run
' before it. Any exception is shown in a MessageBox, and writes made before it stay in the
' collection.
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_CALCULOS
Imports System.String
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_CRYSTAL_SFO_504
    Implements I_FORMULARIO

    ''' <summary>
    ''' Prices work on rest days at double the daily salary and splits it into exempt and taxed
    ''' parts against a cap of base × 5 × nExentos. It returns a fresh array instead of writing to
    ''' the concept collection, so the caller stores the results. Dias of zero or less returns an
    ''' all-zero array. An exception returns Nothing after the message box.
    ''' </summary>
    Friend Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, _
                                ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try

            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            ' Indices 0 to 4: 0 holds the total, 1 the exempt amount for this call, 2 the taxed
            ' amount, and 3 the running exempt amount including AcumEx. Index 4 is never written
            ' here.
            Dim Totales() As Double = New Double(4) {}
            If Dias > 0 Then     'TRABAJO EN DIAS DE DESCANSO 
                ' The exemption cap uses UMA_Diario when ExentoUMA is set, otherwise
                ' SalarioMinimoDf. With a base of 100 and nExentos 1, the cap is 500.
                Dim Exento As Double = CType(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf), Double) * 5 * nExentos
                Totales(0) = T.SueldoDiario * 2 * Dias

                ' A worker at or below SalarioMinimoDf has the whole amount exempt and slot 2
                ' stays 0. Otherwise half the total is exempt, up to the cap. With SueldoDiario
                ' 300 and Dias 2, the total is 1200 and half is 600, which is above a cap of 500,
                ' so this gives 500 exempt and 700 taxed.
                If T.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Totales(1) = Totales(0) : Totales(3) = Totales(0)
                ElseIf Totales(0) / 2 <= Exento Then
                    Totales(1) = Totales(0) / 2 : Totales(2) = Totales(0) / 2 : Totales(3) = Totales(0) / 2
                Else
                    Totales(1) = Exento : Totales(2) = Totales(0) - Exento : Totales(3) = Exento
                End If
                ' Applies the cap across earlier exempt amounts passed in AcumEx. Continuing the
                ' example with AcumEx 200: 200 + 500 exceeds 500, so slot 1 becomes 300 and slot 3
                ' becomes 500. Slot 2 is left as computed above.
                If AcumEx + Totales(3) > Exento Then
                    Totales(1) = Exento - AcumEx
                    If Totales(1) < 0 Then Totales(1) = 0

                    Totales(3) = Exento
                Else
                    Totales(3) = AcumEx + Totales(3)
                End If
            End If
            Return Totales
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " + ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Same split as SUB_DESCANSO_, except that the incoming nExentos is ignored and replaced by
    ''' the number of days rounded up.
    ''' </summary>
    Friend Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, _
                                ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim Totales() As Double = New Double(4) {}
            If Dias > 0 Then     'TRABAJO EN DIAS DE DESCANSO 
                Dim nEX As Double = CType(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf), Double)
                ' Rounds Dias up to a whole count: 2.5 gives 2 plus 1, so 3; 2 stays 2. Each
                ' started day therefore adds a full 5 × base to the cap.
                nExentos = IIf((Dias - Fix(CDec(Dias))) > 0, Fix(CDec(Dias)) + 1, Fix(CDec(Dias)))
                Dim Exento As Double = nEX * 5 * nExentos

                Totales(0) = T.SueldoDiario * 2 * Dias

                If T.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Totales(1) = Totales(0) : Totales(3) = Totales(0)
                ElseIf Totales(0) / 2 <= Exento Then
                    Totales(1) = Totales(0) / 2 : Totales(2) = Totales(0) / 2 : Totales(3) = Totales(0) / 2
                Else
                    Totales(1) = Exento : Totales(2) = Totales(0) - Exento : Totales(3) = Exento
                End If
                If AcumEx + Totales(3) > Exento Then
                    Totales(1) = Exento - AcumEx
                    If Totales(1) < 0 Then Totales(1) = 0

                    Totales(3) = Exento
                Else
                    Totales(3) = AcumEx + Totales(3)
                End If
            End If
            Return Totales
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " + ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Captured Cap1 replaces Total. Without a capture, Total keeps whatever it already holds. The
    ''' whole amount is taxed.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If

                ' PGR1 is accumulated with +=, so each call adds this concept's Total again.
                .Item("PGR1").Total += .Item("10A").Total

                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices this concept as Cap1 × (SueldoDiario / 7) × 2. For example, Cap1 3 with SueldoDiario
    ''' 350 gives 3 × 50 × 2 = 300. The exempt part is limited to 5 × base, where the base follows
    ''' AplicaUma. Without a capture, nothing is written.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                Dim T As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("10C").Capturado Then
                    .Item("10C").Total = .Item("10C").Cap1 * (T.SueldoDiario / 7) * 2
                    .Item("10C").Exento = 0
                    .Item("10C").Gravado = 0
                    Dim Exento As Double = CType(IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf), Double)
                    Dim nExento As Double = Exento * 5
                    If .Item("10C").Total <> 0 Then
                        ' The worker's daily salary is compared against the single base, not the
                        ' ×5 cap. At or below it, the whole Total is exempt.
                        If T.SueldoDiario <= Exento Then
                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0
                        Else
                            If .Item("10C").Total / 2 <= nExento Then
                                .Item("10C").Exento = .Item("10C").Total / 2

                                .Item("10C").Gravado = .Item("10C").Total / 2
                            Else
                                .Item("10C").Exento = nExento
                                .Item("10C").Gravado = .Item("10C").Total - nExento
                            End If
                            ' Exento of items 10, 17 and 18 must already be set by their own
                            ' methods. When their sum exceeds the ×5 cap, the difference is
                            ' negative, so the clamp makes this item's Exento 0 and all of Total
                            ' taxed.
                            Dim EX_ As Double = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                            If EX_ > nExento Then
                                .Item("10C").Exento = nExento - EX_
                                If .Item("10C").Exento < 0 Then .Item("10C").Exento = 0
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                            End If
                        End If
                        ' Exempt amounts go to both EX10 and EXEN with +=. The Total is not added
                        ' to PGR1 here.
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
    ''' Captured Cap1 replaces Total, otherwise the existing Total is kept. The whole amount is
    ''' taxed and added to PGR1.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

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
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is reset to 0 first. Only company keys "001" to "005" get any further work. A captured
    ''' nonzero Cap1 is used as the amount. A capture with Cap3 = 1, or no capture at all, computes
    ''' the amount from the worker's extra data.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mPERIODO
                Dim T As CLS_TRABAJADORc = mTRABAJADOR
                Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim DiasC As Double = 0, DiasDev As Double = 0
                Dim UMA As Double = CType(IIf(mCONCEPTOS.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf), Double)
                Dim Dias As Double = .Dias
                Dim nTOTAL_13C As Double = 0
                Dim Min30UMAS As Double, DiasT As Double
                mCONCEPTOS.Item("13").Total = nTOTAL_13C

                If (T.ClaveCompania.Trim = "001") Or (T.ClaveCompania.Trim = "002") Or (T.ClaveCompania.Trim = "003") Or (T.ClaveCompania.Trim = "004") Or (T.ClaveCompania.Trim = "005") Then
                    Dim Calcula As Boolean = False
                    If mCONCEPTOS.Item("13").Capturado Then
                        ' Cap1 is tested as a Boolean, so any nonzero value takes this branch.
                        If mCONCEPTOS.Item("13").Cap1 Then
                            mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                            nTOTAL_13C = mCONCEPTOS.Item("13").Total
                        ElseIf mCONCEPTOS.Item("13").Cap3 = 1 Then
                            Calcula = True
                        Else
                            nTOTAL_13C = 0
                            mCONCEPTOS.Item("13").Total = nTOTAL_13C
                        End If
                    Else
                        Calcula = True
                    End If

                    If Calcula Then
                        ' Single quotes in the worker key are doubled so the DataTable filter
                        ' expression stays valid. Only the first matching row is read.
                        Dim row() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" + T.Clave.Trim.Replace("'", "''") + "'")
                        Dim COMP_EJECUTIVA As Boolean = False
                        ' A missing row or a DBNull COMP_EJECUTIVA both count as False. In that
                        ' case the amount stays 0 and only Exento and Gravado are set to 0 below.
                        If row.Length > 0 Then COMP_EJECUTIVA = CType(IIf(Not IsDBNull(row(0).Item("COMP_EJECUTIVA")), row(0).Item("COMP_EJECUTIVA"), False), Boolean)

                        If COMP_EJECUTIVA Then
                            ' The key is matched as a whole entry of the comma-separated list; an empty key
                            ' matches none. Leaving here skips the Exento and Gravado assignments below,
                            ' while Total is already zero.
                            If T.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Strings.Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & T.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                            If T.ClavePuesto.Trim <> "" AndAlso InStr("," & Strings.Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & T.ClavePuesto.Trim & ",") <> 0 Then Exit Function
                            DiasT = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total
                            DiasC = mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total
                            DiasDev = mCONCEPTOS.Item("DAUS").Total
                            ' This overwrites the earlier DiasT with DVIG + DVAC + DIASC + DPEND −
                            ' DAUS + DIASO. For example, 15 + 0 + 0 + 0 − 1 + 0 gives 14.
                            DiasT = mCONCEPTOS.Item("DVIG").Total + DiasC - DiasDev
                            DiasT = DiasT + mCONCEPTOS.Item("DIASO").Total

                            If DiasT <= 0 Then DiasT = 0
                            ' The cap reduces to UMA × 1.3 × DiasT, so it applies whenever
                            ' SueldoDiario exceeds 10 × UMA. With UMA 100, DiasT 15 and
                            ' SueldoDiario 1200: 13% gives 2340, which is cut to 1950.
                            Min30UMAS = UMA * 10 * 30 * 0.13 / 30 * DiasT
                            nTOTAL_13C = T.SueldoDiario * 0.13 * DiasT

                            If nTOTAL_13C > Min30UMAS Then nTOTAL_13C = Min30UMAS
                            ' Cap2 keeps the computed amount alongside Total. This concept is
                            ' fully taxed and is not added to PGR1.
                            mCONCEPTOS.Item("13").Cap2 = nTOTAL_13C
                            mCONCEPTOS.Item("13").Total = nTOTAL_13C
                        End If
                    End If

                    mCONCEPTOS.Item("13").Exento = 0
                    mCONCEPTOS.Item("13").Gravado = nTOTAL_13C
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " + ex.Message)
        End Try
Salirse:
    End Function
    ''' <summary>
    ''' Captured Cap1 replaces Total, otherwise the existing Total is kept. The whole amount is
    ''' taxed and added to PGR1.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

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
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Any nonzero Cap1 replaces Total whether or not the item is marked as captured. The whole
    ''' amount is taxed and added to PGR1.
    ''' </summary>
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS
                If .Item("14").Cap1 Then
                    .Item("14").Total = .Item("14").Cap1
                End If
                .Item("PGR1").Total += .Item("14").Total

                .Item("14").Exento = 0
                .Item("14").Gravado = .Item("14").Total - .Item("14").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 counts units paid at twice SueldoDiario. Cap2 is then added as a fixed amount. For
    ''' example, Cap1 1, SueldoDiario 400 and Cap2 50 gives 800 + 50 = 850. The whole amount is
    ''' taxed and added to PGR1.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    ' Uncaptured items use the same formula, so Cap1 of 0 also yields 0 here.
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If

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
    ''' A captured nonzero Cap1 prices the concept as Cap1 × SueldoDiario. A capture with zero Cap1
    ''' takes Cap2 as the amount. Without a capture, Total is left as is.
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("16").Capturado Then
                        If .Item("16").Cap1 Then
                            'ALTO IMPACTO
                            .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
                        Else
                            .Item("16").Total = .Item("16").Cap2
                        End If
                    End If
                    ' The whole amount is exempt and none is taxed. It is not added to PGR1.
                    .Item("16").Exento = .Item("16").Total
                    .Item("16").Gravado = 0
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " + ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Captured Cap1 replaces Total. Without a capture, Cap2 is added onto whatever Total already
    ''' holds. The whole amount is taxed and is not added to PGR1.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS
                If .Item("16A").Capturado Then
                    .Item("16A").Total = .Item("16A").Cap1
                End If
                .Item("16A").Total += .Item("16A").Cap2
                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured Cap1 replaces Total, and Cap2 is then added. Without a capture, Cap2 is added onto
    ''' the existing Total. The whole amount is taxed and added to PGR1.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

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
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same pattern as p_16B_COMPENSACION_TEMPORAL_: Cap1 when captured, plus Cap2, fully taxed,
    ''' and added to PGR1.
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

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
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is always recomputed here as Cap1 × SueldoDiario × 2 + Cap2, with no capture check.
    ''' Half of it is exempt, up to a cap of 5 bases, or 10 bases once Cap1 reaches 2. The exempt
    ''' amount is later read by p_10C.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim UMA As Double = CType(IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf), Double)
                    .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2
                    .Item("PGR1").Total += .Item("17").Total
                    .Item("17").Exento = 0
                    ' With a base of 100: Cap1 1 and SueldoDiario 500 gives 1000, half is 500, not
                    ' above 500, so 500 is exempt. Cap1 3 gives 3000, half 1500, above 1000, so
                    ' 1000 is exempt.
                    If .Item("17").Cap1 < 2 Then
                        If .Item("17").Total / 2 > UMA * 5 Then
                            .Item("17").Exento = UMA * 5
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    Else
                        If .Item("17").Total / 2 > UMA * 10 Then
                            .Item("17").Exento = UMA * 10
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    End If
                    ' EX17 is assigned, not accumulated, so it only holds this concept's latest
                    ' exempt amount.
                    .Item("EX17").Total = .Item("17").Exento
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same computation as p_17_FESTIVOTRABAJADO_ for item "18": double pay plus Cap2, half exempt
    ''' up to 5 or 10 bases depending on Cap1. The result is written to EX18 and also read by p_10C.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim UMA As Double = CType(IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf), Double)
                    .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("18").Cap2
                    .Item("PGR1").Total += .Item("18").Total
                    .Item("18").Exento = 0
                    If .Item("18").Cap1 < 2 Then
                        If .Item("18").Total / 2 > UMA * 5 Then
                            .Item("18").Exento = UMA * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    Else
                        If .Item("18").Total / 2 > UMA * 10 Then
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
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Nothing is written when Cap1 and Cap2 are both 0 and the item is not captured. A nonzero
    ''' Cap2 takes precedence and skips every exclusion check. The Cap1 path can instead clear
    ''' Capturado and leave before computing.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("19").Cap1 = 0 And .Item("19").Cap2 = 0 And (.Item("19").Capturado = False) Then
                    Else
                        Dim UMA As Double
                        ' Total is Cap2 × SueldoDiario × PrimaDominical. The exempt part is capped
                        ' at one base per unit of Cap2, with the base chosen by the Boolean
                        ' Exento_UMA. For example, Cap2 2, SueldoDiario 400 and PrimaDominical
                        ' 0.25 gives 200. That is not above 2 × 100, so all 200 is exempt.
                        If .Item("19").Cap2 Then
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            UMA = CType(IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf), Double)
                            If .Item("19").Total > UMA * .Item("19").Cap2 Then
                                .Item("EX19").Total = UMA * .Item("19").Cap2
                                .Item("19").Exento = UMA * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        ElseIf .Item("19").Cap1 Then
                            ' The parameter list is searched as stored for the key wrapped in
                            ' commas, so a match needs commas around that entry in the list text
                            ' itself. On a match, Capturado is cleared and Total, Exento and
                            ' Gravado keep their previous values.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," + mTRABAJADOR.TipoTrabajador.Trim + ",") Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," + mTRABAJADOR.ClaveDepartamento.Trim + ",") Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," + mTRABAJADOR.ClavePuesto.Trim + ",") Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            ' Workers whose Descanso1 or Descanso2 is "DOMINGO" are treated like
                            ' the excluded lists: Capturado is cleared and the method ends without
                            ' computing.
                            If (mTRABAJADOR.Descanso1.Trim = "DOMINGO") Or (mTRABAJADOR.Descanso2.Trim = "DOMINGO") Then
                                .Item("19").Capturado = False
                                GoTo Salirse
                            End If
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            UMA = CType(IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf), Double)
                            If .Item("19").Total > UMA * .Item("19").Cap1 Then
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
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " + ex.Message)
        End Try
Salirse:
    End Function

End Class
