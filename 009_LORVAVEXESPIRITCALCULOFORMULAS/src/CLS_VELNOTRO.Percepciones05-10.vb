' Computes several payroll perception concepts for one worker and posts each result into a shared
' concept collection keyed by code. Each result sets Total, Exento and Gravado, taxable amounts
' are added to the running totals PGR1 or PGR2, and exempt overtime goes to EXEN. The simple
' concepts take their amount from the captured Cap1 value, while 08A falls back to a cap of 16
' daily base units minus concept 31, so 31 must already be computed. The overtime routine merges
' time records by week and splits hours into double and triple. It calls private helpers that
' return arrays of amount, exempt part, taxed part and running exempt sum, and spends a per-week
' exemption cap across concepts 10, 17, 18 and 10C in that order. Every routine catches its own
' errors and reports them in a message box instead of rethrowing.
Option Strict Off

#Region "Resumen....."
'LISTAS DE FUNCIONES POR CLAVE
'--------------------P_01
'--------------------P_02
'--------------------P_03
'--------------------P_04
'--------------------P_05
'--------------------P_06
'--------------------P_07
'--------------------P_08
'--------------------P_09
'--------------------P_10
'--------------------P_11
'--------------------P_12
'--------------------P_13
'--------------------P_14
'--------------------P_15
'--------------------P_16
'--------------------P_17
'--------------------P_18

#End Region

Imports LORVAVEX.ESPIRIT.ESPIRIT_Mensajes
Imports LORVAVEX.ESPIRIT.DATA_BASE
Imports LORVAVEX.ESPIRIT.ESPIRIT_DATOS

Partial Public Class CLS_VELNOTRO
    Implements I_FORMULARIO


#Region " P_09_DIAS_PENDIENTES_ "
    ''' <summary>
    ''' Turns captured pending days into concept 05. The day count is copied to DPEND and 05.Cap1,
    ''' and 05.Total becomes days times SueldoDiario, so 3 days at a daily wage of 400 give 1200.
    ''' When nothing is captured, or Cap1 is zero, 05.Total keeps whatever it held on entry, and
    ''' that value is still added to PGR1.
    ''' </summary>
    Public Function p_05_DiasPendientes(
        ByVal mTRABAJADOR As CLS_TRABAJADORc,
           ByVal mPERIODO As CLS_PERIODO,
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                ' Clearing DPEND first means an uncaptured or zero entry leaves it at 0 rather
                ' than at a value from an earlier pass.
                .Item("DPEND").Total = 0
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = (.Item("DPEND").Total * mTRABAJADOR.SueldoDiario)
                    End If
                End If

                'TOTAL GRAVADO
                .Item("PGR1").Total += .Item("05").Total

                ' Concept 05 has no exempt part, so its Gravado always equals its Total.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch Err As Exception
            ' No value is ever returned, so the caller receives Nothing; the results live only in
            ' the concept items updated above.
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & Err.Message)
        End Try

    End Function
#End Region

#Region " P_11_Rembolso_Infonavit "
    ''' <summary>
    ''' Concept 06 is taken from the captured Cap1 when present and is treated as fully exempt, so
    ''' it never adds to PGR1 and its Gravado is always 0. Unlike 05 and 08A, its Total is not
    ''' cleared first, so without a capture it keeps its value on entry.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(
        ByVal mTRABAJADOR As CLS_TRABAJADORc,
           ByVal mPERIODO As CLS_PERIODO,
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS

                If .Item("06").Capturado Then
                    .Item("06").Total = .Item("06").Cap1
                End If

                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With
        Catch Err As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & Err.Message)
        End Try
    End Function
#End Region

