' Works out payroll concept amounts for one worker in one period by writing into the shared
' concept collection, where each code ("23", "30", "42" and so on) holds captured inputs Cap1 to
' Cap3, a Total and an exempt/taxable split. Each function either takes a captured figure or
' derives Total from the worker's daily salary, the period, other concepts' totals, global
' parameters in gPARAMS02, or the extra-data table gdtDATOsEXTRAS. Several functions then add into
' the aggregate concepts PGR1, PGR2, PGR3 or EXEN with +=, so each of those must run once per
' calculation. Functions that read "01", "02", "DVIG", "DVAC", "54" or "71" rely on those totals
' being filled in first. Errors are caught and shown in a message box, leaving whatever had
' already been written.
#Region "Imports"

Imports LORVAVEX.ESPIRIT
Imports System.Math
Imports Espirit_INVERT
Imports ConsoftLogic
Imports ConsoftCore.Utils.Data
Imports ConsoftCore.Utils.Util

#End Region

Partial Public Class CLS_GARDARIO
    Implements I_FORMULARIO

#Region "FirmasDelFormulario"

#Region "PerciosGravados"

    ''' <summary>
    ''' Total for "23" is a captured Cap1, or the worker's vales_despensa value, divided by
    ''' DIVIDENDO and multiplied by the "DVIG" total. For example, Cap1 700 in an "S" period gives
    ''' 700 / 7 = 100, and 100 times a DVIG of 5 gives 500. All of it is taxable and it is added to
    ''' PGR1. When the concept is captured but Cap1 is 0, or when no extra-data row matches, Total
    ''' keeps whatever it already held, and that value is still added to PGR1.
    ''' </summary>
    Function p_23_OTRAS_PERCEPCIONES_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim DIVIDENDO As Integer
                    ' The divisor is 7 when the period category starts with "S" and 15 for any
                    ' other first letter, including an empty category.
                    DIVIDENDO = CInt(IIf(Mid$(mPERIODO.Categoria, 1, 1) = "S", 7, 15))

                    If .Item("23").Capturado Then
                        If .Item("23").Cap1 <> 0 Then
                            .Item("23").Total = (.Item("23").Cap1 / DIVIDENDO) * .Item("DVIG").Total
                        End If
                    Else
                        ' Single quotes in the worker key are doubled so the key can sit inside
                        ' the quoted DataTable filter expression. Only the first matching row is
                        ' used below.
                        Dim lvDT = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & Replace(mTRABAJADOR.Clave.Trim, "'", "''") & "'")
                        Dim DVIG As Double
                        If lvDT.Length > 0 Then
                            ' A DBNull vales_despensa counts as 0, which makes Total 0 rather than
                            ' leaving it unchanged.
                            DVIG = CDbl(IIf(IsDBNull(lvDT(0)("vales_despensa")) = False, lvDT(0)("vales_despensa"), 0))

                            DVIG /= DIVIDENDO
                            .Item("23").Total = DVIG * .Item("DVIG").Total
                        End If
                    End If

                    ' PGR1 is accumulated before Exento and Gravado are set, so calling this twice
                    ' adds the amount twice.
                    .Item("PGR1").Total += .Item("23").Total
                    .Item("23").Exento = 0
                    .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
                End With
            End With
        Catch ex As Exception
            ' On any exception the message is shown and the function returns; accumulators updated
            ' before the failure keep their new values.
            MessageBox.Show("p_23_OTRAS_PERCEPCIONES_F_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first non-zero of Cap1, Cap2 and Cap3 as Total, without checking Capturado. If all
    ''' three are 0, Total stays as it was. The whole amount is taxable and is added to PGR1. The
    ''' functions for "24A", "27", "29", "31A" and "31B" follow this same pattern.
    ''' </summary>
    Function p_24_LIDER_DE_SERVICIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("24").Cap1 <> 0 Then
                    .Item("24").Total = .Item("24").Cap1
                ElseIf .Item("24").Cap2 <> 0 Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf .Item("24").Cap3 <> 0 Then
                    .Item("24").Total = .Item("24").Cap3
                End If
                .Item("PGR1").Total += .Item("24").Total
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_LIDER_DE_SERVICIO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-non-zero capture rule as p_24_LIDER_DE_SERVICIO_, applied to "24A" and
    ''' accumulated into PGR1.
    ''' </summary>
    Function p_24A_LIDER_DE_CALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("24A").Cap1 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap1
                ElseIf .Item("24A").Cap2 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap2
                ElseIf .Item("24A").Cap3 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap3
                End If
                .Item("PGR1").Total += .Item("24A").Total
                .Item("24A").Exento = 0
                .Item("24A").Gravado = .Item("24A").Total - .Item("24A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24A_LIDER_DE_CALIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-non-zero capture rule as p_24_LIDER_DE_SERVICIO_, applied to "27" and accumulated
    ''' into PGR1.
    ''' </summary>
    Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("27").Cap1 <> 0 Then
                    .Item("27").Total = .Item("27").Cap1
                ElseIf .Item("27").Cap2 <> 0 Then
                    .Item("27").Total = .Item("27").Cap2
                ElseIf .Item("27").Cap3 <> 0 Then
                    .Item("27").Total = .Item("27").Cap3
                End If
                .Item("PGR1").Total += .Item("27").Total
                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-non-zero capture rule as p_24_LIDER_DE_SERVICIO_, applied to "29" and accumulated
    ''' into PGR1.
    ''' </summary>
    Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If
                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region "PerciosExentos"

    ''' <summary>
    ''' Total for "30" is Cap1 times the daily salary whether or not it is captured. When it is
    ''' captured, a zero Cap1 falls back to Cap2 as a direct amount, and otherwise to 0. The amount
    ''' is then split against a yearly exempt allowance: the value from GetSalarioMinimo_ times 30,
    ''' less what "EX30" has already accumulated this year. Only the excess over the allowance goes
    ''' into PGR2.
    ''' </summary>
    Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS("30").Capturado Then
                If mCONCEPTOS("30").Cap1 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS("30").Cap2 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                Else
                    mCONCEPTOS("30").Total = 0
                End If
            Else
                mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            Dim CONCEPTO_EXENTO As Double
            ' For example, a GetSalarioMinimo_ of 200 gives a yearly allowance of 6000 before
            ' subtracting prior exempt amounts.
            CONCEPTO_EXENTO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30


            CONCEPTO_EXENTO -= mANUALES("EX30").AcumuladoAnual
            ' Floored at 0 so that an allowance already used up leaves nothing exempt instead of
            ' turning the taxable part into more than Total.
            CONCEPTO_EXENTO = CDbl(IIf(CONCEPTO_EXENTO < 0, 0, CONCEPTO_EXENTO))

            ' With 4000 already accumulated, 2000 of the allowance remains. A Total of 5000 then
            ' gives EX30 2000, PGR2 += 3000 and Gravado 3000. A Total of 1500 is fully exempt and
            ' adds 0 to PGR2.
            If mCONCEPTOS("30").Total > CONCEPTO_EXENTO Then
                mCONCEPTOS("EX30").Total = CONCEPTO_EXENTO
                mCONCEPTOS("PGR2").Total += (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)
                mCONCEPTOS("30").Exento = CONCEPTO_EXENTO
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            Else
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                mCONCEPTOS("PGR2").Total += (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)
                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Handles "30" like p_30_AGUINALDO_, except that a captured Cap1 is taken as an amount rather
    ''' than as days. When the concept is not captured, Total is prorated from the number of days
    ''' worked in the year the worker left. The exempt/taxable split afterwards is the same
    ''' yearly-allowance logic as in p_30_AGUINALDO_.
    ''' </summary>
    Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS("30").Capturado Then
                        If mCONCEPTOS("30").Cap1 <> 0 Then
                            mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1
                        ElseIf mCONCEPTOS("30").Cap2 <> 0 Then
                            mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                        Else
                            mCONCEPTOS("30").Total = 0

                        End If
                    Else
                        Dim DiaDeInicioDelAnio As Date
                        ' The year comes from the leave date, so counting starts on Jan 1 of
                        ' the year the worker left. Day and month are both 01, so the parse
                        ' does not depend on date order.
                        DiaDeInicioDelAnio = CDate("01/01/" & .FechaBaja.Year.ToString)
                        ' A hire date on or after Jan 1 of the leave year moves the start of
                        ' counting to the hire date.
                        If .FechaIngreso >= DiaDeInicioDelAnio Then
                            DiaDeInicioDelAnio = .FechaIngreso()
                        End If

                        Dim tblAUSENTISMOS As DataTable
                        Dim condicion As String
                        Dim Faltas As Integer
                        tblAUSENTISMOS = .GetAusentismos()
                        ' Without an absence table, Faltas keeps its default of 0 and no days are
                        ' deducted.
                        If tblAUSENTISMOS IsNot Nothing Then
                            ' DataTable filter expressions need date literals between # marks in
                            ' month/day/year order, hence the fixed MM/dd/yyyy format. Only
                            ' absence types F, P, X and S are counted, one day per matching row,
                            ' from the start date to the leave date inclusive.
                            condicion = "(fecha_ausentismo>=#" & Format(DiaDeInicioDelAnio, "MM/dd/yyyy") & "#) AND " & _
                                  "(fecha_ausentismo<=#" & Format(.FechaBaja, "MM/dd/yyyy") & "#) AND " & _
                                  "(tipo_ausentismo IN ('F','P','X','S'))"
                            Faltas = tblAUSENTISMOS.Select(condicion).Length
                        End If

                        Dim ElTiempoTrabajado As Integer
                        ' DateDiff counts day boundaries, so Jan 1 to Mar 31 gives 89. The +1
                        ' below makes the count include both ends.
                        ElTiempoTrabajado = DateDiff(DateInterval.Day, DiaDeInicioDelAnio, .FechaBaja, FirstDayOfWeek.Sunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1)
                        ElTiempoTrabajado -= Faltas
                        ' A leave date earlier than the start date gives 0 days, whatever the
                        ' subtraction produced.
                        If .FechaBaja >= DiaDeInicioDelAnio Then
                            ElTiempoTrabajado += 1
                        Else
                            ElTiempoTrabajado = 0
                        End If

                        Dim Multiplicador As Double
                        Dim DiasDeSueldo As Integer
                        Dim Total As Double
                        ' Yearly entitlement spread over 365 days. For example,
                        ' PrestacionAguinaldo 15, 86 counted days (89 - 4 absences + 1) and a
                        ' daily salary of 300 give 15 / 365 * 86 = about 3.534 days, which is
                        ' about 1060.27.
                        Multiplicador = .PrestacionAguinaldo / 365
                        DiasDeSueldo = ElTiempoTrabajado
                        Total = Multiplicador * DiasDeSueldo * .SueldoDiario

                        ' Cap1 is overwritten with the fractional days earned, so later readers of
                        ' "30" see the days behind the amount.
                        mCONCEPTOS("30").Cap1 = Multiplicador * DiasDeSueldo
                        mCONCEPTOS("30").Total = Total

                    End If

                    ' Same allowance as p_30_AGUINALDO_: GetSalarioMinimo_ times 30, less the
                    ' year's accumulated "EX30", floored at 0. Only the excess goes to PGR2.
                    Dim CONCEPTO_EXENTO As Double
                    CONCEPTO_EXENTO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30


                    CONCEPTO_EXENTO -= mANUALES("EX30").AcumuladoAnual
                    CONCEPTO_EXENTO = CDbl(IIf(CONCEPTO_EXENTO < 0, 0, CONCEPTO_EXENTO))

                    If mCONCEPTOS("30").Total > CONCEPTO_EXENTO Then
                        mCONCEPTOS("EX30").Total = CONCEPTO_EXENTO
                        mCONCEPTOS("PGR2").Total += (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)
                        mCONCEPTOS("30").Exento = CONCEPTO_EXENTO
                        mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
                    Else
                        mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                        mCONCEPTOS("PGR2").Total += (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)
                        mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                        mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_GARDAZO_fin.p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' When the concept is captured, Total is the first non-zero of Cap1 to Cap3, or 0. Otherwise
    ''' Total keeps its existing value. The exempt cap is GetSalarioMinimo_ times 15, with no
    ''' deduction of earlier amounts in the year. The excess over the cap is added to PGR3.
    ''' </summary>
    Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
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

                        Dim CONCEPTO_EXENTO As Double
                        CONCEPTO_EXENTO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                        ' For example, a cap of 3000 and a Total of 4500 give EX31 3000, PGR3 +=
                        ' 1500 and Gravado 1500. A Total of 2000 is fully exempt.
                        If .Item("31").Total > CONCEPTO_EXENTO Then
                            .Item("EX31").Total = CONCEPTO_EXENTO
                            .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)
                            .Item("31").Exento = CONCEPTO_EXENTO
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        Else
                            .Item("EX31").Total = .Item("31").Total
                            .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)
                            .Item("31").Exento = .Item("31").Total
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-non-zero capture rule as p_24_LIDER_DE_SERVICIO_, applied to "31A" and
    ''' accumulated into PGR1.
    ''' </summary>
    Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Same first-non-zero capture rule as p_24_LIDER_DE_SERVICIO_, applied to "31B" and
    ''' accumulated into PGR1.
    ''' </summary>
    Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Copies Cap1 into Total only when the concept is captured. It does not split the amount into
    ''' exempt and taxable parts and does not add it to any accumulator.
    ''' </summary>
    Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

