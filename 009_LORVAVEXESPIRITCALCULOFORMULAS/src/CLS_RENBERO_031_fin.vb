' Computes the amounts of one worker's settlement up to the settlement record's FechaBaja by
' filling the Total, Cap1 to Cap3, Exento and Gravado fields of entries in a concept collection
' keyed by short codes such as 10, 20A, EX10 or PGR1. ProcesarCalculoFiniquito drives the run: day
' counts first, then earnings that add their Gravado part to PGR1, then aggregate totals,
' deductions, provisions and final totals. Methods share state only through the concept
' collections, the balance collection and the global gPARAMS02, and many read values written by an
' earlier step, so the call order matters. Most concept methods take Cap values from an entry
' marked Capturado and otherwise derive the amount from the worker, the period or the settlement
' record. Every method catches its own exceptions and shows them in a message box, leaving its
' concepts as far as they were written.
Imports Procesos.COMUN.DATACONTROL
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_CONEXION
Imports LORVAVEX.ESPIRIT.FUNCIONES
Imports LORVAVEX.ESPIRIT.COMUN
Imports LORVAVEX.ESPIRIT.COMUN_MSC
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS



Partial Public Class CLS_RENBERO_031_fin
    Inherits CLS_RENBERO_031
    Private OPERACION As String

    ''' <summary>
    ''' Prices concepts 10, 11, 17 and 18 and splits each into Exento and Gravado, adding Gravado
    ''' parts to PGR1. Concepts 10, 17 and 18 draw on one Exento cap in that order, each using what
    ''' the earlier ones left, so the three blocks must stay in this sequence.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN( _
                        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mCONCEPTOSHrs As LORVAVEX.ESPIRIT.CALCULO.CLS_TIEMPoEXTRA_COLLECTION) _
            As Int32

        Try
            With mCONCEPTOS

                Dim mFactoHrsExtras As Int32
                Dim mLimExentoDoble As Double

                ' 10, 11 and EX10 are cleared so that a 10 entry that is not Capturado, or has
                ' Cap1 and Cap2 both set or both zero, ends at zero. EX10 must start at zero
                ' because 17 and 18 subtract it from the shared cap.
                .Item("10").Total = 0 : .Item("11").Total = 0 : .Item("EX10").Total = 0

                ' The cap multiplier depends only on concept 10's Cap1, even when 10 is not
                ' Capturado: below 9 it is 1, at 9 or more it is 2, and the same multiplier is
                ' reused for 17 and 18.
                mFactoHrsExtras = IIf(.Item("10").Cap1 < 9, 1, 2)
                If .Item("10").Capturado Then


                    ' Cap1 counts units paid at twice one eighth of SueldoDiario; Cap2 is a fixed
                    ' amount used only when Cap1 is zero. Example: SueldoDiario 400 and Cap1 6
                    ' give 400 / 8 * 2 * 6 = 600.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then .Item("10").Total = (mTRABAJADOR.SueldoDiario / 8) * 2 * .Item("10").Cap1
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then .Item("10").Total = .Item("10").Cap2

                    ' The cap is the daily reference (UMA_Diario when Exento_UMA is set, else
                    ' SalarioMinimoDf) times 5 times the multiplier; a reference of 100 with
                    ' multiplier 1 gives 500, with multiplier 2 gives 1000.
                    mLimExentoDoble = CDbl(IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * mFactoHrsExtras
                    ' A worker whose SueldoDiario does not exceed SalarioMinimoDf gets the whole
                    ' amount as Exento, and nothing is added to PGR1.
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Otherwise half the amount may be Exento, limited by the cap. With Total
                        ' 600 and cap 500, half is 300, so EX10 and Exento are 300 and PGR1 grows
                        ' by 300; with Total 1200, half is 600, above 500, so Exento is 500 and
                        ' PGR1 grows by 700.
                        If .Item("10").Total / 2 <= mLimExentoDoble Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = mLimExentoDoble
                            .Item("PGR1").Total += (.Item("10").Total - mLimExentoDoble)
                            .Item("10").Exento = mLimExentoDoble
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If

                ' Concept 11 pays Cap1 units at three times one eighth of SueldoDiario and is
                ' wholly Gravado: Cap1 4 at SueldoDiario 400 gives 600, all added to PGR1.
                If .Item("11").Capturado Then
                    .Item("11").Total = (mTRABAJADOR.SueldoDiario / 8) * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                'SEXTO Y SEPTIMO DIAS
                If .Item("17").Capturado Then
                    ' Concept 17 is not cleared at the start, so a Capturado entry whose Cap1 and
                    ' Cap2 are both set or both zero keeps its existing Total. Here Cap1 counts
                    ' days at twice SueldoDiario.
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then .Item("17").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then .Item("17").Total = .Item("17").Cap2

                    mLimExentoDoble = CDbl(IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * mFactoHrsExtras
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The Exento already granted to 10 counts against the cap. Example: cap
                        ' 500, EX10 300 and Total 800 give 400 + 300 = 700, above 500, so EX17
                        ' becomes 200 and PGR1 grows by 600.
                        If (.Item("17").Total / 2) + .Item("EX10").Total <= mLimExentoDoble Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            .Item("EX17").Total = mLimExentoDoble - .Item("EX10").Total
                            .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = mLimExentoDoble - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If

                If .Item("18").Capturado Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then .Item("18").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then .Item("18").Total = .Item("18").Cap2

                    mLimExentoDoble = CDbl(IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * mFactoHrsExtras
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Concept 18 only gets what remains after EX10 and EX17; with cap 500,
                        ' EX10 300 and EX17 200 nothing remains, so all of 18 goes to Gravado and
                        ' PGR1.
                        If (.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total <= mLimExentoDoble Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = mLimExentoDoble - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = mLimExentoDoble - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                    End If
                End If

            End With



        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices concept 19 as days times SueldoDiario times gPARAMS02.PrimaDominical, with Exento
    ''' limited to one daily reference per day. Cap2 takes precedence over Cap1, and only the Cap1
    ''' path applies the exclusion checks below.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_( _
                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                ) As Int32
        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    ' Nothing is computed when both Caps are zero and the entry is not Capturado;
                    ' a Capturado entry with both Caps zero passes this test but matches neither
                    ' branch below, so its Total is left as it is.
                    If .Item("19").Cap1 = 0 And .Item("19").Cap2 = 0 And .Item("19").Capturado = False Then
                        Exit Function
                    End If

                    Dim mLimExento As Double

                    If .Item("19").Cap2 <> 0 Then
                        .Item("19").Total = (.Item("19").Cap2 * mTRABAJADOR.SueldoDiario) * gPARAMS02.PrimaDominical

                        mLimExento = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        ' Example: Cap2 2, SueldoDiario 400 and PrimaDominical 0.25 give Total
                        ' 200; a reference of 100 makes the cap 200, the Total is not above it, so
                        ' all 200 is Exento. At SueldoDiario 800 the Total is 400, Exento 200 and
                        ' PGR1 grows by 200.
                        If .Item("19").Total > (mLimExento * .Item("19").Cap2) Then
                            .Item("EX19").Total = mLimExento * .Item("19").Cap2
                            .Item("PGR1").Total += (.Item("19").Total - (mLimExento * .Item("19").Cap2))
                            .Item("19").Exento = mLimExento * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If

                    ElseIf .Item("19").Cap1 <> 0 Then


                        ' InStr returns the position of the worker's trimmed value inside the
                        ' parameter string and any nonzero position counts as true, so the lists
                        ' match by substring. Each exclusion clears Capturado and exits without
                        ' touching Total.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR.TipoTrabajador.Trim) Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR.ClaveDepartamento.Trim) Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR.ClavePuesto.Trim) Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        ' A worker whose first or second rest day is DOMINGO is excluded the same
                        ' way.
                        If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        .Item("19").Total = (.Item("19").Cap1 * mTRABAJADOR.SueldoDiario) * gPARAMS02.PrimaDominical

                        mLimExento = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        If .Item("19").Total > (mLimExento * .Item("19").Cap1) Then
                            .Item("EX19").Total = mLimExento * .Item("19").Cap1
                            .Item("PGR1").Total += (.Item("19").Total - (mLimExento * .Item("19").Cap1))
                            .Item("19").Exento = mLimExento * .Item("19").Cap1
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If

                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Fills concept 20A (days in Cap1, amount in Total) from a Capturado entry, from the days
    ''' since the last anniversary when ClaveFiniquito is not F09, or from a FactoresDiferentes
    ''' lookup for F09. It then copies the days into DVAC and, when 21 has no entry of its own, into
    ''' 21's Cap1 with Capturado set, which sends p_21_PRIMA_VACACIONAL_FIN_ down its captured path.
    ''' It must run before that method and before p_45A_ComplementoVales_FIN_, which reads DVAC.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO) As Integer
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    Dim mDiasDiferencia As Integer
                    Dim i10AvoS As Double
                    Dim i10AvoP As Double
                    Dim i10AvoT As Double

                    Dim dtFactoresDiferentes As DataTable
                    Dim drFactoresDiferentes As DataRow

                    If .Item("20A").Capturado Then
                        ' A nonzero Cap1 is read as days at SueldoDiario; otherwise Cap2 is the
                        ' amount. This path does not clear concept 21, so a value entered there
                        ' survives.
                        If .Item("20A").Cap1 <> 0 Then
                            .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        Else
                            .Item("20A").Total = .Item("20A").Cap2
                        End If
                        .Item("PGR1").Total += .Item("20A").Total
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        ' Concept 21 is cleared in both derived paths so that the check at the end
                        ' copies the 20A days into it.
                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False

                        Dim iDiasVacaciones As Double
                        Dim i10AvoD As Double
                        Dim iFechaVacaciones As Date

                        iDiasVacaciones = 0.0#
                        'Se obtiene el último aniversario del trabajador
                        iFechaVacaciones = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                        ' When the last anniversary of FechaIngreso falls after FechaBaja, the
                        ' count starts one year earlier, so the start never lies after the leaving
                        ' date.
                        If mFINIQUITO.FechaBaja < iFechaVacaciones Then iFechaVacaciones = DateAdd(DateInterval.Year, -1, iFechaVacaciones)
                        ' The +1 counts both the start day and FechaBaja.
                        mDiasDiferencia = DateDiff(DateInterval.Day, iFechaVacaciones, mFINIQUITO.FechaBaja) + 1

                        ' Days earned per calendar day are PrestacionVacaciones / 365. Example:
                        ' PrestacionVacaciones 12 over 146 counted days gives 4.8 days; at
                        ' SueldoDiario 400 the Total is 1920, all Gravado and added to PGR1.
                        i10AvoD = (mTRABAJADOR.PrestacionVacaciones / 365)
                        i10AvoS = iDiasVacaciones
                        i10AvoS += (i10AvoD * mDiasDiferencia)
                        i10AvoT = i10AvoS * mTRABAJADOR.SueldoDiario
                        i10AvoP = .Item("20A").Total * (mTRABAJADOR.PrestacionPrimaVacacional / 100)

                        .Item("20A").Cap1 = i10AvoS
                        .Item("20A").Total = i10AvoT
                        .Item("PGR1").Total += i10AvoT

                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False

                        ' For F09 the service length is whole years: inclusive days
                        ' integer-divided by 365, raised to 1 when below. Example: 1100 days give
                        ' 3 years; 200 days give 0, raised to 1.
                        mDiasDiferencia = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        mDiasDiferencia = mDiasDiferencia \ 365
                        'Quitando los decimales
                        mDiasDiferencia = Decimal.Truncate(mDiasDiferencia)
                        mDiasDiferencia = IIf(mDiasDiferencia <= 0, 1, mDiasDiferencia)

                        i10AvoS = 0.0#
                        ' The years select a row from FactoresDiferentes for ClaveCompania with
                        ' the fixed arguments SAE and SA; VACACIONES_DIF of the first row gives
                        ' the days, and a null value or no table leaves 0. Unlike the other two
                        ' paths, this one adds nothing to PGR1.
                        dtFactoresDiferentes = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mDiasDiferencia)

                        If Not (dtFactoresDiferentes Is Nothing) Then
                            drFactoresDiferentes = dtFactoresDiferentes.Rows(0)
                            i10AvoS = IIf(Not IsDBNull(drFactoresDiferentes.Item("VACACIONES_DIF")), drFactoresDiferentes.Item("VACACIONES_DIF"), 0)
                        End If

                        .Item("20A").Cap1 = i10AvoS
                        .Item("20A").Total = i10AvoS * mTRABAJADOR.SueldoDiario

                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    End If

                    mCONCEPTOS.Item("DVAC").Total = .Item("20A").Cap1
                    ' Concept 21 receives the 20A days only when its Cap3 and Cap1 are zero and it
                    ' is not Capturado; setting Capturado then routes p_21_PRIMA_VACACIONAL_FIN_
                    ' to its captured path with these days.
                    If mCONCEPTOS.Item("21").Cap3 = 0 And _
                        mCONCEPTOS.Item("21").Capturado = False AndAlso _
                        (mCONCEPTOS.Item("21").Cap1 = 0 And _
                        mCONCEPTOS.Item("21").Capturado = False) Then
                        mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                        mCONCEPTOS.Item("21").Capturado = True
                    End If
                Catch ex As Exception
                    MessageBox.Show("p_20A_VacacionesProporcion : " + ex.Message)
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' Fills concept 20B with a balance of days priced at SueldoDiario, all Gravado and not added
    ''' to PGR1. The days come from a Capturado Cap1 or, when PagaVac is SI, from the first
    ''' gdtVACACIONESSALDOS row for the worker, which also supplies PRESTACION and DURACION for Cap2
    ''' and Cap3.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)

        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    Dim dvaca() As DataRow
                    Dim mPrestacion As Integer = 0
                    Dim mDuracion As Integer = 0

                    ' mSaldo is an Integer, so a fractional Cap1 is rounded on assignment with the
                    ' half-to-even rule: 2.5 becomes 2 and 3.5 becomes 4.
                    Dim mSaldo As Integer = 0
                    If mCONCEPTOS("20B").Capturado Then
                        mSaldo = mCONCEPTOS("20B").Cap1
                    ElseIf mFINIQUITO.PagaVac = "SI" Then 'Si es una liquidación de vacaciones
                        ' Single quotes in the worker key are doubled so the value stays a literal
                        ' inside the DataTable filter expression.
                        dvaca = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(mFINIQUITO.ClaveTrabajador, "'", "''") & "'")
                        If dvaca.Length > 0 Then
                            mSaldo = dvaca(0)("SALDO")
                            mPrestacion = dvaca(0)("PRESTACION")
                            mDuracion = dvaca(0)("DURACION")
                            mCONCEPTOS("20B").Cap1 = mSaldo
                            mCONCEPTOS("20B").Cap2 = mPrestacion
                            mCONCEPTOS("20B").Cap3 = mDuracion
                        End If
                    End If
                    ' Cap1 to Cap3 are rewritten from the locals in every case, so a Capturado
                    ' entry ends with Cap2 and Cap3 at zero, and a worker with no balance row or
                    ' with PagaVac other than SI ends with zeros and a zero Total. Example: 5 days
                    ' at SueldoDiario 400 give 2000.
                    mCONCEPTOS("20B").Cap1 = mSaldo
                    mCONCEPTOS("20B").Cap2 = mPrestacion
                    mCONCEPTOS("20B").Cap3 = mDuracion
                    mCONCEPTOS("20B").Total = mSaldo * mTRABAJADOR.SueldoDiario
                    mCONCEPTOS("20B").Exento = 0
                    mCONCEPTOS("20B").Gravado = mCONCEPTOS("20B").Total
                Catch ex As Exception
                    MessageBox.Show("p_20B_LiqSaldoVacaciones : " + ex.Message)
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' Routes concept 21 to p_21_PRIMA_VACACIONAL_CAPTURADA_ when it is Capturado or has a Cap3,
    ''' otherwise to p_21_PRIMA_VACACIONAL_PROPORCIONAL_. p_20A_VacacionesProporcion may set 21's
    ''' Capturado and Cap1 beforehand, so which branch runs depends on it running first.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_( _
                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS _
                ) As Int32
        Try
            Dim cCONCEPTOS = mCONCEPTOS
            Dim cTRABAJADOR = mTRABAJADOR


            With mCONCEPTOS
                If .Item("21").Capturado Or .Item("21").Cap3 <> 0 Then
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(cTRABAJADOR, mPERIODO, cCONCEPTOS, mCONCEPTOSANUALES)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(cTRABAJADOR, mPERIODO, cCONCEPTOS, mCONCEPTOSANUALES)
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Fills concept 30 and its Exento share. The amount is Capturado (Cap1, else Cap2, both taken
    ''' as money, not days), a share of PrestacionAguinaldo for the days worked in the leaving year
    ''' when ClaveFiniquito is not F09, or AGUINALDO_DIF days from FactoresDiferentes for F09.
    ''' Exento is then limited to 30 references less the EX30 already accumulated this year; nothing
    ''' is added to PGR1 here.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion( _
                ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO) As Int32
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    Dim mFechaInicial As Date

                    Dim fDias As Integer
                    Dim fAguinaldoDif As Integer
                    Dim fAguiProporcion As Double
                    Dim fAguiProporcionPESOS As Double
                    Dim dtFaltas As DataTable
                    Dim auxString As String
                    Dim auxInteger As Integer

                    Dim mLimExento As Double

                    If .Item("30").Capturado Then
                        If .Item("30").Cap1 <> 0 Then
                            .Item("30").Total = .Item("30").Cap1
                        ElseIf .Item("30").Cap2 <> 0 Then
                            .Item("30").Total = .Item("30").Cap2
                        Else
                            .Item("30").Total = 0.0
                        End If
                    Else
                        'Comparamos si es finiquito entonces el aguinaldo se pagará desde la ultima vez que se pago ó desde el día de su ingreso.
                        'El ultimo pago se asumira que fue el 1 de enero.
                        If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                            ' Uses Jan 1 of the termination year. Day and month are both 01, so
                            ' the string converts the same under any date culture.
                            mFechaInicial = "01/01/" & mFINIQUITO.FechaBaja.Year.ToString
                            ' A worker who joined on or after January 1 of the leaving year counts
                            ' from FechaIngreso instead.
                            If mFINIQUITO.FechaIngreso >= mFechaInicial Then
                                mFechaInicial = mFINIQUITO.FechaIngreso
                            End If
                            ' Absence rows of types F, P, X and S inside the window are taken off
                            ' the day count; when GetAusentismos returns Nothing auxInteger stays
                            ' 0. DataTable filters read # date literals in month/day/year order,
                            ' which is why that format is forced.
                            dtFaltas = mTRABAJADOR.GetAusentismos()
                            If Not dtFaltas Is Nothing Then
                                auxString = "(fecha_ausentismo>=#" & Format(mFechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"

                                auxInteger = dtFaltas.Select(auxString).Length
                            End If

                            ' Example: 181 inclusive days with 1 absence give 180;
                            ' PrestacionAguinaldo 15 gives 15 / 365 * 180 = 7.397 days in Cap1
                            ' and, at SueldoDiario 400, a Total of about 2958.90.
                            fDias = DateDiff(DateInterval.Day, mFechaInicial, mFINIQUITO.FechaBaja) + 1 - auxInteger

                            fAguiProporcion = mTRABAJADOR.PrestacionAguinaldo / 365
                            fAguinaldoDif = fDias
                            fAguiProporcionPESOS = fAguiProporcion * fAguinaldoDif * mTRABAJADOR.SueldoDiario
                            .Item("30").Cap1 = fAguiProporcion * fAguinaldoDif
                            .Item("30").Total = fAguiProporcionPESOS
                        ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                            Dim mDiasDiferencia As Integer
                            Dim ldtFactoresDiferentes As DataTable
                            Dim drFactoresDiferentes As DataRow


                            ' Same whole-year rule as in p_20A_VacacionesProporcion: inclusive
                            ' days integer-divided by 365, at least 1.
                            mDiasDiferencia = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                            mDiasDiferencia = mDiasDiferencia \ 365
                            'Quitando los decimales
                            mDiasDiferencia = Decimal.Truncate(mDiasDiferencia)
                            mDiasDiferencia = IIf(mDiasDiferencia <= 0, 1, mDiasDiferencia)

                            fAguinaldoDif = 0.0#
                            ldtFactoresDiferentes = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mDiasDiferencia)
                            If Not (ldtFactoresDiferentes Is Nothing) Then
                                drFactoresDiferentes = ldtFactoresDiferentes.Rows(0)
                                ' fAguinaldoDif is an Integer, so a fractional AGUINALDO_DIF is
                                ' rounded half to even before it is priced at SueldoDiario.
                                fAguinaldoDif = IIf(Not IsDBNull(drFactoresDiferentes.Item("AGUINALDO_DIF")), drFactoresDiferentes.Item("AGUINALDO_DIF"), 0)
                            End If
                            .Item("30").Cap1 = fAguinaldoDif
                            .Item("30").Total = fAguinaldoDif * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                    'Comparando si el aguinaldo supera al exento de UMA o SMGV
                    mLimExento = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                    ' The yearly Exento room is 30 references minus the EX30 already accumulated
                    ' in mANUALES, floored at zero. Example: reference 100 gives 3000; with 1000
                    ' accumulated the room is 2000.
                    mLimExento = mLimExento - mANUALES.Item("EX30").AcumuladoAnual
                    mLimExento = IIf(mLimExento < 0, 0, mLimExento)


                    'Calculamos exento
                    If .Item("30").Total > mLimExento And mLimExento > 0 Then
                        ' With Total 2958.90 and room 2000, EX30 and Exento become 2000 and
                        ' Gravado 958.90.
                        .Item("EX30").Total = mLimExento
                        .Item("30").Exento = mLimExento
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    ElseIf .Item("30").Total <= mLimExento And mLimExento > 0 Then
                        .Item("EX30").Total = .Item("30").Total
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    ElseIf mLimExento = 0 Then
                        .Item("EX30").Total = 0
                        .Item("30").Exento = 0
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    End If
                Catch ex As Exception
                    MessageBox.Show("p_30_AguinaldoProporcion : " + ex.Message)
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' Fills concept 32's days (Cap1) and Total; Exento and Gravado are not set here. For
    ''' ClaveFiniquito F05 the daily rate is 32's own Cap3 and a Capturado entry is ignored. For
    ''' other keys a Capturado entry wins, else the first nonzero of AntiguedadMonto,
    ''' IndemnizacionMeses, IndeminizacionDias and AntiguedadDias is priced at SueldoDiario; when
    ''' all four are zero the existing values stay.
    ''' </summary>
    Public Function p_32_Indemnizacion( _
                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO) As Integer
        Try
            With mCONCEPTOS.Item("32")
                If .Capturado = True And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    ' Captured precedence is Cap1 as days at SueldoDiario, then Cap2, then Cap3 as
                    ' amounts. Example: Cap1 90 at SueldoDiario 400 gives 36000.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                ElseIf mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' A fixed AntiguedadMonto becomes the Total and is turned back into days:
                        ' 36000 at SueldoDiario 400 gives Cap1 90.
                        .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' Months count as 30 days each, so IndemnizacionMeses 3 gives Cap1 90.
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
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' In the F05 branch Cap3 acts as the daily rate: AntiguedadMonto 36000
                        ' with Cap3 300 gives Cap1 120.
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
            MessageBox.Show("p_32_Indemnizacion : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept 32A from a Capturado entry (Cap1 as the year factor, Cap2 as the amount) or
    ''' from the settlement's AntiguedadDias in years. When the factor is positive and
    ''' ClaveFiniquito is F03 or the worker's Antiguedad is 15 or more, Cap1 and Total are
    ''' recomputed from it, replacing even a captured amount. Exento is set to 0, so the whole Total
    ''' goes to Gravado.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim iSueldoDiarioRef As Double
            Dim iDiasAño As Double
            iSueldoDiarioRef = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            With mCONCEPTOS
                If .Item("32A").Capturado Then
                    iDiasAño = .Item("32A").Cap1
                    .Item("32A").Total = .Item("32A").Cap2
                Else
                    iDiasAño = mFINIQUITO.AntiguedadDias
                    ' AntiguedadDias / 365 is rounded up when its fraction is 0.49 or more and
                    ' otherwise kept with its fraction: 2000 days give 5.479, rounded to 6; 1900
                    ' days give 5.205, kept.
                    iDiasAño = iDiasAño / 365
                    If iDiasAño - Decimal.Truncate(iDiasAño) >= 0.49 Then
                        iDiasAño = Decimal.Truncate(iDiasAño) + 1
                    Else
                        iDiasAño = mFINIQUITO.AntiguedadDias / 365
                    End If
                End If
                If iDiasAño > 0 Then
                    ' Both conditions compute the same figures, so either suffices. Example with
                    ' F03: factor 2, Antiguedad 1 and SueldoDiario 400 give Cap1 = 2 * 1 * 365 =
                    ' 730 and Total 292000.
                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        mCONCEPTOS.Item("32A").Cap1 = iDiasAño * (mTRABAJADOR.Antiguedad * 365)
                        mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                    End If
                    If mTRABAJADOR.Antiguedad >= 15 Then
                        mCONCEPTOS.Item("32A").Cap1 = iDiasAño * (mTRABAJADOR.Antiguedad * 365)
                        mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                    End If
                End If
                mCONCEPTOS.Item("32A").Exento = 0
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A Capturado concept 32B takes Cap1 as its Total; otherwise the Total is left as it is.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("32B").Capturado Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept 33 with a daily rate limited to twice the reference (UMA_Diario when AplicaUma
    ''' is SI, else SalarioMinimoDf). A Capturado entry uses Cap1 as days at that rate or Cap2 as an
    ''' amount. Otherwise, for ClaveFiniquito F03 or a worker Antiguedad of 15 or more, the amount
    ''' is rate times PrimaAntiguedad times the settlement's Antiguedad in whole years; any other
    ''' case leaves Total unchanged. Exento and Gravado are not set here.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO) As Integer
        Try
            Dim iSueldoDiarioRef As Double
            iSueldoDiarioRef = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            With mCONCEPTOS
                If .Item("33").Capturado Then
                    If .Item("33").Cap1 <> 0 Then
                        ' Example: reference 100 limits the rate to 200; SueldoDiario 400 is above
                        ' it, so Cap1 10 gives 2000, while SueldoDiario 150 would give 1500.
                        If mTRABAJADOR.SueldoDiario > iSueldoDiarioRef * 2 Then
                            .Item("33").Total = .Item("33").Cap1 * (iSueldoDiarioRef * 2)
                        Else
                            .Item("33").Total = .Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf .Item("33").Cap2 <> 0 Then
                        .Item("33").Total = .Item("33").Cap2
                    Else
                        .Item("33").Total = 0
                    End If
                Else
                    Dim mNumDias As Double
                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        mNumDias = mFINIQUITO.Antiguedad
                        ' The years round up from a fraction of 0.49 and down otherwise, so 7.49
                        ' gives 8 and 7.48 gives 7; unlike in p_32A the fraction is never kept.
                        If mNumDias - Decimal.Truncate(mNumDias) >= 0.49 Then
                            mNumDias = Decimal.Truncate(mNumDias) + 1
                        Else
                            mNumDias = Decimal.Truncate(mNumDias)
                        End If

                        If mTRABAJADOR.SueldoDiario > iSueldoDiarioRef * 2 Then
                            .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            ' Example: rate 200, PrimaAntiguedad 12 and 8 years give 200 * 12 * 8
                            ' = 19200, with Cap1 holding the 12.
                            .Item("33").Total = (iSueldoDiarioRef * 2) * mFINIQUITO.PrimaAntiguedad * mNumDias
                        Else
                            .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mNumDias
                        End If
                    End If
                    ' This block repeats the F03 figures for long-service workers, so when both
                    ' conditions hold the result is unchanged.
                    If mTRABAJADOR.Antiguedad >= 15 Then
                        mNumDias = mFINIQUITO.Antiguedad
                        If mNumDias - Decimal.Truncate(mNumDias) >= 0.49 Then
                            mNumDias = Decimal.Truncate(mNumDias) + 1
                        Else
                            mNumDias = Decimal.Truncate(mNumDias)
                        End If

                        If mTRABAJADOR.SueldoDiario > iSueldoDiarioRef * 2 Then
                            .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Item("33").Total = (iSueldoDiarioRef * 2) * mFINIQUITO.PrimaAntiguedad * mNumDias
                        Else
                            .Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mNumDias
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A Capturado 40B takes Cap1 as its Total; in every case the current Total is added to PGR1
    ''' and is wholly Gravado. p_41C_PREMIO_ASISTENCIA_CC_FIN_ runs later and may overwrite 40B's
    ''' Total, which does not change what was added to PGR1 here.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                ) As Int32

        Try
            With mCONCEPTOS
                If .Item("40B").Capturado Then .Item("40B").Total = .Item("40B").Cap1
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A Capturado 41A takes Cap2 when nonzero, else Cap1, and copies the amount into 53E;
    ''' otherwise it keeps whatever Total it already has. Either way the Total is added to PGR1 and
    ''' is wholly Gravado.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                ) As Int32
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
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' A Capturado 41C pays Cap1 days at SueldoDiario and writes the same amount into 40B with zero
    ''' Exento, replacing what p_40B_PREMIO_PUNTUALIDAD_A_FIN_ set. The 41C Total is added to PGR1
    ''' in either case, so a non-captured 41C contributes whatever Total it already had.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                ) As Int32

        Try
            With mCONCEPTOS
                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario

                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept 44 as a wholly Exento amount and sets EX44 to it. A Capturado entry takes its
    ''' first nonzero Cap; otherwise the amount is balance 54's Saldo plus concept 42's current
    ''' Total. EX44 is assigned here while p_44A_LiquidacionFondoAhorroEmpresa adds to it, so this
    ''' method has to run first when both are used.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador( _
                        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                    ) As Int32
        Try
            With mCONCEPTOS.Item("44")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    ' When balance 54 is missing, the existing Total and Exento are kept and 42 is
                    ' added on top. Example: Saldo 5000 and 42 Total 250 give 5250 in Total,
                    ' Exento and EX44.
                    If Not (mSALDOS.Item("54") Is Nothing) Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rules as p_44_LiquidacionFondoAhorroTrabajador for concept 44A using balance 54A,
    ''' except that its Exento is added to EX44 instead of replacing it. Example: 5250 from 44 and
    ''' 5250 from 44A leave EX44 at 10500.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa( _
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mSALDOS As CLS_SALDOS_COLLECTION _
            ) As Int32
        Try
            With mCONCEPTOS.Item("44A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total += .Exento
                Else
                    If Not (mSALDOS.Item("54A") Is Nothing) Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
                    End If
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total += .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 45 and mirrors it into 49, splitting 49 into Exento and Gravado. A
    ''' Capturado 45 takes Cap1 and makes all of 49 Exento; otherwise the amount is SueldoDiario
    ''' times the counted days times ValesDespensaSp (TipoTrabajador starting with S) or
    ''' ValesDespensaCp, with Exento limited to one reference per counted day.
    ''' d_53_VALES_DESPENSA_FIN copies 45's Total later, so this must run first.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN( _
                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                ) As Int32
        Dim cTRABAJADOR As CLS_TRABAJADORc
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim cPERIODO As CLS_PERIODO
        Try

            Dim mvaleDespensa As Double
            Dim mDias As Integer
            Dim mTopeExento As Double
            Dim mMontoCalculadoExento As Double

            cPERIODO = mPERIODO
            cTRABAJADOR = mTRABAJADOR
            cCONCEPTOS = mCONCEPTOS

            Dim mTrabVigenteAnio As Boolean = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(cTRABAJADOR.Clave.Trim, cPERIODO.Ejercicio, cPERIODO.MesAcumula)
            Dim mTrabVigenteAnioActual As Boolean = CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(cTRABAJADOR.Clave.Trim, cPERIODO.Ejercicio, cPERIODO.MesAcumula)


            ' Days come from DNOM whenever it is nonzero, from DVIG when only DVIG is set, and are
            ' 0 when both are zero; SEPD and DPEND are added afterwards. mDias is an Integer, so
            ' fractional day totals are rounded half to even.
            If cCONCEPTOS("DVIG").Total <> 0 And cCONCEPTOS("DNOM").Total = 0 Then
                mDias = cCONCEPTOS("DVIG").Total
            ElseIf cCONCEPTOS("DVIG").Total = 0 And cCONCEPTOS("DNOM").Total <> 0 Then
                mDias = cCONCEPTOS("DNOM").Total
            ElseIf cCONCEPTOS("DVIG").Total <> 0 And cCONCEPTOS("DNOM").Total <> 0 Then
                mDias = cCONCEPTOS("DNOM").Total
            End If
            mDias = mDias + cCONCEPTOS("SEPD").Total + cCONCEPTOS("DPEND").Total

            ' The monthly cap of 30 references is divided by 30 and multiplied by the days, which
            ' is one reference per day: reference 100 over 15 days gives 1500.
            mTopeExento = CDbl(IIf(cCONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30

            mMontoCalculadoExento = mTopeExento
            mMontoCalculadoExento = mMontoCalculadoExento / 30
            mMontoCalculadoExento = mMontoCalculadoExento * mDias

            mvaleDespensa = 0


            cCONCEPTOS("45").Total = mvaleDespensa
            If cCONCEPTOS("45").Capturado Then
                mvaleDespensa = cCONCEPTOS("45").Cap1

                cCONCEPTOS("45").Total = mvaleDespensa

                cCONCEPTOS("49").Total = cCONCEPTOS("45").Total

                cCONCEPTOS("EX49").Total = mvaleDespensa

                cCONCEPTOS("49").Exento = mvaleDespensa
                cCONCEPTOS("49").Gravado = cCONCEPTOS("49").Total - cCONCEPTOS("49").Exento

            Else
                Dim mFactorValeDespensa As Double

                If Mid(cTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    mFactorValeDespensa = gPARAMS02.ValesDespensaSp
                Else
                    mFactorValeDespensa = gPARAMS02.ValesDespensaCp
                End If


                ' Example: SueldoDiario 400, 15 days and factor 0.1 give 600, within 1500, so all
                ' of it is Exento in 49 and EX49. With 20 days and factor 0.3 the amount is 2400
                ' against a cap of 2000, so Exento is 2000 and Gravado 400.
                mvaleDespensa = (cTRABAJADOR.SueldoDiario * mDias) * mFactorValeDespensa

                cCONCEPTOS("45").Total = mvaleDespensa

                Dim mMontoExento As Double

                mMontoExento = IIf(cCONCEPTOS("45").Total <= mMontoCalculadoExento, cCONCEPTOS("45").Total, mMontoCalculadoExento)


                cCONCEPTOS("49").Total = cCONCEPTOS("45").Total
                cCONCEPTOS("EX49").Total = mMontoExento
                cCONCEPTOS("49").Exento = mMontoExento
                cCONCEPTOS("49").Gravado = cCONCEPTOS("49").Total - cCONCEPTOS("49").Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" + cTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes concept 45A, starting from zero on every call, and adds it to PGR1 as wholly
    ''' Gravado. A Capturado entry uses a nonzero Cap2 directly; otherwise only ClaveCompania 003
    ''' gets a value, Cap1 prorated by the counted days and limited to the ceiling, and other
    ''' companies stay at 0. A non-captured 45A also stays at 0.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                ) As Int32

        Try
            Dim mDiasDelMes As Double
            Dim mDiasParaCalculoDelImporte As Double
            Dim mDiasJustificadosMes As Double
            Dim mExentoComplemento As Double

            With mCONCEPTOS

                .Item("45A").Total = 0

                mTRABAJADOR.LoadKardexBasico()

                ' Days in the calendar month of the period's FechaInicial, the divisor for
                ' categories other than C.
                mDiasDelMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                'Calculando el periodo

                mDiasParaCalculoDelImporte = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                ' Counted days are DVIG + DVAC + SEPD + DPEND, less DAUS, plus DIASO from the
                ' current concepts, so the day steps and p_20A_VacacionesProporcion, which sets
                ' DVAC, must run before this.
                mDiasParaCalculoDelImporte = mDiasParaCalculoDelImporte - .Item("DAUS").Total
                mDiasParaCalculoDelImporte = mDiasParaCalculoDelImporte + .Item("DIASO").Total

                'Verificando los dias trabajados en el mes
                mDiasJustificadosMes = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                mDiasJustificadosMes = mDiasJustificadosMes - mANUALES.Item("DAUS").AcumuladoMensual
                mDiasJustificadosMes = mDiasJustificadosMes + mANUALES.Item("DIASO").AcumuladoMensual

                ' The ceiling is 30 references rounded to a whole number; Math.Round rounds a half
                ' to the nearest even, so 3142.5 becomes 3142.
                mExentoComplemento = CDbl(IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30
                mExentoComplemento = Math.Round(mExentoComplemento, 0)


                If .Item("45A").Capturado Then

                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else

                        If mTRABAJADOR.ClaveCompania.Trim = "003" Then
                            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                ' Category C divides by a fixed 30, others by the real month
                                ' length: Cap1 2000 over 15 counted days gives 1000 with C, or
                                ' 2000 / 31 * 15 = 967.74 in a 31-day month; either is then
                                ' limited to the ceiling.
                                .Item("45A").Total = (.Item("45A").Cap1 / 30) * mDiasParaCalculoDelImporte
                            Else
                                .Item("45A").Total = (.Item("45A").Cap1 / mDiasDelMes) * mDiasParaCalculoDelImporte
                            End If
                        End If

                        'Vales de despensa
                        'Verifica si el monto es mayor al permitido
                        If .Item("45A").Total > mExentoComplemento Then .Item("45A").Total = mExentoComplemento

                    End If

                End If

            End With

            mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("45A").Total
            mCONCEPTOS.Item("45A").Exento = 0
            mCONCEPTOS.Item("45A").Gravado = mCONCEPTOS.Item("45A").Total - mCONCEPTOS.Item("45A").Exento

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A Capturado 49Y takes its first nonzero Cap, or 0; otherwise the Total comes from balance
    ''' 64's Saldo and stays unchanged when that balance is missing. Exento and Gravado are not set
    ''' here.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro( _
                        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                    ) As Int32
        Try
            With mCONCEPTOS.Item("49Y")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    'Capturar el saldo del fondo de ahorro y pasarlo
                    ' al cálculo del finiquito
                    If Not (mSALDOS.Item("64") Is Nothing) Then
                        .Total = mSALDOS.Item("64").Saldo
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a Capturado 49Z is computed, taking its first nonzero Cap or 0; otherwise its Total is
    ''' left as it is.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja( _
                        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                    ) As Int32
        Try
            With mCONCEPTOS.Item("49Z")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Passes the whole step to CalculaISRFiniquitoIncisoC with the AplicaPagoSubs flag; being
    ''' Overridable, a derived class can replace this step of ProcesarCalculoFiniquito.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN( _
                        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal AplicaPagoSubs As Boolean _
                    )
        Try

            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A Capturado 53 takes Cap1; otherwise it copies concept 45's Total floored at zero, so
    ''' p_45_ValesDespensa_FIN must run first.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN( _
                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                ) As Int32
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    'Ponemos el monto capturado
                    .Item("53").Total = .Item("53").Cap1

                Else

                    'Si esta en negativo se pone a cero
                    If .Item("45").Total < 0 Then
                        .Item("53").Total = 0
                    Else
                        .Item("53").Total = .Item("45").Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A Capturado 54B takes its first nonzero Cap, or 0. Otherwise, when balance 54 exists, the
    ''' Total is the Saldos of 54 and 54A plus twice concept 42's Total, less the 54B already
    ''' accumulated this year in mANUALES. Example: 5000 + 5000 + 2 * 250 - 1000 = 9500.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador( _
                        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                    ) As Int32

        Try
            Dim mAcumuladoAnual As Double

            mAcumuladoAnual = mANUALES.Item("54B").AcumuladoAnual

            With mCONCEPTOS.Item("54B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else

                    If Not (mSALDOS.Item("54") Is Nothing) Then
                        .Total = (mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo) + (mCONCEPTOS.Item("42").Total * 2) - mAcumuladoAnual
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Starts concept 58 at zero and then picks one amount: Cap1 when Capturado; otherwise, only
    ''' when DVIG is nonzero, a flat CuotaSindicalMonto, a percentage of pay or a top-up, chosen by
    ''' CategoriaFactor, ClaveCompania and ClaveSucursal. A worker matching no rule stays at zero.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                ) As Int32


        Try
            Dim mLimiteExento As Double
            With mCONCEPTOS
                'Calculando el límite exento del concepto
                With mTRABAJADOR
                    mLimiteExento = IIf(mCONCEPTOS.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    mCONCEPTOS.Item("58").Total = 0
                    If mCONCEPTOS.Item("58").Capturado Then
                        mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1
                    ElseIf mCONCEPTOS.Item("DVIG").Total <> 0 Then

                        ' The Or joins two whole groups, so the flat amount applies either to
                        ' category S workers of companies outside the listed set when
                        ' CuotaSindicalMonto is nonzero, or to any worker of company 005 outside
                        ' branch 005, whatever the category.
                        If (.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And .ClaveCompania.Trim <> "001" And .ClaveCompania.Trim <> "002" And .ClaveCompania.Trim <> "003" And .ClaveCompania.Trim <> "004" And .ClaveCompania.Trim <> "006" And .ClaveCompania.Trim <> "012" And .ClaveCompania.Trim <> "009") Or
                            (.ClaveCompania.Trim = "005" And .ClaveSucursal.Trim <> "005") Then
                            mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        ElseIf .CategoriaFactor.Trim = "S" Then
                            If .ClaveCompania.Trim = "003" Then
                                ' Company 003 charges 3 % of SueldoDiario per DNOM day: 400 * 0.03
                                ' * 15 = 180.
                                mCONCEPTOS.Item("58").Total = (.SueldoDiario * 0.03) * mCONCEPTOS.Item("DNOM").Total
                            End If
                            ' Company 009 charges twice CuotaSindicalMonto less the 58A already
                            ' accumulated this month from mANUALES: a monto of 100 with 50
                            ' accumulated gives 150.
                            If .ClaveCompania.Trim = "009" And mCONCEPTOS.Item("DNOM").Total > 0 Then
                                'Se descuenta el complemento a la cuota sindical
                                mCONCEPTOS.Item("58").Total = (gPARAMS02.CuotaSindicalMonto * 2) - mANUALES.Item("58A").AcumuladoMensual
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies only to companies 009 and 012, category S, with at least one DNOM day. A Capturado
    ''' 58A takes Cap1; otherwise the month's accumulated 58A is topped up to 69, so 40 already
    ''' accumulated gives 29, and 69 or more leaves the Total unchanged.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                ) As Int32
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If (.ClaveCompania.Trim = "009" Or _
                        .ClaveCompania.Trim = "012") _
                        AndAlso _
                        (.CategoriaFactor.Trim = "S" And _
                        mCONCEPTOS.Item("DNOM").Total >= 1) Then


                        If mCONCEPTOS.Item("58A").Capturado Then
                            mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                        Else
                            If mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                mCONCEPTOS.Item("58A").Total = (69 - mANUALES.Item("58A").AcumuladoMensual)
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as d_58A_SEGURO_VIDA_CROC_FIN_ for concept 58B, topping up to 5: 2 already
    ''' accumulated this month gives 3.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                ) As Int32
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If (.ClaveCompania.Trim = "009" Or
                        .ClaveCompania.Trim = "012") AndAlso
                        (.CategoriaFactor.Trim = "S" And
                        mCONCEPTOS.Item("DNOM").Total >= 1) Then


                        If mCONCEPTOS.Item("58B").Capturado Then
                            mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                        Else
                            If mANUALES.Item("58B").AcumuladoMensual < 5 Then
                                mCONCEPTOS.Item("58B").Total = (5 - mANUALES.Item("58B").AcumuladoMensual)
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 66 is set to 0 unless concept 56 has a nonzero Total. A Capturado 66 takes its first
    ''' nonzero Cap, or 0; otherwise the bimonthly accumulated 66 is topped up to
    ''' PolizaSeguroInfonavit, so a poliza of 15 with 10 accumulated gives 5, and nothing is owed
    ''' once the accumulation reaches it.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_( _
                        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                    ) As Int32
        Try
            With mCONCEPTOS

                If .Item("56").Total <> 0 Then
                    If .Item("66").Capturado Then
                        If .Item("66").Cap1 <> 0 Then
                            .Item("66").Total = .Item("66").Cap1
                        ElseIf .Item("66").Cap2 <> 0 Then
                            .Item("66").Total = .Item("66").Cap2
                        ElseIf .Item("66").Cap3 <> 0 Then
                            .Item("66").Total = .Item("66").Cap3
                        Else
                            .Item("66").Total = .Item("66").Cap1
                        End If
                    Else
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
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A Capturado 99 takes Cap1 as its Total; otherwise the Total is left as it is.
    ''' </summary>
    Public Function d_99_SobreGiroFin_( _
                        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                    ) As Int32
        Try
            With mCONCEPTOS
                If .Item("99").Capturado Then
                    .Item("99").Total = .Item("99").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " + ex.Message)
        End Try
    End Function

    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                    )
        Try
            Dim cTRABAJADOR = mTRABAJADOR
            Dim cCONCEPTOS = mCONCEPTOS
            Dim cPERIODO = mPERIODO

            Dim mFechaInicial As Date
            Dim mFechaFinal As Date
            Dim auxDataTable As DataTable
            Dim auxString As String
            Dim auxInteger As Integer = 0

            With cCONCEPTOS
                If .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    'Aquí traer el corte
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        mFechaInicial = cPERIODO.FechaCorteInicial
                        mFechaFinal = cPERIODO.FechaCorteFinal
                    Else
                        mFechaInicial = cPERIODO.FechaInicial
                        mFechaFinal = cPERIODO.FechaFinal
                    End If

                    'Si el último movimiento del trabajador cae dentro del periodo, se usa como fecha inicial.
                    If cTRABAJADOR.FechaUltimoMov >= mFechaInicial And cTRABAJADOR.FechaUltimoMov <= mFechaFinal Then mFechaInicial = cTRABAJADOR.FechaUltimoMov


                    auxDataTable = cTRABAJADOR.GetAusentismos()
                    If Not auxDataTable Is Nothing Then
                        auxString = "(fecha_ausentismo>=#" & Format(mFechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"

                        auxInteger = auxDataTable.Select(auxString).Length
                    End If

                    .Item("DINCAP").Total = auxInteger

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A Capturado DIASF takes Cap1. Otherwise, only when PagoVigencia is NO, Cap1 and Total become
    ''' the number of gdtFALTAS rows whose cve146 equals the worker key, capped at 6 for
    ''' ClaveTipoNomina 1; with any other PagoVigencia a non-captured DIASF keeps its values.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                    ) As Int32
        Try

            Dim cTRABAJADOR = mTRABAJADOR
            Dim cCONCEPTOS = mCONCEPTOS
            Dim cPERIODO = mPERIODO

            Dim mFechaInicial As Date
            Dim mFechaFinal As Date

            Dim mTotalDiasFalta As Integer = 0
            Dim mSql As String

            With cCONCEPTOS
                If .Item("DIASF").Capturado Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFechaInicial = cPERIODO.FechaCorteInicial
                            mFechaFinal = cPERIODO.FechaCorteFinal
                        Else
                            mFechaInicial = cPERIODO.FechaInicial
                            mFechaFinal = cPERIODO.FechaFinal
                        End If
                        If cTRABAJADOR.FechaUltimoMov >= mFechaInicial And cTRABAJADOR.FechaUltimoMov <= mFechaFinal Then mFechaInicial = cTRABAJADOR.FechaUltimoMov

                        ' Quotes in the key are doubled to keep it a literal in the filter.
                        mSql = "(cve146='" + Replace(cTRABAJADOR.Clave.Trim, "'", "''") + "')"
                        mTotalDiasFalta = gdtFALTAS.Select(mSql).Length

                        If cTRABAJADOR.ClaveTipoNomina.Trim = "1" And mTotalDiasFalta > 6 Then
                            mTotalDiasFalta = 6
                        End If

                        .Item("DIASF").Cap1 = mTotalDiasFalta
                        .Item("DIASF").Total = mTotalDiasFalta
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " + ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Sets DVIG from Cap1 when it is nonzero or Capturado, otherwise from DiasTrabajados less
    ''' DVAC, so DVAC must already hold the vacation days. With PagoConfianza on, a non-SA worker in
    ''' a period flagged IsMesFin is limited to 15 days once the period has at least 15 days and
    ''' DiasTrabajados exceeds 15. A negative result is raised to 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                    ) As Int32

        Dim cTRABAJADOR As CLS_TRABAJADORc

        Try
            cTRABAJADOR = mTRABAJADOR
            Dim cPERIODO As CLS_PERIODO = mPERIODO
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            With cCONCEPTOS
                If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                    'Si existe captura
                    .Item("DVIG").Total = .Item("DVIG").Cap1

                ElseIf gPARAMS02.PagoConfianza Then
                    If cTRABAJADOR.TipoTrabajador.Trim <> "SA" And cPERIODO.IsMesFin Then

                        ' Example: Dias 16, DiasTrabajados 16 and DVAC 3 give 15 - 3 = 12; with
                        ' DiasTrabajados 14 the result is 14 - 3 = 11.
                        If cPERIODO.Dias >= 15 And cTRABAJADOR.DiasTrabajados > 15 Then
                            .Item("DVIG").Total = 15 - .Item("DVAC").Total
                        Else
                            .Item("DVIG").Total = cTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                        End If
                    Else

                        .Item("DVIG").Total = cTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                    End If
                Else

                    .Item("DVIG").Total = cTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                End If
            End With
            With cCONCEPTOS
                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" + cTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the worker's absence rows of types F, I, O, P, R, S and PE between FechaCorteInicial
    ''' and FechaCorteFinal into DAUS and subtracts that count from DVIG, floored at 0. It has to
    ''' run after DVIG is set, and a second run would subtract the count again.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                    ) As Int32

        Try
            Dim mCantidad As Int32

            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cPERIODO As CLS_PERIODO = mPERIODO

            Dim mAuxPosicionFecha As Integer = CInt(cPERIODO.FechaCorteFinal.Month.ToString) - 1
            Dim mAuxPosicionAño As Integer = cPERIODO.FechaCorteFinal.Year.ToString

            If mAuxPosicionFecha <= 0 Then mAuxPosicionFecha = 12 : mAuxPosicionAño -= 1

            Dim mDesde1 As Date = CDate("23/" & mAuxPosicionFecha & "/" & mAuxPosicionAño)

            Dim mDesde2 As Date = CDate("22/" & cPERIODO.FechaCorteFinal.Month.ToString & "/" & cPERIODO.FechaCorteFinal.Year.ToString)


            Dim dtAusentismos As DataTable = cTRABAJADOR.GetAusentismos()

            If Not (dtAusentismos Is Nothing) Then
                Dim m As String = "(fecha_ausentismo>=#" & Format(cPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(cPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                mCantidad = dtAusentismos.Select(m).Length
            End If

            With cCONCEPTOS
                .Item("DAUS").Total = 0
                .Item("DAUS").Total = mCantidad


                'con el objeto de utilizarlo para el calculo
                'de las deducciones
                .Item("DVIG").Total -= .Item("DAUS").Total
                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
            End With


        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' TOTA is PERC minus DEDU rounded to a whole amount; the difference goes to REDO and is added
    ''' to DEDU so that PERC minus DEDU still equals TOTA. Example: 8500.40 becomes 8500 with REDO
    ''' 0.40; 8500.60 becomes 8501 with REDO -0.40. Math.Round rounds halves to even, so 8500.50
    ''' becomes 8500.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN( _
                        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                    ) As Int32
        Try
            Dim mRedondeo As Double
            Dim mTotalNominaEfectivoInt As Double
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total

                '''' REDONDEOS
                mTotalNominaEfectivoInt = Math.Round(.Item("TOTA").Total, 0)
                mRedondeo = .Item("TOTA").Total - mTotalNominaEfectivoInt
                mRedondeo = Math.Round(mRedondeo, 2)
                .Item("REDO").Total = mRedondeo
                .Item("TOTA").Total = mTotalNominaEfectivoInt
                .Item("DEDU").Total += .Item("REDO").Total
                '''' REDONDEOS

                Return 0
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Wraps EXENTOS_INDEMNIZACION_G_ in this file's error message; ProcesarCalculoFiniquito calls
    ''' it right after the steps for 32, 32A, 32B and 33.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                    )
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " + ex.Message)
        End Try
    End Function

#Region "PRINCIPAL"
    ''' <summary>
    ''' Runs one settlement over mCONCEPTOS in a fixed order: day counts, earnings that add their
    ''' Gravado parts to PGR1, aggregate totals, deductions, provisions and final totals. Several
    ''' steps read what earlier ones wrote, such as 20A before 21, 40B before 41C and 45 before 53,
    ''' so a step should not be moved ahead of the concepts it reads. A failure that reaches this
    ''' handler skips every remaining step.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito( _
                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    mFINIQUITO As CLS_FINIQUITO, _
                    ByVal LiqPrestamos As Boolean _
               )
        Try

            '''''''''''''''''''''''''''''' CONOCER TIEMPOS '''''''''''''''''''
            c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Day counts come first because later steps such as p_45_ValesDespensa_FIN and
            ' p_45A_ComplementoVales_FIN_ read DVIG, DNOM, DVAC, DAUS, SEPD, DPEND and DIASO.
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
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            ''''''''''' APLICA PERCEPCIONES GRAVADAS '''''''''''''''''''

            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            'Falta injustificada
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


            ' p_10_HORAS_EXTRAS_FIN prices 10, 11, 17 and 18 in a single call because 17 and 18
            ' share the Exento cap already used by 10.
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' p_20A_VacacionesProporcion must precede p_21_PRIMA_VACACIONAL_FIN_, which branches
            ' on the 21 flags it sets, and p_45A_ComplementoVales_FIN_, which reads the DVAC it
            ' writes.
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

            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)



            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The steps for 32, 32A, 32B and 33 fill those concepts before
            ' c_EXENTOS_INDEMNIZACION_ runs.
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' 40B runs before 41C because a Capturado 41C overwrites 40B's Total after 40B has
            ' already added its own Total to PGR1.
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            ''''''''''''''' OJO: FONDO DE AHORRO Y COMPLEMENTO '''''''''''''''''''

            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            ' 45 has to run before d_53_VALES_DESPENSA_FIN further down, which copies its Total.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '' IMPORTACION GENERICA DE CONCEPTOS DE PERCEPCIONES

            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '''''''''''' APLICA SALDOS EXTRAORDINARIOS'''''''''''''''''''''''''''
            ''''''''''' APLICA DEDUCCIONES '''''''''''''''''''''''''''


            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")


            ' d_51_ISPT_ProyectaSUBSMen_FIN takes AplicaPagoSubs from the settlement record.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)

            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The steps for 56 and 66 run only when DVIG days remain after the day steps; when
            ' skipped, d_66_SEGURO_VIVIENDA_FIN_ does not run and 66 keeps its previous Total.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If

            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' d_58_CUOTA_SINDICAL_FIN_ reads the month's accumulated 58A from mANUALES rather than
            ' the 58A computed in the next call, so the one does not feed the other.
            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)


            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If

            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''' PROVISIONES 
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " + ex.Message)
        End Try


    End Sub
#End Region

End Class
