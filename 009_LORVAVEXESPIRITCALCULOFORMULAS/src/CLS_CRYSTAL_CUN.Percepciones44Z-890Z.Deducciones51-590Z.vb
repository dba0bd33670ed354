' Computes payroll perception and deduction concepts for one worker and period by reading and
' writing the Total, Exento and Gravado fields of items in the shared mCONCEPTOS collection, using
' annual accumulations from mANUALES and global parameters from gPARAMS02. A captured item
' (Capturado, Cap1 to Cap3) overrides the formula, mostly by taking the first nonzero of Cap1,
' Cap2 and Cap3 in that order. p_45_ValesDespensa, p_50_AJUSTE_SUELDOS_NETOS_ and
' p_56B_RembolsoInfonavit add into the running totals PSGR and PGR1, which d_51_ISPT_ later reads,
' so they must run before it and only once per calculation. The methods return no value, and any
' exception is shown in a message box and then swallowed.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_ROUTINES
Imports LORVAVEX.ESPIRIT.MOD_CALCULO_NOMINA
Imports Microsoft.VisualBasic
Imports System.Math

Partial Public Class CLS_CRYSTAL_CUN
    Implements I_FORMULARIO

#Region " PER-CEPCIONES "

    ''' <summary>
    ''' Folds the 44, 44A and 28 totals into 44Z, or takes a captured amount instead, and then
    ''' zeroes those three so their amounts appear only under 44Z; it therefore has to run after
    ''' they are computed. Example: 44 = 1000, 44A = 200 and 28 = 300 give 44Z = 1500. 44Z carries
    ''' no Exento or Gravado split.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(mTRABAJADOR As CLS_TRABAJADORc,
                             mPERIODO As CLS_PERIODO,
                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                             )
        Try
            With mCONCEPTOS
                If .Item("44Z").Capturado Then
                    ' When captured, Cap1, Cap2 and Cap3 are tried in that order and the first
                    ' nonzero one wins; if all three are zero, Total keeps whatever it held
                    ' before.
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1

                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2

                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3

                    End If
                Else
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If

                ' The three source totals are cleared in both branches, so when 44Z is captured
                ' their computed amounts are dropped rather than added.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0

                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The amount is either captured or prorated from a monthly value over dias_servidos and capped
    ''' at limite. The exempt part is the lesser of that amount and the exempt balance left
    ''' (exento_monto times 30, less the EX49 accumulation in mANUALES). Only the gravado remainder
    ''' is added to PSGR.
    ''' </summary>
    Public Function p_45_ValesDespensa(mTRABAJADOR As CLS_TRABAJADORc,
                                  mPERIODO As CLS_PERIODO,
                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  mSALDOS As CLS_SALDOS_COLLECTION,
                                  mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                  )
        ' **************************************************************************************************
        ' Cálculo de Vales de Despensa (Valor Histórico)
        ' **************************************************************************************************
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mANUALES
                        ' Inside these nested With blocks the innermost one wins, so every bare
                        ' .Item refers to mCONCEPTOS; mANUALES is only reached by name.
                        With mCONCEPTOS
                            Dim uma_monto As Double
                            Dim exento_monto As Double
                            ' IIf evaluates both choices and returns Object, converted here to
                            ' Double. The cap base depends on the AplicaUma text "SI", while the
                            ' exempt base depends on Exento_UMA, so the two bases can differ.
                            uma_monto = IIf(.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            exento_monto = IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            ' limite = uma_monto times (15 + DPEND); e.g. uma_monto 100 and DPEND
                            ' 2 give 1700. It caps only the computed amount, not a captured one.
                            Dim limite As Double   ' Límite máximo asegurado como monto exento legal.
                            ' e.g. exento_monto 100 gives 3000; with 1200 already accumulated in
                            ' EX49 the remaining balance is 1800. A negative remainder is clamped
                            ' to 0, so no exemption is granted.
                            Dim MontoEx As Double   ' Monto Exento de ISR Valor
                            Dim Monto As Double     ' Monto Calculado
                            Dim Exento As Double    ' Monto Exento real luego de las validaciones

                            ' Obtiene el Límite Exento Legal.
                            limite = uma_monto * (15 + .Item("DPEND").Total)
                            ' Una vez obtenido el límite verificamos su acumulado anual.
                            MontoEx = exento_monto * 30

                            ' EX49 Monto exento acumulado a la fecha
                            MontoEx = MontoEx - mANUALES.Item("EX49").AcumuladoMensual

                            ' Si nos quedamos sin Exento entonces ya no podemos calcular nada ni deducir Exento.
                            MontoEx = IIf(MontoEx <= 0, 0, MontoEx)


                            ' Captured branch: Cap1 is the amount as given, without the limite
                            ' cap, and only its exempt part is bounded by MontoEx.
                            If .Item("45").Capturado Then
                                ' Proponemos el Monto Capturado
                                Monto = .Item("45").Cap1

                                ' Si el Monto Capturado es mayor al Limite Exento Anual entonces 
                                ' calculará todo el monto como gravable.
                                If Monto > MontoEx Then
                                    Exento = MontoEx

                                Else
                                    Exento = Monto

                                End If
                            Else
                                Dim dias_servidos As Double
                                ' Aquí calculamos la proporción de Vales de Despensa
                                dias_servidos = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                                ' Subtracting (DAUS - DIASO) takes DAUS off and adds DIASO back;
                                ' e.g. DVIG 13, DVAC 2, DAUS 1 and DIASO 1 give 15 - (1 - 1) = 15.
                                dias_servidos -= .Item("DAUS").Total - .Item("DIASO").Total

                                Dim dias_mes As Integer
                                ' A per-worker Vales_Valor takes precedence over the global
                                ' parameters; Vales_Mes 0 prorates it over the calendar days of
                                ' the period's starting month, and 1 prorates it over a fixed 30.
                                If mTRABAJADOR.Vales_Valor <> 0 Then
                                    If mTRABAJADOR.Vales_Mes = 0 Then
                                        dias_mes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                                    End If
                                    If mTRABAJADOR.Vales_Mes = 1 Then
                                        dias_mes = 30
                                    End If
                                    ' e.g. Vales_Valor 3000, Vales_Mes 1 and 15 dias_servidos give
                                    ' 3000 / 30 * 15 = 1500.
                                    Monto = mTRABAJADOR.Vales_Valor / dias_mes * dias_servidos

                                Else
                                    Dim vales_valor As Double

                                    ' Without a worker value, category S uses ValesDespensaSc over
                                    ' the calendar days of the month, and any other category uses
                                    ' ValesDespensaCc over 30 days; e.g. ValesDespensaSc 3100 in a
                                    ' 31-day month with 15 days gives 1500.
                                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                                        vales_valor = gPARAMS02.ValesDespensaSc  'parámetro de vales de despensa cencillo
                                        dias_mes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                                    Else
                                        vales_valor = gPARAMS02.ValesDespensaCc  'parámetro de vales de despensa completo
                                        dias_mes = 30
                                    End If

                                    Monto = vales_valor / dias_mes * dias_servidos

                                End If

                                '   Verifica si el Monto para Vales excede del límite mensual
                                If Monto > limite Then
                                    ' The computed amount is capped before the exempt split; e.g.
                                    ' 1800 against limite 1700 becomes 1700.
                                    Monto = limite
                                End If

                                ' Al final tomamos el Monto Calculado o el Exento, considerando 
                                ' siempre el Menor de Ambos.
                                If Monto > MontoEx Then
                                    ' With Monto 1700 and MontoEx 1800 the exempt part is 1700;
                                    ' with MontoEx 500 it is 500, leaving 1200 gravado.
                                    Exento = MontoEx
                                Else
                                    Exento = Monto
                                End If

                            End If

                            ' Aplica el pago solamente si excede de cero.
                            If Monto > 0 Then
                                ' Nothing is written when Monto is zero or negative, so 45, 49,
                                ' EX49 and PSGR keep their prior values. 49 and EX49 receive the
                                ' exempt amount, and only Total minus Exento is added to PSGR, so
                                ' running this twice adds it twice.
                                .Item("45").Total = Monto
                                .Item("45").Exento = Exento
                                .Item("49").Total = Exento
                                .Item("EX49").Total = Exento
                                .Item("PSGR").Total += .Item("45").Total - .Item("45").Exento
                            End If
                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the vales complement 45A as fully gravado. A captured Cap1 is prorated over
    ''' dias_servidos for the listed company and branch combinations. An uncaptured amount is
    ''' computed only for company 006 with category C. Every other case leaves 45A at zero.
    ''' </summary>
    Public Function p_45A_ComplementoVales(mTRABAJADOR As CLS_TRABAJADORc,
                                    mPERIODO As CLS_PERIODO,
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    mSALDOS As CLS_SALDOS_COLLECTION,
                                    mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                    )
        ' **************************************************************************************************
        ' Cálculo de Complemento de Vales Referenciado si Gravable
        '**************************************************************************************************
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mANUALES
                        ' Total is reset first, so combinations matched by none of the branches
                        ' below end with 45A at zero.
                        mCONCEPTOS.Item("45A").Total = 0
                    End With
                    ' Inside With mTRABAJADOR this call goes to the worker; after End With the
                    ' bare dot refers to mCONCEPTOS again.
                    .LoadKardexBasico()
                End With
                Dim dias_mes As Double = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                Dim dias_servidos As Double
                ' dias_servidos adds DVIG, DVAC, SEPD, DPEND and DIASO and subtracts DAUS; e.g.
                ' DVIG 14, DVAC 1, DAUS 1 and DIASO 1 give 15.
                dias_servidos = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total +
                              mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                dias_servidos = dias_servidos - mCONCEPTOS.Item("DAUS").Total
                dias_servidos = dias_servidos + mCONCEPTOS.Item("DIASO").Total

                ' Validacion 
                Dim dias_servidos_anual As Double
                dias_servidos_anual = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual +
                              mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                dias_servidos_anual = dias_servidos_anual - mANUALES.Item("DAUS").AcumuladoMensual
                dias_servidos_anual = dias_servidos_anual + mANUALES.Item("DIASO").AcumuladoMensual
                '' Fin

                Dim uma_monto As Double = IIf(mCONCEPTOS.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * dias_servidos
                If mCONCEPTOS.Item("45A").Capturado Then
                    ' The company checks are separate If blocks, but their conditions exclude each
                    ' other, so at most one assigns. Category C divides Cap1 by a fixed 30 and
                    ' other categories by the calendar days; e.g. Cap1 600 and 15 days give 300
                    ' for C and about 290.32 in a 31-day month otherwise.
                    If mTRABAJADOR.ClaveCompania.Trim = "001" Or mTRABAJADOR.ClaveCompania.Trim = "004" Then
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = .Item("45A").Cap1 / 30 * dias_servidos
                        Else
                            .Item("45A").Total = .Item("45A").Cap1 / dias_mes * dias_servidos
                        End If
                    End If
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = .Item("45A").Cap1 / 30 * dias_servidos
                        Else
                            .Item("45A").Total = .Item("45A").Cap1 / dias_mes * dias_servidos
                        End If
                    End If
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "012" Then
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = .Item("45A").Cap1 / 30 * dias_servidos
                        Else
                            .Item("45A").Total = .Item("45A").Cap1 / dias_mes * dias_servidos
                        End If
                    End If

                    If mTRABAJADOR.ClaveCompania.Trim = "002" Or mTRABAJADOR.ClaveCompania.Trim = "003" Then
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = .Item("45A").Cap1 / 30 * dias_servidos
                        Else
                            .Item("45A").Total = .Item("45A").Cap1 / dias_mes * dias_servidos
                        End If
                    End If
                    ' For company 006 only category S prorates the captured amount; category C and
                    ' any other category keep 45A at zero on this path.
                    If mTRABAJADOR.ClaveCompania.Trim = "006" Then 'Esta condición es para calcular la proporción de la capturada, especialmente para la compañía 006
                        If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                            .Item("45A").Total = .Item("45A").Cap1 / dias_mes * dias_servidos
                        End If
                    End If
                Else
                    If mTRABAJADOR.ClaveCompania.Trim = "006" Then
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then

                            uma_monto = IIf(mCONCEPTOS.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * dias_servidos 'para la empresa 006 que en lugar de calcualr vales calcular complentos de vales por monto diario
                            ' Uncaptured company 006, category C: 10% of SueldoDiario per day
                            ' served, capped at uma_monto; e.g. SueldoDiario 500 and 15 days give
                            ' 750, below a cap of 1500, so 750 stays.
                            .Item("45A").Total = mTRABAJADOR.SueldoDiario * 0.1 * dias_servidos

                            If .Item("45A").Total > uma_monto Then
                                .Item("45A").Total = uma_monto 'Si el valor de los vales resulta mayor a la cuota de UMA: Valor PSGR=UMA*dias_servidos
                            End If
                        End If
                    End If
                End If

                ' Exento is forced to zero, so Gravado equals Total in every branch.
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the subsidy 46 only when Subsidio_Incap is nonzero, taking the first nonzero of
    ''' Cap1 (times 40% of SueldoDiario), Cap2 (times SueldoDiario) or Cap3 (used directly); the
    ''' parameter then makes the total fully gravado (1) or fully exento (2).
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR As CLS_TRABAJADORc,
                                       mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' **************************************************************************************************
        ' para hacer cambios, ver formulas... Ctrl+F9 de concepto
        ' **************************************************************************************************
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    ' Subsidio_Incap 0 leaves 46 untouched; Exit Function inside the Try and With
                    ' blocks skips the rest.
                    If gPARAMS02.Subsidio_Incap = 0 Then 'no usar el subsidio por incapacidad
                        Exit Function
                    End If

                    ' e.g. SueldoDiario 400 and Cap1 3 give 400 * 0.4 * 3 = 480, while Cap2 1.5
                    ' alone gives 600. If all three are zero, Total keeps its prior value.
                    If .Item("46").Cap1 <> 0 Then
                        ' Calculo 1 parametrizable
                        .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1

                    ElseIf .Item("46").Cap2 <> 0 Then ' porcentaje
                        .Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2

                    ElseIf .Item("46").Cap3 <> 0 Then ' monto
                        ' Monto por cantidad de días
                        .Item("46").Total = .Item("46").Cap3

                    End If

                    ' Values of Subsidio_Incap other than 0, 1 and 2 still compute Total but leave
                    ' Exento and Gravado as they were.
                    If gPARAMS02.Subsidio_Incap = 1 Then
                        .Item("46").Exento = 0
                        .Item("46").Gravado = .Item("46").Total
                    End If

                    If gPARAMS02.Subsidio_Incap = 2 Then
                        .Item("46").Exento = .Item("46").Total
                        .Item("46").Gravado = 0
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 50 from the first nonzero of Cap1, Cap2 or Cap3, each taken as the amount itself, adds
    ''' its Total to PGR1 and treats it as fully gravado.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                          )
        Try
            With mCONCEPTOS

                If .Item("50").Cap1 <> 0 Then
                    ' Calculo 1 parametrizable
                    .Item("50").Total = .Item("50").Cap1

                ElseIf .Item("50").Cap2 <> 0 Then ' porcentaje
                    .Item("50").Total = .Item("50").Cap2

                ElseIf .Item("50").Cap3 <> 0 Then ' monto
                    ' Monto por cantidad de días
                    .Item("50").Total = .Item("50").Cap3

                End If

                ' This is added even when no Cap is set, so whatever Total already held reaches
                ' PGR1; because of the +=, the method should run once per calculation and before
                ' d_51_ISPT_ reads PGR1.
                .Item("PGR1").Total += .Item("50").Total

                '  Si su monto fuera capturado no afectaría al exento, queda todo gravado
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same pattern as p_50_AJUSTE_SUELDOS_NETOS_ for 56B: the first nonzero Cap
    ''' becomes Total, which is added to PGR1 and treated as fully gravado.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(mTRABAJADOR As CLS_TRABAJADORc,
                                       mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       mSALDOS As CLS_SALDOS_COLLECTION,
                                       mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                       )
        Try
            With mCONCEPTOS

                If .Item("56B").Cap1 <> 0 Then
                    ' Calculo 1 parametrizable
                    .Item("56B").Total = .Item("56B").Cap1

                ElseIf .Item("56B").Cap2 <> 0 Then ' porcentaje
                    .Item("56B").Total = .Item("56B").Cap2

                ElseIf .Item("56B").Cap3 <> 0 Then ' monto
                    ' Monto por cantidad de días
                    .Item("56B").Total = .Item("56B").Cap3

                End If

                ' As with 50, the += accumulates into PGR1 on every call.
                .Item("PGR1").Total += .Item("56B").Total

                '  Si su monto fuera capturado no afectaría al exento, queda todo gravado
                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies Cap1 into 890Z only when it is captured; otherwise Total is left as it was, and
    ''' Exento and Gravado are never touched.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(mTRABAJADOR As CLS_TRABAJADORc,
                                    mPERIODO As CLS_PERIODO,
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                    )
        ' **************************************************************************************************
        ' Afecta en cálculos:   1030
        ' Se clasifica como   : Sin Efecto, sin gravado ni exento
        ' Operación Directa:    -
        ' **************************************************************************************************
        Try
            With mCONCEPTOS
                ' 890Z Ajuste Negativo
                If .Item("890Z").Capturado Then
                    .Item("890Z").Total = .Item("890Z").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies Cap1 into 590Z only when it is captured; otherwise Total stays as it was, with no
    ''' Exento or Gravado split.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(mTRABAJADOR As CLS_TRABAJADORc,
                                    mPERIODO As CLS_PERIODO,
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                    )
        ' **************************************************************************************************
        ' Afecta en cálculos:   1030
        ' Se clasifica como   : Sin Efecto, sin gravado ni exento
        ' Operación Directa:    -
        ' **************************************************************************************************
        Try
            With mCONCEPTOS
                ' 590Z Ajuste Negativo
                If .Item("590Z").Capturado Then
                    .Item("590Z").Total = .Item("590Z").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region " DEDUCCIONES"

    ''' <summary>
    ''' Computes 51B. For each of 08A, 31 (net of EX31) and 31A whose Reglamento is 86, the amount
    ''' is spread to a monthly share. The extra ISPT this share causes over the tax on 30 days of
    ''' SueldoDiario gives an effective rate, and that rate times the full amount is its ISR. The
    ''' results are summed and clamped at zero, and a captured 51B replaces all of this.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR As CLS_TRABAJADORc,
                                       mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                       )
        ' **************************************************************************************************
        ' Cálculo de ISR del Reglamento Fiscal 86 por PTU
        ' ** Valor Hsitórico **
        '**************************************************************************************************
        Dim ISR_BASE As New CLS_IMPUESTOS
        ' ISR_BASE_P86 is reused for the three concepts; its ISPT is read right after each call,
        ' so each difference uses that call's result.
        Dim ISR_BASE_P86 As New CLS_IMPUESTOS
        Dim ISR As New CLS_IMPUESTOS

        Try
            With mCONCEPTOS

                Dim baseDiaria As Double
                Dim baseMensual As Double

                Dim base_master01 As Double
                Dim base_master02 As Double
                Dim base_masterPTU As Double

                Dim masterPTU As Double
                Dim master02 As Double
                Dim factor As Double
                Dim impuesto_master As Double

                Dim diasMes As Double

                diasMes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                baseDiaria = (mTRABAJADOR.SueldoDiario)
                ' The monthly base is 30 days of SueldoDiario; e.g. 500 gives 15000.
                baseMensual = baseDiaria * 30

                ' masterPTU accumulates 31 and 31A while master02 holds 08A; both start at zero,
                ' so a concept not under reglamento 86 contributes nothing.
                masterPTU = 0
                master02 = 0

                ' Base sin PTU para calcular el ISR Neto a pagar en la liquidación general
                ISR_BASE.CalculoReglamento113SinSubsEmp_(baseMensual)

                ' Se calcula el Impuesto por el Artículo 174 exclusivamente.
                If mCONCEPTOS.Item("51B").Capturado Then

                    ' A captured 51B is taken as is and skips the negative clamp below.
                    .Item("51B").Total = .Item("51B").Cap1

                Else

                    If mCONCEPTOS.Item("08A").Reglamento = 86 Then
                        base_master01 = mCONCEPTOS.Item("08A").Total  ' P.T.U.

                        factor = base_master01 / 365

                        ' e.g. 08A 36500 gives factor 100 and a monthly share of 3040 using 30.4
                        ' days; with baseMensual 15000 the tax is recomputed on 18040.
                        base_masterPTU = factor * 30.4# 'diasMes

                        base_master02 = baseMensual + base_masterPTU

                        ' Cálculo del ISR con la PTU

                        ISR_BASE_P86.CalculoReglamento113SinSubsEmp_(base_master02)

                        impuesto_master = ISR_BASE_P86.ISPT - ISR_BASE.ISPT

                        ' Calculado el ISR acorde al numero de dias. factor
                        If base_masterPTU <> 0 Then
                            ' If ISPT rises by 600, the rate is 600 / 3040, about 0.1974, and the
                            ' ISR is 36500 * 0.1974, about 7204. The zero check avoids dividing
                            ' when the amount is zero.
                            impuesto_master = impuesto_master / base_masterPTU

                            ' Se toma el valor historico del ISR calculado por el reglamento 86
                            master02 = base_master01 * impuesto_master

                        Else
                            master02 = 0

                        End If

                    Else
                        master02 = 0

                    End If

                    ' Para el verdadero ISR se calcula la base gravable menos los pagos que exceden de exentos.
                    '     masterPTU
                    ' P.T.U
                    ' ISR P86 = P.T.U * ArtículoP86 / 30.4 * #Días  = ISR para el reglamento 86
                    ' #Días
                    ' El ISR calculado con el Artículo 113 y 113 Bis se resta al que califica el Reglamento 86
                    ' ISR = (ISRBase + SobreISR P86) - (ISRBase). Sobre ISR P86 = Colocar solamente el ISR del reglamento. 

                    If mCONCEPTOS.Item("31").Reglamento = 86 Then
                        ' For 31 only the part above EX31 is used, so a fully exempt amount yields
                        ' a zero share and no tax.
                        base_master01 = mCONCEPTOS.Item("31").Total - mCONCEPTOS.Item("EX31").Total

                        factor = base_master01 / 365

                        base_masterPTU = factor * 30.4# 'diasMes

                        base_master02 = baseMensual + base_masterPTU

                        ' Cálculo del ISR con la PTU

                        ISR_BASE_P86.CalculoReglamento113SinSubsEmp_(base_master02)

                        impuesto_master = ISR_BASE_P86.ISPT - ISR_BASE.ISPT
                        ' Calculado el ISR acorde al numero de dias. factor
                        If base_masterPTU <> 0 Then
                            impuesto_master = impuesto_master / base_masterPTU

                            ' Se toma el valor historico del ISR calculado por el reglamento 86
                            masterPTU += base_master01 * impuesto_master

                        Else
                            masterPTU += 0

                        End If

                    Else
                        masterPTU += 0

                    End If

                    If mCONCEPTOS.Item("31A").Reglamento = 86 Then
                        ' 31A goes through the same steps on its full Total and adds to masterPTU
                        ' rather than replacing the 31 result.
                        base_master01 = mCONCEPTOS.Item("31A").Total

                        factor = base_master01 / 365

                        base_masterPTU = factor * 30.4# 'diasMes

                        base_master02 = baseMensual + base_masterPTU

                        ' Cálculo del ISR con la PTU

                        ISR_BASE_P86.CalculoReglamento113SinSubsEmp_(base_master02)

                        impuesto_master = ISR_BASE_P86.ISPT - ISR_BASE.ISPT

                        ' Calculado el ISR acorde al numero de dias. factor
                        If base_masterPTU <> 0 Then
                            impuesto_master = impuesto_master / base_masterPTU

                            ' Se toma el valor historico del ISR calculado por el reglamento 86
                            masterPTU += base_master01 * impuesto_master

                        Else
                            masterPTU += 0

                        End If

                    Else
                        masterPTU += 0

                    End If

                    ' e.g. 7204 from 08A plus 0 from 31 and 31A gives 51B = 7204; a negative sum
                    ' becomes 0.
                    .Item("51B").Total = masterPTU + master02

                    If .Item("51B").Total < 0 Then
                        .Item("51B").Total = 0
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overridable entry point that passes its arguments unchanged to CalculaISRNominaSegunTabla,
    ''' so a derived class can replace the whole calculation.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(mTRABAJADOR As CLS_TRABAJADORc,
                                      mPERIODO As CLS_PERIODO,
                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                      )
        ' **************************************************************************************************
        ' Calcula el ISR mensual como calculado para el SAT.
        ' **************************************************************************************************
        Try
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the period ISR. Taxable perceptions (PGR1 plus PSGR, current and accumulated) are
    ''' projected to DiasProyecta days, or taken whole at month end. They go through tables 113 and
    ''' 115 to give tax IMP1 and credit CRED, and the difference goes to 51 when positive or to 51A
    ''' when negative. At month end with positive PERC, a negative IMP1 is refunded through 800 or
    ''' cleared, depending on Aplica_Dev_ISR. Captured values override IMP1, CRED, 51 and 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(mTRABAJADOR As CLS_TRABAJADORc,
                                      mPERIODO As CLS_PERIODO,
                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      mANUALES As CLS_COLLECTION_CONCEPTOS
                                      )
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mANUALES
                        With mCONCEPTOS

                            Dim ISR As Double

                            Dim dias_mes As Double

                            Dim Tabla As CLS_TABLAS_IMPUESTOS
                            Dim Tabla2 As CLS_TABLAS_IMPUESTOS
                            Dim TablaS As CLS_TABLAS_IMPUESTOS

                            Dim LimiteInferior As Double
                            Dim CuotaFija As Double
                            Dim Excedente As Double
                            Dim MontoGravado As Double
                            Dim MontoCreditoEmpleo As Double
                            Dim total_dias As Double

                            ' dias_mes here is the projection period from DiasProyecta, not the
                            ' calendar days of the month.
                            dias_mes = gPARAMS02.DiasProyecta
                            Dim mAcumulados01 As Double
                            ' total_dias counts DVIG, SEPD, DPEND, DVAC and DIASC less DAUS for
                            ' the period; mAcumulados01 is the same sum taken from mANUALES.
                            total_dias = (.Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total)
                            total_dias = total_dias - .Item("DAUS").Total

                            mAcumulados01 = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DIASC").AcumuladoMensual
                            mAcumulados01 = mAcumulados01 - mANUALES.Item("DAUS").AcumuladoMensual
                            ' With no positive PGR1 + PSGR, IMP1, SUBS and CRED are zeroed
                            ' instead.
                            If .Item("PGR1").Total + .Item("PSGR").Total > 0 Then

                                Dim percepciones As Double
                                If mPERIODO.IsMesFin Then
                                    ' At month end the accumulated plus current sum is used
                                    ' unprojected; IIf yields 0 when total_dias is not positive.
                                    percepciones = IIf(total_dias > 0, (mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANUALES.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total), 0)
                                Else
                                    ' Otherwise the sum is projected to dias_mes; e.g. 10000
                                    ' accumulated plus 5000 current over 15 + 15 days with
                                    ' DiasProyecta 30.4 gives 15000 / 30 * 30.4 = 15200. IIf
                                    ' evaluates the division even when total_dias is 0, but the
                                    ' Double result is then discarded.
                                    percepciones = IIf(total_dias > 0, (mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANUALES.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total) / (mAcumulados01 + total_dias) * dias_mes, 0)
                                End If

                                ' A PGR1 Cap overrides both PGR1.Total and the base percepciones,
                                ' tried in Cap1, Cap2, Cap3 order.
                                If .Item("PGR1").Cap1 <> 0 Then
                                    ' Calculo 1 parametrizable
                                    .Item("PGR1").Total = .Item("PGR1").Cap1
                                    percepciones = .Item("PGR1").Total

                                ElseIf .Item("PGR1").Cap2 <> 0 Then ' porcentaje
                                    .Item("PGR1").Total = .Item("PGR1").Cap2
                                    percepciones = .Item("PGR1").Total

                                ElseIf .Item("PGR1").Cap3 <> 0 Then ' monto
                                    ' Monto por cantidad de días
                                    .Item("PGR1").Total = .Item("PGR1").Cap3
                                    percepciones = .Item("PGR1").Total

                                End If

                                ' All lookups use the same percepciones; Tabla gives the tax
                                ' bracket and Tabla2 supplies the credit as its CuotaFija.
                                Tabla = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(percepciones)
                                TablaS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(percepciones)
                                Tabla2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(percepciones)

                                LimiteInferior = Tabla.LimiteInferior
                                CuotaFija = Tabla.CuotaFija
                                Excedente = (Tabla.Excedente / 100) 'Convertir a porcentaje

                                ' e.g. 15200 with LimiteInferior 10000, Excedente 20 and CuotaFija
                                ' 800 gives 5200 * 0.2 + 800 = 1840.
                                MontoGravado = (percepciones - LimiteInferior) * Excedente + CuotaFija

                                ' At month end the IMP1 already accumulated is subtracted, so only
                                ' the remainder is charged; otherwise the projected tax is scaled
                                ' back to the period, e.g. 1840 / 30.4 * 15, about 907.89.
                                If mPERIODO.IsMesFin Then
                                    MontoGravado = MontoGravado - mANUALES.Item("IMP1").AcumuladoMensual
                                Else
                                    MontoGravado = MontoGravado / dias_mes * total_dias
                                End If

                                .Item("IMP1").Total = MontoGravado

                                If .Item("IMP1").Capturado Then
                                    .Item("IMP1").Total = .Item("IMP1").Cap1
                                End If

                                .Item("SUBS").Total = 0

                                ' Calcular el credito mensual
                                MontoCreditoEmpleo = Tabla2.CuotaFija

                                ' At month end the accumulated CRED is subtracted and the rest
                                ' prorated by mPERIODO.Dias; otherwise it is prorated by dias_mes
                                ' like the tax.
                                If mPERIODO.IsMesFin Then
                                    MontoCreditoEmpleo = MontoCreditoEmpleo - mANUALES.Item("CRED").AcumuladoMensual
                                    MontoCreditoEmpleo = MontoCreditoEmpleo / mPERIODO.Dias * total_dias
                                Else
                                    MontoCreditoEmpleo = MontoCreditoEmpleo / dias_mes * total_dias
                                End If

                                .Item("CRED").Total = MontoCreditoEmpleo

                                If .Item("CRED").Capturado Then
                                    .Item("CRED").Total = .Item("CRED").Cap1
                                End If
                            Else

                                .Item("IMP1").Total = 0
                                .Item("SUBS").Total = 0
                                .Item("CRED").Total = 0

                            End If
                            ' Aplicación de Impuestos

                            ISR = .Item("IMP1").Total - .Item("CRED").Total

                            ' An ISR of exactly zero changes neither 51 nor 51A, so they keep
                            ' their prior values; a negative ISR is stored as a negative 51A.
                            If ISR > 0 Then
                                .Item("51").Total = ISR
                                .Item("51A").Total = 0
                            ElseIf ISR < 0 Then
                                .Item("51").Total = 0
                                .Item("51A").Total = ISR
                            End If

                            'Devolver el ISR del crédito al empleo proporcional en caso de que existiera uno nuevo en este periodo
                            If mPERIODO.IsMesFin = True And .Item("PERC").Total > 0 Then

                                ' Numero de dias en base del mes actual
                                Dim dias_calculo As Integer
                                ' dias_calculo is the calendar days of the period's starting month
                                ' and is used to prorate the credit refund.
                                dias_calculo = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                                Dim diasCorrerPTUIsr As Double = 0

                                diasCorrerPTUIsr += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total
                                ' Current and accumulated DVIG, SEPD, DPEND and DVAC are added,
                                ' and DAUS and the absolute value of DINCAP are subtracted, so a
                                ' negative DINCAP still reduces the count.
                                diasCorrerPTUIsr -= (.Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total))
                                diasCorrerPTUIsr += mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                                diasCorrerPTUIsr -= (mANUALES.Item("DAUS").AcumuladoMensual + IIf(mANUALES.Item("DINCAP").AcumuladoMensual < 0, mANUALES.Item("DINCAP").AcumuladoMensual * -1, mANUALES.Item("DINCAP").AcumuladoMensual))

                                ' With refund enabled and a negative IMP1, 800 gets the positive
                                ' IMP1 amount and 51A a negative credit share; e.g. CRED 400 over
                                ' 30 days with 20 days counted gives 51A = -266.67. Without
                                ' refund, a negative IMP1 clears IMP1, CRED, 51 and 51A.
                                If mTRABAJADOR.Aplica_Dev_ISR = True And .Item("IMP1").Total < 0 Then
                                    'Devolver el ISR solo proporcional a los dias que corrió el crédito
                                    .Item("800").Total = (.Item("IMP1").Total * -1)
                                    .Item("51").Total = 0
                                    .Item("51A").Total = .Item("CRED").Total / dias_calculo * diasCorrerPTUIsr * -1
                                    If .Item("PERC").Total <= 0 Then
                                        .Item("IMP1").Total = 0
                                        .Item("CRED").Total = 0
                                        .Item("800").Total = 0
                                    End If
                                ElseIf mTRABAJADOR.Aplica_Dev_ISR = False And .Item("IMP1").Total < 0 Then
                                    .Item("IMP1").Total = 0
                                    .Item("CRED").Total = 0
                                    .Item("51").Total = 0
                                    .Item("51A").Total = 0

                                End If

                            End If

                            ' Considerar si el ISR fue capturado.
                            If .Item("51").Capturado Then
                                ' Captured 51 or 51A override everything above; because 51A is
                                ' checked last, it wins when both are captured.
                                .Item("51").Total = .Item("51").Cap1
                                .Item("51A").Total = 0
                            End If

                            If .Item("51A").Capturado Then
                                .Item("51").Total = 0
                                .Item("51A").Total = .Item("51A").Cap1
                            End If


                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

#End Region

End Class