#End Region

#Region "Percepciones Adicionales"

    ''' <summary>
    ''' When the concept is captured, Total is the first non-zero of Cap1 to Cap3, or 0. Otherwise
    ''' Total is the sum of the "01" and "02" totals times a rate from gPARAMS02: the Cp rate for a
    ''' worker type starting with "C", the Sp rate for any other. For example, 3000 + 500 at 0.10
    ''' gives 350. It is marked fully taxable but is not added to PGR1 here.
    ''' </summary>
    Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                    Dim BaseCalculo As Double
                    BaseCalculo = mCONCEPTOS("01").Total + mCONCEPTOS("02").Total
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then
                        .Total = BaseCalculo * gPARAMS02.PremioPuntualidadCp
                    Else
                        .Total = BaseCalculo * gPARAMS02.PremioPuntualidadSp
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as p_40_PremioPuntualidad, using the attendance rates from gPARAMS02 for concept
    ''' "41". It is fully taxable and not accumulated here.
    ''' </summary>
    Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                    Dim BaseCalculo As Double
                    BaseCalculo = mCONCEPTOS("01").Total + mCONCEPTOS("02").Total
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then
                        .Total = BaseCalculo * gPARAMS02.PremioAsistenciaCp
                    Else
                        .Total = BaseCalculo * gPARAMS02.PremioAsistenciaSp
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When the concept is captured, only Cap1 is used (0 otherwise), and no exempt amount or EXEN
    ''' update is made. When it is not captured, a per-period contribution is computed, bounded by a
    ''' ceiling derived from GetSalarioMinimo_. The whole result is marked exempt and added to EXEN.
    ''' </summary>
    Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        If mCONCEPTOS("42").Capturado Then
                            If mCONCEPTOS("42").Cap1 <> 0 Then
                                mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                            Else
                                mCONCEPTOS("42").Total = 0
                            End If
                        Else
                            Dim Descuento As Double
                            ' For example, a GetSalarioMinimo_ of 100 gives 100 * 30.4166 * 10 *
                            ' 0.13 = 3954.158, which the next line halves to about 1977.08.
                            Descuento = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * 30.4166 * 10 * 0.13
                            Descuento /= 2

                            Dim DiasPeriodo As Integer
                            Dim DiasTrabajados As Integer
                            Dim PorcentajeFondoAhorro As Double
                            Dim BaseCalculo As Double

                            DiasPeriodo = mPERIODO.Dias
                            ' CInt rounds to the nearest integer, with halves going to the even
                            ' number, so fractional day totals are rounded before use.
                            DiasTrabajados = CInt(mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("02").Total)
                            ' In this function, a type starting with "S" selects the Sp rate and
                            ' every other type the Cp rate.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                PorcentajeFondoAhorro = gPARAMS02.FondoAhorroSp
                            Else
                                PorcentajeFondoAhorro = gPARAMS02.FondoAhorroCp
                            End If

                            BaseCalculo = mTRABAJADOR.SueldoDiario * DiasPeriodo * PorcentajeFondoAhorro
                            ' With a daily salary of 500, 15 period days and a rate of 0.13, the
                            ' full-period base is 975, which is within the 1977.08 ceiling, so 14
                            ' worked days give 500 * 0.13 * 14 = 910. With a daily salary of 1500
                            ' the base is 2925, which is over the ceiling, so 1977.08 / 15 * 14
                            ' gives about 1845.27.
                            If BaseCalculo <= Descuento Then
                                BaseCalculo = mTRABAJADOR.SueldoDiario * PorcentajeFondoAhorro * DiasTrabajados
                            Else
                                ' This division is floating point, so a period of 0 days yields
                                ' Infinity or NaN here instead of raising an error.
                                BaseCalculo = (Descuento / DiasPeriodo) * DiasTrabajados
                            End If

                            .Item("42").Total = BaseCalculo
                            .Item("EX42").Total = BaseCalculo
                            .Item("EXEN").Total += .Item("EX42").Total

                            .Item("42").Exento = BaseCalculo
                            .Item("42").Gravado = .Item("42").Total - .Item("42").Exento
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' When the concept is captured, Total is the first non-zero of Cap1 to Cap3, or 0. Otherwise
    ''' Total keeps its existing value. Exento and Gravado are both forced to 0 whatever Total is.
    ''' </summary>
    Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("42A")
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
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same handling as p_42A_InteresesFondoAhorro, applied to "44": Total comes only from capture,
    ''' and Exento and Gravado are zeroed.
    ''' </summary>
    Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("44")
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
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets Total for "44A" from capture only, using the first non-zero of Cap1 to Cap3, or 0.
    ''' Exento and Gravado are left as they were.
    ''' </summary>
    Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("44A")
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
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When the concept is captured, Total is the first non-zero of Cap1 to Cap3, or 0. Otherwise
    ''' Total is derived from the yearly accumulation of "54" and the current total of "71". Exento
    ''' and Gravado are not touched.
    ''' </summary>
    Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("43")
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
                    ' Division binds before subtraction, so only "71" is halved. For example,
                    ' 10000 accumulated and 3000 in "71" give 10000 - 1500 = 8500.
                    .Total = mCONCEPTOS("54").AcumuladoAnual - mCONCEPTOS("71").Total / 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function



#End Region

#End Region

End Class
