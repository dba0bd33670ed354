' Computes one worker's deduction concepts for a payroll period by writing the Total of entries in
' the concept collection, keyed by codes such as "54" or "56B". Most methods let a hand-captured
' amount (Cap1, sometimes Cap2 or Cap3) win, and otherwise derive the total from worker data, the
' global parameters in gPARAMS02 and totals already set on other concepts. That makes call order
' matter: 54 reads 42; 55 reads PERC, 51, 51A, 52 and NOGR; 56B reads 56; and 56, 58A and 59 read
' day counts such as DIAS, DPXP, DPEND, DVIG and DDESC. Results reach callers only through the
' collection entries. Each method catches its own exceptions and shows them in a message box
' tagged with its name.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CALCULO_FORMULAS
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_WELREVO
    Implements I_FORMULARIO
#Region " ========================================================== 15.- DEDUCCIONES (DO) "
    ''' <summary>
    ''' Concept 54 and its companion 54A always receive the same amount. If 54 is captured with a
    ''' non-zero Cap1, that amount is used. If 54 is not captured, both copy concept 42's total. If
    ''' it is captured with Cap1 at zero, neither total is changed.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       mSALDOS As CLS_SALDOS_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                If .Item("54").Capturado Then
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured amount is copied as is, even when it is zero. Otherwise LoadKardexBasico runs on
    ''' the worker before CLS_CONCEPTO.CalculaPensionAlimenticia is called. That call gets the
    ''' company, worker, payroll type and period keys, the totals of PERC, 51, 51A, 52 and NOGR, and
    ''' six literal zeros in between.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try


            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("55").Capturado Then
                            mCONCEPTOS.Item("55").Total = mCONCEPTOS.Item("55").Cap1
                        Else
                            mTRABAJADOR.LoadKardexBasico()
                            mCONCEPTOS.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, mPERIODO.TipoNomina, mPERIODO.Clave, mCONCEPTOS.Item("PERC").Total, mCONCEPTOS.Item("51").Total, mCONCEPTOS.Item("51A").Total, mCONCEPTOS.Item("52").Total, 0, 0, 0, 0, 0, 0, mCONCEPTOS.Item("NOGR").Total)
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the period's credit discount for concept 56 according to the worker's TipoCredito:
    ''' 1 or 4 take a percentage of SueldoIntegrado, 2 prorates a fixed monthly amount, and 3
    ''' applies a multiple of a daily base over the bimester. Every branch multiplies by the same
    ''' day count, and a non-zero result can get a bimestral insurance premium added.
    ''' </summary>
    Public Function d_56_CREDITO_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim drReajuste() As DataRow
        Dim drFaltas() As DataRow
        Dim drIncapacidad() As DataRow
        Dim strCadena As String
        Dim SMDF As Double
        Dim SD_UMA As Double
        Dim SI_VSM As Double
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim DiasLaborados As Double = .Dias, DiasDelMes As Double
                        ' The number of days in the month of FechaInicial, for example 29 for a
                        ' February in a leap year. Only the fixed-quota branch uses it.
                        DiasDelMes = System.DateTime.DaysInMonth(.FechaInicial.Year, .FechaInicial.Month)
                        ' Removes the DIAS and DPXP totals from the worked days. Each formula
                        ' below adds them back together with DPEND, so the effective multiplier is
                        ' DiasTrabajados + DPEND. Example: DiasTrabajados 15, DIAS 2, DPXP 1 and
                        ' DPEND 0 give DiasLaborados 12 and a multiplier of 15.
                        DiasLaborados = mTRABAJADOR.DiasTrabajados - (mCONCEPTOS.Item("DIAS").Total + mCONCEPTOS.Item("DPXP").Total)



                        ' A captured Cap1 replaces the whole calculation, and the insurance
                        ' premium added further down is then never applied.
                        If mCONCEPTOS.Item("56").Capturado Then
                            mCONCEPTOS.Item("56").Total = mCONCEPTOS.Item("56").Cap1
                        Else
                            ' When Tipo_mov_infonavit equals 1, the total is forced to 0, as set
                            ' in the Else at the end of this block.
                            If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                                '''''''''''''''''''''''''''''''''''''''''
                                ' AJUSTES POR FALTAS E INCAPACIDAD
                                ''''''''''''''''''''''''''''''''''''''''
                                strCadena = "(cve146='" & mTRABAJADOR.Clave & "') and (fha194>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S' or tipo='P' or tipo='X')"
                                drFaltas = gdtFALTAS.Select(strCadena)
                                strCadena = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "') and (fecha>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and fecha<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "')"
                                drIncapacidad = gdtINCAPACIDADES.Select(strCadena)

                                ' With a TipoCredito other than 1, 2, 3 or 4, no branch assigns a
                                ' value. The total keeps its prior value, and only the premium
                                ' check below can still change it.
                                If (mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4) Then 'PORCENTAJE SOBRE SUELDO INTEGRADO

                                    ' Only credits granted on or before this date go through
                                    ' the reduction table. Later credits apply ValorCredito as
                                    ' a plain percentage. The date is built from its parts,
                                    ' so it does not depend on the current culture.
                                    If mTRABAJADOR.FechaOtorgamiento <= New Date(1998, 1, 30) Then
                                        ' The base is UMA_Diario when concept 56 has AplicaUma set
                                        ' to "SI", and SalarioMinimoDf otherwise. IIf evaluates
                                        ' both parameter reads either way.
                                        SD_UMA = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                        ' Expresses the integrated wage in multiples of the base.
                                        ' For example, SueldoIntegrado 500 over a base of 100
                                        ' gives 5.
                                        SI_VSM = (mTRABAJADOR.SueldoIntegrado / (SD_UMA))
                                        ' Picks the reduction table row whose range holds SI_VSM,
                                        ' with the lower bound excluded and the upper bound
                                        ' included. So a value equal to a row's Rango_inferior
                                        ' falls into the row below it.
                                        drReajuste = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & SI_VSM & " AND Rango_superior >= " & SI_VSM)
                                        Dim Decremento As Double = 0
                                        ' If no row matches, Decremento stays 0 and the total
                                        ' becomes 0. This holds even for credit values other than
                                        ' 20, 25 and 30, because that fallback is inside this
                                        ' check.
                                        If drReajuste.Length > 0 Then
                                            ' Only the credit values 20, 25 and 30 read a column
                                            ' of the same name from the matched row. Any other
                                            ' value is used directly as the percentage.
                                            If mTRABAJADOR.ValorCredito = 20 Then
                                                Decremento = drReajuste(0).Item("20%")
                                            ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                                Decremento = drReajuste(0).Item("25%")
                                            ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                                Decremento = drReajuste(0).Item("30%")
                                            Else
                                                Decremento = mTRABAJADOR.ValorCredito
                                            End If
                                        End If
                                        ' Applies Decremento as a percentage of the integrated
                                        ' wage over the day multiplier. Example: Decremento 20,
                                        ' SueldoIntegrado 500 and 15 days give 20 * 500 * 15 / 100
                                        ' = 1500.
                                        mCONCEPTOS.Item("56").Total = (Decremento * (mTRABAJADOR.SueldoIntegrado * (DiasLaborados + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIAS").Total + mCONCEPTOS.Item("DPXP").Total))) / 100
                                    Else
                                        ' The same formula with ValorCredito as the percentage.
                                        ' Example: 25, 400 and 15 days give 1500.
                                        mCONCEPTOS.Item("56").Total = (mTRABAJADOR.ValorCredito * (mTRABAJADOR.SueldoIntegrado * (DiasLaborados + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIAS").Total + mCONCEPTOS.Item("DPXP").Total)) / 100)
                                    End If

                                ElseIf mTRABAJADOR.TipoCredito = 2 Then 'CUOTA FIJA
                                    ' Prorates the monthly ValorCredito by calendar days. Example:
                                    ' 3100 in a 31-day month over 15 days gives 100 * 15 = 1500.
                                    mCONCEPTOS.Item("56").Total = (mTRABAJADOR.ValorCredito / DiasDelMes) * (DiasLaborados + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIAS").Total + mCONCEPTOS.Item("DPXP").Total)
                                ElseIf mTRABAJADOR.TipoCredito = 3 Then 'VECES SALARIO MINIMO

                                    ' A positive FactorSubcidio replaces the UMA or minimum-wage
                                    ' base. Both branches spread ValorCredito * 2 base units over
                                    ' mPERIODO.Dias_Bim days. Example: factor 100, ValorCredito
                                    ' 15, Dias_Bim 60 and 15 days give 100 * 15 * 2 / 60 * 15 =
                                    ' 750.
                                    If gPARAMS02.FactorSubcidio > 0 Then
                                        Dim FactorSMA As Double = gPARAMS02.FactorSubcidio
                                        mCONCEPTOS.Item("56").Total = FactorSMA * mTRABAJADOR.ValorCredito * 2 / (mPERIODO.Dias_Bim) * (DiasLaborados + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIAS").Total + mCONCEPTOS.Item("DPXP").Total)
                                    Else
                                        ' The same UMA-or-minimum-wage choice as in the percentage
                                        ' branch, here driven by concept 56's AplicaUma flag.
                                        SMDF = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                        Dim Dias_Bim As Integer = DiasBimestre_(mPERIODO.FechaInicial)
                                        mCONCEPTOS.Item("56").Total = SMDF * mTRABAJADOR.ValorCredito * 2 / (mPERIODO.Dias_Bim) * (DiasLaborados + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIAS").Total + mCONCEPTOS.Item("DPXP").Total)
                                    End If

                                End If
                                'GRUPO 2 - ESPE
                                'Se cobrará en el bimestre de Enero y Julio la prima del seguro de vida
                                If mPERIODO.IsBimestreInicio And mCONCEPTOS.Item("56").Total <> 0 Then
                                    ' Added only in a period flagged IsBimestreInicio and only
                                    ' when the computed credit is non-zero, so a worker with no
                                    ' discount is not charged the premium.
                                    mCONCEPTOS.Item("56").Total += gPARAMS02.PolizaSeguroInfonavit
                                End If

                            Else
                                ' Tipo_mov_infonavit 1 clears the concept instead of leaving an
                                ' earlier value in place.
                                mCONCEPTOS.Item("56").Total = 0
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            ' An exception, for example from a missing column in the reduction table, leaves
            ' concept 56 with whatever value it held at that point.
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes the first non-zero of Cap1, Cap2 and Cap3 without checking Capturado. If all three are
    ''' zero, the total is not changed.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("56A").Cap1 <> 0 Then
                        .Item("56A").Total = .Item("56A").Cap1
                    ElseIf .Item("56A").Cap2 <> 0 Then
                        .Item("56A").Total = .Item("56A").Cap2
                    ElseIf .Item("56A").Cap3 <> 0 Then
                        .Item("56A").Total = .Item("56A").Cap3
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Must run after d_56_CREDITO_INFONAVIT_, because a zero total on concept 56 clears 56B.
    ''' </summary>
    Public Function d_56B_SEGURO_VIVIENDA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mPERIODO
                With mCONCEPTOS
                    If .Item("56").Total <> 0 Then
                        ' A captured concept takes the first non-zero of Cap1, Cap2 and Cap3. If
                        ' all are zero, it falls back to Cap1, which is 0.
                        If .Item("56B").Capturado Then
                            If .Item("56B").Cap1 <> 0 Then
                                .Item("56B").Total = .Item("56B").Cap1
                            ElseIf .Item("56B").Cap2 <> 0 Then
                                .Item("56B").Total = .Item("56B").Cap2
                            ElseIf .Item("56B").Cap3 <> 0 Then
                                .Item("56B").Total = .Item("56B").Cap3
                            Else
                                .Item("56B").Total = .Item("56B").Cap1
                            End If
                        Else

                            ' Fills AcumuladoBimestral up to a ceiling of 13 across the bimester.
                            ' The first period charges 13, middle periods charge 3.25 while that
                            ' still fits, and the last period charges whatever is left.
                            ' IsBimestreFin is tested first, so a period flagged as both start and
                            ' end charges the remainder.
                            If .Item("56B").AcumuladoBimestral < 13 Then
                                If mPERIODO.IsBimestreFin Then
                                    .Item("56B").Total = 13 - .Item("56B").AcumuladoBimestral
                                ElseIf mPERIODO.IsBimestreInicio Then
                                    .Item("56B").Total = 13
                                Else
                                    ' Example: an accumulated 9.75 still takes 3.25, because 13 is
                                    ' allowed. An accumulated 11 takes only the remaining 2.
                                    If ((.Item("56B").AcumuladoBimestral + 3.25) <= 13) Then
                                        .Item("56B").Total = 3.25
                                    Else
                                        .Item("56B").Total = 13 - .Item("56B").AcumuladoBimestral
                                    End If
                                End If
                            Else
                                ' Once 13 or more has been accumulated, nothing more is charged in
                                ' the bimester.
                                .Item("56B").Total = 0
                            End If
                        End If
                    Else

                        .Item("56B").Total = 0
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_56B_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 is used when it is non-zero or when the concept is captured, so a captured zero gives
    ''' 0. Otherwise Cap2, then Cap3, is tried. If the concept is not captured and all three are
    ''' zero, the total is not changed.
    ''' </summary>
    Public Function d_57_FONACOT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                If (.Item("57").Cap1 <> 0 Or .Item("57").Capturado) Then
                    .Item("57").Total = .Item("57").Cap1
                Else
                    If .Item("57").Cap2 <> 0 Then
                        .Item("57").Total = .Item("57").Cap2
                    ElseIf .Item("57").Cap3 <> 0 Then
                        .Item("57").Total = .Item("57").Cap3
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_57_FONACOT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured concept gives Cap1, or 0. Otherwise only worker types "SA" and "SB" (trimmed) get
    ''' CuotaSindicalMonto, and other types keep their prior total. A Nothing TipoTrabajador raises
    ''' in Trim and ends in the catch.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try


            With mCONCEPTOS
                If .Item("58").Capturado Then
                    If .Item("58").Cap1 <> 0 Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        .Item("58").Total = 0
                    End If
                ElseIf mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                    'Sólo aplica a trabajadores sindicalizados
                    .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Charges InscripcionSindical once the period qualifies. Three things must all hold: the last
    ''' movement is "A" in any letter case, the worker type is "SA" or "SB", and either
    ''' FechaUltimoMov lies between FechaInicial and FechaFinal inclusive or DPEND's total is
    ''' positive. Because And binds tighter than Or, the DPEND test is an alternative only to the
    ''' date range.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try


            With mCONCEPTOS
                If .Item("58A").Capturado Then
                    If .Item("58A").Cap1 <> 0 Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        .Item("58A").Total = 0
                    End If
                Else
                    ' A FechaUltimoMov equal to FechaFinal still counts. A captured amount
                    ' bypasses all of these conditions.
                    If ((mTRABAJADOR.UltimoMovimiento IsNot Nothing AndAlso mTRABAJADOR.UltimoMovimiento.ToUpper = "A" And _
                    (mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB")) And _
                    (DateTime.Compare(mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial) >= 0 And _
                    DateTime.Compare(mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaFinal) <= 0 Or .Item(("DPEND")).Total > 0)) Then
                        .Item("58A").Total = gPARAMS02.InscripcionSindical
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The base is UMA_Diario or SalarioMinimoDf, chosen by concept 59's AplicaUma flag.
    ''' </summary>
    Public Function d_59_ALIMENTOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try


            With mCONCEPTOS
                With mTRABAJADOR
                    Dim SMDF As Double = IIf(mCONCEPTOS.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The threshold is 2.4 times the base. For example, a base of 100 gives 240.
                    Dim tope As Double = SMDF * 2.0 * 1.2
                    Dim dias As Integer
                    If mCONCEPTOS.Item("59").Capturado Then
                        If mCONCEPTOS.Item("59").Cap1 <> 0 Then
                            mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap1
                        Else
                            mCONCEPTOS.Item("59").Total = 0
                        End If
                    ElseIf (mTRABAJADOR.SueldoDiario > tope And gPARAMS02.DescuentoComedor And mTRABAJADOR.ClaveDepartamento.Trim <> "0901") Then
                        ' Assigning to an Integer rounds the day totals to a whole number.
                        dias = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DPEND").Total
                        dias = dias - mCONCEPTOS.Item("DDESC").Total
                        ' The day count is DVIG + DPEND - DDESC, floored at 0.
                        dias = IIf(dias < 0, 0, dias)
                        ' Example: a base of 100 and DVIG 15, DPEND 0, DDESC 2 give 13 days and
                        ' 100 * 0.2 * 13 = 260.
                        mCONCEPTOS.Item("59").Total = SMDF * 0.2 * dias
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_ALIMENTOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first non-zero of Cap1, Cap2 and Cap3 regardless of Capturado. If all are zero,
    ''' the total is not changed.
    ''' </summary>
    Public Function d_60A_SEG_VIDA_CONFI_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS

                If .Item("60A").Cap1 <> 0 Then
                    .Item("60A").Total = .Item("60A").Cap1
                ElseIf .Item("60A").Cap2 <> 0 Then
                    .Item("60A").Total = .Item("60A").Cap2
                ElseIf .Item("60A").Cap3 <> 0 Then
                    .Item("60A").Total = .Item("60A").Cap3
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEG_VIDA_CONFI_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same first-non-zero cascade over Cap1, Cap2 and Cap3, ignoring Capturado.
    ''' </summary>
    Public Function d_60B_DEDUCCION_COMP_PTU_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS

                If .Item("60B").Cap1 <> 0 Then
                    .Item("60B").Total = .Item("60B").Cap1
                ElseIf .Item("60B").Cap2 <> 0 Then
                    .Item("60B").Total = .Item("60B").Cap2
                ElseIf .Item("60B").Cap3 <> 0 Then
                    .Item("60B").Total = .Item("60B").Cap3
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_60B_DEDUCCION_COMP_PTU_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region " ========================================================== 19.- OTRAS DEDUCCIONES (WELREVO) "

    ''' <summary>
    ''' Applies the Cap1, Cap2, Cap3 cascade to entry "61". If all are zero, the total is left
    ''' unchanged.
    ''' </summary>
    Public Function d_61_PAGO_X_CHEQUE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS

                If .Item("61").Cap1 <> 0 Then
                    .Item("61").Total = .Item("61").Cap1
                ElseIf .Item("61").Cap2 <> 0 Then
                    .Item("61").Total = .Item("61").Cap2
                ElseIf .Item("61").Cap3 <> 0 Then
                    .Item("61").Total = .Item("61").Cap3
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_61_PAGO_X_CHEQUE_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the same Cap1, Cap2, Cap3 cascade, also on entry "61".
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS

                If .Item("61").Cap1 <> 0 Then
                    .Item("61").Total = .Item("61").Cap1
                ElseIf .Item("61").Cap2 <> 0 Then
                    .Item("61").Total = .Item("61").Cap2
                ElseIf .Item("61").Cap3 <> 0 Then
                    .Item("61").Total = .Item("61").Cap3
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
    '=========================================================================
    Public Function d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                     mSALDOS As CLS_SALDOS_COLLECTION) As Object
        ' Only Cap1 matters here, whether or not the concept is captured, and a zero Cap1 clears
        ' the total. mSALDOS is not read.
        Try


            With mCONCEPTOS
                If .Item("62").Cap1 <> 0 Then
                    .Item("62").Total = .Item("62").Cap1
                Else
                    .Item("62").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured concept gives Cap1, or 0. Otherwise the total is rebuilt from the open balance
    ''' records for concept 63.
    ''' </summary>
    Public Function d_63_PRESTAMO_CAJA_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try


            With mCONCEPTOS
                Dim res As Double
                If .Item("63").Capturado Then
                    If .Item("63").Cap1 <> 0 Then
                        .Item("63").Total = .Item("63").Cap1
                    Else
                        .Item("63").Total = 0
                    End If
                Else
                    'OBTENIENDO LOS PRESTAMOS
                    .Item("63").Total = 0
                    ' A Nothing collection, or one with no records for concept 63, leaves the
                    ' total at 0.
                    If mSALDOS IsNot Nothing Then
                        For Each RegSaldo As CLS_SALDOS In mSALDOS
                            If RegSaldo.ClaveConcepto = "63" Then
                                ' Charges the scheduled Descuento while some balance would remain,
                                ' and otherwise charges the rest of the balance. Example: Saldo
                                ' 500 and Descuento 200 charge 200 and leave 300. Saldo 150 and
                                ' Descuento 200 give res -50, charge 150 and leave 0.
                                res = RegSaldo.Saldo - RegSaldo.Descuento
                                .Item("63").Total += IIf(res > 0, RegSaldo.Descuento, RegSaldo.Saldo)
                                ' The total adds up every matching record, but Saldo is
                                ' overwritten on each pass. So it holds the remaining balance of
                                ' the last matching record only.
                                mCONCEPTOS.Item("63").Saldo = IIf(res > 0, res, 0)
                            End If
                        Next
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRESTAMO_CAJA_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured concept is assigned, Cap1 or 0. Otherwise the total is not changed, and
    ''' mSALDOS and mANUALES are not read.
    ''' </summary>
    Public Function d_64_CAJA_DE_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try


            With mCONCEPTOS
                'CAJA DE AHORRO.
                If .Item("64").Capturado Then
                    If .Item("64").Cap1 <> 0 Then
                        .Item("64").Total = .Item("64").Cap1
                    Else
                        .Item("64").Total = 0
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_64_CAJA_DE_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the total only when the concept is captured, to Cap1 or 0. mSALDOS is not read.
    ''' </summary>
    Public Function d_64A_CAJA_DE_AHORRO_DIC_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try

            With mCONCEPTOS
                If .Item("64A").Capturado Then
                    If .Item("64A").Cap1 <> 0 Then
                        .Item("64A").Total = .Item("64A").Cap1
                    Else
                        .Item("64A").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_64A_CAJA_DE_AHORRO_DIC_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured concept gives Cap1, or 0. Otherwise a worker with a non-blank Referencia is
    ''' charged 20% of the base for each period day; for example, a base of 100 and 15 days give
    ''' 300. A blank Referencia leaves the total unchanged.
    ''' </summary>
    Public Function d_65_HABITACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try


            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        If mCONCEPTOS.Item("65").Capturado Then
                            If mCONCEPTOS.Item("65").Cap1 <> 0 Then
                                mCONCEPTOS.Item("65").Total = mCONCEPTOS.Item("65").Cap1
                            Else
                                mCONCEPTOS.Item("65").Total = 0
                            End If
                        Else
                            ' The choice between UMA_Diario and SalarioMinimoDf follows concept
                            ' 65's own AplicaUma flag.
                            Dim SMDF As Double = IIf(mCONCEPTOS.Item("65").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If mTRABAJADOR.Referencia.Trim <> "" Then
                                mCONCEPTOS.Item("65").Total = SMDF * 0.2 * mPERIODO.Dias
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_HABITACION_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured concept is assigned, Cap1 or 0. Otherwise the total stays as it was.
    ''' </summary>
    Public Function d_65A_CxC_EMPLEADOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try


            With mCONCEPTOS
                If .Item("65A").Capturado Then
                    If .Item("65A").Cap1 <> 0 Then
                        .Item("65A").Total = .Item("65A").Cap1
                    Else
                        .Item("65A").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_CxC_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured concept takes Cap1, then Cap2, and otherwise 0. A concept that is not captured
    ''' keeps its prior total.
    ''' </summary>
    Public Function d_66_FUNCIONARIOS_EMPLEADOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("66").Capturado Then
                    If .Item("66").Cap1 <> 0 Then
                        .Item("66").Total = .Item("66").Cap1
                    ElseIf .Item("66").Cap2 <> 0 Then
                        .Item("66").Total = .Item("66").Cap2
                    Else
                        .Item("66").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
