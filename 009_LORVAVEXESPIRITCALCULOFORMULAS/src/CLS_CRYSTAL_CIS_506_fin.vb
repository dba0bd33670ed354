' Calculates a worker's termination settlement by filling Total, Exento and Gravado on the entries
' of one shared concept collection, keyed by codes such as "10", "30" or "PGR1".
' ProcesarCalculoFiniquito drives the run in a fixed order: day counts first, then the earning
' routines, then the earning totals, then deductions, provisions and final totals. It calls the
' settlement routines defined here and other routines that are not defined in this class. The
' routines pass data only through the collection: earlier steps leave values such as DVAC, EX10,
' 42 or 45 that later steps read, and many add their taxable part to PGR1 with +=, so the call
' order matters and each routine should run once per calculation. When an entry's Capturado flag
' is set, its Cap1 to Cap3 values usually replace the computed figure.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

''' <summary>
''' Settlement versions of the CLS_CRYSTAL_CIS_506 formulas. No function here returns a value; every
''' result is written into the concept collection that is passed in, so callers read the collection
''' afterwards.
''' </summary>
Public Class CLS_CRYSTAL_CIS_506_fin

    Inherits LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_CRYSTAL_CIS_506

    Private OPERACION As String

    ''' <summary>
    ''' Prices overtime concepts 10 (double rate), 11 (triple rate), 17 and 18. It splits 10, 17 and
    ''' 18 into exempt and taxable parts against one shared exemption ceiling. The exempt amounts go
    ''' to EX10, EX17 and EX18, and each later concept subtracts what the earlier ones already used,
    ''' so the order 10, then 17, then 18 below must be kept. Every taxable part is added to PGR1.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
   ByVal mPERIODO As CLS_PERIODO,
   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
   ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim ptrTRABAJADOR = mTRABAJADOR
                '200%
                .Item("10").Total = 0
                '300%
                .Item("11").Total = 0
                ' Only 10, 11 and EX10 are cleared on entry. The totals of 17 and 18 and their EX
                ' entries are assigned further down, and only when those items are captured.
                .Item("EX10").Total = 0
                ' The ceiling multiplier comes from item 10's Cap1 alone: under 9 gives 1, and 9
                ' or more gives 2. For example, Cap1 = 10 doubles every ceiling computed below,
                ' including those for 17 and 18.
                Dim mCALCULO As Integer = 1
                If .Item("10").Cap1 < 9 Then
                    mCALCULO = 1
                Else
                    mCALCULO = 2
                End If
                With .Item("10")
                    Dim mEXENTO As Double = 0
                    If .Capturado Then
                        ' Cap1 is priced as hours at one eighth of the daily wage, doubled:
                        ' SueldoDiario 400 and Cap1 3 give 400 / 8 * 2 * 3 = 300. When only Cap2
                        ' is set, it is taken as the amount. When both are non-zero, neither
                        ' branch runs and Total stays at the 0 set above.
                        If Not .Cap1 = 0 And .Cap2 = 0 Then
                            .Total = (ptrTRABAJADOR.SueldoDiario / 8) * 2 * .Cap1
                        End If
                        If .Cap1 = 0 And Not .Cap2 = 0 Then
                            .Total = .Cap2
                        End If
                        ' Ceiling = daily base (UMA when Exento_UMA is set, otherwise the minimum
                        ' wage) times 5 times mCALCULO. A base of 100 with mCALCULO 1 gives 500.
                        mEXENTO = IIf(.Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * mCALCULO
                        ' When the daily wage does not exceed the minimum wage, the whole amount
                        ' is exempt and nothing is added to PGR1.
                        If ptrTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            mCONCEPTOS.Item("EX10").Total = .Total
                            .Exento = .Total
                            .Gravado = .Total - .Exento
                        Else
                            ' Otherwise half the amount is the candidate exemption, limited by the
                            ' ceiling. With Total 300 and ceiling 500, half is 150, so EX10 = 150,
                            ' Gravado = 150 and PGR1 grows by 150. With Total 1400, half is 700,
                            ' which is over 500, so Exento = 500 and Gravado = 900.
                            If (.Total / 2) <= mEXENTO Then
                                mCONCEPTOS.Item("EX10").Total = (.Total / 2)
                                mCONCEPTOS.Item("PGR1").Total += (.Total / 2)
                                .Exento = .Total / 2
                                .Gravado = .Total - .Exento
                            Else
                                mCONCEPTOS.Item("EX10").Total = mEXENTO
                                mCONCEPTOS.Item("PGR1").Total += (.Total - mEXENTO)
                                .Exento = mEXENTO
                                .Gravado = .Total - .Exento
                            End If
                        End If
                    End If
                End With
                ' Triple-rate hours are fully taxable: 400 / 8 * 3 * 2 hours = 300, all of it
                ' added to PGR1. Only Cap1 is read for this item.
                With .Item("11")
                    If .Capturado Then
                        .Total = (ptrTRABAJADOR.SueldoDiario / 8) * (3) * .Cap1
                        mCONCEPTOS.Item("PGR1").Total += .Total
                        .Exento = 0
                        .Gravado = .Total - .Exento
                    End If
                End With
                ' Same split as item 10, but the amount is the whole daily wage times 2 times
                ' Cap1, with no division by 8: 400 * 2 * 1 = 800. The ceiling again uses mCALCULO,
                ' which was taken from item 10's Cap1, not from this item.
                With .Item("17")
                    Dim mEXENTO As Double = 0
                    If .Capturado Then
                        If Not .Cap1 = 0 And .Cap2 = 0 Then
                            .Total = ptrTRABAJADOR.SueldoDiario * 2 * .Cap1
                        End If
                        If .Cap1 = 0 And Not .Cap2 = 0 Then
                            .Total = .Cap2
                        End If
                        mEXENTO = IIf(.Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * mCALCULO
                        If ptrTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            mCONCEPTOS.Item("EX17").Total = .Total
                            .Exento = .Total
                            .Gravado = .Total - .Exento
                        Else
                            ' The ceiling is shared, so half of this amount plus what EX10 already
                            ' took must fit under it. Example: ceiling 500, EX10 150, Total 800.
                            ' Then 400 + 150 exceeds 500, so EX17 = 500 - 150 = 350, Exento 350,
                            ' Gravado 450, and PGR1 grows by 450.
                            If (.Total / 2 + mCONCEPTOS.Item("EX10").Total) <= mEXENTO Then
                                mCONCEPTOS.Item("EX17").Total = (.Total / 2)
                                mCONCEPTOS.Item("PGR1").Total += (.Total / 2)
                                .Exento = .Total / 2
                                .Gravado = .Total - .Exento
                            Else
                                mCONCEPTOS.Item("EX17").Total = mEXENTO - mCONCEPTOS.Item("EX10").Total
                                mCONCEPTOS.Item("PGR1").Total += (.Total - mCONCEPTOS.Item("EX17").Total)
                                .Exento = (mEXENTO - mCONCEPTOS.Item("EX10").Total)
                                .Gravado = .Total - .Exento
                            End If
                        End If
                    End If
                End With
                ' Same as item 17, with the ceiling reduced by both EX10 and EX17. EX17 is read as
                ' it stands; it is written above only when item 17 is captured.
                With .Item("18")
                    Dim mEXENTO As Double = 0
                    If .Capturado Then
                        If Not .Cap1 = 0 And .Cap2 = 0 Then
                            .Total = ptrTRABAJADOR.SueldoDiario * 2 * .Cap1
                        End If
                        If .Cap1 = 0 And Not .Cap2 = 0 Then
                            .Total = .Cap2
                        End If
                        mEXENTO = IIf(.Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * mCALCULO
                        If ptrTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            mCONCEPTOS.Item("EX18").Total = .Total
                            .Exento = .Total
                            .Gravado = .Total - .Exento
                        Else
                            ' Example: ceiling 500, EX10 150, EX17 350, Total 200. Then 100 + 500
                            ' exceeds 500, so EX18 = 500 - 150 - 350 = 0, and the full 200 is
                            ' taxable and added to PGR1.
                            If (.Total / 2 + mCONCEPTOS.Item("EX10").Total + mCONCEPTOS.Item("EX17").Total) <= mEXENTO Then
                                mCONCEPTOS.Item("EX18").Total = (.Total / 2)
                                mCONCEPTOS.Item("PGR1").Total += (.Total / 2)
                                .Exento = .Total / 2
                                .Gravado = .Total - .Exento
                            Else
                                mCONCEPTOS.Item("EX18").Total = mEXENTO - mCONCEPTOS.Item("EX10").Total - mCONCEPTOS.Item("EX17").Total
                                mCONCEPTOS.Item("PGR1").Total += (.Total - mCONCEPTOS.Item("EX18").Total)
                                .Exento = (mEXENTO - mCONCEPTOS.Item("EX10").Total - mCONCEPTOS.Item("EX17").Total)
                                .Gravado = .Total - .Exento
                            End If
                        End If
                    End If
                End With

            End With
        Catch mEX As Exception
            ' An exception skips the remaining items and is only reported in a message box. Values
            ' written before the failure stay in the collection.
            MessageBox.Show("HORAS_EXTRAS_() : " & mEX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices concept 19 as days times the daily wage times gPARAMS02.PrimaDominical, exempting up
    ''' to one daily base per day and adding any excess to PGR1. A Cap2 day count takes precedence
    ''' over Cap1. The outer test also passes when only Capturado is set, but if both Cap1 and Cap2
    ''' are zero, nothing is computed.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If Not .Item("19").Cap1 = 0 Or Not .Item("19").Cap2 = 0 Or .Item("19").Capturado Then
                        Dim mEXENTO As Double = 0
                        ' The Cap2 path skips the worker exclusions checked in the Cap1 path.
                        ' Example: Cap2 2, wage 400, PrimaDominical 0.25 gives 200. With a base of
                        ' 100 the limit is 200, so all 200 is exempt. With wage 600 the amount is
                        ' 300, so EX19 = 200 and PGR1 grows by 100.
                        If .Item("19").Cap2 <> 0 Then
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            mEXENTO = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > (mEXENTO * .Item("19").Cap2) Then
                                .Item("EX19").Total = mEXENTO * .Item("19").Cap2
                                .Item("PGR1").Total += (.Item("19").Total - (mEXENTO * .Item("19").Cap2))
                                .Item("19").Exento = (mEXENTO * .Item("19").Cap2)
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        ElseIf .Item("19").Cap1 <> 0 Then
                            ' InStr looks for the trimmed worker value anywhere inside the
                            ' parameter string, so these lists match by substring. A match clears
                            ' Capturado and leaves the function with Total untouched. The
                            ' department and position lists below work the same way.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR.TipoTrabajador.Trim) <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR.ClaveDepartamento.Trim) <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR.ClavePuesto.Trim) <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            ' A rest day equal to "DOMINGO" in either Descanso field also excludes
                            ' the worker. The comparison is exact after Trim, so letter case
                            ' matters.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            ' Same pricing and exemption as the Cap2 path, using Cap1 as the day
                            ' count.
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            mEXENTO = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > (mEXENTO * .Item("19").Cap1) Then
                                .Item("EX19").Total = mEXENTO * .Item("19").Cap1
                                .Item("PGR1").Total += (.Item("19").Total - (mEXENTO * .Item("19").Cap1))
                                .Item("19").Exento = (mEXENTO * .Item("19").Cap1)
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
        Catch mEX As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & mEX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 20A (vacation pay) and DVAC, and may seed item 21 for the later premium step. A
    ''' captured value wins. Otherwise, for a settlement key other than "F09", the amount is
    ''' proportional to the days since the last anniversary. For "F09", it comes from a factors
    ''' table by completed years of service. Exceptions are shown in a message and leave the
    ''' collection partly updated.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mFINIQUITO As CLS_FINIQUITO)
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    ' When captured, Cap1 counts days at the daily wage; otherwise Cap2 is the
                    ' amount. The result is fully taxable and added to PGR1.
                    If .Item("20A").Capturado Then
                        If .Item("20A").Cap1 <> 0 Then
                            .Item("20A").Total = (.Item("20A").Cap1) * mTRABAJADOR.SueldoDiario
                        Else
                            .Item("20A").Total = .Item("20A").Cap2
                        End If
                        .Item("PGR1").Total += .Item("20A").Total
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        mCONCEPTOS("21").Cap1 = 0
                        mCONCEPTOS("21").Capturado = False
                        ' The anniversary must not fall after the termination date. If the last
                        ' anniversary is later than FechaBaja, the count starts from the one a
                        ' year earlier.
                        Dim mANIVERSARIO As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                        If mFINIQUITO.FechaBaja < mANIVERSARIO Then
                            mANIVERSARIO = mANIVERSARIO.AddYears(-1)
                        End If
                        ' Inclusive day count: from the anniversary through the same day is 1, so
                        ' a termination 72 days after the anniversary counts 73.
                        Dim mDiasTranscurridos As Integer = DateDiff(DateInterval.Day, mANIVERSARIO, mFINIQUITO.FechaBaja) + 1
                        Dim mACUMULADO As Double = 0
                        ' Days earned per calendar day times days elapsed. With a
                        ' PrestacionVacaciones of 12 and 73 days, that is 12 / 365 * 73 = 2.4
                        ' days. At a wage of 500 the amount is 1200, which is also added to PGR1.
                        Dim mDiasXProporcion As Double = mTRABAJADOR.PrestacionVacaciones / 365
                        Dim mDiasXanioVacaciones As Double = mDiasXProporcion * mDiasTranscurridos
                        Dim mDiasXimporteVacaciones As Double = mDiasXanioVacaciones * mTRABAJADOR.SueldoDiario
                        Dim mimporte As Double = .Item("20A").Total
                        Dim mPrimaVac As Double = mTRABAJADOR.PrestacionPrimaVacacional / 100
                        ' Cap1 keeps the fractional day count, which is later copied to DVAC and
                        ' possibly to item 21.
                        .Item("20A").Cap1 = mDiasXanioVacaciones
                        .Item("20A").Total = mDiasXimporteVacaciones
                        .Item("PGR1").Total += mDiasXimporteVacaciones
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        mCONCEPTOS("21").Cap1 = 0
                        mCONCEPTOS("21").Capturado = False
                        Dim mDiasTranscurridos As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        ' Integer division keeps only completed years: 548 days and 500 days
                        ' both give 1 year. A result of 0 becomes 1, so the factors table is
                        ' always asked for at least the first year.
                        mDiasTranscurridos \= 365
                        mDiasTranscurridos = Decimal.Truncate(mDiasTranscurridos)
                        mDiasTranscurridos = IIf(mDiasTranscurridos <= 0, 1, mDiasTranscurridos)
                        Dim mDiasXanioVacaciones As Double = 0
                        'Aplicar los dias de vacaciones por año cumplido del trabajador
                        Dim mFactores As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mDiasTranscurridos)
                        If mFactores IsNot Nothing Then
                            Dim mRowFactor As DataRow = mFactores.Rows(0)
                            mDiasXanioVacaciones = IIf(Not IsDBNull(mRowFactor.Item("VACACIONES_DIF")), mRowFactor.Item("VACACIONES_DIF"), 0)
                        End If
                        ' Example: 12 factor days at a wage of 400 give 4800. This branch does not
                        ' add to PGR1.
                        Dim mDiasXimporteVacaciones As Double = mDiasXanioVacaciones * mTRABAJADOR.SueldoDiario
                        .Item("20A").Cap1 = mDiasXanioVacaciones
                        .Item("20A").Total = mDiasXimporteVacaciones
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    End If
                    ' DVAC always ends with 20A's Cap1, including in the captured path, so the
                    ' day-based steps that read DVAC see the same figure.
                    .Item("DVAC").Total = .Item("20A").Cap1
                    'con prima vacacional
                    If mCONCEPTOS("21").Cap3 = 0 And Not mCONCEPTOS("21").Capturado Then
                        ' When item 21 has no Cap3 and no captured days, it receives the vacation
                        ' days and is marked captured. That makes p_21_PRIMA_VACACIONAL_FIN_ take
                        ' its captured route, so this step must run first.
                        If mCONCEPTOS("21").Cap1 = 0 And Not mCONCEPTOS("21").Capturado Then
                            mCONCEPTOS("21").Cap1 = .Item("20A").Cap1
                            mCONCEPTOS("21").Capturado = True
                        End If
                    End If
                Catch ex As Exception
                    MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' Pays the remaining vacation balance as concept 20B at the daily wage, fully taxable and not
    ''' added to PGR1. A captured Cap1 gives the balance. Otherwise, when the settlement's PagaVac
    ''' is "SI", the balance comes from gdtVACACIONESSALDOS. In every other case the balance, and so
    ''' the total, is 0.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim mSALDO_VACACIONES As Integer = 0
                Dim mPRESTACION As Integer = 0
                Dim mDURACION As Integer = 0
                ' The Integer local rounds a fractional Cap1 to a whole number of days.
                If .Item("20B").Capturado Then
                    mSALDO_VACACIONES = .Item("20B").Cap1
                ElseIf mFINIQUITO.PagaVac = "SI" Then
                    ' Apostrophes in the key are doubled so they do not end the quoted literal in
                    ' the filter. Only the first matching row is used, and no match leaves all
                    ' three values at 0.
                    Dim mROWS() As DataRow = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(mFINIQUITO.ClaveTrabajador, "'", "''") & "'")
                    If mROWS.Length > 0 Then
                        mSALDO_VACACIONES = mROWS(0).Item("SALDO")
                        mPRESTACION = mROWS(0).Item("PRESTACION")
                        mDURACION = mROWS(0).Item("DURACION")
                        .Item("20B").Cap1 = mSALDO_VACACIONES
                        .Item("20B").Cap2 = mPRESTACION
                        .Item("20B").Cap3 = mDURACION
                    End If
                End If
                ' Cap1 to Cap3 are always rewritten from the locals. In the captured path this
                ' sets Cap2 and Cap3 to 0.
                .Item("20B").Cap1 = mSALDO_VACACIONES
                .Item("20B").Cap2 = mPRESTACION
                .Item("20B").Cap3 = mDURACION
                ' Example: a balance of 6 days at a wage of 450 gives Total 2700, with Gravado
                ' equal to Total.
                .Item("20B").Total = mSALDO_VACACIONES * mTRABAJADOR.SueldoDiario
                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses how the vacation premium, item 21, is computed. A captured item or a non-zero Cap3
    ''' goes to the captured routine; anything else goes to the proportional one.
    ''' p_20A_VacacionesProporcion may mark 21 as captured beforehand, which decides the route here.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("21").Capturado Or .Item("21").Cap3 <> 0 Then
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, _
                           mPERIODO, _
                           mCONCEPTOS, _
                           mCONCEPTOSANUALES)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, _
                          mPERIODO, _
                          mCONCEPTOS, _
                          mCONCEPTOSANUALES)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the year-end bonus, concept 30, and its exempt share EX30. A captured Cap1 or Cap2 is
    ''' taken as an amount. Otherwise the bonus is proportional to days worked this calendar year,
    ''' less certain absences, or, for key "F09", comes from a factors table by completed years. The
    ''' exemption is 30 daily bases less what EX30 already exempted this year, per mANUALES.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                                     ByVal mPERIODO As CLS_PERIODO, _
                                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                                     ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                ' Cap1 here is an amount, not days: it is copied to Total as it stands.
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        '' Proporcional
                        Dim mFechaIngreso As Date = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)
                        ' The count starts on January 1 of the termination year, or on the hire
                        ' date if that is later in the same year.
                        If mFINIQUITO.FechaIngreso >= mFechaIngreso Then
                            mFechaIngreso = mFINIQUITO.FechaIngreso
                        End If
                        Dim mWHERE As String
                        ' Absences of types F, P, X and S inside the window each remove one day.
                        ' With no absence table, nothing is removed.
                        Dim mROWSAUSE As DataTable = mTRABAJADOR.GetAusentismos
                        Dim mAUSENSOS As Integer = 0
                        If mROWSAUSE IsNot Nothing Then
                            ' The dates are written month-first between # signs, the order the
                            ' DataTable filter syntax reads, so the format string must stay as it
                            ' is.
                            mWHERE = "(fecha_ausentismo>=#" & Format(mFechaIngreso, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                            mAUSENSOS = mROWSAUSE.Select(mWHERE).Length
                        End If
                        ' Inclusive days minus absences. From January 1 to March 31 in a non-leap
                        ' year with 2 absences: 90 - 2 = 88.
                        Dim mDiasTranscurridos As Integer = DateDiff(DateInterval.Day, mFechaIngreso, mFINIQUITO.FechaBaja) + 1 - mAUSENSOS
                        ' Example: PrestacionAguinaldo 15 and 90 days give 15 / 365 * 90 ≈ 3.70
                        ' days in Cap1. At a wage of 400, Total ≈ 1479.45.
                        Dim mDiasXProporcion As Double = mTRABAJADOR.PrestacionAguinaldo / 365
                        Dim mDIASXProporcionAguinaldo As Integer = mDiasTranscurridos
                        Dim mDiasXProporcionMonto As Double = mDiasXProporcion * mDIASXProporcionAguinaldo * mTRABAJADOR.SueldoDiario
                        .Item("30").Cap1 = mDiasXProporcion * mDIASXProporcionAguinaldo
                        .Item("30").Total = mDiasXProporcionMonto
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        Dim mDiasTranscurridos As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        ' Same Integer division as in the vacation step: 548 days give 1
                        ' year, and under one year becomes 1.
                        mDiasTranscurridos \= 365
                        mDiasTranscurridos = Decimal.Truncate(mDiasTranscurridos)
                        mDiasTranscurridos = IIf(mDiasTranscurridos <= 0, 1, mDiasTranscurridos)
                        Dim mDIASXProporcionAguinaldo As Integer = 0
                        ' The AGUINALDO_DIF value of the first factors row for the completed years
                        ' gives the days, and a null gives 0. The Integer local rounds a
                        ' fractional value. An empty table throws at Rows(0), which ends in the
                        ' message box.
                        Dim mFactores As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mDiasTranscurridos)
                        If mFactores IsNot Nothing Then
                            Dim mRowFactor As DataRow = mFactores.Rows(0)
                            mDIASXProporcionAguinaldo = IIf(Not IsDBNull(mRowFactor.Item("AGUINALDO_DIF")), mRowFactor.Item("AGUINALDO_DIF"), 0)
                        End If
                        .Item("30").Cap1 = mDIASXProporcionAguinaldo
                        .Item("30").Total = mDIASXProporcionAguinaldo * mTRABAJADOR.SueldoDiario
                    End If
                End If
                '' 30 DIAS X UMA EXENTOS
                Dim mEXENTO As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                ' Subtracts the exemption already used this year. With a base of 100 the ceiling
                ' is 3000. If 1000 is already accumulated, 2000 remains, and a Total of 2500
                ' splits into Exento 2000 and Gravado 500. A remainder below zero is floored to 0,
                ' which makes the whole bonus taxable.
                mEXENTO -= mANUALES("EX30").AcumuladoAnual
                mEXENTO = IIf(mEXENTO < 0, 0, mEXENTO)
                ' A Total equal to the remaining ceiling is wholly exempt.
                If .Item("30").Total > mEXENTO And mEXENTO > 0 Then
                    .Item("EX30").Total = mEXENTO
                    .Item("30").Exento = mEXENTO
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf .Item("30").Total <= mEXENTO And mEXENTO > 0 Then
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf mEXENTO = 0 Then
                    .Item("EX30").Total = 0
                    .Item("30").Exento = 0
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets severance, concept 32. Outside key "F05", a captured item uses Cap1 days at the daily
    ''' wage, or else Cap2, or else Cap3 as the amount. Otherwise the first non-zero settlement
    ''' field wins: AntiguedadMonto, then IndemnizacionMeses as 30-day months, then
    ''' IndeminizacionDias, then AntiguedadDias. The settlement key is compared without Trim. Exento
    ''' and Gravado are left to the exemption step that runs later.
    ''' </summary>
    Public Function p_32_Indemnizacion(mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS("32")
                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                ElseIf mFINIQUITO.ClaveFiniquito <> "F05" Then
                    ' Cap1 is worked back as a day count. An amount of 15000 at a wage of 500
                    ' gives 30 days. Three months give Cap1 90 and Total 90 * 500 = 45000. When
                    ' every field is 0, Cap1 and Total keep their previous values.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' Key "F05" follows the same order of settlement fields whether or not the
                    ' item is captured, but uses the item's own Cap3 as the daily rate instead of
                    ' the worker's wage.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .Total = (mFINIQUITO.IndemnizacionMeses * 30) * .Cap3
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = mFINIQUITO.IndeminizacionDias * .Cap3
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = mFINIQUITO.AntiguedadDias * .Cap3
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 32A from a years figure: captured Cap1, or AntiguedadDias / 365. It then
    ''' recomputes days and amount when the key is "F03" or the worker's Antiguedad is at least 15.
    ''' The whole amount is taxable.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            Dim mEXENTO As Double = IIf(mCONCEPTOS("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            '20 dias/año tablas
            Dim mDIASXANIO As Double
            '20 dias/año capturado
            If mCONCEPTOS("32A").Capturado Then
                ' The captured Total is taken from Cap2. It stays only if neither recalculation
                ' condition below holds.
                mDIASXANIO = mCONCEPTOS("32A").Cap1
                mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap2
            Else
                ' A fraction of 0.49 or more rounds the years up. Otherwise the exact fraction is
                ' kept, not truncated. 1000 days give 2.74, which becomes 3; 900 days give 2.47,
                ' which stays 2.47.
                mDIASXANIO = mFINIQUITO.AntiguedadDias
                mDIASXANIO /= 365
                If (mDIASXANIO - Decimal.Truncate(mDIASXANIO) >= 0.49) Then
                    mDIASXANIO = Decimal.Truncate(mDIASXANIO) + 1
                Else
                    mDIASXANIO = mFINIQUITO.AntiguedadDias / 365
                End If

            End If
            If mDIASXANIO > 0 Then
                ' Cap1 = years figure times Antiguedad expressed in days, and Total = that times
                ' the daily wage. With a figure of 2 and Antiguedad 1, Cap1 is 730. Both
                ' conditions apply the same formula, so meeting both gives the same result once.
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    mCONCEPTOS("32A").Cap1 = mDIASXANIO * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS("32A").Total = (mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1)
                End If
                If mTRABAJADOR.Antiguedad >= 15 Then
                    mCONCEPTOS("32A").Cap1 = mDIASXANIO * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS("32A").Total = (mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1)
                End If
            End If
            ' Exento is always 0 here, so Gravado equals Total whichever path set it.
            mCONCEPTOS("32A").Exento = 0
            mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 32B only when captured, taking Cap1 as the amount. Otherwise Total is left as
    ''' it was.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR As CLS_TRABAJADORc, _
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
    ''' Sets the seniority premium, concept 33. The daily wage it uses is capped at twice the daily
    ''' base: UMA when AplicaUma is "SI", otherwise the minimum wage. Exento and Gravado are not set
    ''' here; the exemption step that runs afterwards handles them.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            Dim mEXENTO As Double = IIf(mCONCEPTOS("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' When captured, Cap1 counts days at the capped wage. With a base of 100 and a wage of
            ' 350, each day pays 200, so Cap1 10 gives 2000. Cap2 is an amount, and 0 applies when
            ' neither is set.
            If mCONCEPTOS("33").Capturado Then
                If mCONCEPTOS("33").Cap1 <> 0 Then
                    If mTRABAJADOR.SueldoDiario > (mEXENTO * 2) Then
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * (mEXENTO * 2)
                    Else
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS("33").Cap2 <> 0 Then
                    mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap2
                Else
                    mCONCEPTOS("33").Total = 0
                End If
            Else
                Dim mANTIGUEDAD As Double
                ' Key "F03" rounds the settlement's Antiguedad years: a fraction of 0.49 or more
                ' rounds up, and anything less truncates. So 5.6 becomes 6 and 5.3 becomes 5.
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    mANTIGUEDAD = mFINIQUITO.Antiguedad

                    If (mANTIGUEDAD - Decimal.Truncate(mANTIGUEDAD) >= 0.49) Then
                        mANTIGUEDAD = Decimal.Truncate(mANTIGUEDAD) + 1
                    Else
                        mANTIGUEDAD = Decimal.Truncate(mANTIGUEDAD)
                    End If
                    ' Total = capped wage times PrimaAntiguedad times years. With a capped wage of
                    ' 200, PrimaAntiguedad 12 and 6 years, Total = 14400. Cap1 records
                    ' PrimaAntiguedad.
                    If mTRABAJADOR.SueldoDiario > (mEXENTO * 2) Then
                        mCONCEPTOS("33").Cap1 = (mFINIQUITO.PrimaAntiguedad)
                        mCONCEPTOS("33").Total = ((mEXENTO * 2) * mFINIQUITO.PrimaAntiguedad) * mANTIGUEDAD
                    Else
                        mCONCEPTOS("33").Cap1 = (mFINIQUITO.PrimaAntiguedad)
                        mCONCEPTOS("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * mANTIGUEDAD
                    End If
                End If
                ' The same calculation applies when the worker's own Antiguedad is 15 or more,
                ' while the years still come from the settlement's figure. When neither condition
                ' holds, Cap1 and Total are left untouched.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    mANTIGUEDAD = mFINIQUITO.Antiguedad

                    If (mANTIGUEDAD - Decimal.Truncate(mANTIGUEDAD) >= 0.49) Then
                        mANTIGUEDAD = Decimal.Truncate(mANTIGUEDAD) + 1
                    Else
                        mANTIGUEDAD = Decimal.Truncate(mANTIGUEDAD)
                    End If

                    If mTRABAJADOR.SueldoDiario > (mEXENTO * 2) Then
                        mCONCEPTOS("33").Cap1 = (mFINIQUITO.PrimaAntiguedad)
                        mCONCEPTOS("33").Total = ((mEXENTO * 2) * mFINIQUITO.PrimaAntiguedad) * mANTIGUEDAD
                    Else
                        mCONCEPTOS("33").Cap1 = (mFINIQUITO.PrimaAntiguedad)
                        mCONCEPTOS("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * mANTIGUEDAD
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 40B from Cap1 when captured. It then always adds 40B's Total to PGR1, even when
    ''' not captured, in which case whatever Total already held is added. The whole amount is
    ''' taxable.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                End If
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, concept 41A takes Cap2 if non-zero, otherwise Cap1, and copies the amount
    ''' into 53E. Its Total is always added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                    .Item("53E").Total = .Item("41A").Total
                End If
                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, concept 41C is Cap1 days at the daily wage. It also overwrites 40B's Total,
    ''' Exento and Gravado with the same amount. Its own Total is always added to PGR1.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                     ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    ' This runs after the 40B routine, so the 40B figures written here replace the
                    ' ones computed there. The amount that routine already added to PGR1 is not
                    ' changed.
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the worker's savings-fund payout, concept 44, as fully exempt, and starts EX44 with it.
    ''' A captured item takes the first non-zero of Cap1, Cap2 and Cap3. Otherwise the payout is the
    ''' balance of saldo "54" plus the period's concept 42. EX44 is assigned here and accumulated by
    ''' p_44A_LiquidacionFondoAhorroEmpresa, so this step must run before that one.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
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
                    .Exento = .Total
                    mCONCEPTOS("EX44").Total = .Exento
                Else
                    ' Without a "54" balance, Total and Exento keep their earlier values, and 42
                    ' is added on top of them.
                    If mSALDOS("54") IsNot Nothing Then
                        .Total = mSALDOS("54").Saldo
                        .Exento = mSALDOS("54").Saldo
                    End If
                    ' Example: balance 5000 and 42 Total 200 give Total and Exento 5200, and EX44
                    ' = 5200.
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total
                    mCONCEPTOS("EX44").Total = .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the employer savings-fund payout, concept 44A, the same way as concept 44, but from
    ''' saldo "54A". It adds its exempt amount to EX44 instead of replacing it. With EX44 at 5200
    ''' and 44A at 5200, EX44 becomes 10400.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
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
                    mCONCEPTOS("EX44").Total += .Exento
                Else
                    If mSALDOS("54A") IsNot Nothing Then
                        .Total = mSALDOS("54A").Saldo
                        .Exento = mSALDOS("54A").Saldo
                    End If
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total
                    mCONCEPTOS("EX44").Total += .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets food vouchers, concept 45, and mirrors them into 49 and EX49 with an exemption ceiling
    ''' of one daily base per voucher day. A captured Cap1 is taken as a fully exempt amount.
    ''' Otherwise the amount is the daily wage times the voucher days times a rate from gPARAMS02.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                              ByVal mPERIODO As CLS_PERIODO, _
                                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim mTRABAJADOR_VIGENTE_ANTERIOR = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                        Dim mTRABAJADOR_VIGENTE_ACTUAL = CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                        Dim mDIAS_VALES As Integer
                        ' DVIG days are used only when DNOM is 0, DNOM is used whenever it is
                        ' non-zero, and both at 0 leave the count at 0.
                        If .Item("DVIG").Total <> 0 And Not .Item("DNOM").Total <> 0 Then
                            mDIAS_VALES = .Item("DVIG").Total
                        ElseIf .Item("DVIG").Total = 0 And Not .Item("DNOM").Total = 0 Then
                            mDIAS_VALES = .Item("DNOM").Total
                        ElseIf Not .Item("DVIG").Total = 0 And Not .Item("DNOM").Total = 0 Then
                            mDIAS_VALES = .Item("DNOM").Total
                        End If
                        ' Days from SEPD and DPEND are always added to the chosen count.
                        mDIAS_VALES = mDIAS_VALES + .Item("SEPD").Total + .Item("DPEND").Total
                        Dim mMAXIMO_NETO As Double = IIf(.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                        ' A monthly ceiling of 30 daily bases divided by 30 and multiplied by the
                        ' days is simply one base per day. A base of 100 and 15 days give 1500.
                        mMAXIMO_NETO = (mMAXIMO_NETO / 30) * mDIAS_VALES
                        Dim mTOTAL_VALES As Double = 0
                        .Item("45").Total = mTOTAL_VALES
                        If .Item("45").Capturado Then
                            mTOTAL_VALES = .Item("45").Cap1
                            .Item("45").Total = mTOTAL_VALES
                            .Item("49").Total = .Item("45").Total
                            .Item("EX49").Total = mTOTAL_VALES
                            .Item("49").Exento = mTOTAL_VALES
                            .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                        Else
                            Dim mVALE_DIA_ As Double
                            ' The rate depends only on the first letter of the trimmed worker
                            ' type: "S" takes ValesDespensaSp, and any other value takes
                            ' ValesDespensaCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                mVALE_DIA_ = gPARAMS02.ValesDespensaSp
                            Else
                                mVALE_DIA_ = gPARAMS02.ValesDespensaCp
                            End If
                            ' Example: wage 300, 15 days and rate 0.1 give 450. With a ceiling of
                            ' 1500, all 450 is exempt in 49 and EX49. An amount of 2000 would
                            ' split into 1500 exempt and 500 taxable.
                            mTOTAL_VALES = mTRABAJADOR.SueldoDiario * mDIAS_VALES * mVALE_DIA_
                            .Item("45").Total = mTOTAL_VALES
                            Dim mEXENTO As Double = IIf(.Item("45").Total <= mMAXIMO_NETO, .Item("45").Total, mMAXIMO_NETO)
                            .Item("49").Total = .Item("45").Total
                            .Item("EX49").Total = mEXENTO
                            .Item("49").Exento = mEXENTO
                            .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the voucher complement, concept 45A, fully taxable and added to PGR1. It is based on
    ''' the current voucher days: DVIG + DVAC + SEPD + DPEND - DAUS + DIASO. Outside a captured
    ''' Cap2, the amount is limited to 30 daily bases rounded to a whole number. Only company "006"
    ''' gets a computed amount.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Total starts at 0, so every path that sets nothing leaves 0 in 45A.
                .Item("45A").Total = 0
                mTRABAJADOR.LoadKardexBasico()
                Dim mDIAS_MES As Double = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' Reads DVAC and DAUS, so it depends on the vacation and absence steps having run
                ' earlier.
                Dim mDIAS_VALES_ACTUAL As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                mDIAS_VALES_ACTUAL -= .Item("DAUS").Total
                mDIAS_VALES_ACTUAL += .Item("DIASO").Total
                Dim mDIAS_VALES_ANTERIOR As Double = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                mDIAS_VALES_ANTERIOR -= mANUALES.Item("DAUS").AcumuladoMensual
                mDIAS_VALES_ANTERIOR += mANUALES.Item("DIASO").AcumuladoMensual
                Dim mMAXIMO_VALE_MES As Double = IIf(mCONCEPTOS("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                ' Math.Round uses round-half-to-even, so a ceiling of exactly x.5 goes to the
                ' nearest even whole number.
                mMAXIMO_VALE_MES = Math.Round(mMAXIMO_VALE_MES, 0)
                If .Item("45A").Capturado Then
                    ' A captured Cap2 is used as it stands, with no ceiling applied.
                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        ' Cap1 is a monthly amount prorated by days: 1200 over a 30-day month with
                        ' 15 days gives 600. For any other company or category, this path keeps
                        ' the 0 set above.
                        If mTRABAJADOR.ClaveCompania.Trim = "006" AndAlso mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                            .Item("45A").Total = (.Item("45A").Cap1 / mDIAS_MES) * mDIAS_VALES_ACTUAL
                        End If
                        If .Item("45A").Total > mMAXIMO_VALE_MES Then
                            .Item("45A").Total = mMAXIMO_VALE_MES
                        End If
                    End If
                Else
                    ' When not captured, company "006" workers of category "C" get 10% of the
                    ' daily wage per day. A wage of 400 over 15 days gives 600, capped at the
                    ' ceiling.
                    If mTRABAJADOR.ClaveCompania.Trim = "006" AndAlso mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        .Item("45A").Total = (mTRABAJADOR.SueldoDiario * 0.1) * mDIAS_VALES_ACTUAL
                        If .Item("45A").Total > mMAXIMO_VALE_MES Then
                            .Item("45A").Total = mMAXIMO_VALE_MES
                        End If
                    End If
                End If
                .Item("PGR1").Total += .Item("45A").Total
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the savings-box payout, concept 49Y. A captured item takes the first non-zero of Cap1,
    ''' Cap2 and Cap3, or 0. Otherwise the balance of saldo "64" is used when it exists, and Total
    ''' is left unchanged when it does not.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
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
                ElseIf mSALDOS("64") IsNot Nothing Then
                    .Total = mSALDOS("64").Saldo
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 49Z only when captured, taking the first non-zero of Cap1, Cap2 and Cap3, or 0.
    ''' Otherwise Total is left as it is.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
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
    ''' Delegates the settlement income-tax calculation to CalculaISRFiniquitoIncisoC and passes the
    ''' settlement's subsidy flag. It is Overridable, so a derived class can replace this step.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                  ByVal AplicaPagoSubs As Boolean)
        Try
            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets deduction 53 from Cap1 when captured. Otherwise it copies the voucher amount from item
    ''' 45, with a negative amount floored to 0, so it must run after p_45_ValesDespensa_FIN.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                ElseIf .Item("45").Total < 0 Then
                    .Item("53").Total = 0
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the savings-fund refund, concept 54B. A captured item takes the first non-zero of Cap1,
    ''' Cap2 and Cap3. Otherwise it adds the worker and employer balances and two periods' worth of
    ''' concept 42, then subtracts what 54B already paid this year.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim MPagadoFondoAhorroTrabajador As Double = mANUALES("54B").AcumuladoAnual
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
                ElseIf mSALDOS("54") IsNot Nothing Then
                    ' Example: 5000 + 5000 + 2 * 200 - 1000 already paid = 9400. A missing "54A"
                    ' counts as 0. A missing "54", though, leaves Total unchanged.
                    .Total = mSALDOS("54").Saldo + If(mSALDOS("54A") IsNot Nothing, mSALDOS("54A").Saldo, 0) + (mCONCEPTOS.Item("42").Total * 2) - MPagadoFondoAhorroTrabajador
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the union dues deduction, concept 58. It starts at 0, takes Cap1 when captured, and is
    ''' otherwise computed only when DVIG is non-zero, with a rule that depends on company, branch
    ''' and category.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mUMA As Double = IIf(mCONCEPTOS("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            With mCONCEPTOS
                .Item("58").Total = 0
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                ElseIf .Item("DVIG").Total <> 0 Then
                    ' And binds tighter than Or here. So the flat gPARAMS02 amount applies either
                    ' to category "S" with a non-zero amount at a company outside the listed keys,
                    ' or to company "005" at any branch other than "005", whatever the category or
                    ' amount.
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And
                        (mTRABAJADOR.ClaveCompania.Trim <> "001" And mTRABAJADOR.ClaveCompania.Trim <> "002" And
                         mTRABAJADOR.ClaveCompania.Trim <> "003" And mTRABAJADOR.ClaveCompania.Trim <> "004" And
                         mTRABAJADOR.ClaveCompania.Trim <> "006" And mTRABAJADOR.ClaveCompania.Trim <> "012" And
                         mTRABAJADOR.ClaveCompania.Trim <> "009") Or
                        (mTRABAJADOR.ClaveCompania.Trim = "005" And Not mTRABAJADOR.ClaveSucursal.Trim = "005") Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        ' For category "S" at company "003", the dues are 3% of the daily wage per
                        ' payroll day: 0.03 * 400 * 15 = 180.
                        If mTRABAJADOR.ClaveCompania.Trim = "003" Then
                            .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.03) * .Item("DNOM").Total
                        End If
                        'Ajuste de cuota sindical para complementar cuota sindical del mes anterior
                        If mTRABAJADOR.ClaveCompania.Trim = "009" And .Item("DNOM").Total > 0 Then
                            ' For company "009", twice the flat amount less what 58A already
                            ' accumulated this month. A flat amount of 50 with 30 accumulated
                            ' gives 70.
                            .Item("58").Total = (gPARAMS02.CuotaSindicalMonto * 2) - mANUALES("58A").AcumuladoMensual
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For companies "009" or "012", category "S", and at least one payroll day, concept 58A is
    ''' either captured (Cap1) or tops the monthly accumulation up to 69. With 40 already
    ''' accumulated, this adds 29. At 69 or more, Total is left unchanged.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012") AndAlso (mTRABAJADOR.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1) Then
                    If .Item("58A").Capturado Then
                        .Item("58A").Total = .Item("58A").Cap1
                    ElseIf mANUALES("58A").AcumuladoMensual < 69 Then
                        .Item("58A").Total = 69 - mANUALES("58A").AcumuladoMensual
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rule as 58A, but for concept 58B with a monthly total of 5. With 2 already accumulated,
    ''' it adds 3.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012") AndAlso (mTRABAJADOR.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1) Then
                    If .Item("58B").Capturado Then
                        .Item("58B").Total = .Item("58B").Cap1
                    ElseIf mANUALES("58B").AcumuladoMensual < 5 Then
                        .Item("58B").Total = 5 - mANUALES("58B").AcumuladoMensual
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets the housing insurance deduction, concept 66. Total is 0 unless the period already has a
    ''' non-zero concept 56.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            'Seguro de vivienda
            With mCONCEPTOS
                ' Concept 56 is read as computed earlier in the run. The caller runs this step and
                ' the 56 credit step only when DVIG is positive.
                If .Item("56").Total <> 0 Then
                    If .Item("66").Capturado Then
                        If .Item("66").Cap1 <> 0 Then
                            .Item("66").Total = .Item("66").Cap1
                        ElseIf .Item("66").Cap2 <> 0 Then
                            .Item("66").Total = .Item("66").Cap2
                        ElseIf .Item("66").Cap3 <> 0 Then
                            .Item("66").Total = .Item("66").Cap3
                        Else
                            ' When captured with all three Cap values at 0, this assigns Cap1,
                            ' which is 0.
                            .Item("66").Total = .Item("66").Cap1
                        End If
                    Else
                        ' When not captured, this tops the bimonthly accumulation up to the policy
                        ' amount in gPARAMS02. A policy of 300 with 200 accumulated gives 100, and
                        ' 300 or more accumulated gives 0.
                        If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                        Else
                            .Item("66").Total = 0
                        End If
                    End If
                Else
                    .Item("66").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 99 from Cap1 only when captured. Otherwise Total is left as it was.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("99").Capturado Then
                    .Item("99").Total = .Item("99").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts sick-leave days into DINCAP. A captured Cap1 is used as it stands; otherwise each
    ''' absence row of type "I" within the period window counts one day.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mFECHAINICIALuT As Date
                Dim mFECHAFINAL As Date
                Dim mDIAS As Integer = 0
                If .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    ' gPARAMS02.TipoCorteIncapacidades "A" selects the period's cut-off dates; any
                    ' other value selects its regular start and end dates.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        mFECHAINICIALuT = mPERIODO.FechaCorteInicial
                        mFECHAFINAL = mPERIODO.FechaCorteFinal
                    Else
                        mFECHAINICIALuT = mPERIODO.FechaInicial
                        mFECHAFINAL = mPERIODO.FechaFinal
                    End If
                    ' A last movement date inside the window moves the window start to that date,
                    ' so earlier days are not counted.
                    If (mTRABAJADOR.FechaUltimoMov >= mFECHAINICIALuT) And (mTRABAJADOR.FechaUltimoMov <= mFECHAFINAL) Then
                        mFECHAINICIALuT = mTRABAJADOR.FechaUltimoMov
                    End If
                    Dim mWHERE As String
                    Dim mROWSAUSE As DataTable = mTRABAJADOR.GetAusentismos
                    If mROWSAUSE IsNot Nothing Then
                        ' The window is inclusive at both ends. With no absence table the count is
                        ' 0.
                        mWHERE = "(fecha_ausentismo>=#" & Format(mFECHAINICIALuT, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFECHAFINAL, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                        mDIAS = mROWSAUSE.Select(mWHERE).Length
                    End If
                    .Item("DINCAP").Total = mDIAS
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts unexcused absences into DIASF, storing the count in both Cap1 and Total. A captured
    ''' Cap1 is used as it stands. Otherwise the count is made only when gPARAMS02.PagoVigencia is
    ''' "NO"; any other value leaves DIASF unchanged.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR As CLS_TRABAJADORc, _
                      ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mCalculo As String
                Dim mDiasFaltas As Integer = 0
                If .Item("DIASF").Capturado Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim mFECHAINICIALuT As Date
                        Dim mFECHAFINAL As Date
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFECHAINICIALuT = mPERIODO.FechaCorteInicial
                            mFECHAFINAL = mPERIODO.FechaCorteFinal
                        Else
                            mFECHAINICIALuT = mPERIODO.FechaInicial
                            mFECHAFINAL = mPERIODO.FechaFinal
                        End If
                        If (mTRABAJADOR.FechaUltimoMov >= mFECHAINICIALuT) And (mTRABAJADOR.FechaUltimoMov <= mFECHAFINAL) Then
                            mFECHAINICIALuT = mTRABAJADOR.FechaUltimoMov
                        End If
                        ' Apostrophes in the worker key are doubled for the filter. Each gdtFALTAS
                        ' row whose cve146 equals the trimmed key counts as one day.
                        mCalculo = "(cve146='" & Replace(mTRABAJADOR.Clave.Trim, "'", "''") & "')"
                        mDiasFaltas = gdtFALTAS.Select(mCalculo).Length
                        ' A payroll type of "1" caps the count at 6, so 8 matching rows give 6.
                        If (mTRABAJADOR.ClaveTipoNomina.Trim = "1") And (mDiasFaltas > 6) Then
                            mDiasFaltas = 6
                        End If
                        .Item("DIASF").Cap1 = mDiasFaltas
                        .Item("DIASF").Total = mDiasFaltas
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the days worked, DVIG, before absences are subtracted. A non-zero Cap1 or a captured
    ''' item is used as it stands. Otherwise the count is the worker's DiasTrabajados less the
    ''' vacation days already in DVAC.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(mTRABAJADOR As CLS_TRABAJADORc, _
                 ByVal mPERIODO As CLS_PERIODO, _
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                With mCONCEPTOS
                    ' A captured item with Cap1 = 0 therefore sets DVIG to 0.
                    If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                        .Item("DVIG").Total = .Item("DVIG").Cap1
                    ElseIf gPARAMS02.PagoConfianza Then
                        If Not mTRABAJADOR.TipoTrabajador.Trim = "SA" And mPERIODO.IsMesFin Then
                            ' With gPARAMS02.PagoConfianza, for a worker type other than "SA" in a
                            ' month-end period, the days are capped at 15 when the period has at
                            ' least 15 days and the worker more than 15. Example: 20 worked days,
                            ' a 16-day period and 3 vacation days give 15 - 3 = 12.
                            If mPERIODO.Dias >= 15 And mTRABAJADOR.DiasTrabajados > 15 Then
                                .Item("DVIG").Total = (15) - .Item("DVAC").Total
                            Else
                                .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                            End If
                        Else
                            .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                        End If
                    Else
                        .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                    End If
                    ' Vacation days above the worked days would go negative, so the result is
                    ' floored at 0.
                    If .Item("DVIG").Total < 0 Then
                        .Item("DVIG").Total = 0
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absences of types F, I, O, P, R, S and PE between the period's cut-off dates into
    ''' DAUS, then subtracts them from DVIG, flooring the result at 0. DVIG must already be set, and
    ''' running this twice subtracts the absences twice.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mPOSICION_MES_ANTERIOR As Integer = CInt(mPERIODO.FechaCorteFinal.Month.ToString) - 1
                Dim mPOSICION_ANIO_ACTUAL As Integer = mPERIODO.FechaCorteFinal.Year.ToString
                If mPOSICION_MES_ANTERIOR <= 0 Then
                    mPOSICION_MES_ANTERIOR = 12
                    mPOSICION_ANIO_ACTUAL = mPOSICION_ANIO_ACTUAL - 1
                End If
                Dim mINICIO_MES_ANTERIOR As Date = CDate("23/" & mPOSICION_MES_ANTERIOR & "/" & mPOSICION_ANIO_ACTUAL)
                Dim mFINAL_MES_ACTUAL As Date = CDate("22/" & mPERIODO.FechaCorteFinal.Month.ToString & "/" & mPERIODO.FechaCorteFinal.Year.ToString)
                Dim mTOTAL_AUSENTISMOS As Integer
                'AUSENTISMOS
                Dim mWHERE As String
                Dim mROWSAUSE As DataTable = mTRABAJADOR.GetAusentismos
                If mROWSAUSE IsNot Nothing Then
                    ' Dates are written month-first between # signs for the DataTable filter. Each
                    ' matching row counts one day, and a missing table leaves the count at 0.
                    mWHERE = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                    mTOTAL_AUSENTISMOS = mROWSAUSE.Select(mWHERE).Length
                End If
                .Item("DAUS").Total = 0
                .Item("DAUS").Total = mTOTAL_AUSENTISMOS
                .Item("DVIG").Total -= .Item("DAUS").Total
                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rounds the net pay, PERC - DEDU, to whole units and books the difference in REDO as a
    ''' deduction, so that PERC - DEDU equals the rounded TOTA.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Example: a net of 1234.56 rounds to 1235, so REDO = -0.44 and DEDU falls by
                ' 0.44. Math.Round rounds halves to even, so a net of 1234.50 gives 1234 and REDO
                ' 0.50.
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                Dim mTOTAL As Double = Math.Round(.Item("TOTA").Total, 0)
                Dim mREDONDEO As Double = .Item("TOTA").Total - mTOTAL
                mREDONDEO = Math.Round(mREDONDEO, 2)
                .Item("REDO").Total = mREDONDEO
                .Item("TOTA").Total = mTOTAL
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates the exemption split of the severance concepts to EXENTOS_INDEMNIZACION_G_. It must
    ''' run after the severance, retirement-bonus and seniority-premium totals are set.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Runs one complete settlement calculation over the shared concept collection. The routines
    ''' defined in this class catch their own exceptions and show a message, so one failure does not
    ''' stop the sequence. LiqPrestamos is passed only to fnAplicaSaldoSyDeducciones, and the "F"
    ''' argument to the shared routines that accept it.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mFINIQUITO As CLS_FINIQUITO, LiqPrestamos As Boolean)

        Try
            ':::::::::::::::::::::::::::::::::::::::::
            ':::::::::::::::PERCEPCIONES :::::::::::::
            ':::::::::::::::::::::::::::::::::::::::::
            '1.-DIAS DE AUSENTISMOS
            c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Day counts come first because later steps in this class read DVIG, DNOM, DVAC, DAUS,
            ' SEPD and DPEND from the collection.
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
            ' The seventh-day count runs only for a "SEMANAL" period whose payroll type is not
            ' "6".
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If


            'PERCEPCIONES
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
            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' The overtime step splits exemptions between concepts 10, 17 and 18 and adds taxable
            ' parts to PGR1, so it runs once, before the totals.
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, _
                                          mPERIODO, _
                                          mCONCEPTOS, _
                                          mHORAsEXTRAS)

            p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, _
                                     mPERIODO, _
                                     mCONCEPTOS, _
                                     mHORAsEXTRAS)

            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ''19 PRIMA DOMINICAL
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, _
                                          mPERIODO, _
                                          mCONCEPTOS)

            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The proportional vacation step must come before the premium step: it sets DVAC and
            ' may seed item 21 as captured, which decides how the premium is computed.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)


            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The year-end bonus reads this year's EX30 from mANUALES to find how much exemption
            ' remains.
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'INDEMNIZACION
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            ' The severance exemption runs only after all four severance-type concepts above have
            ' their totals.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' The assistance step for 41C runs after the punctuality step for 40B because it
            ' overwrites 40B.
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Concept 45 is set before the complement and before d_53_VALES_DESPENSA_FIN, which
            ' copies it.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, _
                                                                mPERIODO, _
                                                                mCONCEPTOS, _
                                                                mANUALES, _
                                                                mSALDOS, _
                                                                mHORAsEXTRAS)

            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            fnAplicaPercepciones(mTRABAJADOR, _
                                 mPERIODO, _
                                 mCONCEPTOS, _
                                 mANUALES, _
                                 mSALDOS, _
                                 mHORAsEXTRAS, _
                                 "F")

            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The earning, exempt and taxable totals are computed between the earnings and the
            ' deductions. PERC is computed again near the end, after the provisions.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ''' :::::::::::::::::::DEDUCCIONES

            fnAplicaSaldoSyDeducciones(mTRABAJADOR, _
                               mPERIODO, _
                               mCONCEPTOS, _
                               mANUALES, _
                               mSALDOS, _
                               mHORAsEXTRAS, LiqPrestamos, "F")


            ' The income-tax step receives the settlement's AplicaPagoSubs flag and runs after the
            ' earning totals.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, _
                                                        mPERIODO, _
                                                        mCONCEPTOS, _
                                                        mANUALES, _
                                                        mFINIQUITO.AplicaPagoSubs)

            d_51x_REGLAMENTO_86_(mTRABAJADOR, _
                                mPERIODO, _
                                mCONCEPTOS)

            d_51xx_REGLAMENTO_79_(mTRABAJADOR, _
                      mPERIODO, _
                      mCONCEPTOS, _
                      mSALDOS)

            d_52_Imss(mTRABAJADOR, _
                        mPERIODO, _
                        mCONCEPTOS, _
                        mANUALES, _
                        mSALDOS, _
                        mHORAsEXTRAS, "F")

            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, _
                                 mPERIODO, _
                                 mCONCEPTOS)

            d_54_FONDO_AHORRO_(mTRABAJADOR, _
                       mPERIODO, _
                       mCONCEPTOS, _
                       mSALDOS, _
                       mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, _
                        mPERIODO, _
                        mCONCEPTOS)

            ' The housing credit, and later the housing insurance that depends on concept 56, both
            ' run only when DVIG is positive after the absence deductions.
            If mCONCEPTOS("DVIG").Total > 0 Then
                d_56_CreditoInfonavit(mTRABAJADOR, _
                    mPERIODO, _
                    mCONCEPTOS, _
                    mANUALES, _
                    mSALDOS, _
                    mHORAsEXTRAS)
            End If

            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, _
                             mPERIODO, _
                             mCONCEPTOS)

            ' The union dues steps read the monthly accumulations of 58A and 58B from mANUALES.
            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, _
                     mPERIODO, _
                     mCONCEPTOS, _
                     mANUALES)

            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, _
                     mPERIODO, _
                     mCONCEPTOS, _
                     mANUALES)

            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, _
                                     mPERIODO, _
                                     mCONCEPTOS, _
                                     mANUALES)

            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, _
                                mPERIODO, _
                                mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, _
               mPERIODO, _
               mCONCEPTOS)

            If mCONCEPTOS("DVIG").Total > 0 Then
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, _
                                     mPERIODO, _
                                     mCONCEPTOS, _
                                     mANUALES)
            End If

            d_99_SobreGiroFin_(mTRABAJADOR, _
                             mPERIODO, _
                             mCONCEPTOS)

            d_590Z_AJUSTE_(mTRABAJADOR, _
                    mPERIODO, _
                    mCONCEPTOS)

            'Provisiones IMSS
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The final totals come after every deduction and provision, just before the payment
            ' output steps.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            ' This catches only exceptions that the called routines do not catch themselves. Steps
            ' after the failing call are skipped.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

End Class 'CLS_CRYSTAL_CIS_506_fin
