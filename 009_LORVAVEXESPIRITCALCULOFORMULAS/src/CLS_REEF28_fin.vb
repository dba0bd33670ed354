' Works out a worker's exit payment by filling a shared CLS_COLLECTION_CONCEPTOS keyed by concept
' codes, where each routine sets Total and, where it applies, splits the amount into Exento and
' Gravado parts. Most routines follow one pattern: when the concept is marked Capturado they take
' Cap1, Cap2 or Cap3 as entered, and otherwise they compute the amount from the worker, the exit
' record, saldos and the globals in gPARAMS02. Several routines add to running totals such as
' PGR1, EXEN and EX44, and others read totals that earlier routines wrote, so
' ProcesarCalculoFiniquito fixes the call order: day counts first, then income concepts,
' aggregates, deductions, provisions and final totals. Each routine catches its own exceptions and
' reports them in a message box, so a failure leaves that routine's concepts partly written and
' the remaining steps still run.
#Region "Imports"

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Imports VB = Microsoft.VisualBasic
Imports LORVAVEX.ESPIRIT.ACCESODATOS
Imports LORVAVEX.ESPIRIT.CALCULO.NOMINA
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

#End Region

''' <summary>
''' Extends CLS_REEF28; many routines that ProcesarCalculoFiniquito calls are not defined in this
''' class, so they resolve to inherited members.
''' </summary>
Public Class CLS_REEF28_fin
    Inherits CLS_REEF28

    ''' <summary>
    ''' Adds no setup of its own; every routine works only on the objects passed in and on
    ''' module-level globals such as gPARAMS02.
    ''' </summary>
    Public Sub New()
    End Sub

