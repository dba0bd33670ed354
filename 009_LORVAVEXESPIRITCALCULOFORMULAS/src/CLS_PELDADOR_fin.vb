' Calculates one worker's settlement by filling Total, Exento, Gravado and capture fields on
' entries of a shared concept collection. The entries are keyed by codes such as "01", "42",
' "DVIG" and "PGR1". Most methods follow one pattern: a Capturado concept takes its first nonzero
' Cap1, Cap2 or Cap3. Otherwise the amount is derived from worker data, gPARAMS02 parameters and
' global DataTables. ProcesarCalculoFiniquito sets the order: day counts, then perceptions,
' totals, the salary adjustment, totals again, tax, deductions, provisions and net pay. Later
' methods read totals written earlier, so reordering calls changes results. Each method catches
' its own exception and shows it in a MessageBox, keeping whatever it had written before the
' failure.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

''' <summary>
''' Settlement formulas layered on CLS_PELDADOR. Each method reads and writes shared concept totals,
''' so results depend on the call order in ProcesarCalculoFiniquito.
''' </summary>
Public Class CLS_PELDADOR_fin : Inherits CLS_PELDADOR

#Region " LIQUIDACIONES "
#Region "PERCEPCIONEs"

    ''' <summary>
    ''' Prices concept "01" from days. A captured Cap1 is a day count: it becomes DVIG's total and
    ''' is multiplied by SueldoDiario. A captured Cap2 is a direct amount. Otherwise the DVIG total
    ''' already set by c_DVIG_DiasTrabajados is used. Example: SueldoDiario 300 and Cap1 10 give
    ''' DVIG 10 and a total of 3000.
    ''' </summary>
    Public Function p_01_Sueldo_Fin(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB = mTRABAJADOR
            Dim mC = mCONCEPTOS


            If mC("01").Capturado Then
                If mC("01").Cap1 <> 0 Then
                    ' Overwriting DVIG here means later readers of DVIG see the captured days, not
                    ' the computed ones. Those readers include the savings fund proration in
                    ' p_42_FONDO_AHORRO_fin and the tax base in d_51_Ispt.
                    mC("DVIG").Total = mC("01").Cap1

                    mC("01").Total = mTRAB.SueldoDiario * mC("01").Cap1
                ElseIf mC("01").Cap2 <> 0 Then
                    mC("01").Total = mC("01").Cap2
                Else
                    mC("01").Total = 0
                End If
            Else
                mC("01").Total = mTRAB.SueldoDiario * mC("DVIG").Total
            End If

            ' Nothing of the salary is exempt, so Gravado always equals Total for this concept.
            mC("01").Exento = 0
            mC("01").Gravado = mC("01").Total - mC("01").Exento

            ' The amount is added onto whatever PGR1 already holds, so calling this method twice
            ' adds the salary twice.
            mC("PGR1").Total += mC("01").Total
        Catch ex As Exception
            MessageBox.Show("p_01_Sueldo_Fin : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the vacation balance as days × SueldoDiario, fully taxable. The days come from a
    ''' captured Cap1, or from the worker's gdtVACACIONESSALDOS row when the settlement's PagaVac is
    ''' "SI". Example: a balance of 6 days at SueldoDiario 250 gives 1500. This method does not add
    ''' to PGR1.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim mC = mCONCEPTOS
            Dim mTRAB = mTRABAJADOR
            Dim mFIN = mFINIQUITO
            Dim renglones() As DataRow
            Dim vSALDO As Integer = 0
            Dim vPRESTACION As Integer = 0
            Dim vDURACION As Integer = 0
            ' On the captured path only the balance is taken. PRESTACION and DURACION stay zero,
            ' so the write-back below clears Cap2 and Cap3.
            If mC("20B").Capturado Then
                vSALDO = mC("20B").Cap1
            Else
                If mFIN.PagaVac = "SI" Then
                    ' Only the first matching row is used. With no row, or with PagaVac other than
                    ' "SI", all three values stay zero and the total becomes zero.
                    renglones = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & mFIN.ClaveTrabajador & "'")
                    If renglones.Length > 0 Then
                        ' The row values are converted implicitly to Integer. A DBNull in any of
                        ' these columns throws and lands in the Catch, leaving the concept as it
                        ' was before this call.
                        vSALDO = renglones(0)("SALDO")
                        vPRESTACION = renglones(0)("PRESTACION")
                        vDURACION = renglones(0)("DURACION")
                        mC("20B").Cap1 = vSALDO
                        mC("20B").Cap2 = vPRESTACION
                        mC("20B").Cap3 = vDURACION
                    End If
                End If
            End If
            ' The three values are written back on every path, which repeats the assignments made
            ' inside the lookup branch.
            mC("20B").Cap1 = vSALDO
            mC("20B").Cap2 = vPRESTACION
            mC("20B").Cap3 = vDURACION
            mC("20B").Total = vSALDO * mTRAB.SueldoDiario
            mC("20B").Exento = 0
            mC("20B").Gravado = mC("20B").Total
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the savings fund amount for concept "42" and records it as fully exempt. A ceiling
    ''' nTOPE limits two separate parts: one on the salary base and one on concept "05". When a part
    ''' passes the ceiling, the ceiling is prorated by days instead of applying the rate. The result
    ''' is also added to EXEN and later feeds both fund liquidations.
    ''' </summary>
    Public Function p_42_FONDO_AHORRO_fin(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mP = mPERIODO
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim nTOPE As Double
            ' The base is UMA_Diario when the concept's AplicaUma is "SI", else SalarioMinimoDf.
            ' Example: with a base of 100, 100 × 30.4 × 10 × 0.13 = 3952, halved on the next line
            ' to 1976.
            nTOPE = IIf(mC("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30.4 * 10 * 0.13

            nTOPE = nTOPE / 2
            Dim nDIAS As Integer = mP.Dias
            Dim nDVIG As Double = mC("DVIG").Total
            Dim nDVAC As Double = mC("DVAC").Total
            Dim nDICG As Double = mC("DICG").Total
            Dim nDTRA As Double
            ' Days credited for proration. Example: DVIG 10, DVAC 2, DICG 1, one incapacity day
            ' and no absences give 12.
            nDTRA = mC("DVIG").Total + mC("DVAC").Total + mC("DICG").Total
            nDTRA = nDTRA - mTRABAJADOR.DiasIncapacidad
            nDTRA = nDTRA - mTRABAJADOR.DiasAusentismo


            Dim nFAsim As Double
            Dim nIMSS As Double
            Dim nFAvol As Double
            Dim nFANO As Double
            Dim nAcumNO As Double
            ' On the captured path the first nonzero Cap becomes the amount, and the ceiling and
            ' rate are not applied.
            If mC("42").Capturado Then
                If mC("42").Cap1 <> 0 Then
                    mC("42").Total = mC("42").Cap1
                ElseIf mC("42").Cap2 <> 0 Then
                    mC("42").Total = mC("42").Cap2
                ElseIf mC("42").Cap3 <> 0 Then
                    mC("42").Total = mC("42").Cap3
                Else
                    mC("42").Total = 0
                End If
                nAcumNO = mC("42").Total
            Else
                ' The rate depends only on the first letter of the trimmed TipoTrabajador: "S"
                ' selects FondoAhorroSp, and any other letter, or an empty value, selects
                ' FondoAhorroCp.
                If Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "S" Then
                    nFANO = gPARAMS02.FondoAhorroSp
                Else
                    nFANO = gPARAMS02.FondoAhorroCp
                End If
                ' The first trial uses only concepts 01, 14 and 20. Example: if the trial passes a
                ' ceiling of 1976 with period Dias 15 and nDTRA 12, the amount becomes 1976 / 15 ×
                ' 12 = 1580.8. Otherwise the rate is applied again to the wider sum of perception
                ' concepts below.
                nFAsim = (mC("01").Total + mC("14").Total + mC("20").Total) * nFANO
                If nFAsim > nTOPE Then
                    nFAsim = nTOPE / mP.Dias * nDTRA
                Else
                    nFAsim = (mC("01").Total + mC("06").Total + mC("06A").Total + mC("06B").Total +
                                mC("02B").Total + mC("02C").Total + mC("02D").Total + mC("04").Total + mC("14").Total +
                                mC("20").Total) * nFANO
                End If

                ' Concept "05" is funded separately. When its share passes the ceiling, the
                ' ceiling is prorated by the days that "05" represents. Example: "05" = 600 at
                ' SueldoDiario 300 is 2 days, so 1976 / 15 × 2 ≈ 263.47. A negative "05" leaves
                ' nIMSS at zero.
                If (mC("05").Total >= 0) Then
                    nIMSS = mC("05").Total * nFANO
                    If nIMSS > nTOPE Then
                        nIMSS = nTOPE / nDIAS * (mC("05").Total / mTRAB.SueldoDiario)
                    End If
                End If

                ' The fund amount is the salary part plus the "05" part; nFAvol is never assigned,
                ' so adding it contributes zero.
                nAcumNO = nFAsim + nIMSS

                nAcumNO = nAcumNO + nFAvol
            End If
            ' The captured and computed paths both end here. The same amount goes to "42" and
            ' "EX42", and Gravado ends at zero.
            mC("42").Total = nAcumNO
            mC("EX42").Total = nAcumNO
            ' EXEN is accumulated rather than assigned, so it keeps exemptions added by earlier
            ' methods.
            mC("EXEN").Total += mC("EX42").Total

            mC("42").Exento = nAcumNO
            mC("42").Gravado = mC("42").Total - mC("42").Exento
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region "deducciones"

    ''' <summary>
    ''' Liquidates the worker's savings fund as a fully exempt amount. A captured Cap1 is taken as
    ''' is. Otherwise the amount is the "54" saldo plus the current "42" total, so
    ''' p_42_FONDO_AHORRO_fin must run first. Example: saldo 5000 plus 400 from "42" gives 5400.
    ''' EX44 is assigned here, and p_44A then adds to it.
    ''' </summary>
    Public Overrides Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'LIQUIDACIÓN FONDO DE AHORRO TRABAJADOR
            With mCONCEPTOS("44")
                If .Capturado Then
                    .Total = .Cap1
                    .Exento = .Total
                    mCONCEPTOS("EX44").Total = .Exento
                Else
                    ' Without a "54" saldo entry, Total and Exento are not reset here. The "42"
                    ' amount is added to whatever they already held.
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If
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
    ''' Mirrors p_44 for the company share, using the "54A" saldo. EX44 is added to instead of
    ''' assigned, so this must run after p_44. Example: EX44 of 5400 from p_44 plus 5400 here gives
    ''' 10800.
    ''' </summary>
    Public Overrides Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'LIQUIDACIÓN FONDO DE AHORRO EMPRESA
            With mCONCEPTOS("44A")
                If .Capturado Then
                    .Total = .Cap1
                    .Exento = .Total
                    mCONCEPTOS("EX44").Total += .Exento
                Else
                    ' As in p_44, a missing "54A" saldo leaves the earlier Total and Exento in
                    ' place before "42" is added.
                    If mSALDOS.Item("54A") IsNot Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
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
#End Region

#Region "percepciones finiquito"
    ''' <summary>
    ''' Computes the "50F" adjustment. The daily-to-monthly salary gap, divided by SueldoDiario,
    ''' gives a factor that multiplies the perceptions net of both fund liquidations. Example:
    ''' SueldoMensual 9000 and SueldoDiario 300 give a gap of 8700 and a factor of 29. With PERC
    ''' 5000 and 44 + 44A = 1000, the total is 4000 × 29 = 116000.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' This runs before the Try, so an exception here reaches ProcesarCalculoFiniquito's
        ' handler instead of this method's.
        Dim nDIFERENCIA As Double = mTRABAJADOR.SueldoMensual - mTRABAJADOR.SueldoDiario
        '*****************************
        'p_50_AJUSTE_SUELDOS_
        '***************************** 
        Try
            Dim mC = mCONCEPTOS
            nDIFERENCIA = IIf(nDIFERENCIA < 0, 0, nDIFERENCIA)
            ' PERC must already be totalled. ProcesarCalculoFiniquito runs c_PERC_PERCEPCIONES_
            ' once before calling this method.
            Dim nPERCEPCIONES As Double = mC("PERC").Total - (mC("44").Total + mC("44A").Total)
            If mC("50F").Capturado Then
                mC("50F").Total = mC("50F").Cap1
            Else
                mC("SDN").Total = mTRABAJADOR.SueldoMensual
                ' Both the gap and the net perceptions must be positive. Otherwise Cap2, Cap3 and
                ' Total are all cleared to zero.
                If nDIFERENCIA > 0 And nPERCEPCIONES > 0 Then
                    Dim nTotal As Double = nDIFERENCIA / mTRABAJADOR.SueldoDiario
                    ' Cap2 keeps the factor and Cap3 keeps the gap, so the derived amount can be
                    ' traced from the concept itself.
                    mC("50F").Cap2 = nTotal
                    mC("50F").Cap3 = nDIFERENCIA
                    mC("50F").Total = nTotal * nPERCEPCIONES
                Else
                    mC("50F").Cap2 = 0
                    mC("50F").Cap3 = 0
                    mC("50F").Total = 0
                End If

            End If
            ' The adjustment is never exempt, so Gravado always equals Total.
            mC("50F").Exento = 0
            mC("50F").Gravado = mC("50F").Total - mC("50F").Exento

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_FIN_() : " & ex.Message)
        End Try
    End Function
#End Region
#End Region

#Region "HORAS EXTRAS"
    ''' <summary>
    ''' Prices double overtime ("10"), triple overtime ("11"), and concepts "17" and "18". It splits
    ''' them into exempt and taxable parts, with "17" and "18" drawing on what remains of the
    ''' overtime's exempt limit. Taxable parts are added to PGR1. p_17 and p_18 run afterwards in
    ''' ProcesarCalculoFiniquito and rewrite the Total, Exento and EX values for 17 and 18, but the
    ''' PGR1 amounts added here remain.
    ''' </summary>
    Public Overrides Function p_10_HorasExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mT As CLS_TRABAJADOR = mTRABAJADOR
                ' Only 10, 11 and EX10 are cleared. The totals of 17, 18, EX17 and EX18 keep prior
                ' values unless their own concept is captured.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0
                ' The factor doubles the exempt limit when "10" has 9 or more hours in Cap1.
                ' Example: 10 hours gives factor 2, so with a base of 100 the limit is 100 × 5 × 2
                ' = 1000.
                Dim nFACTOR As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)
                Dim nEXCEDENTE As Double
                'HORAS DOBLES
                If .Item("10").Capturado Then
                    ' Cap1 is hours priced at twice the hourly rate (SueldoDiario / 8); Cap2 is a
                    ' direct amount. Example: SueldoDiario 400 and 3 hours give 50 × 2 × 3 = 300.
                    ' If both Caps are nonzero, neither line runs and the total stays at the zero
                    ' set above.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then .Item("10").Total = (mT.SueldoDiario / 8) * 2 * (.Item("10").Cap1)
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then .Item("10").Total = .Item("10").Cap2
                    nEXCEDENTE = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * nFACTOR
                    ' The low-wage test always compares with SalarioMinimoDf, even when Exento_UMA
                    ' makes the limit use UMA_Diario. A low wage makes the whole amount exempt and
                    ' adds nothing to PGR1.
                    If mT.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Half the amount is exempt up to the limit. Example: a total of 300 with
                        ' a limit of 500 gives 150 exempt and adds 150 to PGR1. A total of 1200
                        ' has a half of 600, above 500, so 500 is exempt and 700 goes to PGR1.
                        If (.Item("10").Total / 2) <= nEXCEDENTE Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += (.Item("10").Total / 2)
                            .Item("10").Exento = (.Item("10").Total / 2)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = nEXCEDENTE
                            .Item("PGR1").Total += (.Item("10").Total - nEXCEDENTE)
                            .Item("10").Exento = nEXCEDENTE
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If
                'TRIPLES

                If .Item("11").Capturado Then
                    ' Triple hours are fully taxable. Example: SueldoDiario 400 and 2 hours give
                    ' 50 × 3 × 2 = 300, all added to PGR1.
                    .Item("11").Total = (mT.SueldoDiario / 8) * 3 * .Item("11").Cap1

                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                '''DOMINICAL
                If .Item("17").Capturado Then
                    ' For "17", Cap1 counts days priced at twice SueldoDiario, and Cap2 is a
                    ' direct amount.
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then .Item("17").Total = mT.SueldoDiario * 2 * (.Item("17").Cap1)
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then .Item("17").Total = .Item("17").Cap2
                    nEXCEDENTE = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * (nFACTOR)

                    If mT.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The exemption for "17" uses the limit left after EX10. Example: limit
                        ' 500, EX10 150 and a total of 800 give 400 + 150 = 550, above 500. EX17
                        ' becomes 350 and 450 goes to PGR1.
                        If ((.Item("17").Total / 2) + .Item("EX10").Total) <= nEXCEDENTE Then
                            .Item("EX17").Total = ((.Item("17").Total / 2))
                            .Item("PGR1").Total += (.Item("17").Total / 2)
                            .Item("17").Exento = (.Item("17").Total / 2)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            .Item("EX17").Total = (nEXCEDENTE - .Item("EX10").Total)
                            .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = (nEXCEDENTE - .Item("EX10").Total)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If

                If .Item("18").Capturado Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then .Item("18").Total = mT.SueldoDiario * 2 * (.Item("18").Cap1)
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then .Item("18").Total = .Item("18").Cap2
                    nEXCEDENTE = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * (nFACTOR)
                    If mT.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' "18" uses what is left after both EX10 and EX17, following the same
                        ' half-or-remainder rule.
                        If ((.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total) <= nEXCEDENTE Then
                            .Item("EX18").Total = ((.Item("18").Total / 2))
                            .Item("PGR1").Total += (.Item("18").Total / 2)
                            .Item("18").Exento = (.Item("18").Total / 2)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = (nEXCEDENTE - .Item("EX10").Total - .Item("EX17").Total)
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = (nEXCEDENTE - .Item("EX10").Total - .Item("EX17").Total)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                        ' When EX10 and EX17 already reach the limit, the remainder is zero or
                        ' negative, and only EX18 is floored at zero. The concept's own Exento and
                        ' the PGR1 amount were already set from the unfloored value.
                        If .Item("EX18").Total <= 0.0 Then
                            .Item("EX18").Total = 0.0
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns a four-slot array: slot 0 is the amount, slot 1 exempt, slot 2 taxable, and slot 3
    ''' is never written. The low-wage test here uses Franqueo, so it follows ExentoUMA. Example:
    ''' SueldoDiario 400, 4 hours and a base of 100 with nExentos 1 give 400 with a limit of 500,
    ''' split 200/200. On an exception the function returns Nothing.
    ''' </summary>
    Public Overrides Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal ExentoUMA As Boolean) As Double()
        Dim mvHE(3) As Double
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim Franqueo As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim nEXCEDENTE As Double = Franqueo * 5 * nExentos
            With mT
                mvHE(0) = (.SueldoDiario / 8) * 2 * Horas
                ' When the wage is at or below Franqueo, the whole amount is exempt and slot 2
                ' stays zero.
                If .SueldoDiario <= Franqueo Then
                    mvHE(1) = mvHE(0)
                Else
                    If (mvHE(0) / 2) <= nEXCEDENTE Then
                        mvHE(1) = (mvHE(0) / 2)
                        mvHE(2) = (mvHE(0) / 2)
                    Else
                        mvHE(1) = nEXCEDENTE
                        mvHE(2) = mvHE(0) - nEXCEDENTE
                    End If
                End If
            End With
            Return mvHE
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Triple hours are entirely taxable: slot 0 and slot 2 hold the same amount and slot 1 stays
    ''' zero. Example: SueldoDiario 400 and 2 hours give 300.
    ''' </summary>
    Public Overrides Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim mvHE(3) As Double
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            With mT
                mvHE(0) = (.SueldoDiario / 8) * 3 * Horas

                mvHE(2) = mvHE(0)
                mvHE(2) = mvHE(0)
            End With
            Return mvHE
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "FESTIVO TRABAJADO DESCANSO TRABAJADO PRIMA DOMINICAL"
    ''' <summary>
    ''' Prices worked holiday days at twice the daily salary and splits the amount against the
    ''' exempt limit minus MontoAnterior, an amount already exempted. When the worker had a movement
    ''' in the period, the previous salary may price the days instead of SueldoDiario. The array
    ''' layout matches SUB_HORAS_EXTRAS_DOBLES_P_.
    ''' </summary>
    Public Overrides Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim mvFTRA(3) As Double
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mP = mPERIODO
            Dim Franqueo As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim nEXCEDENTE As Double = Franqueo * 5 * nExentos
            Dim wSalarioDiario As Double = mT.SueldoDiario
            Dim vSTR As String, cSs() As DataRow
            If mT.MovimientoEnPeriodoActual(mT, mP.FechaInicial, mP.FechaFinal) Then
                If gdtFESTIVOS IsNot Nothing AndAlso gdtFESTIVOS.Rows.Count > 0 Then
                    ' The filter matches holidays from the cutoff start day onward in the start
                    ' month, or up to the cutoff end day in the end month. Example: a cutoff from
                    ' 25 January to 8 February gives (mes = 1 AND dia >= 25) OR (mes = 2 AND dia
                    ' <= 8).
                    vSTR = "(mes = " & mP.FechaCorteInicial.Month & " AND dia >= " & mP.FechaCorteInicial.Day &
                            ") OR (mes = " & mP.FechaCorteFinal.Month & " AND dia <= " & mP.FechaCorteFinal.Day & ")"
                    cSs = gdtFESTIVOS.Select(vSTR)

                    If cSs.Length > 0 Then
                        ' The holiday date is built from its day and month, with the cutoff start
                        ' year for the start month and the cutoff end year otherwise. Only the first matching
                        ' holiday is checked. If it falls on or before FechaModificacion, the
                        ' previous salary prices the days.
                        If (New DateTime(If(CInt(cSs(0)("mes")) = mP.FechaCorteInicial.Month, mP.FechaCorteInicial.Year, mP.FechaCorteFinal.Year),
                                         CInt(cSs(0)("mes")), CInt(cSs(0)("dia")))) <=
                                    mT.FechaModificacion Then
                            wSalarioDiario = mT.SalarioAnterior
                        End If
                    End If
                End If
            End If

            With mT
                ' Example: a salary of 300 for 1 day gives 600. With MontoAnterior 100 and a limit
                ' of 500, 300 + 100 = 400 fits, so 300 is exempt and 300 taxable. Otherwise the
                ' exempt part is the limit minus MontoAnterior, and slots 1 and 2 still add up to
                ' slot 0.
                mvFTRA(0) = wSalarioDiario * 2 * Dias

                ' The low-wage test uses the current SueldoDiario, not wSalarioDiario, so swapping
                ' in the previous salary changes the amount but not this test.
                If mT.SueldoDiario <= Franqueo Then
                    mvFTRA(1) = mvFTRA(0)
                Else
                    If (mvFTRA(0) / 2) + MontoAnterior <= nEXCEDENTE Then
                        mvFTRA(1) = (mvFTRA(0) / 2)
                        mvFTRA(2) = (mvFTRA(0) / 2)
                    Else
                        mvFTRA(1) = nEXCEDENTE - MontoAnterior
                        mvFTRA(2) = (mvFTRA(0) - nEXCEDENTE + MontoAnterior)
                    End If
                End If

            End With

            Return mvFTRA
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same split as SUB_FESTIVO_ for rest days worked, always priced at the current SueldoDiario.
    ''' The low-wage test compares with SalarioMinimoDf whatever ExentoUMA is. Example: SueldoDiario
    ''' 300, 2 days, MontoAnterior 0 and a limit of 500 give 1200. Its half, 600, is over the limit,
    ''' so 500 is exempt and 700 taxable.
    ''' </summary>
    Public Overrides Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim mvDTRA(3) As Double
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim nEXCEDENTE As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * nExentos
            With mT
                mvDTRA(0) = .SueldoDiario * 2 * Dias

                If mT.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    mvDTRA(1) = mvDTRA(0)
                Else
                    If ((mvDTRA(0) / 2) + MontoAnterior) <= nEXCEDENTE Then
                        mvDTRA(1) = (mvDTRA(0) / 2)
                        mvDTRA(2) = (mvDTRA(0) / 2)
                    Else
                        mvDTRA(1) = nEXCEDENTE - MontoAnterior
                        mvDTRA(2) = mvDTRA(0) - nEXCEDENTE + MontoAnterior
                    End If
                End If
            End With
            Return mvDTRA
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_( : " & ex.Message)
        End Try
    End Function
#End Region

#Region "TIEMPO EXTRA FESTIVO TRABAJADO"
    ''' <summary>
    ''' Recomputes "17" on its own, with a fixed factor of 1 and without deducting EX10. A captured
    ''' Cap1 counts days at twice SueldoDiario, while Cap2 or Cap3 give a direct amount. An
    ''' uncaptured concept becomes zero. Example: SueldoDiario 300, Cap1 2 and a base of 100 give
    ''' 1200. Its half, 600, is over the limit of 500, so 500 is exempt and 700 taxable.
    ''' </summary>
    Public Overrides Function p_17_TiempoExtraFestivoTrabajado(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'DOMINICALES
            Dim mC = mCONCEPTOS("17")
            ' The base is chosen by the AplicaUma text being "SI", not by the Exento_UMA flag that
            ' p_10_HorasExtras reads.
            Dim FRANQUEO As Double = IIf(mCONCEPTOS("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim nFACTOR As Double = 1
            Dim nEXCEDENTE As Double = FRANQUEO * 5 * nFACTOR

            If mC.Capturado Then
                If mC.Cap1 <> 0 Then
                    mC.Total = mC.Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                ElseIf mC.Cap2 <> 0 Then
                    mC.Total = mC.Cap2
                ElseIf mC.Cap3 <> 0 Then
                    mC.Total = mC.Cap3
                Else
                    mC.Total = 0
                End If
            Else
                mC.Total = 0
            End If

            ' At or below the base, the whole amount is exempt and nothing is taxable.
            If mTRABAJADOR.SueldoDiario <= FRANQUEO Then
                mC.Exento = mC.Total
                mC.Gravado = 0
            Else
                If mC.Total * 0.5 <= nEXCEDENTE Then
                    mC.Exento = mC.Total * 0.5
                    mC.Gravado = mC.Total - mC.Exento
                Else
                    mC.Exento = nEXCEDENTE
                    mC.Gravado = mC.Total - mC.Exento
                End If
            End If

            ' Replaces the EX17 left by p_10_HorasExtras. Nothing is added to PGR1 here.
            mCONCEPTOS("EX17").Total = mC.Exento
        Catch ex As Exception
            MessageBox.Show("p_17_TiempoExtraFestivoTrabajado : " & ex.Message)
        End Try
    End Function
#End Region

#Region "DESCANSO TRABAJADO"
    ''' <summary>
    ''' Same rules as p_17_TiempoExtraFestivoTrabajado applied to concept "18", ending by replacing
    ''' EX18.
    ''' </summary>
    Public Function p_18_DescansoTrabajado(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'DOMINICALES
            Dim mC = mCONCEPTOS("18")
            Dim mFRANQUEO As Double = IIf(mCONCEPTOS("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim mFACTOR As Double = 1
            Dim mEXCEDENTE As Double = mFRANQUEO * 5 * mFACTOR
            If mC.Capturado Then
                If mC.Cap1 <> 0 Then
                    mC.Total = mC.Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                ElseIf mC.Cap2 <> 0 Then
                    mC.Total = mC.Cap2
                ElseIf mC.Cap3 <> 0 Then
                    mC.Total = mC.Cap3
                Else
                    mC.Total = 0
                End If
            Else
                mC.Total = 0
            End If

            If mTRABAJADOR.SueldoDiario <= mFRANQUEO Then
                mC.Exento = mC.Total
                mC.Gravado = 0
            Else
                If mC.Total * 0.5 <= mEXCEDENTE Then
                    mC.Exento = mC.Total * 0.5
                    mC.Gravado = mC.Total - mC.Exento
                Else
                    mC.Exento = mEXCEDENTE
                    mC.Gravado = mC.Total - mC.Exento
                End If
            End If

            mCONCEPTOS("EX18").Total = mC.Exento
        Catch ex As Exception
            MessageBox.Show("p_18_DescansoTrabajado : " & ex.Message)
        End Try
    End Function
#End Region

#Region "estadistica"

    ''' <summary>
    ''' Tax for the settlement is fully delegated to MOD_FUNCIONES.CalculaISRFiniquitoIncisoC. This
    ''' is the tax step ProcesarCalculoFiniquito calls, with AplicaPagoSubs taken from the
    ''' settlement.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, AplicaPagoSubs As Boolean)
        Try
            MOD_FUNCIONES.CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes tax concept "51" from a monthly base, tax table 113 and the CuotaFija of table 115
    ''' stored in CRED. A captured "51" whose Caps are all zero keeps its prior Total. In the
    ''' computed path, IMP1 and CRED are prorated by days in the starting month. In later months,
    ''' the monthly accumulations are subtracted from them.
    ''' </summary>
    Public Function d_51_Ispt(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim mT As CLS_TRABAJADORc
        Try
            mT = mTRABAJADOR
            Dim mC = mCONCEPTOS
            Dim mP = mPERIODO

            If mC("51").Capturado Then
                If mC("51").Cap1 <> 0 Then
                    mC("51").Total = mC("51").Cap1
                ElseIf mC("51").Cap2 <> 0 Then
                    mC("51").Total = mC("51").Cap2
                ElseIf mC("51").Cap3 <> 0 Then
                    mC("51").Total = mC("51").Cap3
                End If
            Else
                'ajuste sobre los topes del 113
                'ISPT Normal
                Dim nDTRA As Double = mC("DVIG").Total + mC("DVAC").Total + mC("DPEND").Total + mC("DICG").Total
                Dim nDPEND = mANUALES("DVIG").AcumuladoMensual
                Dim nDIAS = mANUALES("DIAS").AcumuladoMensual
                Dim nDDESC = mANUALES("DPEND").AcumuladoMensual

                Dim nISR113 As Double
                Dim nTAB113, nTAB114, nTAB115 As CLS_TABLAS_IMPUESTOS
                Dim nPERMES As Double
                '*******************************
                'd_51_ISPT
                '******************************* 

                If mP.IsMesInicio Then
                    If nDTRA > 0 Then
                        ' Scales the period's taxable amount to a monthly base. Example: PGR1 3000
                        ' over 12 days gives 3000 / 12 × 30.4166 ≈ 7604.15. With no days the base
                        ' is zero.
                        nPERMES = (mC("PGR1").Total / nDTRA * 30.4166)
                    Else
                        nPERMES = 0
                    End If
                Else
                    ' Outside the starting month, the base is this period's PGR1 plus the PGR1
                    ' accumulated for the month.
                    nPERMES = mC("PGR1").Total + mANUALES("PGR1").AcumuladoMensual
                End If

                ' A captured PGR1 replaces the total, and the base is then always prorated by
                ' days, even outside the starting month.
                If mC("PGR1").Capturado Then
                    If mC("PGR1").Cap1 <> 0 Then
                        mC("PGR1").Total = mC("PGR1").Cap1
                    ElseIf mC("PGR1").Cap2 <> 0 Then
                        mC("PGR1").Total = mC("PGR1").Cap2
                    ElseIf mC("PGR1").Cap3 <> 0 Then
                        mC("PGR1").Total = mC("PGR1").Cap3
                    End If
                    nPERMES = (mC("PGR1").Total / nDTRA * 30.4166)
                End If

                nTAB113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(nPERMES)
                nTAB114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(nPERMES)
                nTAB115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(nPERMES)

                Dim nInf113 = nTAB113.LimiteInferior
                Dim nFija113 = nTAB113.CuotaFija
                Dim nPOR113 = nTAB113.Excedente / 100
                ' Example with illustrative table values of LimiteInferior 6000, CuotaFija 300 and
                ' Excedente 10: (7604.15 − 6000) × 0.10 + 300 ≈ 460.42.
                nISR113 = (nPERMES - nInf113) * nPOR113 + nFija113
                If mP.IsMesInicio Then
                    ' In the starting month the monthly tax is prorated back to the days. Example:
                    ' 460.42 / 30.4166 × 12 ≈ 181.64. Later months subtract the IMP1 accumulated
                    ' for the month.
                    mC("IMP1").Total = (nISR113 / 30.4166) * nDTRA
                Else
                    mC("IMP1").Total = nISR113 - mANUALES("IMP1").AcumuladoMensual
                End If

                'Credito al Salario ISPT
                Dim nCFija As Double

                nCFija = nTAB115.CuotaFija

                If mP.IsMesInicio Then
                    mC("CRED").Total = (nCFija / 30.4166) * nDTRA
                Else
                    mC("CRED").Total = nCFija - mANUALES("CRED").AcumuladoMensual
                End If

                ' Captured IMP1 and CRED overrides are applied after computing, so they win over
                ' the table result.
                If mC("IMP1").Capturado Then
                    If mC("IMP1").Cap1 <> 0 Then
                        mC("IMP1").Total = mC("IMP1").Cap1
                    ElseIf mC("IMP1").Cap2 <> 0 Then
                        mC("IMP1").Total = mC("IMP1").Cap2
                    ElseIf mC("IMP1").Cap3 <> 0 Then
                        mC("IMP1").Total = mC("IMP1").Cap3
                    End If
                End If
                If mC("CRED").Capturado Then
                    If mC("CRED").Cap1 <> 0 Then
                        mC("CRED").Total = mC("CRED").Cap1
                    ElseIf mC("CRED").Cap2 <> 0 Then
                        mC("CRED").Total = mC("CRED").Cap2
                    ElseIf mC("CRED").Cap3 <> 0 Then
                        mC("CRED").Total = mC("CRED").Cap3
                    End If
                End If
                ' Only a positive difference becomes the tax. 51A is set to zero on both branches
                ' and takes a value only when captured.
                Dim Prov113 = mC("IMP1").Total - mC("CRED").Total
                If Prov113 > 0 Then
                    mC("51").Total = Prov113
                    mC("51A").Total = 0
                Else
                    mC("51").Total = 0
                    mC("51A").Total = 0
                End If

                If mC("51A").Capturado Then
                    If mC("51A").Cap1 <> 0 Then
                        mC("51A").Total = mC("51A").Cap1
                    ElseIf mC("51A").Cap2 <> 0 Then
                        mC("51A").Total = mC("51A").Cap2
                    ElseIf mC("51A").Cap3 <> 0 Then
                        mC("51A").Total = mC("51A").Cap3
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_Ispt (" & mT.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

#End Region

#Region "DEDUCCIONES"
    ''' <summary>
    ''' For deduction "57", a captured concept takes its first nonzero Cap, and with all Caps zero
    ''' it keeps its prior Total. Otherwise the total starts at zero and takes the saldo of the
    ''' entry in mSALDOS whose ClaveConcepto is "57". A missing collection or entry leaves zero.
    ''' </summary>
    Public Overrides Function d_57_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mC("57").Capturado Then
                If mC("57").Cap1 <> 0 Then
                    mC("57").Total = mC("57").Cap1
                ElseIf mC("57").Cap2 <> 0 Then
                    mC("57").Total = mC("57").Cap2
                ElseIf mC("57").Cap3 <> 0 Then
                    mC("57").Total = mC("57").Cap3
                End If
            Else
                mC("57").Total = 0
                If mSALDOS IsNot Nothing Then
                    For Each _CLS_SALDOS As CLS_SALDOS In mSALDOS
                        ' If several saldo entries carry "57", each overwrites the previous one,
                        ' so the last in enumeration order wins.
                        If _CLS_SALDOS.ClaveConcepto = "57" Then
                            mC("57").Total = _CLS_SALDOS.Saldo
                            mC("57").Saldo = 0
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_57_FONACOT_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Like d_57_FONACOT_ for "60". A captured concept uses only Cap1. The uncaptured path does not
    ''' reset Total first, so with no "60" saldo the prior total remains.
    ''' </summary>
    Public Overrides Function d_60_PRESTAMO_FA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mC("60").Capturado Then
                If mC("60").Cap1 <> 0 Then
                    mC("60").Total = mC("60").Cap1
                Else
                    mC("60").Total = 0
                End If
            Else
                If mSALDOS IsNot Nothing Then
                    For Each _CLS_SALDOS As CLS_SALDOS In mSALDOS
                        If _CLS_SALDOS.ClaveConcepto = "60" Then
                            mC("60").Total = _CLS_SALDOS.Saldo
                            mC("60").Saldo = 0
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_60_PRESTAMO_FA_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "CONCEPTOS OPERATIVOS"

    ''' <summary>
    ''' Days worked are DiasTrabajados plus DiasIncapacidad minus the DVAC total, so
    ''' c_DVAC_DiasVacaciones must run first. Example: 15 + 1 − 2 = 14.
    ''' </summary>
    Public Overrides Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS("DVIG")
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
                    .Total = (mTRABAJADOR.DiasTrabajados + mTRABAJADOR.DiasIncapacidad) - mCONCEPTOS("DVAC").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DiasTrabajados : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtFALTAsREINGRESO rows for the worker with tipo F, S or R. The rows must fall
    ''' between a start date and FechaBaja. The count is zero when both DiasTrabajados and
    ''' DiasAusentismo are zero.
    ''' </summary>
    Public Overrides Function c_DAUS_DiasAusentismo(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mP As CLS_PERIODO = mPERIODO
            Dim TFECHAsAUSENTISMOSyPERMISOS As Integer = 0
            With mCONCEPTOS("DAUS")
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
                    Dim filtro As String
                    Dim ff As DateTime



                    ' The start date is FechaUltimoMov when that falls inside the period,
                    ' otherwise the cutoff start.
                    If (mT.FechaUltimoMov) >= (mPERIODO.FechaInicial) And (mT.FechaUltimoMov) <= (mPERIODO.FechaFinal) Then

                        ff = mT.FechaUltimoMov
                    Else
                        ff = mP.FechaCorteInicial
                    End If
                    ' Dates are written into the filter text as dd/MM/yyyy, and the worker key is
                    ' trimmed before matching cve146.
                    filtro = "(cve146='" & mT.Clave.Trim & "') and (fha194>='" & Format(ff, "dd/MM/yyyy") & "' and fha194<='" & Format(mT.FechaBaja, "dd/MM/yyyy") & "') and (tipo in ('F','S','R'))"
                    TFECHAsAUSENTISMOSyPERMISOS = gdtFALTAsREINGRESO.Select(filtro).Length
                    If mTRABAJADOR.DiasTrabajados = 0 And mTRABAJADOR.DiasAusentismo = 0 Then
                        mC("DAUS").Total = 0
                    Else
                        mC("DAUS").Total = TFECHAsAUSENTISMOSyPERMISOS
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same date window as c_DAUS_DiasAusentismo, counting tipo P or O, with no guard for zero
    ''' worked days.
    ''' </summary>
    Public Overrides Function c_DIPE_DiasPermisoSinGoce(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mP As CLS_PERIODO = mPERIODO
            Dim TFECHAsAUSENTISMOSyPERMISOS As Integer = 0
            With mCONCEPTOS("DIPE")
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
                    Dim filtro As String
                    Dim ff As DateTime

                    If (mT.FechaUltimoMov) >= (mPERIODO.FechaInicial) And (mT.FechaUltimoMov) <= (mPERIODO.FechaFinal) Then
                        ff = mT.FechaUltimoMov
                    Else
                        ff = mP.FechaCorteInicial
                    End If
                    filtro = "(cve146='" & mT.Clave.Trim & "') and (fha194>='" & Format(ff, "dd/MM/yyyy") & "' and fha194<='" & Format(mT.FechaBaja, "dd/MM/yyyy") & "') and (tipo in ('P','O'))"
                    TFECHAsAUSENTISMOSyPERMISOS = gdtFALTAsREINGRESO.Select(filtro).Length
                    mC("DIPE").Total = TFECHAsAUSENTISMOSyPERMISOS
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DIPE_DiasPermisoSinGoce: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same date window, counting tipo C rows; the count is zero when DiasTrabajados is zero.
    ''' </summary>
    Public Overrides Function c_DICG_DiasPermisoConGoce(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mP As CLS_PERIODO = mPERIODO
            Dim TFECHAsAUSENTISMOSyPERMISOS As Integer = 0
            With mCONCEPTOS("DICG")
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
                    Dim filtro As String
                    Dim ff As DateTime

                    If (mT.FechaUltimoMov) >= (mPERIODO.FechaInicial) And (mT.FechaUltimoMov) <= (mPERIODO.FechaFinal) Then
                        ff = mT.FechaUltimoMov
                    Else
                        ff = mP.FechaCorteInicial
                    End If
                    filtro = "(cve146='" & mT.Clave.Trim & "') and (fha194>='" & Format(ff, "dd/MM/yyyy") & "' and fha194<='" & Format(mT.FechaBaja, "dd/MM/yyyy") & "') and (tipo ='C')"
                    TFECHAsAUSENTISMOSyPERMISOS = gdtFALTAsREINGRESO.Select(filtro).Length
                    If mTRABAJADOR.DiasTrabajados = 0 Then
                        mC("DICG").Total = 0
                    Else
                        mC("DICG").Total = TFECHAsAUSENTISMOSyPERMISOS
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DICG_DiasPermisoConGoce: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured concept takes its first nonzero Cap. Otherwise, when ConsideraNomina is set,
    ''' DiasVacaciones floored at zero is used. When neither holds, Total keeps its prior value.
    ''' c_DVIG_DiasTrabajados subtracts this total.
    ''' </summary>
    Public Function c_DVAC_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS("DVAC")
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
                ElseIf mFINIQUITO.ConsideraNomina Then
                    .Total = IIf(mTRABAJADOR.DiasVacaciones > 0, mTRABAJADOR.DiasVacaciones, 0)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The total is the number of gdtINCAPACIDADEsFIN rows for the worker with clasificacion E.
    ''' Example: three rows give 3. Exento and Gravado are cleared on every path.
    ''' </summary>
    Public Overrides Function c_DINC_DiasIncapacidadGeneral(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS("DINCAP")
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
                    Dim q As DataRow()
                    Dim nCount As Integer
                    q = gdtINCAPACIDADEsFIN.Select("CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave & "' and clasificacion='E'")
                    If (q IsNot Nothing) Then nCount = q.Length
                    .Total = (nCount)
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINC_DiasIncapacidadGeneral : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same as c_DINC_DiasIncapacidadGeneral for "DIASM", counting clasificacion M rows.
    ''' </summary>
    Public Overrides Function c_DIMA_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS("DIASM")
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
                    Dim q As DataRow()
                    Dim nCount As Integer
                    q = gdtINCAPACIDADEsFIN.Select("CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave & "' and clasificacion='M'")
                    If (q IsNot Nothing) Then nCount = q.Length
                    .Total = nCount
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIMA_DiasIncapacidadMaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same row count for "DIAST" with clasificacion T.
    ''' </summary>
    Public Overrides Function c_DIRT_DiasIncapacidadRiesgo(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS("DIAST")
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
                    Dim q As DataRow()
                    Dim nCount As Integer
                    q = gdtINCAPACIDADEsFIN.Select("CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave & "' and clasificacion='T'")
                    If (q IsNot Nothing) Then nCount = q.Length
                    .Total = (nCount)
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIRT_DiasIncapacidadRiesgo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured concept takes its first nonzero Cap, and with all Caps zero Total becomes zero.
    ''' Otherwise, for TipoPago TARJETA or CHEQUE (trimmed, any case), the net is PERC minus DEDU.
    ''' Other payment types keep the prior total.
    ''' </summary>
    Public Overrides Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("CHEQ").Capturado Then
                    If .Item("CHEQ").Cap1 <> 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap1
                    ElseIf .Item("CHEQ").Cap2 <> 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap2
                    ElseIf .Item("CHEQ").Cap3 <> 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap3
                    ElseIf .Item("CHEQ").Cap1 = 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap1
                    End If
                Else
                    If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                        .Item("CHEQ").Total = .Item("PERC").Total - .Item("DEDU").Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Runs the whole settlement for one worker against a single concept collection. Each step
    ''' reads totals written by earlier ones, so the order below matters. The day counts come first,
    ''' then perceptions, totals, the salary adjustment, totals again, tax, deductions, provisions
    ''' and net pay.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mFINIQUITO As CLS_FINIQUITO, LiqPrestamos As Boolean)
        Try
#Region "DIAS"

            ' DVAC goes first because c_DVIG_DiasTrabajados subtracts it, and salary and fund
            ' steps then read DVIG.
            c_DVAC_DiasVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            c_DPEND_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIPE_DiasPermisoSinGoce(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DICG_DiasPermisoConGoce(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DAUS_DiasAusentismo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DiasDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DINC_DiasIncapacidadGeneral(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIMA_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIRT_DiasIncapacidadRiesgo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
#End Region

#Region "percepciones"

            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, "F")
            p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_04_FondoAhorroDic(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_06B_PermisoConGoce(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Overtime runs before p_17 and p_18, which later rewrite the exempt values of 17 and
            ' 18 that this step sets.
            p_10_HorasExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_13_Gratificaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_14_RetroActivo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_Compensaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_17_TiempoExtraFestivoTrabajado(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_18_DescansoTrabajado(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, "F")
            p_20_Vacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' Uses the settlement's PagaVac and ClaveTrabajador to look up the vacation balance.
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_22_PremioProduccion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_22A_PremioProduccion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_29_OtrasPercep(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_Gratificacion20(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PrimaAntiguedad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40A_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_41A_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The fund amount must exist before both liquidations, which add the "42" total. p_44
            ' assigns EX44 and p_44A adds to it, so their order is fixed.
            p_42_FONDO_AHORRO_fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

#End Region

            ' First totals pass, needed because p_50_AJUSTE_SUELDOS_FIN_ reads PERC.
            p_PSGR_PrevisionSocialGravable(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Reads PERC together with the 44 and 44A totals written above.
            p_50_AJUSTE_SUELDOS_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The same four totals run again after 50F has been written.
            p_PSGR_PrevisionSocialGravable(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' LiqPrestamos is passed through to the saldo and deduction step.
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' Tax runs after both total passes, with AplicaPagoSubs taken from the settlement.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)

            d_51B_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51C_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_53A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_54D_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54B_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_SOLO_POR_AYUDAR(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58_DESC_ANTICIPO_FA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58A_DESC_ANTICIPO_FA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_66A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_68_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_71_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_72_TRANSPORTE(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_73_SUELDOPAGADODEMAS(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PIMSP_ProvisionImss(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_ProvisionInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_ProvisionAguinaldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_ProvisionVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_ProvisionSAR(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_ProvisionPrimaVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' PERC and DEDU are recomputed once all deductions and provisions are in, just before
            ' net pay is derived from them.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("CLS_GARDAZO_fin.ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

End Class
