' Computes payroll deduction concepts for one worker and period within CLS_PELDADOR, with one
' function per concept key. Each function returns Nothing and reports its result by setting Total,
' and sometimes Saldo or the Cap fields, on entries of the shared CLS_COLLECTION_CONCEPTOS looked
' up by key. Most follow one pattern: a captured concept takes its captured amount, and otherwise
' a value is derived from other concepts' totals, worker data, gPARAMS02 parameters or balance
' records. Several read totals such as PERC, 42, 51 and 52, so those entries must already hold
' this period's values when these run. Errors are caught and shown in a message box, and any
' totals already written are kept.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_PELDADOR
    Implements I_FORMULARIO
    ' //////////////////////////////////////////////////////////////////////////////////////////
    ' =======================================================
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Builds concept 52 from the worker's integrated salary times percentage rates from
        ' dbPORCIMSS and a day count. It also builds concept 52A from two capped bases. Both
        ' results are zeroed for workers at or below SalarioMinimoDf.
        Try


            ' iCONCEPTO is the same entry as .Item("52"), so assigning its Total updates the
            ' collection directly.
            Dim iCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("52")
            With mCONCEPTOS

                ' //////////////////////////////////
                Dim SalUmxFacSBC As Double = CDbl(IIf(.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                ' Both bases use UMA_Diario only when concept 52's AplicaUma is exactly "SI", and
                ' otherwise use SalarioMinimoDf. SalUMAnormal feeds the excess threshold, and
                ' SalUmxFacSBC feeds the two 52A caps.
                Dim SalUMAnormal As Double = CDbl(IIf(.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                ' Solo para calcular los dias del seguro social
                Dim DSS As Integer = CInt(mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DICG").Total)
                ' DSS above and DVAC are converted with CInt, which rounds to whole days using
                ' banker's rounding, so 2.5 becomes 2. Their sum is the day factor that multiplies
                ' every quota below.
                Dim DVAC As Integer = CInt(mCONCEPTOS.Item("DVAC").Total)

                ' These four start at zero and keep that value here, so each day factor below
                ' reduces to DSS + DVAC. For example, 15 valid days plus 0 vacation days gives 15.
                Dim DDFT As Integer = 0
                Dim DDIC As Integer = 0
                Dim DDPG As Integer = 0
                Dim DDAUS As Integer = 0

                If .Item("50").Capturado Then
                    Dim DIASTRAB As Double = mTRABAJADOR.DiasTrabajados
                    Dim DIASVAC As Double = .Item("DVAC").Total
                    Dim DIASPXP = .Item("DPXP").Total
                Else
                    Dim DIASTRAB As Double = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DICG").Total
                    Dim DIASPXP = mCONCEPTOS.Item("DPXP").Total

                    ' Solo por Ausentismo
                    Dim DIASINC As Double = mTRABAJADOR.DiasIncapacidad
                    Dim DIASAUS As Double = mTRABAJADOR.DiasAusentismo
                End If

                ' A captured 52 takes Cap1 as is and skips the whole calculation, including 52A
                ' and the minimum-wage zeroing, so 52A keeps whatever total it already held.
                If iCONCEPTO.Capturado Then
                    iCONCEPTO.Total = iCONCEPTO.Cap1
                Else
                    Dim SBCVacaciones As Double
                    Dim SbcAguinaldo As Double

                    ' //////////////////////////////////////////////////////////
                    SBCVacaciones = (.Item("DVAC").Total * .Item("21").Total + .Item("30").Total) / 365
                    SbcAguinaldo = (.Item("10").Total + .Item("19").Total + .Item("18").Total + .Item("17").Total + .Item("45").Total) / mTRABAJADOR.DiasTrabajados

                    Dim muSueldoIntegrado As Double = mTRABAJADOR.SueldoIntegrado

                    Dim dssPatronTemporalCuotafija As Double = 0
                    Dim dssPatronTemporalExedente As Double = 0
                    Dim dssPatronTemporalDinerario As Double = 0
                    Dim dssPatronTemporalGastosMedicos As Double = 0
                    Dim dssPatronTemporalRiesgoTrab As Double = 0

                    Dim guarderiasImporteFijo As Integer = 0
                    Dim guarderiasPorcentaje As Integer = 0

                    ' Porcentajes del patron DSS
                    Dim rowsPorcIMSS() As DataRow = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                    ' Select keeps only the rows dated on or before the period's end and sorts
                    ' them newest first, so row 0 holds the rates in force at period end. When no
                    ' row qualifies, every rate stays 0 and both 52 and 52A come out as 0.
                    If rowsPorcIMSS.Length > 0 Then
                        Dim rowPORCIMSS As DataRow = rowsPorcIMSS(0)
                        ' Each column falls back to 0 when it is DBNull. The values are treated as
                        ' percentages and divided by 100 in the formulas below.
                        dssPatronTemporalCuotafija = IIf(Not IsDBNull(rowPORCIMSS("cpt")), rowPORCIMSS("cpt"), 0)
                        dssPatronTemporalExedente = IIf(Not IsDBNull(rowPORCIMSS("pdt")), rowPORCIMSS("pdt"), 0)
                        dssPatronTemporalDinerario = IIf(Not IsDBNull(rowPORCIMSS("crpt")), rowPORCIMSS("crpt"), 0)
                        dssPatronTemporalGastosMedicos = IIf(Not IsDBNull(rowPORCIMSS("ivt")), rowPORCIMSS("ivt"), 0)
                        dssPatronTemporalRiesgoTrab = IIf(Not IsDBNull(rowPORCIMSS("cvt")), rowPORCIMSS("cvt"), 0)

                        ' These two values land in Integer variables, so under Option Strict Off
                        ' they are rounded to whole numbers on assignment. They act as salary
                        ' multipliers for the 52A caps.
                        guarderiasImporteFijo = IIf(Not IsDBNull(rowPORCIMSS("cvst")), rowPORCIMSS("cvst"), 0)
                        guarderiasPorcentaje = IIf(Not IsDBNull(rowPORCIMSS("ivst")), rowPORCIMSS("ivst"), 0)
                    End If

                    ' Calcula base Excedente -----------------------------------------------
                    Dim SBCExcedente As Double = (muSueldoIntegrado - (SalUMAnormal * 3)) * (dssPatronTemporalCuotafija / 100) * (DSS + DVAC - (DDFT + DDIC + DDPG))
                    ' Only the part of the integrated salary above three times SalUMAnormal is
                    ' charged. With an integrated salary of 500, a base of 100 and a rate of 20,
                    ' this gives (500 - 300) × 0.20 × 15 days = 600. A salary under the threshold
                    ' gives a negative value, which is clamped to 0 here.
                    If SBCExcedente < 0 Then SBCExcedente = 0
                    ' Calcula base prestaciones ---
                    Dim SBCPrestaciones As Double = muSueldoIntegrado * (dssPatronTemporalExedente / 100) * (DSS + DVAC - (DDFT + DDIC + DDPG))
                    ' This line and the one above apply their rates to the whole integrated
                    ' salary, not just the excess. For example, 500 × 1% × 15 days = 75.
                    Dim SBCGastosmedicos As Double = muSueldoIntegrado * (dssPatronTemporalDinerario / 100) * (DSS + DVAC - (DDFT + DDIC + DDPG))

                    Dim SBCGuarderiasfijo As Double
                    Dim SBCGuarderiasVariable As Double

                    ' The base is capped at guarderiasPorcentaje times SalUmxFacSBC. With a
                    ' multiplier of 25 and a base of 100, the cap is 2500. An integrated salary of
                    ' 3000 is charged on 2500, while one of 2000 is charged on 2000. The result is
                    ' then multiplied by the rate and the day factor.
                    If mTRABAJADOR.SueldoIntegrado >= (guarderiasPorcentaje * salumxFacsbc) Then
                        SBCGuarderiasfijo = (salumxFacsbc * guarderiasPorcentaje * (dssPatronTemporalGastosMedicos / 100)) * (DSS + DVAC - (DDFT + DDIC + DDPG + DDAUS))
                    Else
                        SBCGuarderiasfijo = (mTRABAJADOR.SueldoIntegrado * (dssPatronTemporalGastosMedicos / 100)) * (DSS + DVAC - (DDFT + DDIC + DDPG + DDAUS))
                    End If
                    ' Same capping as above, but it uses the other multiplier and the other rate.
                    ' The two results are summed into 52A.
                    If mTRABAJADOR.SueldoIntegrado >= (guarderiasImporteFijo * SalUMxFacSBC) Then
                        SBCGuarderiasVariable = (SalUMxFacSBC * guarderiasImporteFijo * (dssPatronTemporalRiesgoTrab / 100)) * (DSS + DVAC - (DDFT + DDIC + DDPG + DDAUS))
                    Else
                        SBCGuarderiasVariable = (mTRABAJADOR.SueldoIntegrado * (dssPatronTemporalRiesgoTrab / 100)) * (DSS + DVAC - (DDFT + DDIC + DDPG + DDAUS))
                    End If

                    If SBCExcedente < 0 Then SBCExcedente = 0

                    ' ///////////////////////////////////////////////////////////////////////////////////
                    iCONCEPTO.Total = SBCExcedente + SBCPrestaciones + SBCGastosmedicos
                    ' ///////////////////////////////////////////////////////////////////////////////////
                    ' ///////////////////////////////////////////////////////////////////////////////////
                    .Item("52A").Total = SBCGuarderiasfijo + SBCGuarderiasVariable
                    ' ///////////////////////////////////////////////////////////////////////////////////

                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        ' Workers whose SueldoDiario is at or below SalarioMinimoDf end with 0 in
                        ' both 52 and 52A, which overrides the amounts just computed.
                        iCONCEPTO.Total = 0
                        .Item("52A").Total = 0
                    End If


                End If

            End With

        Catch ex As System.Exception
            ' After an exception, the function still returns Nothing, and any totals assigned
            ' before the failure stay in the collection.
            MessageBox.Show("d_52_Imss : " & ex.Message)
        End Try
    End Function

    Public Overridable Function d_53_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' A captured 53 takes Cap1, and the Else branch only restates that value for zero. An
        ' uncaptured 53 gets CuotaSindicalMonto when perceptions are positive and the worker type
        ' is SA or SB.
        Try

            With mCONCEPTOS
                If .Item("53").Capturado Then
                    If .Item("53").Cap1 <> 0 Then
                        .Item("53").Total = .Item("53").Cap1
                    Else
                        .Item("53").Total = 0
                    End If
                Else

                    ' When PERC is zero or negative, or the type matches neither code, Total is
                    ' not assigned and keeps whatever it already held.
                    If mCONCEPTOS("PERC").Total > 0 Then
                        ' Trim lets padded type codes such as "SA  " match. A Nothing type raises
                        ' an exception, which lands in the Catch.
                        Dim sPuestoCuota As String = mTRABAJADOR.TipoTrabajador.Trim()
                        If sPuestoCuota = "SA" Or sPuestoCuota = "SB" Then
                            .Item("53").Total = gPARAMS02.CuotaSindicalMonto
                        End If
                    End If
                End If
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_53_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function

    ' ====================================================================================================
    Public Function d_53A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        ' Concept 53A is charged once, as the InscripcionSindical parameter, when the worker's
        ' latest movement qualifies. Otherwise an uncaptured 53A is left unchanged.
        Try


            With mCONCEPTOS
                If .Item("53A").Capturado Then
                    If .Item("53A").Cap1 <> 0 Then
                        .Item("53A").Total = .Item("53A").Cap1
                    Else
                        .Item("53A").Total = 0
                    End If
                Else
                    ' VB evaluates AndAlso and And left to right, and And binds tighter than Or.
                    ' The rule reads as: movement "A" in any case, and type SA or SB, and either a
                    ' movement date inside the period (both ends inclusive) or a DPEND total above
                    ' 0. For example, a hire dated before the period still qualifies when DPEND is
                    ' 2. The Nothing check guards only the ToUpper call.
                    If mTRABAJADOR.UltimoMovimiento IsNot Nothing AndAlso mTRABAJADOR.UltimoMovimiento.ToUpper() = "A" And
                            ((mTRABAJADOR.TipoTrabajador.Trim() = "SA" Or mTRABAJADOR.TipoTrabajador.Trim() = "SB") And (mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Or .Item("DPEND").Total > 0)) Then
                        .Item("53A").Total = gPARAMS02.InscripcionSindical
                    End If

                End If
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_53A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

    Public Overridable Function d_53B_CUOTA_EXTRA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Same rule as concept 53, but the uncaptured amount is the fixed 2.5 rather than a
        ' parameter. The message text in the Catch names d_53_CUOTA_SINDICAL_.
        Try

            With mCONCEPTOS
                If .Item("53B").Capturado Then
                    If .Item("53B").Cap1 <> 0 Then
                        .Item("53B").Total = .Item("53B").Cap1
                    Else
                        .Item("53B").Total = 0
                    End If
                Else

                    If mCONCEPTOS("PERC").Total > 0 Then
                        Dim sPuestoCuota As String = mTRABAJADOR.TipoTrabajador.Trim()
                        If sPuestoCuota = "SA" Or sPuestoCuota = "SB" Then
                            .Item("53B").Total = 2.5
                        End If
                    End If
                End If
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_53_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function

    ' =====================================================================================
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        ' An uncaptured 54 copies concept 42's total into both 54 and 54A and subtracts the same
        ' amount from SUNE. It reads 42 as it currently stands, so 42 must be computed first.
        Try

            With mCONCEPTOS
                If .Item("54").Capturado Then
                    ' When 54 is captured with Cap1 equal to 0, neither 54 nor 54A is assigned, so
                    ' both keep their earlier totals.
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else

                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                    ' SUNE is reduced and then floored at 0. With SUNE at 100 and 42 at 150, SUNE
                    ' becomes -50 and is then set to 0. Each extra call subtracts again from the
                    ' already-reduced SUNE.
                    .Item("SUNE").Total -= .Item("42").Total
                    .Item("SUNE").Total = CDbl(IIf(.Item("SUNE").Total < 0, 0, .Item("SUNE").Total))
                End If
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_54D_ALIMENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Concept 54D is either the captured Cap1 or an amount based on the worker's category and
        ' DNETO. It is computed only when perceptions are positive and SueldoDiario exceeds
        ' SalarioMinimoDf.
        Try

            With mCONCEPTOS
                If .Item("50").Capturado Then
                    Dim DIASTRAB As Double = mTRABAJADOR.DiasTrabajados
                    Dim DIASVAC As Double = .Item("DVAC").Total
                    Dim DDAUS As Double = mTRABAJADOR.DiasAusentismo
                    Dim DDFT As Double = mTRABAJADOR.DiasIncapacidad
                    Dim DPER As Double = mTRABAJADOR.DiasPermiso
                Else
                    Dim DIASTRAB As Double = .Item("DVIG").Total + .Item("DICG").Total
                    Dim DDAUS As Double = mTRABAJADOR.DiasAusentismo
                    Dim DDFT As Double = mTRABAJADOR.DiasIncapacidad
                    Dim DPER As Double = mTRABAJADOR.DiasPermiso
                End If

                Dim DPEN As Double = .Item("DAUS").Total
                Dim DIPE As Double = .Item("DIPE").Total
                Dim DIAST As Double = .Item("DIAST").Total
                Dim DINCAP As Double = .Item("DINCAP").Total
                Dim DIASM As Double = .Item("DIASM").Total
                Dim DIASS As Double = .Item("DIASS").Total

                Dim UMAPension As Double = CDbl(IIf(.Item("54D").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                Dim BaseAlimentos As Double = (UMAPension * 0.2) / 8.33
                ' A captured 54D takes Cap1, and zero stays zero. None of the values read above
                ' decide this branch.
                If .Item("54D").Capturado Then
                    If .Item("54D").Cap1 <> 0 Then
                        .Item("54D").Total = .Item("54D").Cap1
                    Else
                        .Item("54D").Total = 0
                    End If
                Else
                    If .Item("PERC").Total > 0 Then
                        ' Workers at or below SalarioMinimoDf, or with PERC at 0 or below, are not
                        ' assigned here, so 54D keeps its prior total.
                        If mTRABAJADOR.SueldoDiario > gPARAMS02.SalarioMinimoDf Then
                            ' CategoriaFactor "S" gets the fixed 7.5, compared with exact case.
                            If mTRABAJADOR.CategoriaFactor = "S" Then
                                .Item("54D").Total = 7.5
                            Else
                                ' Other categories are charged Alimentos per unit of the DNETO
                                ' total. With Alimentos at 10 and DNETO at 6, the total is 60. A
                                ' DNETO of 0 or less gives 0.
                                Dim sdcasa As Double = .Item("DNETO").Total
                                If sdcasa > 0 Then
                                    .Item("54D").Total = gPARAMS02.Alimentos * sdcasa
                                Else
                                    .Item("54D").Total = 0
                                End If
                            End If
                        End If
                    End If

                End If
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_54D_ALIMENTOS_() : " & ex.Message)
        End Try
    End Function

    ' =====================================================================================
    Public Function d_54B_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        ' Concept 54B is only ever set from its captured Cap1. When it is not captured, its Total
        ' is left untouched.
        Try

            If mCONCEPTOS("54B").Capturado Then
                If mCONCEPTOS("54B").Cap1 <> 0 Then
                    mCONCEPTOS("54B").Total = mCONCEPTOS("54B").Cap1
                Else
                    mCONCEPTOS("54B").Total = 0
                End If
            End If

        Catch ex As System.Exception
            MessageBox.Show("d_54B_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ' =====================================================================================
    Public Function d_54C_FONDO_AHORRO_DIC(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        ' Concept 54C mirrors concept 42 for the period and keeps a running annual balance in
        ' Saldo.
        Try

            With mCONCEPTOS
                If .Item("54C").Capturado Then
                    ' When 54C is captured with Cap1 equal to 0, neither Total nor Saldo is
                    ' assigned.
                    If .Item("54C").Cap1 <> 0 Then
                        .Item("54C").Total = .Item("54C").Cap1
                    End If
                Else

                    ' Reads 42 as it currently stands, so 42 must already be computed for this
                    ' period.
                    .Item("54C").Total = .Item("42").Total
                    ' The balance adds this period to the annual accumulation when mANUALES
                    ' returns an entry. For example, 1200 accumulated plus 150 gives 1350. With no
                    ' entry, the balance starts from this period's total.
                    If mANUALES("54C") IsNot Nothing Then
                        .Item("54C").Saldo = mANUALES("54C").AcumuladoAnual + .Item("54C").Total
                    Else
                        .Item("54C").Saldo = .Item("54C").Total
                    End If
                End If
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_54C_FONDO_AHORRO_DIC : " & ex.Message)
        End Try
    End Function

    ' =====================================================================================
    Public Function d_55_SOLO_POR_AYUDAR(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' No Capturado check applies here. Total takes the first non-zero of Cap1, Cap2 and Cap3
        ' in that order. When all three are zero, Total is left unchanged.
        Try

            With mCONCEPTOS
                If .Item("55").Cap1 <> 0 Then
                    .Item("55").Total = .Item("55").Cap1
                ElseIf .Item("55").Cap2 <> 0 Then
                    .Item("55").Total = .Item("55").Cap2
                ElseIf .Item("55").Cap3 <> 0 Then
                    .Item("55").Total = .Item("55").Cap3
                End If
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_55_SOLO_POR_AYUDAR() : " & ex.Message)
        End Try
    End Function

    ' ========================================================
    Public Function d_56_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' A captured 56 takes Cap1 even when it is 0. Otherwise the amount comes from
        ' CLS_CONCEPTO.CalculaPensionAlimenticia.
        Try

            With mCONCEPTOS
                If .Item("56").Capturado Then
                    '------------------------------------------------------------------------------------
                    .Item("56").Total = .Item("56").Cap1
                Else
                    ' The worker's kardex is loaded before the calculation is called.
                    mTRABAJADOR.LoadKardexBasico()
                    ' The pension is computed from the current totals of PERC, 51, 51A, 52 and
                    ' NOGR, with six zero arguments in between. Those concepts, including
                    ' d_52_Imss's result, must already be calculated or the pension uses stale
                    ' values.
                    .Item("56").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(
                        mTRABAJADOR.ClaveCompania,
                        mTRABAJADOR.Clave,
                        CStr(mPERIODO.TipoNomina),
                        mPERIODO.Clave,
                        mCONCEPTOS("PERC").Total,
                        mCONCEPTOS("51").Total,
                        mCONCEPTOS("51A").Total,
                        mCONCEPTOS("52").Total,
                        0, 0, 0, 0, 0, 0, mCONCEPTOS("NOGR").Total)
                End If
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_56_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ' =====================================================================================
    Public Overridable Function d_57_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        ' Concept 57 is the captured amount or an installment drawn from each balance record whose
        ' ClaveConcepto is "57".
        Try

            With mCONCEPTOS
                ' A captured 57 takes the first non-zero of Cap1, Cap2 and Cap3. When all three
                ' are zero, Total is left unchanged.
                If .Item("57").Capturado Then
                    If .Item("57").Cap1 <> 0 Then
                        .Item("57").Total = .Item("57").Cap1
                    ElseIf .Item("57").Cap2 <> 0 Then
                        .Item("57").Total = .Item("57").Cap2
                    ElseIf .Item("57").Cap3 <> 0 Then
                        .Item("57").Total = .Item("57").Cap3
                    End If
                Else
                    ' Total restarts at 0, so when mSALDOS is Nothing or has no "57" record, the
                    ' deduction is 0.
                    .Item("57").Total = 0
                    If mSALDOS IsNot Nothing Then
                        For Each SALDO As CLS_SALDOS In mSALDOS
                            If SALDO.ClaveConcepto = "57" Then
                                ' When the balance exceeds the installment, the full Descuento is
                                ' taken and the difference remains. Otherwise the whole remaining
                                ' balance is taken and 0 remains. A Saldo of 1000 with a Descuento
                                ' of 200 deducts 200 and leaves 800. A Saldo of 300 with a
                                ' Descuento of 500 deducts 300 and leaves 0.
                                Dim RESTO As Double = SALDO.Saldo - SALDO.Descuento

                                .Item("57").Total += IIf(RESTO > 0, SALDO.Descuento, SALDO.Saldo)
                                .Item("57").Saldo = IIf(RESTO > 0, RESTO, 0)

                                ' The Cap fields are overwritten to record the loan amount, the
                                ' deducted total and the remaining balance. With several "57"
                                ' records, Total and Cap2 accumulate, while Saldo, Cap1 and Cap3
                                ' reflect only the last record.
                                .Item("57").Cap1 = SALDO.MontoTotal
                                .Item("57").Cap2 = .Item("57").Total
                                .Item("57").Cap3 = .Item("57").Saldo
                            End If
                        Next
                    End If

                End If
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_57_FONACOT_ : " & ex.Message)
        End Try
    End Function

    ' =====================================================================================
    Public Function d_58_DESC_ANTICIPO_FA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Concept 58 is assigned only when captured, and then takes Cap1 as is.
        Try

            With mCONCEPTOS
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                End If
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_58_DESC_ANTICIPO_FA_ : " & ex.Message)
        End Try
    End Function

    ' =====================================================================================
    Public Function d_58A_DESC_ANTICIPO_FA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Concept 58A is assigned only when captured, and then takes Cap1 as is.
        Try

            With mCONCEPTOS
                If .Item("58A").Capturado Then
                    .Item("58A").Total = .Item("58A").Cap1
                End If
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_58A_DESC_ANTICIPO_FA_ : " & ex.Message)
        End Try
    End Function

    ' =====================================================================================
    Public Overridable Function d_60_PRESTAMO_FA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        ' Concept 60 uses the same capture order and balance-driven installment as concept 57,
        ' applied to balance records keyed "60".
        Try

            With mCONCEPTOS
                If .Item("60").Capturado Then
                    If .Item("60").Cap1 <> 0 Then
                        .Item("60").Total = .Item("60").Cap1
                    ElseIf .Item("60").Cap2 <> 0 Then
                        .Item("60").Total = .Item("60").Cap2
                    ElseIf .Item("60").Cap3 <> 0 Then
                        .Item("60").Total = .Item("60").Cap3
                    End If
                Else
                    ' Resetting to 0 first means a missing mSALDOS or no matching record gives no
                    ' deduction. Multiple records add to Total and Cap2, while Saldo, Cap1 and
                    ' Cap3 keep the last one.
                    .Item("60").Total = 0
                    If mSALDOS IsNot Nothing Then
                        For Each SALDO As CLS_SALDOS In mSALDOS
                            If SALDO.ClaveConcepto = "60" Then
                                Dim RESTO As Double = SALDO.Saldo - SALDO.Descuento
                                .Item("60").Total += IIf(RESTO > 0, SALDO.Descuento, SALDO.Saldo)
                                .Item("60").Saldo = IIf(RESTO > 0, RESTO, 0)
                                .Item("60").Cap1 = SALDO.MontoTotal
                                .Item("60").Cap2 = .Item("60").Total
                                .Item("60").Cap3 = .Item("60").Saldo
                            End If
                        Next
                    End If
                End If
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_60_PRESTAMO_FA_ : " & ex.Message)
        End Try
    End Function

    '==============================================================
    Public Overridable Function d_61_SEG_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' A captured 61 takes the first non-zero of Cap1, Cap2 and Cap3. An uncaptured 61 depends
        ' on perceptions and the worker type.
        Try
            With mCONCEPTOS
                If .Item("61").Capturado Then
                    If .Item("61").Cap1 <> 0 Then
                        .Item("61").Total = .Item("61").Cap1
                    ElseIf .Item("61").Cap2 <> 0 Then
                        .Item("61").Total = .Item("61").Cap2
                    ElseIf .Item("61").Cap3 <> 0 Then
                        .Item("61").Total = .Item("61").Cap3
                    End If
                Else
                    ' With positive perceptions, types SA and SB get SeguroVidaSindicato and every
                    ' other type gets 0. With PERC at 0 or below, 61 keeps its prior total.
                    If mCONCEPTOS("PERC").Total > 0 Then
                        Dim sPuestoVida As String = mTRABAJADOR.TipoTrabajador.Trim()
                        If sPuestoVida = "SA" Or sPuestoVida = "SB" Then
                            .Item("61").Total = gPARAMS02.SeguroVidaSindicato
                        Else
                            .Item("61").Total = 0
                        End If
                    End If
                End If
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_61_SEG_VIDA_CROC_() : " & ex.Message)
        End Try
    End Function

    ' =====================================================================================
    Public Function d_62_CAJA_DE_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        ' Concept 62 is set only when captured: Cap1 when it is non-zero, and 0 otherwise. When
        ' not captured, its Total is left untouched.
        Try

            If mCONCEPTOS("62").Capturado Then
                If mCONCEPTOS("62").Cap1 <> 0 Then
                    mCONCEPTOS("62").Total = mCONCEPTOS("62").Cap1
                Else
                    mCONCEPTOS("62").Total = 0
                End If
            End If

        Catch ex As System.Exception
            MessageBox.Show("d_62_CAJA_DE_AHORRO_ : " & ex.Message)
        End Try
    End Function


    ' =====================================================================================
    Public Function d_64A_PTMO_CAJA_DE_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        ' This function reads and writes concept 63, not 64A, and only when 63 is captured.
        Try

            With mCONCEPTOS
                ' A captured 63 takes Cap1 when it is non-zero and 0 otherwise. An uncaptured 63
                ' keeps its prior total.
                If .Item("63").Capturado Then
                    If .Item("63").Cap1 <> 0 Then
                        .Item("63").Total = .Item("63").Cap1
                    Else
                        .Item("63").Total = 0
                    End If
                End If
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_63_PTMO_CAJA_DE_AHORRO_ : " & ex.Message)
        End Try
    End Function


End Class