#Region "PERCEPCIONES"
    ''' <summary>
    ''' Computes concepts 10, 11, 17 and 18 and writes their exempt parts into EX10, EX17 and EX18,
    ''' adding each taxable part to PGR1. Concepts 17 and 18 are checked against the same ceiling as
    ''' concept 10, and the exemptions already granted are added into each later test. The results
    ''' are written into the collection passed in, and the function returns no value.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            ' LINEA DEBE SER OMITIDA... POR LO MIENTRAS DEJAR PUESTA LA LINEA DE ABAJO
            Dim CTRABAJADOR As CLS_TRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            CONCEPTOS = mCONCEPTOS
            CTRABAJADOR = mTRABAJADOR

            ' Only 10, 11 and EX10 are cleared here. Totals for 17, 18, EX17 and EX18 keep
            ' whatever they held until their own blocks run, and the tests for 17 and 18 read EX10
            ' and EX17 even when those concepts were not captured in this call.
            CONCEPTOS("10").Total = 0
            CONCEPTOS("11").Total = 0
            CONCEPTOS("EX10").Total = 0

            Dim TOPE_HRSUMA As Integer
            Dim CantEx As Double
            Dim Conc As CLS_CONCEPTO

            ' Takes concept 10's Cap1 to choose a multiplier that is also used for the ceilings of
            ' 17 and 18: Cap1 6 gives 1, and Cap1 10 gives 2, which doubles every CantEx below.
            TOPE_HRSUMA = VB.IIf(CONCEPTOS("10").Cap1 < 9, 1, 2)

            If CONCEPTOS("10").Capturado Then

                ' Cap1 and Cap2 are treated as exclusive: Cap1 alone prices hours at the daily
                ' wage / 8 × 2, and Cap2 alone is taken as an amount. When both are set or both
                ' are zero, Total stays at the 0 written above. Example: SueldoDiario 400 and Cap1
                ' 6 give 400 / 8 × 2 × 6 = 600.
                If (CONCEPTOS("10").Cap1 <> 0) And CONCEPTOS("10").Cap2 = 0 Then
                    CONCEPTOS("10").Total = CTRABAJADOR.SueldoDiario / 8 * 2 * CONCEPTOS("10").Cap1
                End If
                If CONCEPTOS("10").Cap1 = 0 And CONCEPTOS("10").Cap2 <> 0 Then
                    CONCEPTOS("10").Total = CONCEPTOS("10").Cap2
                End If

                ' The ceiling is a daily base times 5 times TOPE_HRSUMA. The base is UMA_Diario
                ' when the concept's Exento_UMA is set and SalarioMinimoDf otherwise. Example: a
                ' base of 100 with TOPE_HRSUMA 1 gives 500, and with 2 it gives 1000.
                CantEx = CDbl(VB.IIf(CONCEPTOS("10").Exento_UMA, gPARAMS02.UMA_Diario, _
                                gPARAMS02.SalarioMinimoDf)) * 5 * TOPE_HRSUMA

                ' A worker earning at or below SalarioMinimoDf gets the whole amount as exempt, so
                ' Gravado is 0 and PGR1 is not increased in this branch.
                If CTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    CONCEPTOS("EX10").Total = CONCEPTOS("10").Total
                    CONCEPTOS("10").Exento = CONCEPTOS("10").Total
                    CONCEPTOS("10").Gravado = CONCEPTOS("10").Total - CONCEPTOS("10").Exento

                Else

                    ' Half of the total is exempt when it fits under the ceiling. Example: a total
                    ' of 600 has a half of 300, which is at most 500, so Exento is 300, Gravado is
                    ' 300 and PGR1 gains 300. A total of 1400 has a half of 700, which is over
                    ' 500, so Exento is capped at 500 and PGR1 gains 900.
                    If CONCEPTOS("10").Total / 2 <= CantEx Then
                        CONCEPTOS("EX10").Total = CONCEPTOS("10").Total / 2

                        CONCEPTOS("PGR1").Total += CONCEPTOS("10").Total / 2
                        CONCEPTOS("10").Exento = CONCEPTOS("10").Total / 2
                        CONCEPTOS("10").Gravado = CONCEPTOS("10").Total - CONCEPTOS("10").Exento
                    Else
                        CONCEPTOS("EX10").Total = CantEx
                        CONCEPTOS("PGR1").Total += CONCEPTOS("10").Total - CantEx
                        CONCEPTOS("10").Exento = CantEx
                        CONCEPTOS("10").Gravado = CONCEPTOS("10").Total - CONCEPTOS("10").Exento
                    End If

                End If

            End If

            '*******************************************************************
            If CONCEPTOS("11").Capturado Then
                ' Concept 11 is priced at three times the hourly rate and is fully taxable.
                ' Example: 400 / 8 × 3 × 2 hours = 300, all added to PGR1. Cap2 is not read here,
                ' so a capture with Cap1 at 0 yields 0.
                CONCEPTOS("11").Total = CTRABAJADOR.SueldoDiario / 8 * 3 * CONCEPTOS("11").Cap1
                CONCEPTOS("PGR1").Total += CONCEPTOS("11").Total

                CONCEPTOS("11").Exento = 0

                CONCEPTOS("11").Gravado = CONCEPTOS("11").Total - CONCEPTOS("11").Exento
            End If

            '*******************************************************************

            If CONCEPTOS("17").Capturado Then

                ' Concept 17 prices Cap1 days at twice SueldoDiario; for example, 2 days at 400
                ' give 1600. Because 17 is not reset at the start, a capture that fails both tests
                ' keeps its earlier Total.
                If (CONCEPTOS("17").Cap1 <> 0) And CONCEPTOS("17").Cap2 = 0 Then
                    CONCEPTOS("17").Total = CTRABAJADOR.SueldoDiario * 2 * CONCEPTOS("17").Cap1
                End If
                If CONCEPTOS("17").Cap1 = 0 And CONCEPTOS("17").Cap2 <> 0 Then
                    CONCEPTOS("17").Total = CONCEPTOS("17").Cap2
                End If


                ' Uses concept 17's own Exento_UMA to pick the base, but keeps the TOPE_HRSUMA
                ' derived from concept 10's Cap1.
                CantEx = CDbl(VB.IIf(CONCEPTOS("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * TOPE_HRSUMA

                If CTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    CONCEPTOS("EX17").Total = CONCEPTOS("17").Total
                    CONCEPTOS("17").Exento = CONCEPTOS("17").Total
                    CONCEPTOS("17").Gravado = CONCEPTOS("17").Total - CONCEPTOS("17").Exento
                Else

                    ' The exemption already given to concept 10 counts against the same ceiling.
                    ' Example: with a ceiling of 500 and EX10 of 300, a 17 total of 800 has a half
                    ' of 400, and 400 + 300 exceeds 500. EX17 then becomes 500 − 300 = 200, and
                    ' PGR1 gains 600. Math.Max keeps EX17 at 0 once EX10 alone has filled the
                    ' ceiling.
                    If CONCEPTOS("17").Total / 2 + CONCEPTOS("EX10").Total <= CantEx Then
                        CONCEPTOS("EX17").Total = CONCEPTOS("17").Total / 2

                        CONCEPTOS("PGR1").Total += CONCEPTOS("17").Total / 2
                        CONCEPTOS("17").Exento = CONCEPTOS("17").Total / 2
                        CONCEPTOS("17").Gravado = CONCEPTOS("17").Total - CONCEPTOS("17").Exento
                    Else
                        CONCEPTOS("EX17").Total = Math.Max(CantEx - CONCEPTOS("EX10").Total, 0)
                        CONCEPTOS("PGR1").Total += CONCEPTOS("17").Total - CONCEPTOS("EX17").Total
                        CONCEPTOS("17").Exento = CONCEPTOS("EX17").Total
                        CONCEPTOS("17").Gravado = CONCEPTOS("17").Total - CONCEPTOS("17").Exento
                    End If
                End If

                '*******************************************************************

            End If


            '*******************************************************************

            If CONCEPTOS("18").Capturado Then

                If (CONCEPTOS("18").Cap1 <> 0) And CONCEPTOS("18").Cap2 = 0 Then
                    CONCEPTOS("18").Total = CTRABAJADOR.SueldoDiario * 2 * CONCEPTOS("18").Cap1
                End If
                If CONCEPTOS("18").Cap1 = 0 And CONCEPTOS("18").Cap2 <> 0 Then
                    CONCEPTOS("18").Total = CONCEPTOS("18").Cap2
                End If


                CantEx = CDbl(VB.IIf(CONCEPTOS("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * TOPE_HRSUMA

                If CTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    CONCEPTOS("EX18").Total = CONCEPTOS("18").Total
                    CONCEPTOS("18").Exento = CONCEPTOS("18").Total
                    CONCEPTOS("18").Gravado = CONCEPTOS("18").Total - CONCEPTOS("18").Exento
                Else

                    ' Concept 18 is tested the same way, but both EX10 and EX17 are subtracted
                    ' from its ceiling, so what concepts 10 and 17 already took reduces what 18
                    ' can exempt.
                    If CONCEPTOS("18").Total / 2 + CONCEPTOS("EX10").Total + CONCEPTOS("EX17").Total <= CantEx Then
                        CONCEPTOS("EX18").Total = CONCEPTOS("18").Total / 2

                        CONCEPTOS("PGR1").Total += CONCEPTOS("18").Total / 2
                        CONCEPTOS("18").Exento = CONCEPTOS("18").Total / 2
                        CONCEPTOS("18").Gravado = CONCEPTOS("18").Total - CONCEPTOS("18").Exento
                    Else
                        CONCEPTOS("EX18").Total = Math.Max(CantEx - CONCEPTOS("EX10").Total - CONCEPTOS("EX17").Total, 0)

                        CONCEPTOS("PGR1").Total += CONCEPTOS("18").Total - CONCEPTOS("EX18").Total
                        CONCEPTOS("18").Exento = CONCEPTOS("EX18").Total
                        CONCEPTOS("18").Gravado = CONCEPTOS("18").Total - CONCEPTOS("18").Exento
                    End If

                    ' Clamps only EX18. The Exento of concept 18 was already set from EX18 above
                    ' and is not changed by this clamp.
                    If CONCEPTOS("EX18").Total <= 0 Then
                        CONCEPTOS("EX18").Total = 0
                    End If

                End If

            End If
        Catch ex As Exception
            ' Shows the error and returns, so the concepts keep whatever values were written
            ' before the failure.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)

        End Try


    End Function

    ''' <summary>
    ''' Sets concept 20A either from the captured fields or as a share of the yearly vacation
    ''' entitlement that has accrued up to FechaBaja. Both branches treat the whole amount as
    ''' taxable and add it to PGR1.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

        ' LINEA DEBE SER OMITIDA... POR LO MIENTRAS DEJAR PUESTA LA LINEA DE ABAJO
        Dim CTRABAJADOR As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        CONCEPTOS = mCONCEPTOS
        CTRABAJADOR = mTRABAJADOR

        Try


            '*******************************************************************

            If CONCEPTOS("20A").Capturado Then

                Dim DiasVac As Double
                If CONCEPTOS("20A").Cap1 <> 0 Then
                    ' The captured branch checks Cap1 first, as a number of days times
                    ' SueldoDiario, then Cap2 as an amount, and otherwise uses 0. The result is
                    ' fully taxable and is added to PGR1.
                    CONCEPTOS("20A").Total = CONCEPTOS("20A").Cap1 * CTRABAJADOR.SueldoDiario
                ElseIf CONCEPTOS("20A").Cap2 <> 0 Then
                    CONCEPTOS("20A").Total = CONCEPTOS("20A").Cap2
                Else
                    CONCEPTOS("20A").Total = 0
                End If

                CONCEPTOS("PGR1").Total += CONCEPTOS("20A").Total
                CONCEPTOS("20A").Exento = 0
                CONCEPTOS("20A").Gravado = CONCEPTOS("20A").Total - CONCEPTOS("20A").Exento
            Else

                Dim FechaInicioVac As Date

                ' The accrual period starts at the date that fnUltimoAniversario returns for the
                ' hire date. When FechaBaja falls before that date, the start is moved back one
                ' year so that the period ends on FechaBaja rather than before its start.
                FechaInicioVac = fnUltimoAniversario(mFINIQUITO.FechaIngreso)

                If (mFINIQUITO.FechaBaja < FechaInicioVac) Then
                    FechaInicioVac = DateAdd(DateInterval.Year, -1, FechaInicioVac)

                End If

                Dim NumDias As Integer

                ' The +1 counts both ends, so a period that starts and ends on the same day counts
                ' as 1 day.
                NumDias = DateDiff(DateInterval.Day, FechaInicioVac, mFINIQUITO.FechaBaja) + 1

                Dim DiasVac As Double

                Dim ProporcionVac As Double
                Dim ProporcionPrimaVac As Double

                ' The yearly entitlement is spread per calendar day. Example: PrestacionVacaciones
                ' 12 and a period of 73 days give 12 / 365 × 73 = 2.4 days, and at SueldoDiario
                ' 400 the amount is 960. The days are written back into Cap1.
                DiasVac = (CTRABAJADOR.PrestacionVacaciones / 365) * NumDias
                ProporcionVac = DiasVac * CTRABAJADOR.SueldoDiario

                ProporcionPrimaVac = CONCEPTOS("20A").Total * (CTRABAJADOR.PrestacionPrimaVacacional / 100)

                CONCEPTOS("20A").Cap1 = DiasVac
                CONCEPTOS("20A").Total = ProporcionVac
                CONCEPTOS("PGR1").Total += ProporcionVac
                CONCEPTOS("20A").Exento = 0
                CONCEPTOS("20A").Gravado = CONCEPTOS("20A").Total - CONCEPTOS("20A").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Pays the remaining vacation balance as concept 20B, taking the number of days either from
    ''' the capture or from the worker's row in gdtVACACIONESSALDOS. Cap1, Cap2 and Cap3 end up
    ''' holding the balance, the PRESTACION value and the DURACION value.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

        Try

            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim qTrabajador As CLS_TRABAJADORc
            Dim qFiniquito As FINIQUITOS.CLS_FINIQUITO
            Dim Afectar As Boolean

            Dim Conc As CLS_CONCEPTO
            Conceptos = mCONCEPTOS
            qTrabajador = mTRABAJADOR
            qFiniquito = mFINIQUITO

            Dim iRow() As DataRow

            Dim Saldo As Integer = 0
            Dim Percent As Integer = 0
            Dim Duracion As Integer = 0

            ' A captured Cap1 is stored in the Integer Saldo, so any fraction is rounded to a
            ' whole day. When the concept is not captured and PagaVac is not "SI", Saldo stays 0
            ' and the total is 0.
            If Conceptos("20B").Capturado Then
                Saldo = Conceptos("20B").Cap1
            ElseIf qFiniquito.PagaVac = "SI" Then

                Dim Filtro As String
                ' Matches rows by CLAVE_TRABAJADOR, and only the first matching row is used.
                Filtro = "CLAVE_TRABAJADOR = '" & qFiniquito.ClaveTrabajador & "'"
                iRow = gdtVACACIONESSALDOS.Select(Filtro)

                If iRow.Length > 0 Then
                    Saldo = iRow(0).Item("SALDO")
                    Percent = iRow(0).Item("PRESTACION")
                    Duracion = iRow(0).Item("DURACION")
                    Conceptos("20B").Cap1 = Saldo
                    Conceptos("20B").Cap2 = Percent
                    Conceptos("20B").Cap3 = Duracion
                End If
            End If

            ' These writes run in every case, so a captured 20B leaves with Cap2 and Cap3 set to
            ' 0, because Percent and Duracion are only filled from the table. Example: 5 days at
            ' 400 give 2000, all taxable. Unlike 20A, PGR1 is not increased here.
            Conceptos("20B").Cap1 = Saldo
            Conceptos("20B").Cap2 = Percent
            Conceptos("20B").Cap3 = Duracion
            Conceptos("20B").Total = Saldo * qTrabajador.SueldoDiario
            Conceptos("20B").Exento = 0
            Conceptos("20B").Gravado = Conceptos("20B").Total

        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try


    End Function



    ''' <summary>
    ''' Chooses between the captured and the proportional calculation of concept 21 and passes the
    ''' annual accumulations through to whichever it calls.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            ' LINEA DEBE SER OMITIDA... POR LO MIENTRAS DEJAR PUESTA LA LINEA DE ABAJO
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim qTrabajador As CLS_TRABAJADORc
            Dim qPeriodo As CLS_PERIODO
            Dim qConceptosAnuales As CLS_COLLECTION_CONCEPTOS


            Conceptos = mCONCEPTOS
            qTrabajador = mTRABAJADOR
            qPeriodo = mPERIODO
            qConceptosAnuales = mCONCEPTOSANUALES

            If Conceptos("21").Capturado Then

                ' Cap2 is forced to 25 before the captured routine runs, so any value entered in
                ' Cap2 is replaced.
                Conceptos("21").Cap2 = 25
                Call p_21_PRIMA_VACACIONAL_CAPTURADA_(qTrabajador, qPeriodo, Conceptos, qConceptosAnuales)

            Else

                Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(qTrabajador, qPeriodo, Conceptos, qConceptosAnuales)

            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Sets concept 30 from the capture, or as the yearly entitlement prorated over the days
    ''' counted since the start of FechaBaja's year less absences. The amount is then split against
    ''' a 30-day exemption ceiling that is reduced by the EX30 already accumulated in the year.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

        ' LINEA DEBE SER OMITIDA... POR LO MIENTRAS DEJAR PUESTA LA LINEA DE ABAJO
        Dim CTRABAJADOR As CLS_TRABAJADOR
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        CONCEPTOS = mCONCEPTOS
        CTRABAJADOR = mTRABAJADOR

        Try

            '*******************************************************************

            If CONCEPTOS("30").Capturado Then

                ' In the captured branch Cap1 is an amount rather than a number of days, with Cap2
                ' as the fallback. The exemption split below still applies to whatever total
                ' results.
                If CONCEPTOS("30").Cap1 <> 0 Then
                    CONCEPTOS("30").Total = CONCEPTOS("30").Cap1
                ElseIf CONCEPTOS("30").Cap2 <> 0 Then
                    CONCEPTOS("30").Total = CONCEPTOS("30").Cap2
                Else
                    CONCEPTOS("30").Total = 0
                End If

            Else

                ' The counting period starts on the first day of FechaBaja's year and ends on
                ' FechaBaja, both days included.
                Dim FechaInicioAguinaldo As Date
                Dim NumDias As Integer
                Dim NumDiasAusen As Integer
                Dim Prestacion As Double
                Dim ProporcionAguinaldo As Double

                'Ajustado para editar la fecha de inicio de calculo de aguinaldo, para que pueda calcularse a pesar de que el
                'trabajador aun cuenta con dias disponibles de vacaciones. 12/Abril/2016.
                FechaInicioAguinaldo = CDate("01/01/" & Year(CDate(mFINIQUITO.FechaBaja)).ToString)

                '*******************************************************************

                If CDate(mFINIQUITO.FechaIngreso) > CDate(FechaInicioAguinaldo) Then
                    ' A worker hired after the start of the year is counted only from
                    ' FechaIngreso.
                    FechaInicioAguinaldo = mFINIQUITO.FechaIngreso
                End If

                Dim AuOld As Integer = 0

                Dim dtAusent As DataTable
                Dim stFiltro As String
                Dim iAusen As Integer

                ' When GetAusentismos returns Nothing, iAusen keeps its Integer default of 0 and
                ' no days are removed.
                dtAusent = CTRABAJADOR.GetAusentismos()

                If Not dtAusent Is Nothing Then
                    ' The dates go into the DataTable filter in MM/dd/yyyy form between # marks.
                    ' Only types F, P, X and S reduce the count here, and each matching row counts
                    ' as one day.
                    stFiltro = "(fecha_ausentismo>=#" & VB.Format(FechaInicioAguinaldo, "MM/dd/yyyy") & _
                                "#) AND (fecha_ausentismo<=#" & VB.Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & _
                                "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                    iAusen = dtAusent.Select(stFiltro).Length
                End If

                ' Example: 146 days including both ends, less 2 matching absences, gives 144 days.
                NumDias = DateDiff(DateInterval.Day, FechaInicioAguinaldo, mFINIQUITO.FechaBaja) + 1 - iAusen

                Prestacion = CTRABAJADOR.PrestacionAguinaldo / 365
                NumDiasAusen = NumDias
                ' NumDiasAusen is simply NumDias after the absences are removed. Example:
                ' PrestacionAguinaldo 15 over 146 days gives 15 / 365 × 146 = 6 days, so Cap1 is
                ' 6, Cap3 is 146 and at 400 the total is 2400.
                ProporcionAguinaldo = Prestacion * NumDiasAusen * CTRABAJADOR.SueldoDiario

                CONCEPTOS("30").Cap1 = Prestacion * NumDiasAusen
                CONCEPTOS("30").Cap3 = NumDiasAusen
                CONCEPTOS("30").Total = ProporcionAguinaldo
            End If

            '*******************************************************************
            Dim CantEx As Double
            ' The yearly ceiling is 30 times UMA_Diario or SalarioMinimoDf, less the EX30 already
            ' accumulated this year, with a floor of 0. Example: with a base of 100 and 1000
            ' accumulated, 3000 − 1000 = 2000.
            CantEx = VB.IIf(mCONCEPTOS("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            CantEx = CantEx - mANUALES("EX30").AcumuladoAnual

            CantEx = VB.IIf(CantEx < 0, 0, CantEx)

            ' Because CantEx is never below 0, exactly one branch runs. Example: with a ceiling of
            ' 2000, a total of 2400 gives Exento 2000 and Gravado 400, and a total of 1500 is
            ' fully exempt. A ceiling of 0 makes the whole total taxable. PGR1 is not changed in
            ' this routine.
            If CONCEPTOS("30").Total > CantEx And CantEx > 0 Then
                CONCEPTOS("EX30").Total = CantEx

                CONCEPTOS("30").Exento = CantEx
                CONCEPTOS("30").Gravado = CONCEPTOS("30").Total - CONCEPTOS("30").Exento
            ElseIf CONCEPTOS("30").Total <= CantEx And CantEx > 0 Then
                CONCEPTOS("EX30").Total = CONCEPTOS("30").Total

                CONCEPTOS("30").Exento = CONCEPTOS("30").Total
                CONCEPTOS("30").Gravado = CONCEPTOS("30").Total - CONCEPTOS("30").Exento
            ElseIf CantEx = 0 Then
                CONCEPTOS("EX30").Total = 0

                CONCEPTOS("30").Exento = 0
                CONCEPTOS("30").Gravado = CONCEPTOS("30").Total - CONCEPTOS("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Sets concept 32 either from the captured fields or from the first non-zero amount on the
    ''' exit record, converting between days and money with a daily wage.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

        Try

            Dim ConcAux As CLS_CONCEPTO
            ConcAux = mCONCEPTOS("32")

            If ConcAux.Capturado Then
                ' Cap1 is days priced at SueldoDiario, while Cap2 and Cap3 are amounts; the first
                ' non-zero field wins.
                If ConcAux.Cap1 <> 0 Then
                    ConcAux.Total = ConcAux.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf ConcAux.Cap2 <> 0 Then
                    ConcAux.Total = ConcAux.Cap2
                ElseIf ConcAux.Cap3 <> 0 Then
                    ConcAux.Total = ConcAux.Cap3
                Else
                    ConcAux.Total = 0
                End If
            Else
                Dim StSueldo As Double
                ' ClaveFiniquito "F05" prices days at SueldoIntegrado, and any other key uses
                ' SueldoDiario.
                StSueldo = VB.IIf(mFINIQUITO.ClaveFiniquito = "F05", mTRABAJADOR.SueldoIntegrado, mTRABAJADOR.SueldoDiario)

                ' Fields are tried in order: AntiguedadMonto, IndemnizacionMeses at 30 days each,
                ' IndeminizacionDias, then AntiguedadDias. Example: 3 months at 400 give 90 days
                ' and 36000, and an AntiguedadMonto of 12000 at 400 gives Cap1 = 30. When all four
                ' fields are 0, Cap1 and Total keep their previous values. A StSueldo of 0 with a
                ' monto set yields an infinite Cap1 rather than an exception, because the division
                ' is on Double values.
                If mFINIQUITO.AntiguedadMonto <> 0 Then
                    ConcAux.Cap1 = mFINIQUITO.AntiguedadMonto / StSueldo
                    ConcAux.Total = mFINIQUITO.AntiguedadMonto
                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    ConcAux.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    ConcAux.Total = mFINIQUITO.IndemnizacionMeses * 30 * StSueldo
                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                    ConcAux.Cap1 = mFINIQUITO.IndeminizacionDias
                    ConcAux.Total = mFINIQUITO.IndeminizacionDias * StSueldo
                ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                    ConcAux.Cap1 = mFINIQUITO.AntiguedadDias
                    ConcAux.Total = mFINIQUITO.AntiguedadDias * StSueldo
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets concept 32A from the captured fields, or as AntiguedadDias times Antiguedad days priced
    ''' at the same wage choice that concept 32 uses.
    ''' </summary>
    Public Function p_32A_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

        Try

            Dim ConcAux As CLS_CONCEPTO

            Dim StUMA As Double

            ConcAux = mCONCEPTOS("32A")

            StUMA = VB.IIf(mCONCEPTOS("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            If ConcAux.Capturado Then
                If ConcAux.Cap1 <> 0 Then
                    ConcAux.Total = ConcAux.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf ConcAux.Cap2 <> 0 Then
                    ConcAux.Total = ConcAux.Cap2
                ElseIf ConcAux.Cap3 <> 0 Then
                    ConcAux.Total = ConcAux.Cap3
                Else
                    ConcAux.Total = 0
                End If
            Else

                Dim StSueldo As Double
                StSueldo = VB.IIf(mFINIQUITO.ClaveFiniquito = "F05", mTRABAJADOR.SueldoIntegrado, mTRABAJADOR.SueldoDiario)
                ' The two factors of 365 cancel, so Cap1 equals AntiguedadDias × Antiguedad.
                ' Example: 20 × 3 = 60 days, and at a SueldoIntegrado of 500 with key F05 the
                ' total is 30000. A fractional Antiguedad carries through, so 2.5 gives 50 days.
                mCONCEPTOS("32A").Cap1 = (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
                mCONCEPTOS("32A").Total = StSueldo * mCONCEPTOS("32A").Cap1

            End If

        Catch ex As Exception
            MessageBox.Show("p_32A_Indemnizacion : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets concept 33 with the daily wage capped at twice the UMA_Diario or SalarioMinimoDf base,
    ''' which AplicaUma "SI" chooses. This routine does not split the amount into Exento and
    ''' Gravado.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

        Try

            Dim StUMA As Double

            StUMA = VB.IIf(mCONCEPTOS("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            If mCONCEPTOS("33").Capturado Then
                If mCONCEPTOS("33").Cap1 <> 0 Then
                    ' The captured Cap1 is priced at the smaller of SueldoDiario and twice StUMA.
                    ' A wage exactly at the cap takes the second branch and gives the same value.
                    If mTRABAJADOR.SueldoDiario > (StUMA * 2) Then
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * (StUMA * 2)
                    Else
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS("33").Cap2 <> 0 Then
                    mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap2
                Else
                    mCONCEPTOS("33").Total = 0
                End If

            Else
                ' Cap1 records PrimaAntiguedad and Cap3 records Antiguedad, and the total
                ' multiplies both by the capped daily wage. Example: with StUMA 100 the cap is
                ' 200, so a SueldoDiario of 400 gives 200 × 12 × 3 = 7200, while a SueldoDiario of
                ' 150 gives 150 × 12 × 3 = 5400.
                If mTRABAJADOR.SueldoDiario > (StUMA * 2) Then
                    mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS("33").Cap3 = mTRABAJADOR.Antiguedad
                    mCONCEPTOS("33").Total = ((StUMA * 2) * mFINIQUITO.PrimaAntiguedad) * mTRABAJADOR.Antiguedad
                Else
                    mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS("33").Cap3 = mTRABAJADOR.Antiguedad
                    mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 44 and makes all of it exempt. EX44 is assigned here rather than added to,
    ''' which is why this routine has to run before p_44A_LiquidacionFondoAhorroEmpresa, which adds
    ''' to EX44.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            Dim ConcAux As CLS_CONCEPTO
            ConcAux = mCONCEPTOS("44")

            If ConcAux.Capturado Then
                If ConcAux.Cap1 <> 0 Then
                    ConcAux.Total = ConcAux.Cap1
                ElseIf ConcAux.Cap2 <> 0 Then
                    ConcAux.Total = ConcAux.Cap2
                ElseIf ConcAux.Cap3 <> 0 Then
                    ConcAux.Total = ConcAux.Cap3
                Else
                    ConcAux.Total = 0
                End If

                ConcAux.Exento = ConcAux.Total
                mCONCEPTOS("EX44").Total = ConcAux.Exento

            Else

                ' When saldo 54 exists, it sets both Total and Exento. When it is missing, both
                ' keep their earlier values before concept 42 is added. Example: a saldo of 5000
                ' plus a concept 42 of 300 gives 5300 exempt, and EX44 is 5300.
                If Not mSALDOS("54") Is Nothing Then
                    ConcAux.Total = mSALDOS("54").Saldo
                    ConcAux.Exento = mSALDOS("54").Saldo
                End If

                ConcAux.Total += mCONCEPTOS("42").Total
                ConcAux.Exento += mCONCEPTOS("42").Total
                mCONCEPTOS("EX44").Total = ConcAux.Exento

            End If
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Uses the same pattern as concept 44 but with saldo 54A, and it adds to EX44 instead of
    ''' replacing it. Example: after concept 44 leaves EX44 at 5300, a saldo of 5000 plus 300 from
    ''' concept 42 brings EX44 to 10600.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            Dim ConcAux As CLS_CONCEPTO
            ConcAux = mCONCEPTOS("44A")

            If ConcAux.Capturado Then
                If ConcAux.Cap1 <> 0 Then
                    ConcAux.Total = ConcAux.Cap1
                ElseIf ConcAux.Cap2 <> 0 Then
                    ConcAux.Total = ConcAux.Cap2
                ElseIf ConcAux.Cap3 <> 0 Then
                    ConcAux.Total = ConcAux.Cap3
                Else
                    ConcAux.Total = 0
                End If

                ConcAux.Exento = ConcAux.Total
                mCONCEPTOS("EX44").Total += ConcAux.Exento

            Else

                If Not mSALDOS("54A") Is Nothing Then
                    ConcAux.Total = mSALDOS("54A").Saldo
                    ConcAux.Exento = mSALDOS("54A").Saldo
                End If

                ConcAux.Total += mCONCEPTOS("42").Total
                ConcAux.Exento += mCONCEPTOS("42").Total
                mCONCEPTOS("EX44").Total += ConcAux.Exento

            End If
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Sets concept 45 for the period, caps its exempt part at a rounded ceiling, and mirrors the
    ''' result into concept 49 while adding to EX49, EXEN and PGR1.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) ' LINEA DEBE SER OMITIDA... POR LO MIENTRAS DEJAR PUESTA LA LINEA DE ABAJO
        ' Declared before the Try block so that the Catch can read the worker's Clave for its
        ' message.
        Dim CTRABAJADOR As CLS_TRABAJADORc
        Try


            Dim PERIODO As CLS_PERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS


            PERIODO = mPERIODO
            CTRABAJADOR = mTRABAJADOR

            CONCEPTOS = mCONCEPTOS
            ' Runs only when DVIG is positive or 45 is captured; otherwise 45, 49, EX49, EXEN and
            ' PGR1 are left untouched.
            If CONCEPTOS("DVIG").Total > 0 Or CONCEPTOS("45").Capturado Then


                Dim StUMA As Double
                Dim TopeVales As Double
                Dim ValeMonto As Double
                Dim PrcVale As Double
                Dim StMontoTotal As Double
                Dim DiasVales As Integer

                ' DiasVales is an Integer, so a fractional sum of DVIG and DVAC is rounded to a
                ' whole number.
                DiasVales = CONCEPTOS("DVIG").Total + CONCEPTOS("DVAC").Total

                Dim DiasVales_ANUAL As Integer = mANUALES("DVIG").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual

                Dim Ac_DPAG As Double = mANUALES("01").AcumuladoMensual + mANUALES("05").AcumuladoMensual + mANUALES("20").AcumuladoMensual

                ' A hire date inside the period zeroes the annual days and the amounts accumulated
                ' for 01, 05 and 20, so only the current period's values count.
                If CTRABAJADOR.FechaIngreso >= PERIODO.FechaInicial And CTRABAJADOR.FechaIngreso <= PERIODO.FechaFinal Then
                    DiasVales_ANUAL = 0
                    Ac_DPAG = 0
                End If

                '****************************************************************

                StUMA = VB.IIf(CONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' Example: a base of 100 gives 100 × 15.2 = 1520. Math.Round without a mode rounds
                ' a .5 to the even whole number.
                TopeVales = StUMA * 15.2
                TopeVales = Math.Round(TopeVales, 0)

                '*******************************************************************

                StMontoTotal = 0


                ' Outside month-end, an uncaptured concept leaves StMontoTotal at 0, so concept 45
                ' ends at 0 for the period.
                If PERIODO.IsMesFin Or CONCEPTOS("45").Capturado Then

                    ' A captured Cap1 is used as entered, without the cap or the rounding applied
                    ' to computed amounts.
                    If CONCEPTOS("45").Capturado Then
                        If CONCEPTOS("45").Cap1 <> 0 Then
                            StMontoTotal = CONCEPTOS("45").Cap1
                        Else
                            StMontoTotal = 0
                        End If
                    Else
                        ' When the trimmed TipoTrabajador starts with "S", the amount is StUMA ×
                        ' 10 / 30 per day over current plus annual days; for example, 100 × 10 /
                        ' 30 × 30 = 1000. Otherwise PrcVale is applied as a plain factor to
                        ' concepts 01, 05 and 20 plus Ac_DPAG.
                        If Mid(CTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                            PrcVale = gPARAMS02.ValesDespensaSp
                            StMontoTotal = (StUMA * 10) / 30 * (DiasVales + DiasVales_ANUAL)
                        Else
                            PrcVale = gPARAMS02.ValesDespensaCp
                            StMontoTotal = (CONCEPTOS("01").Total + CONCEPTOS("05").Total + CONCEPTOS("20").Total + Ac_DPAG) * PrcVale
                        End If

                        If StMontoTotal > TopeVales Then
                            StMontoTotal = TopeVales
                        End If

                        ' A fraction above 0.5 rounds up, and 0.5 or less is dropped. Example:
                        ' 999.6 becomes 1000 and 999.5 becomes 999.
                        If (StMontoTotal - CDbl(Fix(CDec(StMontoTotal)))) > 0.5 Then
                            StMontoTotal = Fix(CDec(StMontoTotal)) + 1
                        Else
                            StMontoTotal = Fix(CDec(StMontoTotal))
                        End If

                    End If

                End If

                CONCEPTOS("45").Total = StMontoTotal


                ' The exempt part is the smaller of the total and TopeVales. Example: a captured
                ' 2000 with a ceiling of 1520 puts 1520 into EX49 and EXEN and 480 into PGR1, and
                ' concept 49 gets Total 2000, Exento 1520 and Gravado 480.
                Dim TopeVale1 As Double = VB.IIf(CONCEPTOS("45").Total <= TopeVales, CONCEPTOS("45").Total, TopeVales)

                CONCEPTOS("EX49").Total = TopeVale1
                CONCEPTOS("EXEN").Total += CONCEPTOS("EX49").Total

                CONCEPTOS("PGR1").Total += (CONCEPTOS("45").Total - CONCEPTOS("EX49").Total)

                CONCEPTOS("49").Total = CONCEPTOS("45").Total

                CONCEPTOS("49").Exento = TopeVale1
                CONCEPTOS("49").Gravado = CONCEPTOS("49").Total - CONCEPTOS("49").Exento


            End If

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_ (" & CTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets concept 49Y from the captured fields, or from saldo 64 when it exists. It does not set
    ''' Exento or Gravado.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            Dim ConcAux As CLS_CONCEPTO
            ConcAux = mCONCEPTOS("49Y")

            If ConcAux.Capturado Then
                If ConcAux.Cap1 <> 0 Then
                    ConcAux.Total = ConcAux.Cap1
                ElseIf ConcAux.Cap2 <> 0 Then
                    ConcAux.Total = ConcAux.Cap2
                ElseIf ConcAux.Cap3 <> 0 Then
                    ConcAux.Total = ConcAux.Cap3
                Else
                    ConcAux.Total = 0
                End If
            Else
                ' When saldo 64 is missing, Total keeps whatever value it held before.
                If Not mSALDOS("64") Is Nothing Then
                    ConcAux.Total = mSALDOS("64").Saldo
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)

        End Try


    End Function

    ''' <summary>
    ''' Only a captured 49Z changes its total; an uncaptured concept keeps whatever value it already
    ''' had.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            Dim ConcAux As CLS_CONCEPTO
            ConcAux = mCONCEPTOS("49Z")

            If ConcAux.Capturado Then
                If ConcAux.Cap1 <> 0 Then
                    ConcAux.Total = ConcAux.Cap1
                ElseIf ConcAux.Cap2 <> 0 Then
                    ConcAux.Total = ConcAux.Cap2
                ElseIf ConcAux.Cap3 <> 0 Then
                    ConcAux.Total = ConcAux.Cap3
                Else
                    ConcAux.Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)

        End Try
    End Function

#End Region

#Region "DEDUCCIONES"

    ''' <summary>
    ''' Passes every argument plus AplicaPagoSubs to the inherited CalculaISRFiniquitoIncisoC.
    ''' ProcesarCalculoFiniquito calls this routine for the tax step, and being Overridable lets a
    ''' subclass replace it.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)

        Try

            Call CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out tax for the period by scaling PGR1 to a DiasProyecta-day base, applying the table
    ''' bracket, and scaling the result back to the days paid. When no days are paid, it works on
    ''' the year's accumulated amounts instead. The net of IMP1 minus CRED goes to 51 when positive
    ''' and to 51A when not, and a month-end pass can turn a negative IMP1 into a refund in 800 or
    ''' clear it.
    ''' </summary>
    Public Overridable Function d_51_ISPT_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        ' LINEA DEBE SER OMITIDA... POR LO MIENTRAS DEJAR PUESTA LA LINEA DE ABAJO
        Dim CTRABAJADOR As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Dim ANUALES As CLS_COLLECTION_CONCEPTOS


        CTRABAJADOR = mTRABAJADOR
        CONCEPTOS = mCONCEPTOS
        PERIODO = mPERIODO
        ANUALES = mANUALES

        Try

            Dim StLiLi As Double
            Dim StCuFi As Double
            Dim StSuEx As Double
            Dim StIsPr As Double
            Dim StCuFiDo As Double
            Dim StDiPr As Double


            Dim StIsPr_Ac As Double
            StDiPr = gPARAMS02.DiasProyecta

            Dim StDPAG As Double 'VA CONTENER EL TOTAL DE DÍAS  DPAG PRORRATEADO A SDSEOSS
            Dim StIsPr_Total_Prov As Double 'CONTIENE EL TOTAL DE lo proyectado
            Dim StIsPr_Total As Double
            Dim StIsPr_Total_Proy As Double
            Dim StIsPr_Saldo As Double
            Dim StIsPr_Diff As Double

            '*********  PRORRATEO   *************
            Dim StDPAG_Ac As Double = ANUALES("DVIG").AcumuladoMensual + ANUALES("DVAC").AcumuladoMensual + ANUALES("DPEND").AcumuladoMensual
            Dim StPGR1 As Double

            Dim tStCuFiDo As CLS_TABLAS_IMPUESTOS

            ' The paid days are DVIG plus DVAC plus DPEND, and this count decides below whether
            ' tax is prorated or taken from accumulations.
            StDPAG = CONCEPTOS("DVIG").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("DPEND").Total

            ' Example: a PGR1 of 3000 over 15 paid days with DiasProyecta 30.4 gives 3000 / 15 ×
            ' 30.4 = 6080. With 0 paid days, the base becomes the monthly accumulated PGR1 plus
            ' this period's PGR1.
            If StDPAG > 0 Then
                StPGR1 = (CONCEPTOS("PGR1").Total / StDPAG) * StDiPr
            Else
                StPGR1 = ANUALES("PGR1").AcumuladoMensual + CONCEPTOS("PGR1").Total
            End If

            ' All the table lookups are keyed by the same StPGR1. The row from
            ' GetTablaImpuestos113 supplies the bracket, and the CuotaFija of the row from
            ' GetTablaImpuestos115 becomes the credit.
            Dim tStLiLi As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(StPGR1)
            CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(StPGR1)
            tStCuFiDo = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(StPGR1)

            StLiLi = tStLiLi.LimiteInferior
            StCuFi = tStLiLi.CuotaFija
            StSuEx = tStLiLi.Excedente / 100

            ' Example: a base of 6080 in a bracket with LimiteInferior 5000, Excedente 20 and
            ' CuotaFija 300 gives (6080 − 5000) × 0.20 + 300 = 516.
            StIsPr_Ac = ((StPGR1 - StLiLi) * StSuEx) + StCuFi

            ' Scales back to the days paid: 516 / 30.4 × 15 ≈ 254.61. With no paid days, the IMP1
            ' already accumulated is subtracted instead.
            If StDPAG > 0 Then
                CONCEPTOS("IMP1").Total = StIsPr_Ac / StDiPr * StDPAG
            Else
                CONCEPTOS("IMP1").Total = StIsPr_Ac - ANUALES("IMP1").AcumuladoMensual
            End If

            CONCEPTOS("SUBS").Total = 0

            StCuFiDo = tStCuFiDo.CuotaFija

            ' The credit uses the same choice between scaling by paid days and subtracting the
            ' accumulated CRED.
            If StDPAG > 0 Then
                CONCEPTOS("CRED").Total = (StCuFiDo / StDiPr) * StDPAG
            Else
                CONCEPTOS("CRED").Total = StCuFiDo - ANUALES("CRED").AcumuladoMensual
            End If

            Dim StTotalISPT As Double
            StTotalISPT = CONCEPTOS("IMP1").Total - CONCEPTOS("CRED").Total

            Dim StISPT As Double
            Dim stCred As Double
            Dim StSUBS As Double

            Dim StTOTAL As Double


            ' A positive net goes to 51. Otherwise the negative net is kept in 51A, except that
            ' with no paid days 51A is set to 0 and CRED is made equal to IMP1 so the two cancel.
            If StTotalISPT > 0 Then
                CONCEPTOS("51").Total = StTotalISPT
                CONCEPTOS("51A").Total = 0
            Else
                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = StTotalISPT
                If StDPAG <= 0 Then
                    CONCEPTOS("51A").Total = 0
                    CONCEPTOS("CRED").Total = CONCEPTOS("IMP1").Total
                End If

            End If

            '*******************************************************************

            If PERIODO.IsMesFin Then
                ' The month length comes from FechaInicial's month. NumDias adds current and
                ' accumulated DVIG, SEPD, DPEND and DVAC, then removes DAUS and the absolute value
                ' of DINCAP. Example: 15 + 15 days less 2 absences gives 28.
                Dim NumDiasMes As Integer
                Dim NumDias As Double = 0
                NumDiasMes = Date.DaysInMonth(Year(PERIODO.FechaInicial), VB.Month(PERIODO.FechaInicial))

                'CORRECCION: SE AGREGAN LOS DIAS DE INCAPACIDAD QUE NO CONTABA EL CALCULO
                NumDias += CONCEPTOS("DVIG").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DPEND").Total + CONCEPTOS("DVAC").Total ' CAMBIADO EL 17/Mayo/2016
                NumDias -= CONCEPTOS("DAUS").Total + IIf(CONCEPTOS("DINCAP").Total < 0, CONCEPTOS("DINCAP").Total * -1, _
                        CONCEPTOS("DINCAP").Total)
                NumDias += ANUALES("DVIG").AcumuladoMensual + ANUALES("SEPD").AcumuladoMensual + ANUALES("DPEND").AcumuladoMensual + ANUALES("DVAC").AcumuladoMensual
                NumDias -= ANUALES("DAUS").AcumuladoMensual + IIf(ANUALES("DINCAP").AcumuladoMensual < 0, ANUALES("DINCAP").AcumuladoMensual * -1, _
                        ANUALES("DINCAP").AcumuladoMensual)
                ' FIN DE CORRECCION EL 18 DE MAYO 2006

                If CTRABAJADOR.Aplica_Dev_ISR And CONCEPTOS("IMP1").Total < 0 Then
                    ' With refunds enabled, a negative IMP1 becomes a positive 800, and 51A
                    ' becomes the credit prorated over the days counted. Example: a CRED of 300, a
                    ' 31-day month and 20 days give −193.55. When PERC is not positive, IMP1, CRED
                    ' and 800 are cleared while 51A keeps its value.
                    CONCEPTOS("800").Total = CONCEPTOS("IMP1").Total * -1
                    CONCEPTOS("51").Total = 0
                    CONCEPTOS("51A").Total = (CONCEPTOS("CRED").Total / NumDiasMes) * NumDias * -1
                    If CONCEPTOS("PERC").Total <= 0 Then
                        CONCEPTOS("IMP1").Total = 0
                        CONCEPTOS("CRED").Total = 0
                        CONCEPTOS("800").Total = 0
                    End If

                ElseIf Not CTRABAJADOR.Aplica_Dev_ISR And CONCEPTOS("IMP1").Total < 0 Then
                    ' Without refunds, a negative IMP1 clears all four concepts. A positive IMP1
                    ' at month-end leaves the earlier results as they are.
                    CONCEPTOS("IMP1").Total = 0
                    CONCEPTOS("CRED").Total = 0
                    CONCEPTOS("51").Total = 0
                    CONCEPTOS("51A").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_FIN_ (" & CTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Must run after concept 45 is set. An uncaptured 53 copies 45's total, a captured 53 with a
    ''' non-zero Cap1 overwrites both 53 and 45, and a captured 53 with Cap1 at 0 leaves both
    ''' unchanged.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("53").Capturado Then
                If CONCEPTOS("53").Cap1 <> 0 Then
                    CONCEPTOS("53").Total = CONCEPTOS("53").Cap1
                    CONCEPTOS("45").Total = CONCEPTOS("53").Cap1

                End If
            Else
                CONCEPTOS("53").Total = CONCEPTOS("45").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 54B is changed, with the first non-zero Cap field used as the amount;
    ''' otherwise the total stays as it was.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            Dim Ac As Double = mANUALES("54B").AcumuladoAnual

            Dim ConcAux As CLS_CONCEPTO
            ConcAux = mCONCEPTOS("54B")

            If ConcAux.Capturado Then
                If ConcAux.Cap1 <> 0 Then
                    ConcAux.Total = ConcAux.Cap1
                ElseIf ConcAux.Cap2 <> 0 Then
                    ConcAux.Total = ConcAux.Cap2
                ElseIf ConcAux.Cap3 <> 0 Then
                    ConcAux.Total = ConcAux.Cap3
                Else
                    ConcAux.Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)

        End Try


    End Function
#End Region

#Region "CALCULOS"

    ''' <summary>
    ''' Sets DVIG from Cap1 whenever Cap1 is non-zero, even without Capturado, and otherwise as
    ''' DiasTrabajados less DVAC. Example: 15 − 3 = 12, and a negative result is raised to 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN2(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) ' LINEA DEBE SER OMITIDA... POR LO MIENTRAS DEJAR PUESTA LA LINEA DE ABAJO

        Dim CTRABAJADOR As CLS_TRABAJADORc

        Try

            Dim PERIODO As CLS_PERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            CTRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS

            '*******************************************************************

            If CONCEPTOS("DVIG").Cap1 <> 0 Or CONCEPTOS("DVIG").Capturado = True Then
                CONCEPTOS("DVIG").Total = CONCEPTOS("DVIG").Cap1
            Else
                CONCEPTOS("DVIG").Total = CTRABAJADOR.DiasTrabajados - CONCEPTOS("DVAC").Total
            End If

            If CONCEPTOS("DVIG").Total < 0 Then
                CONCEPTOS("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & CTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Works like c_DVIG_DiasTrabajados_FIN2, except that when PagoConfianza is on, it can cap the
    ''' days for a month-end period.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) ' LINEA DEBE SER OMITIDA... POR LO MIENTRAS DEJAR PUESTA LA LINEA DE ABAJO

        Dim CTRABAJADOR As CLS_TRABAJADORc

        Try

            Dim PERIODO As CLS_PERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            CTRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            '*******************************************************************

            If CONCEPTOS("DVIG").Cap1 <> 0 Or CONCEPTOS("DVIG").Capturado = True Then
                CONCEPTOS("DVIG").Total = CONCEPTOS("DVIG").Cap1
            Else
                If gPARAMS02.PagoConfianza Then
                    ' The cap applies only when TipoTrabajador is not "SA", the period ends a
                    ' month, the period has at least 15 days and DiasTrabajados exceeds 15.
                    ' Example: a 31-day period with 16 days worked and 2 of DVAC gives 15 − 2 =
                    ' 13.
                    If CTRABAJADOR.TipoTrabajador.Trim <> "SA" And PERIODO.IsMesFin Then
                        If PERIODO.Dias >= 15 And CTRABAJADOR.DiasTrabajados > 15 Then
                            CONCEPTOS("DVIG").Total = 15 - CONCEPTOS("DVAC").Total
                        Else
                            CONCEPTOS("DVIG").Total = CTRABAJADOR.DiasTrabajados - CONCEPTOS("DVAC").Total
                        End If
                    Else
                        CONCEPTOS("DVIG").Total = CTRABAJADOR.DiasTrabajados - CONCEPTOS("DVAC").Total
                    End If
                Else
                    CONCEPTOS("DVIG").Total = CTRABAJADOR.DiasTrabajados - CONCEPTOS("DVAC").Total

                End If
            End If

            If CONCEPTOS("DVIG").Total < 0 Then
                CONCEPTOS("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & CTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Counts absence days into DAUS, either from the capture or from the worker's absence table
    ''' within a date window, and removes them from DVIG.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) ' LINEA DEBE SER OMITIDA... POR LO MIENTRAS DEJAR PUESTA LA LINEA DE ABAJO

        Dim CTRABAJADOR As CLS_TRABAJADORc

        Try

            Dim PERIODO As CLS_PERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            CTRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO

            ' Cleared first so that a captured Cap1 or a fresh count replaces any earlier value
            ' instead of adding to it.
            CONCEPTOS("DAUS").Total = 0
            '*******************************************************************

            If CONCEPTOS("DAUS").Capturado = True Then
                CONCEPTOS("DAUS").Total = CONCEPTOS("DAUS").Cap1
            Else

                Dim FechBusq0 As Date
                Dim FechBusq1 As Date

                ' TipoCorteIncapacidades "A" uses the period's cut-off dates, and any other value
                ' uses the period's own dates.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FechBusq0 = PERIODO.FechaCorteInicial
                    FechBusq1 = PERIODO.FechaCorteFinal
                Else
                    FechBusq0 = PERIODO.FechaInicial
                    FechBusq1 = PERIODO.FechaFinal
                End If

                ' When the worker's last movement falls inside the window, counting starts there,
                ' so absences before that movement are ignored.
                If CTRABAJADOR.FechaUltimoMov >= FechBusq0 And CTRABAJADOR.FechaUltimoMov <= FechBusq1 Then
                    FechBusq0 = CTRABAJADOR.FechaUltimoMov
                End If

                Dim dtAusent As DataTable
                Dim stFiltro As String
                Dim iAusen As Integer

                dtAusent = CTRABAJADOR.GetAusentismos()

                If Not dtAusent Is Nothing Then
                    ' Types F, O, P, R, S and PE are counted here, which differs from the set used
                    ' in p_30_AguinaldoProporcion. Each matching row counts as one day.
                    stFiltro = "(fecha_ausentismo>=#" & VB.Format(FechBusq0, "MM/dd/yyyy") & _
                                "#) AND (fecha_ausentismo<=#" & VB.Format(FechBusq1, "MM/dd/yyyy") & _
                                "#) AND (tipo_ausentismo IN ('F','O','P','R','S','PE'))"
                    iAusen = dtAusent.Select(stFiltro).Length
                End If

                CONCEPTOS("DAUS").Total = iAusen
                ' Lowers DVIG by the absences and floors it at 0. In ProcesarCalculoFiniquito this
                ' routine runs before c_DVIG_DiasTrabajados_FIN2, which assigns DVIG.Total again.
                CONCEPTOS("DVIG").Total -= CONCEPTOS("DAUS").Total

                If CONCEPTOS("DVIG").Total < 0 Then
                    CONCEPTOS("DVIG").Total = 0
                End If

            End If

            '*******************************************************************


        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try

    End Function

    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim CTRABAJADOR As CLS_TRABAJADORc
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO

            CTRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO

            Dim NumIncap As Integer = 0


            If CONCEPTOS("DINCAP").Capturado = True Then

                CONCEPTOS("DINCAP").Total = CONCEPTOS("DINCAP").Cap1

            Else

                Dim FechBusq0 As Date
                Dim FechBusq1 As Date

                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FechBusq0 = PERIODO.FechaCorteInicial
                    FechBusq1 = PERIODO.FechaCorteFinal
                Else
                    FechBusq0 = PERIODO.FechaInicial
                    FechBusq1 = PERIODO.FechaFinal
                End If

                If CTRABAJADOR.FechaUltimoMov >= FechBusq0 And CTRABAJADOR.FechaUltimoMov <= FechBusq1 Then
                    FechBusq0 = CTRABAJADOR.FechaUltimoMov
                End If

                Dim dtAusent As DataTable
                Dim stFiltro As String

                dtAusent = CTRABAJADOR.GetAusentismos()

                If Not dtAusent Is Nothing Then
                    stFiltro = "(fecha_ausentismo>=#" & VB.Format(FechBusq0, "MM/dd/yyyy") & _
                                "#) AND (fecha_ausentismo<=#" & VB.Format(FechBusq1, "MM/dd/yyyy") & _
                                "#) AND (tipo_ausentismo IN ('I'))"
                    NumIncap = dtAusent.Select(stFiltro).Length
                End If

                CONCEPTOS("DINCAP").Total = NumIncap

            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Rounds the net pay to a whole amount and records the difference in REDO, adding it to DEDU
    ''' so that PERC − DEDU equals the rounded TOTA.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Dim StRedondeo As Double
            Dim StTotalSinRedondeo As Double

            CONCEPTOS = mCONCEPTOS

            '*******************************************************************
            CONCEPTOS("TOTA").Total = CONCEPTOS("PERC").Total - CONCEPTOS("DEDU").Total

            ' Example: a net of 1234.60 becomes 1235, REDO is −0.40 and DEDU drops by 0.40.
            ' Math.Round without a mode sends a midpoint to the even number, so 1234.50 becomes
            ' 1234 with REDO at 0.50.
            StRedondeo = Math.Round(CONCEPTOS("TOTA").Total, 0)
            StTotalSinRedondeo = CONCEPTOS("TOTA").Total - StRedondeo

            StTotalSinRedondeo = Math.Round(StTotalSinRedondeo, 2)

            CONCEPTOS("REDO").Total = StTotalSinRedondeo

            CONCEPTOS("TOTA").Total = StRedondeo

            CONCEPTOS("DEDU").Total += CONCEPTOS("REDO").Total

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Passes the call through to the inherited EXENTOS_INDEMNIZACION_G_ and adds only the error
    ''' message.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Builds PIMSP as the sum of several contribution amounts, each a daily base times a day count
    ''' times a rate from the newest dbPORCIMSS row. PROIV and PROCV are also stored separately. Day
    ''' counts are read from DVIG, DVAC, DPEND, DAUS and DINCAP, so those concepts must already be
    ''' set when this runs.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
           ByVal mPERIODO As CLS_PERIODO, _
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim CTRABAJADOR As CLS_TRABAJADORc
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO

            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            '*******************************************************************
            Dim StUMA As Double
            Dim VECES_UMA As Double
            Dim Tope3 As Double
            '*******************************************************************

            Dim CFD As Double
            Dim CDGT As Double
            Dim CdPPD As Double
            Dim CRPT_P As Double
            Dim GuarFPD As Double
            Dim InvVida As Double
            Dim InvVidaT As Double
            Dim Ret As Double
            Dim CVT As Double
            Dim APINF As Double

            Dim Tope2 As Double
            Dim Tope23 As Double
            Dim MontoT23 As Double
            Dim T3SB As Double
            Dim SBC As Double
            Dim StMontoIMSS As Double


            Dim StRow() As DataRow
            Dim StCU As DataRow

            '*******************************************************************

            StUMA = VB.IIf(CONCEPTOS("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' The multiplier for the upper wage limit: a SueldoIntegrado at or above StUMA × 25
            ' switches two amounts to a capped base.
            VECES_UMA = 25

            Tope2 = StUMA * VECES_UMA
            Tope23 = StUMA * 3

            ' Takes the newest rate row dated up to the period's final date. With no row, every
            ' rate stays 0.
            StRow = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")

            If StRow.Length > 0 Then
                StCU = StRow(0)

                CFD = StCU.Item("cfp")
                CDGT = StCU.Item("cpp")
                CdPPD = StCU.Item("pdp")
                CRPT_P = StCU.Item("crpp")
                InvVida = StCU.Item("ivp")
                GuarFPD = StCU.Item("guard")
                InvVidaT = StCU.Item("ivst")
                ' Only retiro, cvp and APINF fall back to 0 on DBNull. The other columns are
                ' converted directly, so a DBNull there throws, and the Catch below handles it.
                Ret = IIf(Not IsDBNull(StCU.Item("retiro")), StCU.Item("retiro"), 0)
                CVT = IIf(Not IsDBNull(StCU.Item("cvp")), StCU.Item("cvp"), 0)
                APINF = IIf(Not IsDBNull(StCU.Item("APINF")), StCU.Item("APINF"), 0)

            End If


            Dim StMontoP As Double
            Dim StMontoDGTProp As Double
            Dim StMontoDGTProp2 As Double
            Dim StMontoPDP As Double
            Dim StMontoCRPT_P As Double
            Dim StMontoRT As Double
            Dim StMontoInvVidProp As Double

            Dim StMontoGuarPD As Double
            Dim StMontoProvCV As Double
            Dim StMontoProvCF As Double
            Dim StMontoProvCF_V As Double
            '*******************************************************************************************
            Dim StDPAG As Double
            Dim NumAus As Integer
            Dim NumIncap As Integer

            StDPAG = CONCEPTOS("DVIG").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("DPEND").Total

            NumAus = CONCEPTOS("DAUS").Total
            NumIncap = CONCEPTOS("DINCAP").Total


            '*******************************************************************

            Dim RiskTrabajo As Double
            ' The risk rate is the RIESGO_TRABAJO of the first gdtREgPATRONALES row for the
            ' worker's Clave, or 0 when there is none.
            StRow = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")

            If StRow.Length > 0 Then
                StCU = StRow(0)
                RiskTrabajo = StCU.Item("RIESGO_TRABAJO")

            Else
                RiskTrabajo = 0
            End If


            ' This amount is the only one that uses PERIODO.Dias instead of the paid days.
            ' Example: StUMA 100, 15 days, no incapacity and CFD 20 give 100 × 15 × 0.20 = 300.
            StMontoP = (StUMA * (PERIODO.Dias - NumIncap)) * (CFD / 100)


            '*******************************************************************
            If mTRABAJADOR.SueldoIntegrado > StUMA * 3 Then
                ' Only the part of the wage above three times StUMA counts. Example: a
                ' SueldoIntegrado of 500 with StUMA 100 gives (500 − 300) × 15 × CDGT%, which is
                ' 33 at 1.1.
                StMontoDGTProp = (mTRABAJADOR.SueldoIntegrado - StUMA * 3) * (StDPAG - NumIncap) * (CDGT / 100)
            Else
                StMontoDGTProp = 0
            End If


            ' PDP and CRPT_P remove only incapacity days, while RT, InvVida, GuarFPD and CV remove
            ' both incapacity and absence days.
            StMontoPDP = mTRABAJADOR.SueldoIntegrado * (StDPAG - (NumIncap)) * (CdPPD / 100)
            StMontoCRPT_P = mTRABAJADOR.SueldoIntegrado * (StDPAG - (NumIncap)) * (CRPT_P / 100)
            StMontoRT = mTRABAJADOR.SueldoIntegrado * (StDPAG - (NumIncap + NumAus)) * (RiskTrabajo / 100)

            If mTRABAJADOR.SueldoIntegrado >= StUMA * VECES_UMA Then  'Si el Sueldo Diario es mayor o igual al Tope
                ' Above the limit, the daily base becomes StUMA × InvVidaT instead of
                ' SueldoIntegrado; for example, 100 × 25 = 2500 per day.
                StMontoInvVidProp = (StUMA * InvVidaT) * (StDPAG - (NumIncap + NumAus)) * (InvVida / 100)
            Else
                StMontoInvVidProp = mTRABAJADOR.SueldoIntegrado * (StDPAG - (NumIncap + NumAus)) * (InvVida / 100)
            End If
            StMontoGuarPD = mTRABAJADOR.SueldoIntegrado * (StDPAG - (NumIncap + NumAus)) * (GuarFPD / 100)

            '*******************************************************************
            If mTRABAJADOR.SueldoIntegrado >= StUMA * VECES_UMA Then  'Si el Sueldo Diario es mayor o igual al Tope

                ' CV uses the same capped base as InvVida when the wage is at or above the limit.
                StMontoProvCV = (StUMA * InvVidaT) * (StDPAG - (NumIncap + NumAus)) * (CVT / 100)

                StMontoProvCF_V = APINF / 100


            Else

                StMontoProvCV = mTRABAJADOR.SueldoIntegrado * (StDPAG - (NumIncap + NumAus)) * (CVT / 100)
                StMontoProvCF_V = mTRABAJADOR.SueldoIntegrado
                StMontoProvCF_V = APINF / 100
            End If

            CONCEPTOS("PROIV").Total = StMontoInvVidProp
            CONCEPTOS("PROCV").Total = StMontoProvCV 'PROVISION CUOTAS CESANTIA Y VEJEZ

            ' PROIV and PROCV are included in this sum as well as being stored on their own.
            StMontoIMSS = StMontoP + StMontoDGTProp + StMontoPDP + StMontoCRPT_P + StMontoRT + StMontoInvVidProp + StMontoGuarPD + StMontoProvCV

            CONCEPTOS("PIMSP").Total = StMontoIMSS

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' PINFP is SueldoIntegrado × (paid days − DAUS) × 5%; incapacity days are not removed.
    ''' Example: 500 × 15 × 0.05 = 375.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim CTRABAJADOR As CLS_TRABAJADORc
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO

            CTRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO


            '*******************************************************************

            Dim StMontoPINF As Double
            Dim StDPAG As Double
            Dim NumAus As Integer

            StDPAG = CONCEPTOS("DVIG").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("DPEND").Total
            NumAus = CONCEPTOS("DAUS").Total


            StMontoPINF = CTRABAJADOR.SueldoIntegrado * (StDPAG - NumAus) * (5 / 100)

            '*******************************************************************

            CONCEPTOS("PINFP").Total = StMontoPINF

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' SAR uses the same base and days as PINFP at 2%. Example: 500 × 15 × 0.02 = 150.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            CONCEPTOS = mCONCEPTOS

            Dim StMontoSAR As Double
            Dim StDPAG As Double
            Dim NumAus As Integer

            StDPAG = CONCEPTOS("DVIG").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("DPEND").Total
            NumAus = CONCEPTOS("DAUS").Total

            StMontoSAR = mTRABAJADOR.SueldoIntegrado * (StDPAG - NumAus) * (2 / 100)

            CONCEPTOS("SAR").Total = StMontoSAR
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_FIN_ : " & ex.Message)
        End Try


    End Function
#End Region

#Region "PROCESAR"

    ''' <summary>
    ''' Runs the whole calculation in a fixed order, with later steps reading totals that earlier
    ''' ones wrote. Only exceptions that escape a called routine reach this handler, and they skip
    ''' every step after it.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO, _
                          ByVal LiqPrestamos As Boolean)

        Try


            ' Day concepts come first because income concepts, tax and provisions read DVAC, DAUS,
            ' DVIG and DINCAP.
            c_DIAS_DiasVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c_DAUS_DiasAusentismos_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c_DDESC_DiasDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' Assigns DVIG after the absence count has already been removed from it by
            ' c_DAUS_DiasAusentismos_FIN.
            c_DVIG_DiasTrabajados_FIN2(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            'PERCEPCIONES FINIQUITO----------
            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' p_10_HORAS_EXTRAS_FIN adds to PGR1 before the aggregate steps further down run.
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' 20A and 20B read the exit record for dates, balances and PagaVac, and p_21 then uses
            ' the same collection they have just filled.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Reads the annual EX30 to reduce its exemption ceiling, so mANUALES must already hold
            ' this year's accumulations.
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' Runs after 32, 32A, 32B and 33 have set their totals.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' p_42_FondoAhorro comes first because p_44 and p_44A both add concept 42's total.
            ' p_44 assigns EX44 before p_44A adds to it.
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            ' The concept 45 total set here is what d_53_VALES_DESPENSA_FIN copies later.
            p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS) ' SE CAMBIO DE P_32B_LiquidacionCajaAhorro A P_49Y_LiquidacionCajaAhorro

            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)




            ' DEDUCCIONES FINIQUITO-----
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            ' The adjustment and the PERC, EXEN and PGR1 aggregates run before the tax routines
            ' that read PGR1.
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' Tax runs only after the income aggregates and fnAplicaSaldoSyDeducciones have been
            ' processed. AplicaPagoSubs comes from the exit record.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS) ' P45 Vales Despensa


            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_60_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_79_HorasNoLaboradas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' CALCULOS FINIQUITO----

            c_PIMSP_PROVISION_IMSS_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The provisions come after deductions and read the same day concepts set at the
            ' start.
            c_PINFP_PROVISION_INFONAVIT_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' c_PERC_PERCEPCIONES_ is called a second time so that whatever it derives is rebuilt
            ' from the final concept values before DEDU and the cheque step run.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            ' Shows the error and stops, so the steps after the failing call do not run.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)

        End Try

    End Sub

#End Region

End Class
