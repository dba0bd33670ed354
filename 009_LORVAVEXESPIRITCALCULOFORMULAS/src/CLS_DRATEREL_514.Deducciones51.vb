' Computes the withholding concepts in the 51 family for one worker and period. It reads and
' writes entries of the shared concept collection, keyed by strings such as PGR1, IMP1, CRED,
' SUBS, 51 and 51A. In almost every method, a captured value (Capturado with Cap1, Cap2 or Cap3)
' overrides the computed Total; otherwise the amount comes from tax tables, monthly accumulations,
' balances or other concepts' totals. Several methods read or clear totals that others write, so
' the caller's call order decides which value survives. Errors appear in a message box, and only
' d_51_ISPT_Proyecta rethrows; the rest swallow the exception and keep whatever was already
' written.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_COMUN
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports System.Type
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.REPORTES.FORMULARIO

Imports System.Data.OleDb

Partial Public Class CLS_DRATEREL_514
    Implements I_FORMULARIO

#Region "Concepto 51 Impuesto Retenido Proyectado"


    ''' <summary>
    ''' Projects monthly ISR and credit from the period's taxable pay. Results go only into
    ''' mCONCEPTOS; the function's return value is never set. Errors are shown and then passed
    ''' on to the caller, so the run does not go on with partly updated concepts.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim Total As Double
        Dim LimiteInferior As Double
        Dim CuotaFija As Double
        Dim Excedente As Double
        Dim Subsidio As Double
        Dim Impuesto As Double
        Dim LimiteInferior115 As Double
        Dim Credito115 As Double
        Dim ImporteMensual As Double
        Dim oTABLAS_ISR, oTABLAS_SUBS, oTABLAS_SUBS_MEN As CLS_TABLAS_IMPUESTOS
        Dim SecRestantes As Integer

        Dim oTRABAJADOR As CLS_TRABAJADORc

        Try

            oTRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                Dim oPERIODO As CLS_PERIODO = mPERIODO
                Dim oANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

                ' Number of sequences left in the month, counting the current one. With 4
                ' sequences per month and the current sequence at 2, this gives 4 - 2 + 1 = 3. It
                ' is clamped to at least 1 because both monthly amounts are later divided by it.
                SecRestantes = oPERIODO.SecuenciasMes - oPERIODO.SecuenciaActual + 1
                If SecRestantes <= 0 Then SecRestantes = 1

                ' A captured PGR1 is taken as the whole monthly base as it stands. Otherwise the
                ' month is projected as this period's taxable pay repeated over the remaining
                ' sequences, plus what was already accumulated this month. For example, 5000 * 3 +
                ' 4000 = 19000.
                If .Item("PGR1").Capturado Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    Total = .Item("PGR1").Total
                Else
                    Total = _
                        (.Item("PGR1").Total * SecRestantes) + oANUALES.Item("PGR1").AcumuladoMensual
                End If

                ' The test uses the period's own PGR1 total, not the projected monthly Total. A
                ' zero or negative period amount zeroes IMP1, CRED and SUBS even when earlier
                ' sequences accumulated pay.
                If .Item("PGR1").Total > 0 Then

                    ' All lookups are keyed by the projected monthly amount, not the period
                    ' amount, so the bracket matches the whole month.
                    oTABLAS_ISR = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Total)
                    oTABLAS_SUBS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Total)
                    oTABLAS_SUBS_MEN = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Total)

                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    Else

                        LimiteInferior = oTABLAS_ISR.LimiteInferior
                        CuotaFija = oTABLAS_ISR.CuotaFija
                        Excedente = oTABLAS_ISR.Excedente / 100

                        ' Tariff formula: the excess over the bracket's lower limit times the
                        ' percentage, plus the fixed fee. With Total 19000, lower limit 15000, 20
                        ' percent and fee 1000, this gives 4000 * 0.2 + 1000 = 1800.
                        Impuesto = (Total - LimiteInferior) * Excedente + CuotaFija

                        ' Subtracts tax already withheld earlier in the month, so only the part
                        ' still owed is spread over the remaining sequences.
                        .Item("IMP1").Total = Impuesto - oANUALES.Item("IMP1").AcumuladoMensual

                    End If

                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else

                        ' The credit is the fixed fee of table 115's bracket only. There is no
                        ' proportional part.
                        Credito115 = oTABLAS_SUBS_MEN.CuotaFija

                        .Item("CRED").Total = Credito115 - oANUALES.Item("CRED").AcumuladoMensual
                    End If

                    ' Spreads the remaining monthly amounts evenly across the remaining sequences,
                    ' and this includes captured IMP1 or CRED values. With 1800 still owed and 3
                    ' sequences left, IMP1 becomes 600 for this period.
                    .Item("IMP1").Total = .Item("IMP1").Total / SecRestantes
                    .Item("CRED").Total = .Item("CRED").Total / SecRestantes

                Else
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                    .Item("SUBS").Total = 0
                End If

                ' A positive net goes to 51 and a negative net to 51A, each clearing the other. A
                ' net of exactly zero matches neither branch, so both keep whatever Total they
                ' already had.
                ImporteMensual = .Item("IMP1").Total - .Item("CRED").Total
                If ImporteMensual > 0 Then
                    .Item("51").Total = ImporteMensual
                    .Item("51A").Total = 0
                ElseIf ImporteMensual < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = ImporteMensual
                End If

                ' A captured 51 takes the first nonzero of Cap1, Cap2, Cap3 and forces 51A to
                ' zero. If all three captures are zero, the computed 51 stays.
                If .Item("51").Capturado Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                    .Item("51A").Total = 0
                End If

                ' 51A is checked after 51, so when both are captured 51A wins and 51 ends at zero.
                If .Item("51A").Capturado Then
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                    .Item("51").Total = 0
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Delegates the whole calculation to CalculaISRNominaIncisoCMixto with the same collections
    ''' and the Operacion string. Unlike d_51_ISPT_Proyecta, a failure is only shown and is not
    ''' rethrown.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, Operacion As String)
        Try
            CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Converts the period's taxable pay to a monthly equivalent by days and applies tables 113,
    ''' 114 and 115 to that figure. It then scales each result back to the period's days and splits
    ''' the net between 51 and 51A. The scaling back (amount / DiasProyeccion * DiasNomina) is what
    ''' makes the monthly tables usable for a period of any length.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(mTRABAJADOR As CLS_TRABAJADORc,
                                               mPERIODO As CLS_PERIODO,
                                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim LimiteInferior As Double
        Dim CuotaFija As Double
        Dim Excedente As Double
        Dim Impuesto As Double

        Dim LimiteInferior114 As Double
        Dim CuotaFija114 As Double
        Dim Excedente114 As Double

        Dim Subsidio As Double
        Dim Subsidio114 As Double

        Dim LimiteInferior115 As Double
        Dim Credito115 As Double

        Dim Total As Double
        Dim ImporteMensual As Double
        Dim oTABLAS_ISR, oTABLAS_SUBS, oTABLAS_SUBS_MEN As CLS_TABLAS_IMPUESTOS

        Dim oTRABAJADOR As CLS_TRABAJADORc

        Dim DiasProyeccion As Double

        Try

            oTRABAJADOR = mTRABAJADOR

            With mCONCEPTOS

                DiasProyeccion = gPARAMS02.DiasProyecta
                DiasProyeccion = 30.4166

                Dim DiasNomina As Double
                ' Period days are worked days plus pending days. When both are zero, the Double
                ' divisions below yield Infinity or NaN rather than an exception, and that value
                ' reaches the table lookups.
                DiasNomina = .Item("DNOM").Total + .Item("DPEND").Total

                Dim Proyeccion As Double
                ' Example: 7000 of taxable pay over 14 days is 500 per day, which times
                ' DiasProyeccion gives the monthly-equivalent base.
                Proyeccion = (.Item("PGR1").Total / DiasNomina) * DiasProyeccion

                ' Unlike IMP1 below, these overrides are not gated on Capturado. Any nonzero
                ' capture replaces PGR1 and the projection is recomputed from it.
                If .Item("PGR1").Cap1 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    Proyeccion = (.Item("PGR1").Total / DiasNomina) * DiasProyeccion
                ElseIf .Item("PGR1").Cap2 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap2
                    Proyeccion = (.Item("PGR1").Total / DiasNomina) * DiasProyeccion
                ElseIf .Item("PGR1").Cap3 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap3
                    Proyeccion = (.Item("PGR1").Total / DiasNomina) * DiasProyeccion
                End If

                Dim oTABLAS_ISR113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Proyeccion)
                Dim oTABLAS_SUBS114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Proyeccion)
                Dim oTABLAS_SUBS_MEN115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Proyeccion)

                LimiteInferior = oTABLAS_ISR113.LimiteInferior
                CuotaFija = oTABLAS_ISR113.CuotaFija
                Excedente = oTABLAS_ISR113.Excedente / 100

                Impuesto = (Proyeccion - LimiteInferior) * Excedente + CuotaFija

                ' Same tariff formula as the projected method, but the monthly tax is converted
                ' back to the period's days, not divided by sequences.
                .Item("IMP1").Total = (Impuesto / DiasProyeccion) * DiasNomina

                If .Item("IMP1").Capturado Then
                    If .Item("IMP1").Cap1 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    ElseIf .Item("IMP1").Cap2 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap2
                    ElseIf .Item("IMP1").Cap3 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap3
                    End If
                End If

                LimiteInferior114 = oTABLAS_SUBS114.LimiteInferior
                CuotaFija114 = oTABLAS_SUBS114.CuotaFija
                Excedente114 = oTABLAS_SUBS114.Excedente / 100


                ' The subsidy multiplies the excess over table 114's lower limit by both table
                ' 113's rate and table 114's rate, adds table 114's fixed fee, then applies
                ' gPARAMS02.FactorSubcidio. SUBS keeps the factored part. SUBN keeps the
                ' remainder, so SUBS + SUBN equals the unfactored amount; with a factor of 0.8 and
                ' an amount of 100, SUBS is 80 and SUBN is 20, before scaling to period days.
                Subsidio = ((Proyeccion - LimiteInferior114) * Excedente * Excedente114 + CuotaFija114) * gPARAMS02.FactorSubcidio
                .Item("SUBS").Total = (Subsidio / DiasProyeccion) * DiasNomina
                .Item("SUBN").Total = ((Proyeccion - LimiteInferior114) * Excedente * Excedente114 + CuotaFija114 - Subsidio) / DiasProyeccion * DiasNomina


                Credito115 = oTABLAS_SUBS_MEN115.CuotaFija
                .Item("CRED").Total = (Credito115 / DiasProyeccion) * DiasNomina

                ' CRED overrides do not check Capturado, so any nonzero capture replaces the
                ' scaled table credit.
                If .Item("CRED").Cap1 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                ElseIf .Item("CRED").Cap2 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap2
                ElseIf .Item("CRED").Cap3 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap3
                End If

                ' Here both SUBS and CRED reduce the tax. A net of exactly zero falls into the
                ' Else branch, so 51 and 51A both end at zero.
                ImporteMensual = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)

                If ImporteMensual > 0 Then
                    .Item("51").Total = ImporteMensual
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    .Item("51A").Total = ImporteMensual
                End If

                ' Unlike d_51_ISPT_Proyecta, a captured 51 does not clear 51A. The 51A override
                ' below is also not gated on Capturado, so both concepts can end with nonzero
                ' totals.
                If .Item("51").Capturado Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                End If

                If .Item("51A").Cap1 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap1
                ElseIf .Item("51A").Cap2 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap2
                ElseIf .Item("51A").Cap3 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap3
                End If

            End With


        Catch ex As Exception
            ' The exception is shown but not rethrown, so the concepts keep any values written
            ' before the failure.
            MessageBox.Show("d_51_ISPT_SA_ (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    '*****************REGLAMENTO DE LEY ANTERIOR A 2014*****************************************************************
    Public Function d_51x_REGLAMENTO_86_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Computes the tax attributable to concepts 30, 21 and 29 by a marginal method. The tax on
        ' a 30-day salary base is compared with the tax on that base plus each concept's taxable
        ' amount prorated to 30 days. The resulting marginal rate is applied to the concept's full
        ' taxable amount, and the three results are summed into 51B.
        Dim oIMPUESTOS10 As New CLS_IMPUESTOS
        Dim oIMPUESTOS30 As New CLS_IMPUESTOS
        Dim oIMPUESTOS21 As New CLS_IMPUESTOS

        Try
            With mCONCEPTOS

                Dim AntesBaseGravable, DespuesBaseGravable, Diferencia As Double
                Dim AntesISRBaseGrav, DespuesISRBaseGrav As Double

                Dim Factor30, Factor21 As Double
                Dim ISRBase30, ISRBase21, ISRBase29 As Double


                Dim BaseGravBase10 As Double
                Dim DiasAguinaldo As Integer

                DiasAguinaldo = 30


                BaseGravBase10 = mTRABAJADOR.SueldoDiario * DiasAguinaldo

                ' Reference tax on the salary base alone. Each concept's share is measured as the
                ' increase over this value.
                oIMPUESTOS10.CalculoReglamento113SinSubsEmp_(BaseGravBase10)


                '*************** PRIMA DOMINICAL ***************

                '*************** II. ISR años anteriores Por Prima Dominical (Prima quinquenal/54.46).
                '*************** a) ISR por pagar del trabajador por la misma proporción de ingresos por Prima Dominical 

                If .Item("30").Reglamento = 86 Then

                    ' A captured 51B also wins at the end of the method, so this assignment only
                    ' affects ISRBase30 as an intermediate.
                    If .Item("51B").Capturado Then
                        ISRBase30 = .Item("51B").Cap1
                    Else

                        ' Worked case: taxable 3650 gives Factor30 = 3650 / 365 * 30 = 300. With a
                        ' base of 9000 the tax is taken at 9300. If that tax exceeds the base tax
                        ' by 60, the rate is 60 / 300 = 0.2 and ISRBase30 = 3650 * 0.2 = 730.
                        AntesBaseGravable = .Item("30").Total - .Item("EX30").Total
                        Factor30 = (AntesBaseGravable / 365) * DiasAguinaldo
                        DespuesBaseGravable = BaseGravBase10 + Factor30

                        oIMPUESTOS30.CalculoReglamento113SinSubsEmp_(DespuesBaseGravable)


                        '************ baseiva /(54.46) * Factor iva de ese sueldo 
                        AntesISRBaseGrav = oIMPUESTOS30.ISPT - oIMPUESTOS10.ISPT
                        ' A zero prorated amount would divide by zero, so the share is forced to
                        ' zero instead.
                        If Factor30 <> 0 Then
                            DespuesBaseGravable = AntesISRBaseGrav / Factor30
                            '************ baseiva /(54.46) * Factor iva de ese sueldo 
                            ISRBase30 = (AntesBaseGravable) * DespuesBaseGravable
                        Else
                            ISRBase30 = 0
                        End If

                        ' A nonzero capture on 890Z or 590Z suppresses the concept 30 share
                        ' entirely.
                        If (.Item("890Z").Capturado Or .Item("590Z").Capturado) And (.Item("890Z").Cap1 <> 0 Or .Item("590Z").Cap1 <> 0) Then
                            ISRBase30 = 0
                        End If

                    End If
                Else
                    ISRBase30 = 0
                End If


                '****************** b) ISR por pagar del trabajador por la misma proporción de ingresos por prima Vacacional 

                If .Item("21").Reglamento = 86 Then
                    ' Same marginal method as concept 30, but with no captured override and no
                    ' 890Z or 590Z check.
                    AntesBaseGravable = .Item("21").Total - .Item("EX21").Total
                    Factor21 = (AntesBaseGravable / 365) * DiasAguinaldo
                    DespuesBaseGravable = BaseGravBase10 + Factor21

                    oIMPUESTOS21.CalculoReglamento113SinSubsEmp_(DespuesBaseGravable)


                    '************ baseiva /(54.46) * Factor iva de ese sueldo 
                    AntesISRBaseGrav = oIMPUESTOS21.ISPT - oIMPUESTOS10.ISPT
                    If Factor21 <> 0 Then
                        DespuesBaseGravable = AntesISRBaseGrav / Factor21
                        '************ baseiva /(54.46) * Factor iva de ese sueldo 
                        ISRBase21 = AntesBaseGravable * DespuesBaseGravable
                    Else
                        ISRBase21 = 0
                    End If

                Else
                    ISRBase21 = 0
                End If


                '******* 3. Hora Extra
                If .Item("29").Reglamento = 86 Then
                    ' Concept 29 uses its whole Total with no exempt part subtracted. It reuses
                    ' oIMPUESTOS21 and Factor21; ISRBase21 has already been stored, so overwriting
                    ' them does not change it.
                    AntesBaseGravable = .Item("29").Total
                    Factor21 = (AntesBaseGravable / 365) * DiasAguinaldo
                    DespuesBaseGravable = BaseGravBase10 + Factor21

                    oIMPUESTOS21.CalculoReglamento113SinSubsEmp_(DespuesBaseGravable)


                    '************ baseiva /(54.46) * Factor iva de ese sueldo 
                    AntesISRBaseGrav = oIMPUESTOS21.ISPT - oIMPUESTOS10.ISPT
                    If Factor21 <> 0 Then
                        DespuesBaseGravable = AntesISRBaseGrav / Factor21
                        '************ baseiva /(54.46) * Factor iva de ese sueldo 
                        ISRBase29 = AntesBaseGravable * DespuesBaseGravable
                    Else
                        ISRBase29 = 0
                    End If
                Else
                    ISRBase29 = 0
                End If

                ' A captured 51B takes Cap1 as is. The computed sum is floored at zero because
                ' negative marginal differences could make it negative.
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    .Item("51B").Total = ISRBase30 + ISRBase21 + ISRBase29
                    If .Item("51B").Total < 0 Then .Item("51B").Total = 0
                End If

                ' Periods flagged IsEspecial but not IsEspecial2 carry no regular withholding or
                ' credit. This clearing only holds if it runs after the methods that fill 51, 51A,
                ' IMP1 and CRED, since they overwrite these totals.
                If mPERIODO.IsEspecial And mPERIODO.IsEspecial2 = False Then
                    .Item("51A").Total = 0
                    .Item("51").Total = 0
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("CLS_DRATEREL_514.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function


    '********************** INCAPACIDAD ACUMULABLE *******************************************
    'Incapacidad Riesgo Trabajo/*
    'Incapacidad Enfermedades Generales


    ' Anterior al 2014
    Function d_51xx_REGLAMENTO_79_(mTRABAJADOR As CLS_TRABAJADORc,
                            mPERIODO As CLS_PERIODO,
                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            mSALDOS As CLS_SALDOS_COLLECTION)

        ' Derives 51C from PGR3 at the worker's effective monthly tax rate. A captured 51C takes
        ' the first nonzero of Cap1, Cap2, Cap3, and unlike most methods here, all-zero captures
        ' set the total to zero rather than keeping a computed value.
        Dim Dias As Integer
        Dim Sueldo As Double
        Dim FactorISR As Double = 0
        Dim BaseGrava As Double

        Dim oIMPUESTOS As New CLS_IMPUESTOS
        Try

            Dim con As CLS_CONCEPTO

            con = mCONCEPTOS("51C")
            If con.Capturado Then
                If con.Cap1 <> 0 Then
                    con.Total = con.Cap1
                ElseIf con.Cap2 <> 0 Then
                    con.Total = con.Cap2
                ElseIf con.Cap3 <> 0 Then
                    con.Total = con.Cap3
                Else
                    con.Total = 0
                End If
            Else

                ' Month length (28 to 31) comes from the period's start date, so the monthly
                ' salary base varies with the calendar month.
                Dias = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Sueldo = mTRABAJADOR.SueldoDiario * Dias

                oIMPUESTOS.CalculoReglamento113SinSubsEmp_(Sueldo)

                ' Effective rate, meaning tax divided by salary. With a salary of 9000 and tax of
                ' 900 the rate is 0.1, and PGR3 of 2000 then gives 200. A zero daily salary makes
                ' this 0/0, which is NaN in Double arithmetic.
                FactorISR = oIMPUESTOS.ISPT / Sueldo

                BaseGrava = mCONCEPTOS("PGR3").Total * FactorISR

                ' A negative result is moved to concept 800 as a positive amount and 51C is set to
                ' zero; otherwise 800 is left untouched.
                If BaseGrava < 0 Then
                    mCONCEPTOS("800").Total = BaseGrava * -1
                    con.Total = 0
                Else
                    con.Total = BaseGrava
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

#End Region


#Region "ISPT Anual"

    ''' <summary>
    ''' Routes a captured annual adjustment by sign. A negative Cap1 goes to 890Z as a positive
    ''' amount (for example, -250 becomes 250), and a positive Cap1 goes to 590Z. The concept that
    ''' is not chosen keeps its previous Total.
    ''' </summary>
    Function d_51D_AjusteAnualIspt(mTRABAJADOR As CLS_TRABAJADORc,
                               mPERIODO As CLS_PERIODO,
                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               mANUALES As CLS_COLLECTION_CONCEPTOS,
                               mSALDOS As CLS_SALDOS_COLLECTION,
                               mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                Dim Concepto As CLS_CONCEPTO
                Concepto = .Item("51D")

                If Concepto.Capturado Then
                    If Concepto.Cap1 <> 0 Then
                        If Concepto.Cap1 < 0 Then
                            .Item("890Z").Total = Concepto.Cap1 * -1
                        ElseIf Concepto.Cap1 > 0 Then
                            .Item("590Z").Total = Concepto.Cap1
                        End If
                    End If

                    ' Clearing the capture makes the routing happen only once: a later call sees
                    ' Capturado False and does nothing. d_51D_ISR_AJUSTE_ANUAL_ also tests this
                    ' flag, so calling it after this method leaves 51D at zero.
                    .Item("51D").Cap1 = 0
                    .Item("51D").Cap2 = 0
                    .Item("51D").Cap3 = 0

                    .Item("51D").Total = 0
                    .Item("51D").Exento = 0
                    .Item("51D").Capturado = False
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Concepto 51B Ajuste de ISPT"

    ''' <summary>
    ''' Overrides 51B with the first nonzero capture regardless of Capturado. When all captures are
    ''' zero, the Total set earlier, for example by d_51x_REGLAMENTO_86_, is kept.
    ''' </summary>
    Function d_51B_AJUSTE_ISPT_(mTRABAJADOR As CLS_TRABAJADORc,
                                mPERIODO As CLS_PERIODO,
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("51B").Cap1 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap1
                ElseIf .Item("51B").Cap2 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap2
                ElseIf .Item("51B").Cap3 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap3
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try

    End Function

#End Region


#Region "Concepto 51C Ajuste de credito"

    Function d_51C_AJUSTE_CREDITO_(mTRABAJADOR As CLS_TRABAJADORc,
                               mPERIODO As CLS_PERIODO,
                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            ' A captured 51C takes Cap1, or zero when Cap1 is zero. Balances are consulted only
            ' when there is no capture and a balance collection was supplied.
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            ElseIf mSALDOS IsNot Nothing Then
                Dim saldo As CLS_SALDOS
                Dim Recargo As Double

                ' For each 51C balance, the installment is the discount when the balance exceeds
                ' it; otherwise the whole remaining balance is taken. Balance 1000 with discount
                ' 300 adds 300 and leaves 700; balance 200 with discount 300 adds 200 and leaves
                ' 0. Total is added to, not reset, and Saldo keeps only the last matching
                ' balance's remainder.
                For Each saldo In mSALDOS
                    If saldo.ClaveConcepto = "51C" Then
                        Recargo = (saldo.Saldo - saldo.Descuento)
                        mCONCEPTOS("51C").Total += IIf(Recargo > 0, saldo.Descuento, saldo.Saldo)
                        mCONCEPTOS("51C").Saldo = IIf(Recargo > 0, Recargo, 0)
                    End If
                Next
            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try

    End Function


#End Region

#Region "Concepto 51E Complemento al Subsidio Empleo"

    Function d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR As CLS_TRABAJADORc,
                                             mPERIODO As CLS_PERIODO,
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             mSALDOS As CLS_SALDOS_COLLECTION,
                                             mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS
                ' Override only: with no nonzero capture, 51E keeps whatever Total it already had,
                ' since nothing is computed here.
                If .Item("51E").Cap1 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap1
                ElseIf .Item("51E").Cap2 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap2
                ElseIf .Item("51E").Cap3 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Bloque Nuevo 2014 ISR y RS y demas impuestos indirectos"

    ''' <summary>
    ''' These methods share one pattern: a captured value sets the Total from Cap1, and Exento and
    ''' Gravado are zeroed even when nothing is captured, so the concept never contributes exempt or
    ''' taxable amounts. When nothing is captured, the existing Total is left as it is.
    ''' </summary>
    Function d_51B_ISR_RLISR_ART_148142_(mTRABAJADOR As CLS_TRABAJADORc,
                                         mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         mSALDOS As CLS_SALDOS_COLLECTION,
                                         mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51B").Capturado Then .Item("51B").Total = .Item("51B").Cap1
                .Item("51B").Exento = 0
                .Item("51B").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same capture-and-zero pattern as 51B, applied to 51C.
    ''' </summary>
    Function d_51C_ISR_INDEM_(mTRABAJADOR As CLS_TRABAJADORc,
                              mPERIODO As CLS_PERIODO,
                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              mANUALES As CLS_COLLECTION_CONCEPTOS,
                              mSALDOS As CLS_SALDOS_COLLECTION,
                              mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51C").Capturado Then .Item("51C").Total = .Item("51C").Cap1
                .Item("51C").Exento = 0
                .Item("51C").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only sees a capture if d_51D_AjusteAnualIspt has not already cleared it in the same run.
    ''' </summary>
    Function d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR As CLS_TRABAJADORc,
                                     mPERIODO As CLS_PERIODO,
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     mSALDOS As CLS_SALDOS_COLLECTION,
                                     mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51D").Capturado Then .Item("51D").Total = .Item("51D").Cap1
                .Item("51D").Exento = 0
                .Item("51D").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-and-zero pattern, applied to 51E; unlike d_51E_ComplementoSubsidioEmpleo, only
    ''' Cap1 is used.
    ''' </summary>
    Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(mTRABAJADOR As CLS_TRABAJADORc,
                                               mPERIODO As CLS_PERIODO,
                                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               mSALDOS As CLS_SALDOS_COLLECTION,
                                               mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51E").Capturado Then .Item("51E").Total = .Item("51E").Cap1
                .Item("51E").Exento = 0
                .Item("51E").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function

    'negativo
    Function d_51G_ISR_HONORARIOS_(mTRABAJADOR As CLS_TRABAJADORc,
                                   mPERIODO As CLS_PERIODO,
                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   mSALDOS As CLS_SALDOS_COLLECTION,
                                   mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim Concepto As Double

                ' Always computed from 01A with no capture check, and Exento and Gravado are left
                ' as they were. For 01A of 10000, 51G is 1000.
                Concepto = .Item("01A").Total * 0.1

                .Item("51G").Total = Concepto
            End With
        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    'positivo
    Function d_51H_ISR_RET_HON_ASIMILABL_(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          mSALDOS As CLS_SALDOS_COLLECTION,
                                          mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Same capture-and-zero pattern, applied to 51H.
                If .Item("51H").Capturado Then .Item("51H").Total = .Item("51H").Cap1
                .Item("51H").Exento = 0
                .Item("51H").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-and-zero pattern, applied to 51I.
    ''' </summary>
    Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(mTRABAJADOR As CLS_TRABAJADORc,
                               mPERIODO As CLS_PERIODO,
                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               mANUALES As CLS_COLLECTION_CONCEPTOS,
                               mSALDOS As CLS_SALDOS_COLLECTION,
                               mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51I").Capturado Then .Item("51I").Total = .Item("51I").Cap1
                .Item("51I").Exento = 0
                .Item("51I").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function

    'negativo
    Function d_51J_IVA_CAUSADO_HONORARIOS_(mTRABAJADOR As CLS_TRABAJADORc,
                                           mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           mSALDOS As CLS_SALDOS_COLLECTION,
                                           mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51J").Capturado Then
                    .Item("51J").Total = .Item("51J").Cap1
                Else
                    ' Stored as a negative amount: 01A of 10000 gives -1600.
                    .Item("51J").Total = .Item("01A").Total * 0.16 * -1
                End If
                .Item("51J").Exento = 0
                .Item("51J").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    'positivo
    Function d_51F_IVA_RETENIDO_(mTRABAJADOR As CLS_TRABAJADORc,
                                 mPERIODO As CLS_PERIODO,
                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 mANUALES As CLS_COLLECTION_CONCEPTOS,
                                 mSALDOS As CLS_SALDOS_COLLECTION,
                                 mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51F").Capturado Then
                    .Item("51F").Total = .Item("51F").Cap1
                Else
                    ' Reads 51J's Total, so 51J must be computed first in the run or a stale value
                    ' is used. Dividing by 3, doubling and negating turns -1600 into about
                    ' 1066.67, so 51F is positive while 51J is negative.
                    .Item("51F").Total = .Item("51J").Total / 3 * 2 * -1
                End If
                .Item("51F").Exento = 0
                .Item("51F").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function

#End Region


End Class
