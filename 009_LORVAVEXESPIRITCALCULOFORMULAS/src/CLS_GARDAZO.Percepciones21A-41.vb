' Works out payroll and settlement concept amounts for one worker by reading and writing entries
' of a concept collection keyed by codes such as "21A", "30" or "EX30", so results live in that
' collection rather than in return values. Many methods share one rule: when an entry is flagged
' Capturado, Total becomes the first nonzero of Cap1, Cap2, Cap3 (a few treat Cap1 as days times
' SueldoDiario), and then Exento and Gravado split that Total. Several methods add into running
' totals "PGR1", "PGR2" or "PGR3" with +=, so calling one twice on the same collection adds its
' amount twice. Exemption caps come from gPARAMS02 (UMA_Diario or SalarioMinimoDf), and the
' concept 30 cap also subtracts the exempt amount already accumulated for the year in a separate
' annual collection. Each method catches its own errors and shows them in a message box, which can
' leave the collection partly updated.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports NuevaBase.V1


Partial Public Class CLS_GARDAZO
    Implements I_FORMULARIO

    ''' <summary>
    ''' When captured, Total is Cap1 days times SueldoDiario times Cap2 as a percentage, and both
    ''' must be nonzero; for example Cap1 = 6, SueldoDiario = 400 and Cap2 = 25 give 6 * 400 * 0.25
    ''' = 600. Otherwise Cap3 is used as a fixed amount. If none of these hold, Total keeps whatever
    ''' value it already had.
    ''' </summary>
    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("21A").Capturado = True Then
                    If .Item("21A").Cap1 <> 0 AndAlso .Item("21A").Cap2 <> 0 Then
                        .Item("21A").Total = .Item("21A").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21A").Cap2 / 100)
                    ElseIf .Item("21A").Cap3 <> 0 Then
                        'Prima Vacacional con monto definido
                        .Item("21A").Total = .Item("21A").Cap3
                    End If
                End If
                ' The add into PGR1 runs whether or not the entry is captured, so a Total set
                ' earlier is counted too; the whole amount is then treated as taxed.
                .Item("PGR1").Total += .Item("21A").Total
                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Captured entries take the first nonzero of Cap1, Cap2, Cap3 as the amount, and all three
    ''' being zero resets Total to 0. An uncaptured entry keeps its existing Total. Either way,
    ''' nothing is exempt.
    ''' </summary>
    Public Function p_22_AyudaTransporte(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS.Item("22")
                If .Capturado = True Then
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
            MessageBox.Show("p_22_AyudaTransporte : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same first-nonzero capture rule and fully taxed split as p_22_AyudaTransporte,
    ''' applied to concept 23.
    ''' </summary>
    Public Function p_23_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("23")
                If .Capturado = True Then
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
            MessageBox.Show("p_23_Comisiones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same first-nonzero capture rule and fully taxed split as p_22_AyudaTransporte,
    ''' applied to concept 24.
    ''' </summary>
    Public Function p_24_AyudaRenta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("24")
                If .Capturado = True Then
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
            MessageBox.Show("p_24_AyudaRenta : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same first-nonzero capture rule and fully taxed split as p_22_AyudaTransporte,
    ''' applied to concept 26.
    ''' </summary>
    Public Function p_26_Inscentivo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("26")
                If .Capturado = True Then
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
            MessageBox.Show("p_26_Inscentivo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap1 is read as days and multiplied by SueldoDiario, and Cap2 is an amount.
    ''' When not captured, Total is still Cap1 times SueldoDiario, using whatever Cap1 already
    ''' holds. The Total is then split against a yearly exemption cap, and the taxed part is added
    ''' to PGR2.
    ''' </summary>
    Public Function p_30_Aguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS.Item("30").Capturado = True Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If
            ' The cap is 30 daily units: UMA_Diario when Exento_UMA is set, otherwise
            ' SalarioMinimoDf. IIf evaluates both values and returns an Object that is converted
            ' back to Double here.
            Dim EXENTO As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            ' Subtracts the exempt amount already accumulated this year, then floors at zero. For
            ' example, UMA_Diario = 100 gives 3000, and with 1000 already exempt 2000 remains. A
            ' Total of 5000 then gives EX30 = 2000, Gravado = 3000 and PGR2 += 3000.
            EXENTO -= mANUALES.Item("EX30").AcumuladoAnual
            EXENTO = IIf(EXENTO < 0, 0, EXENTO)
            If EXENTO = 0 Then EXENTO = 0
            ' Both branches add Total minus EX30 to PGR2. In the second branch EX30 equals Total,
            ' so that add is zero and the whole amount is exempt.
            If mCONCEPTOS.Item("30").Total > EXENTO Then
                mCONCEPTOS.Item("EX30").Total = EXENTO
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = EXENTO
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Settlement version of concept 30. A captured Cap1 or Cap2 is taken directly as an amount,
    ''' unlike p_30_Aguinaldo, where Cap1 means days. Otherwise the amount is prorated over the days
    ''' from the count start to FechaBaja. Unlike p_30_Aguinaldo, this method does not add to PGR2.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                If .Item("30").Capturado = True Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    Dim FECHAINICIO_VALIDO_AGUINALDO As Date
                    ' Builds 1 January of the leaving year from text. Day and month are both 01,
                    ' so the string reads the same whether the culture puts day or month first.
                    FECHAINICIO_VALIDO_AGUINALDO = "01/01/" & mFINIQUITO.FechaBaja.Year.ToString

                    ' The count starts on 1 January of the leaving date's year. The hire
                    ' date is used instead when it falls later.
                    If mFINIQUITO.FechaIngreso >= FECHAINICIO_VALIDO_AGUINALDO Then
                        FECHAINICIO_VALIDO_AGUINALDO = mFINIQUITO.FechaIngreso
                    End If

                    Dim DIAS_AUSENCIA As Integer = 0
                    Dim DIAS_INCAPACIDAD As Integer = 0
                    ' Absence rows are counted within the inclusive start-to-FechaBaja range, with
                    ' #MM/dd/yyyy# date literals in the DataTable.Select filter. Only types F, P,
                    ' X and S count, and each matching row counts as one day.
                    Dim dtAUSENTISMOS As DataTable = mTRABAJADOR.GetAusentismos
                    Dim StrSQL As String
                    If dtAUSENTISMOS IsNot Nothing Then
                        StrSQL = "(fecha_ausentismo>=#" & Format(FECHAINICIO_VALIDO_AGUINALDO, "MM/dd/yyyy") & "#) AND " _
                            & "(fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " _
                            & "(tipo_ausentismo IN ('F','P','X','S'))"
                        DIAS_AUSENCIA = dtAUSENTISMOS.Select(StrSQL).Length
                    End If

                    If gdtINCAPACIDADES IsNot Nothing Then
                        ' Doubling single quotes keeps the worker key a single literal inside the
                        ' filter expression. Only clasificacion E rows count. Dates here are
                        ' quoted text in dd/MM/yyyy form, unlike the # literals in the absence
                        ' filter above.
                        StrSQL = "(CLAVE_TRABAJADOR = '" & Replace(mTRABAJADOR.Clave, "'", "''") & "') and (fecha>='" & Format(FECHAINICIO_VALIDO_AGUINALDO, "dd/MM/yyyy") & "' and fecha<='" & Format(mFINIQUITO.FechaBaja, "dd/MM/yyyy") & "') " & _
                                "and (clasificacion in ('E'))"
                        DIAS_INCAPACIDAD = gdtINCAPACIDADES.Select(StrSQL).Length
                    End If

                    Dim DIAS_LABORADOS As Integer
                    ' The +1 makes the range inclusive, so 1 January to 31 March of a non-leap
                    ' year gives 90 days. Absence and incapacity rows are then subtracted.
                    DIAS_LABORADOS = DateDiff(DateInterval.Day, FECHAINICIO_VALIDO_AGUINALDO, mFINIQUITO.FechaBaja) + 1
                    DIAS_LABORADOS -= (DIAS_AUSENCIA + DIAS_INCAPACIDAD)

                    Dim Factor_Aguinaldo As Double
                    ' PrestacionAguinaldo is spread over 365 days. For example, 15 gives about
                    ' 0.0411, so 88 counted days yield about 3.616 proportional days, and at
                    ' SueldoDiario = 400 a Total of about 1446.58.
                    Factor_Aguinaldo = mTRABAJADOR.PrestacionAguinaldo / 365

                    Dim temp As Integer = DIAS_LABORADOS
                    Dim Unidad As Double = Factor_Aguinaldo * temp * mTRABAJADOR.SueldoDiario
                    ' Cap1 keeps the proportional days and Cap3 keeps the counted days next to the
                    ' computed Total.
                    .Item("30").Cap1 = Factor_Aguinaldo * temp
                    .Item("30").Cap3 = DIAS_LABORADOS
                    .Item("30").Total = Unidad
                End If
                ' Same 30-unit cap as p_30_Aguinaldo, reduced by the year's exempt amount already
                ' in mANUALES and floored at zero.
                Dim EXENTO As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                EXENTO -= mANUALES.Item("EX30").AcumuladoAnual

                EXENTO = IIf(EXENTO < 0, 0, EXENTO)

                ' A positive cap either caps the exempt part or exempts the whole Total. A zero
                ' cap leaves everything taxed with EX30 = 0.
                If .Item("30").Total > EXENTO And EXENTO > 0 Then
                    .Item("EX30").Total = EXENTO
                    .Item("30").Exento = EXENTO
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf .Item("30").Total <= EXENTO And EXENTO > 0 Then
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf EXENTO = 0 Then
                    .Item("EX30").Total = 0
                    .Item("30").Exento = 0
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_GARDAZO_fin.p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the first-nonzero capture rule when captured. The exemption is a flat 15 daily units
    ''' with no yearly accumulation; for example, UMA_Diario = 100 caps it at 1500, so a Total of
    ''' 4000 gives EX31 = 1500 and adds 2500 to PGR3.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("31").Capturado = True Then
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
                Dim EXENTO As Double = IIf(.Item("31").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                If .Item("31").Total > EXENTO Then
                    .Item("EX31").Total = EXENTO
                    .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = EXENTO
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Reads Cap1, Cap2, Cap3 without checking Capturado. If all are zero, Total keeps its prior
    ''' value. The full Total is added to PGR1 and treated as taxed.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' <summary>
    ''' Same rule as p_31A_COMPENSACION_PTU_, applied to concept 31B: first nonzero capture, full
    ''' add to PGR1, nothing exempt.
    ''' </summary>
    Public Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' <summary>
    ''' CAPTURA DE GRATIFICACION POR RETIRO
    ''' </summary>
    ''' <param name="mCONCEPTOS"></param>
    Public Function p_32_GratificacionRetiro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            ' When captured, Cap1 is days times SueldoDiario, and Cap2 or Cap3 are amounts.
            ' Otherwise the settlement figures are checked in this order: a fixed amount, then
            ' months at 30 days each, then days. For example, IndemnizacionMeses = 3 with
            ' SueldoDiario = 400 gives Cap1 = 90 and Total = 36000. If all three are zero, Cap1
            ' and Total keep their prior values. Exento and Gravado are not set here.
            With mCONCEPTOS.Item("32")
                Dim EXENTO As Double = IIf(mCONCEPTOS.Item("32").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If mFINIQUITO.IndemnizacionMonto <> 0 Then
                        .Cap1 = mFINIQUITO.IndemnizacionMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.IndemnizacionMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32_GratificacionRetiro : " & ex.Message)
        End Try
    End Function

    Public Function p_32A_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            ' When not captured, Cap1 is (AntiguedadDias / 365) times (Antiguedad * 365). For
            ' example, AntiguedadDias = 730 and Antiguedad = 2 give 2 * 730 = 1460 days, and Total
            ' is SueldoDiario times that figure.
            With mCONCEPTOS.Item("32A")
                Dim EXENTO As Double = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    mCONCEPTOS.Item("32A").Cap1 = (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_Indemnizacion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' CAPTURA DE PRIMA DE ANTIGUEDAD
    ''' </summary>
    ''' <param name="mCONCEPTOS"></param>
    Public Function p_33_PrimaAntiguedad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        ' EXENTO is one daily unit: UMA_Diario when AplicaUma is "SI", otherwise SalarioMinimoDf.
        ' The wage used is capped at twice that value.
        Dim EXENTO As Double
        Try
            With mCONCEPTOS.Item("33")
                EXENTO = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                If .Capturado = True Then

                    ' Captured Cap1 days use the capped wage. For example, UMA_Diario = 100 and
                    ' SueldoDiario = 350 exceed 200, so Cap1 = 12 gives 12 * 200 = 2400.
                    If .Cap1 <> 0 Then
                        If mTRABAJADOR.SueldoDiario > (EXENTO * 2) Then
                            .Total = .Cap1 * (EXENTO * 2)
                        Else
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                ElseIf mTRABAJADOR.SueldoDiario > (EXENTO * 2) Then
                    .Cap1 = mFINIQUITO.PrimaAntiguedad
                    .Total = (EXENTO * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                Else
                    .Cap1 = mFINIQUITO.PrimaAntiguedad
                    .Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_33_PrimaAntiguedad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured entry changes: Cap1 becomes Total. Otherwise Total is left as is, and no
    ''' exempt or taxed split is made.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' <summary>
    '''   CAPTURA DE COMPENSACIONES
    ''' </summary>
    ''' <param name="mCONCEPTOS"></param>

    Public Function p_35_Compensaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Uses the same first-nonzero capture rule and fully taxed split as p_22_AyudaTransporte,
        ' applied to concept 35.
        Try
            With mCONCEPTOS.Item("35")
                If .Capturado = True Then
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
            MessageBox.Show("p_35_Compensaciones : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same first-nonzero capture rule and fully taxed split as p_22_AyudaTransporte,
    ''' applied to concept 35A.
    ''' </summary>
    Public Function p_35A_CompensacionesAnterior(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("35A")
                If .Capturado = True Then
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
            MessageBox.Show("p_35A_CompensacionesAnterior : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured entry takes Cap1 as the amount. Otherwise Total is UMA_Diario times a rate times
    ''' a day count. The rate is PremioPuntualidadSp when CategoriaFactor is "S" and
    ''' PremioPuntualidadCp otherwise. For example, UMA_Diario = 100, a rate of 0.1 and 15 days give
    ''' 150. The whole Total is taxed.
    ''' </summary>
    Public Function p_40_PREMIO_PUNTUALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim DIAS_PUNTSS As Double
                Dim DIAS_FALTAS As Double
                ' The DAUS, DIPE, DINCAP and DIAST totals are summed and then added to the DVIG,
                ' DICG and DPEND totals to form the day count, so these entries must already hold
                ' their day figures.
                DIAS_FALTAS = .Item("DAUS").Total + .Item("DIPE").Total + .Item("DINCAP").Total + .Item("DIAST").Total
                DIAS_PUNTSS = .Item("DVIG").Total + .Item("DICG").Total + .Item("DPEND").Total + DIAS_FALTAS
                If .Item("40").Capturado Then
                    .Item("40").Total = .Item("40").Cap1
                Else
                    If mTRABAJADOR.CategoriaFactor = "S" Then
                        .Item("40").Total = gPARAMS02.UMA_Diario * gPARAMS02.PremioPuntualidadSp * DIAS_PUNTSS
                    Else
                        .Item("40").Total = gPARAMS02.UMA_Diario * gPARAMS02.PremioPuntualidadCp * DIAS_PUNTSS
                    End If
                End If
                .Item("40").Exento = 0
                .Item("40").Gravado = .Item("40").Total - .Item("40").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PREMIO_PUNTUALIDAD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same day count and formula as p_40_PREMIO_PUNTUALIDAD_, but uses PremioAsistenciaSp or
    ''' PremioAsistenciaCp as the rate and writes concept 41.
    ''' </summary>
    Public Function p_41_PREMIO_ASISTENCIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim DIAS_PUNTSS As Double
                Dim DIAS_FALTAS As Double
                ' The day count adds these four totals to DVIG, DICG and DPEND, exactly as in
                ' p_40_PREMIO_PUNTUALIDAD_.
                DIAS_FALTAS = .Item("DAUS").Total + .Item("DIPE").Total + .Item("DINCAP").Total + .Item("DIAST").Total
                DIAS_PUNTSS = .Item("DVIG").Total + .Item("DICG").Total + .Item("DPEND").Total + DIAS_FALTAS
                If .Item("41").Capturado Then
                    .Item("41").Total = .Item("41").Cap1
                Else
                    If mTRABAJADOR.CategoriaFactor = "S" Then
                        .Item("41").Total = gPARAMS02.UMA_Diario * gPARAMS02.PremioAsistenciaSp * DIAS_PUNTSS
                    Else
                        .Item("41").Total = gPARAMS02.UMA_Diario * gPARAMS02.PremioAsistenciaCp * DIAS_PUNTSS
                    End If
                End If
                .Item("41").Exento = 0
                .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PREMIO_ASISTENCIA_() : " & ex.Message)
        End Try
    End Function
End Class
