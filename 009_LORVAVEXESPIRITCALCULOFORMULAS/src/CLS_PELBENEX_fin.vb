' Computes one worker's settlement by running formulas in a fixed order over shared concept rows.
' Each row is addressed by a code and holds captured values Cap1 to Cap3, a Total and its
' Exento/Gravado split. ProcesarCalculoFiniquito fills day counts first (DINCAP, DVIG, DAUS and
' others), then perceptions, then totals, deductions, provisions and final totals. Later steps
' read what earlier ones wrote: 20A.Cap1 feeds the vacation premium, row 45 feeds deduction 53,
' and EX44 is built by 44 and then 44A. In most formulas, a row marked Capturado takes its amount
' or days from its Cap values instead of computing them. Every function here catches and shows its
' own exception and carries on with the rows as they stand; ProcesarCalculoFiniquito rethrows
' anything that reaches it.
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports System.Windows.Forms
Imports LORVAVEX.MINETRA.Controladores
Imports LORVAVEX.MINETRA.LogicaNegocios
Imports LORVAVEX.MINETRA.Reglas
Imports Resources

''' <summary>
''' Settlement formulas on top of CLS_PELBENEX. Each formula reads and writes rows of mCONCEPTOS by
''' code, with Cap1 to Cap3 holding captured values. Wherever Exento is set, Gravado is kept equal
''' to Total − Exento. The functions return no value; all results go into the collections.
''' </summary>
Public Class CLS_PELBENEX_fin : Inherits CLS_PELBENEX

    Dim OPERACION As String

#Region "Formulas del Calculo Pelbenex"

#Region ":::: PERCEPCIONES ::::"

    ''' <summary>
    ''' Captured pending days in DPEND.Cap1 become the day count of row 05, priced at SueldoDiario,
    ''' with all of row 05 taxable and added to PGR1. For a Categoria starting with "S", Cap1 = 3
    ''' gives DPEND.Total 3.4998. At SueldoDiario 200 that makes row 05 Total 699.96. Without a
    ''' nonzero capture, DPEND ends at 0 and row 05 keeps whatever Total it already had; that Total
    ''' is still added to PGR1 and marked fully taxable below.
    ''' </summary>
    Function p_05_DiasPendientesFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                .Item("DPEND").Total = 0
                ' Both conditions are needed: a captured row with Cap1 = 0 is treated like no
                ' capture, so only DPEND is cleared.
                If .Item("DPEND").Capturado AndAlso .Item("DPEND").Cap1 <> 0 Then
                    .Item("DPEND").Total = .Item("DPEND").Cap1
                    If Mid(mPERIODO.Categoria, 1, 1) = "S" Then  'Para Semanal  - Se muliplica x 1.1666
                        .Item("DPEND").Total = .Item("DPEND").Total * 1.1666
                    End If
                    ' Row 05.Cap1 stores the day count after the weekly factor, so anything
                    ' reading 05.Cap1 later sees 3.4998 rather than the captured 3.
                    .Item("05").Cap1 = .Item("DPEND").Total
                    .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                End If

                ' PGR1 is a running sum that several perceptions in this class add their taxable
                ' part to as they execute. Calling this formula twice in one run would add row 05
                ' twice.
                With .Item("PGR1")
                    .Total = .Total + mCONCEPTOS.Item("05").Total
                End With

                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_05_DiasPendientesFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices overtime rows 10 and 11 and the day-based rows 17 and 18, then splits 10, 17 and 18
    ''' into exempt and taxable parts. The cap is 5 daily units (UMA_Diario or SalarioMinimoDf, per
    ''' each row's Exento_UMA) times mtipo_hrs. The rows must be handled in the order 10, 17, 18,
    ''' because the exempt room for 17 is the cap less EX10. The room for 18 is the cap less EX10
    ''' and EX17. Only the taxable part of each is added to PGR1; row 11 is entirely taxable.
    ''' </summary>
    Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim mTRABAJADOR_ As CLS_TRABAJADOR
            With mCONCEPTOS
                mTRABAJADOR_ = mTRABAJADOR

                ' Rows 10, 11 and EX10 start from 0 on every call. Rows 17, 18, EX17 and EX18 are
                ' not reset here and are only written inside their own captured branches.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0
                'Tipo_hrs
                Dim mtipo_hrs As Integer
                ' The cap multiplier comes from row 10's Cap1 hours and is reused for rows 17 and
                ' 18. Cap1 = 8 gives 1 and Cap1 = 9 gives 2, doubling the cap.
                mtipo_hrs = IIf(.Item("10").Cap1 < 9, 1, 2)

                Dim mTopeExHrs As Double

                If .Item("10").Capturado Then

                    ' Cap1 is hours at double the hourly rate SueldoDiario / 8. SueldoDiario 400
                    ' with Cap1 = 4 gives 400 / 8 × 2 × 4 = 400. Cap2 alone is an amount taken as
                    ' is. When both or neither are set, Total stays at the 0 assigned above.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        .Item("10").Total = (mTRABAJADOR_.SueldoDiario / 8) * 2 * .Item("10").Cap1
                    End If
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    ' Example with a daily value of 100: mtipo_hrs 1 gives a cap of 500, and
                    ' mtipo_hrs 2 gives 1,000. The cap is recomputed for each row from that row's
                    ' own Exento_UMA flag.
                    mTopeExHrs = CDbl(IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * mtipo_hrs

                    ' Workers earning at or under SalarioMinimoDf skip the cap: the whole amount
                    ' is exempt, EX10 equals Total, and nothing is added to PGR1.
                    If mTRABAJADOR_.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Half of the amount is exempt while that half fits the cap. With a cap of
                        ' 500, Total 800 gives EX10 400 and adds 400 to PGR1. Total 1,600 goes to
                        ' the else branch.
                        If (.Item("10").Total / 2) <= mTopeExHrs Then
                            .Item("EX10").Total = (.Item("10").Total / 2)
                            With .Item("PGR1")
                                .Total = .Total + (mCONCEPTOS.Item("10").Total / 2)
                            End With

                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            ' The cap is reached, so the exempt part is the cap and the rest is
                            ' taxable. Total 1,600 with cap 500 gives EX10 500 and adds 1,100 to
                            ' PGR1.
                            .Item("EX10").Total = mTopeExHrs
                            With .Item("PGR1")
                                .Total = .Total + (mCONCEPTOS.Item("10").Total - mTopeExHrs)
                            End With

                            .Item("10").Exento = mTopeExHrs
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If

                If .Item("11").Capturado Then
                    ' Row 11 is triple-rate hours, SueldoDiario / 8 × 3 × Cap1, so SueldoDiario
                    ' 400 with Cap1 = 2 gives 300. It is computed only when captured and has no
                    ' exempt part.
                    .Item("11").Total = (mTRABAJADOR_.SueldoDiario / 8) * 3 * .Item("11").Cap1
                    With .Item("PGR1")
                        .Total = .Total + mCONCEPTOS.Item("11").Total
                    End With
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                If .Item("17").Capturado Then
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        ' Row 17 counts Cap1 as days at twice SueldoDiario, with no division by 8.
                        ' Cap2 alone is an amount. With both or neither set, its Total is whatever
                        ' it held before this call.
                        .Item("17").Total = (mTRABAJADOR_.SueldoDiario) * 2 * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If


                    mTopeExHrs = CDbl(IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * mtipo_hrs

                    If mTRABAJADOR_.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The room left for 17 is the cap less what row 10 already took. With a
                        ' cap of 500 and EX10 400, a row 17 Total of 600 gives 300 + 400 > 500.
                        ' EX17 becomes 100 and 500 goes to PGR1.
                        If (.Item("17").Total / 2) + .Item("EX10").Total <= mTopeExHrs Then
                            .Item("EX17").Total = (.Item("17").Total / 2)
                            With .Item("PGR1")
                                .Total = .Total + (mCONCEPTOS.Item("17").Total / 2)
                            End With

                            .Item("17").Exento = (.Item("17").Total / 2)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            ' EX17 is fixed first, so the PGR1 addition on the next lines can use
                            ' Total − EX17.
                            .Item("EX17").Total = mTopeExHrs - .Item("EX10").Total
                            With .Item("PGR1")
                                .Total = .Total + (mCONCEPTOS.Item("17").Total - mCONCEPTOS.Item("EX17").Total)
                            End With

                            .Item("17").Exento = mTopeExHrs - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If

                If .Item("18").Capturado Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = (mTRABAJADOR_.SueldoDiario) * 2 * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If
                    mTopeExHrs = CDbl(IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * mtipo_hrs

                    If mTRABAJADOR_.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Row 18 gets whatever room rows 10 and 17 left. With a cap of 500, EX10
                        ' 400 and EX17 100, a row 18 Total of 200 has no room. All 200 goes to
                        ' PGR1 and EX18 is 0.
                        If (.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total <= mTopeExHrs Then
                            .Item("EX18").Total = (.Item("18").Total / 2)
                            With .Item("PGR1")
                                .Total = .Total + (mCONCEPTOS.Item("18").Total / 2)
                            End With

                            .Item("18").Exento = (.Item("18").Total / 2)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = mTopeExHrs - .Item("EX10").Total - .Item("EX17").Total
                            With .Item("PGR1")
                                .Total = .Total + (mCONCEPTOS.Item("18").Total - mCONCEPTOS.Item("EX18").Total)
                            End With

                            .Item("18").Exento = mTopeExHrs - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                        ' When the rows before 18 already used more than the cap, the difference
                        ' is negative. Only EX18.Total is clamped to 0 here, and that happens
                        ' after 18.Exento and the PGR1 addition were set from the difference.
                        If .Item("EX18").Total <= 0 Then
                            .Item("EX18").Total = 0
                        End If
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes proportional vacation pay (20A) and the vacation premium (21), including the
    ''' premium's exempt split. A captured 20A takes an amount from Cap2 or days from Cap1 and skips
    ''' the day count. An uncaptured 20A counts days from the last anniversary to FechaBaja, less
    ''' absences, and converts them to vacation days through PrestacionVacaciones / 365. All paths,
    ''' including EXTRA settlements, meet at Top_, where 21 is split against a 15-unit cap less the
    ''' EX21 already accumulated this year.
    ''' </summary>
    Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mFINIQUITO As CLS_FINIQUITO, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADOR_ As CLS_TRABAJADORc : mTRABAJADOR_ = mTRABAJADOR
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS : mCONCEPTOS_ = mCONCEPTOS
        Dim mPERIODO_ As CLS_PERIODO : mPERIODO_ = mPERIODO
        Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS : mANUALES_ = mANUALES
        Dim mCONCEPTO_RX As CLS_CONCEPTO



#Region "Zona de Variables"

        Dim mNumDiasVacaciones_ As Integer = 0
        Dim mDiasVacMensuales_ As Double = 0
        Dim mDiasVacAcumlados_ As Double = 0
        Dim dblACEFaltasInjustificadas As Integer = 0
        Dim dblACEINcapacidades As Integer = 0

#End Region 'Zona de Variables

        Try

            ' The absence window starts on 1 January of the current year taken from Date.Now, not
            ' of FechaBaja's year, or on FechaIngreso if that is later. Because day and month are
            ' both 01, the literal reads the same in day-first and month-first cultures.
            Dim mFechaIniTemp_ As Date = "01/01/" & Date.Now.Year.ToString
            If mFINIQUITO.FechaIngreso >= mFechaIniTemp_ Then
                mFechaIniTemp_ = mFINIQUITO.FechaIngreso
            End If


            Dim mAusentismos As DataTable
            Dim mdatos As String

            mAusentismos = mTRABAJADOR_.GetAusentismos
            If Not mAusentismos Is Nothing Then
                mdatos = "(fecha_ausentismo>=#" & Format(mFechaIniTemp_, "MM/dd/yyyy") & "#)" & _
                    " AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#)" & _
                    " AND (tipo_ausentismo IN ('F','P','X','S'))"

                dblACEFaltasInjustificadas = mAusentismos.Select(mdatos).Length

                mdatos = "(fecha_ausentismo>=#" & Format(mFechaIniTemp_, "MM/dd/yyyy") & "#)" & _
                     " AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#)" & _
                     " AND (tipo_ausentismo IN ('I'))"
                dblACEINcapacidades = mAusentismos.Select(mdatos).Length

            End If

            Dim mFechaUltimoAnversario As Date
            With mCONCEPTOS_

                If .Item("20A").Capturado Then
                    ' Cap2 alone is an amount. Cap1 alone is days priced at SueldoDiario, which
                    ' are added to DVAC and copied to 21.Cap1 for the premium. Both zero clears
                    ' 20A, DVAC and 21.Cap1. With both nonzero, none of these branches runs and
                    ' 20A keeps its earlier Total.
                    If .Item("20A").Cap2 <> 0 And .Item("20A").Cap1 = 0 Then
                        .Item("20A").Total = .Item("20A").Cap2
                    ElseIf .Item("20A").Cap1 <> 0 And .Item("20A").Cap2 = 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR_.SueldoDiario
                        .Item("DVAC").Total = .Item("DVAC").Total + .Item("20A").Cap1
                        .Item("21").Cap1 = .Item("20A").Cap1
                    ElseIf .Item("20A").Cap1 = 0 And .Item("20A").Cap2 = 0 Then
                        .Item("20A").Total = 0
                        .Item("DVAC").Total = 0
                        .Item("21").Cap1 = 0
                    End If

                    With .Item("PGR1")
                        .Total = .Total + mCONCEPTOS_.Item("20A").Total
                    End With

                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento


                    ' The premium is f_pvaca percent of the captured amount: 20A Total 3,000 at
                    ' f_pvaca 25 gives 21 Total 750 and 21.Cap2 = 25.
                    If .Item("20A").Total <> 0 Then
                        .Item("21").Cap2 = mTRABAJADOR_.f_pvaca
                        .Item("21").Total = .Item("20A").Total * (mTRABAJADOR_.f_pvaca / 100)
                    End If

                    ' GoTo Top_ jumps past the day count, so a captured 20A only goes through the
                    ' premium's exempt split.
                    GoTo Top_
                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "EXTRA" Then
                    ' EXTRA settlements compute no 20A at all. The premium split at Top_ uses
                    ' whatever row 21 already holds.
                    GoTo Top_
                End If

                Dim mFACTOR_VACACION As Double = 0
                ' When FechaBaja falls before the anniversary returned by fnUltimoAniversario, the
                ' anniversary one year earlier is used as the start of the count.
                mFechaUltimoAnversario = Me.fnUltimoAniversario(mFINIQUITO.FechaIngreso)

                If mFINIQUITO.FechaBaja < mFechaUltimoAnversario Then
                    mFechaUltimoAnversario = DateAdd(DateInterval.Year, -1, mFechaUltimoAnversario)
                End If

                ' The day count includes both ends: an anniversary of 1 March and a FechaBaja of
                ' 31 March give DateDiff 30, plus 1, which is 31 days.
                mNumDiasVacaciones_ = DateDiff( _
                                DateInterval.Day, _
                                mFechaUltimoAnversario, _
                                mFINIQUITO.FechaBaja, _
                                FirstDayOfWeek.Sunday, _
                                FirstWeekOfYear.Jan1) + 1

                ' A positive Dias_AntiguedadVig replaces the counted span entirely. The absence
                ' deductions below still apply to it.
                If mTRABAJADOR_.Dias_AntiguedadVig > 0 Then
                    mNumDiasVacaciones_ = mTRABAJADOR_.Dias_AntiguedadVig
                End If

                ' For TipoFactor CE, SA, SE and CH, only unjustified absences are deducted. For
                ' other factors, absences and incapacities are both deducted, and only when
                ' TipoNomina is 3, 5 or 6. Example: 180 days, 4 absences and 2 incapacities give
                ' 174 for another factor on nomina 3, or 176 for CE.
                If mTRABAJADOR_.TipoFactor <> "CE" And _
                        mTRABAJADOR_.TipoFactor <> "SA" And _
                        mTRABAJADOR_.TipoFactor <> "SE" And _
                        mTRABAJADOR_.TipoFactor <> "CH" Then

                    If mPERIODO_.TipoNomina = "3" Or _
                            mPERIODO_.TipoNomina = "5" Or _
                            mPERIODO_.TipoNomina = "6" Then
                        mNumDiasVacaciones_ = mNumDiasVacaciones_ - (dblACEFaltasInjustificadas + dblACEINcapacidades)
                    End If
                Else
                    mNumDiasVacaciones_ = mNumDiasVacaciones_ - (dblACEFaltasInjustificadas)
                End If

                'Para Acta A.
                mFACTOR_VACACION = (mTRABAJADOR_.PrestacionVacaciones / 365)

                ' The daily rate of earned vacation days is PrestacionVacaciones / 365. Because
                ' mDiasVacAcumlados_ starts at 0, the sum is this single product: 12 days a year
                ' over 174 days gives 12 / 365 × 174 ≈ 5.72 days.
                mDiasVacMensuales_ = mFACTOR_VACACION
                mDiasVacAcumlados_ = mDiasVacAcumlados_ + (mDiasVacMensuales_ * mNumDiasVacaciones_)

                ' The vacation amount is the earned days times SueldoDiario: 5.72 days at 300
                ' gives about 1,716.
                Dim mdblMontoVacaciones_ As Double = (mDiasVacAcumlados_ * mTRABAJADOR_.SueldoDiario)
                Dim mdblMontoVacRestante_ As Double = _
                    .Item("20A").Total
                Dim mdblMontoPrimaVac As Double = mTRABAJADOR_.PrestacionPrimaVacacional / 100

                'Acumula Dias Vacaciones
                With .Item("DVAC")
                    ' The fractional days are added to DVAC, and 20A.Cap1 stores them.
                    ' p_21_PRIMA_VACACIONAL_PROPORCIONAL_FIN_ later prices the premium from that
                    ' same 20A.Cap1.
                    .Total = .Total + mDiasVacAcumlados_
                End With
                'Acumula Vacaciones
                .Item("20A").Cap1 = mDiasVacAcumlados_
                .Item("20A").Total = mdblMontoVacaciones_

                ' The whole vacation amount is taxable and added to PGR1. Unlike the captured
                ' branch, this one overwrites 20A.Total without reading its earlier value.
                With .Item("PGR1")
                    .Total = .Total + mdblMontoVacaciones_
                End With

                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                ' A captured 21 keeps its own basis, in this order: Cap1 days at f_pvaca, then
                ' Cap2 percent applied to the computed days, then the Cap3 amount. If all three
                ' are 0, the Total is left as it was.
                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then

                        .Item("21").Total = (.Item("21").Cap1 * mTRABAJADOR_.SueldoDiario) * (mTRABAJADOR_.f_pvaca / 100)
                        .Item("21").Cap2 = mTRABAJADOR_.f_pvaca

                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = (mDiasVacAcumlados_ * mTRABAJADOR_.SueldoDiario) * (.Item("21").Cap2 / 100)

                    ElseIf .Item("21").Cap3 <> 0 Then
                        .Item("21").Total = .Item("21").Cap3
                    End If
                Else
                    ' Without a capture, the premium is the computed days at f_pvaca: 5.72 days ×
                    ' 300 × 25 / 100 ≈ 429. Cap1 and Cap2 are filled with the days and the percent
                    ' used.
                    .Item("21").Cap1 = mDiasVacAcumlados_
                    .Item("21").Cap2 = mTRABAJADOR_.f_pvaca
                    .Item("21").Total = (mDiasVacAcumlados_ * mTRABAJADOR_.SueldoDiario) * (mTRABAJADOR_.f_pvaca / 100)
                End If

' Top_ is reached by the captured path, by EXTRA settlements and by the computed path. Only a
' positive premium is split, so a zero or negative 21 keeps its earlier EX21 and Exento values.
Top_:
                If .Item("21").Total > 0 Then
                    Dim mTopeExentoPrimaVac_ As Double
                    ' The cap is 15 daily units of UMA_Diario or SalarioMinimoDf, chosen by 21's
                    ' Exento_UMA. A daily value of 100 gives 1,500.
                    mTopeExentoPrimaVac_ = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                    If Not mANUALES_ Is Nothing Then

                        mCONCEPTO_RX = mANUALES_("EX21")
                        Dim mTopeExento_Real As Double
                        ' At the start of the year (IsAnioInicio) the full cap applies. Otherwise
                        ' the EX21 already accumulated this year is subtracted, floored at 0. With
                        ' a cap of 1,500, 1,200 accumulated and a premium of 500, the room is 300.
                        ' EX21 becomes 300 and 200 goes to PGR1.
                        If mPERIODO_.IsAnioInicio Then
                            mTopeExento_Real = mTopeExentoPrimaVac_
                        Else
                            mTopeExento_Real = mTopeExentoPrimaVac_ - mCONCEPTO_RX.AcumuladoAnual
                        End If
                        If mTopeExento_Real < 0 Then mTopeExento_Real = 0

                        ' When the room strictly exceeds the premium, it is all exempt. An exact
                        ' tie goes to the else branch, which produces the same split with nothing
                        ' added to PGR1.
                        If mTopeExento_Real > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = mTopeExento_Real
                            With .Item("PGR1")
                                .Total = .Total + (mCONCEPTOS_.Item("21").Total - mTopeExento_Real)
                            End With

                            .Item("21").Exento = mTopeExento_Real
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If

                    ' Without an annual collection the full cap is used with no reduction for
                    ' earlier EX21. Only the taxable excess is added to PGR1.
                    ElseIf .Item("21").Total > mTopeExentoPrimaVac_ Then
                        .Item("EX21").Total = mTopeExentoPrimaVac_
                        With .Item("PGR1")
                            .Total = .Total + (mCONCEPTOS_.Item("21").Total - mTopeExentoPrimaVac_)
                        End With

                        .Item("21").Exento = mTopeExentoPrimaVac_
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pays the remaining vacation balance as row 20B. Its days, prestacion and duracion come from
    ''' a capture, or, when PagaVac is "SI", from the first gdtVACACIONESSALDOS row for
    ''' ClaveTrabajador. Only the balance days are priced: 10 days at SueldoDiario 300 gives 3,000.
    ''' The whole amount is taxable, and nothing is added to PGR1.
    ''' </summary>
    Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            With mCONCEPTOS
                Dim drv() As DataRow

                ' These locals are Integer, so captured Cap values and table values are rounded to
                ' whole numbers on assignment. A captured 2.5 days becomes 2 under banker's
                ' rounding.
                Dim mSaldoVac As Integer = 0
                Dim mPrestacion As Integer = 0
                Dim mDuracion As Integer = 0

                If .Item("20B").Capturado Then
                    mSaldoVac = .Item("20B").Cap1
                    mPrestacion = .Item("20B").Cap2
                    mDuracion = .Item("20B").Cap3
                ElseIf mFINIQUITO.PagaVac = "SI" Then
                    drv = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & mFINIQUITO.ClaveTrabajador & "'")
                    ' With no matching row, all three values stay 0 and 20B ends at 0.
                    If drv.Length > 0 Then
                        mSaldoVac = drv(0).Item("SALDO")
                        mPrestacion = drv(0).Item("PRESTACION")
                        mDuracion = drv(0).Item("DURACION")

                        .Item("20B").Cap1 = mSaldoVac
                        .Item("20B").Cap2 = mPrestacion
                        .Item("20B").Cap3 = mDuracion
                    End If
                End If

                ' The values are written back in every case, so a capture is normalized to whole
                ' numbers. A row that is neither captured nor paid ends as all zeros.
                .Item("20B").Cap1 = mSaldoVac
                .Item("20B").Cap2 = mPrestacion
                .Item("20B").Cap3 = mDuracion

                .Item("20B").Total = mSaldoVac * mTRABAJADOR.SueldoDiario
                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Vacation premium. For captures, all-zero clears it; otherwise Cap3 as an amount comes first,
    ''' then Cap1 days at f_pvaca, then Cap2 percent of the 20A days. Captured premiums use the full
    ''' 15-unit cap, not reduced by annual EX21. EXTRA settlements are left untouched.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mFINIQUITO As CLS_FINIQUITO)

        Try

            With mCONCEPTOS

                If .Item("21").Capturado Then
                    ' An all-zero capture clears Total and Cap2 but leaves EX21 and the split to
                    ' the code below, which then marks 0 as exempt.
                    If .Item("21").Cap1 = 0 And .Item("21").Cap2 = 0 And .Item("21").Cap3 = 0 Then
                        .Item("21").Total = 0
                        .Item("21").Cap2 = 0
                    ElseIf .Item("21").Cap3 <> 0 Then
                        .Item("21").Total = .Item("21").Cap3
                    ElseIf .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = (.Item("21").Cap1 * mTRABAJADOR.SueldoDiario) * (mTRABAJADOR.f_pvaca / 100)
                        .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                    ElseIf .Item("21").Cap2 <> 0 Then
                        ' This path prices the 20A.Cap1 days stored by p_20A_VacacionesProporcion,
                        ' so that formula must run first. 5.72 days at SueldoDiario 300 with Cap2
                        ' 25 gives about 429.
                        .Item("21").Total = (.Item("20A").Cap1 * mTRABAJADOR.SueldoDiario) * (.Item("21").Cap2 / 100)
                    End If

                    Dim mTopeExentoPrimaVac_ As Double
                    ' The cap is 15 daily units of UMA_Diario or SalarioMinimoDf, chosen by 21's
                    ' Exento_UMA. This path does not add anything to PGR1.
                    mTopeExentoPrimaVac_ = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                    ' Above the cap, the cap is exempt and the rest taxable: with a cap of 1,500,
                    ' a premium of 2,000 leaves 500 as Gravado.
                    If .Item("21").Total > mTopeExentoPrimaVac_ Then
                        .Item("EX21").Total = mTopeExentoPrimaVac_
                        .Item("21").Exento = mTopeExentoPrimaVac_
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If

                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "EXTRA" Then
                    ' EXTRA settlements jump to the end and keep row 21 exactly as
                    ' p_20A_VacacionesProporcion left it.
                    GoTo _montos
                Else


                    If .Item("21").Capturado Then
                        .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                        Me.p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, _
                                                            mPERIODO, _
                                                            mCONCEPTOS, _
                                                            mCONCEPTOSANUALES)
                    Else
                        ' An uncaptured premium is recomputed from the 20A days, overwriting the
                        ' Total, Cap values and split that p_20A_VacacionesProporcion set for row
                        ' 21. PGR1 is not corrected here.
                        Me.p_21_PRIMA_VACACIONAL_PROPORCIONAL_FIN_(mTRABAJADOR, _
                                                                   mPERIODO, _
                                                                   mCONCEPTOS, _
                                                                   mCONCEPTOSANUALES)
                    End If

                End If


_montos:


            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes an uncaptured vacation premium from the 20A days, or from the 20 and 20A amounts
    ''' when there are no days. It then splits the premium against the 15-unit cap less this year's
    ''' EX21 accumulation. It writes 21's Total, Cap1 to Cap3, Exento and Gravado, and EX21. It does
    ''' not touch PGR1.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                Dim mTopeExentoPrimaVac_ As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                Dim mCONCEPTO_RX As CLS_CONCEPTO

                Dim mTopeExento_Real As Double
                Dim mTopeExento_Acum As Double = 0

                ' The first value here is the 20A.Cap1 day count, not a cap. 5.72 days ×
                ' SueldoDiario 300 × f_pvaca 25 / 100 gives about 429. Cap1 keeps the days and
                ' Cap3 is cleared.
                mTopeExento_Acum = .Item("20A").Cap1
                If mTopeExento_Acum <> 0 Then
                    .Item("21").Total = (mTopeExento_Acum * mTRABAJADOR.SueldoDiario) * (mTRABAJADOR.f_pvaca / 100)
                    .Item("21").Cap1 = mTopeExento_Acum
                    .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                    .Item("21").Cap3 = 0
                Else
                    ' Without 20A days, the premium is f_pvaca percent of the 20 and 20A amounts.
                    ' A row 20 Total of 2,000 at 25 percent gives 500, and Cap3 records the 2,000
                    ' base.
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                    .Item("21").Cap1 = 0
                    .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                    .Item("21").Cap3 = .Item("20").Total + .Item("20A").Total
                End If

                If Not mCONCEPTOSANUALES Is Nothing Then

                    mCONCEPTO_RX = mCONCEPTOSANUALES("EX21")

                    ' The yearly room is the full cap at the start of the year. Otherwise it is
                    ' the cap less EX21.AcumuladoAnual, floored at 0 on the next line.
                    If mPERIODO.IsAnioInicio Then
                        mTopeExento_Real = mTopeExentoPrimaVac_
                    Else
                        mTopeExento_Real = mTopeExentoPrimaVac_ - CType(mCONCEPTO_RX, CLS_CONCEPTO).AcumuladoAnual
                    End If

                    If mTopeExento_Real < 0 Then mTopeExento_Real = 0

                    ' There are three outcomes. Room above the premium makes it all exempt;
                    ' positive room smaller than the premium exempts only the room; zero room
                    ' leaves it all taxable. With room 300 and a premium of 429, Exento is 300 and
                    ' Gravado 129.
                    If mTopeExento_Real > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                    ElseIf mTopeExento_Real > 0 Then
                        .Item("EX21").Total = mTopeExento_Real
                        .Item("21").Exento = mTopeExento_Real
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                    Else
                        .Item("EX21").Total = 0
                        .Item("21").Exento = 0
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If

                ' Without annual data the full cap applies. A zero or negative premium falls
                ' through to the last branch, which sets it as fully exempt.
                ElseIf .Item("21").Total > mTopeExentoPrimaVac_ And .Item("21").Total > 0 Then

                    .Item("EX21").Total = mTopeExentoPrimaVac_
                    .Item("21").Exento = mTopeExentoPrimaVac_
                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                Else
                    .Item("EX21").Total = .Item("21").Total
                    .Item("21").Exento = .Item("21").Total
                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes row 30 from captured days (Cap1 × SueldoDiario) or a captured amount (Cap2), or
    ''' proportionally from the days worked this year. The proportional count runs from 1 January of
    ''' FechaBaja's year, or from FechaIngreso if later, to FechaBaja, less absences, times
    ''' PrestacionAguinaldo / 365. The exempt part is 30 daily units less this year's EX30
    ''' accumulation, floored at 0. EXTRA settlements keep the existing Total and only redo the
    ''' split.
    ''' </summary>
    Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mFINIQUITO As CLS_FINIQUITO)

        Dim mTRABAJADOR_ As CLS_TRABAJADOR

        Dim mFechaIniTemp_ As Date
        Dim mNumDiasAguinaldo_ As Integer
        Dim mFactorAguinaldo_ As Double

        Dim mDiasAguinaldoCalculado_ As Double
        Dim mMontoAguinaldo_ As Double
        Dim mTopeExento_ As Double


        Try
            With mCONCEPTOS
                mTRABAJADOR_ = mTRABAJADOR


                If .Item("30").Capturado Then
                    ' Cap1 takes priority over Cap2. A capture with both at 0 sets the Total to 0
                    ' rather than computing it.
                    If .Item("30").Cap1 <> 0 Then

                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR_.SueldoDiario

                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If

                Else

                    'Metodo v1.5A
                    If mFINIQUITO.ClaveFiniquito.Trim = "EXTRA" Then
                        ' The jump lands on _montos inside this same Else, so the exempt split
                        ' below still runs on the existing Total.
                        GoTo _montos
                    End If

                    ' This start uses FechaBaja's year, while p_20A_VacacionesProporcion starts
                    ' from the current calendar year.
                    mFechaIniTemp_ = "01/01/" & mFINIQUITO.FechaBaja.Year.ToString

                    If mFINIQUITO.FechaIngreso >= mFechaIniTemp_ Then
                        mFechaIniTemp_ = mFINIQUITO.FechaIngreso
                    End If

                    Dim mAusentismos As DataTable
                    Dim mdatos As String
                    Dim mDiasAusentismos As Integer = 0

                    mAusentismos = mTRABAJADOR_.GetAusentismos
                    ' Types F, P, X and S each count as one absence day in the window. Without an
                    ' ausentismo table, no days are deducted.
                    If Not mAusentismos Is Nothing Then
                        mdatos = "(fecha_ausentismo>=#" & Format(mFechaIniTemp_, "MM/dd/yyyy") & "#)" & _
                            " AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#)" & _
                            " AND (tipo_ausentismo IN ('F','P','X','S'))"
                        mDiasAusentismos = mAusentismos.Select(mdatos).Length
                    End If

                    Dim mDiasIncap As Integer = 0

                    If Not gdtINCAPACIDADES Is Nothing Then
                        mdatos = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR_.Clave & "')" & _
                             " and (fecha>='" & Format(mFechaIniTemp_, "dd/MM/yyyy") & "'" & _
                             " and fecha<='" & Format(mFINIQUITO.FechaBaja, "dd/MM/yyyy") & "')"
                        mDiasIncap = gdtINCAPACIDADES.Select(mdatos).Length
                    End If

                    ' The day count includes both ends and subtracts absences. 1 January to 30
                    ' June is 181 days; with 3 absences it becomes 178.
                    mNumDiasAguinaldo_ = DateDiff( _
                                    DateInterval.Day, _
                                    mFechaIniTemp_, _
                                    mFINIQUITO.FechaBaja, _
                                    FirstDayOfWeek.Sunday, _
                                    FirstWeekOfYear.Jan1) + 1 - mDiasAusentismos

                    ' The daily rate is the yearly PrestacionAguinaldo over 365. At 15 days a year
                    ' and 178 days, the worker earns 15 / 365 × 178 ≈ 7.32 days, and 7.32 ×
                    ' SueldoDiario 300 ≈ 2,195.
                    mFactorAguinaldo_ = mTRABAJADOR_.PrestacionAguinaldo / 365

                    Dim mDiasAgui_ = mNumDiasAguinaldo_

                    mDiasAguinaldoCalculado_ = mFactorAguinaldo_ * mDiasAgui_

                    mMontoAguinaldo_ = mDiasAguinaldoCalculado_ * mTRABAJADOR_.SueldoDiario

                    ' Cap1 records the computed days, not the amount, so a later reader sees 7.32
                    ' rather than 2,195.
                    .Item("30").Cap1 = mFactorAguinaldo_ * mDiasAgui_

                    .Item("30").Total = mMontoAguinaldo_