#Region " p_07_CompensacionRET "

    ''' <summary>
    ''' Concept 07 takes its amount from the captured Cap1, counts entirely as taxable and is added
    ''' to PGR1. Without a capture, its existing Total is used as is.
    ''' </summary>
    Public Function p_07_CompensacionRET(
       ByVal mTRABAJADOR As CLS_TRABAJADORc,
           ByVal mPERIODO As CLS_PERIODO,
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS

                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1
                End If

                'TOTAL GRAVADO
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento

            End With
        Catch Err As Exception
            MessageBox.Show("p_07_CompensacionRET : " & Err.Message)
        End Try
    End Function

#End Region

#Region " p_08_COMPENSACION_EXT "

    ''' <summary>
    ''' Follows the same rule as 07 for concept 08: the captured Cap1 becomes Total, and the whole
    ''' amount goes to PGR1 and Gravado, with none to Exento.
    ''' </summary>
    Public Function p_08_CompensacionEXT(
      ByVal mTRABAJADOR As CLS_TRABAJADORc,
           ByVal mPERIODO As CLS_PERIODO,
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("08").Capturado Then
                    .Item("08").Total = .Item("08").Cap1
                End If

                'TOTAL GRAVADO
                .Item("PGR1").Total += .Item("08").Total

                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento

            End With
        Catch err As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & err.Message)
        End Try
    End Function

#End Region

#Region " p_08A_COMPENSACION_CCT "

    ''' <summary>
    ''' Computes concept 08A and adds it to PGR2 rather than PGR1, fully taxable. A captured Cap1
    ''' wins; otherwise the amount is a cap minus concept 31, which therefore must be computed
    ''' before this runs.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(
      ByVal mTRABAJADOR As CLS_TRABAJADORc,
           ByVal mPERIODO As CLS_PERIODO,
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                .Item("08A").Total = 0
                mTRABAJADOR.LoadKardexBasico()
                Dim TopeDiario As Double
                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    '<CCT> INICIO

                    '("Aplica UMA")
                    TopeDiario = (CDbl(IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 16)

                    ' The cap is 16 times UMA_Diario when the concept's AplicaUma is "SI",
                    ' otherwise 16 times SalarioMinimoDf. With a base of 100 the cap is 1600, and
                    ' a concept 31 total of 1200 leaves 08A at 400. When 31 is zero, 08A stays at
                    ' the 0 set above.
                    If .Item("31").Total <> 0 Then
                        .Item("08A").Total = TopeDiario - .Item("31").Total
                    End If

                End If
                'TOTAL GRAVADO
                .Item("PGR2").Total += .Item("08A").Total

                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento

            End With
        Catch Err As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & Err.Message)
        End Try
    End Function

#End Region


#Region " Tiempo extra "
    ''' <summary>
    ''' Prices overtime, rest-day work and holiday work from weekly time records and splits each
    ''' amount into exempt and taxed parts. Records are first merged into one object per week. Each
    ''' non-truncated week then gets its own exemption cap TOPE, consumed in order by double hours
    ''' (10), holidays (17), rest days (18) and fixed hours (10C), while triple hours (11) are
    ''' always fully taxable. Nothing happens when mCONCEPTOSHrs is Nothing.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(
        ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object

        If mCONCEPTOSHrs IsNot Nothing Then
            Try
                Dim mPERIODO1 As CLS_PERIODO
                Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS
                Dim mTIEMPoEXTRA_H As CLS_TIEMPoEXTRA
                Dim mTIEMPoEXTRA_ As CLS_TIEMPoEXTRA
                Dim mTIEMPoEXTRA_C As CLS_TIEMPoEXTRA_COLLECTION
                Dim vrResultado() As Double
                Dim vrResultadoDES() As Double
                Dim vrResultadoFES() As Double
                Dim vrResultadoDESC() As Double
                Dim vrResultadoFJ() As Double
                Dim nHorasDobles As Integer
                Dim nExentos As Double
                Dim AcumEx As Double
                Dim Semana As Integer
                Dim nsemana As Integer
                Dim TopeBase As Double
                Dim TOPE As Double
                Dim IMSS As Double
                Dim nDias As Integer

                '********************************************************************************************************************************
                mPERIODO1 = mPERIODO
                mCONCEPTOS1 = mCONCEPTOS

                ' Only the totals of 10, EX10 and 11 are cleared. Cap1, Exento and Gravado of
                ' every concept, and the totals of 17, 18, 10C, EX17 and EX18, keep accumulating
                ' onto whatever they hold on entry.
                mCONCEPTOS1.Item("10").Total = 0
                mCONCEPTOS1.Item("EX10").Total = 0
                mCONCEPTOS1.Item("11").Total = 0


                '-----------------------------------------------------------------------------
                AcumEx = 0
                ' Holds one merged record per week, keyed by the week number as text.
                mTIEMPoEXTRA_C = New CLS_TIEMPoEXTRA_COLLECTION
                ' nsemana ends up as the count of input records, not of weeks, and is later passed
                ' to every helper as nExentos.
                nsemana = 0



                ' Records are merged only with the record just before them, so all records of one
                ' week must arrive next to each other for their sums to land in a single weekly
                ' object.
                For Each mTIEMPoEXTRA_H In mCONCEPTOSHrs

                    nsemana = nsemana + 1

                    ' Semana still holds the previous record's week (0 before the first), so a
                    ' change of week starts a new object and a repeated week fetches the one
                    ' already stored.
                    If mTIEMPoEXTRA_H.Semana <> Semana Then
                        mTIEMPoEXTRA_ = New CLS_TIEMPoEXTRA
                        mTIEMPoEXTRA_.ClaveConcepto = mTIEMPoEXTRA_H.Semana.ToString
                    Else
                        mTIEMPoEXTRA_ = mTIEMPoEXTRA_C.Item(mTIEMPoEXTRA_H.Semana.ToString)
                    End If


                    With mTIEMPoEXTRA_

                        .DescansoActuales = .DescansoActuales + mTIEMPoEXTRA_H.DescansoActuales
                        .DescansoAnteriores = .DescansoAnteriores + mTIEMPoEXTRA_H.DescansoAnteriores
                        .DescansoTotal = .DescansoTotal + mTIEMPoEXTRA_H.DescansoTotal

                        .FestivoActual = .FestivoActual + mTIEMPoEXTRA_H.FestivoActual
                        .FestivoAnteriores = .FestivoAnteriores + mTIEMPoEXTRA_H.FestivoAnteriores
                        .FestivoTotal = .FestivoTotal + mTIEMPoEXTRA_H.FestivoTotal

                        .HorasExtraActuales = .HorasExtraActuales + mTIEMPoEXTRA_H.HorasExtraActuales
                        .HorasExtraAnteriores = .HorasExtraAnteriores + mTIEMPoEXTRA_H.HorasExtraAnteriores
                        .HorasExtraTotales = .HorasExtraTotales + mTIEMPoEXTRA_H.HorasExtraTotales

                        .HorasExtra_fijas = .HorasExtra_fijas + mTIEMPoEXTRA_H.HorasExtra_fijas

                        .ClavePeriodo = mTIEMPoEXTRA_H.ClavePeriodo
                        .Semana = mTIEMPoEXTRA_H.Semana
                        ' A week counts as truncated if any of its records is truncated.
                        .IsSemanaTrunca = .IsSemanaTrunca Or mTIEMPoEXTRA_H.IsSemanaTrunca

                        ' Only a newly created object is added, so each contiguous run of one week
                        ' appears once in the collection.
                        If mTIEMPoEXTRA_H.Semana <> Semana Then mTIEMPoEXTRA_C.Add(mTIEMPoEXTRA_)
                    End With

                    Semana = mTIEMPoEXTRA_H.Semana

                Next
                '-----------------------------------------------------------------------------
                Semana = 0

                'Exento_UMA
                TopeBase = IIf(mCONCEPTOS1.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                ' In this second pass, each weekly group is priced with a fresh cap.
                For Each mTIEMPoEXTRA_H In mTIEMPoEXTRA_C

                    ' A period category starting with "Q" doubles both the day count for the cap
                    ' (10 instead of 5) and the double-hour limit below. With TopeBase 100, a
                    ' weekly period gets TOPE 500 and a "Q" period gets 1000.
                    nDias = IIf(Mid(mPERIODO1.Categoria, 1, 1) = "Q", 10, 5)
                    TOPE = TopeBase * nDias


                    ' AcumEx, the exempt amount used so far, restarts whenever the group's week
                    ' differs from the last week priced; Semana is updated only for non-truncated
                    ' groups.
                    If mTIEMPoEXTRA_H.Semana <> Semana Then AcumEx = 0
                    nExentos = nsemana

                    '---------------------- 1 ( 2.00 DIAS )---------------------

                    With mCONCEPTOS1

                        ' Hours up to the limit (9, or 18 for "Q") are paid double and the rest
                        ' triple, so 12 hours in a weekly period give 9 double and 3 triple hours.
                        nHorasDobles = IIf(Mid(mPERIODO1.Categoria, 1, 1) = "Q", 18, 9)
                        mTIEMPoEXTRA_H.HorasExtraDobles += IIf(mTIEMPoEXTRA_H.HorasExtraActuales >= nHorasDobles, nHorasDobles, mTIEMPoEXTRA_H.HorasExtraActuales)
                        mTIEMPoEXTRA_H.HorasExtraTriples += IIf(mTIEMPoEXTRA_H.HorasExtraActuales >= nHorasDobles, mTIEMPoEXTRA_H.HorasExtraActuales - nHorasDobles, 0)

                        ' This tests the current group mTIEMPoEXTRA_H, so each group's own
                        ' truncated-week flag decides whether it is skipped.
                        If mTIEMPoEXTRA_H.IsSemanaTrunca Then
                        Else

                            ' Result slots are 0 for the amount, 1 for the exempt part, 2 for the
                            ' taxed part and 3 for the running exempt sum including AcumEx.
                            vrResultado = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO1, mTIEMPoEXTRA_H.HorasExtraDobles, 0, nExentos, AcumEx, mCONCEPTOS1.Item("10").Exento_UMA)
                            .Item("10").Cap1 = .Item("10").Cap1 + mTIEMPoEXTRA_H.HorasExtraDobles
                            .Item("10").Total = .Item("10").Total + vrResultado(0)

                            ' The running exempt sum is carried into the holiday, rest-day and
                            ' fixed-hour calls of this group.
                            AcumEx = AcumEx + vrResultado(3)

                            IMSS = vrResultado(1)

                            ' When the exempt part reaches the remaining cap, only the cap is
                            ' exempted and TOPE is used up. The rest of the amount becomes taxable
                            ' through Gravado = Total - Exento.
                            If IMSS >= TOPE Then

                                .Item("EX10").Total = .Item("EX10").Total + TOPE

                                .Item("10").Exento = .Item("10").Exento + TOPE
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                TOPE = 0
                            Else

                                ' Below the cap, the helper's own split is used: its exempt part
                                ' goes to EX10 and Exento, its taxed part to PGR1, and the cap
                                ' shrinks by the exempt part. For example, TOPE 500 minus 300
                                ' leaves 200 for the concepts that follow.
                                .Item("EX10").Total = .Item("EX10").Total + vrResultado(1)
                                .Item("PGR1").Total = .Item("PGR1").Total + vrResultado(2)

                                .Item("10").Exento = .Item("10").Exento + vrResultado(1)
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                TOPE = TOPE - vrResultado(1)

                                TOPE = IIf(TOPE <= 0, 0, TOPE)

                            End If

                            '--------------------- 2 ( DESCANSO TRABAJO )---------------------

                            vrResultadoDES = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mTIEMPoEXTRA_H.HorasExtraTriples)
                            ' Triple hours have no exempt part: the whole amount is added to PGR1,
                            ' and Gravado of 11 equals its Total.
                            .Item("11").Cap1 = .Item("11").Cap1 + mTIEMPoEXTRA_H.HorasExtraTriples
                            .Item("11").Total = .Item("11").Total + vrResultadoDES(0)


                            .Item("PGR1").Total = .Item("PGR1").Total + vrResultadoDES(2)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                            '--------------------- 2 ( FIN )-------------------------------------------

                            '--------------------- 3 ( DIAS FESTIVOS )---------------------
                            '(FES)
                            vrResultadoFES = SUB_FESTIVO_(mTRABAJADOR, mPERIODO1, mTIEMPoEXTRA_H.FestivoActual, 0, nExentos, AcumEx, mCONCEPTOS1.Item("17").Exento_UMA)
                            ' Slot 1 of SUB_FESTIVO_'s result is treated here as the exempt part
                            ' and is limited by the remaining TOPE. Once TOPE is 0, further
                            ' holiday amounts add nothing to EX17 and fall wholly into Gravado.
                            .Item("17").Cap1 = .Item("17").Cap1 + mTIEMPoEXTRA_H.FestivoActual
                            .Item("17").Total = .Item("17").Total + vrResultadoFES(0)
                            ' Adding slot 1 to AcumEx means holiday exemptions reduce the room the
                            ' rest-day call sees.
                            AcumEx = AcumEx + vrResultadoFES(1)


                            IMSS = vrResultadoFES(1)

                            ' If the exempt part meets or exceeds what is left of TOPE, only that
                            ' remainder is exempted and TOPE is closed at 0.
                            If IMSS >= TOPE Then
                                If TOPE > 0 Then
                                    .Item("EX17").Total = .Item("EX17").Total + TOPE

                                    .Item("17").Exento = .Item("17").Exento + TOPE
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    TOPE = 0
                                Else
                                    If .Item("17").Total <> 0 Then
                                        .Item("EX17").Total = .Item("EX17").Total + 0

                                        .Item("17").Exento = .Item("17").Exento + 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        TOPE = 0
                                    End If

                                End If
                            ElseIf IMSS <> 0 Then
                                ' An exempt part below the remaining cap is fully exempted and
                                ' subtracted from TOPE, floored at 0.
                                .Item("EX17").Total = .Item("EX17").Total + IMSS

                                .Item("17").Exento = .Item("17").Exento + IMSS
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                TOPE = TOPE - IMSS
                                TOPE = IIf(TOPE <= 0, 0, TOPE)
                            Else
                                If .Item("17").Total <> 0 And IMSS > 0 Then
                                    .Item("EX17").Total = .Item("EX17").Total + 0

                                    .Item("17").Exento = .Item("17").Exento + 0
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    TOPE = 0
                                End If


                            End If
                            '--------------------- 3 ( FIN )---------------------

                            '--------------------- 10 ( DESCANSO )---------------------

                            vrResultadoDESC = SUB_DESCANSO_(mTRABAJADOR, mPERIODO1, mTIEMPoEXTRA_H.DescansoActuales, 0, nExentos, AcumEx, mCONCEPTOS1.Item("18").Exento_UMA)
                            ' SUB_DESCANSO_ applies its own cap of five base days times nExentos,
                            ' separate from TOPE here.
                            .Item("18").Cap1 = .Item("18").Cap1 + mTIEMPoEXTRA_H.DescansoActuales
                            .Item("18").Total = .Item("18").Total + vrResultadoDESC(0)
                            ' SUB_DESCANSO_ returns AcumEx already folded into slot 3, so AcumEx
                            ' is replaced rather than increased, and only when rest days were
                            ' worked.
                            If mTIEMPoEXTRA_H.DescansoActuales > 0 Then AcumEx = vrResultadoDESC(3)

                            IMSS = vrResultadoDESC(1)

                            ' The same cap rule applies to 18, but only while TOPE is still above
                            ' zero.
                            If IMSS >= TOPE And TOPE > 0 Then
                                .Item("EX18").Total = .Item("EX18").Total + TOPE

                                .Item("18").Exento = .Item("18").Exento + TOPE
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                TOPE = 0
                            ElseIf IMSS > 0 And TOPE > 0 And IMSS < TOPE Then
                                .Item("EX18").Total = .Item("EX18").Total + vrResultadoDESC(1)

                                .Item("18").Exento = .Item("18").Exento + vrResultadoDESC(1)
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                TOPE = TOPE - vrResultadoDESC(1)
                                TOPE = IIf(TOPE <= 0, 0, TOPE)

                            ' With TOPE still above zero, a descanso amount with no exempt
                            ' part reaches this branch and leaves TOPE as it is, so the
                            ' remainder stays available for 10C in this group.
                            ElseIf .Item("18").Total <> 0 And IMSS >= 0 Then

                                .Item("EX18").Total = .Item("EX18").Total + 0

                                .Item("18").Exento = .Item("18").Exento + 0
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                TOPE = IIf(TOPE <= 0, 0, TOPE)
                            End If

                            '--------------------- 9 ( FIN )-------------------------------------------
                            '--------------------- EX-10H 
                            vrResultadoFJ = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO1, mTIEMPoEXTRA_H.HorasExtra_fijas, 0, nExentos, AcumEx, mCONCEPTOS1.Item("10C").Exento_UMA)

                            ' Fixed hours come from HorasExtra_fijas, and their exempt part is
                            ' posted to EX10, shared with double hours, rather than to a separate
                            ' total.
                            .Item("10C").Cap1 = .Item("10C").Cap1 + mTIEMPoEXTRA_H.HorasExtra_fijas

                            .Item("10C").Total = .Item("10C").Total + vrResultadoFJ(0)
                            ' Slot 1, the exempt part, is added here because this helper does not
                            ' fold AcumEx into its result.
                            AcumEx = AcumEx + vrResultadoFJ(1)

                            IMSS = vrResultadoFJ(1)

                            If IMSS >= TOPE And TOPE > 0 Then
                                .Item("EX10").Total = .Item("EX10").Total + TOPE

                                .Item("10C").Exento = .Item("10C").Exento + TOPE
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                TOPE = 0
                            ElseIf IMSS > 0 And TOPE > 0 And IMSS < TOPE Then
                                .Item("EX10").Total = .Item("EX10").Total + vrResultadoFJ(1)

                                .Item("10C").Exento = .Item("10C").Exento + vrResultadoFJ(1)
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                TOPE = TOPE - vrResultadoFJ(1)
                                TOPE = IIf(TOPE <= 0, 0, TOPE)
                            ' Unlike the rest-day branch, an amount with no exempt room here
                            ' closes TOPE to 0.
                            ElseIf .Item("10C").Total <> 0 And IMSS >= 0 Then
                                .Item("EX10").Total = .Item("EX10").Total + 0

                                .Item("10C").Exento = .Item("10C").Exento + 0
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                TOPE = 0
                            End If
                            ' Recording the week only after a non-truncated group is priced drives
                            ' the AcumEx reset at the top of the loop.
                            Semana = mTIEMPoEXTRA_H.Semana
                        End If

                    End With
                Next

                ' EX10, EX17 and EX18 are added onto EXEN once, after all weeks are priced.
                mCONCEPTOS1.Item("EXEN").Total += mCONCEPTOS1.Item("EX10").Total
                mCONCEPTOS1.Item("EXEN").Total += mCONCEPTOS1.Item("EX17").Total
                mCONCEPTOS1.Item("EXEN").Total += mCONCEPTOS1.Item("EX18").Total

            Catch Err As Exception
                MessageBox.Show("p_10_HORAS_EXTRAS_ : " & Err.Message)
            End Try
        End If
    End Function


#End Region

#Region " SUB_HORAS_EXTRAS_TRIPLES_ (DOMINICAL, FESTIVO Y DESCANSADO ) "
    ''' <summary>
    ''' Prices triple hours at SueldoDiario / 8 * 3 per hour, so 400 / 8 * 3 * 3 hours = 450. Slot 2
    ''' repeats the amount as taxable, and slots 1 and 3 stay 0. Zero or negative hours return an
    ''' array of zeros, and after a caught error the function returns Nothing.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(
      ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Try
            With mTRABAJADOR
                Dim vrResultado(3) As Double
                If Horas > 0 Then
                    vrResultado(0) = .SueldoDiario / 8 * 3 * Horas
                    vrResultado(2) = vrResultado(0)
                    vrResultado(2) = vrResultado(0)
                End If

                Return vrResultado
            End With
        Catch err As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & err.Message)
        End Try
    End Function
#End Region

    '========================================================================
#Region "horas extras 2 - 25.02.2021 "
    ''' <summary>
    ''' Prices double hours at SueldoDiario / 8 * 2 per hour and splits the amount into exempt and
    ''' taxed parts against a cap of five base days, or ten for a "Q" period. Take a daily wage of
    ''' 800, 9 hours, and a base of 100 for both UMA_Diario and SalarioMinimoDf. The amount is 1800
    ''' and half is 900, above the 500 cap, so 500 is exempt, 1300 is taxed and slot 3 is 500.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(
     ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
         ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

        Dim TOPE As Double
        Try
            With mTRABAJADOR
                Dim vrResultado(4) As Double

                If Horas > 0 Then

                    Dim SMUMA As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim categoria1 As Double = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                    'Horas se saca el diario sueldo * 5 lo multiplica, las horas al importe y cuando se multiplica por 2.00
                    '=================================================

                    TOPE = (SMUMA * categoria1)

                    vrResultado(0) = .SueldoDiario / 8 * 2 * Horas

                    ' A worker earning no more than SalarioMinimoDf has the whole amount exempt,
                    ' with slot 2 left at 0; otherwise half is exempt, up to the cap.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        vrResultado(1) = vrResultado(0)
                        vrResultado(3) = vrResultado(0)
                    ElseIf vrResultado(0) / 2 <= TOPE Then
                        vrResultado(1) = vrResultado(0) / 2
                        vrResultado(2) = vrResultado(0) / 2
                        vrResultado(3) = vrResultado(0) / 2
                    Else
                        vrResultado(1) = TOPE
                        vrResultado(2) = vrResultado(0) - TOPE
                        vrResultado(3) = TOPE
                    End If

                    ' The cap also bounds the exempt sum across calls. If AcumEx plus this exempt
                    ' part exceeds TOPE, slot 1 is cut to the room left, never below 0, and slot 3
                    ' becomes TOPE; AcumEx 400 plus 300 gives an exempt part of 100. Otherwise
                    ' slot 3 is the new running sum.
                    If AcumEx + vrResultado(3) > TOPE Then '------------
                        vrResultado(1) = TOPE - AcumEx

                        If vrResultado(1) < 0 Then vrResultado(1) = 0

                        vrResultado(3) = TOPE
                    Else
                        vrResultado(3) = AcumEx + vrResultado(3)
                    End If
                End If
                ' With Horas of 0 or less, every slot stays 0.
                Return vrResultado
            End With
        Catch err As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & err.Message)
        End Try
    End Function

#End Region

#Region "horas extras fijas 25.02.2021"
    ''' <summary>
    ''' Prices fixed overtime hours at SueldoDiario / 7 * 2 per hour, with a cap of five base days
    ''' whatever the period category. With a daily wage of 700, 3 hours and a base of 100, the
    ''' amount is 600 and half is 300, within the 500 cap, so 300 is exempt and 300 is taxed. No
    ''' AcumEx limit is applied here; the caller adds slot 1 to its own running sum.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(
ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double,
ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            With mTRABAJADOR
                Dim vrResultado(4) As Double
                Dim TOPE As Double
                'EXCENTO
                If Horas > 0 Then

                    TOPE = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5
                    vrResultado(0) = (.SueldoDiario / 7) * 2 * Horas

                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        vrResultado(1) = vrResultado(0)
                        vrResultado(3) = vrResultado(0)
                    ElseIf vrResultado(0) / 2 <= TOPE Then
                        vrResultado(1) = vrResultado(0) / 2
                        vrResultado(2) = vrResultado(0) / 2
                        vrResultado(3) = vrResultado(0) / 2
                    Else
                        vrResultado(1) = TOPE
                        vrResultado(2) = vrResultado(0) - TOPE
                        vrResultado(3) = TOPE
                    End If
                End If
                Return vrResultado
            End With
        Catch err As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & err.Message)
        End Try
    End Function

#End Region

#Region "SUB_DESCANSO_ 25.02.2021"
    ''' <summary>
    ''' Prices rest days worked at twice SueldoDiario per day, with a cap of five base days
    ''' multiplied by nExentos, so a base of 100 and nExentos 2 give 1000. One day at 400 gives 800,
    ''' with 400 exempt and 400 taxed. If AcumEx is 700, the combined 1100 exceeds the cap, so the
    ''' exempt part is trimmed to 300 and slot 3 is set to 1000.
    ''' </summary>
    Private Function SUB_DESCANSO_(
     ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double,
     ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            With mTRABAJADOR
                Dim vrResultado(4) As Double
                Dim TOPE As Double

                If Dias > 0 Then

                    TOPE = (CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5) * nExentos
                    vrResultado(0) = .SueldoDiario * 2 * Dias

                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        vrResultado(1) = vrResultado(0)
                        vrResultado(3) = vrResultado(0)
                    ElseIf vrResultado(0) / 2 <= TOPE Then
                        vrResultado(1) = vrResultado(0) / 2
                        vrResultado(2) = vrResultado(0) / 2
                        vrResultado(3) = vrResultado(0) / 2
                    Else
                        vrResultado(1) = TOPE
                        vrResultado(2) = vrResultado(0) - TOPE
                        vrResultado(3) = TOPE
                    End If

                    If AcumEx + vrResultado(3) > TOPE Then '------------
                        vrResultado(1) = TOPE - AcumEx

                        If vrResultado(1) < 0 Then vrResultado(1) = 0

                        vrResultado(3) = TOPE
                    Else
                        vrResultado(3) = AcumEx + vrResultado(3)
                    End If
                End If
                Return vrResultado
            End With

        Catch err As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & err.Message)
        End Try
    End Function
#End Region
    '====================================================================================================================


End Class
