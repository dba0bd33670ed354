' Calculates payroll concept totals for one worker and period: flat pass-throughs of manually
' captured amounts, two tax computations under regulation 86 and regulation 79, and day counts for
' absences, permits, lateness, suspensions and incapacities taken from shared in-memory tables.
' Every method takes the worker, the period and the concept collection, and writes its result into
' the Total (and for day counts also Cap1) of one concept keyed by code. When a concept is flagged
' Capturado, its captured Cap1 wins and nothing is computed. The tax methods read the Totals of
' other concepts (08A, 31, EX31, 31A, PGR3), so those must already be computed when they run.
' Errors are shown in a message box and swallowed, so one failing concept does not stop the
' caller.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_DISENOS
    Implements I_FORMULARIO


    ''' <summary>
    ''' Copies the captured amount of concept 68 into its Total; when nothing was captured, Total
    ''' keeps whatever value it already had. The methods for concepts 84, 85 and 86 below follow the
    ''' same pattern.
    ''' </summary>
    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                ' Capturado marks a value entered by hand; Cap1 holds that value and becomes the
                ' concept's result as-is.
                If (.Item("68").Capturado) Then
                    .Item("68").Total = .Item("68").Cap1
                End If

            End With

        Catch ex As Exception
            ' The exception is reported with the method name as prefix and then swallowed, so the
            ' caller continues with the next concept and this Total stays unchanged.
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Same pass-through as concept 68, for concept 84: captured Cap1 becomes Total, otherwise
    ''' Total is left alone.
    ''' </summary>
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If (.Item("84").Capturado) Then
                    .Item("84").Total = .Item("84").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Same pass-through for concept 85.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If (.Item("85").Capturado) Then
                    .Item("85").Total = .Item("85").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pass-through for concept 86.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If (.Item("86").Capturado) Then
                    .Item("86").Total = .Item("86").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the tax attributed to the aguinaldo (08A) and vacation (31, 31A) concepts under
    ''' regulation 86 and stores it in 51B. Each amount is spread to a monthly share, added to a
    ''' monthly salary, and taxed at the marginal rate this extra share causes; that rate is then
    ''' applied to the full amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Dim dias As Integer

        Dim mPercep As Double

        Dim mPercep2 As Double

        Dim mImporteISP As Double

        Dim mImporteISP2 As Double


        Dim Imp As New CLS_IMPUESTOS

        Dim Imp2 As New CLS_IMPUESTOS

        Dim Imp3 As New CLS_IMPUESTOS


        Dim results As Double


        Try

            With mCONCEPTOS

                'CALCULO DE DIAS DELMES
                dias = System.DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))

                ' The base monthly income is always daily salary times 30, independent of the
                ' month length; e.g. SueldoDiario 300 gives 9000.
                mPercep = (mTRABAJADOR.SueldoDiario * 30)

                Dim ISP1 As Double = 0

                Dim mAguinaldoISP As Double = 0
                Dim mVacacionesISP As Double = 0

                ' Imp keeps the tax on the base income alone; each later comparison subtracts its
                ' ISPT to isolate the extra tax caused by an added amount.
                Imp.CalculoReglamento113SinSubsEmp_(mPercep)


                ' A captured 51B replaces the whole computation.
                If (.Item("51B").Capturado) Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else

                    ' The aguinaldo only contributes when its concept is configured with
                    ' Reglamento 86; otherwise its share is zero.
                    If (CType(.Item("08A"), CLS_CONCEPTO).Reglamento = 86) Then

                        'aguinaldo

                        mImporteISP = CType(.Item("08A"), CLS_CONCEPTO).Total

                        ' Converts the annual amount to a monthly share: a 3650 aguinaldo gives
                        ' 3650 / 365 * 30.4 = 304, and mPercep2 then becomes 9000 + 304 = 9304.
                        results = mImporteISP / 365 * 30.4

                        mPercep2 = mPercep + results

                        Imp2.CalculoReglamento113SinSubsEmp_(mPercep2)

                        ' Extra tax caused only by the added monthly share, because both runs use
                        ' the same tax routine and differ only by results.
                        mImporteISP2 = Imp2.ISPT - Imp.ISPT

                        ' Guards the division when the amount is zero, leaving that part of the
                        ' tax at zero.
                        If (results <> 0) Then

                            ISP1 = mImporteISP2 / results

                            ' ISP1 is the marginal rate of the share; e.g. an extra tax of 30.4 on
                            ' a 304 share gives 0.1, and 3650 * 0.1 = 365 is attributed to the
                            ' aguinaldo.
                            mAguinaldoISP = mImporteISP * ISP1

                        Else

                            mAguinaldoISP = 0

                        End If

                    Else

                        mAguinaldoISP = 0

                    End If

                    ' Vacations use the Total of 31 minus the Total of EX31, so only the net
                    ' amount goes through the same marginal-rate steps as the aguinaldo.
                    If (.Item("31").Reglamento = 86) Then

                        'vacaciones
                        mImporteISP = CType(.Item("31").Total - .Item("EX31").Total, Double)

                        results = mImporteISP / 365 * 30.4

                        mPercep2 = mPercep + results

                        ' Imp2 is reused: each call recomputes its ISPT for the new mPercep2, so
                        ' the value from the aguinaldo step is overwritten before this
                        ' subtraction.
                        Imp2.CalculoReglamento113SinSubsEmp_(mPercep2)

                        mImporteISP2 = Imp2.ISPT - Imp.ISPT

                        If (results <> 0) Then

                            ISP1 = mImporteISP2 / results


                            ' Accumulates with += because both vacation concepts add into the same
                            ' mVacacionesISP, which starts at 0.
                            mVacacionesISP += mImporteISP * ISP1

                        Else

                            mVacacionesISP += 0

                        End If

                    Else

                        mVacacionesISP += 0

                    End If

                    'vacaciones no gozadas

                    If (.Item("31A").Reglamento = 86) Then

                        ' Unused vacations (31A) are taken at their full Total, with no exempt
                        ' part subtracted, and then added to the same vacation tax.
                        mImporteISP = CType(.Item("31A").Total, Double)
                        results = mImporteISP / 365 * 30.4
                        mPercep2 = mPercep + results

                        Imp2.CalculoReglamento113SinSubsEmp_(mPercep2)
                        mImporteISP2 = Imp2.ISPT - Imp.ISPT

                        If (results <> 0) Then

                            ISP1 = mImporteISP2 / results

                            mVacacionesISP += mImporteISP * ISP1

                        Else

                            mVacacionesISP += 0

                        End If

                    Else

                        mVacacionesISP += 0

                    End If


                    ' The stored result is the sum of the vacation and aguinaldo taxes computed
                    ' above; each part is zero when its concept was skipped.
                    .Item("51B").Total = (mVacacionesISP) + (mAguinaldoISP)

                    ' A negative sum, which a negative tax difference or net amount could produce,
                    ' is stored as 0.
                    If .Item("51B").Total < 0 Then .Item("51B").Total = 0

                End If

            End With

        Catch ex As Exception
            ' Reports and swallows the error; 51B may then hold a partial or earlier value.
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the tax for 51C under regulation 79 by taking the effective tax rate of one month
    ''' of salary and applying it to the Total of PGR3. mSALDOS is accepted but not read here.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim dias As Integer

        Dim mPTUCausado As Double
        Dim mPorcISP As Double = 0.0F

        Dim mPTUISP As Double

        Dim Imp As New CLS_IMPUESTOS

        Try

            ' The With block targets 51C directly, so the bare .Capturado, .Cap1 and .Total lines
            ' refer to that concept only.
            With mCONCEPTOS.Item("51C")
                If (.Capturado) Then
                    .Total = .Cap1
                Else

                    'CALCULO DE DIAS DELMES
                    dias = System.DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
                    ' Here the month length counts: the month of FechaInicial sets dias, so a
                    ' 31-day month with SueldoDiario 300 gives 9300.
                    mPTUCausado = (mTRABAJADOR.SueldoDiario * dias)

                    ' Uses CalculoReglamento113_, not the SinSubsEmp_ variant used by the
                    ' regulation 86 method above.
                    Imp.CalculoReglamento113_(mPTUCausado)
                    ' Average rate of the monthly salary; e.g. a tax of 930 on 9300 gives 0.1.
                    mPorcISP = Imp.ISPT / mPTUCausado

                    ' The rate is applied to the PGR3 Total, which must already be computed; with
                    ' PGR3 = 5000 and rate 0.1 the result is 500.
                    mPTUISP = mCONCEPTOS.Item("PGR3").Total * mPorcISP
                    .Total = mPTUISP

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pass-through for DAGU: a captured Cap1 becomes the Total, otherwise nothing is written.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("DAGU").Capturado) Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pass-through for DPTU, same as DAGU.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("DPTU").Capturado) Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts unjustified absences (tipo 'F') for the worker within the period window and stores
    ''' the count in DIASF. Being Overridable, a derived class can replace this rule.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                                   ByVal mPERIODO As CLS_PERIODO,
                                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Dim dias As Integer = 0
        Dim strWHERE As String
        Dim fechaInicial As Date
        Dim fechaFinal As Date

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If (.Item("DIASF").Capturado) Then
                        .Item("DIASF").Total = .Item("DIASF").Cap1
                    ElseIf (gPARAMS02.PagoVigencia = "NO") Then
                        ' TipoCorteAusentismo "A" selects the period's cut-off range
                        ' (FechaCorteInicial to FechaCorteFinal); any other value uses the regular
                        ' period dates.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            fechaInicial = mPERIODO.FechaCorteInicial
                            fechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            fechaInicial = mPERIODO.FechaInicial
                            fechaFinal = mPERIODO.FechaFinal
                        End If
                        ' When the worker's last movement falls inside the window, counting starts
                        ' at that date, so earlier records are skipped; e.g. window 1 to 15 with
                        ' FechaUltimoMov on day 10 counts days 10 to 15.
                        If (Date.Compare(mTRABAJADOR.FechaUltimoMov, fechaInicial) >= 0 And Date.Compare(mTRABAJADOR.FechaUltimoMov, fechaFinal) <= 0) Then
                            fechaInicial = mTRABAJADOR.FechaUltimoMov
                        End If
                        ' Single quotes in the worker key are doubled so the key stays inside the
                        ' filter's string literal; both date bounds are inclusive.
                        strWHERE = "(cve146='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") &
                                    "') and (fha194>='" & Format(fechaInicial, "dd/MM/yyyy") &
                                    "' and fha194<='" & Format(fechaFinal, "dd/MM/yyyy") &
                                    "') and (tipo ='F')"
                        ' Each matching row counts as one day, so the result is the number of rows
                        ' found in gdtFALTAS.
                        dias = gdtFALTAS.Select(strWHERE).Length
                        ' For payroll type "1" the count is capped at 6; e.g. 8 matching rows
                        ' store 6.
                        If mTRABAJADOR.ClaveTipoNomina.Trim() = "1" And dias > 6 Then dias = 6
                        ' Cap1 is written as well as Total, so later readers of Cap1 see the
                        ' counted value.
                        .Item("DIASF").Cap1 = dias
                        .Item("DIASF").Total = dias
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts paternity permit rows (tipo 'PP') from gdtAUSENTISMOSc into DPXP. Unlike the other
    ''' counters, this one does not check PagoVigencia and does not cap the count.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                                    ByVal mPERIODO As CLS_PERIODO,
                                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim dias As Integer = 0
        Dim strWHERE As String
        Dim fechaInicial As Date
        Dim fechaFinal As Date

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If (.Item("DPXP").Capturado) Then
                        .Item("DPXP").Total = .Item("DPXP").Cap1
                    Else
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            fechaInicial = mPERIODO.FechaCorteInicial
                            fechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            fechaInicial = mPERIODO.FechaInicial
                            fechaFinal = mPERIODO.FechaFinal
                        End If
                        If (Date.Compare(mTRABAJADOR.FechaUltimoMov, fechaInicial) >= 0 And Date.Compare(mTRABAJADOR.FechaUltimoMov, fechaFinal) <= 0) Then
                            fechaInicial = mTRABAJADOR.FechaUltimoMov
                        End If
                        ' Same filter shape as the absence counters, with the same inclusive
                        ' window and the start moved to FechaUltimoMov.
                        strWHERE = "(cve146='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") &
                                    "') and (fha194>='" & Format(fechaInicial, "dd/MM/yyyy") &
                                    "' and fha194<='" & Format(fechaFinal, "dd/MM/yyyy") &
                                    "') and (tipo ='PP')"
                        dias = gdtAUSENTISMOSc.Select(strWHERE).Length
                        .Item("DPXP").Cap1 = dias
                        .Item("DPXP").Total = dias
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts general illness incapacity rows (tipo 'I', clasificacion 'E') from gdtINCAPACIDADES
    ''' into DINCAP, only when PagoVigencia is "NO" and nothing was captured.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                                   ByVal mPERIODO As CLS_PERIODO,
                                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim dias As Integer = 0
        Dim strWHERE As String
        Dim fechaInicial As Date
        Dim fechaFinal As Date

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If (.Item("DINCAP").Capturado) Then
                        .Item("DINCAP").Total = .Item("DINCAP").Cap1
                    ElseIf (gPARAMS02.PagoVigencia = "NO") Then
                        ' Incapacities follow TipoCorteIncapacidades, a setting separate from the
                        ' one for absences, so the two can use different windows.
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            fechaInicial = mPERIODO.FechaCorteInicial
                            fechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            fechaInicial = mPERIODO.FechaInicial
                            fechaFinal = mPERIODO.FechaFinal
                        End If
                        If (Date.Compare(mTRABAJADOR.FechaUltimoMov, fechaInicial) >= 0 And Date.Compare(mTRABAJADOR.FechaUltimoMov, fechaFinal) <= 0) Then
                            fechaInicial = mTRABAJADOR.FechaUltimoMov
                        End If
                        ' gdtINCAPACIDADES uses the columns CLAVE_TRABAJADOR and FECHA instead of
                        ' the absence table's columns; each matching row counts as one day, with
                        ' no cap.
                        strWHERE = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") &
                                    "') and (FECHA>='" & Format(fechaInicial, "dd/MM/yyyy") &
                                    "' and FECHA<='" & Format(fechaFinal, "dd/MM/yyyy") &
                                    "') and (tipo ='I') and (clasificacion = 'E')"
                        dias = gdtINCAPACIDADES.Select(strWHERE).Length
                        .Item("DINCAP").Cap1 = dias
                        .Item("DINCAP").Total = dias
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same as DINCAP but for clasificacion 'M', stored in DIASM.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                                       ByVal mPERIODO As CLS_PERIODO,
                                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim dias As Integer = 0
        Dim strWHERE As String
        Dim fechaInicial As Date
        Dim fechaFinal As Date

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If (.Item("DIASM").Capturado) Then
                        .Item("DIASM").Total = .Item("DIASM").Cap1
                    ElseIf (gPARAMS02.PagoVigencia = "NO") Then
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            fechaInicial = mPERIODO.FechaCorteInicial
                            fechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            fechaInicial = mPERIODO.FechaInicial
                            fechaFinal = mPERIODO.FechaFinal
                        End If
                        If (Date.Compare(mTRABAJADOR.FechaUltimoMov, fechaInicial) >= 0 And Date.Compare(mTRABAJADOR.FechaUltimoMov, fechaFinal) <= 0) Then
                            fechaInicial = mTRABAJADOR.FechaUltimoMov
                        End If
                        ' Only the clasificacion value differs from the DINCAP filter.
                        strWHERE = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") &
                                    "') and (FECHA>='" & Format(fechaInicial, "dd/MM/yyyy") &
                                    "' and FECHA<='" & Format(fechaFinal, "dd/MM/yyyy") &
                                    "') and (tipo ='I') and (clasificacion = 'M')"
                        dias = gdtINCAPACIDADES.Select(strWHERE).Length
                        .Item("DIASM").Cap1 = dias
                        .Item("DIASM").Total = dias
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same as DINCAP but for clasificacion 'T', stored in DIAST.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                                       ByVal mPERIODO As CLS_PERIODO,
                                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim dias As Integer = 0
        Dim strWHERE As String
        Dim fechaInicial As Date
        Dim fechaFinal As Date

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If (.Item("DIAST").Capturado) Then
                        .Item("DIAST").Total = .Item("DIAST").Cap1
                    ElseIf (gPARAMS02.PagoVigencia = "NO") Then
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            fechaInicial = mPERIODO.FechaCorteInicial
                            fechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            fechaInicial = mPERIODO.FechaInicial
                            fechaFinal = mPERIODO.FechaFinal
                        End If
                        If (Date.Compare(mTRABAJADOR.FechaUltimoMov, fechaInicial) >= 0 And Date.Compare(mTRABAJADOR.FechaUltimoMov, fechaFinal) <= 0) Then
                            fechaInicial = mTRABAJADOR.FechaUltimoMov
                        End If
                        ' Inclusive date range and tipo 'I', as in the other incapacity counters.
                        strWHERE = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") &
                                    "') and (FECHA>='" & Format(fechaInicial, "dd/MM/yyyy") &
                                    "' and FECHA<='" & Format(fechaFinal, "dd/MM/yyyy") &
                                    "') and (tipo ='I') and (clasificacion = 'T')"
                        dias = gdtINCAPACIDADES.Select(strWHERE).Length
                        .Item("DIAST").Cap1 = dias
                        .Item("DIAST").Total = dias
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts tipo 'O' rows from gdtFALTAS into DIASO, with the same window rules and the same cap
    ''' of 6 for payroll type "1" as DIASF.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                                    ByVal mPERIODO As CLS_PERIODO,
                                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim dias As Integer = 0
        Dim strWHERE As String
        Dim fechaInicial As Date
        Dim fechaFinal As Date

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If (.Item("DIASO").Capturado) Then
                        .Item("DIASO").Total = .Item("DIASO").Cap1
                    ElseIf (gPARAMS02.PagoVigencia = "NO") Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            fechaInicial = mPERIODO.FechaCorteInicial
                            fechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            fechaInicial = mPERIODO.FechaInicial
                            fechaFinal = mPERIODO.FechaFinal
                        End If
                        If (Date.Compare(mTRABAJADOR.FechaUltimoMov, fechaInicial) >= 0 And Date.Compare(mTRABAJADOR.FechaUltimoMov, fechaFinal) <= 0) Then
                            fechaInicial = mTRABAJADOR.FechaUltimoMov
                        End If
                        strWHERE = "(cve146='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") &
                                    "') and (fha194>='" & Format(fechaInicial, "dd/MM/yyyy") &
                                    "' and fha194<='" & Format(fechaFinal, "dd/MM/yyyy") &
                                    "') and (tipo ='O')"
                        dias = gdtFALTAS.Select(strWHERE).Length
                        ' Same cap as DIASF: at most 6 days when ClaveTipoNomina is "1".
                        If mTRABAJADOR.ClaveTipoNomina.Trim() = "1" And dias > 6 Then dias = 6
                        .Item("DIASO").Cap1 = dias
                        .Item("DIASO").Total = dias
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts unpaid permit rows (tipo 'P') from gdtFALTAS into DIASP, following the DIASF rules.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                                   ByVal mPERIODO As CLS_PERIODO,
                                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim dias As Integer = 0
        Dim strWHERE As String
        Dim fechaInicial As Date
        Dim fechaFinal As Date

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If (.Item("DIASP").Capturado) Then
                        .Item("DIASP").Total = .Item("DIASP").Cap1
                    ElseIf (gPARAMS02.PagoVigencia = "NO") Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            fechaInicial = mPERIODO.FechaCorteInicial
                            fechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            fechaInicial = mPERIODO.FechaInicial
                            fechaFinal = mPERIODO.FechaFinal
                        End If
                        If (Date.Compare(mTRABAJADOR.FechaUltimoMov, fechaInicial) >= 0 And Date.Compare(mTRABAJADOR.FechaUltimoMov, fechaFinal) <= 0) Then
                            fechaInicial = mTRABAJADOR.FechaUltimoMov
                        End If
                        strWHERE = "(cve146='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") &
                                    "') and (fha194>='" & Format(fechaInicial, "dd/MM/yyyy") &
                                    "' and fha194<='" & Format(fechaFinal, "dd/MM/yyyy") &
                                    "') and (tipo ='P')"
                        dias = gdtFALTAS.Select(strWHERE).Length
                        ' Same cap of 6 for payroll type "1".
                        If mTRABAJADOR.ClaveTipoNomina.Trim() = "1" And dias > 6 Then dias = 6
                        .Item("DIASP").Cap1 = dias
                        .Item("DIASP").Total = dias
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts lateness rows (tipo 'R') from gdtFALTAS into DIASR; each late record counts as one,
    ''' capped at 6 for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                                   ByVal mPERIODO As CLS_PERIODO,
                                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Dim dias As Integer = 0
        Dim strWHERE As String
        Dim fechaInicial As Date
        Dim fechaFinal As Date

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If (.Item("DIASR").Capturado) Then
                        .Item("DIASR").Total = .Item("DIASR").Cap1
                    ElseIf (gPARAMS02.PagoVigencia = "NO") Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            fechaInicial = mPERIODO.FechaCorteInicial
                            fechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            fechaInicial = mPERIODO.FechaInicial
                            fechaFinal = mPERIODO.FechaFinal
                        End If
                        If (Date.Compare(mTRABAJADOR.FechaUltimoMov, fechaInicial) >= 0 And Date.Compare(mTRABAJADOR.FechaUltimoMov, fechaFinal) <= 0) Then
                            fechaInicial = mTRABAJADOR.FechaUltimoMov
                        End If
                        strWHERE = "(cve146='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") &
                                    "') and (fha194>='" & Format(fechaInicial, "dd/MM/yyyy") &
                                    "' and fha194<='" & Format(fechaFinal, "dd/MM/yyyy") &
                                    "') and (tipo ='R')"
                        dias = gdtFALTAS.Select(strWHERE).Length
                        If mTRABAJADOR.ClaveTipoNomina.Trim() = "1" And dias > 6 Then dias = 6
                        .Item("DIASR").Cap1 = dias
                        .Item("DIASR").Total = dias
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts suspension rows (tipo 'S') from gdtFALTAS into DIASS, with the same window,
    ''' start-date and PagoVigencia rules as DIASF.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                                   ByVal mPERIODO As CLS_PERIODO,
                                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim dias As Integer = 0
        Dim strWHERE As String
        Dim fechaInicial As Date
        Dim fechaFinal As Date

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If (.Item("DIASS").Capturado) Then
                        .Item("DIASS").Total = .Item("DIASS").Cap1
                    ElseIf (gPARAMS02.PagoVigencia = "NO") Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            fechaInicial = mPERIODO.FechaCorteInicial
                            fechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            fechaInicial = mPERIODO.FechaInicial
                            fechaFinal = mPERIODO.FechaFinal
                        End If
                        If (Date.Compare(mTRABAJADOR.FechaUltimoMov, fechaInicial) >= 0 And Date.Compare(mTRABAJADOR.FechaUltimoMov, fechaFinal) <= 0) Then
                            fechaInicial = mTRABAJADOR.FechaUltimoMov
                        End If
                        strWHERE = "(cve146='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") &
                                    "') and (fha194>='" & Format(fechaInicial, "dd/MM/yyyy") &
                                    "' and fha194<='" & Format(fechaFinal, "dd/MM/yyyy") &
                                    "') and (tipo ='S')"
                        dias = gdtFALTAS.Select(strWHERE).Length
                        ' Same cap of 6 for payroll type "1".
                        If mTRABAJADOR.ClaveTipoNomina.Trim() = "1" And dias > 6 Then dias = 6
                        .Item("DIASS").Cap1 = dias
                        .Item("DIASS").Total = dias
                    End If
                End With
            End With

        Catch ex As Exception
            ' Reports and swallows the error; DIASS then keeps its previous Cap1 and Total.
            MessageBox.Show("c_DIASS_DiasSuspendido : " & ex.Message)
        End Try
    End Function

End Class