_montos:
                End If

                ' The cap is 30 daily units of UMA_Diario or SalarioMinimoDf, chosen by 30's
                ' Exento_UMA. A daily value of 100 gives 3,000 before the yearly deduction.
                mTopeExento_ = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

                ' The EX30 already accumulated this year in mANUALES reduces the room: 3,000 less
                ' 1,000 leaves 2,000.
                mTopeExento_ = mTopeExento_ - mANUALES("EX30").AcumuladoAnual
                mTopeExento_ = IIf(mTopeExento_ < 0, 0, mTopeExento_)

                ' With room 2,000, a Total of 2,500 gives Exento 2,000 and Gravado 500, while a
                ' Total of 1,500 is fully exempt. Row 30 adds nothing to PGR1 here.
                If .Item("30").Total > mTopeExento_ And mTopeExento_ > 0 Then
                    .Item("EX30").Total = mTopeExento_
                    .Item("30").Exento = mTopeExento_
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf .Item("30").Total < mTopeExento_ And mTopeExento_ > 0 Then
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento

                ElseIf mTopeExento_ = 0 Then
                    .Item("EX30").Total = 0
                    .Item("30").Exento = 0
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets row 32's days (Cap1) and Total. Non-F05 settlements use a capture or the first nonzero
    ''' of AntiguedadMonto, IndemnizacionMeses, IndeminizacionDias and AntiguedadDias, priced at
    ''' SueldoDiario. F05 settlements ignore the capture and use the same sources with 32.Cap3 as
    ''' the daily rate. No exempt split is done here; c_EXENTOS_INDEMNIZACION_ runs later in
    ''' ProcesarCalculoFiniquito.
    ''' </summary>
    Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim mConcepto As CLS_CONCEPTO
            mConcepto = mCONCEPTOS("32")

            ' For a capture, Cap1 is days at SueldoDiario, Cap2 and Cap3 are amounts, and all
            ' zeros clears the Total.
            If mConcepto.Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                If mConcepto.Cap1 <> 0 Then
                    mConcepto.Total = mConcepto.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mConcepto.Cap2 <> 0 Then
                    mConcepto.Total = mConcepto.Cap2
                ElseIf mConcepto.Cap3 <> 0 Then
                    mConcepto.Total = mConcepto.Cap3
                Else
                    mConcepto.Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito <> "F05" Then
                    ' The sources are tried in a fixed order, and if all four are 0 the row keeps
                    ' its earlier Cap1 and Total.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then

                        ' The amount path computes days backwards: 30,000 at SueldoDiario 300
                        ' gives Cap1 = 100.
                        mConcepto.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        mConcepto.Total = mFINIQUITO.AntiguedadMonto

                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then

                        ' Months count as 30 days each: 3 months give Cap1 = 90 and, at
                        ' SueldoDiario 300, a Total of 27,000.
                        mConcepto.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        mConcepto.Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario

                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then

                        mConcepto.Cap1 = mFINIQUITO.IndeminizacionDias
                        mConcepto.Total = (mFINIQUITO.IndeminizacionDias) * mTRABAJADOR.SueldoDiario

                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then

                        mConcepto.Cap1 = mFINIQUITO.AntiguedadDias
                        mConcepto.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario

                    End If
                Else
                    ' Same order as above, but the daily rate comes from 32.Cap3. With Cap3 at 0,
                    ' the day-based totals come out 0.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then

                        mConcepto.Cap1 = mFINIQUITO.AntiguedadMonto / mConcepto.Cap3
                        mConcepto.Total = mFINIQUITO.AntiguedadMonto

                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then

                        mConcepto.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        mConcepto.Total = (mFINIQUITO.IndemnizacionMeses * 30) * mConcepto.Cap3

                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then

                        mConcepto.Cap1 = mFINIQUITO.IndeminizacionDias
                        mConcepto.Total = (mFINIQUITO.IndeminizacionDias) * mConcepto.Cap3

                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then

                        mConcepto.Cap1 = mFINIQUITO.AntiguedadDias
                        mConcepto.Total = mFINIQUITO.AntiguedadDias * mConcepto.Cap3

                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Row 32A is a captured Cap1 or Cap2 amount, or SueldoDiario × (AntiguedadDias / 365) ×
    ''' (Antiguedad × 365). With AntiguedadDias 20 and Antiguedad 5, the days are 20 / 365 × 1,825 =
    ''' 100, so at SueldoDiario 300 the Total is 30,000. The whole amount is taxable and added to
    ''' PGR3.
    ''' </summary>
    Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mFINIQUITO As CLS_FINIQUITO)

        Dim mTopeExento_Diario As Double

        Try
            With mCONCEPTOS
                mTopeExento_Diario = IIf(mCONCEPTOS("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' A capture with both Cap1 and Cap2 at 0 clears the row instead of computing it.
                If mCONCEPTOS("32A").Capturado Then

                    If mCONCEPTOS("32A").Cap1 <> 0 Then
                        mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap1
                    ElseIf mCONCEPTOS("32A").Cap2 <> 0 Then
                        mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap2

                    Else
                        mCONCEPTOS("32A").Total = 0
                    End If

                Else
                    mCONCEPTOS("32A").Cap1 = (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
                End If

                ' 32A adds to PGR3 rather than PGR1, so it does not enter the running sum that the
                ' other perceptions in this class build.
                With .Item("PGR3")
                    .Total = .Total + mCONCEPTOS.Item("32A").Total
                End With

                mCONCEPTOS("32A").Exento = 0
                mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_32A_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Row 32B changes only when captured, taking Cap1 as the amount. Otherwise it keeps its
    ''' existing Total, and no exempt or taxable split is set here.
    ''' </summary>
    Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("32B").Capturado Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Row 33 prices seniority with the daily rate limited to twice the UMA_Diario or
    ''' SalarioMinimoDf value, chosen by AplicaUma. A captured Cap1 is days at that limited rate,
    ''' and Cap2 is an amount. Uncaptured, only workers with Antiguedad of 15 or more get a value,
    ''' which is rate × PrimaAntiguedad × Antiguedad. Other workers keep the existing Total.
    ''' </summary>
    Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            Dim mTopeExentoDiario As Double

            mTopeExentoDiario = IIf(mCONCEPTOS("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            If mCONCEPTOS("33").Capturado Then   'OK
                If mCONCEPTOS("33").Cap1 <> 0 Then
                    ' With a daily value of 100, the limit is 200. SueldoDiario 300 is priced at
                    ' 200 and SueldoDiario 150 at 150.
                    If mTRABAJADOR.SueldoDiario > mTopeExentoDiario * 2 Then
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * (mTopeExentoDiario * 2)
                    Else
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If

                ElseIf mCONCEPTOS("33").Cap2 <> 0 Then
                    mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap2
                Else
                    mCONCEPTOS("33").Total = 0
                End If
            Else
                If mTRABAJADOR.Antiguedad >= 15 Then
                    ' Example: limit 200, PrimaAntiguedad 12 and Antiguedad 16 give 200 × 12 × 16
                    ' = 38,400, and Cap1 records the 12.
                    If mTRABAJADOR.SueldoDiario > mTopeExentoDiario * 2 Then
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = (mTopeExentoDiario * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                    Else
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                    End If

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Row 40 is a captured amount from the first nonzero Cap, or a computed amount. The computed
    ''' amount is days × SueldoDiario × a factor, PremioPuntualidadCp when CategoriaFactor is "C"
    ''' and PremioPuntualidadSp otherwise. Paid days are capped at 15 for Categoria starting with
    ''' "Q" and at 6 otherwise. Non-paid days are then subtracted, floored at 0. Any DIASF or DIASS
    ''' days zero the premium. The whole amount is taxable.
    ''' </summary>
    Function p_40_PremioPuntualidad_fin(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            'ok
            Dim mTopeExentoDiario As Double = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            With mCONCEPTOS("40")
                Dim mdblMontoCalculado_ As Double
                Dim mdblFactor_ As Double
                Dim mdblDiasTrabajados_ As Double

                'jalo dias a proyectar (15,30)
                Dim mDiasDelMes As Double = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 15, 6)

                'jalo factor de asistencia y checo si aplica o no
                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    mdblFactor_ = gPARAMS02.PremioPuntualidadCp
                Else
                    mdblFactor_ = gPARAMS02.PremioPuntualidadSp
                End If

                If .Capturado Then ' si esta capturado el renglon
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
                    'suma el numero de dias con los que paga en caso de que pase de (Jalo Dias a pagar (15,30))
                    mdblDiasTrabajados_ = mCONCEPTOS("DVIG").Total + _
                                             mCONCEPTOS("20").Cap1 + _
                                             mCONCEPTOS("DPEND").Total + _
                                             mCONCEPTOS("DIASC").Total + _
                                             mCONCEPTOS("DIASZ").Total + _
                                             mCONCEPTOS("SEPD").Total

                    ' The cap comes before the subtractions. A "Q" period with 14 DVIG and 3 DPEND
                    ' is capped to 15, and then 2 DINCAP leave 13 days.
                    mdblDiasTrabajados_ = IIf(mdblDiasTrabajados_ > mDiasDelMes, mDiasDelMes, mdblDiasTrabajados_)

                    'resto y le reporto y resto a los dias de No pago
                    mdblDiasTrabajados_ = mdblDiasTrabajados_ - mCONCEPTOS("DINCAP").Total
                    ' DIASS is subtracted here and also zeroes the whole premium further down, so
                    ' it affects the result both ways.
                    mdblDiasTrabajados_ = mdblDiasTrabajados_ - mCONCEPTOS("DIASJ").Total
                    mdblDiasTrabajados_ = mdblDiasTrabajados_ - mCONCEPTOS("DIASR").Total
                    mdblDiasTrabajados_ = mdblDiasTrabajados_ - mCONCEPTOS("DIASS").Total
                    mdblDiasTrabajados_ = mdblDiasTrabajados_ - mCONCEPTOS("DIASX").Total

                    'vuelvo a checar para que si me da menos de cero me lo ponga en cero
                    mdblDiasTrabajados_ = IIf(mdblDiasTrabajados_ < 0, 0, mdblDiasTrabajados_)

                    'multiploco los dias * sueldo Diario
                    mdblMontoCalculado_ = mTRABAJADOR.SueldoDiario * mdblDiasTrabajados_

                    'Multiplico y calculo el monto Exento
                    .Total = (mdblMontoCalculado_ * mdblFactor_)

                    'checo si falto con Incapacidas o Permisos Sin Goce y les manda cero el calculo

                    If (mCONCEPTOS("DIASF").Total + mCONCEPTOS("DIASS").Total) > 0 Then
                        ' This check runs after the amount is computed, so one DIASF or DIASS day
                        ' cancels the whole premium whatever the day count.
                        .Total = 0
                    End If

                End If

                ' Exento is fixed at 0 for both captured and computed values, so Gravado always
                ' equals Total.
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad_fin : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Row 41 counts days exactly as p_40_PremioPuntualidad_fin does. It prices them at the
    ''' UMA_Diario or SalarioMinimoDf value chosen by AplicaUma rather than SueldoDiario. The factor
    ''' is PremioAsistenciaCp or PremioAsistenciaSp, chosen by CategoriaFactor. Unlike row 40, DIASF
    ''' days do not cancel it. A capture takes the first nonzero Cap, and the whole amount is
    ''' taxable.
    ''' </summary>
    Function p_41_PremioAsistencia_Fin(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            'ok
            Dim mTopeExentoDiario As Double = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            With mCONCEPTOS("41")
                Dim mdblMontoCalculado_ As Double
                Dim mdblDiasTrabajados_ As Double

                'jalo dias a proyectar (15,30)
                Dim mDiasDelMes As Double = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 15, 6)

                If .Capturado Then ' si esta capturado el renglon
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
                    'suma el numero de dias con los que paga en caso de que pase de (Jalo Dias a pagar (15,30))
                    mdblDiasTrabajados_ = mCONCEPTOS("DVIG").Total + _
                                             mCONCEPTOS("20").Cap1 + _
                                             mCONCEPTOS("DPEND").Total + _
                                             mCONCEPTOS("DIASC").Total + _
                                             mCONCEPTOS("DIASZ").Total + _
                                             mCONCEPTOS("SEPD").Total

                    ' The paid days are capped at 15 or 6 before the non-paid days come off. The
                    ' result is floored at 0 a few lines below.
                    mdblDiasTrabajados_ = IIf(mdblDiasTrabajados_ > mDiasDelMes, mDiasDelMes, mdblDiasTrabajados_)

                    'resto y le reporto y resto a los dias de No pago
                    mdblDiasTrabajados_ = mdblDiasTrabajados_ - mCONCEPTOS("DINCAP").Total
                    mdblDiasTrabajados_ = mdblDiasTrabajados_ - mCONCEPTOS("DIASJ").Total
                    mdblDiasTrabajados_ = mdblDiasTrabajados_ - mCONCEPTOS("DIASR").Total
                    mdblDiasTrabajados_ = mdblDiasTrabajados_ - mCONCEPTOS("DIASS").Total
                    mdblDiasTrabajados_ = mdblDiasTrabajados_ - mCONCEPTOS("DIASX").Total

                    'vuelvo a checar para que si me da menos de cero me lo ponga en cero
                    mdblDiasTrabajados_ = IIf(mdblDiasTrabajados_ < 0, 0, mdblDiasTrabajados_)

                    'multiploco los dias * sueldo Diario
                    mdblMontoCalculado_ = mTopeExentoDiario * mdblDiasTrabajados_

                    'jalo factor de asistencia
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        ' With 13 days, a daily value of 100 and a factor of 0.1, the Total is 13
                        ' × 100 × 0.1 = 130.
                        .Total = (mdblMontoCalculado_ * gPARAMS02.PremioAsistenciaCp)
                    Else
                        .Total = (mdblMontoCalculado_ * gPARAMS02.PremioAsistenciaSp)
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia_Fin : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Row 44 is the captured amount, or the mSALDOS("54") balance plus this run's row 42 Total,
    ''' and it is entirely exempt. This formula assigns EX44 rather than adding to it.
    ''' p_44A_LiquidacionFondoAhorroEmpresa then adds its own exempt amount, so this one must run
    ''' first in each settlement.
    ''' </summary>
    Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS("44")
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
                    ' A captured amount is treated as fully exempt, and Gravado is not written
                    ' here.
                    .Exento = .Total
                    mCONCEPTOS("EX44").Total = .Exento
                Else
                    ' Without a 54 balance, row 42 is added to whatever Total and Exento the row
                    ' already held.
                    If Not mSALDOS("54") Is Nothing Then
                        .Total = mSALDOS("54").Saldo
                        .Exento = mSALDOS("54").Saldo
                    End If
                    ' A balance of 5,000 and a row 42 Total of 200 give 44 Total and Exento of
                    ' 5,200.
                    .Total = .Total + mCONCEPTOS("42").Total
                    .Exento = .Exento + mCONCEPTOS("42").Total

                    mCONCEPTOS("EX44").Total = .Exento

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Row 44A works like row 44 but uses the 54A balance, and it adds its exempt amount to EX44.
    ''' If 44 left EX44 at 5,200 and 44A comes to 3,200, EX44 ends at 8,400. Row 42 is added here
    ''' too, so it counts once in each of the two rows.
    ''' </summary>
    Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS("44A")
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
                    .Exento = .Total
                    ' The += relies on p_44_LiquidacionFondoAhorroTrabajador having already
                    ' assigned EX44 in this run.
                    mCONCEPTOS("EX44").Total += .Exento
                Else
                    If Not mSALDOS("54A") Is Nothing Then
                        .Total = mSALDOS("54A").Saldo
                        .Exento = mSALDOS("54A").Saldo
                    End If
                    .Total = .Total + mCONCEPTOS("42").Total
                    .Exento = .Exento + mCONCEPTOS("42").Total

                    mCONCEPTOS("EX44").Total += .Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Row 45 is priced over the paid days less every non-paid type. When the day count is not
    ''' positive, nothing is written. The exempt cap is the daily value × 30.4, rounded, then spread
    ''' over the days of FechaInicial's month and scaled to the paid days. The exempt part is also
    ''' copied to rows 49 and EX49.
    ''' </summary>
    Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS

                Dim mTopeExentoDiario As Double
                Dim mDiasQuincena As Integer
                Dim mTopeExento As Double

                ' DVIG, DFXV, DPEND and DIASC are the paid days. Every absence, incapacity, permit
                ' and suspension type is subtracted from that sum.
                Dim mACEDias As Double = .Item("DVIG").Total + .Item("DFXV").Total + .Item("DPEND").Total + .Item("DIASC").Total
                mACEDias = mACEDias - .Item("DINCAP").Total
                mACEDias = mACEDias - .Item("DIASF").Total
                mACEDias = mACEDias - .Item("DIASJ").Total
                mACEDias = mACEDias - .Item("DIASM").Total
                mACEDias = mACEDias - .Item("DIAST").Total
                mACEDias = mACEDias - .Item("DIASP").Total
                mACEDias = mACEDias - .Item("DIASR").Total
                mACEDias = mACEDias - .Item("DIASS").Total
                mACEDias = mACEDias - .Item("DIASX").Total

                If mACEDias > 0 Then
                    ' The divisor is the number of days in FechaInicial's month, 28 to 31, even
                    ' for a shorter period.
                    mDiasQuincena = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    mTopeExentoDiario = CDbl(IIf(.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30.4
                    ' The rounding is custom: a fraction above .5 rounds up, and .5 or less rounds
                    ' down. 3,040.5 becomes 3,040, and 3,040.51 becomes 3,041.
                    If mTopeExentoDiario - Decimal.Truncate(mTopeExentoDiario) > 0.5 Then
                        mTopeExentoDiario = Decimal.Truncate(mTopeExentoDiario) + 1
                    Else
                        mTopeExentoDiario = Decimal.Truncate(mTopeExentoDiario)
                    End If
                    ' A daily value of 100 gives 3,040. In a 30-day month with 15 days, the cap is
                    ' 3,040 / 30 × 15 ≈ 1,520, rounded the same way.
                    mTopeExentoDiario = mTopeExentoDiario / mDiasQuincena * mACEDias
                    If mTopeExentoDiario - Decimal.Truncate(mTopeExentoDiario) > 0.5 Then
                        mTopeExentoDiario = Decimal.Truncate(mTopeExentoDiario) + 1
                    Else
                        mTopeExentoDiario = Decimal.Truncate(mTopeExentoDiario)
                    End If

                    ' Because this is an Or, a nonzero Cap1 is used as the amount even when
                    ' Capturado is false.
                    If .Item("45").Capturado Or .Item("45").Cap1 <> 0 Then

                        .Item("45").Total = .Item("45").Cap1

                        ' A captured amount above the cap is split: with a cap of 1,520, a Cap1 of
                        ' 2,000 gives Exento 1,520 and Gravado 480.
                        mTopeExento = IIf(.Item("45").Total <= mTopeExentoDiario, .Item("45").Total, mTopeExentoDiario)

                        .Item("45").Exento = mTopeExento
                        .Item("45").Gravado = .Item("45").Total - mTopeExento
                        ' The same exempt figure goes to EX49 and 49.Exento. 49.Gravado is
                        ' recomputed from row 49's existing Total, which this formula does not
                        ' set.
                        .Item("EX49").Total = mTopeExento
                        .Item("49").Exento = mTopeExento

                        .Item("49").Gravado = .Item("49").Total - .Item("49").Exento

                    Else
                        Dim mVales_ As Double = 0
                        .Item("45").Total = 0
                        Dim mDBL As Double = 0
                        ' The factor is ValesDespensaSp when TipoTrabajador starts with "S" and
                        ' ValesDespensaCp otherwise.
                        If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                            mDBL = gPARAMS02.ValesDespensaSp
                        Else
                            mDBL = gPARAMS02.ValesDespensaCp
                        End If
                        ' SueldoDiario 300, 15 days and a factor of 0.1 give 450 before rounding.
                        mVales_ = mTRABAJADOR.SueldoDiario * mACEDias * mDBL

                        If mVales_ - Decimal.Truncate(mVales_) > 0.5 Then
                            mVales_ = Decimal.Truncate(mVales_) + 1
                        Else
                            mVales_ = Decimal.Truncate(mVales_)
                        End If

                        ' Computed vouchers are limited to the cap, so the computed path always
                        ' ends fully exempt with Gravado 0.
                        If mVales_ > mTopeExentoDiario Then mVales_ = mTopeExentoDiario
                        .Item("45").Total = mVales_

                        mTopeExento = IIf(.Item("45").Total <= mTopeExentoDiario, .Item("45").Total, mTopeExentoDiario)

                        .Item("45").Exento = mTopeExento
                        .Item("45").Gravado = .Item("45").Total - mTopeExento
                        .Item("EX49").Total = mTopeExento
                        .Item("49").Exento = mTopeExento

                        .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Row 49Y is the captured first nonzero Cap, or the mSALDOS("64") balance when not captured.
    ''' Without that balance, the row keeps its existing Total. No exempt or taxable split is set.
    ''' </summary>
    Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS("49Y")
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
                    If Not mSALDOS("64") Is Nothing Then
                        .Total = mSALDOS("64").Saldo
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Row 49Z changes only when captured, taking the first nonzero Cap or 0. When not captured it
    ''' is left as it was.
    ''' </summary>
    Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS("49Z")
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

            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Row 818 is the captured Cap1. When not captured, and only if the year's accumulated row 60
    ''' is nonzero, it is three days of SueldoDiario limited to 350. SueldoDiario 100 gives 300, and
    ''' SueldoDiario 150 gives 350. Otherwise the Total is left as it was.
    ''' </summary>
    Function p_818_UNIFORME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("818").Capturado Then

                    .Item("818").Total = .Item("818").Cap1

                ElseIf mANUALES.Item("60").AcumuladoAnual <> 0 Then
                    .Item("818").Total = IIf(mTRABAJADOR.SueldoDiario * 3 < 350, mTRABAJADOR.SueldoDiario * 3, 350)
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_818_UNIFORME_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region ":::: DEDUCCIONES ::::"

    ''' <summary>
    ''' Projects the run's PGR1 to gPARAMS02.DiasProyecta days and picks tables 113 and 115 by the
    ''' projected amount. It computes tax and credit for the projected period and scales both back
    ''' to the paid days DVIG + DVAC + DPEND. Tax minus credit goes to 51 when positive; otherwise
    ''' it goes to 51A as a negative amount. A captured IMP1, CRED, 51 or 51A replaces its computed
    ''' value.
    ''' </summary>
    Overridable Function d_51_ISPT_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODO_ As CLS_PERIODO
        Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS

        Dim mLimiteInferior As Double
        Dim mCuotaFija As Double
        Dim mFactor As Double
        Dim mImpuesto As Double
        Dim mACEDias As Double
        Dim mACEPercepciones As Double
        Dim mACEPercepciones_A As Double
        Dim mCREDITO As Double
        Dim mIMPUESTO_AL_CREDITO As Double

        Try

            Dim mDiasProyecta As Double = gPARAMS02.DiasProyecta

            mTRABAJADOR_ = mTRABAJADOR
            With mCONCEPTOS
                mCONCEPTOS_ = mCONCEPTOS
                mPERIODO_ = mPERIODO
                mANUALES_ = mANUALES

                'ok
                mACEDias = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total
                mACEPercepciones = mANUALES_.Item("DVIG").AcumuladoMensual + _
                                    mANUALES_.Item("DVAC").AcumuladoMensual + _
                                    mANUALES_.Item("DPEND").AcumuladoMensual

                ' At month end, the month's accumulated PGR1 plus this run's PGR1 is used without
                ' projection. Otherwise the run is projected: 1,500 over 10 days with DiasProyecta
                ' 30.4 gives 4,560.
                If mPERIODO.IsMesFin Then
                    mACEPercepciones_A = mANUALES_.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total
                ElseIf mACEDias > 0 Then
                    mACEPercepciones_A = ((.Item("PGR1").Total / mACEDias) * mDiasProyecta)
                Else
                    mACEPercepciones_A = 0
                End If

                ' A captured PGR1 replaces the Total and is always projected, even at month end.
                ' The first nonzero of Cap1, Cap2 and Cap3 wins.
                If .Item("PGR1").Cap1 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    mACEPercepciones_A = ((.Item("PGR1").Total / mACEDias) * mDiasProyecta)
                ElseIf .Item("PGR1").Cap2 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap2
                    mACEPercepciones_A = ((.Item("PGR1").Total / mACEDias) * mDiasProyecta)
                ElseIf .Item("PGR1").Cap3 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap3
                    mACEPercepciones_A = ((.Item("PGR1").Total / mACEDias) * mDiasProyecta)
                End If
                ' With no paid days, a captured PGR1 would divide by zero above. The projection is
                ' reset to 0 here, so the tables are looked up at 0.
                If mACEDias <= 0 And (.Item("PGR1").Cap1 <> 0 Or .Item("PGR1").Cap2 <> 0 Or .Item("PGR1").Cap3 <> 0) Then mACEPercepciones_A = 0

                Dim mTablaISR As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mACEPercepciones_A)
                Dim mTablaSUBSIDIO As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mACEPercepciones_A)
                Dim mTablaCredio As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mACEPercepciones_A)

                mLimiteInferior = mTablaISR.LimiteInferior
                mCuotaFija = mTablaISR.CuotaFija
                mFactor = mTablaISR.Excedente / 100
                ' With a lower limit of 4,000, a fixed amount of 200 and a 10 percent excess rate,
                ' 4,560 gives 560 × 0.10 + 200 = 256 for the projected period.
                mImpuesto = ((mACEPercepciones_A - mLimiteInferior) * mFactor) + mCuotaFija

                ' The projected tax is scaled back to the paid days: 256 / 30.4 × 10 ≈ 84.21.
                .Item("IMP1").Total = (mImpuesto / mDiasProyecta) * mACEDias

                If .Item("IMP1").Capturado Then
                    .Item("IMP1").Total = .Item("IMP1").Cap1
                End If

                ' SUBS is cleared, and no subsidy amount is assigned by this formula.
                .Item("SUBS").Total = 0

                mCREDITO = mTablaCredio.CuotaFija
                ' The credit's fixed amount is scaled the same way as the tax: a credit of 300
                ' gives 300 / 30.4 × 10 ≈ 98.68 for 10 days.
                .Item("CRED").Total = (mCREDITO / mDiasProyecta) * mACEDias

                If .Item("CRED").Capturado Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                End If

                ' A tax of 84.21 and a credit of 98.68 give −14.47, so 51 is 0 and 51A holds
                ' −14.47.
                mIMPUESTO_AL_CREDITO = (.Item("IMP1").Total - .Item("CRED").Total)
                If mIMPUESTO_AL_CREDITO > 0 Then
                    .Item("51").Total = mIMPUESTO_AL_CREDITO
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    .Item("51A").Total = mIMPUESTO_AL_CREDITO
                End If

                If .Item("51").Capturado Then
                    .Item("51").Total = .Item("51").Cap1
                End If
                If .Item("51A").Capturado Then
                    .Item("51A").Total = .Item("51A").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_FIN_ (" & mTRABAJADOR_.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Passes the settlement's AplicaPagoSubs flag to CalculaISRFiniquitoIncisoC, which does the
    ''' tax work. A failure there is shown by this wrapper and does not stop
    ''' ProcesarCalculoFiniquito.
    ''' </summary>
    Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal AplicaPagoSubs As Boolean)

        Try

            Call CalculaISRFiniquitoIncisoC(mTRABAJADOR, _
                                   mPERIODO, _
                                   mCONCEPTOS, _
                                   mANUALES, _
                                   AplicaPagoSubs)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Row 52 is computed from SueldoIntegrado and the newest dbPORCIMSS row. Five parts are
    ''' summed. The cpt percent applies to the wage above three daily units. The pdt and crpt
    ''' percents apply to the full integrated wage. The ivt and cvt percents apply to the wage
    ''' limited to ivst and cvst daily units. Each part is multiplied by its day count. Workers at
    ''' or below SalarioMinimoDf get 0 in 52 and the sum in PCOSM. A captured row uses Cap1.
    ''' </summary>
    Function d_52_Imss_fin(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEPTO_RX As CLS_CONCEPTO
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS

        Dim mSueldoIntegrado_ As Double
        Dim mSalarioMinExento_ As Double
        Dim drv() As DataRow = Nothing
        Dim drw As DataRow
        Dim mSND_IMSS, mSND_PATRON, mSND_INFO As Double
        Dim mPorExece, mPorExecePat As Double
        Dim mVecesMaxExce, mVecesMaxCic As Integer

        Dim mFactorConversionImss As Double

        Try

            mCONCEPTOS_ = mCONCEPTOS
            With mCONCEPTOS_
                mTRABAJADOR_ = mTRABAJADOR
                mANUALES_ = mANUALES
                ' The daily unit is UMA_Diario when row 52's AplicaUma is "SI", otherwise
                ' SalarioMinimoDf, and it is used for both the three-unit threshold and the
                ' limits.
                mFactorConversionImss = IIf(.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                mSalarioMinExento_ = IIf(.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim mdiasDelmes As Double = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                Dim mFaltasSemana_ As Double = mANUALES_.Item("DAUS").AcumuladoMensual - mANUALES_.Item("DIASP").AcumuladoMensual
                mFaltasSemana_ -= mANUALES_.Item("DIASM").AcumuladoMensual + mANUALES_.Item("DIAST").AcumuladoMensual
                Dim mSemanas_ As Double

                If mSemanas_ >= 7 Then
                    mFaltasSemana_ -= 7
                Else
                    mFaltasSemana_ = 0
                End If

                Dim mDiasFaltasImplita_ As Double = mCONCEPTOS("DAUS").Total


                Dim mFaltasFincia As Double = mFaltasSemana_ + mDiasFaltasImplita_

                mFaltasFincia = IIf(mFaltasFincia < 0, 0, mFaltasFincia)
                mFaltasFincia = 0

                ' These are the paid days shared by all five parts.
                Dim mDiasPagarSdoNormal As Double = mCONCEPTOS.Item("DNOM").Total + _
                                                         mCONCEPTOS.Item("DPEND").Total + _
                                                         mCONCEPTOS.Item("DIASC").Total + _
                                                         mCONCEPTOS.Item("SEPD").Total + _
                                                         mCONCEPTOS.Item("DFXV").Total + _
                                                         mCONCEPTOS.Item("DPXP").Total + _
                                                         mCONCEPTOS.Item("DIASZ").Total  'Importante:: Para "OctavoDia"

                Dim mPagoConfDiasTrab_ As Boolean = (mdiasDelmes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR_.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza)

                mCONCEPTO_RX = mCONCEPTOS("52")
                With mCONCEPTO_RX

                    ' The first three day counts are the paid days less DINCAP, DIASM and DIAST.
                    ' The last two also subtract DAUS and feed the two wage-limited parts.
                    Dim mFreImp As Double = mDiasPagarSdoNormal - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)
                    Dim mFreRT As Double = mDiasPagarSdoNormal - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)
                    Dim mFreRTiInfonavit As Double = mDiasPagarSdoNormal - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)

                    Dim mFreImpF As Double = mDiasPagarSdoNormal - mDiasFaltasImplita_ - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)
                    Dim mFreImpI As Double = mDiasPagarSdoNormal - mDiasFaltasImplita_ - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)

                    If .Capturado Then
                        .Total = .Cap1
                    Else

                        mSueldoIntegrado_ = mTRABAJADOR_.SueldoIntegrado
                        ' Only rate rows dated up to the current moment are selected, sorted
                        ' newest first, and only the first is read. With no row, every rate stays
                        ' 0 and all five parts come out 0.
                        drv = dbPORCIMSS.Select("FECHA<='" & Now() & "'", "FECHA DESC")

                        If drv.Length > 0 Then

                            drw = drv(0)
                            ' A NULL column reads as 0, so a missing rate drops that part from the
                            ' sum.
                            mSND_IMSS = IIf(IsDBNull(drw.Item("cpt")) = False, drw.Item("cpt"), 0)
                            mSND_PATRON = IIf(IsDBNull(drw.Item("pdt")) = False, drw.Item("pdt"), 0)
                            mSND_INFO = IIf(IsDBNull(drw.Item("crpt")) = False, drw.Item("crpt"), 0)
                            mPorExece = IIf(IsDBNull(drw.Item("ivt")) = False, drw.Item("ivt"), 0)
                            mPorExecePat = IIf(IsDBNull(drw.Item("cvt")) = False, drw.Item("cvt"), 0)
                            mVecesMaxExce = IIf(IsDBNull(drw.Item("cvst")) = False, drw.Item("cvst"), 0)
                            mVecesMaxCic = IIf(IsDBNull(drw.Item("ivst")) = False, drw.Item("ivst"), 0)

                        End If

                        ' SueldoIntegrado 500, a daily unit of 100, cpt 0.4 and 15 days give (500
                        ' − 300) × 0.004 × 15 = 12. Below three units the part would be negative,
                        ' so it is floored at 0.
                        Dim mImssTrabajador_ As Double = (mSueldoIntegrado_ - (mSalarioMinExento_ * 3)) * (mSND_IMSS / 100) * mFreImp
                        If mImssTrabajador_ < 0 Then mImssTrabajador_ = 0

                        Dim mImssTrabajadorE_ As Double = mSueldoIntegrado_ * (mSND_PATRON / 100) * mFreRT

                        Dim mImssPatro_ As Double = mSueldoIntegrado_ * (mSND_INFO / 100) * mFreRTiInfonavit

                        Dim mImssExecedente_ As Double
                        Dim mImssPrestDinero_ As Double
                        ' With ivst 25 and a daily unit of 100, the base is at most 2,500. A
                        ' SueldoIntegrado of 3,000 is charged on 2,500, and one of 500 is charged
                        ' on 500.
                        If mTRABAJADOR_.SueldoIntegrado >= (mVecesMaxCic * mSalarioMinExento_) Then
                            mImssExecedente_ = ((mSalarioMinExento_ * mVecesMaxCic) * (mPorExece / 100)) * mFreImpF
                        Else
                            mImssExecedente_ = (mTRABAJADOR_.SueldoIntegrado * (mPorExece / 100)) * mFreImpF
                        End If

                        If mTRABAJADOR_.SueldoIntegrado >= (mVecesMaxExce * mSalarioMinExento_) Then
                            mImssPrestDinero_ = ((mSalarioMinExento_ * mVecesMaxExce) * (mPorExecePat / 100)) * mFreImpI
                        Else
                            mImssPrestDinero_ = (mTRABAJADOR_.SueldoIntegrado * (mPorExecePat / 100)) * mFreImpI
                        End If


                        If mImssTrabajador_ < 0 Then mImssTrabajador_ = 0

                        ' The minimum-wage test always compares SueldoDiario with SalarioMinimoDf,
                        ' even when the row uses UMA_Diario as its unit.
                        If mTRABAJADOR_.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then

                            mCONCEPTOS_.Item("52").Total = 0
                            mCONCEPTOS_.Item("PCOSM").Total = (mImssTrabajador_ + mImssTrabajadorE_ + mImssPatro_ + mImssExecedente_ + mImssPrestDinero_)

                        Else

                            mCONCEPTOS_.Item("52").Total = mImssTrabajador_ + mImssTrabajadorE_ + mImssPatro_ + mImssExecedente_ + mImssPrestDinero_
                            mCONCEPTOS_.Item("52A").Total = 0 'se manda a cero por que el renglon IMSS fijo (CBM) viene negativo

                        End If

                    End If
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("d_52_Imss_fin : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction 53 is its captured Cap1 or a copy of row 45's Total. It must therefore run after
    ''' p_45_ValesDespensa_FIN in the same settlement.
    ''' </summary>
    Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("53").Capturado Then ' Aplica Renglon Capturado
                    .Item("53").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total ' Monto Calculado del Renglon 45
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Row 54B adds both fund balances, plus row 42 twice (once per fund, as rows 44 and 44A each
    ''' add it), less what 54B has accumulated this year. Balances of 5,000 and 5,000, row 42 at 200
    ''' and 1,000 already returned give 9,400. A capture uses the first nonzero Cap. Without a 54
    ''' balance, the row is left as it was.
    ''' </summary>
    Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mDevolucionPorTercerMet As Double = mANUALES("54B").AcumuladoAnual
            With mCONCEPTOS("54B")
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
                    If Not mSALDOS("54") Is Nothing Then
                        .Total = mSALDOS("54").Saldo + mSALDOS("54A").Saldo + (mCONCEPTOS("42").Total * 2) - mDevolucionPorTercerMet
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets row 56: a captured first nonzero Cap, then an early exit. Otherwise the row is 0 when
    ''' Tipo_mov_infonavit is 1. For TipoCredito 1 to 4, a day count is found first. Types 1 and 4
    ''' then charge a percent of SueldoIntegrado. Type 2 spreads a monthly ValorCredito over the
    ''' month's days. Type 3 charges ValorCredito daily units over the bimester days. Any other
    ''' TipoCredito leaves the Total unchanged.
    ''' </summary>
    Function d_56_CreditoInfonavit_fin(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mCONCEPTO As CLS_CONCEPTO
        Dim mPERIODO_ As CLS_PERIODO
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Dim mDiasMes As Double
        Dim mSALARIO_MINIMO As Double
        Dim mNumVecesSMG As Double = 0

        Try
            mPERIODO_ = mPERIODO
            mTRABAJADOR_ = mTRABAJADOR
            ' The number of days in FechaInicial's month is the divisor for type 2 credits.
            mDiasMes = System.DateTime.DaysInMonth(mPERIODO_.FechaInicial.Year, mPERIODO_.FechaInicial.Month)
            mCONCEPTO = mCONCEPTOS("56")

            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
                Exit Function
            End If

            Dim mDiasPago_ As Double
            Dim mPorcentaje As Double = 0
            Dim mDesc As String
            Dim drvs() As DataRow
            Dim mvecess As Integer

            If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then

                'Normal Cuota Fija o %SMBG
                If mTRABAJADOR.TipoCredito = 1 Or _
                    mTRABAJADOR.TipoCredito = 2 Or _
                        mTRABAJADOR.TipoCredito = 3 Or _
                          mTRABAJADOR.TipoCredito = 4 Then


                    ' Proportional credits start from DiasCalculoInfonavit plus DFXV. Other
                    ' credits use the run's paid days less DAUS and DINCAP, and that count is not
                    ' floored.
                    If mTRABAJADOR.InfonavitProporcional Then

                        mDiasPago_ = mTRABAJADOR.DiasCalculoInfonavit + mCONCEPTOS("DFXV").Total

                        mDesc = "(cve146='" & mTRABAJADOR_.Clave.Trim & "')" & _
                                 " and (fha194>='" & Format(mTRABAJADOR_.FechaIniciaCredito, "dd/MM/yyyy") & "'" & _
                                " and fha194<='" & Format(mPERIODO_.FechaFinal, "dd/MM/yyyy") & "')" & _
                                    " and (tipo IN ('F','O','P','R','S'))"

                        ' Each gdtFALTAS row of types F, O, P, R or S and each gdtINCAPACIDADES
                        ' row of types I, M or T since FechaIniciaCredito takes off one day. The
                        ' result is floored at 0.
                        drvs = gdtFALTAS.Select(mDesc)
                        mvecess = drvs.Length

                        'Para quitar los dias justificados
                        mDesc = "(CLAVE_TRABAJADOR='" & mTRABAJADOR_.Clave.Trim() & "')" & _
                        " and (FECHA>='" & Format(mTRABAJADOR_.FechaIniciaCredito, "dd/MM/yyyy") & "'" & _
                       " and FECHA<='" & Format(mPERIODO_.FechaFinal, "dd/MM/yyyy") & "')" & _
                           " and (tipo in ('I','M','T'))"

                        drvs = gdtINCAPACIDADES.Select(mDesc)
                        mvecess += drvs.Length

                        mDiasPago_ = mDiasPago_ - mvecess
                        If mDiasPago_ <= 0 Then mDiasPago_ = 0
                    Else
                        ' DVIG, DIASC, DPEND, SEPD, DFXV and the 20.Cap1 vacation days make up the
                        ' paid days for non-proportional credits.
                        mDiasPago_ = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + _
                                                                   mCONCEPTOS("SEPD").Total + mCONCEPTOS("DFXV").Total + mCONCEPTOS("20").Cap1


                        mDiasPago_ = mDiasPago_ - _
                                                         (mCONCEPTOS("DAUS").Total + mCONCEPTOS("DINCAP").Total)
                    End If

                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then

                        ' Credits granted on or before the cut-off date in the code look up a
                        ' percent in gdtDESCUENTOsINFONAVIT. The lookup uses how many daily units
                        ' SueldoIntegrado is, and the percent column matches a ValorCredito of 20,
                        ' 25 or 30. Other values use ValorCredito itself. If no range matches, the
                        ' percent stays 0 and so does the deduction.
                        If mTRABAJADOR_.FechaOtorgamiento <= New Date(1998, 1, 30) Then
                            mSALARIO_MINIMO = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            ' SueldoIntegrado 350 with a daily unit of 100 gives 3.5 units, which
                            ' selects the row whose lower bound is below 3.5 and whose upper bound
                            ' is at least 3.5.
                            mNumVecesSMG = mTRABAJADOR_.SueldoIntegrado / mSALARIO_MINIMO

                            drvs = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & mNumVecesSMG & " AND " & "Rango_superior >= " & mNumVecesSMG)
                            If drvs.Length > 0 Then
                                If mTRABAJADOR_.ValorCredito = 20 Then
                                    mPorcentaje = drvs(0).Item("20%")
                                ElseIf mTRABAJADOR_.ValorCredito = 25 Then
                                    mPorcentaje = drvs(0).Item("25%")
                                ElseIf mTRABAJADOR_.ValorCredito = 30 Then
                                    mPorcentaje = drvs(0).Item("30%")
                                Else
                                    mPorcentaje = mTRABAJADOR.ValorCredito
                                End If
                            End If

                        Else
                            mPorcentaje = mTRABAJADOR.ValorCredito
                        End If

                        ' SueldoIntegrado 400, 15 days and 20 percent give 400 × 15 × 20 / 100 =
                        ' 1,200.
                        mCONCEPTO.Total = (((mTRABAJADOR.SueldoIntegrado * mDiasPago_) * mPorcentaje) / 100)

                        Dim mSDI_IMSS As Double = mTRABAJADOR.SueldoIntegrado
                        Dim mFactor_SDI = mPorcentaje / 100

                    ElseIf mTRABAJADOR.TipoCredito = 2 Then

                        If mDiasMes > 0 Then
                            ' A monthly ValorCredito of 900 in a 30-day month for 15 days gives
                            ' 450.
                            mCONCEPTO.Total = ((mTRABAJADOR.ValorCredito / mDiasMes) * mDiasPago_)

                            Dim mFactor_SDI = mTRABAJADOR.ValorCredito / 30
                        Else
                            mCONCEPTO.Total = 0
                        End If


                    ElseIf mTRABAJADOR.TipoCredito = 3 Then

                        mSALARIO_MINIMO = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' A daily unit of 100, ValorCredito 20, Dias_bim 60 and 15 days give 100 ×
                        ' 20 × 2 / 60 × 15 = 1,000.
                        mCONCEPTO.Total = (((((mSALARIO_MINIMO * mTRABAJADOR.ValorCredito) * 2) / mPERIODO_.Dias_bim) * mDiasPago_))

                        Dim mSDI_SMG As Double = mSALARIO_MINIMO * mTRABAJADOR.ValorCredito
                        Dim mFactor_SDI = mSDI_SMG / 30

                    End If

                End If


            Else
                mCONCEPTO.Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_56_CreditoInfonavit_fin : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Row 59 is the captured Cap1 or 0. When not captured, it charges gPARAMS02.Alimentos per day.
    ''' This happens only while DescuentoComedor is on and the worker's uso_comedor does not start
    ''' with "N". The day count and Total are rounded to whole numbers because mDiasComedor is an
    ''' Integer.
    ''' </summary>
    Function d_59_COMEDOREMPLEADOS_Fin(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                Dim mTopeExentoDiario As Double = IIf(mCONCEPTOS("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim mDFXQ As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 15, 6)

                ' The row is cleared first, so it stays 0 when the discount does not apply.
                .Item("59").Total = 0
                If .Item("59").Capturado Then
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    Else
                        .Item("59").Total = 0
                    End If
                Else
                    Dim mDiasComedor As Integer = .Item("DVIG").Total + mCONCEPTOS("20").Cap1 + .Item("DPEND").Total + .Item("DIASC").Total + _
                                                    .Item("DIASZ").Total  'Nuevo Concepto : 18/09/2011

                    ' The sum is capped at 15 for Categoria starting with "Q" and at 6 otherwise,
                    ' before the non-paid days come off. 10 DVIG, 5 DPEND and 3 DIASC give 18,
                    ' capped to 15, and 2 DINCAP leave 13.
                    mDiasComedor = IIf(mDiasComedor > mDFXQ, mDFXQ, mDiasComedor)

                    mDiasComedor = mDiasComedor - (.Item("DINCAP").Total + _
                                        .Item("DFXV").Total + _
                                .Item("DIASM").Total + _
                                .Item("DIAST").Total)

                    ' Cap2 records the day count whether or not the charge is applied.
                    .Item("59").Cap2 = mDiasComedor

                    Dim mUsaComedor As String = ""

                    Dim drv() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "'")

                    If drv.Length > 0 Then
                        ' With no gdtDATOsEXTRAS row or a NULL value, uso_comedor stays blank. A
                        ' blank value does not start with "N", so the worker is charged.
                        mUsaComedor = IIf(IsDBNull(drv(0).Item("uso_comedor")) = False, drv(0).Item("uso_comedor"), "")
                    End If


                    ' 13 days at an Alimentos value of 20 give 260.
                    If gPARAMS02.DescuentoComedor = True And Mid(mUsaComedor.Trim.ToUpper, 1, 1) <> "N" Then
                        .Item("59").Total = gPARAMS02.Alimentos * mDiasComedor
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_Fin : " & ex.Message)
        End Try

    End Function


#End Region

#End Region

    Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADOR_ As CLS_TRABAJADORc : mTRABAJADOR_ = mTRABAJADOR
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS : mCONCEPTOS_ = mCONCEPTOS
            Dim mPERIODO_ As CLS_PERIODO : mPERIODO_ = mPERIODO
            Dim mDias As Integer = 0

            With mCONCEPTOS_

                If .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then
                    Dim mfi_ As Date
                    Dim mff_ As Date
                    Dim mdatos As String

                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        mfi_ = mPERIODO_.FechaCorteInicial
                        mff_ = mPERIODO_.FechaCorteFinal
                    Else
                        mfi_ = mPERIODO_.FechaInicial
                        mff_ = mPERIODO_.FechaFinal
                    End If

                    ' A recent movement narrows the window: with period dates 1 to 15 and
                    ' FechaUltimoMov on the 8th, only incapacity days from the 8th to the 15th are
                    ' counted.
                    If mTRABAJADOR_.FechaUltimoMov >= mfi_ And _
                        mTRABAJADOR_.FechaUltimoMov <= mff_ Then
                        mfi_ = mTRABAJADOR_.FechaUltimoMov
                    End If

                    mdatos = "(cve146='" & mTRABAJADOR_.Clave.Trim & "')" & _
                             " and (fha194>='" & Format(mfi_, "dd/MM/yyyy") & "'" & _
                             " and fha194<='" & Format(mff_, "dd/MM/yyyy") & "')" & _
                             " and (tipo ='I')"

                    mDias = gdtFALTAS.Select(mdatos).Length

                    ' A weekly period (Categoria starting with "S") with 6 or more days counts as
                    ' 7: 6 records give 7, and 5 stay 5.
                    If Mid(mPERIODO_.Categoria.Trim, 1, 1) = "S" And mDias >= 6 Then
                        mDias = 7
                    End If


                    .Item("DINCAP").Cap1 = mDias
                    .Item("DINCAP").Total = mDias

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' DVIG is the captured Cap1, or DiasTrabajados less DVAC. Under PagoConfianza, a non-SA worker
    ''' at month end in a period of at least 15 days is limited when DiasTrabajados is over 15. In
    ''' that case the value is 15 less DVAC. The result is floored at 0.
    ''' </summary>
    Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mTRABAJADOR_ As CLS_TRABAJADORc

        Try

            mTRABAJADOR_ = mTRABAJADOR
            Dim mPERIODO_ As CLS_PERIODO
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS

            mPERIODO_ = mPERIODO
            mCONCEPTOS_ = mCONCEPTOS

            With mCONCEPTOS_

                ' Because this is an Or, a nonzero Cap1 is used even when the row is not marked
                ' Capturado.
                If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1

                ElseIf gPARAMS02.PagoConfianza Then

                    If mTRABAJADOR_.TipoTrabajador.Trim <> "SA" And mPERIODO_.IsMesFin Then
                        ' With 16 days worked and 3 DVAC, the limited branch gives 12, while 15
                        ' days worked gives 15 − 3 = 12 through the other branch.
                        If mPERIODO_.Dias >= 15 And mTRABAJADOR_.DiasTrabajados > 15 Then
                            .Item("DVIG").Total = 15 - .Item("DVAC").Total
                        Else
                            .Item("DVIG").Total = mTRABAJADOR_.DiasTrabajados - .Item("DVAC").Total
                        End If
                    Else
                        .Item("DVIG").Total = mTRABAJADOR_.DiasTrabajados - .Item("DVAC").Total
                    End If

                Else
                    .Item("DVIG").Total = mTRABAJADOR_.DiasTrabajados - .Item("DVAC").Total
                End If


                If .Item("DVIG").Total < 0 Then
                    .Item("DVIG").Total = 0
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR_.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' DAUS counts one day per ausentismo row of types F, I, O, P, R, S or PE between the cut
    ''' dates. It then subtracts that count from DVIG, floored at 0. DVIG is reduced on every call,
    ''' so calling this twice in one run would subtract the absences twice.
    ''' </summary>
    Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try

            Dim mTRABAJADOR_ As CLS_TRABAJADORc : mTRABAJADOR_ = mTRABAJADOR
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS : mCONCEPTOS_ = mCONCEPTOS
            Dim mPERIODO_ As CLS_PERIODO : mPERIODO_ = mPERIODO


            Dim mDiaIniMesAnt_, mDiaFinMesAnt_ As Date
            Dim mdblDiasAusentismosTotal_ As Integer

            Dim mMesAnt As Integer = Month(mPERIODO_.FechaCorteFinal) - 1
            Dim mAnioAnt As Integer = Year(mPERIODO_.FechaCorteFinal)

            If mMesAnt <= 0 Then
                mMesAnt = 12
                mAnioAnt = mAnioAnt - 1
            End If

            mDiaIniMesAnt_ = CDate(23 & "/" & mMesAnt & "/" & mAnioAnt)
            mDiaFinMesAnt_ = CDate(22 & "/" & Month(mPERIODO_.FechaCorteFinal) & "/" & Year(mPERIODO_.FechaCorteFinal))

            Dim mDatos_ As String

            Dim mAusentismos_ As DataTable = mTRABAJADOR_.GetAusentismos
            If Not mAusentismos_ Is Nothing Then
                ' The filter uses # date literals in MM/dd/yyyy form. Without an ausentismo table,
                ' the count stays at its default of 0.
                mDatos_ = "(fecha_ausentismo>=#" & Format(mPERIODO_.FechaCorteInicial, "MM/dd/yyyy") & "#)" & _
                    " AND (fecha_ausentismo<=#" & Format(mPERIODO_.FechaCorteFinal, "MM/dd/yyyy") & "#)" & _
                    " AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"

                mdblDiasAusentismosTotal_ = mAusentismos_.Select(mDatos_).Length

            End If


            mCONCEPTOS_("DAUS").Total = 0

            mCONCEPTOS_("DAUS").Total = mdblDiasAusentismosTotal_

            'Resta Ausentismos
            With mCONCEPTOS_("DVIG")
                ' With DVIG 12 and 3 absences, DVIG becomes 9. With 14 absences it would go to −2
                ' and is floored to 0.
                .Total = .Total - mCONCEPTOS_("DAUS").Total
                If mCONCEPTOS_("DVIG").Total < 0 Then
                    mCONCEPTOS_("DVIG").Total = 0
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' TOTA is PERC − DEDU rounded to whole units. The rounding difference goes into REDO and is
    ''' added to DEDU, so PERC − DEDU still equals the rounded TOTA.
    ''' </summary>
    Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total

                ' Math.Round with no mode rounds halves to even, so 1,234.50 gives 1,234 and
                ' 1,235.50 gives 1,236.
                Dim mRedo_ As Double = Math.Round(.Item("TOTA").Total, 0)
                ' For 1,234.56, the rounded value is 1,235 and the difference is −0.44, rounded to
                ' cents.
                Dim mDif As Double = .Item("TOTA").Total - mRedo_
                mDif = Math.Round(mDif, 2)

                .Item("REDO").Total = mDif

                .Item("TOTA").Total = mRedo_

                ' Adding −0.44 to DEDU raises PERC − DEDU by 0.44, giving exactly the 1,235 stored
                ' in TOTA.
                .Item("DEDU").Total += .Item("REDO").Total

            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Wraps EXENTOS_INDEMNIZACION_G_ so that a failure is shown without stopping the run.
    ''' ProcesarCalculoFiniquito calls it after rows 32, 32A, 32B and 33 have their totals.
    ''' </summary>
    Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Call EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

#Region "Proceso del Calculo"

    ''' <summary>
    ''' Runs the whole settlement in a fixed order: day concepts, perceptions, percepcion totals,
    ''' saldos and deductions, tax, social security and other deductions, provisions, and final
    ''' totals. Each step reads rows that earlier steps wrote, so moving a call can change the
    ''' results. Each formula reports and absorbs its own failures. Anything that still reaches this
    ''' level is shown and rethrown.
    ''' </summary>
    Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mFINIQUITO As CLS_FINIQUITO, _
                                 ByVal LiqPrestamos As Boolean)
        Try
            c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASJ_DiasFaltaJustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' DINCAP is computed twice: by c_DINCAP_DiasIncapacidadEGFIN near the start, and again
            ' here, after DVIG and DNOM, by this call with the longer argument list.
            c_DINCAP_DiasIncapacidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02J_DESCANSO_X_VAC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            P_02K_PERMISOS_AL_50(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02L_FaltaJust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02M_DiasPagadosMas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04A_DESPENSA_CONTRATO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' p_05_DiasPendientesFIN needs the DPEND capture and adds row 05 to PGR1. It runs
            ' before the formulas that count DPEND among their paid days.
            p_05_DiasPendientesFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            P_05A_DESC_FESTIVO_VAC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            P_05B_DEVOLUCION_DIAS(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_06_IncentivoProductividad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_07_PremioEficiencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_09_HorasNoTrabajadas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Overtime runs before the tax step so that its taxable parts are already in PGR1.
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            P_12A_BONOS_EJECT_2006(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            P_15A_TRANSPORTE(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            P_16C_CAMAS_EXTRAS(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            P_16D_TURNO_SENCILLO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            P_17A_DESC_FECT_X_VAC_SDO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' p_20A_VacacionesProporcion must come before p_21_PRIMA_VACACIONAL_FIN_, which reads
            ' 20A.Cap1 and recomputes row 21.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO, mANUALES)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20C_VACACIONSEPTIMODIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23A_SEGURO_DE_VIDA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_25_VACACIONES_NO_DISPONIBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_26_RembolsoResponsabilidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29A_DIF_DE_SALARIO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Aguinaldo reads EX30 from mANUALES to reduce its yearly exempt room.
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_31A_GRATIFICACION_ESPECIAL(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_35_PROPINAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The exempt split for indemnities runs only after rows 32, 32A, 32B and 33 are set.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PremioPuntualidad_fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_40A_DESPENSA_C_MONTO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia_Fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Row 44 assigns EX44 and row 44A adds to it, so these two calls must keep this order.
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            ' Row 45 must be set before d_53_VALES_DESPENSA_FIN copies it as a deduction.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_47_REMBOLSO_GAS_MEDI(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_48_INDEM_X_RIESGO_ENFE(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_57A_FONACOT2(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_818_UNIFORME_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            ' p_890Z_AJUSTE_ runs both before and after fnAplicaPercepciones.
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' PERC is computed here, ahead of the deductions, and again at the end once every
            ' deduction and provision is in.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' The tax step takes the settlement's AplicaPagoSubs flag and runs after the PERC,
            ' EXEN and PGR1 totals.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            ' Social security reads DAUS and DINCAP as they stand after the day-concept steps
            ' above.
            d_52_Imss_fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_53A_CUOTA_SIND_EXTRAORD(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_53B_C_SINDICAL_ORDINARIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_53C_CUOTASINDPRODEFUNCION(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_55A_PENSION_ALIMENTICIA2(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' The credit deduction reads DAUS, DINCAP, DFXV and 20.Cap1, all of which are set
            ' earlier in this sequence.
            d_56_CreditoInfonavit_fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_59_COMEDOREMPLEADOS_Fin(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65A_Descuento_Tintoreria_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_65B_Retroactivo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65F_ReposicionTarjeta_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_67B_DEUDORES_DIVERSOS2(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_69_NotasConsumo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_73_CuotaEMME_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Final totals come after every deduction and provision, so PERC and DEDU reflect all
            ' rows of the run.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
            ' Throw with no argument rethrows the caught exception unchanged, so the caller still
            ' receives the failure after the message is shown.
            Throw
        End Try
    End Sub

#End Region

End Class
