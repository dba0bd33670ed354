' Fills the Total, and for day counts also Cap1, of single concepts in a worker's concept
' collection for one period, one concept per method. Every method first checks whether its concept
' was captured and, if so, copies the captured Cap1 into Total; only otherwise does it derive a
' value. The two tax-based methods derive an amount from the worker's daily wage through
' CLS_IMPUESTOS and read totals of other concepts (08A, 31, EX31, 31A, PGR3), so those concepts
' must already be calculated when these run. The day-count methods count matching rows in the
' global tables gdtFALTAS, gdtAUSENTISMOSc and gdtINCAPACIDADES for the worker within a date
' window chosen by gPARAMS02 settings, then cap the count by period category or payroll type. Any
' exception is shown in a message box and swallowed, and since no function has a Return, callers
' always receive Nothing.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_CALCULO_APG
Imports LORVAVEX.ESPIRIT.MOD_CALCULO_ISR_APG

Partial Public Class CLS_PM_BAQ
    Implements I_FORMULARIO


    ''' <summary>
    ''' Copies the captured amount of concept 84 into its Total; when 84 is not captured nothing is
    ''' computed and Total keeps whatever value it already had. The worker and period parameters
    ''' follow the signature shared by every method here.
    ''' </summary>
    Public Function d_84_DUPLICADO_GAFETE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("84").Capturado Then
                    .Item("84").Total = .Item("84").Cap1
                End If
            End With


        Catch ex As Exception
            ' The error is only shown, not rethrown, so the caller continues as if the method had
            ' succeeded.
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-only rule as concept 84, applied to concept 85.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("85").Capturado Then
                    .Item("85").Total = .Item("85").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-only rule as concept 84, applied to concept 86.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("86").Capturado Then
                    .Item("86").Total = .Item("86").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes concept 51B as the extra tax caused by items paid on top of the monthly salary, for
    ''' each of 08A, 31 and 31A whose Reglamento is 86. Each amount is turned into a monthly share
    ''' (amount / 365 * 30.4), tax is computed on salary plus that share, the tax on salary alone is
    ''' subtracted, and the resulting marginal rate is applied to the full amount. Example: amount
    ''' 3650 gives share 304; salary tax 1000 and tax with share 1060 give rate 60 / 304 ≈ 0.1974,
    ''' contribution ≈ 720.39.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim iDIAS As Integer
        Dim SDM As Double
        Dim IMPORTE, ANUAL_2, MENSUAL_2, ISR_2, TASA_2 As Double
        Dim MENSUAL_1 As Double

        ' RSAguinaldo holds the tax on the salary alone and is computed once; RS30Mas is
        ' recalculated for each item, so its ISPT must be read right after each call, before the
        ' next item overwrites it.
        Dim RSAguinaldo As New CLS_IMPUESTOS
        Dim RS30Mas As New CLS_IMPUESTOS
        Dim RSPremiosRemTradicional As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS
                iDIAS = DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)
                ' The monthly base always uses 30 days, whatever the length of the month, unlike
                ' d_51xx_REGLAMENTO_79_, which uses the real day count.
                SDM = mTRABAJADOR.SueldoDiario * 30
                Dim Remuneraciones As Double
                Dim RemuneracionesTradicional As Double

                Remuneraciones = 0
                RemuneracionesTradicional = 0

                'ISR SIN AGUINALDO
                RSAguinaldo.CalculoReglamento113SinSubsEmp_(SDM)

                ' A captured 51B bypasses the whole rule-86 calculation, including the zero floor
                ' at the end.
                If .Item("51B").Capturado = True Then    'SI ESTA CAPTURADO
                    '-- CONCEPTOS EN LA COLUMNA CERO DE LOS 52 PAGOS
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    'APLICAR REGLAMENTO DE POLIZA
                    '-- AGUINALDO REGLAMENTO
                    If .Item("08A").Reglamento = 86 Then
                        ' 08A goes into Remuneraciones by assignment, while the two premium items
                        ' below accumulate into RemuneracionesTradicional.
                        IMPORTE = .Item("08A").Total
                        ' Spreads the amount over an average month, 365 days to a year and 30.4
                        ' days to a month, so 3650 gives 304.
                        MENSUAL_2 = IMPORTE / 365 * 30.4
                        ANUAL_2 = SDM + MENSUAL_2
                        RS30Mas.CalculoReglamento113SinSubsEmp_(ANUAL_2)
                        ' The difference between tax with and without the item is the tax
                        ' attributable to the item alone.
                        ISR_2 = RS30Mas.ISPT - RSAguinaldo.ISPT
                        ' Only a zero amount gives a zero monthly share; this guard avoids
                        ' dividing by zero and makes the item contribute nothing.
                        If MENSUAL_2 <> 0 Then
                            TASA_2 = ISR_2 / MENSUAL_2
                            ' IMPORTE * TASA_2 works out to ISR_2 * 365 / 30.4, so the
                            ' contribution is the monthly marginal tax scaled to a year; with
                            ' ISR_2 = 60 that is about 720.39.
                            Remuneraciones = IMPORTE * TASA_2
                        Else
                            Remuneraciones = 0
                        End If
                    Else
                        Remuneraciones = 0
                    End If

                    '-- PREMIOS REMUNERACIONES REGLAMENTO
                    If .Item("31").Reglamento = 86 Then
                        ' Only the part of 31 above EX31 is used; the net amount can be negative,
                        ' and the combined sum is floored at zero at the end.
                        IMPORTE = (.Item("31").Total - .Item("EX31").Total)
                        MENSUAL_1 = IMPORTE / 365 * 30.4
                        ANUAL_2 = SDM + MENSUAL_1
                        RS30Mas.CalculoReglamento113SinSubsEmp_(ANUAL_2)
                        ISR_2 = RS30Mas.ISPT - RSAguinaldo.ISPT
                        If MENSUAL_1 <> 0 Then
                            TASA_2 = ISR_2 / MENSUAL_1
                            ' Same marginal-rate method as for 08A, added to what earlier items
                            ' contributed.
                            RemuneracionesTradicional = RemuneracionesTradicional + (IMPORTE * TASA_2)
                        Else
                            RemuneracionesTradicional = RemuneracionesTradicional + 0
                        End If
                    Else
                        RemuneracionesTradicional = RemuneracionesTradicional + 0
                    End If

                    '-- PREMIOS REMUNERACIONES NORMAL
                    If .Item("31A").Reglamento = 86 Then
                        ' 31A is taken whole, with no exempt part subtracted as is done for 31.
                        IMPORTE = .Item("31A").Total
                        MENSUAL_1 = IMPORTE / 365 * 30.4
                        ANUAL_2 = SDM + MENSUAL_1
                        RS30Mas.CalculoReglamento113SinSubsEmp_(ANUAL_2)
                        ISR_2 = RS30Mas.ISPT - RSAguinaldo.ISPT
                        If MENSUAL_1 <> 0 Then
                            TASA_2 = ISR_2 / MENSUAL_1
                            RemuneracionesTradicional = RemuneracionesTradicional + (IMPORTE * TASA_2)
                        Else
                            RemuneracionesTradicional = RemuneracionesTradicional + 0
                        End If
                    Else
                        RemuneracionesTradicional = RemuneracionesTradicional + 0
                    End If

                    '-- TOTAL DE AMBOS CONCEPTOS POR REGLAMENTO
                    .Item("51B").Total = RemuneracionesTradicional + Remuneraciones
                    ' Floors the result at zero, so a negative combined marginal tax never leaves
                    ' a negative 51B total.
                    If .Item("51B").Total < 0 Then .Item("51B").Total = 0
                End If
            End With
        Catch ex As Exception
            ' 51B is only assigned at the end of the non-captured path, so an exception earlier in
            ' it leaves 51B with its previous Total.
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 51C by applying the worker's effective monthly tax rate to the total of
    ''' PGR3, unless 51C was captured. The monthly salary uses the actual number of days in the
    ''' month the period starts in, and the tax comes from CalculoReglamento113_ rather than the
    ''' SinSubsEmp_ variant used for 51B. Example: daily wage 500 in a 31-day month gives 15500;
    ''' with ISPT 2000 the rate is about 0.129, so a PGR3 of 1000 yields about 129.03.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Dim NumeroDiasMes As Integer
        Dim SueldoDiarioMensual As Double
        Dim Total As Double = 0.0
        Dim TasaISR As Double
        Dim ImporteISR As Double
        Dim ISR As New CLS_IMPUESTOS
        Try

            ' The With block targets the 51C item itself, so Capturado, Cap1 and Total below all
            ' belong to 51C.
            With mCONCEPTOS("51C")
                If .Capturado Then  '-- CONCEPTOS EN LA COLUMNA CERO DE LOS 52 PAGOS
                    .Total = .Cap1
                Else
                    ' The month of the period start decides the day count, so February gives 28 or
                    ' 29 and the same wage yields a different base and rate than in a 31-day
                    ' month.
                    NumeroDiasMes = DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)
                    SueldoDiarioMensual = mTRABAJADOR.SueldoDiario * NumeroDiasMes

                    ISR.CalculoReglamento113_(SueldoDiarioMensual)
                    ' A zero daily wage gives rate 0, and so a 51C total of 0, instead of an
                    ' infinite or undefined rate.
                    If SueldoDiarioMensual <> 0 Then TasaISR = ISR.ISPT / SueldoDiarioMensual Else TasaISR = 0
                    ' PGR3 must already hold its final total, since it is only read here.
                    ImporteISR = mCONCEPTOS("PGR3").Total * TasaISR
                    .Total = ImporteISR
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' DAGU only takes a captured value; when not captured its Total is left untouched.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DAGU").Capturado Then   '-- CONCEPTOS EN LA COLUMNA CERO DE LOS 51 VECES 
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' DPTU only takes a captured value; when not captured its Total is left untouched.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DPTU").Capturado Then   '-- CONCEPTOS EN LA COLUMNA CERO DE LOS 51 VECES 
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function

