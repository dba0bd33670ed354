' Works out a worker's payroll deductions for concepts 53B through 58A by reading and writing
' Total on entries of the CLS_COLLECTION_CONCEPTOS collection, looked up by concept code. Most
' methods come in pairs: one works on the plain code and a twin works on the "R"-suffixed keys.
' Each method first checks Capturado, and when it is set the captured value (Cap1, and for some
' methods Cap2 or Cap3) becomes Total; otherwise it derives the amount from worker fields, period
' fields, gPARAMS02, global DataTables or the Totals of other concepts. Those other concepts (42,
' PERC, 51, 51A, 52, NOGR, the day counters, 01) must therefore already hold their Totals for this
' worker before these methods run. Every method catches any exception and shows it in a MessageBox
' instead of raising it, so assignments made before a failure stay in place and later ones are
' never made.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_NOMBRES_OFICIALES_SAT


Partial Public Class CLS_VALVOVIA : Implements I_FORMULARIO  ' Maneja el calculo para la nómina

    ''' <summary>
    ''' Sets 53B.Total to its captured Cap1 only when every condition holds: the concept is
    ''' captured, the period Categoria starts with "Q", the worker's trimmed ClaveCompania and
    ''' ClaveSucursal equal the two fixed codes, the period IsMesInicio, and the worker's
    ''' CategoriaFactor starts with "S". In every other case Total is left as it was, so a value
    ''' from an earlier step survives.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_B_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        'CUOTA SINDICAL
                        If mCONCEPTOS.Item("53B").Capturado Then
                            ' Mid(…, 1, 1) takes the first character after trimming. VB's And does
                            ' not short-circuit, so all three comparisons run every time, and a
                            ' Nothing string in any of them throws into the Catch.
                            If Mid(mPERIODO.Categoria.Trim, 1, 1) = "Q" And mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.ClaveSucursal.Trim = "043" Then
                                If mPERIODO.IsMesInicio Then
                                    ' The leading dot binds to the innermost With block, so
                                    ' .CategoriaFactor is read from mTRABAJADOR and not from the
                                    ' period or the concepts.
                                    If Mid(.CategoriaFactor, 1, 1) = "S" Then
                                        'Si aplicar cuota sindical
                                        mCONCEPTOS.Item("53B").Total = mCONCEPTOS.Item("53B").Cap1
                                    Else
                                        'Do nothing
                                    End If
                                End If
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_B_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Twin of the 53B method for key 53BR. The only difference is that it drops the company and
    ''' branch test: any worker in a "Q" period whose month-start flag is set and whose
    ''' CategoriaFactor starts with "S" gets Cap1 as Total.
    ''' </summary>
    Public Function d_53B_R_CUOTA_SINDICAL_B_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        'CUOTA SINDICAL
                        If mCONCEPTOS.Item("53BR").Capturado Then
                            If Mid(mPERIODO.Categoria.Trim, 1, 1) = "Q" Then
                                If mPERIODO.IsMesInicio Then
                                    ' As in the other methods, the dot resolves to mTRABAJADOR
                                    ' through the innermost With.
                                    If Mid(.CategoriaFactor, 1, 1) = "S" Then
                                        'Si aplicar cuota sindical
                                        mCONCEPTOS.Item("53BR").Total = mCONCEPTOS.Item("53BR").Cap1
                                    Else
                                        'Do nothing
                                    End If
                                End If
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_53B_R_CUOTA_SINDICAL_B_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same rule as the 53B method applied to key 53C, including the fixed company and branch
    ''' codes. Total changes only when every nested condition passes.
    ''' </summary>
    Public Function d_53C_CUOTA_SINDICAL_C_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        'CUOTA SINDICAL
                        If mCONCEPTOS.Item("53C").Capturado Then
                            If Mid(mPERIODO.Categoria.Trim, 1, 1) = "Q" And mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.ClaveSucursal.Trim = "043" Then
                                If mPERIODO.IsMesInicio Then
                                    ' CategoriaFactor is tested by its first character only, so
                                    ' any value beginning with "S" qualifies, unlike the 58
                                    ' methods, which need the trimmed value to equal "S" exactly.
                                    If Mid(.CategoriaFactor, 1, 1) = "S" Then
                                        'Si aplicar cuota sindical
                                        mCONCEPTOS.Item("53C").Total = mCONCEPTOS.Item("53C").Cap1
                                    Else
                                        'Do nothing
                                    End If
                                End If
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_53C_CUOTA_SINDICAL_C_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Twin for key 53CR. Like 53BR it has no company and branch test, only the "Q" category,
    ''' month-start and "S" factor checks.
    ''' </summary>
    Public Function d_53C_R_CUOTA_SINDICAL_C_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        'CUOTA SINDICAL
                        If mCONCEPTOS.Item("53CR").Capturado Then
                            If Mid(mPERIODO.Categoria.Trim, 1, 1) = "Q" Then
                                If mPERIODO.IsMesInicio Then
                                    If Mid(.CategoriaFactor, 1, 1) = "S" Then
                                        'Si aplicar cuota sindical
                                        mCONCEPTOS.Item("53CR").Total = mCONCEPTOS.Item("53CR").Cap1
                                    Else
                                        'Do nothing
                                    End If
                                End If
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_53C_R_CUOTA_SINDICAL_C_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Sets the 54 deduction and mirrors the same amount into 54A, so the two always get the same
    ''' value on any path that assigns. The worker, period, balance and annual parameters are
    ''' accepted but not read here.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                'FONDO DE AHORRO
                If .Item("54").Capturado = True Then
                    ' When 54 is captured with Cap1 equal to zero, neither 54 nor 54A is touched
                    ' and both keep whatever they held before.
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If

                Else
                    ' When nothing is captured, concept 42's Total is copied into both, so 42 must
                    ' be calculated first. For example, 42.Total = 150 gives 54 = 150 and 54A =
                    ' 150.
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Twin working on keys 54R and 54AR. Its uncaptured fallback comes from 42R, which must be
    ''' computed before this runs.
    ''' </summary>
    Public Function d_54_R_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                'FONDO DE AHORRO
                If .Item("54R").Capturado = True Then
                    If .Item("54R").Cap1 <> 0 Then
                        .Item("54R").Total = .Item("54R").Cap1
                        .Item("54AR").Total = .Item("54R").Cap1
                    End If

                Else
                    .Item("54R").Total = .Item("42R").Total
                    .Item("54AR").Total = .Item("42R").Total
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Copies the captured Cap1 of 54DR into its Total. An uncaptured 54DR is left unchanged,
    ''' because the method has no calculated fallback.
    ''' </summary>
    Public Function d_54D_R_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("54DR").Capturado Then
                    .Item("54DR").Total = .Item("54DR").Cap1
                Else

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54D_R_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Sets the 55 deduction: the captured Cap1 if present, otherwise the amount from
    ''' CLS_CONCEPTO.CalculaPensionAlimenticia.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        'Pension Alimenticia
                        If mCONCEPTOS.Item("55").Capturado Then
                            mCONCEPTOS.Item("55").Total = mCONCEPTOS.Item("55").Cap1
                        Else
                            ' LoadKardexBasicoRema is run on the worker before the shared
                            ' calculation is called, so anything it loads is in place when
                            ' CalculaPensionAlimenticia executes.
                            mTRABAJADOR.LoadKardexBasicoRema()
                            ' The calculation receives the company and worker keys, the period's
                            ' TipoNomina and Clave, the current Totals of PERC, 51, 51A and 52,
                            ' six literal zeros and the NOGR Total. Those concepts must therefore
                            ' be computed before 55 for the result to reflect this period.
                            mCONCEPTOS.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, _
                                                                       mTRABAJADOR.Clave, _
                                                                       mPERIODO.TipoNomina, _
                                                                       mPERIODO.Clave, _
                                                                       mCONCEPTOS.Item("PERC").Total, _
                                                                       mCONCEPTOS.Item("51").Total, _
                                                                       mCONCEPTOS.Item("51A").Total, _
                                                                       mCONCEPTOS.Item("52").Total, _
                                                                       0, 0, 0, 0, 0, 0, _
                                                                       mCONCEPTOS.Item("NOGR").Total)
                        End If
                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Twin writing 55R. Its uncaptured path still passes the plain PERC, 51, 51A, 52 and NOGR
    ''' Totals, not R-suffixed ones, so it depends on the non-R concepts having been computed.
    ''' </summary>
    Public Function d_55_R_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        'Pension Alimenticia
                        If mCONCEPTOS.Item("55R").Capturado Then
                            mCONCEPTOS.Item("55R").Total = mCONCEPTOS.Item("55R").Cap1
                        Else
                            mTRABAJADOR.LoadKardexBasicoRema()
                            mCONCEPTOS.Item("55R").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, _
                                                                       mTRABAJADOR.Clave, _
                                                                       mPERIODO.TipoNomina, _
                                                                       mPERIODO.Clave, _
                                                                       mCONCEPTOS.Item("PERC").Total, _
                                                                       mCONCEPTOS.Item("51").Total, _
                                                                       mCONCEPTOS.Item("51A").Total, _
                                                                       mCONCEPTOS.Item("52").Total, _
                                                                       0, 0, 0, 0, 0, 0, _
                                                                       mCONCEPTOS.Item("NOGR").Total)
                        End If
                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("d_55_R_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes deduction 56 for the worker's credit. A captured value wins. Otherwise the method
    ''' picks a day count, then an amount formula chosen by TipoCredito: types 1 and 4 use a
    ''' percentage of SueldoIntegrado, type 2 prorates a fixed monthly amount, and type 3 prorates a
    ''' multiple of the daily reference wage. Any TipoCredito outside 1 to 4 leaves Total unchanged.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mONCONFONAVIT As CLS_CONCEPTO
            Dim mPERIODO_ As CLS_PERIODO
            Dim mTRABAJADOR_ As CLS_TRABAJADORc
            Dim ValorSMDF, DiasCotizados, DiasEnMes, SalarioMinimoZona, SalarioXsm As Double

            Dim PorcInfoFijo As Double
            Dim DevolucionImssInfonavit As Double = 0

            mPERIODO_ = mPERIODO
            mTRABAJADOR_ = mTRABAJADOR

            ' DiasEnMes is the length of the calendar month containing the period's FechaInicial,
            ' for example 29 for a February in a leap year. It is the divisor that prorates the
            ' type 2 and type 3 monthly amounts.
            DiasEnMes = DateTime.DaysInMonth(mPERIODO_.FechaInicial.Year, mPERIODO_.FechaInicial.Month)

            ' The daily reference value is gPARAMS02.UMA_Diario when the worker's Aplica_Uma is
            ' exactly "SI", and SalarioMinimoDf otherwise. It feeds only the type 3 formula. IIf
            ' evaluates both arguments before choosing.
            ValorSMDF = IIf(mTRABAJADOR_.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            With mCONCEPTOS
                mONCONFONAVIT = .Item("56")
                ' When captured, Total takes the first non-zero of Cap1, Cap2, Cap3 in that order,
                ' and 0 if all three are zero. For example, Cap1 = 0 and Cap2 = 350 gives 350.
                If mONCONFONAVIT.Capturado Then
                    If mONCONFONAVIT.Cap1 <> 0 Then
                        mONCONFONAVIT.Total = mONCONFONAVIT.Cap1
                    ElseIf mONCONFONAVIT.Cap2 <> 0 Then
                        mONCONFONAVIT.Total = mONCONFONAVIT.Cap2
                    ElseIf mONCONFONAVIT.Cap3 <> 0 Then
                        mONCONFONAVIT.Total = mONCONFONAVIT.Cap3
                    Else
                        mONCONFONAVIT.Total = 0
                    End If
                Else
                    ' A Tipo_mov_infonavit of 1 forces Total to 0, whatever the credit type.
                    If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                            If mTRABAJADOR.InfonavitProporcional Then
                                ' Proportional mode starts from the worker's DiasCalculoInfonavit
                                ' and subtracts one day for each incapacity row found below.
                                DiasCotizados = mTRABAJADOR.DiasCalculoInfonavit

                                Dim dias As Integer = 0
                                ' The filter takes rows in gdtINCAPACIDADES for this worker, with
                                ' FECHA from FechaIniciaCredito to the period's FechaFinal
                                ' inclusive, and tipo I, M or T. Both dates are written into the
                                ' DataTable filter as dd/MM/yyyy text.
                                Dim sqlw As String = "(CLAVE_TRABAJADOR='" & mTRABAJADOR_.Clave.Trim & "') and " & _
                                                     "(FECHA>='" & Format(mTRABAJADOR_.FechaIniciaCredito, "dd/MM/yyyy") & "' and " & _
                                                           "FECHA<='" & Format(mPERIODO_.FechaFinal, "dd/MM/yyyy") & "') and " & _
                                                           "(tipo in ('I','M','T'))"
                                Dim drCapIncap As DataRow() = gdtINCAPACIDADES.Select(sqlw)
                                ' Each matching row counts as exactly one day, whatever it holds.
                                dias += drCapIncap.Length

                                DiasCotizados = DiasCotizados - dias

                                ' Clamps the result at zero. For example, 15 days less 3 rows
                                ' gives 12, and 2 days less 5 rows gives 0, never a negative
                                ' count.
                                If DiasCotizados <= 0 Then DiasCotizados = 0
                            Else
                                ' Non-proportional mode adds the period Totals of DVIG, DVAC,
                                ' DIASC, DPEND and SEPD, then subtracts DINCAP. This path has no
                                ' zero clamp, so a DINCAP larger than the sum gives a negative day
                                ' count and a negative Total.
                                DiasCotizados = (mCONCEPTOS.Item("DVIG").Total _
                                                + mCONCEPTOS.Item("DVAC").Total _
                                                + mCONCEPTOS.Item("DIASC").Total _
                                                + mCONCEPTOS.Item("DPEND").Total _
                                                + mCONCEPTOS.Item("SEPD").Total)
                                DiasCotizados = DiasCotizados - mCONCEPTOS.Item("DINCAP").Total
                            End If

                            ' Types 1 and 4 charge PorcInfoFijo percent of SueldoIntegrado times
                            ' the days. For example, 20 percent with SueldoIntegrado 500 and 14
                            ' days gives 20 * 7000 / 100 = 1400.
                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then ''VSM
                                ' Only credits granted on or before the fixed cutoff use the
                                ' bracket table. Later ones use ValorCredito directly as the
                                ' percentage. CDate parses the cutoff literal using the current
                                ' culture settings.
                                If mTRABAJADOR_.FechaOtorgamiento <= CDate("30/1/1998") Then
                                    SalarioMinimoZona = GetSalarioMinimo_(mTRABAJADOR_, mPERIODO_)
                                    ' SalarioXsm is the integrated daily salary expressed in
                                    ' multiples of the zone minimum from GetSalarioMinimo_. For
                                    ' example, 300 / 100 gives 3.
                                    SalarioXsm = mTRABAJADOR_.SueldoIntegrado / SalarioMinimoZona
                                    ' Selects the bracket rows with Rango_inferior < SalarioXsm <=
                                    ' Rango_superior. Only the first matching row is used.
                                    Dim SearchDesc As DataRow() = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & SalarioXsm & " AND Rango_superior >= " & SalarioXsm)
                                    If SearchDesc.Length > 0 Then

                                        ' A ValorCredito of 20, 25 or 30 reads the percentage from
                                        ' the bracket column of that name, and any other value is
                                        ' used as the percentage itself. If no bracket matches,
                                        ' PorcInfoFijo keeps its Double default of 0 and the Total
                                        ' comes out as 0.
                                        If mTRABAJADOR_.ValorCredito = 20 Then
                                            PorcInfoFijo = SearchDesc(0)("20%")
                                        ElseIf mTRABAJADOR_.ValorCredito = 25 Then
                                            PorcInfoFijo = SearchDesc(0)("25%")
                                        ElseIf mTRABAJADOR_.ValorCredito = 30 Then
                                            PorcInfoFijo = SearchDesc(0)("30%")
                                        Else
                                            PorcInfoFijo = mTRABAJADOR.ValorCredito
                                        End If

                                    End If
                                Else
                                    PorcInfoFijo = mTRABAJADOR.ValorCredito
                                End If
                                mONCONFONAVIT.Total = ((PorcInfoFijo * (mTRABAJADOR.SueldoIntegrado * DiasCotizados)) / 100)
                            ElseIf mTRABAJADOR.TipoCredito = 2 Then
                                ' Type 2 treats ValorCredito as a monthly amount and prorates it
                                ' by days. For example, 3000 / 30 days in the month * 15 days
                                ' gives 1500.
                                mONCONFONAVIT.Total = (((mTRABAJADOR.ValorCredito / DiasEnMes) * DiasCotizados))
                                DevolucionImssInfonavit = mTRABAJADOR.ValorCredito / 30 '30
                            ElseIf mTRABAJADOR.TipoCredito = 3 Then
                                ' Type 3 multiplies the daily reference value by ValorCredito to
                                ' get a monthly amount, then prorates it. For example, 100 * 15 =
                                ' 1500 a month, and 1500 / 31 * 10 gives about 483.87.
                                mONCONFONAVIT.Total = (((ValorSMDF) * mTRABAJADOR.ValorCredito) / DiasEnMes) * DiasCotizados
                                DevolucionImssInfonavit = ((ValorSMDF) * mTRABAJADOR.ValorCredito) / 30 '30
                            End If
                        End If
                    Else
                        mONCONFONAVIT.Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Twin writing 56R from the R-suffixed day concepts (DVIGR, DVACR, DIASCR, DPENDR, SEPDR,
    ''' DINCAPR). Unlike the 56 method, its type 3 reference value is always SalarioMinimoDf,
    ''' whatever Aplica_Uma holds.
    ''' </summary>
    Public Function d_56_R_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mONCONFONAVIT As CLS_CONCEPTO
            Dim mPERIODO_ As CLS_PERIODO
            Dim mTRABAJADOR_ As CLS_TRABAJADORc
            Dim ValorSMDF, DiasCotizados, DiasEnMes, SalarioMinimoZona, SalarioXsm As Double

            Dim PorcInfoFijo As Double
            Dim DevolucionImssInfonavit As Double = 0


            mPERIODO_ = mPERIODO
            mTRABAJADOR_ = mTRABAJADOR

            DiasEnMes = DateTime.DaysInMonth(mPERIODO_.FechaInicial.Year, mPERIODO_.FechaInicial.Month)

            ' This twin never reads Aplica_Uma, so UMA_Diario is never used here.
            ValorSMDF = gPARAMS02.SalarioMinimoDf

            With mCONCEPTOS
                mONCONFONAVIT = .Item("56R")
                ' Captured handling matches the 56 method: the first non-zero of Cap1, Cap2, Cap3,
                ' or 0.
                If mONCONFONAVIT.Capturado Then
                    If mONCONFONAVIT.Cap1 <> 0 Then
                        mONCONFONAVIT.Total = mONCONFONAVIT.Cap1
                    ElseIf mONCONFONAVIT.Cap2 <> 0 Then
                        mONCONFONAVIT.Total = mONCONFONAVIT.Cap2
                    ElseIf mONCONFONAVIT.Cap3 <> 0 Then
                        mONCONFONAVIT.Total = mONCONFONAVIT.Cap3
                    Else
                        mONCONFONAVIT.Total = 0
                    End If
                Else
                    If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then

                            ' Day counting is the same as in the 56 method: incapacity rows are
                            ' subtracted with a zero clamp in proportional mode, and the unclamped
                            ' R-suffixed day totals are used otherwise.
                            If mTRABAJADOR.InfonavitProporcional Then
                                DiasCotizados = mTRABAJADOR.DiasCalculoInfonavit

                                Dim dias As Integer = 0
                                Dim sqlw As String = "(CLAVE_TRABAJADOR='" & mTRABAJADOR_.Clave.Trim & "') and " & _
                                                     "(FECHA>='" & Format(mTRABAJADOR_.FechaIniciaCredito, "dd/MM/yyyy") & "' and " & _
                                                           "FECHA<='" & Format(mPERIODO_.FechaFinal, "dd/MM/yyyy") & "') and " & _
                                                           "(tipo in ('I','M','T'))"
                                Dim drCapIncap As DataRow() = gdtINCAPACIDADES.Select(sqlw)
                                dias += drCapIncap.Length

                                DiasCotizados = DiasCotizados - dias

                                If DiasCotizados <= 0 Then DiasCotizados = 0
                            Else
                                DiasCotizados = (mCONCEPTOS.Item("DVIGR").Total _
                                                + mCONCEPTOS.Item("DVACR").Total _
                                                + mCONCEPTOS.Item("DIASCR").Total _
                                                + mCONCEPTOS.Item("DPENDR").Total _
                                                + mCONCEPTOS.Item("SEPDR").Total)
                                DiasCotizados = DiasCotizados - mCONCEPTOS.Item("DINCAPR").Total
                            End If

                            ' The percentage lookup and formulas are identical to the 56 method. A
                            ' missing bracket again leaves the percentage at 0.
                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then ''VSM
                                If mTRABAJADOR_.FechaOtorgamiento <= CDate("30/1/1998") Then
                                    SalarioMinimoZona = GetSalarioMinimo_(mTRABAJADOR_, mPERIODO_)
                                    SalarioXsm = mTRABAJADOR_.SueldoIntegrado / SalarioMinimoZona
                                    Dim SearchDesc As DataRow() = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & SalarioXsm & " AND Rango_superior >= " & SalarioXsm)
                                    If SearchDesc.Length > 0 Then

                                        If mTRABAJADOR_.ValorCredito = 20 Then
                                            PorcInfoFijo = SearchDesc(0)("20%")
                                        ElseIf mTRABAJADOR_.ValorCredito = 25 Then
                                            PorcInfoFijo = SearchDesc(0)("25%")
                                        ElseIf mTRABAJADOR_.ValorCredito = 30 Then
                                            PorcInfoFijo = SearchDesc(0)("30%")
                                        Else
                                            PorcInfoFijo = mTRABAJADOR.ValorCredito
                                        End If

                                    End If
                                Else
                                    PorcInfoFijo = mTRABAJADOR.ValorCredito
                                End If
                                mONCONFONAVIT.Total = ((PorcInfoFijo * (mTRABAJADOR.SueldoIntegrado * DiasCotizados)) / 100)

                            ElseIf mTRABAJADOR.TipoCredito = 2 Then
                                mONCONFONAVIT.Total = (((mTRABAJADOR.ValorCredito / DiasEnMes) * DiasCotizados))
                                DevolucionImssInfonavit = mTRABAJADOR.ValorCredito / 30 '30
                            ElseIf mTRABAJADOR.TipoCredito = 3 Then
                                mONCONFONAVIT.Total = (((ValorSMDF) * mTRABAJADOR.ValorCredito) / DiasEnMes) * DiasCotizados
                                DevolucionImssInfonavit = ((ValorSMDF) * mTRABAJADOR.ValorCredito) / 30 '30
                            End If

                        End If

                    Else
                        mONCONFONAVIT.Total = 0
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56_R_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets 56A from the first non-zero of Cap1, Cap2, Cap3 without checking Capturado. When all
    ''' three are zero, Total is left unchanged instead of being reset to 0.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                'AJUSTE CREDTO INFONAVIT
                If .Item("56A").Cap1 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap1
                ElseIf .Item("56A").Cap2 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap2
                ElseIf .Item("56A").Cap3 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Twin for 56AR, but its logic differs: it copies only Cap1 and only when the concept is
    ''' captured. Cap2 and Cap3 are ignored.
    ''' </summary>
    Public Function d_56A_R_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                'AJUSTE CREDTO INFONAVIT
                If .Item("56AR").Capturado Then
                    .Item("56AR").Total = .Item("56AR").Cap1
                Else
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_56A_R_AJUSTE_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 56C from the first non-zero of Cap1, Cap2, Cap3, with no Capturado check and no change
    ''' when all are zero. The annual, balance and overtime parameters are not read.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                'AJUSTE CREDTO INFONAVIT
                If .Item("56C").Cap1 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap1
                ElseIf .Item("56C").Cap2 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap2
                ElseIf .Item("56C").Cap3 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap3
                Else
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Twin for 56CR with the same first-non-zero rule over Cap1 to Cap3, leaving Total unchanged
    ''' when all three are zero.
    ''' </summary>
    Public Function d_56C_R_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                'AJUSTE CREDTO INFONAVIT
                If .Item("56CR").Cap1 <> 0 Then
                    .Item("56CR").Total = .Item("56CR").Cap1
                ElseIf .Item("56CR").Cap2 <> 0 Then
                    .Item("56CR").Total = .Item("56CR").Cap2
                ElseIf .Item("56CR").Cap3 <> 0 Then
                    .Item("56CR").Total = .Item("56CR").Cap3
                Else
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56C_R_ComplementoInfonavit : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets the 58 deduction. When captured, Total is Cap1, and a zero Cap1 explicitly writes 0.
    ''' When not captured, the fixed gPARAMS02.CuotaSindicalMonto is charged only if the worker's
    ''' trimmed CategoriaFactor equals "S" exactly and concept 01 has a positive Total this period,
    ''' so 01 must be computed first. Otherwise Total is left as it was.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("58").Capturado Then
                    If .Item("58").Cap1 <> 0 Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        .Item("58").Total = 0
                    End If
                Else
                    ' And does not short-circuit, so concept 01 is looked up even when the factor
                    ' test fails.
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And .Item("01").Total > 0 Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Twin for 58R. It conditions the fixed amount on 01R being positive instead of 01.
    ''' </summary>
    Public Function d_58_R_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("58R").Capturado Then
                    If .Item("58R").Cap1 <> 0 Then
                        .Item("58R").Total = .Item("58R").Cap1
                    Else
                        .Item("58R").Total = 0
                    End If
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And .Item("01R").Total > 0 Then
                        .Item("58R").Total = gPARAMS02.CuotaSindicalMonto
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_R_CUOTA_SINDICAL_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sets the 58A registration deduction. When captured, Total is Cap1 (0 if Cap1 is zero).
    ''' Otherwise gPARAMS02.InscripcionSindical is charged when CategoriaFactor is exactly "S" and
    ''' the PERC AcumuladoAnual in mANUALES is exactly zero, so any worker with a non-zero
    ''' accumulated PERC is not charged.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("58A").Capturado Then
                    If .Item("58A").Cap1 <> 0 Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        .Item("58A").Total = 0
                    End If
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And mANUALES.Item("PERC").AcumuladoAnual = 0 Then
                        .Item("58A").Total = gPARAMS02.InscripcionSindical
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try

    End Function

End Class
