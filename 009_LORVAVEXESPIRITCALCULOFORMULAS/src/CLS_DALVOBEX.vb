' Computes one worker's payroll for one period by reading and writing keyed entries of a concept
' collection ("01", "DVIG", "PGR1", "51" and so on). Each method fills the Total of one key, and
' often its Exento, Gravado, Cap1 or Saldo, usually from values that earlier methods have already
' written. The I_FORMULARIO subs at the end set that order for each kind of run: day counts first,
' then earnings, then the exempt and taxable sums, the table-based tax on concept 51, the other
' deductions, net pay and, for the regular run, employer provisions. When a concept's Capturado
' flag is set, most methods take the first nonzero of Cap1, Cap2 and Cap3 instead of computing a
' value. Rates and limits come from gPARAMS02 and from shared DataTables and tax tables. Nearly
' every method catches its own exceptions and shows a message box, so a failing step leaves its
' concept as it was and the sequence carries on.
Imports System.Windows.Forms

Public Class CLS_DALVOBEX
    Implements I_FORMULARIO
    Public Sub New()
    End Sub
    '01=============================
    Public Function p_01_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Sets base salary "01" from paid days. Captured input takes the first nonzero of Cap1
        ' (days, also copied into DVIG), Cap2 (an amount, with DVIG set to amount / SueldoDiario)
        ' or Cap3 (an amount, DVIG untouched); all zero gives 0. Example: Cap1 15 with
        ' SueldoDiario 300 sets DVIG 15 and Total 4500, and Cap2 4500 gives the same pair.
        ' Overwriting DVIG matters because every later per-day figure divides by it. The function
        ' never assigns a return value, so it returns Nothing; its only effect is on the
        ' collection.
        Try
            With mCONCEPTOS("01")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DVIG").Total = .Cap1
                        mCONCEPTOS("01").Total = mCONCEPTOS("DVIG").Total * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        mCONCEPTOS("DVIG").Total = .Cap2 / mTRABAJADOR.SueldoDiario
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without capture, DVIG has already been set by c_DVIG and reduced by c_DAUS
                    ' and c_DINCAP. Copying it into Cap1 keeps the days behind the amount on the
                    ' concept.
                    .Cap1 = mCONCEPTOS("DVIG").Total
                    .Total = mCONCEPTOS("DVIG").Total * mTRABAJADOR.SueldoDiario
                End If
                ' Base salary is fully taxable: Exento 0, so Gravado equals Total. Gravado = Total
                ' - Exento is repeated wherever a method sets both fields.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function
    '02=============================
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Seventh-day pay "02". Captured Cap1 is days times SueldoDiario and is also written to
        ' SEPD.Total; Cap2 and Cap3 are plain amounts. Without capture, the days come from SEPD,
        ' which c_SEPD_SeptimoDia fills with DVIG / 6 in both Cap1 and Total. Example: DVIG 12
        ' gives 2 days, and at SueldoDiario 300 that is 600. The two SEPD fields differ only if
        ' SEPD was set some other way.
        Try
            With mCONCEPTOS("02")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS("SEPD").Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Only the exact value "NO" in PagoVigencia selects SEPD.Cap1. Any other
                    ' value, including an empty one, selects SEPD.Total.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS("SEPD").Total
                    End If
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If
                mCONCEPTOS("02").Exento = 0
                mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function
    '02P=============================
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Paternity-leave pay "02P". When captured, Cap1 is taken as an amount, not as days. Any
        ' capture with Cap1 zero gives 0, even if Cap2 or Cap3 hold values. Without capture, the
        ' DPXP day count (filled by c_DPXP_DiasPermisoPaternidad, which must run first) times
        ' SueldoDiario is used. Example: 5 days at 300 gives 1500, and Cap1 is set to 5. The
        ' result is fully taxable.
        Try
            With mCONCEPTOS("02P")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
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
    '10=============================
    Public Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' Splits the period's overtime into double-rate hours "10", triple-rate hours "11",
        ' holiday "17" and rest day "18". Exempt parts go to EX10, EX17 and EX18, and taxable
        ' parts are added to PGR1. The helpers work out the daily rate from 01, 40, 41 and DVIG,
        ' so those must already be set. ProcesarCalculoNomina calls this after p_40 and p_41 for
        ' that reason.
        Dim lSueldoHora As Double
        Dim lMontoAnterior, lMontoAnterior2 As Double
        Dim lHorasExtras, lHorasExtrasAnterior As Double
        Dim SUB_ As Double()
        Dim FEST_ As Double()
        Dim Total_Descanso_Anterior As Double()
        Dim Horas_01 As Double()
        Dim lExento, lExentoAnterior As Double
        Dim lHorasPermitidas As Integer
        Dim nExentos As Double
        ' When no overtime collection is passed, nothing below runs, not even the resets, so every
        ' overtime concept keeps its prior values.
        If Not mCONCEPTOSHrs Is Nothing Then
            Try
                Dim mCONCEPTOSEX As CLS_COLLECTION_CONCEPTOS
                mCONCEPTOSEX = mCONCEPTOS
                '----hij de tiempo extra================================================
                mCONCEPTOSEX("10").Total = 0
                mCONCEPTOSEX("EX10").Total = 0
                mCONCEPTOSEX("11").Total = 0
                '--------------sumariza por semanas-----------------------------------------
                Dim mHE As New CLS_TIEMPoEXTRA
                ' Folds every row into one CLS_TIEMPoEXTRA by summing the hour and day fields.
                ' ClavePeriodo and Semana end up with the last row's values. Total is borrowed as
                ' a counter and goes up by one whenever a row's Semana differs from the previous
                ' row's, or, for the first row, from the starting value of a new object. Example:
                ' weeks 5, 5, 6 count the change to 6 and, if the starting Semana is not 5, the
                ' first row too.
                For Each mHESemAux As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                    With mHE
                        .DescansoActuales += mHESemAux.DescansoActuales
                        .DescansoAnteriores += mHESemAux.DescansoAnteriores
                        .DescansoTotal += mHESemAux.DescansoTotal
                        .FestivoActual += mHESemAux.FestivoActual
                        .FestivoAnteriores += mHESemAux.FestivoAnteriores
                        .FestivoTotal += mHESemAux.FestivoTotal
                        .HorasExtraActuales += mHESemAux.HorasExtraActuales
                        .HorasExtraAnteriores += mHESemAux.HorasExtraAnteriores
                        .HorasExtraTotales += mHESemAux.HorasExtraTotales
                        .ClavePeriodo = mHESemAux.ClavePeriodo
                        .Total += IIf(.Semana <> mHESemAux.Semana, 1, 0)
                        .Semana = mHESemAux.Semana
                    End With
                Next
                lMontoAnterior = 0
                ' Hours up to this limit are paid at the double rate through concept 10, and any
                ' excess is paid at the triple rate through 11. Example: 210 hours gives 200
                ' doubles and 10 triples.
                lHorasPermitidas = 200
                ' nExentos is 2 when at least one week change was counted and 1 otherwise.
                ' SUB_HORAS_EXTRAS_DOBLES_P_ and SUB_DESCANSO_ multiply their exempt limit by it,
                ' while SUB_FESTIVO_ replaces it with its own day count.
                nExentos = IIf(mHE.Total > 0, 2, 1)
                mHE.Total = 0
                Dim Importe_Grav As Double
                '-----------------calcula montos 10--------------
                If Not mHE.IsSemanaTrunca Then
                    If mHE.HorasExtraActuales > lHorasPermitidas Then
                        lHorasExtras = lHorasPermitidas
                        ' Each helper returns a four-slot array: (0) full amount, (1) exempt part,
                        ' (2) taxable part. Cap1 collects the hours priced so the concept shows
                        ' the quantity behind the amount.
                        SUB_ = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mCONCEPTOS, lHorasExtras, 0, nExentos, mCONCEPTOSEX("10").Exento_UMA)
                        mCONCEPTOSEX("10").Cap1 += lHorasExtras
                        mCONCEPTOSEX("10").Total += SUB_(0)
                        mCONCEPTOSEX("EX10").Total += SUB_(1)
                        mCONCEPTOSEX("PGR1").Total += SUB_(2)
                        mCONCEPTOSEX("10").Exento += SUB_(1)
                        mCONCEPTOSEX("10").Gravado = mCONCEPTOSEX("10").Total - mCONCEPTOSEX("10").Exento
                        '----11
                        lHorasExtras = mHE.HorasExtraActuales - lHorasPermitidas
                        ' A captured 11.Cap1 replaces the computed excess. Example: 210 hours with
                        ' 11.Cap1 = 12 prices 12 triple hours, not 10.
                        If mCONCEPTOSEX("11").Cap1 <> 0 Then
                            lHorasExtras = mCONCEPTOSEX("11").Cap1
                        End If
                        ' Triple hours are fully taxable. The helper puts the whole amount in slot
                        ' 2 and leaves slot 1 at zero, so 11.Exento is forced to 0.
                        Horas_01 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mCONCEPTOS, lHorasExtras)
                        mCONCEPTOSEX("11").Cap1 = lHorasExtras
                        mCONCEPTOSEX("11").Total += Horas_01(0)
                        mCONCEPTOSEX("PGR1").Total += Horas_01(2)
                        mCONCEPTOSEX("11").Exento = 0
                        mCONCEPTOSEX("11").Gravado = mCONCEPTOSEX("11").Total - mCONCEPTOSEX("11").Exento
                    Else
                        'No excede las horas permitidas 
                        lHorasExtras = mHE.HorasExtraActuales
                        ' Under the limit, all hours are doubles. Triples are paid only when
                        ' 11.Cap1 was captured, which allows triple hours to be entered by hand.
                        SUB_ = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mCONCEPTOS, lHorasExtras, 0, nExentos, mCONCEPTOSEX("10").Exento_UMA)
                        mCONCEPTOSEX("10").Cap1 += lHorasExtras
                        mCONCEPTOSEX("10").Total += SUB_(0)
                        mCONCEPTOSEX("EX10").Total += SUB_(1)
                        mCONCEPTOSEX("PGR1").Total += SUB_(2)
                        mCONCEPTOSEX("10").Exento += SUB_(1)
                        mCONCEPTOSEX("10").Gravado = mCONCEPTOSEX("10").Total - mCONCEPTOSEX("10").Exento
                        'Triples 11 
                        If mCONCEPTOSEX("11").Cap1 <> 0 Then
                            lHorasExtras = mCONCEPTOSEX("11").Cap1
                            Horas_01 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mCONCEPTOS, lHorasExtras)
                            mCONCEPTOSEX("11").Cap1 = lHorasExtras
                            mCONCEPTOSEX("11").Total += Horas_01(0)
                            mCONCEPTOSEX("PGR1").Total += Horas_01(2)
                            mCONCEPTOSEX("11").Exento = 0
                            mCONCEPTOSEX("11").Gravado = mCONCEPTOSEX("11").Total - mCONCEPTOSEX("11").Exento
                        End If
                    End If
                    '-----FES----
                    lHorasExtras = mHE.FestivoActual
                    ' Holiday days use the integrated daily rate. The exempt limit inside
                    ' SUB_FESTIVO_ depends on the day count rounded up, not on the nExentos passed
                    ' here. SUB_ is assigned on both paths above, so slot 1 is always available.
                    FEST_ = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, lHorasExtras, SUB_(1), nExentos, mCONCEPTOSEX("17").Exento_UMA)
                    mCONCEPTOSEX("17").Cap1 += lHorasExtras
                    mCONCEPTOSEX("17").Total += FEST_(0)
                    mCONCEPTOSEX("EX17").Total += FEST_(1)
                    mCONCEPTOSEX("PGR1").Total += FEST_(2)
                    Try
                        mCONCEPTOSEX("17").Total = mCONCEPTOSEX("17").Total * 1
                    Catch
                        mCONCEPTOSEX("17").Total = 0
                    End Try
                    mCONCEPTOSEX("17").Exento += FEST_(1)
                    mCONCEPTOSEX("17").Gravado = mCONCEPTOSEX("17").Total - mCONCEPTOSEX("17").Exento
                    '-----DESCANSO-----------------
                    lHorasExtras = mHE.DescansoActuales
                    ' Rest-day pay is based on SueldoDiario rather than the integrated daily rate,
                    ' with a 20% surcharge added inside SUB_DESCANSO_.
                    Total_Descanso_Anterior = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, lHorasExtras, SUB_(1) + FEST_(1), nExentos, mCONCEPTOSEX("18").Exento_UMA)
                    mCONCEPTOSEX("18").Cap1 += lHorasExtras
                    mCONCEPTOSEX("18").Total += Total_Descanso_Anterior(0)
                    mCONCEPTOSEX("EX18").Total += Total_Descanso_Anterior(1)
                    mCONCEPTOSEX("PGR1").Total += Total_Descanso_Anterior(2)
                    mCONCEPTOSEX("18").Exento += Total_Descanso_Anterior(1)
                    mCONCEPTOSEX("18").Gravado = mCONCEPTOSEX("18").Total - mCONCEPTOSEX("18").Exento
                Else
                    '----hij Reales de tiempo extra trunca ================================================
                    If mHE.HorasExtraAnteriores > lHorasPermitidas Then
                        lHorasExtras = lHorasPermitidas
                        SUB_ = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mCONCEPTOS, lHorasExtras, 0, nExentos, mCONCEPTOSEX("10").Exento_UMA)
                        lSueldoHora = SUB_(0)
                        lMontoAnterior = SUB_(1)
                        lHorasExtrasAnterior = SUB_(2)
                        SUB_ = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mCONCEPTOS, lHorasExtras, lMontoAnterior, nExentos, mCONCEPTOSEX("10").Exento_UMA)
                        mCONCEPTOSEX("10").Cap1 += lHorasExtras
                        mCONCEPTOSEX("10").Total += SUB_(0)
                        mCONCEPTOSEX("EX10").Total += SUB_(1)
                        mCONCEPTOSEX("PGR1").Total += SUB_(2)
                        lHorasExtras = mHE.HorasExtraAnteriores - lHorasPermitidas
                        Horas_01 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mCONCEPTOS, lHorasExtras)
                        lMontoAnterior2 = Horas_01(0)
                        lExentoAnterior = Horas_01(1)
                        lHorasExtrasAnterior = Horas_01(2)
                        mCONCEPTOSEX("11").Total += Horas_01(0)
                        mCONCEPTOSEX("11").Exento = 0
                        mCONCEPTOSEX("11").Gravado = mCONCEPTOSEX("11").Total - mCONCEPTOSEX("11").Exento
                    Else
                        lHorasExtras = mHE.HorasExtraAnteriores
                        ' Under the limit on this path, every earlier hour is priced as doubles
                        ' and no triple concept is touched.
                        SUB_ = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mCONCEPTOS, lHorasExtras, 0, nExentos, mCONCEPTOSEX("10").Exento_UMA)
                        lSueldoHora = SUB_(0)
                        lMontoAnterior = SUB_(1)
                        lHorasExtrasAnterior = SUB_(2)
                        SUB_ = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mCONCEPTOS, lHorasExtras, lMontoAnterior, nExentos, mCONCEPTOSEX("10").Exento_UMA)
                        mCONCEPTOSEX("10").Cap1 += lHorasExtras
                        mCONCEPTOSEX("10").Total += SUB_(0)
                        mCONCEPTOSEX("EX10").Total += SUB_(1)
                        mCONCEPTOSEX("PGR1").Total += SUB_(2)
                    End If
                    'FES reales 
                    lHorasExtras = mHE.FestivoAnteriores
                    ' Festivo and rest-day amounts on this path come from the second helper call.
                    ' Only Total, the EX concept and PGR1 are accumulated; Exento and Gravado of
                    ' 17 and 18 are left as they were.
                    FEST_ = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, lHorasExtras, SUB_(1), nExentos, mCONCEPTOSEX("17").Exento_UMA)
                    lSueldoHora = FEST_(0)
                    lMontoAnterior = FEST_(1)
                    lHorasExtrasAnterior = FEST_(2)
                    FEST_ = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, lHorasExtras, lSueldoHora, nExentos, mCONCEPTOSEX("17").Exento_UMA)
                    mCONCEPTOSEX("17").Cap1 += lHorasExtras
                    mCONCEPTOSEX("17").Total += FEST_(0)
                    mCONCEPTOSEX("EX17").Total += FEST_(1)
                    mCONCEPTOSEX("PGR1").Total += FEST_(2)
                    'Dom Reales 
                    lHorasExtras = mHE.DescansoAnteriores
                    Total_Descanso_Anterior = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, lHorasExtras, SUB_(1) + FEST_(1), nExentos, mCONCEPTOSEX("18").Exento_UMA)
                    lSueldoHora = Total_Descanso_Anterior(0)
                    lMontoAnterior = Total_Descanso_Anterior(1)
                    lHorasExtrasAnterior = Total_Descanso_Anterior(2)
                    Total_Descanso_Anterior = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, lHorasExtras, lSueldoHora, nExentos, mCONCEPTOSEX("18").Exento_UMA)
                    mCONCEPTOSEX("18").Cap1 += lHorasExtras
                    mCONCEPTOSEX("18").Total += Total_Descanso_Anterior(0)
                    mCONCEPTOSEX("EX18").Total += Total_Descanso_Anterior(1)
                    mCONCEPTOSEX("PGR1").Total += Total_Descanso_Anterior(2)
                End If
                ' Adds the three overtime exemptions to EXEN. In ProcesarCalculoNomina,
                ' c_EXEN_EXENTOS_NOMINA_ runs later and overwrites EXEN with a fresh sum of
                ' concept Exento fields, so this running total does not reach the final result.
                mCONCEPTOSEX("EXEN").Total += mCONCEPTOSEX("EX10").Total
                mCONCEPTOSEX("EXEN").Total += mCONCEPTOSEX("EX17").Total
                mCONCEPTOSEX("EXEN").Total += mCONCEPTOSEX("EX18").Total
            Catch ex As Exception
                MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
            End Try
        End If
    End Function
    ''' <summary>
    ''' Triple-rate overtime: SueldoDiario / 8 * 3 * Horas. Example: SueldoDiario 400 and 10 hours
    ''' gives 50 * 3 * 10 = 1500, placed in slots 0 and 2 with slot 1 at 0, so it is fully taxable.
    ''' Zero or negative hours return an all-zero array. If an exception occurs, the function
    ''' returns Nothing, and the caller's indexing then fails inside the caller's own Try.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mconceptos As CLS_COLLECTION_CONCEPTOS, ByVal Horas As Double) As Double()
        Dim SUELDO_HORA, SUELDO_Dia_maximo_imss, TOTAL_PERCEPCION_PERIODO, TOTAL_DIAS_PERIODO As Double
        Dim SUB_(3) As Double
        Try
            With mTRABAJADOR
                TOTAL_PERCEPCION_PERIODO = mconceptos("01").Total + mconceptos("40").Total + mconceptos("41").Total
                If TOTAL_PERCEPCION_PERIODO > 0 And mconceptos("DVIG").Total > 0 Then
                    TOTAL_DIAS_PERIODO = TOTAL_PERCEPCION_PERIODO / mconceptos("DVIG").Total
                End If
                If Horas > 0 Then
                    SUB_(0) = .SueldoDiario / 8 * 3 * Horas
                    SUB_(2) = SUB_(0)
                    SUB_(2) = SUB_(0)
                End If
            End With
            SUB_HORAS_EXTRAS_TRIPLES_01_ = SUB_
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Double-rate overtime priced on the integrated daily rate (01 + 40 + 41) / DVIG, which is 0
    ''' when either part is not positive. Example: 5400 / 15 = 360 per day, so 9 hours gives 360 / 8
    ''' * 2 * 9 = 810. Non-positive hours return zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal Horas As Double, _
                                                ByVal MontoAnterior As Double, _
                                                ByVal nExentos As Integer, _
                                                ByVal ExentoUMA As Boolean) As Double()
        Dim Sal_Mini, SUELDO_HORA, SUELDO_Dia_maximo_imss, TOTAL_PERCEPCION_PERIODO, TOTAL_DIAS_PERIODO As Double
        Dim SUB_(3) As Double
        Try
            With mTRABAJADOR
                TOTAL_PERCEPCION_PERIODO = mCONCEPTOS("01").Total + mCONCEPTOS("40").Total + mCONCEPTOS("41").Total
                If TOTAL_PERCEPCION_PERIODO > 0 And mCONCEPTOS("DVIG").Total > 0 Then
                    TOTAL_DIAS_PERIODO = TOTAL_PERCEPCION_PERIODO / mCONCEPTOS("DVIG").Total
                Else
                    TOTAL_DIAS_PERIODO = 0
                End If
                If Horas > 0 Then
                    ' Exempt ceiling: the daily base (UMA_Diario when ExentoUMA is True, otherwise
                    ' SalarioMinimoDf) times 5 times nExentos. Example: base 100 with nExentos 2
                    ' gives 1000.
                    Sal_Mini = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * nExentos
                    SUB_(0) = TOTAL_DIAS_PERIODO / 8 * 2 * Horas
                    ' A SueldoDiario at or below SalarioMinimoDf makes the whole amount exempt,
                    ' leaving slot 2 at 0. This test always uses SalarioMinimoDf, even when
                    ' ExentoUMA selects UMA for the ceiling.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        SUB_(1) = SUB_(0)
                    Else
                        ' Otherwise, half the amount is exempt up to the ceiling. With a ceiling
                        ' of 1000: an amount of 810 splits into 405 exempt and 405 taxable, while
                        ' 3000 splits into 1000 exempt and 2000 taxable.
                        If SUB_(0) / 2 <= Sal_Mini Then
                            SUB_(1) = SUB_(0) / 2
                            SUB_(2) = SUB_(0) / 2
                        Else
                            SUB_(1) = Sal_Mini
                            SUB_(2) = SUB_(0) - Sal_Mini
                        End If
                    End If
                End If
            End With
            SUB_HORAS_EXTRAS_DOBLES_P_ = SUB_
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rest-day pay: SueldoDiario * 2 * Dias, plus 20% of that result. Exempt and taxable are split
    ''' by the same minimum-salary test and half-up-to-ceiling rule as the double-hour helper.
    ''' Non-positive Dias return zeros.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal Dias As Double, _
                              ByVal MontoAnterior As Double, _
                              ByVal nExentos As Double, _
                              ByVal ExentoUMA As Boolean) As Double()
        Dim Sal_Mini, SUELDO_HORA, SUELDO_Dia_maximo_imss As Double
        Dim SUB_(3) As Double

        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    Sal_Mini = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * nExentos
                    SUB_(0) = .SueldoDiario * 2 * Dias
                    ' Example: SueldoDiario 300 for 1 day gives 600, and the surcharge makes it
                    ' 720. With a ceiling of 500, half (360) is exempt and 360 is taxable.
                    SUB_(0) += SUB_(0) * 0.2
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        SUB_(1) = SUB_(0)
                    Else
                        If SUB_(0) / 2 <= Sal_Mini Then
                            SUB_(1) = SUB_(0) / 2
                            SUB_(2) = SUB_(0) / 2
                        Else
                            SUB_(1) = Sal_Mini
                            SUB_(2) = SUB_(0) - Sal_Mini
                        End If
                    End If
                End If
            End With
            SUB_DESCANSO_ = SUB_
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Holiday pay: the integrated daily rate (01 + 40 + 41) / DVIG times 2 times Dias. The exempt
    ''' ceiling here scales with the day count, not with the caller's nExentos.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mconceptos As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal Dias As Double, _
                                    ByVal MontoAnterior As Double, _
                                    ByVal nExentos As Double, _
                                    ByVal ExentoUMA As Boolean) As Double()

        Dim Sal_Mini, TOTAL_PERCEPCION_PERIODO, TOTAL_DIAS_PERIODO, niparte As Double
        Dim SUB_(3) As Double
        Try
            TOTAL_PERCEPCION_PERIODO = mconceptos("01").Total + mconceptos("40").Total + mconceptos("41").Total
            If TOTAL_PERCEPCION_PERIODO > 0 And mconceptos("DVIG").Total > 0 Then
                TOTAL_DIAS_PERIODO = TOTAL_PERCEPCION_PERIODO / mconceptos("DVIG").Total
            Else
                TOTAL_DIAS_PERIODO = 0
            End If
            With mTRABAJADOR
                If Dias > 0 Then
                    Sal_Mini = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Rounds Dias up to a whole number: 1.5 becomes 2, and 2 stays 2. With base
                    ' 100, 1.5 days gives a ceiling of 100 * 5 * 2 = 1000.
                    nExentos = IIf(Dias - Decimal.Truncate(CDec(Dias)) > 0, Decimal.Truncate(CDec(Dias)) + 1, Decimal.Truncate(CDec(Dias)))
                    ' UMAXDIASXEXENTOS 
                    Sal_Mini = Sal_Mini * 5 * nExentos
                    SUB_(0) = TOTAL_DIAS_PERIODO * 2 * Dias
                    ' Unlike the other helpers, the full-exemption test compares the integrated
                    ' daily rate, not SueldoDiario, with SalarioMinimoDf. Example: an integrated
                    ' rate of 360 for 1.5 days gives 1080, so 540 is exempt and 540 taxable under
                    ' a ceiling of 1000.
                    If TOTAL_DIAS_PERIODO <= gPARAMS02.SalarioMinimoDf Then
                        SUB_(1) = SUB_(0)
                    Else
                        If SUB_(0) / 2 <= Sal_Mini Then
                            SUB_(1) = SUB_(0) / 2
                            SUB_(2) = SUB_(0) / 2
                        Else
                            SUB_(1) = Sal_Mini
                            SUB_(2) = SUB_(0) - Sal_Mini
                        End If
                    End If
                End If
            End With
            SUB_FESTIVO_ = SUB_
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Bonus "13" is only set from capture: Cap1 is days times SueldoDiario, and Cap2 and Cap3 are
    ''' amounts. Without capture, Total keeps whatever it held, but Exento is still reset to 0 and
    ''' Gravado recomputed, so any prior value becomes fully taxable.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS("13")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Retroactive pay "14". Captured Cap1 is days times the integrated daily rate (01 + 40 + 41) /
    ''' DVIG, which falls to 0 when either the sum or DVIG is not positive. Example: 5400 / 15 =
    ''' 360, so 2 days gives 720. Cap2 and Cap3 are amounts. Without capture, Total is kept and made
    ''' fully taxable.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS("14")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        Dim lSueldoDiarioIntegrado, lPercepcionPeriodo As Double
                        lPercepcionPeriodo = mCONCEPTOS("01").Total + mCONCEPTOS("40").Total + mCONCEPTOS("41").Total
                        If lPercepcionPeriodo > 0 And mCONCEPTOS("DVIG").Total > 0 Then
                            lSueldoDiarioIntegrado = (lPercepcionPeriodo) / mCONCEPTOS("DVIG").Total
                        Else
                            lSueldoDiarioIntegrado = 0
                        End If
                        .Total = .Cap1 * lSueldoDiarioIntegrado
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_ : " & ex.Message)
        End Try
    End Function
    '19=============================
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Sunday premium "19": days times integrated daily rate times gPARAMS02.PrimaDominical,
        ' with an exempt ceiling of one daily base per day. The base is UMA_Diario when AplicaUma
        ' is "SI", otherwise SalarioMinimoDf.
        Dim lExentoUMA As Double
        Try
            With mCONCEPTOS("19")
                lExentoUMA = IIf(mCONCEPTOS("19").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                If .Capturado Then
                    Dim lSueldoDiarioIntegrado, lPercepcionPeriodo As Double
                    lSueldoDiarioIntegrado = 0
                    ' Cap2 is checked before Cap1 here, the reverse of most methods. When captured
                    ' with both zero, Total, Exento and Gravado stay as they were, yet EX19 is
                    ' still overwritten from Exento.
                    If .Cap2 <> 0 Then
                        lPercepcionPeriodo = mCONCEPTOS("01").Total + mCONCEPTOS("40").Total + mCONCEPTOS("41").Total
                        If lPercepcionPeriodo > 0 And mCONCEPTOS("DVIG").Total > 0 Then
                            lSueldoDiarioIntegrado = (lPercepcionPeriodo) / mCONCEPTOS("DVIG").Total
                        Else
                            lSueldoDiarioIntegrado = 0
                        End If
                        .Total = .Cap2 * lSueldoDiarioIntegrado * gPARAMS02.PrimaDominical
                        ' Example: 2 days at an integrated 360 with a premium factor of 0.25 gives
                        ' 180. With base 100, the ceiling is 200, so all 180 is exempt and Gravado
                        ' is 0.
                        If .Total > lExentoUMA * .Cap2 Then
                            .Exento = lExentoUMA * .Cap2
                            .Gravado = .Total - .Exento
                        Else
                            .Exento = .Total
                            .Gravado = .Total - .Exento
                        End If
                    ElseIf .Cap1 <> 0 Then
                        lPercepcionPeriodo = mCONCEPTOS("01").Total + mCONCEPTOS("40").Total + mCONCEPTOS("41").Total
                        If lPercepcionPeriodo > 0 And mCONCEPTOS("DVIG").Total > 0 Then
                            lSueldoDiarioIntegrado = (lPercepcionPeriodo) / mCONCEPTOS("DVIG").Total
                        Else
                            lSueldoDiarioIntegrado = 0
                        End If
                        .Total = .Cap1 * lSueldoDiarioIntegrado * gPARAMS02.PrimaDominical
                        If .Total > lExentoUMA * .Cap1 Then
                            .Exento = lExentoUMA * .Cap1
                            .Gravado = .Total - .Exento
                        Else
                            .Exento = .Total
                            .Gravado = .Total - .Exento
                        End If
                    End If
                Else
                    ' Without capture, the day count is still read from Cap2, so Cap2 must be
                    ' filled even when Capturado is off; if it is 0, the premium is 0.
                    Dim lSueldoDiarioIntegrado, lPercepcionPeriodo As Double
                    lPercepcionPeriodo = mCONCEPTOS("01").Total + mCONCEPTOS("40").Total + mCONCEPTOS("41").Total
                    If lPercepcionPeriodo > 0 And mCONCEPTOS("DVIG").Total > 0 Then
                        lSueldoDiarioIntegrado = (lPercepcionPeriodo) / mCONCEPTOS("DVIG").Total
                    Else
                        lSueldoDiarioIntegrado = 0
                    End If
                    .Total = .Cap2 * lSueldoDiarioIntegrado * gPARAMS02.PrimaDominical
                    If .Total > lExentoUMA * .Cap2 Then
                        .Exento = lExentoUMA * .Cap2
                        .Gravado = .Total - .Exento
                    Else
                        .Exento = .Total
                        .Gravado = .Total - .Exento
                    End If
                End If
                ' EX19 mirrors the exempt part so that code reading EX concepts sees it.
                mCONCEPTOS("EX19").Total = .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_ : " & ex.Message)
        End Try

    End Function
    '20=============================
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Vacation pay "20": days times the integrated daily rate (01 + 40 + 41) / DVIG. Captured
        ' Cap2 and Cap3 are amounts; all zero gives 0.
        Try
            With mCONCEPTOS("20")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' A captured day count overwrites DIAS. Later steps that read DIAS — the
                        ' Cap3 path of prima vacacional, despensa days, c_49 and the provisions —
                        ' then use the captured days.
                        mCONCEPTOS("DIAS").Total = .Cap1
                        Dim lSueldoDiarioIntegrado, lPercepcionPeriodo As Double
                        lPercepcionPeriodo = mCONCEPTOS("01").Total + mCONCEPTOS("40").Total + mCONCEPTOS("41").Total
                        If lPercepcionPeriodo > 0 And mCONCEPTOS("DVIG").Total > 0 Then
                            lSueldoDiarioIntegrado = (lPercepcionPeriodo) / mCONCEPTOS("DVIG").Total
                        Else
                            lSueldoDiarioIntegrado = 0
                        End If
                        .Total = .Cap1 * lSueldoDiarioIntegrado
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without capture, DIAS comes from c_DIAS_DIAS_VACACIONES_. When it is 0,
                    ' Total keeps its prior value, and Exento/Gravado below make it fully taxable.
                    If mCONCEPTOS("DIAS").Total > 0 Then
                        Dim lSueldoDiarioIntegrado, lPercepcionPeriodo As Double
                        lPercepcionPeriodo = mCONCEPTOS("01").Total + mCONCEPTOS("40").Total + mCONCEPTOS("41").Total
                        If lPercepcionPeriodo > 0 And mCONCEPTOS("DVIG").Total > 0 Then
                            lSueldoDiarioIntegrado = (lPercepcionPeriodo) / mCONCEPTOS("DVIG").Total
                        Else
                            lSueldoDiarioIntegrado = 0
                        End If
                        .Total = mCONCEPTOS("DIAS").Total * lSueldoDiarioIntegrado
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_ : " & ex.Message)
        End Try
    End Function
    '21=============================
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mCONCEPTOsANUALES As CLS_COLLECTION_CONCEPTOS)
        '21	Prima Vacacional GRAVADO Mayor a 15 UMAS prima vacacional 
        '22	BONO de eficiencia 100% Total
        '23	BONO de cumplimiento Total 
        '24	BONO PRECIO DE EXITOTotal
        '30	Aguinaldo se exenta hasta 30 UMAS 
        Dim lMontoAnual, lTopeExentoAnual, lExentoAnterior, lExentoHoy As Double
        ' Vacation premium "21" with a yearly exempt allowance of 15 daily bases. The base is
        ' UMA_Diario when Exento_UMA is True, otherwise SalarioMinimoDf. Example: base 100 gives
        ' 1500 per year. Captured Cap1 is days times the integrated daily rate, Cap2 is an amount,
        ' and Cap3 is a rate applied to DIAS times the integrated daily rate.
        Dim lConceptoExentoAnual As CLS_CONCEPTO
        Dim lSueldoDiarioIntegrado, lPercepcionPeriodo As Double
        Try
            With mCONCEPTOS("21")
                lTopeExentoAnual = IIf(.Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        lPercepcionPeriodo = mCONCEPTOS("01").Total + mCONCEPTOS("40").Total + mCONCEPTOS("41").Total
                        If lPercepcionPeriodo > 0 And mCONCEPTOS("DVIG").Total > 0 Then
                            lSueldoDiarioIntegrado = lPercepcionPeriodo / mCONCEPTOS("DVIG").Total
                        Else
                            lSueldoDiarioIntegrado = 0
                        End If
                        .Total = .Cap1 * lSueldoDiarioIntegrado * 1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        Dim lPrestacion As Double
                        lPrestacion = .Cap3
                        lPercepcionPeriodo = mCONCEPTOS("01").Total + mCONCEPTOS("40").Total + mCONCEPTOS("41").Total
                        If lPercepcionPeriodo > 0 And mCONCEPTOS("DVIG").Total > 0 Then
                            lSueldoDiarioIntegrado = lPercepcionPeriodo / mCONCEPTOS("DVIG").Total
                        Else
                            lSueldoDiarioIntegrado = 0
                        End If
                        ' Example: DIAS 10, an integrated daily rate of 360 and Cap3 of 0.25 gives
                        ' 900.
                        .Total = mCONCEPTOS("DIAS").Total * lSueldoDiarioIntegrado * lPrestacion
                    Else
                        .Total = 0
                    End If
                Else
                    lPercepcionPeriodo = mCONCEPTOS("01").Total + mCONCEPTOS("40").Total + mCONCEPTOS("41").Total
                    If lPercepcionPeriodo > 0 And mCONCEPTOS("DVIG").Total > 0 Then
                        lSueldoDiarioIntegrado = lPercepcionPeriodo / mCONCEPTOS("DVIG").Total
                    Else
                        lSueldoDiarioIntegrado = 0
                    End If
                    ' Without capture, the premium is vacation pay "20" times the worker's
                    ' PrestacionPrimaVacacional, so p_20_VACACIONES_ must run first. The
                    ' integrated rate computed just above is not used on this path.
                    .Total = mCONCEPTOS("20").Total * mTRABAJADOR.PrestacionPrimaVacacional
                End If
                .Exento = 0
                ' A zero or negative Total skips the split and leaves Gravado with its prior
                ' value. Exento has already been set to 0.
                If .Total > 0 Then
                    If Not mCONCEPTOsANUALES Is Nothing Then
                        lConceptoExentoAnual = mCONCEPTOsANUALES("EX21")
                        ' In the first period of the year, the whole allowance is available and
                        ' the annual EX21 accumulation is ignored.
                        If mPERIODO.IsAnioInicio Then
                            lExentoHoy = lTopeExentoAnual
                        Else
                            ' The allowance and the accumulated exemption are compared by their
                            ' text forms. Equal text means nothing remains; otherwise their
                            ' difference is used, and it is clamped at zero on the next step.
                            If lTopeExentoAnual.ToString() = lConceptoExentoAnual.AcumuladoAnual.ToString() Then
                                lExentoHoy = 0
                            Else
                                lExentoHoy = lTopeExentoAnual - lConceptoExentoAnual.AcumuladoAnual
                            End If
                        End If
                        lExentoHoy = IIf(lExentoHoy > 0, lExentoHoy, 0)
                        ' Example: an allowance of 1500 with 1200 already exempt leaves 300. A
                        ' Total of 800 gives 300 exempt and 500 taxable, while a Total of 200 is
                        ' fully exempt.
                        If lExentoHoy > .Total Then
                            .Exento = .Total
                            .Gravado = .Total - .Exento
                        ElseIf lExentoHoy > 0 Then
                            .Exento = lExentoHoy
                            .Gravado = .Total - .Exento
                        Else
                            .Exento = 0
                            .Gravado = .Total - .Exento
                        End If
                    Else
                        ' When no annual collection is supplied, the 15-base allowance applies to
                        ' this payment alone, without subtracting earlier exemptions.
                        If .Total > lTopeExentoAnual Then
                            .Exento = lTopeExentoAnual
                            .Gravado = .Total - .Exento
                        Else
                            .Exento = .Total
                            .Gravado = .Total - .Exento
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ : " & ex.Message)
        End Try
    End Function
    '22=============================
    Public Function p_22_BONoEFICIENCIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Efficiency bonus "22" is only set by capture, and the first nonzero of Cap1, Cap2 and
        ' Cap3 is taken as the amount. Without capture, Total is kept. Either way it is fully
        ' taxable. p_30_AGUINALDO_ and p_45_VALES_DESPENSA_ read this value.
        Try
            With mCONCEPTOS("22")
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
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_BONoEFICIENCIA_ : " & ex.Message)
        End Try
    End Function
    '23=============================
    Public Function p_23_BONoCUMPLIMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same capture-only, fully taxable pattern for bonus "23", which aguinaldo and despensa
        ' also read.
        Try
            With mCONCEPTOS("23")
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
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_BONoCUMPLIMIENTO_ : " & ex.Message)
        End Try
    End Function
    '24=============================
    Public Function p_24_BONoEXITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same capture-only, fully taxable pattern for bonus "24", which aguinaldo and despensa
        ' also read.
        Try
            With mCONCEPTOS("24")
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
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_BONoEXITO_ : " & ex.Message)
        End Try
    End Function
    '25=============================
    Public Function p_25_BENEFICIo2009_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept "25": captured Cap1 is a percentage of base salary 01. Example: Cap1 10 with 01
        ' = 4500 gives 450. Cap2 and Cap3 are amounts. It must run after p_01_SUELDO_, and without
        ' capture Total is kept and made fully taxable.
        Try
            With mCONCEPTOS("25")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 / 100 * mCONCEPTOS("01").Total
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_25_BENEFICIo2009_ : " & ex.Message)
        End Try
    End Function
    '30=============================
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Aguinaldo "30" priced on a yearly daily rate, with an exempt ceiling of 30 daily bases
        ' less what was already exempted this year. Overridable, so a derived formula class can
        ' replace it.
        Dim SUELDO_DIARIO As Double
        Dim TOPE_EXENTO_AGUINALDO As Double
        Try
            With mCONCEPTOS("30")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' The yearly daily rate is the annual sums of 01, 40, 41, 22, 23 and 24
                        ' divided by annual DVIG. Example: 108000 over 300 days gives 360, so Cap1
                        ' 15 yields 5400. When annual DVIG is 0, the rate stays 0 and so does
                        ' Total.
                        SUELDO_DIARIO = mANUALES("DVIG").AcumuladoAnual
                        If SUELDO_DIARIO <> 0 Then
                            SUELDO_DIARIO = (mANUALES("01").AcumuladoAnual + _
                                mANUALES("40").AcumuladoAnual + mANUALES("41").AcumuladoAnual + _
                                mANUALES("22").AcumuladoAnual + _
                                mANUALES("23").AcumuladoAnual + _
                                mANUALES("24").AcumuladoAnual) / _
                                mANUALES("DVIG").AcumuladoAnual
                        End If
                        ' The rate is written into Cap3. Because Cap1 is tested first, Cap3 is
                        ' treated as an amount only if Cap1 later becomes zero.
                        .Cap3 = SUELDO_DIARIO
                        .Total = .Cap1 * SUELDO_DIARIO
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                ElseIf mPERIODO.IsAguinaldo Then
                    SUELDO_DIARIO = mANUALES("DVIG").AcumuladoAnual
                    If SUELDO_DIARIO <> 0 Then
                        SUELDO_DIARIO = (mANUALES("01").AcumuladoAnual + _
                            mANUALES("40").AcumuladoAnual + mANUALES("41").AcumuladoAnual + _
                            mANUALES("22").AcumuladoAnual + _
                            mANUALES("23").AcumuladoAnual + _
                            mANUALES("24").AcumuladoAnual) / _
                            mANUALES("DVIG").AcumuladoAnual
                    End If
                    .Cap3 = SUELDO_DIARIO
                    .Total = .Cap1 * SUELDO_DIARIO
                End If
                ' The base is UMA_Diario when Exento_UMA is True, otherwise SalarioMinimoDf.
                ' Example: base 100 gives 3000; with 1000 already exempt this year, 2000 remains.
                ' A Total of 5000 then splits into 2000 exempt and 3000 taxable. A negative
                ' remainder is clamped to 0.
                TOPE_EXENTO_AGUINALDO = IIf(mCONCEPTOS("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                TOPE_EXENTO_AGUINALDO = TOPE_EXENTO_AGUINALDO - mANUALES("EX30").AcumuladoAnual
                TOPE_EXENTO_AGUINALDO = IIf(TOPE_EXENTO_AGUINALDO < 0, 0, TOPE_EXENTO_AGUINALDO)
                If .Total > TOPE_EXENTO_AGUINALDO Then
                    .Exento = TOPE_EXENTO_AGUINALDO
                    .Gravado = .Total - .Exento
                Else
                    .Exento = .Total
                    .Gravado = .Total - .Exento
                End If
                ' EX30 is set, but PGR2 is added to, so each call adds this taxable part again.
                ' d_51B_REGLAMENTO_86_ later reads 30 and EX30.
                mCONCEPTOS("EX30").Total = .Exento
                mCONCEPTOS("PGR2").Total += .Gravado
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try

    End Function
    '31=============================
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Profit sharing "31": the amount comes from capture, and Total is kept when nothing is
        ' captured. The exempt ceiling is 15 daily bases for this payment only, with no annual
        ' subtraction.
        Dim TOPE_EXENTO_AGUINALDO As Double
        Try
            With mCONCEPTOS
                If .Item("31").Capturado Then
                    If .Item("31").Cap1 <> 0 Then
                        .Item("31").Total = .Item("31").Cap1
                    ElseIf .Item("31").Cap2 <> 0 Then
                        .Item("31").Total = .Item("31").Cap2
                    ElseIf .Item("31").Cap3 <> 0 Then
                        .Item("31").Total = .Item("31").Cap3
                    Else
                        .Item("31").Total = 0
                    End If
                End If
                TOPE_EXENTO_AGUINALDO = IIf(.Item("31").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                If .Item("31").Total > TOPE_EXENTO_AGUINALDO Then
                    .Item("EX31").Total = TOPE_EXENTO_AGUINALDO
                    ' Example: Total 2000 with base 100 gives a ceiling of 1500, so EX31 is 1500
                    ' and PGR3 grows by 500. PGR3 is added to, and d_51C_REGLAMENTO_79_ prices its
                    ' tax from it.
                    .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = TOPE_EXENTO_AGUINALDO
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
    '31A=============================
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept "31A" takes the first nonzero Cap field without checking Capturado. If all are
        ' zero, Total is kept. The whole Total is added to PGR1 and is fully taxable, so each call
        ' adds it to PGR1 again.
        Try
            With mCONCEPTOS
                If .Item("31A").Cap1 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap1
                ElseIf .Item("31A").Cap2 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap2
                ElseIf .Item("31A").Cap3 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap3
                End If
                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function
    '31B=============================
    Public Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same pattern as 31A for "31B": the first nonzero Cap field, no Capturado check, the full
        ' Total added to PGR1, and fully taxable.
        Try
            With mCONCEPTOS
                If .Item("31B").Cap1 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap1
                ElseIf .Item("31B").Cap2 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap2
                ElseIf .Item("31B").Cap3 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap3
                End If
                .Item("PGR1").Total += .Item("31B").Total
                .Item("31B").Exento = 0
                .Item("31B").Gravado = .Item("31B").Total - .Item("31B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31B_GARANTIA_PTU_() : " & ex.Message)
        End Try
    End Function

    '32B=============================
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' When captured, "32B" takes Cap1 as its amount. Exento and Gravado are not touched here.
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
    '40=============================
    Public Function p_40_PREMIO_PUNTUALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Punctuality bonus "40". Without capture, it is base salary 01 times a rate:
        ' PremioPuntualidadCp when TipoTrabajador, trimmed, starts with "C", otherwise
        ' PremioPuntualidadSp. Example: 01 = 4500 at 0.1 gives 450. It must follow p_01_SUELDO_,
        ' and it feeds the integrated daily rate used by many later concepts.
        Try
            With mCONCEPTOS("40")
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
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then
                        .Total = mCONCEPTOS("01").Total * gPARAMS02.PremioPuntualidadCp
                    Else
                        .Total = mCONCEPTOS("01").Total * gPARAMS02.PremioPuntualidadSp
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PREMIO_PUNTUALIDAD_ : " & ex.Message)
        End Try
    End Function
    '41=============================
    Public Function p_41_PREMIO_ASISTENCIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Attendance bonus "41": the same scheme as 40, using PremioAsistenciaCp or
        ' PremioAsistenciaSp by the first letter of TipoTrabajador. It also feeds the integrated
        ' daily rate.
        Try
            With mCONCEPTOS("41")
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
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then
                        .Total = mCONCEPTOS("01").Total * gPARAMS02.PremioAsistenciaCp
                    Else
                        .Total = mCONCEPTOS("01").Total * gPARAMS02.PremioAsistenciaSp
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PREMIO_ASISTENCIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings fund "42", fully exempt, capped when computed. The cap reduces to daily base * 1.3 *
    ''' DVIG, because the 30.4166 factor cancels. Example: base 100 and DVIG 15 give 1950. The base
    ''' is UMA_Diario when AplicaUma is "SI".
    ''' </summary>
    Public Function p_42_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TOPE_EXENTO_FONDO_AHORRO As Double
        Dim lMontoDescontar As Double
        Try
            With mCONCEPTOS("42")
                TOPE_EXENTO_FONDO_AHORRO = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30.4166 * 10 * 0.13
                TOPE_EXENTO_FONDO_AHORRO = TOPE_EXENTO_FONDO_AHORRO / 30.4166 * mCONCEPTOS("DVIG").Total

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
                    ' The rate is FondoAhorroCp for types starting with "C", otherwise
                    ' FondoAhorroSp. A worker Referencia whose leading numeric part is nonzero
                    ' replaces that rate: Val("0.08") yields 0.08, and text with no leading number
                    ' yields 0, which keeps the parameter rate.
                    lMontoDescontar = IIf(Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C", gPARAMS02.FondoAhorroCp, gPARAMS02.FondoAhorroSp)
                    .Total = mCONCEPTOS("01").Total * lMontoDescontar
                    If Val(mTRABAJADOR.Referencia) <> 0 Then
                        .Total = mCONCEPTOS("01").Total * Val(mTRABAJADOR.Referencia)
                    End If
                    ' Only the computed amount is capped. A captured amount is taken as entered,
                    ' even above the cap.
                    If .Total > TOPE_EXENTO_FONDO_AHORRO Then
                        .Total = TOPE_EXENTO_FONDO_AHORRO
                    End If
                End If
                ' The whole amount is exempt and mirrored into EX42. d_54_FONDO_AHORRO_ and
                ' d_54A_FONDO_AHORRO_ copy 42.Total.
                .Exento = .Total
                .Gravado = .Total - .Exento
                mCONCEPTOS("EX42").Total = .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    '44 DEVOLUCION FONDO AHORRO TRABAJADOR
    '43 DEVOLUCION FONDO AHORRO EMPRESA
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Savings-fund return "44". With captures the concept of the current period when the block
        ' starts, so after the parameter is pointed at mANUALES, the dot members still write the
        ' period concept while mCONCEPTOS(...) reads the annual collection. The caller's variable
        ' is unchanged because the parameter is ByVal. Without capture, Total is the annual
        ' accumulation of 54. Exento and Gravado are both 0.
        Try
            With mCONCEPTOS("44")
                mCONCEPTOS = mANUALES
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
                    .Total = mCONCEPTOS("54").AcumuladoAnual
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same as 44 for "44A": with capture, the first nonzero Cap field; otherwise the annual
    ''' accumulation of 54A, read through the reassigned annual collection. Exento and Gravado are
    ''' 0.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("44A")
                mCONCEPTOS = mANUALES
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
                    .Total = mCONCEPTOS("54A").AcumuladoAnual
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Remaining worker-side fund: the annual accumulation of 54 minus what 44B has already paid
    ''' this year. Example: 6000 contributed and 2000 already returned gives 4000. Both figures come
    ''' from the annual collection through the reassignment above. ProcesarCalculoFondoAhorro calls
    ''' this.
    ''' </summary>
    Public Function p_44B_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("44B")
                mCONCEPTOS = mANUALES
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
                    .Total = mCONCEPTOS("54").AcumuladoAnual - mCONCEPTOS("44B").AcumuladoAnual
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44B_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Company-side counterpart of 44B: the annual 54A minus the annual 44C, with Exento and
    ''' Gravado 0. ProcesarCalculoFondoAhorro calls it right after 44B.
    ''' </summary>
    Public Function p_44C_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("44C")
                mCONCEPTOS = mANUALES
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
                    .Total = mCONCEPTOS("54A").AcumuladoAnual - mCONCEPTOS("44C").AcumuladoAnual
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    '45=============================
    Public Function p_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Food vouchers "45": the amount is capped per day, rounded to whole units, then split
        ' against an exempt ceiling of one daily base per day. Days are DVIG plus DIAS.
        Dim TOPE_EXENTO_DESPENSA_ As Double
        Dim lDiasDespensa, lBaseTotal, lDespensaExenta As Double
        Dim lDiasDespensaAnual, lDespensaGravada As Double
        Try
            With mCONCEPTOS("45")
                lDiasDespensa = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DIAS").Total
                Dim lValeExento As Double
                lValeExento = IIf(mCONCEPTOS("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                'calcula exento
                TOPE_EXENTO_DESPENSA_ = 18.066666666666666 * lDiasDespensa
                'calcula gravado sobre total de percepciones 
                lBaseTotal = mCONCEPTOS("01").Total + mCONCEPTOS("40").Total + mCONCEPTOS("41").Total + mCONCEPTOS("22").Total + mCONCEPTOS("23").Total + mCONCEPTOS("24").Total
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
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then
                        .Total = lBaseTotal * gPARAMS02.ValesDespensaCp
                    Else
                        .Total = lBaseTotal * gPARAMS02.ValesDespensaSp
                    End If
                End If
                ' tope vale maximo por todos los dias trabajados 
                If .Total > TOPE_EXENTO_DESPENSA_ Then
                    .Total = TOPE_EXENTO_DESPENSA_
                End If
                ' A fractional part above 0.5 rounds up; 0.5 or less is dropped. Example: 273.6
                ' becomes 274 and 273.5 becomes 273.
                If (.Total - Decimal.Truncate(CDec(.Total))) > 0.5 Then
                    .Total = Decimal.Truncate(CDec(.Total)) + 1
                Else
                    .Total = Decimal.Truncate(CDec(.Total))
                End If
                ' The exempt ceiling is then recomputed as daily base times days. The base is
                ' UMA_Diario when AplicaUma is "SI". Example: base 100 over 15 days gives 1500, so
                ' all 271 is exempt.
                TOPE_EXENTO_DESPENSA_ = lValeExento * lDiasDespensa
                If .Total > TOPE_EXENTO_DESPENSA_ Then
                    .Exento = TOPE_EXENTO_DESPENSA_
                    .Gravado = .Total - .Exento
                Else
                    .Exento = .Total
                    .Gravado = .Total - .Exento
                End If
                ' The exempt part is written to EX49. c_49_PREVISION_SOCIAL_ later overwrites EX49
                ' with its own figure.
                mCONCEPTOS("EX49").Total = .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    '=============================
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' When captured, the adjustment "890Z" takes Cap1 as its amount. d_51B_REGLAMENTO_86_
        ' checks this concept's capture to decide whether to drop its aguinaldo adjustment, and
        ' d_51D_AjusteAnualIspt writes its Total directly.
        Try
            With mCONCEPTOS
                If .Item("890Z").Capturado Then
                    .Item("890Z").Total = .Item("890Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function
    '=============================
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Deduction counterpart of 890Z: when captured, "590Z" takes Cap1 as its amount. It is
        ' checked by d_51B_REGLAMENTO_86_ and filled by d_51D_AjusteAnualIspt for positive
        ' adjustments.
        Try
            With mCONCEPTOS
                If .Item("590Z").Capturado Then
                    .Item("590Z").Total = .Item("590Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    '51X=============================
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Extra tax on profit sharing when concept 31 has Reglamento 86. It prices the tax on a
        ' monthly slice of the taxable PTU through CLS_IMPUESTOS, turns that into a rate, and
        ' applies the rate to the whole taxable PTU. The result is added to 51.
        Dim mIMPUESTOS1 As New CLS_IMPUESTOS
        Dim mIMPUESTOS2 As New CLS_IMPUESTOS
        Dim mIMPUESTOS3 As New CLS_IMPUESTOS
        Dim SueldoMensual, SueldoDiario, ISPT, TOTAL_DIAS_PERIODO As Double
        Dim AcumuladoPTU, TasaPTU, AreglamentoMensual As Double
        Dim SumaComplemento As Double
        Dim DiasEnMes As Integer
        Try
            With mCONCEPTOS
                ' The monthly salary uses the real length of the month of FechaInicial. Example:
                ' SueldoDiario 300 in a 30-day month gives 9000, while a 28-day February gives
                ' 8400.
                DiasEnMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                SueldoMensual = mTRABAJADOR.SueldoDiario * DiasEnMes
                mIMPUESTOS1.CalculoReglamento113SinSubsEmp_(SueldoMensual)
                If .Item("31").Reglamento = 86 Then
                    AcumuladoPTU = .Item("31").Total - .Item("EX31").Total
                    ' The monthly slice is the taxable PTU / 365 * 30.4. Example: 3650 taxable
                    ' gives 304.
                    SumaComplemento = AcumuladoPTU / 365 * 30.4
                    TOTAL_DIAS_PERIODO = SueldoMensual + SumaComplemento
                    mIMPUESTOS2.CalculoReglamento113SinSubsEmp_(TOTAL_DIAS_PERIODO)
                    ' The marginal tax is the tax on salary plus slice minus the tax on salary
                    ' alone. Dividing it by the slice gives the rate charged on the full taxable
                    ' PTU. A zero slice skips the division and adds nothing.
                    ISPT = mIMPUESTOS2.ISPT - mIMPUESTOS1.ISPT
                    If SumaComplemento <> 0 Then
                        TasaPTU = ISPT / SumaComplemento
                        AreglamentoMensual = AcumuladoPTU * TasaPTU
                    Else
                        AreglamentoMensual = 0
                    End If
                Else
                    AreglamentoMensual = 0
                End If
                ' This is added with +=, so in ProcesarCalculoPTU it stacks on the 51 value
                ' d_51_ISPT_ has just written.
                mCONCEPTOS("51").Total += AreglamentoMensual
            End With
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Delegates the whole tax computation to CalculaISRNominaSegunTabla. ProcesarCalculoNomina
    ''' uses this path whenever the period's Tabla_Ispt is not "99".
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Tax on concept 51 by annualising taxable income to gPARAMS02.DiasProyecta days, pricing it
    ''' in the tables, and scaling back to the days paid. The month's earlier withholdings are
    ''' subtracted when this is not the first period of the month.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mTRAB As CLS_TRABAJADORc
        Dim lLimiteInferior, lCuotaFija, lPorcentajeExcedente, lExcedente, lIsptMensual, lSubsidio, lCredito, lIspt As Double
        Dim lPercepcionPeriodo As Double
        Dim lTotalDias, lTotalDiasAcumulados As Double
        Dim mTablaDiario As CLS_TABLAS_IMPUESTOS
        Dim mTablas As CLS_TABLAS_IMPUESTOS
        Dim mTablaSubsidio As CLS_TABLAS_IMPUESTOS
        Try
            mTRAB = mTRABAJADOR
            With mCONCEPTOS
                Dim mANUALEs1 As CLS_COLLECTION_CONCEPTOS = mANUALES
                lIspt = 0
                Dim lDiasPromedioIspt As Double
                lDiasPromedioIspt = gPARAMS02.DiasProyecta
                ' Paid days are DVIG plus DPEND for this period. The month-to-date days come from
                ' the annual collection's AcumuladoMensual of the same keys.
                lTotalDias = .Item("DVIG").Total + .Item("DPEND").Total
                lTotalDiasAcumulados = mANUALEs1.Item("DVIG").AcumuladoMensual + mANUALEs1.Item("DPEND").AcumuladoMensual
                ' In the first period of the month, income is projected from this period alone.
                ' Example: PGR1 5400 over 15 days with DiasProyecta 30 gives 10800.
                If mPERIODO.IsMesInicio Then
                    If lTotalDias > 0 Then
                        lPercepcionPeriodo = (.Item("PGR1").Total / lTotalDias) * lDiasPromedioIspt
                    Else
                        lPercepcionPeriodo = 0
                    End If
                Else
                    ' Later in the month, this period's PGR1 is added to the month-to-date PGR1
                    ' and projected over all the month's days. Example: 5000 + 5400 over 30 days,
                    ' projected to 30, gives 10400. Zero total days gives 0.
                    lPercepcionPeriodo = .Item("PGR1").Total + mANUALEs1.Item("PGR1").AcumuladoMensual
                    If lTotalDias + lTotalDiasAcumulados <> 0 Then
                        lPercepcionPeriodo = lPercepcionPeriodo / (lTotalDias + lTotalDiasAcumulados)
                        lPercepcionPeriodo = lPercepcionPeriodo * lDiasPromedioIspt
                    Else
                        lPercepcionPeriodo = 0
                    End If
                End If
                ' A captured PGR1 replaces the computed taxable base and is projected over this
                ' period's days only, with no month-to-date accumulation.
                If .Item("PGR1").Cap1 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    lPercepcionPeriodo = (.Item("PGR1").Total / lTotalDias) * lDiasPromedioIspt
                ElseIf .Item("PGR1").Cap2 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap2
                    lPercepcionPeriodo = (.Item("PGR1").Total / lTotalDias) * lDiasPromedioIspt
                ElseIf .Item("PGR1").Cap3 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap3
                    lPercepcionPeriodo = (.Item("PGR1").Total / lTotalDias) * lDiasPromedioIspt
                End If
                ' Only the 113 table (bracket) and the 115 table (its CuotaFija as credit) feed
                ' the result.
                mTablaDiario = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(lPercepcionPeriodo)
                mTablas = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(lPercepcionPeriodo)
                mTablaSubsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(lPercepcionPeriodo)
                lLimiteInferior = mTablaDiario.LimiteInferior
                lCuotaFija = mTablaDiario.CuotaFija
                lPorcentajeExcedente = mTablaDiario.Excedente / 100
                ' Tax = (income - LimiteInferior) * Excedente% + CuotaFija. Example: 10800 in a
                ' bracket starting at 10000 with 20% and a fixed 800 gives 160 + 800 = 960.
                lExcedente = (lPercepcionPeriodo - lLimiteInferior) * lPorcentajeExcedente
                lIsptMensual = lExcedente + lCuotaFija
                ' The monthly tax is scaled back to days. Example: 960 / 30 * 15 gives 480 in the
                ' first period. Later periods scale it over all the month's days and subtract the
                ' IMP1 already withheld this month.
                If mPERIODO.IsMesInicio Then
                    .Item("IMP1").Total = (lIsptMensual / lDiasPromedioIspt) * lTotalDias
                Else
                    .Item("IMP1").Total = (lIsptMensual / lDiasPromedioIspt) * (lTotalDias + lTotalDiasAcumulados) - mANUALEs1.Item("IMP1").AcumuladoMensual
                End If
                ' The credit is prorated exactly like IMP1, including the month-to-date
                ' subtraction.
                lCredito = mTablaSubsidio.CuotaFija
                If mPERIODO.IsMesInicio Then
                    .Item("CRED").Total = (lCredito / lDiasPromedioIspt) * lTotalDias
                Else
                    .Item("CRED").Total = (lCredito / lDiasPromedioIspt) * (lTotalDias + lTotalDiasAcumulados) - mANUALEs1.Item("CRED").AcumuladoMensual
                End If
                ' Net = IMP1 - (SUBS + CRED). SUBS is read as already set, not computed here. A
                ' positive net goes to 51 with 51A = 0; otherwise 51 is 0 and 51A holds the
                ' negative value, keeping its sign.
                lIspt = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)
                If lIspt > 0 Then
                    .Item("51").Total = lIspt
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    .Item("51A").Total = lIspt
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRAB.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Tax on concept 51 by projecting this period's taxable income over the periods left in the
    ''' month, pricing the monthly total, subtracting what has already been withheld, and spreading
    ''' the remainder evenly over those periods.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim mTRAB As CLS_TRABAJADORc
        Dim lLimiteInferior, lCuotaFija, lPorcentajeExcedente, lExcedente, lIsptMensual, lSubsidio, lCredito, lIspt As Double
        Dim lPercepcionPeriodo As Double
        Dim lTotalDias, lTotalDiasAcumulados As Double
        Dim mTablaDiario As CLS_TABLAS_IMPUESTOS
        Dim mTablas As CLS_TABLAS_IMPUESTOS
        Dim mTablaSubsidio As CLS_TABLAS_IMPUESTOS
        Dim lDiasPeriodos As Integer
        Try
            mTRAB = mTRABAJADOR
            With mCONCEPTOS
                Dim mANUALEs1 As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mPeriodo1 As CLS_PERIODO = mPERIODO
                ' Periods left, counting this one, with a minimum of 1. Example: SecuenciasMes 2
                ' and SecuenciaActual 1 gives 2; a sequence past the month's end gives 1.
                lDiasPeriodos = mPeriodo1.SecuenciasMes - mPeriodo1.SecuenciaActual + 1
                lDiasPeriodos = IIf(lDiasPeriodos <= 0, 1, lDiasPeriodos)
                ' A captured PGR1 is taken as the monthly income itself and is not multiplied by
                ' the periods left.
                If .Item("PGR1").Capturado Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    lPercepcionPeriodo = .Item("PGR1").Total
                Else
                    ' Example: PGR1 5400 with 2 periods left and nothing earlier this month
                    ' projects 10800.
                    lPercepcionPeriodo = (.Item("PGR1").Total * (lDiasPeriodos)) + mANUALEs1.Item("PGR1").AcumuladoMensual
                End If
                ' A zero or negative PGR1 zeroes IMP1, CRED and SUBS, so 51 and 51A below are left
                ' untouched.
                If .Item("PGR1").Total > 0 Then
                    mTablaDiario = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(lPercepcionPeriodo)
                    mTablas = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(lPercepcionPeriodo)
                    mTablaSubsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(lPercepcionPeriodo)
                    ' A captured IMP1 skips the table, but it is still divided by the periods left
                    ' a few lines below. Example: Cap1 500 with 2 periods left gives 250.
                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    Else
                        lLimiteInferior = mTablaDiario.LimiteInferior
                        lCuotaFija = mTablaDiario.CuotaFija
                        lPorcentajeExcedente = mTablaDiario.Excedente / 100
                        lExcedente = (lPercepcionPeriodo - lLimiteInferior) * lPorcentajeExcedente
                        ' Example: 10800 priced at 960 with nothing withheld yet gives 960;
                        ' divided over 2 periods, IMP1 is 480 each.
                        lIsptMensual = lExcedente + lCuotaFija
                        .Item("IMP1").Total = lIsptMensual
                        .Item("IMP1").Total -= mANUALEs1.Item("IMP1").AcumuladoMensual
                    End If
                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else
                        lCredito = mTablaSubsidio.CuotaFija
                        .Item("CRED").Total = lCredito
                        .Item("CRED").Total -= mANUALEs1.Item("CRED").AcumuladoMensual
                    End If
                    ' Dividing after subtracting the month-to-date amount spreads the remaining
                    ' monthly tax and credit evenly over this and the later periods of the month.
                    .Item("IMP1").Total /= lDiasPeriodos
                    .Item("CRED").Total /= lDiasPeriodos
                Else
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                    .Item("SUBS").Total = 0
                End If

                ' SUBS is not subtracted here. A net of exactly 0 changes neither 51 nor 51A, so
                ' they keep their earlier values.
                lIspt = .Item("IMP1").Total - .Item("CRED").Total
                If lIspt > 0 Then
                    .Item("51").Total = lIspt
                    .Item("51A").Total = 0
                ElseIf lIspt < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = lIspt
                End If
                ' Captured 51 and 51A override the computed net and zero the other. 51A is checked
                ' last, so if both are captured, 51A wins and 51 becomes 0.
                If .Item("51").Capturado Then
                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0
                End If
                If .Item("51A").Capturado Then
                    .Item("51A").Total = .Item("51A").Cap1
                    .Item("51").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRAB.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Delegates to CalculaISRNominaIncisoCMixto, passing the operation code. ProcesarCalculoNomina
    ''' selects it when ISPTProyectaPeriodo is 3.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)

        Try
            CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try

    End Function
    '============51B==============================
    Public Function d_51B_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Concept "51B": extra tax on the taxable parts of aguinaldo (30) and vacation premium
        ' (21) whose Reglamento is 86. Each uses the same monthly-slice method as
        ' d_51x_REGLAMENTO_86_PTU_ but with a fixed 30-day month. The two results are summed. In
        ' special periods, it also clears the regular tax concepts.
        Dim mTRABAJADOR1 As CLS_TRABAJADOR
        Dim mIMPUESTOS1 As New CLS_IMPUESTOS
        Dim mIMPUESTOS2 As New CLS_IMPUESTOS
        Dim mIMPUESTOS3 As New CLS_IMPUESTOS
        Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS
        Dim SueldoMensual, SueldoDiario, ISPT, TOTAL_DIAS_PERIODO As Double
        Dim AcumuladoPTU, TasaPTU, AreglamentoMensual As Double
        Dim AcumuladoPTU2, TasaPTU2, AreglamentoMensual2, AcumuladoPTUEx As Double
        Dim mConc51B As CLS_CONCEPTO
        Dim mCOnce30 As CLS_CONCEPTO
        Dim mCONce21 As CLS_CONCEPTO
        Dim mCONCEX21 As CLS_CONCEPTO
        Dim SumaComplemento, SumaComplemento2 As Double
        Dim diasEnMes As Integer
        Try
            mConc51B = mCONCEPTOS("51B")
            mTRABAJADOR1 = mTRABAJADOR
            mCONCEPTOS1 = mCONCEPTOS
            ' When captured, the first nonzero Cap field replaces both computed adjustments.
            If mConc51B.Capturado Then
                If mConc51B.Cap1 <> 0 Then
                    mConc51B.Total = mConc51B.Cap1
                ElseIf mConc51B.Cap2 <> 0 Then
                    mConc51B.Total = mConc51B.Cap2
                ElseIf mConc51B.Cap3 <> 0 Then
                    mConc51B.Total = mConc51B.Cap3
                Else
                    mConc51B.Total = 0
                End If
            Else
                ' A fixed 30-day month is used here, unlike d_51x and d_51C, which use the real
                ' month length.
                diasEnMes = 30
                SueldoMensual = mTRABAJADOR1.SueldoDiario * diasEnMes
                mIMPUESTOS1.CalculoReglamento113SinSubsEmp_(SueldoMensual)
                If mCONCEPTOS1("30").Reglamento = 86 Then
                    If mCONCEPTOS1("51B").Capturado Then
                        AreglamentoMensual = mCONCEPTOS1("51B").Cap1
                    Else
                        ' Example: taxable aguinaldo 3650 gives a slice of 3650 / 365 * 30 = 300,
                        ' and the marginal rate on that slice is applied to all 3650.
                        AcumuladoPTU = mCONCEPTOS1("30").Total - mCONCEPTOS1("EX30").Total
                        SumaComplemento = AcumuladoPTU / 365 * diasEnMes
                        TOTAL_DIAS_PERIODO = SueldoMensual + SumaComplemento
                        mIMPUESTOS2.CalculoReglamento113SinSubsEmp_(TOTAL_DIAS_PERIODO)
                        ISPT = mIMPUESTOS2.ISPT - mIMPUESTOS1.ISPT
                        If SumaComplemento <> 0 Then
                            TasaPTU = ISPT / SumaComplemento
                            AreglamentoMensual = AcumuladoPTU * TasaPTU
                        Else
                            AreglamentoMensual = 0
                        End If
                        ' A captured, nonzero 890Z or 590Z cancels the aguinaldo part. The
                        ' vacation-premium part below is still added.
                        If (mCONCEPTOS("890Z").Capturado Or mCONCEPTOS("590Z").Capturado) And (mCONCEPTOS("890Z").Cap1 <> 0 Or mCONCEPTOS("590Z").Cap1 <> 0) Then
                            AreglamentoMensual = 0
                        End If
                    End If
                Else
                    AreglamentoMensual = 0
                End If

                'INICIA prima vacacional 21 
                If mCONCEPTOS1("21").Reglamento = 86 Then
                    AcumuladoPTU2 = mCONCEPTOS1("21").Total - mCONCEPTOS1("EX21").Total
                    SumaComplemento2 = AcumuladoPTU2 / 365 * diasEnMes
                    TOTAL_DIAS_PERIODO = SueldoMensual + SumaComplemento2
                    mIMPUESTOS3.CalculoReglamento113SinSubsEmp_(TOTAL_DIAS_PERIODO)
                    ISPT = mIMPUESTOS3.ISPT - mIMPUESTOS1.ISPT
                    If SumaComplemento2 <> 0 Then
                        TasaPTU2 = ISPT / SumaComplemento2
                        AreglamentoMensual2 = AcumuladoPTU2 * TasaPTU2
                    Else
                        AreglamentoMensual2 = 0
                    End If
                Else
                    AreglamentoMensual2 = 0
                End If
                mConc51B.Total = AreglamentoMensual + AreglamentoMensual2
            End If
            ' In periods with IsEspecial set and IsEspecial2 not set, the regular tax concepts 51,
            ' 51A, IMP1 and CRED are zeroed whether 51B was captured or computed. That is why
            ' ProcesarCalculoNomina calls this after the 51 computation.
            If (mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False) Then
                mCONCEPTOS1("51A").Total = 0
                mCONCEPTOS1("51").Total = 0
                mCONCEPTOS1("IMP1").Total = 0
                mCONCEPTOS1("CRED").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_51B_REGLAMENTO_86 : " & ex.Message)
        End Try
    End Function
    '51C=============================
    Public Function d_51C_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Tax on PGR3 (taxable profit sharing) at the worker's average rate: the tax on a month of
        ' SueldoDiario divided by that monthly salary. Example: 300 a day over 30 days is 9000; a
        ' tax of 900 gives 10%, so PGR3 500 yields 50. When SueldoDiario is not positive, 51C
        ' keeps its prior value.
        Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS
        Dim TESTIGO As Double = 0
        Dim SMDF, IPT As Double
        Dim lSueldoMensual, lImpuestoReglamento As Double
        Dim lDiasMes As Integer
        Dim mIMPUESTOS1 As New CLS_IMPUESTOS
        Try
            mCONCEPTOS1 = mCONCEPTOS
            lDiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            If mTRABAJADOR.SueldoDiario > 0 Then
                lSueldoMensual = mTRABAJADOR.SueldoDiario * lDiasMes
                mIMPUESTOS1.CalculoReglamento113_(lSueldoMensual)
                IPT = mIMPUESTOS1.ISPT / (lSueldoMensual)
                lImpuestoReglamento = mCONCEPTOS1("PGR3").Total * IPT
                mCONCEPTOS1("51C").Total = (lImpuestoReglamento)
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function
    '51D=============================
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' One-shot yearly tax adjustment. A captured negative Cap1 becomes a positive 890Z, and a
        ' positive Cap1 becomes 590Z. Example: -350 sets 890Z to 350.
        Try
            With mCONCEPTOS("51D")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        If .Cap1 < 0 Then
                            mCONCEPTOS("890Z").Total = (.Cap1 * -1)
                        ElseIf .Cap1 > 0 Then
                            mCONCEPTOS("590Z").Total = (.Cap1)
                        End If
                    End If
                    ' Clearing the Cap fields, Total, Exento and Capturado ensures the same
                    ' adjustment is not applied again on the next calculation.
                    mCONCEPTOS("51D").Cap1 = 0
                    mCONCEPTOS("51D").Cap2 = 0
                    mCONCEPTOS("51D").Cap3 = 0
                    mCONCEPTOS("51D").Total = 0
                    mCONCEPTOS("51D").Exento = 0
                    mCONCEPTOS("51D").Capturado = False
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function
    '52=============================
    Public Function d_52_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Worker's social-security deduction "52". When captured, it takes the first nonzero Cap
        ' field. Otherwise it is built from the latest rate row and the integrated salary, as the
        ' sum of five components. Exento and Gravado are always 0.
        Dim lSMDF, lBASE_GRAVABLE_, lSAR As Double
        Dim lExentoUMA As Double
        Dim mPorciIMss() As DataRow
        Dim mPorciIMssDR As DataRow
        Dim lcpt, lpdt, lcrpt, livt, lcvt As Double
        Dim cvst, ivst As Integer
        Try
            With mCONCEPTOS("52")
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
                    ' Both the ceiling base and lSMDF are UMA_Diario when AplicaUma is "SI",
                    ' otherwise SalarioMinimoDf.
                    lExentoUMA = IIf(mCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    lSMDF = IIf(mCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' A SueldoDiario at or below SalarioMinimoDf gives no deduction, whichever
                    ' base AplicaUma selects.
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Total = 0
                    Else
                        lBASE_GRAVABLE_ = (mCONCEPTOS("DIAS").Total * mCONCEPTOS("21").Total + mCONCEPTOS("30").Total) / 365
                        lSAR = (mCONCEPTOS("10").Total + mCONCEPTOS("19").Total + mCONCEPTOS("18").Total + mCONCEPTOS("17").Total + mCONCEPTOS("45").Total) / mTRABAJADOR.DiasTrabajados
                        '===================================
                        Dim lSueldoBase As Double
                        Dim lcp, lcp7, lgup As Double
                        Dim lFactorIntegracion As Double
                        lSueldoBase = mTRABAJADOR.SueldoIntegrado
                        ' Selects the rate rows dated on or before the period's final date, newest
                        ' first, and uses the first. With no row, every rate stays 0 and the
                        ' deduction comes out 0.
                        mPorciIMss = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                        If mPorciIMss.Length > 0 Then
                            mPorciIMssDR = mPorciIMss(0)
                            ' A null rate column counts as 0 instead of failing the conversion.
                            lcpt = IIf(Not IsDBNull(mPorciIMssDR("cpt")), mPorciIMssDR("cpt"), 0)
                            lpdt = IIf(Not IsDBNull(mPorciIMssDR("pdt")), mPorciIMssDR("pdt"), 0)
                            lcrpt = IIf(Not IsDBNull(mPorciIMssDR("crpt")), mPorciIMssDR("crpt"), 0)
                            livt = IIf(Not IsDBNull(mPorciIMssDR("ivt")), mPorciIMssDR("ivt"), 0)
                            lcvt = IIf(Not IsDBNull(mPorciIMssDR("cvt")), mPorciIMssDR("cvt"), 0)
                            cvst = IIf(Not IsDBNull(mPorciIMssDR("cvst")), mPorciIMssDR("cvst"), 0)
                            ivst = IIf(Not IsDBNull(mPorciIMssDR("ivst")), mPorciIMssDR("ivst"), 0)
                        End If
                        Dim lImporte, lGravado_Temp, lTopeVecess, topeExce, lMonto_patron As Double
                        Dim lDiasEnmes, lDiasAsegurados, lDIASINCAP As Integer
                        Dim prima_riesg, prima_riesgo_por_dias, Sdesgloados As Double

                        ' Paid days are DVIG + DPEND + DIAS + DPXP. Assigning this Double sum to
                        ' an Integer rounds it, with halves going to the even number: 15.5 becomes
                        ' 16 and 14.5 becomes 14.
                        lDiasEnmes = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DIAS").Total + mCONCEPTOS("DPXP").Total
                        lDiasAsegurados = mCONCEPTOS("DAUS").Total
                        lDIASINCAP = mCONCEPTOS("DINCAP").Total
                        Sdesgloados = lSueldoBase - (lSMDF * 3)
                        'calculo primer parte 
                        lImporte = Sdesgloados * (lcpt / 100) * (lDiasEnmes + lDiasAsegurados)
                        If lImporte < 0 Then
                            lImporte = 0
                        End If
                        ' Two components apply the pdt and crpt percentages to the full integrated
                        ' salary over paid days plus DAUS.
                        lgup = lSueldoBase * (lpdt / 100) * (lDiasEnmes + lDiasAsegurados)
                        prima_riesgo_por_dias = lSueldoBase * (lcrpt / 100) * (lDiasEnmes + lDiasAsegurados)
                        'calulo segunda parte 
                        If mTRABAJADOR.SueldoIntegrado >= lSMDF * ivst Then
                            livt = (lSMDF * ivst) * (livt / 100) * lDiasEnmes
                        Else
                            livt = mTRABAJADOR.SueldoIntegrado * (livt / 100) * lDiasEnmes
                        End If
                        If mTRABAJADOR.SueldoIntegrado >= lSMDF * cvst Then
                            lcvt = (lSMDF * cvst) * (lcvt / 100) * lDiasEnmes
                        Else
                            lcvt = mTRABAJADOR.SueldoIntegrado * (lcvt / 100) * lDiasEnmes
                        End If
                        If lImporte < 0 Then
                            lImporte = 0
                        End If
                        ' 52A is cleared whenever the deduction is computed.
                        mCONCEPTOS("52").Total = lImporte + lgup + prima_riesgo_por_dias + livt + lcvt
                        mCONCEPTOS("52A").Total = 0
                    End If
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception

            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function
    '53=============================
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Voucher deduction "53": when captured, the first nonzero Cap field; otherwise it mirrors
        ' the voucher percepción 45.
        Try
            With mCONCEPTOS("53")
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
                    .Total = mCONCEPTOS("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    '54=============================
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Savings-fund deduction "54". Without capture, it equals the fund contribution 42 and
        ' sets Saldo. A positive stored balance for 54 is kept, a non-positive one becomes 0, and
        ' when the balance lookup yields Nothing, Saldo starts at this period's amount.
        Try
            With mCONCEPTOS("54")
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
                    .Total = mCONCEPTOS("42").Total
                    If Not mSALDOS("54") Is Nothing Then
                        If mSALDOS("54").Saldo > 0 Then
                            .Saldo = mSALDOS("54").Saldo
                        Else
                            .Saldo = 0
                        End If
                    Else
                        .Saldo = .Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    '54a=============================
    Public Function d_54A_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Company-side counterpart "54A", with the same rule: Total from 42, and Saldo from the
        ' stored 54A balance when positive, 0 when not, or this period's amount when the lookup
        ' yields Nothing.
        Try
            With mCONCEPTOS("54A")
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
                    .Total = mCONCEPTOS("42").Total
                    If Not mSALDOS("54A") Is Nothing Then
                        If mSALDOS("54A").Saldo > 0 Then
                            .Saldo = mSALDOS("54A").Saldo
                        Else
                            .Saldo = 0
                        End If
                    Else
                        .Saldo = .Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54A_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    '54B=============================
    Public Function p_54B_DEV_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' "54B" without capture is its own annual accumulation from mANUALES. When captured, the
        ' first nonzero Cap field is used.
        Try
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
                    .Total = mANUALES("54B").AcumuladoAnual
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_54B_DEV_fAHORRO_EMPRESA : " & ex.Message)
        End Try
    End Function
    '54C=============================
    Public Function p_54C_DEV_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' "54C": the same annual-accumulation rule as 54B, applied to its own key.
        Try
            With mCONCEPTOS("54C")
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
                    .Total = mANUALES("54C").AcumuladoAnual
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_54C_DEV_fAHORRO_TRABAJADOR : " & ex.Message)
        End Try
    End Function
    '54d 
    Public Function p_54D_DEV_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' "54D" without capture is set only in IsFondoAhorro periods, from the numeric lead of the
        ' worker's Comisiones text through Val. Otherwise Total is kept.
        Try
            With mCONCEPTOS("54D")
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
                ElseIf mPERIODO.IsFondoAhorro Then
                    If Not mTRABAJADOR.Comisiones Is Nothing Then
                        .Total = Val(mTRABAJADOR.Comisiones)
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_54D_DEV_fAHORRO_INTERESES : " & ex.Message)
        End Try
    End Function
    '55=============================

    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Support deduction "55": a share (ValorPension) of the listed percepciones minus the
        ' listed deductions, floored at 0. It runs last among deductions in ProcesarCalculoNomina
        ' so that 51, 52, 56, 58 and 65 are already final.
        Try
            With mCONCEPTOS("55")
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
                    ' The gross side adds base salary, overtime, bonuses, vacation and premium
                    ' amounts, savings fund 42 and the magnitude of 51A. 51A is stored as a
                    ' negative value, so Math.Abs turns it into an addition.
                    Dim msueldo01 As Double = mCONCEPTOS("01").Total
                    msueldo01 += mCONCEPTOS("10").Total
                    msueldo01 += mCONCEPTOS("13").Total
                    msueldo01 += mCONCEPTOS("14").Total
                    msueldo01 += mCONCEPTOS("17").Total
                    msueldo01 += mCONCEPTOS("19").Total
                    msueldo01 += mCONCEPTOS("20").Total
                    msueldo01 += mCONCEPTOS("21").Total
                    msueldo01 += mCONCEPTOS("22").Total
                    msueldo01 += mCONCEPTOS("23").Total
                    msueldo01 += mCONCEPTOS("24").Total
                    msueldo01 += mCONCEPTOS("25").Total
                    msueldo01 += mCONCEPTOS("40").Total
                    msueldo01 += mCONCEPTOS("41").Total
                    msueldo01 += mCONCEPTOS("42").Total
                    msueldo01 += Math.Abs(mCONCEPTOS("51A").Total)

                    Dim musldo02 As Double = mCONCEPTOS("51").Total
                    musldo02 += mCONCEPTOS("52").Total
                    musldo02 += mCONCEPTOS("54").Total
                    musldo02 += mCONCEPTOS("54A").Total
                    musldo02 += mCONCEPTOS("56").Total
                    musldo02 += mCONCEPTOS("58").Total
                    musldo02 += mCONCEPTOS("65").Total
                    ' Example: gross 6000 minus deductions 1000, at ValorPension 0.3, gives 1500.
                    ' A negative result becomes 0.
                    .Total = (msueldo01 - musldo02) * mTRABAJADOR.ValorPension
                    .Total = IIf(.Total > 0, .Total, 0)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function
    '56=============================
    Public Function d_56_CREDITO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                    , ByVal mPERIODO As CLS_PERIODO _
                                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Housing-credit deduction "56". A captured Cap1 is used as is. Tipo_mov_infonavit 1 gives
        ' 0. Otherwise TipoCredito chooses the formula, and any other TipoCredito value leaves
        ' Total unchanged.
        Dim lAplicaUma As Double
        Dim lDias, lSueldoDiarioIntegrado, lPercepcionPeriodo, lDiasPeriodo As Double
        Try
            With mCONCEPTOS("56")
                If .Capturado Then
                    .Total = .Cap1
                Else
                    If mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                        .Total = 0
                    Else
                        lDiasPeriodo = mCONCEPTOS("DVIG").Total
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            ' Types 1 and 4 take ValorCredito percent of integrated salary times
                            ' DVIG. Example: 20% of 400 * 15 = 6000 gives 1200.
                            .Total = (mTRABAJADOR.ValorCredito * (mTRABAJADOR.SueldoIntegrado * mCONCEPTOS("DVIG").Total) / 100)
                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' Type 2 prorates a monthly amount: ValorCredito * DVIG / 30. Example:
                            ' 900 over 15 days gives 450.
                            .Total = mTRABAJADOR.ValorCredito / (30 / lDiasPeriodo)
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            ' Type 3 takes ValorCredito daily bases per month, prorated to DVIG:
                            ' base 100 * 20 / 30.4166 * 15 is about 986.30. The base is UMA_Diario
                            ' when AplicaUma is "SI".
                            lAplicaUma = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            .Total = lAplicaUma * mTRABAJADOR.ValorCredito / 30.4166 * lDiasPeriodo
                        End If
                    End If
                End If
                ' At bimester end, PolizaSeguroInfonavit is added to any positive amount,
                ' including a captured one.
                If mPERIODO.IsBimestreFin Then
                    If .Total > 0 Then
                        .Total += gPARAMS02.PolizaSeguroInfonavit
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    '58=============================
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Union dues "58". Without capture, CuotaSindicalMonto is charged when the trimmed
        ' TipoTrabajador occurs anywhere in the SINDICALIZADOS text. This is a substring test, so
        ' a short type code also matches inside a longer code in the list.
        Try
            With mCONCEPTOS("58")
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
                    If InStr(gPARAMS02.SINDICALIZADOS, mTRABAJADOR.TipoTrabajador.Trim) Then
                        .Total = gPARAMS02.CuotaSindicalMonto
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    '59=============================
    Public Function d_59_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Deduction "59" is set only by capture, from the first nonzero Cap field; otherwise Total
        ' is kept.
        Try
            With mCONCEPTOS("59")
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
            MessageBox.Show("d_59_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    '61=============================
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Advance "61": captured Cap1 is days times SueldoDiario (for example, 2 * 300 = 600);
        ' Cap2 and Cap3 are amounts. Without capture, Total is kept.
        Try
            With mCONCEPTOS("61")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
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
            MessageBox.Show("d_61_ANTICIPO_SUELDO_ : " & ex.Message)
        End Try
    End Function
    '65=============================
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Deduction "65" is set only by capture, from the first nonzero Cap field. It also counts
        ' against the support base in d_55.
        Try
            With mCONCEPTOS("65")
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
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    '65A=============================
    Public Function d_65A_DIAS_NO_LABORADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Unworked days "65A". Cap1 alone is days times the integrated daily rate (01 + 40 + 41) /
        ' DVIG, which gives 0 when either part is not positive. Cap2 alone is an amount. When both
        ' are set or both are zero, Total is kept.
        Dim lSueldoDiarioIntegrado, lPercepcionPeriodo As Double
        Try
            With mCONCEPTOS("65A")
                If .Capturado Then
                    If .Cap1 <> 0 And .Cap2 = 0 Then
                        lPercepcionPeriodo = mCONCEPTOS("01").Total + mCONCEPTOS("40").Total + mCONCEPTOS("41").Total
                        If lPercepcionPeriodo > 0 And mCONCEPTOS("DVIG").Total > 0 Then
                            lSueldoDiarioIntegrado = lPercepcionPeriodo / mCONCEPTOS("DVIG").Total
                            .Total = lSueldoDiarioIntegrado * .Cap1
                        Else
                            .Total = 0
                        End If
                    End If
                    If .Cap1 = 0 And .Cap2 <> 0 Then
                        .Total = .Cap2
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_DIAS_NO_LABORADOS_ : " & ex.Message)
        End Try
    End Function
    '65B=============================
    Public Function d_65B_LLEGADAS_TARDE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Late arrivals "65B": captured Cap1 is days times the integrated daily rate. Example: 1 *
        ' 360 gives 360. Cap2 and Cap3 are amounts.
        Dim lDiaIntegrado, lPercepcionPeriodo As Double
        Try
            With mCONCEPTOS("65B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        lPercepcionPeriodo = mCONCEPTOS("01").Total + mCONCEPTOS("40").Total + mCONCEPTOS("41").Total
                        If lPercepcionPeriodo > 0 And mCONCEPTOS("DVIG").Total > 0 Then
                            lDiaIntegrado = lPercepcionPeriodo / mCONCEPTOS("DVIG").Total
                            .Total = .Cap1 * lDiaIntegrado
                        Else
                            .Total = 0
                        End If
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
            MessageBox.Show("d_65B_LLEGADAS_TARDE_ : " & ex.Message)
        End Try
    End Function
    '65C=============================
    Public Function d_65C_AYUDA_FUNERAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' "65C" is 0 unless captured, so a value from an earlier run never carries over.
        Try
            With mCONCEPTOS("65C")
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
                    .Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_AYUDA_FUNERAL_ : " & ex.Message)
        End Try
    End Function
    '65D=============================
    Public Function d_65D_LLEGADA_TARDE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' "65D" follows the same rules as 65B. The integrated rate falls to 0 when the earnings
        ' sum or DVIG is not positive, which makes a Cap1 entry 0.
        Dim lSueldoDiarioIntegrado, lPercepcionPeriodo As Double
        Try
            With mCONCEPTOS("65D")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        lPercepcionPeriodo = mCONCEPTOS("01").Total + mCONCEPTOS("40").Total + mCONCEPTOS("41").Total
                        If lPercepcionPeriodo > 0 And mCONCEPTOS("DVIG").Total > 0 Then
                            lSueldoDiarioIntegrado = lPercepcionPeriodo / mCONCEPTOS("DVIG").Total
                        Else
                            lSueldoDiarioIntegrado = 0
                        End If
                        .Total = lSueldoDiarioIntegrado * .Cap1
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
            MessageBox.Show("d_65D_LLEGADA_TARDE_ : " & ex.Message)
        End Try
    End Function
    '66 DESCUENTO HORAS
    Public Function d_66_DESCUENTO_HORAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Hour deduction "66": Cap1 hours at SueldoDiario / 8, plus 20%. Example: 4 hours at 400 a
        ' day gives 200, then 240.
        Try
            With mCONCEPTOS("66")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * (mTRABAJADOR.SueldoDiario / 8)
                        .Total += .Total * 0.2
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
            MessageBox.Show("d_66_DESCUENTO_HORAS_ : " & ex.Message)
        End Try
    End Function


    '69=============================
    Public Function d_69_CONSUMO_RESTAURANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Deduction "69" is set only by capture, from the first nonzero Cap field.
        Try
            With mCONCEPTOS("69")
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
            MessageBox.Show("d_69_CONSUMO_RESTAURANT_ : " & ex.Message)
        End Try
    End Function
    '70 DESCUENTO_DESPENSA
    Public Function d_70_DESCUENTO_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' "70" without capture becomes 1 whenever the voucher percepción 45 is positive; otherwise
        ' Total is kept.
        Try
            With mCONCEPTOS("70")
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
                ElseIf mCONCEPTOS("45").Total > 0 Then
                    .Total = 1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_70_DESCUENTO_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    '79=============================
    Public Function d_79_TINTORERIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Deduction "79" is set only by capture, from the first nonzero Cap field.
        Try
            With mCONCEPTOS("79")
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
            MessageBox.Show("d_79_TINTORERIA_ : " & ex.Message)
        End Try
    End Function
    '===DAGU==============================
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Aguinaldo day count "DAGU" takes Cap1 when captured and is otherwise left as it is.
        Try

            With mCONCEPTOS
                If .Item("DAGU").Capturado Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    '===DPTU==============================
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' PTU day count "DPTU" takes Cap1 when captured and is otherwise left as it is.
        Try
            With mCONCEPTOS
                If .Item("DPTU").Capturado Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function
    '=============SEPD============================
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Seventh-day days: DVIG / 6 stored in both Cap1 and Total of SEPD. Example: DVIG 12 gives
        ' 2 and DVIG 15 gives 2.5. p_02_SeptimoDia reads one of the two fields.
        Dim mTRAB As CLS_TRABAJADORc
        Try
            mTRAB = mTRABAJADOR
            With mCONCEPTOS

                Dim Dias As Object = (.Item("DVIG").Total / 6)
                .Item("SEPD").Cap1 = Dias
                .Item("SEPD").Total = Dias
            End With
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mTRAB.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function
    '49=============================
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Social-welfare concept "49": it adds the totals of the concepts listed in
        ' ConceptosPrevisionSocial, caps the exempt part at one daily base per paid day, and posts
        ' the exempt part to EXEN and the taxable part to PGR1.
        Dim lExentoPS As Double
        Dim lDiasPeriodo As Integer
        Dim lExentoUMA As Double
        Dim lAcumulado As Double
        Dim lconcepto As Object
        Try
            With mCONCEPTOS
                ' Paid days are DVIG + DIAS + DPEND, rounded to an Integer with halves going to
                ' the even number.
                lDiasPeriodo = .Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total
                lExentoUMA = IIf(.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * lDiasPeriodo
                ' The ceiling is truncated to whole units. Example: base 100.5 * 15 = 1507.5
                ' becomes 1507.
                lExentoUMA = Decimal.Truncate(CDec(lExentoUMA))
                ' Adds to 49.Total with +=, so any value already on 49 becomes part of the sum.
                For Each lconcepto In gPARAMS02.ConceptosPrevisionSocial
                    .Item("49").Total += mCONCEPTOS.Item(lconcepto).Total
                Next
                ' Example: a ceiling of 1500 with listed totals of 1800 gives 1500 exempt and 300
                ' taxable.
                lExentoPS = IIf(.Item("49").Total <= lExentoUMA, .Item("49").Total, lExentoUMA)
                .Item("EX49").Total = lExentoPS
                ' EXEN and PGR1 are added to. c_EXEN_EXENTOS_NOMINA_ later rebuilds EXEN and
                ' counts 49's Exento explicitly.
                mCONCEPTOS("EXEN").Total += mCONCEPTOS("EX49").Total
                mCONCEPTOS("PGR1").Total += mCONCEPTOS("49").Total - mCONCEPTOS("EX49").Total
                .Item("49").Exento = lExentoPS
                .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
    '=============DIAS VACACIONES============================
    Public Function c_DIAS_DIAS_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Vacation days "DIAS": a captured nonzero Cap1 wins. A capture with Cap1 0 keeps the
        ' prior value. Without capture, a positive DiasVacaciones is used, and 0 keeps the prior
        ' value.
        Dim mTRAB As CLS_TRABAJADORc
        Dim lVacaciones As Integer
        Try
            mTRAB = mTRABAJADOR
            With mCONCEPTOS
                If (.Item("DIAS").Capturado) Then
                    If (.Item("DIAS").Cap1 <> 0) Then
                        .Item("DIAS").Total = .Item("DIAS").Cap1
                    End If
                Else
                    lVacaciones = mTRAB.DiasVacaciones
                    If lVacaciones > 0 Then
                        .Item("DIAS").Total = lVacaciones
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function
    '=============DPXP============================
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Paternity-leave days "DPXP": captured Cap1, or a count of the worker's absence rows of
        ' type 'PP' dated inside the window. The count goes to both Cap1 and Total. Overridable.
        Dim mTRAB As CLS_TRABAJADORc
        Dim mPERIODO1 As CLS_PERIODO
        Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS
        Dim Condicion As String
        Dim lContador As Integer = 0
        Dim mdesde, mhasta As Date
        Try
            mTRAB = mTRABAJADOR
            mCONCEPTOS1 = mCONCEPTOS
            mPERIODO1 = mPERIODO
            With mCONCEPTOS1
                If .Item("DPXP").Capturado Then
                    .Item("DPXP").Total = .Item("DPXP").Cap1
                Else
                    ' TipoCorteAusentismo "A" uses the period's cut-off dates as the window; any
                    ' other value uses the period's own dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mdesde = mPERIODO1.FechaCorteInicial
                        mhasta = mPERIODO1.FechaCorteFinal
                    Else
                        mdesde = mPERIODO1.FechaInicial
                        mhasta = mPERIODO1.FechaFinal
                    End If
                    ' A latest movement date inside the window moves the window start to that
                    ' date, so absences before it are not counted.
                    If mTRAB.FechaUltimoMov >= mdesde And mTRAB.FechaUltimoMov <= mhasta Then
                        mdesde = mTRAB.FechaUltimoMov
                    End If
                    ' Builds a DataTable.Select filter on worker key cve146, date fha194 and tipo
                    ' 'PP', with the dates written as dd/MM/yyyy text.
                    Condicion = "(cve146='" & mTRAB.Clave.Trim() & "') and (fha194>='" & Format(mdesde, "dd/MM/yyyy") & "' and fha194<='" & Format(mhasta, "dd/MM/yyyy") & "') and (tipo ='PP')"
                    lContador = gdtAUSENTISMOSc.Select(Condicion).Length
                    .Item("DPXP").Cap1 = lContador
                    .Item("DPXP").Total = lContador
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function
    '=============DVIG============================
    Public Function c_DVIG_DIAS_TRABAJADOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Paid days "DVIG": a captured or nonzero Cap1 is used as is. Otherwise it is
        ' DiasTrabajados minus vacation and paternity days, with a 15-day rule and a weekly cap of
        ' 7, floored at 0. It relies on c_DIAS and c_DPXP having run first.
        Dim mTRAB As CLS_TRABAJADORc
        Dim mPERIODO1 As CLS_PERIODO
        Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS
        Try
            mTRAB = mTRABAJADOR
            mPERIODO1 = mPERIODO
            mCONCEPTOS1 = mCONCEPTOS
            With mCONCEPTOS1
                If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else
                    If gPARAMS02.PagoConfianza Then
                        ' With PagoConfianza, types CA, CB and CC at month end in a period whose
                        ' Categoria starts with "Q" get 15 days when the period has 15 or more
                        ' days and the worker more than 15. Example: DiasTrabajados 16 gives 15
                        ' instead of 16.
                        If (mTRAB.TipoTrabajador.Trim() = "CA" Or mTRAB.TipoTrabajador.Trim() = "CB" Or mTRAB.TipoTrabajador.Trim() = "CC") And mPERIODO1.IsMesFin Then
                            If mPERIODO1.Dias >= 15 And mTRAB.DiasTrabajados > 15 And Mid(mPERIODO1.Categoria.Trim(), 1, 1) = "Q" Then
                                mCONCEPTOS1("DVIG").Total = 15
                            Else
                                mCONCEPTOS1("DVIG").Total = mTRAB.DiasTrabajados - (mCONCEPTOS1("DIAS").Total + mCONCEPTOS1("DPXP").Total)
                            End If
                        Else
                            mCONCEPTOS1("DVIG").Total = mTRAB.DiasTrabajados - (mCONCEPTOS1("DIAS").Total + mCONCEPTOS1("DPXP").Total)
                        End If
                    Else
                        mCONCEPTOS1("DVIG").Total = mTRAB.DiasTrabajados - (mCONCEPTOS1("DIAS").Total + mCONCEPTOS1("DPXP").Total)
                    End If
                    ' In "SEMANAL" periods, both branches recompute the same difference, replacing
                    ' any 15-day result, and the value is then capped at 7. Example: 8 worked days
                    ' with no vacation gives 7.
                    If mPERIODO.Categoria.Trim() = "SEMANAL" Then
                        If mTRAB.AltaEnPeriodo() Then
                            mCONCEPTOS1("DVIG").Total = mTRAB.DiasTrabajados - (mCONCEPTOS1("DIAS").Total + mCONCEPTOS1("DPXP").Total)
                        Else
                            mCONCEPTOS1("DVIG").Total = mTRAB.DiasTrabajados - (mCONCEPTOS1("DIAS").Total + mCONCEPTOS1("DPXP").Total)
                        End If
                        If mCONCEPTOS1("DVIG").Total > 7 Then
                            mCONCEPTOS1("DVIG").Total = 7
                        End If
                    End If
                    ' A negative result, for example from more vacation days than worked days,
                    ' becomes 0.
                    If mCONCEPTOS1("DVIG").Total < 0 Then
                        mCONCEPTOS1("DVIG").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRAB.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function
    '=============DAUS============================
    Public Function c_DAUS_DIAS_AUSENTISMO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Absence days "DAUS". A captured or nonzero Cap1 is added to the worker's DiasAusentismo
        ' and also subtracted from DVIG. Example: DVIG 15, Cap1 2 and DiasAusentismo 1 give DAUS 3
        ' and DVIG 13. It must follow c_DVIG and precede p_01_SUELDO_.
        Dim mTRAB As CLS_TRABAJADORc
        Dim Condicion As String
        Dim lContador As Integer = 0
        Try
            mTRAB = mTRABAJADOR
            With mCONCEPTOS
                If .Item("DAUS").Cap1 <> 0 Or .Item("DAUS").Capturado Then
                    .Item("DAUS").Total = .Item("DAUS").Cap1 + mTRAB.DiasAusentismo
                    .Item("DVIG").Total -= .Item("DAUS").Cap1
                Else
                    .Item("DAUS").Total = mTRAB.DiasAusentismo
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function
    '=============DDESC============================
    Public Function c_DDESC_DIAS_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Stores the worker's rest-day count in DDESC. Nothing else is read or changed.
        Dim TOTAL_DIAS_DE_DESCANSO As Integer
        Dim mTRAB As CLS_TRABAJADORc
        Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS
        Dim porisr As Double
        Dim mTRAB1 As CLS_TRABAJADOR
        Dim mPERIODO1 As CLS_PERIODO
        Dim mCONCEPTOS11 As CLS_COLLECTION_CONCEPTOS
        Dim mANUALES11 As CLS_COLLECTION_CONCEPTOS
        Dim mSALDOS11 As CLS_SALDOS_COLLECTION
        Dim mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
        Dim lExentos As Double
        Dim lExentoIsr As Double
        Try
            mTRAB = mTRABAJADOR
            mCONCEPTOS1 = mCONCEPTOS
            mCONCEPTOS1("DDESC").Total = mTRAB.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function
    '=============DINCAP============================
    Public Function c_DINCAP_DIAS_INCAPACIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Disability days "DINCAP": a captured or nonzero Cap1 is used and subtracted from DVIG;
        ' otherwise the worker's DiasIncapacidad is stored without touching DVIG.
        Dim mTRAB As CLS_TRABAJADORc
        Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS
        Try
            mTRAB = mTRABAJADOR
            mCONCEPTOS1 = mCONCEPTOS
            With mCONCEPTOS1
                If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                    ' This subtraction, like the one in c_DAUS, must happen before p_01_SUELDO_
                    ' prices DVIG.
                    .Item("DVIG").Total -= .Item("DINCAP").Cap1
                Else
                    .Item("DINCAP").Total = mTRAB.DiasIncapacidad
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function
    '=============PIMSP============================
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Employer social-security provision. Eight components are priced from the latest rate
        ' row, the integrated salary, the period's Dias less disability (and, for some components,
        ' absence) days, and the worker's risk rate. PROIV and PROCV hold two of them, and PIMSP
        ' their sum.
        Dim mPERIODO1 As CLS_PERIODO
        Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS
        Dim mPorciIMss() As DataRow
        Dim mPorciIMssDR As DataRow
        Dim lSmdf, lSmdf3, lSmdf25 As Double
        Dim lCFJP, lCEmpP, lPDTP, lCRPP, lRitigoP, lIVP, lSaR, lInfonavimit As Double
        Dim lCVP, lAPINF As Double
        Dim lSeguriRiesgoTrabajo As Double
        Dim lSDI As Double
        Dim lProvIV, lProvCV As Double
        Dim lDiasInca As Integer, lCVst, lIVSt As Double, lDiasaus As Integer
        Dim totalpro As Double
        Dim lcp, lcpp, lrit, livt, lcvt As Double
        Dim lFactorIntegracion As Double
        Dim lSD As Double
        Dim lvariabiliidad As Double
        Dim lCalculado As Double
        Dim mRegpatronal() As DataRow
        Dim mRegpatronalDR As DataRow
        Dim lRiesgoTrabajo As Double
        Try
            mPERIODO1 = mPERIODO
            mCONCEPTOS1 = mCONCEPTOS
            ' The base is UMA_Diario when AplicaUma is "SI" on PIMSP. 3 and 25 bases are the
            ' thresholds used below.
            lSmdf = IIf(mCONCEPTOS1("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            lSmdf25 = lSmdf * 25
            lSmdf3 = lSmdf * 3
            mPorciIMss = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
            If mPorciIMss.Length > 0 Then
                mPorciIMssDR = mPorciIMss(0)
                ' These columns are assigned without a null check, so a null raises an exception.
                ' The catch then leaves PIMSP, PROIV and PROCV at their prior values.
                lCFJP = mPorciIMssDR("cfp")
                lCEmpP = mPorciIMssDR("cpp")
                lPDTP = mPorciIMssDR("pdp")
                lCRPP = mPorciIMssDR("crpp")
                lIVP = mPorciIMssDR("ivp")
                lSaR = mPorciIMssDR("guard")
                lCVst = mPorciIMssDR("ivst")
                lInfonavimit = IIf(Not IsDBNull(mPorciIMssDR("retiro")), mPorciIMssDR("retiro"), 0)
                lCVP = IIf(Not IsDBNull(mPorciIMssDR("cvp")), mPorciIMssDR("cvp"), 0)
                lAPINF = IIf(Not IsDBNull(mPorciIMssDR("APINF")), mPorciIMssDR("APINF"), 0)
            End If
            lDiasaus = mCONCEPTOS1("DAUS").Total
            lDiasInca = mCONCEPTOS1("DINCAP").Total
            ' The risk rate comes from the first registration row for the worker's Clave, or 0
            ' when none exists.
            mRegpatronal = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If mRegpatronal.Length > 0 Then
                mRegpatronalDR = mRegpatronal(0)
                lRiesgoTrabajo = mRegpatronalDR("RIESGO_TRABAJO")
            Else
                lRiesgoTrabajo = 0
            End If
            '------calculos generales septimo psico-------------------'
            lcp = lSmdf * (mPERIODO1.Dias - lDiasInca) * (lCFJP / 100)
            ' lcp (above) is the base times days times cfp%. This component is the integrated
            ' salary above 3 bases times days times cpp%. Example: 400 - 300 = 100 over 15 days at
            ' 1% gives 15.
            If (mTRABAJADOR.SueldoIntegrado > lSmdf3) Then
                lcpp = (mTRABAJADOR.SueldoIntegrado - lSmdf3) * (mPERIODO1.Dias - lDiasInca) * (lCEmpP / 100)
            Else
                lcpp = 0
            End If
            ' The next two components apply pdp% and crpp% to the full integrated salary over days
            ' less disability.
            lrit = mTRABAJADOR.SueldoIntegrado * (mPERIODO1.Dias - lDiasInca) * (lPDTP / 100)
            livt = mTRABAJADOR.SueldoIntegrado * (mPERIODO1.Dias - lDiasInca) * (lCRPP / 100)
            ' The risk component also subtracts absence days: integrated salary * (Dias -
            ' disability - absence) * risk%.
            lcvt = mTRABAJADOR.SueldoIntegrado * (mPERIODO1.Dias - (lDiasInca + lDiasaus)) * (lRiesgoTrabajo / 100)
            '------calculos generales septimo-------------------'
            If mTRABAJADOR.SueldoIntegrado >= lSmdf25 Then
                ' At 25 bases or more, this component is priced on base * ivst instead of the
                ' salary. Example: base 100 with ivst 25 gives 2500 per day.
                lProvIV = lSmdf * lCVst * (mPERIODO1.Dias - (lDiasInca + lDiasaus)) * (lIVP / 100)
            Else
                lProvIV = mTRABAJADOR.SueldoIntegrado * (mPERIODO1.Dias - (lDiasInca + lDiasaus)) * (lIVP / 100)
            End If

            lProvCV = mTRABAJADOR.SueldoIntegrado * (mPERIODO1.Dias - (lDiasInca + lDiasaus)) * (lSaR / 100)
            ' The cvp component uses the same 25-base test and the same cap as the ivp component
            ' above.
            If mTRABAJADOR.SueldoIntegrado >= lSmdf25 Then
                totalpro = lSmdf * lCVst * (mPERIODO1.Dias - (lDiasInca + lDiasaus)) * (lCVP / 100)
                lSDI = mCONCEPTOS1("DVIG").Total + mCONCEPTOS1("DIAS").Total + mCONCEPTOS1("DPEND").Total
                lvariabiliidad = lAPINF / 100
            Else
                totalpro = mTRABAJADOR.SueldoIntegrado * (mPERIODO1.Dias - (lDiasInca + lDiasaus)) * (lCVP / 100)
                lSDI = mTRABAJADOR.SueldoIntegrado
                lSDI = mCONCEPTOS1("DVIG").Total + mCONCEPTOS1("DIAS").Total + mCONCEPTOS1("DPEND").Total
                lvariabiliidad = lAPINF / 100
            End If

            ' PIMSP sums all eight pieces, including the two also stored in PROIV and PROCV.
            mCONCEPTOS1("PROIV").Total = lProvIV
            mCONCEPTOS1("PROCV").Total = totalpro
            mCONCEPTOS1("PIMSP").Total = lcp + lcpp + lrit + livt + lcvt + lProvIV + lProvCV + totalpro
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function
    '=============PINFP============================
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Housing provision: integrated salary * (Dias - DAUS) * 0.05. Example: 400 * 15 * 0.05
        ' gives 300.
        Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS
        Dim dAUS As Integer
        Dim periodo As CLS_PERIODO
        Try
            mCONCEPTOS1 = mCONCEPTOS
            dAUS = mCONCEPTOS1("DAUS").Total
            mCONCEPTOS1("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - dAUS) * 0.05
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    '=============PROAG============================
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Aguinaldo provision. Seniority is the year of service: completed years plus 1. A hire
        ' on the last day of one year and a period end on the next day give 1.
        Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS
        ' Looks up the integration row for the worker's type and year of service. When no row
        ' exists, the provision is 0.
        Dim mAntiguedad() As DataRow
        Dim mAntiguedadDR As DataRow
        Dim lAntiguedad, lDiasaguinaldo As Integer
        Dim lPROAG As Double
        Try
            mCONCEPTOS1 = mCONCEPTOS
            lAntiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            mAntiguedad = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & lAntiguedad & "'")
            If mAntiguedad.Length > 0 Then
                mAntiguedadDR = mAntiguedad(0)
                ' Provision = dias_aguinaldo / 365 * (DVIG + DIAS + DPEND) * SueldoDiario.
                ' Example: 15 days, 15 paid days and SueldoDiario 365 give 225.
                lDiasaguinaldo = mAntiguedadDR("dias_aguinaldo")
                lPROAG = ((lDiasaguinaldo / 365) * (mCONCEPTOS1("DVIG").Total + mCONCEPTOS1("DIAS").Total + mCONCEPTOS1("DPEND").Total) * mTRABAJADOR.SueldoDiario)
            Else
                lPROAG = 0
            End If
            mCONCEPTOS1("PROAG").Total = lPROAG
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    '=============PROPV============================
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Vacation-premium provision, using the same lookup as PROAG: dias_vacaciones / 365 * paid
        ' days * SueldoDiario * porcentaje_prima / 100. Example: 12 days, 15 paid days, 365 and
        ' 25% give 45.
        Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS
        Dim mAntiguedad() As DataRow
        Dim mAntiguedadDR As DataRow
        Dim lAntiguedad, lDiasVacaciones As Integer
        Dim lPorcentajePrima, lPROPV As Double
        Try
            mCONCEPTOS1 = mCONCEPTOS
            lAntiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            mAntiguedad = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & lAntiguedad & "'")
            If mAntiguedad.Length > 0 Then
                mAntiguedadDR = mAntiguedad(0)
                lDiasVacaciones = mAntiguedadDR("dias_vacaciones")
                lPorcentajePrima = mAntiguedadDR("porcentaje_prima")
                lPROPV = ((lDiasVacaciones / 365) * (mCONCEPTOS1("DVIG").Total + mCONCEPTOS1("DIAS").Total + mCONCEPTOS1("DPEND").Total) * mTRABAJADOR.SueldoDiario) * (lPorcentajePrima / 100)
            Else
                lPROPV = 0
            End If
            mCONCEPTOS1("PROPV").Total = lPROPV
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function
    '=============PROVAC============================
    Public Function c_PROVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Vacation provision, the same as PROPV without the premium percentage. Example: 12 / 365
        ' * 15 * 365 gives 180. When no row exists, the provision is 0.
        Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS
        Dim mAntiguedad() As DataRow
        Dim mAntiguedadDR As DataRow
        Dim lAntiguedad, lDiasVacaciones As Integer
        Dim lPROVAC As Double
        Try
            mCONCEPTOS1 = mCONCEPTOS
            lAntiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            mAntiguedad = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & lAntiguedad & "'")
            If mAntiguedad.Length > 0 Then
                mAntiguedadDR = mAntiguedad(0)
                lDiasVacaciones = mAntiguedadDR("dias_vacaciones")
                lPROVAC = ((lDiasVacaciones / 365) * (mCONCEPTOS1("DVIG").Total + mCONCEPTOS1("DIAS").Total + mCONCEPTOS1("DPEND").Total) * mTRABAJADOR.SueldoDiario)
            Else
                lPROVAC = 0
            End If
            mCONCEPTOS1("PROVAC").Total = lPROVAC
        Catch ex As Exception
            MessageBox.Show("c_PROVAC_PROVISION_VACACIONES_ : " & ex.Message)
        End Try
    End Function
    '=============SAR============================
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Retirement provision: integrated salary * (Dias - DAUS) * 0.02. Example: 400 * 15 * 0.02
        ' gives 120.
        Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS
        Dim dAUS As Integer
        Dim lTasa, lSAR As Double
        Dim periodo As CLS_PERIODO
        Try
            mCONCEPTOS1 = mCONCEPTOS
            dAUS = mCONCEPTOS1("DAUS").Total
            lSAR = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - dAUS) * 0.02
            mCONCEPTOS1("SAR").Total = lSAR
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function
    '=============PERC============================
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Resets PERC and NOGR and then rebuilds them, so repeated calls give the same sums as
        ' long as the other totals are unchanged. ProcesarCalculoNomina calls it both before and
        ' after deductions.
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                ' PERC sums percepciones flagged Totaliza. NOGR sums percepciones whose ClaseCon
                ' is "AJUSTE", whether or not they are flagged Totaliza.
                If mCONCEPTO.TipoConcepto.Trim() = "P" And mCONCEPTO.Totaliza Then mCONCEPTOS("PERC").Total += mCONCEPTO.Total
                If mCONCEPTO.TipoConcepto.Trim() = "P" And mCONCEPTO.ClaseCon.Trim() = "AJUSTE" Then mCONCEPTOS("NOGR").Total += mCONCEPTO.Total
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
    '=============DEDU============================
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Resets DEDU and sums every deduction flagged Totaliza. It must run after the last
        ' deduction has been set.
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            mCONCEPTOS("DEDU").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim() = "D" And mCONCEPTO.Totaliza Then mCONCEPTOS("DEDU").Total += mCONCEPTO.Total
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
    '=============CHEQ============================
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' For card or cheque workers (case-insensitive), CHEQ = PERC - DEDU. For other payment
        ' types, CHEQ is left untouched.
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function
    '=============TOTA============================
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' For cash workers only, TOTA = PERC - DEDU. Other payment types leave TOTA untouched.
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function
    '=============TOTA============================
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Clears CHEQ, TOTA and TARJ, then puts the net pay into the one field matching TipoPago.
        ' An unrecognised TipoPago leaves all three at 0.
        Dim lTotal As Double
        Try
            With mCONCEPTOS
                lTotal = .Item("PERC").Total - .Item("DEDU").Total
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Then
                    .Item("TARJ").Total = lTotal
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                    .Item("CHEQ").Total = lTotal
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                    .Item("TOTA").Total = lTotal
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    '=============EXEN============================
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Rebuilds EXEN from the Exento of every percepción with a nonzero Total, plus key "49" in
        ' any case. This replaces the running additions made by p_10 and c_49.
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim lExento As Double
        Try
            lExento = 0
            For Each mCONCEPTO In mCONCEPTOS
                If (mCONCEPTO.TipoConcepto.Trim() = "P" And mCONCEPTO.Total <> 0) Or mCONCEPTO.Clave.Trim() = "49" Then
                    lExento += mCONCEPTO.Exento
                End If
            Next
            mCONCEPTOS("EXEN").Total = lExento
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
    '=============EXDED============================
    ' EXENTO_DEDUCIBLE
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' When FactorSubcidio evaluates true, that value divided by 100 is the share of EXEN put
        ' in EXDED; the rest goes to EXNDE. Example: EXEN 1000 with 40 gives 400 and 600.
        Dim lFactorSubsidio, lMontoExento, lMontoCubrirEmpresa As Double
        Try
            With mCONCEPTOS
                If gPARAMS02.FactorSubcidio Then
                    ' Se cubre X% del Importes Excentos 
                    lFactorSubsidio = gPARAMS02.FactorSubcidio / 100
                    lMontoExento = mCONCEPTOS("EXEN").Total * lFactorSubsidio
                    lMontoCubrirEmpresa = mCONCEPTOS("EXEN").Total - lMontoExento
                    mCONCEPTOS("EXDED").Total = lMontoExento
                    mCONCEPTOS("EXNDE").Total = lMontoCubrirEmpresa
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
    '=============PGR1============================
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Delegates the taxable base PGR1 to GENERA_PERCEPCION_GRAVADA_. It must follow
        ' c_EXEN_EXENTOS_NOMINA_ and precede the tax on concept 51.
        Try
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
    '=============2%SN============================
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Payroll tax (2%SN). The key is searched whole, between commas, inside
        ' Conceptos2pSn.
        Dim mCONCEPTO As CLS_CONCEPTO
        ' Resets 2%SN and then adds each qualifying percepción times _2PorcientoSobreNomina. A
        ' concept qualifies only if its Total is nonzero and it is flagged Totaliza.
        Dim lIdentificaConc As String
        Try
            With mCONCEPTOS
                .Item("2%SN").Total = 0
                For Each mCONCEPTO In mCONCEPTOS
                    lIdentificaConc = mCONCEPTO.Clave.Trim() & ","
                    ' Because the key is searched as ",key," inside "," + list, the last key of
                    ' the list matches only when the list ends with a comma. Example: "01,40,"
                    ' matches 40, but "01,40" does not.
                    If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & lIdentificaConc) And mCONCEPTO.TipoConcepto.Trim() = "P" And mCONCEPTO.Total <> 0 And mCONCEPTO.Totaliza Then
                        .Item("2%SN").Total += mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                    End If
                Next
            End With
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function
    '=============QUINCENA NO CALCULADO NO TRAB INCAP ============================
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' For workers not calculated, stores their disability, vacation and absence days and
        ' zeroes the net-pay field for their payment type: CHEQ for card or cheque, TOTA for
        ' anything else.
        Try
            With mCONCEPTOS
                .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                .Item("DIAS").Total = mTRABAJADOR.DiasVacaciones
                .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                    .Item("CHEQ").Total = 0
                Else
                    .Item("TOTA").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Catch-all for percepciones left at zero by the named methods. Captured values are applied by
    ''' Cap priority, Exento is set to 0, and Gravado equals Total only when ClaseCon is exactly
    ''' "NORMAL" (untrimmed), otherwise 0. Concepts with a nonzero Total are skipped, which is why
    ''' it runs after all named percepción methods.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                     ByVal Operacion As String)

        Dim Concepto As CLS_CONCEPTO
        Try
            For Each Concepto In mCONCEPTOS
                If Concepto.TipoConcepto.Trim.ToUpper() = "P" And Concepto.Total = 0 Then
                    If Concepto.Capturado Then
                        If Concepto.Cap1 <> 0 Then
                            Concepto.Total = Concepto.Cap1
                        ElseIf Concepto.Cap2 <> 0 Then
                            Concepto.Total = Concepto.Cap2
                        ElseIf Concepto.Cap3 <> 0 Then
                            Concepto.Total = Concepto.Cap3
                        Else
                            Concepto.Total = 0
                        End If
                    End If
                    Concepto.Exento = 0
                    Concepto.Gravado = IIf(Concepto.ClaseCon = "NORMAL", Concepto.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Adds a concept's taxable part to PGR1, PGR2 or PGR3 for Reglamento 80, 86 or 79
    ''' respectively. Any other value adds nothing.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86
                    mCONCEPTOS("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79
                    mCONCEPTOS("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' For concepts that keep a balance: captured concepts take a positive Cap1 or 0; the others go
    ''' to CalculaSaldoConcepto, with the flag passed as the negation of IsRestaSaldo.
    ''' </summary>
    Protected Sub fnSALDOsDEDUCCIONES(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.IsManejaSaldo Then
                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 > 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    Else
                        CalculaSaldoConcepto(mCONCEPTO, mSALDOS, Not mCONCEPTO.IsRestaSaldo)
                    End If
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.fnSALDOsDEDUCCIONES : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Sets every deduction before the named deduction methods run. Captured deductions use Cap
    ''' priority. Uncaptured ones that keep a balance go to fnCALCULaSALDoCONCEPTo when AplicaSaldos
    ''' is True, and the rest keep their Total. Exento and Gravado are zeroed. The named d_ methods
    ''' called afterwards may overwrite their own concepts.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                            ByVal AplicaSaldos As Boolean, _
                                            ByVal Operacion As String)

        Dim Concepto As CLS_CONCEPTO
        Try
            For Each Concepto In mCONCEPTOS
                If Concepto.TipoConcepto.Trim.ToUpper() = "D" Then
                    If Concepto.Capturado Then
                        If Concepto.Cap1 <> 0 Then
                            Concepto.Total = Concepto.Cap1
                        ElseIf Concepto.Cap2 <> 0 Then
                            Concepto.Total = Concepto.Cap2
                        ElseIf Concepto.Cap3 <> 0 Then
                            Concepto.Total = Concepto.Cap3
                        Else
                            Concepto.Total = 0
                        End If
                    Else
                        If AplicaSaldos Then
                            If Concepto.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(Concepto, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    Concepto.Exento = 0
                    Concepto.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso strictly before today, based on the
    ''' system clock rather than a period date. Example: hired on 15 March, today 1 June gives 15
    ''' March this year; today 10 February gives 15 March last year.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim fechaCumple As String
        Dim fecha_actual, fecha_prov As Date
        Dim lDia, lMes As Integer
        lMes = FechaIngreso.Month
        lDia = FechaIngreso.Day
        ' A 29 February hire date becomes 28 February in years that are not leap years, so the
        ' date string can be built.
        If lMes = 2 And lDia = 29 Then
            If Not DateTime.IsLeapYear(System.DateTime.Now.Year) Then
                fechaCumple = (lDia - 1) & "/" & lMes & "/" & System.DateTime.Now.Year.ToString()
            Else
                fechaCumple = lDia & "/" & lMes & "/" & System.DateTime.Now.Year.ToString()
            End If
        Else
            fechaCumple = lDia & "/" & lMes & "/" & System.DateTime.Now.Year.ToString()
        End If
        ' The string is built day first and parsed with Convert.ToDateTime, which follows the
        ' current culture. A culture that reads the month first would produce a different date or
        ' fail.
        fecha_prov = Convert.ToDateTime(fechaCumple)
        If DateDiff(DateInterval.Day, fecha_prov, System.DateTime.Now) > 0 Then
            fecha_actual = fecha_prov
        Else
            If lMes = 2 And lDia = 29 Then
                If Not DateTime.IsLeapYear(System.DateTime.Now.Year - 1) Then
                    fechaCumple = (lDia - 1) & "/" & lMes & "/" & (System.DateTime.Now.Year - 1).ToString()
                Else
                    fechaCumple = lDia & "/" & lMes & "/" & (System.DateTime.Now.Year - 1).ToString()
                End If
            Else
                fechaCumple = lDia & "/" & lMes & "/" & (System.DateTime.Now.Year - 1).ToString()
            End If
            fecha_actual = Convert.ToDateTime(fechaCumple)
        End If
        Return fecha_actual
    End Function
    ''' <summary>
    ''' Regular payroll run. The order is fixed by dependencies: day counts, base salary, bonuses,
    ''' overtime and the other percepciones, then catch-all percepciones, totals, exempt and taxable
    ''' sums, the tax on concept 51 and its adjustments, the other deductions, support last, net
    ''' pay, and finally the provisions.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try
            ' Workers flagged as not calculated only get their day counts and a zeroed net-pay
            ' field.
            If Not mTRABAJADOR.CalcularNomina Then
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                ' DIAS and DPXP come before DVIG because DVIG subtracts them. DAUS and DINCAP come
                ' after DVIG because they subtract from it.
                c_DIAS_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DINCAP_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Base salary must come before 40 and 41, which multiply it. All three must come
                ' before overtime, retroactive pay, vacation and premiums, which divide their sum
                ' by DVIG.
                p_01_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_22_BONoEFICIENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_23_BONoCUMPLIMIENTO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_24_BONoEXITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_25_BENEFICIo2009_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                ' The catch-all runs after every named percepción, so it only fills concepts still
                ' at zero.
                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' PERC and EXEN are rebuilt, then PGR1, before the balance and deduction pass and
                ' the tax on concept 51 read them.
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '------------------------------------------------------------
                '----------------despues del grabado------------------------
                '------------------------------------------------------------

                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")
                ' Tabla_Ispt "99" selects a projection method by ISPTProyectaPeriodo (1 =
                ' d_51_ISPT_, 2 = d_51_ISPT_Proyecta, 3 = d_51_ISPT_ProyectaSUBSMen). Any other
                ' setting computes no tax here. Other Tabla_Ispt values use d_51_ISPT_SegunTabla.
                ' The balance and deduction pass above runs first and sets every deduction that is
                ' not computed by name.
                If mPERIODO.Tabla_Ispt.Trim = "99" Then
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1
                            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2
                            d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3
                            d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        Case Else

                    End Select
                Else
                    d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                ' 51B follows the tax on concept 51 because in special periods it zeroes 51, 51A,
                ' IMP1 and CRED. 51C needs PGR3, which p_31 fills.
                d_51B_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_51C_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_52_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_56_CREDITO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_59_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65A_DIAS_NO_LABORADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65B_LLEGADAS_TARDE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65C_AYUDA_FUNERAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65D_LLEGADA_TARDE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_66_DESCUENTO_HORAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_69_CONSUMO_RESTAURANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_79_TINTORERIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Support goes last among deductions because it subtracts 51, 52, 54, 54A, 56, 58
                ' and 65.
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Totals are rebuilt after all deductions, and net pay is routed by TipoPago
                ' before the 2%SN payroll figure and the provisions.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PROAG_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PROVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_DALVOBEX.ProcesarCalculo : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Savings-fund return run: worker and company returns from the annual accumulations, plus the
    ''' 54D amount, then totals, taxable base and net pay. Workers not calculated are left
    ''' untouched.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            If mTRABAJADOR.CalcularNomina Then
                p_44B_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44C_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_54D_DEV_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_DALVOBEX.ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Aguinaldo run: day count, aguinaldo with its yearly exemption, and the 890Z adjustment
    ''' before totals. 51B then reads 30, EX30 and the 890Z and 590Z captures, after which support,
    ''' 590Z and net pay are computed.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try
            If mTRABAJADOR.CalcularNomina Then
                c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' 51B must follow p_30, which sets 30 and EX30, and p_890Z, whose capture cancels
                ' the aguinaldo part of 51B.
                d_51B_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_DALVOBEX.ProcesarCalculoAguinaldo : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Profit-sharing run: 31 sets EX31 and PGR3, EXEN is rebuilt, the tax on concept 51 is
    ''' computed, and the Reglamento 86 extra is added on top before totals and net pay.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            If mTRABAJADOR.CalcularNomina Then
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_DALVOBEX.ProcesarCalculoPTU : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Special-period run: only recomputes totals, exemptions, the taxable base and card or cheque
    ''' net pay from values already present.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina Then
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub
    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try
            If mTRABAJADOR.CalcularNomina Then
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub
    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            If mTRABAJADOR.CalcularNomina Then
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub
End Class