#Region "CONCEPTOS AUSENTISMO"
    ''' <summary>
    ''' Counts rows of type F in gdtFALTAS for this worker inside the period window, one row per
    ''' day, and stores the count in both Cap1 and Total. When the concept is not captured and
    ''' gPARAMS02.PagoVigencia is anything other than "NO", nothing is computed.
    ''' </summary>
    Overridable Function c_DIASF_DiasFaltaInjustificada(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim RS As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                Dim mDIAS As Integer = 0
                If .Item("DIASF").Capturado Then   '-- CONCEPTOS EN LA COLUMNA CERO DE LOS 51 VECES 
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then   ' SI LA EMPRESA NO SE ALIMENTA CON SIGNOS
                    Dim Fecha1, Fecha2 As Date
                    Dim mFiltro As String

                    ' "A" selects the period's cutoff dates; any other value uses the period's own
                    ' start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        Fecha1 = mPERIODO.FechaCorteInicial
                        Fecha2 = mPERIODO.FechaCorteFinal
                    Else
                        Fecha1 = mPERIODO.FechaInicial
                        Fecha2 = mPERIODO.FechaFinal
                    End If

                    ' A last-movement date inside the window moves the start to that date, so
                    ' earlier rows are not counted; a date outside leaves the window as it is.
                    ' Example: window 1 to 15 with last movement on the 10th counts only rows from
                    ' the 10th to the 15th.
                    If RS.FechaUltimoMov >= Fecha1 And RS.FechaUltimoMov <= Fecha2 Then
                        Fecha1 = RS.FechaUltimoMov
                    End If
                    ' Single quotes in the worker key are doubled so the key cannot end the string
                    ' literal of the Select expression; both ends of the window are inclusive.
                    mFiltro = "(cve146='" & RS.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(Fecha1, "dd/MM/yyyy") & "' and fha194<='" & Format(Fecha2, "dd/MM/yyyy") & "') and (tipo ='F')"
                    ' The count is the number of matching rows, so two rows for the same date
                    ' count as two days.
                    mDIAS = gdtFALTAS.Select(mFiltro).Length
                    ' A period category starting with "S" caps the count at 7, so 9 rows become 7;
                    ' other categories are not capped.
                    If (Mid(mPERIODO.Categoria, 1, 1) = "S") And (mDIAS > 7) Then mDIAS = 7
                    .Item("DIASF").Cap1 = mDIAS
                    .Item("DIASF").Total = mDIAS
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rows of type PP in gdtAUSENTISMOSc with the same window rules as DIASF, but it runs
    ''' whenever the concept is not captured, regardless of PagoVigencia, and applies no cap.
    ''' </summary>
    Overridable Function c_DPXP_DiasPermisoPaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim RS As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                Dim mDIAS As Integer = 0
                If .Item("DPXP").Capturado Then   '-- CONCEPTOS EN LA COLUMNA CERO DE LOS 51 VECES 
                    .Item("DPXP").Total = .Item("DPXP").Cap1
                Else
                    Dim mFiltro As String
                    Dim Fecha1, Fecha2 As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        Fecha1 = mPERIODO.FechaCorteInicial
                        Fecha2 = mPERIODO.FechaCorteFinal
                    Else
                        Fecha1 = mPERIODO.FechaInicial
                        Fecha2 = mPERIODO.FechaFinal
                    End If
                    If RS.FechaUltimoMov >= Fecha1 And RS.FechaUltimoMov <= Fecha2 Then
                        Fecha1 = RS.FechaUltimoMov
                    End If
                    mFiltro = "(cve146='" & RS.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(Fecha1, "dd/MM/yyyy") & "' and fha194<='" & Format(Fecha2, "dd/MM/yyyy") & "') and (tipo ='PP')"
                    mDIAS = gdtAUSENTISMOSc.Select(mFiltro).Length
                    .Item("DPXP").Cap1 = mDIAS
                    .Item("DPXP").Total = mDIAS
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function
    Overridable Function c_DINCAP_DiasIncapacidadEG(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim RS As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                Dim mDIAS As Integer = 0
                If .Item("DINCAP").Capturado Then   '-- CONCEPTOS EN LA COLUMNA CERO DE LOS 51 VECES
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then   ' SI LA EMPRESA NO SE ALIMENTA CON SIGNOS
                    Dim Fecha1, Fecha2 As Date
                    Dim mFiltro As String
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        Fecha1 = mPERIODO.FechaCorteInicial
                        Fecha2 = mPERIODO.FechaCorteFinal
                    Else
                        Fecha1 = mPERIODO.FechaInicial
                        Fecha2 = mPERIODO.FechaFinal
                    End If
                    If RS.FechaUltimoMov >= Fecha1 And RS.FechaUltimoMov <= Fecha2 Then
                        Fecha1 = RS.FechaUltimoMov
                    End If
                    mFiltro = "(CLAVE_TRABAJADOR='" & RS.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(Fecha1, "dd/MM/yyyy") & "' and FECHA<='" & Format(Fecha2, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                    mDIAS = gdtINCAPACIDADES.Select(mFiltro).Length
                    ' Two caps apply: category "S" limits to 7, and category "Q" limits to 15 only
                    ' when the worker's CategoriaFactor is "C" and PagoConfianza is True. Example:
                    ' 18 rows in such a "Q" period become 15, but stay 18 if either condition
                    ' fails.
                    If (Mid(mPERIODO.Categoria, 1, 1) = "S") And (mDIAS > 7) Then mDIAS = 7
                    If (Mid(mPERIODO.Categoria, 1, 1) = "Q") And (RS.CategoriaFactor = "C") And (gPARAMS02.PagoConfianza = True) And (mDIAS > 15) Then mDIAS = 15
                    .Item("DINCAP").Cap1 = mDIAS
                    .Item("DINCAP").Total = mDIAS
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same counting, window and caps as DINCAP, but only rows with classification M.
    ''' </summary>
    Overridable Function c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim RS As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                Dim mDIAS As Integer = 0
                If .Item("DIASM").Capturado Then   '-- CONCEPTOS EN LA COLUMNA CERO DE LOS 51 VECES
                    .Item("DIASM").Total = .Item("DIASM").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then   ' SI LA EMPRESA NO SE ALIMENTA CON SIGNOS
                    Dim Fecha1, Fecha2 As Date
                    Dim mFiltro As String
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        Fecha1 = mPERIODO.FechaCorteInicial
                        Fecha2 = mPERIODO.FechaCorteFinal
                    Else
                        Fecha1 = mPERIODO.FechaInicial
                        Fecha2 = mPERIODO.FechaFinal
                    End If
                    If RS.FechaUltimoMov >= Fecha1 And RS.FechaUltimoMov <= Fecha2 Then
                        Fecha1 = RS.FechaUltimoMov
                    End If
                    mFiltro = "(CLAVE_TRABAJADOR='" & RS.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(Fecha1, "dd/MM/yyyy") & "' and FECHA<='" & Format(Fecha2, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                    mDIAS = gdtINCAPACIDADES.Select(mFiltro).Length
                    If (Mid(mPERIODO.Categoria, 1, 1) = "S") And (mDIAS > 7) Then mDIAS = 7
                    If (Mid(mPERIODO.Categoria, 1, 1) = "Q") And (RS.CategoriaFactor = "C") And (gPARAMS02.PagoConfianza = True) And (mDIAS > 15) Then mDIAS = 15
                    .Item("DIASM").Cap1 = mDIAS
                    .Item("DIASM").Total = mDIAS
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same counting, window and caps as DINCAP, but only rows with classification T.
    ''' </summary>
    Overridable Function c_DIAST_DiasIncapacidadRT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim RS As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                Dim mDIAS As Integer = 0
                If .Item("DIAST").Capturado Then   '-- CONCEPTOS EN LA COLUMNA CERO DE LOS 51 VECES 
                    .Item("DIAST").Total = .Item("DIAST").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then   ' SI LA EMPRESA NO SE ALIMENTA CON SIGNOS
                    Dim Fecha1, Fecha2 As Date
                    Dim mFiltro As String
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        Fecha1 = mPERIODO.FechaCorteInicial
                        Fecha2 = mPERIODO.FechaCorteFinal
                    Else
                        Fecha1 = mPERIODO.FechaInicial
                        Fecha2 = mPERIODO.FechaFinal
                    End If

                    If RS.FechaUltimoMov >= Fecha1 And RS.FechaUltimoMov <= Fecha2 Then
                        Fecha1 = RS.FechaUltimoMov
                    End If
                    mFiltro = "(CLAVE_TRABAJADOR='" & RS.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(Fecha1, "dd/MM/yyyy") & "' and FECHA<='" & Format(Fecha2, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                    mDIAS = gdtINCAPACIDADES.Select(mFiltro).Length
                    If (Mid(mPERIODO.Categoria, 1, 1) = "S") And (mDIAS > 7) Then mDIAS = 7
                    If (Mid(mPERIODO.Categoria, 1, 1) = "Q") And (RS.CategoriaFactor = "C") And (gPARAMS02.PagoConfianza = True) And (mDIAS > 15) Then mDIAS = 15
                    .Item("DIAST").Cap1 = mDIAS
                    .Item("DIAST").Total = mDIAS
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rows of type O in gdtFALTAS with the absence window; the cap depends on the worker's
    ''' payroll type instead of the period category.
    ''' </summary>
    Overridable Function c_DIASO_DiasPermisoSolidario(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim RS As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                Dim mDIAS As Integer = 0
                If .Item("DIASO").Capturado Then   '-- CONCEPTOS EN LA COLUMNA CERO DE LOS 51 VECES 
                    .Item("DIASO").Total = .Item("DIASO").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then   ' SI LA EMPRESA NO SE ALIMENTA CON SIGNOS
                    Dim Fecha1, Fecha2 As Date
                    Dim mFiltro As String
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        Fecha1 = mPERIODO.FechaCorteInicial
                        Fecha2 = mPERIODO.FechaCorteFinal
                    Else
                        Fecha1 = mPERIODO.FechaInicial
                        Fecha2 = mPERIODO.FechaFinal
                    End If
                    If RS.FechaUltimoMov >= Fecha1 And RS.FechaUltimoMov <= Fecha2 Then
                        Fecha1 = RS.FechaUltimoMov
                    End If
                    mFiltro = "(cve146='" & RS.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(Fecha1, "dd/MM/yyyy") & "' and fha194<='" & Format(Fecha2, "dd/MM/yyyy") & "') and (tipo ='O')"
                    mDIAS = gdtFALTAS.Select(mFiltro).Length
                    ' Only a trimmed ClaveTipoNomina of "1" is capped, at 6 days, so 8 rows become
                    ' 6; every other payroll type keeps its full count.
                    If (RS.ClaveTipoNomina.Trim = "1") And (mDIAS > 6) Then mDIAS = 6
                    .Item("DIASO").Cap1 = mDIAS
                    .Item("DIASO").Total = mDIAS
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same as DIASO for rows of type P, including the cap of 6 for ClaveTipoNomina "1".
    ''' </summary>
    Overridable Function c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim RS As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                Dim mDIAS As Integer = 0
                If .Item("DIASP").Capturado Then   '-- CONCEPTOS EN LA COLUMNA CERO DE LOS 51 VECES 
                    .Item("DIASP").Total = .Item("DIASP").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then   ' SI LA EMPRESA NO SE ALIMENTA CON SIGNOS
                    Dim Fecha1, Fecha2 As Date
                    Dim mFiltro As String
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        Fecha1 = mPERIODO.FechaCorteInicial
                        Fecha2 = mPERIODO.FechaCorteFinal
                    Else
                        Fecha1 = mPERIODO.FechaInicial
                        Fecha2 = mPERIODO.FechaFinal
                    End If

                    If RS.FechaUltimoMov >= Fecha1 And RS.FechaUltimoMov <= Fecha2 Then
                        Fecha1 = RS.FechaUltimoMov
                    End If
                    mFiltro = "(cve146='" & RS.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(Fecha1, "dd/MM/yyyy") & "' and fha194<='" & Format(Fecha2, "dd/MM/yyyy") & "') and (tipo ='P')"
                    mDIAS = gdtFALTAS.Select(mFiltro).Length
                    If RS.ClaveTipoNomina.Trim = "1" And (mDIAS > 6) Then mDIAS = 6
                    .Item("DIASP").Cap1 = mDIAS
                    .Item("DIASP").Total = mDIAS
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same as DIASO for rows of type R, including the cap of 6 for ClaveTipoNomina "1".
    ''' </summary>
    Overridable Function c_DIASR_DiasRetardo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim RS As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                Dim mDIAS As Integer = 0
                If .Item("DIASR").Capturado Then
                    .Item("DIASR").Total = .Item("DIASR").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then
                    Dim Fecha1, Fecha2 As Date
                    Dim mFiltro As String
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        Fecha1 = mPERIODO.FechaCorteInicial
                        Fecha2 = mPERIODO.FechaCorteFinal
                    Else
                        Fecha1 = mPERIODO.FechaInicial
                        Fecha2 = mPERIODO.FechaFinal
                    End If

                    If RS.FechaUltimoMov >= Fecha1 And RS.FechaUltimoMov <= Fecha2 Then
                        Fecha1 = RS.FechaUltimoMov
                    End If
                    mFiltro = "(cve146='" & RS.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(Fecha1, "dd/MM/yyyy") & "' and fha194<='" & Format(Fecha2, "dd/MM/yyyy") & "') and (tipo ='R')"
                    mDIAS = gdtFALTAS.Select(mFiltro).Length
                    If (RS.ClaveTipoNomina.Trim = "1") And (mDIAS > 6) Then mDIAS = 6
                    .Item("DIASR").Cap1 = mDIAS
                    .Item("DIASR").Total = mDIAS
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same as DIASO for rows of type S, including the cap of 6 for ClaveTipoNomina "1".
    ''' </summary>
    Overridable Function c_DIASS_DiasSuspendido(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim RS As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                Dim mDIAS As Integer = 0
                If .Item("DIASS").Capturado Then   '-- CONCEPTOS EN LA COLUMNA CERO DE LOS 51 VECES 
                    .Item("DIASS").Total = .Item("DIASS").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then   ' SI LA EMPRESA NO SE ALIMENTA CON SIGNOS
                    Dim Fecha1, Fecha2 As Date
                    Dim mFiltro As String
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        Fecha1 = mPERIODO.FechaCorteInicial
                        Fecha2 = mPERIODO.FechaCorteFinal
                    Else
                        Fecha1 = mPERIODO.FechaInicial
                        Fecha2 = mPERIODO.FechaFinal
                    End If
                    If RS.FechaUltimoMov >= Fecha1 And RS.FechaUltimoMov <= Fecha2 Then
                        Fecha1 = RS.FechaUltimoMov
                    End If
                    mFiltro = "(cve146='" & RS.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(Fecha1, "dd/MM/yyyy") & "' and fha194<='" & Format(Fecha2, "dd/MM/yyyy") & "') and (tipo ='S')"
                    mDIAS = gdtFALTAS.Select(mFiltro).Length
                    If (RS.ClaveTipoNomina.Trim = "1") And (mDIAS > 6) Then mDIAS = 6
                    .Item("DIASS").Cap1 = mDIAS
                    .Item("DIASS").Total = mDIAS
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido : " & ex.Message)
        End Try
    End Function
#End Region
End Class
