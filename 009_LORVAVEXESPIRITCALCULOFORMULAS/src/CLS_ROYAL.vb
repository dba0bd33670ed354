' Computes payroll concept amounts for one worker and one period, leaving the results in the
' entries of a concept collection keyed by short string codes such as "01", "DVIG" or "PGR1".
' Every public routine except the overtime one follows the same path: it prefers captured values
' (Capturado, Cap1 to Cap3) and otherwise derives a figure from the daily salary, a sibling entry
' or a global parameter in MOD_GLOBAL.gPARAMS02, then sets Exento to 0 and Gravado to Total minus
' Exento. Several routines add their total into "PGR1", which is never reset here, so how often
' and in what order they run changes that sum. The overtime routine walks weekly records and
' splits hours into double and triple pay, with holiday and rest-day pay, through private helpers
' that return a total, an exempt part and a remainder. The routines return no value; errors are
' shown in a message box and are not rethrown.
Imports System.Windows.Forms

Partial Public Class CLS_ROYAL
    Implements I_FORMULARIO


#Region "PERCEPCIONES"

    ''' <summary>
    ''' Salary concept "01". When 01 is captured, a nonzero Cap1 is a day count and also overwrites
    ''' DVIG's total; otherwise Cap2 is used as a fixed amount, and zero in both gives 0. When 01 is
    ''' not captured, the days come from DVIG, and the amount is either the vigencia salary or days
    ''' times SueldoDiario. For example, with SueldoDiario 300 and a captured Cap1 of 7, DVIG
    ''' becomes 7 and the total becomes 2100.
    ''' </summary>
    Public Function p_01_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal modo As String)


        Try
            ' These locals refer to the same objects the caller passed, so every assignment below
            ' lands in the caller's collection.
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO

            ' Cap1 (days) wins over Cap2 (amount); only one of them is ever applied.
            If oCONCEPTOS("01").Capturado Then
                If oCONCEPTOS("01").Cap1 <> 0 Then
                    ' DVIG is rewritten so that later routines reading DVIG's total, such as 01C,
                    ' use the captured day count.
                    oCONCEPTOS("DVIG").Total = oCONCEPTOS("01").Cap1
                    oCONCEPTOS("01").Total = oTRABAJADOR.SueldoDiario * oCONCEPTOS("01").Cap1
                ElseIf oCONCEPTOS("01").Cap2 <> 0 Then
                    ' A captured amount is taken as is; DVIG keeps its existing value in this
                    ' case.
                    oCONCEPTOS("01").Total = oCONCEPTOS("01").Cap2
                Else
                    ' A captured concept with both Cap1 and Cap2 at zero is explicitly zeroed
                    ' rather than left with a previous total.
                    oCONCEPTOS("01").Total = 0
                End If
            Else

                'Si se mándo la captura desde debe de tomar en cuenta esa captura
                If oCONCEPTOS("DVIG").Capturado Then
                    ' Days captured on DVIG are copied into 01's Cap1 so the day count stored on
                    ' the salary concept matches the days that were paid.
                    oCONCEPTOS("01").Cap1 = oCONCEPTOS("DVIG").Total
                    oCONCEPTOS("01").Total = oTRABAJADOR.SueldoDiario * oCONCEPTOS("01").Cap1
                Else

                    'definimos el numero de dias
                    oCONCEPTOS("01").Cap1 = oCONCEPTOS("DVIG").Total

                    'Verificamos si se ha capturado el sueldo en la vigencia.
                    oTRABAJADOR.LoadKardexBasico()
                    ' The vigencia path is taken only when the worker's check for company and
                    ' payroll type passes and the mode is "N". In any other mode, the computation
                    ' falls back to days times the daily salary.
                    If (oTRABAJADOR.GetValidaSueldosVigenciaMovimiento(oTRABAJADOR.ClaveCompania.Trim(), oPERIODO.TipoNomina.ToString().Trim())) And (modo = "N") Then

                        ' The worker method receives the worker itself and the payroll type; the
                        ' figure it leaves in vig_sueldo_diario becomes the total directly,
                        ' without multiplying by the days in Cap1.
                        oTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(oTRABAJADOR, oPERIODO.TipoNomina.ToString().Trim())
                        oCONCEPTOS("01").Total = oTRABAJADOR.vig_sueldo_diario

                    Else

                        oCONCEPTOS("01").Total = oTRABAJADOR.SueldoDiario * oCONCEPTOS("01").Cap1

                    End If


                End If

            End If

            ' Salary carries no exempt part, so all of the total is taxable.
            oCONCEPTOS("01").Exento = 0
            oCONCEPTOS("01").Gravado = oCONCEPTOS("01").Total - oCONCEPTOS("01").Exento
        Catch ex As Exception
            ' On an error the concept may be left half-updated (for example, DVIG changed but 01
            ' not). Processing continues after the message.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try

    End Function

    'NUEVA 01C
    Public Function p_01C_Sueldo_Contingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal modo As String)


        ' Contingency salary "01C": a captured Cap1 is the amount; otherwise the minimum-wage
        ' parameter is multiplied by DVIG's days. For example, a parameter of 200 with 7 days
        ' gives 1400. It depends on DVIG already holding the period's days, which p_01_SUELDO_ may
        ' have set.
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("01C").Capturado Then
                oCONCEPTOS("01C").Total = oCONCEPTOS("01C").Cap1
            Else
                oCONCEPTOS("01C").Total = MOD_GLOBAL.gPARAMS02.SalarioMinimoDf * oCONCEPTOS("DVIG").Total
            End If

            oCONCEPTOS("01C").Exento = 0
            oCONCEPTOS("01C").Gravado = oCONCEPTOS("01C").Total - oCONCEPTOS("01C").Exento
        Catch ex As Exception
            MessageBox.Show("p_01C_Sueldo_Contingencia : " & ex.Message)
        End Try

    End Function

#End Region

#Region "P"

    ''' <summary>
    ''' Paternity leave "02P": a captured nonzero Cap1 is used as the amount, and a captured zero
    ''' gives 0. Otherwise the days in "DPXP" are stored in Cap1 and multiplied by SueldoDiario, so
    ''' 5 days at 300 gives 1500.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim oCONCEPTO As CLS_CONCEPTO
            ' The entry is fetched once and changed through this reference instead of looking it
            ' up by key on every line.
            oCONCEPTO = mCONCEPTOS("02P")

            If oCONCEPTO.Capturado Then

                If oCONCEPTO.Cap1 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap1
                Else
                    oCONCEPTO.Total = 0
                End If

            Else

                oCONCEPTO.Cap1 = mCONCEPTOS("DPXP").Total
                oCONCEPTO.Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario

            End If

            oCONCEPTO.Exento = 0
            oCONCEPTO.Gravado = oCONCEPTO.Total - oCONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try

    End Function

#End Region

#Region "BONIFICACION ANUAL"

    ''' <summary>
    ''' Annual bonus on entry "03": the first nonzero of Cap1, Cap2 and Cap3 becomes the total, and
    ''' Capturado is not consulted. If all three are zero, Total keeps whatever value it held on
    ''' entry.
    ''' </summary>
    Public Function p_03_BONIFICACION_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("03").Cap1 <> 0 Then
                oCONCEPTOS("03").Total = oCONCEPTOS("03").Cap1
            ElseIf oCONCEPTOS("03").Cap2 <> 0 Then
                oCONCEPTOS("03").Total = oCONCEPTOS("03").Cap2
            ElseIf oCONCEPTOS("03").Cap3 <> 0 Then
                oCONCEPTOS("03").Total = oCONCEPTOS("03").Cap3
            End If

            ' The bonus total is added to the "PGR1" accumulator; calling this twice in one run
            ' adds it twice.
            oCONCEPTOS("PGR1").Total += oCONCEPTOS("03").Total

            ' The bonus is treated as fully taxable.
            oCONCEPTOS("03").Exento = 0
            oCONCEPTOS("03").Gravado = oCONCEPTOS("03").Total - oCONCEPTOS("03").Exento
        Catch ex As Exception
            MessageBox.Show("p_03_BONIFICACION_ANUAL_() : " & ex.Message)
        End Try
    End Function


#End Region

#Region "COMISIONES"
    ''' <summary>
    ''' Commissions use the same "03" entry and the same first-nonzero rule as the annual bonus.
    ''' When both routines run, each one adds 03's total to "PGR1".
    ''' </summary>
    Public Function p_03_COMISIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("03").Cap1 <> 0 Then
                oCONCEPTOS("03").Total = oCONCEPTOS("03").Cap1
            ElseIf oCONCEPTOS("03").Cap2 <> 0 Then
                oCONCEPTOS("03").Total = oCONCEPTOS("03").Cap2
            ElseIf oCONCEPTOS("03").Cap3 <> 0 Then
                oCONCEPTOS("03").Total = oCONCEPTOS("03").Cap3
            End If

            oCONCEPTOS("PGR1").Total += oCONCEPTOS("03").Total

            oCONCEPTOS("03").Exento = 0
            oCONCEPTOS("03").Gravado = oCONCEPTOS("03").Total - oCONCEPTOS("03").Exento
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "HORAS EXTRAS"

    ''' <summary>
    ''' Entry "04": when it is captured with a nonzero Cap1, the total is Cap1 times the
    ''' CuartosExtras parameter, so 3 with a parameter of 50 gives 150. In every other case Total is
    ''' left as it was, but it is still added to "PGR1" and marked taxable.
    ''' </summary>
    Public Function p_04_CUARTOS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            If oCONCEPTOS("04").Capturado Then

                If oCONCEPTOS("04").Cap1 <> 0 Then
                    oCONCEPTOS("04").Total = oCONCEPTOS("04").Cap1 * MOD_GLOBAL.gPARAMS02.CuartosExtras
                End If

            End If

            oCONCEPTOS("PGR1").Total += oCONCEPTOS("04").Total

            oCONCEPTOS("04").Exento = 0
            oCONCEPTOS("04").Gravado = oCONCEPTOS("04").Total - oCONCEPTOS("04").Exento
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Entry "04A" takes a captured Cap1 as its amount and, unlike "03", does not contribute to
    ''' "PGR1". When it is not captured, the prior Total stands.
    ''' </summary>
    Public Function p_04A_BINIFICACION_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            If oCONCEPTOS("04A").Capturado Then

                oCONCEPTOS("04A").Total = oCONCEPTOS("04A").Cap1

            End If

            oCONCEPTOS("04A").Exento = 0
            oCONCEPTOS("04A").Gravado = oCONCEPTOS("04A").Total - oCONCEPTOS("04A").Exento
        Catch ex As Exception
            MessageBox.Show("p_04A_BINIFICACION_ANUAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pending days "05": the day count comes either from a captured DPEND or from the gap between
    ''' the worker's last movement and the start of the current period, and the amount is days times
    ''' SueldoDiario. When it is not captured and the conditions fail, 05's total keeps its value on
    ''' entry.
    ''' </summary>
    Public Function p_05_DIAS_PENDIENTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("DPEND").Capturado Then
                If oCONCEPTOS("DPEND").Cap1 <> 0 Then
                    oCONCEPTOS("DPEND").Total = oCONCEPTOS("DPEND").Cap1
                    oCONCEPTOS("05").Cap1 = oCONCEPTOS("DPEND").Total
                    oCONCEPTOS("05").Total = oCONCEPTOS("DPEND").Total * mTRABAJADOR.SueldoDiario
                End If
            Else
                ' Days are derived only when the worker had no perceptions in the previous period,
                ' the last movement is "A" or "R", and that movement's date falls inside the
                ' previous period's dates. The plain And evaluates both sides of each pair.
                If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") _
                    AndAlso (mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt) Then
                    ' DateInterval.DayOfYear counts calendar days between the two dates. For
                    ' example, a movement on the 10th and a period starting on the 16th give 6
                    ' days, which at 300 a day make 1800.
                    oCONCEPTOS("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                    oCONCEPTOS("05").Cap1 = oCONCEPTOS("DPEND").Total
                    oCONCEPTOS("05").Total = oCONCEPTOS("DPEND").Total * mTRABAJADOR.SueldoDiario
                End If
            End If

            ' The amount is added to "PGR1" in both branches, and also when neither branch set a
            ' value.
            oCONCEPTOS("PGR1").Total += oCONCEPTOS("05").Total

            oCONCEPTOS("05").Exento = 0
            oCONCEPTOS("05").Gravado = oCONCEPTOS("05").Total - oCONCEPTOS("05").Exento
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function

#End Region


#Region "NOMINA ORDINARIA"

    ''' <summary>
    ''' Overtime, holiday and rest-day pay from the weekly records in mCONCEPTOSHrs. For each
    ''' record, the first nine hours of a week go to "10" at double rate and the excess goes to "11"
    ''' at triple rate. Holiday hours go to "17" and rest days go to "18", and the exempt parts go
    ''' to "EX10", "EX17" and "EX18". Entries 17 and 18, the EX17 and EX18 totals, and 10's Exento
    ''' and Gravado are added to without being cleared here, so they must start at zero for a single
    ''' pass.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        'Hrs extras dobles: Diferencia #horas totales menos 9( 8 menos 1 semana trunca) y multiplicarlas por el sueldodiario/8*2
        'hasta 9 horas, a partir de la 10 multiplicar por sueldodiario/8*3

        If mCONCEPTOSHrs Is Nothing Then Exit Function

        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Clears the hour and amount accumulators of 10, EX10, 11 and BIMS before looping,
            ' because each week below adds to them with +=.
            oCONCEPTOS("10").Cap1 = 0
            oCONCEPTOS("10").Total = 0
            oCONCEPTOS("EX10").Total = 0
            ' The captured hour count for 11 is saved before 11 is cleared, so it can still
            ' replace computed triple hours inside the loop.
            Dim mCap1_11 As Double = oCONCEPTOS("11").Cap1
            oCONCEPTOS("11").Cap1 = 0
            oCONCEPTOS("11").Total = 0
            oCONCEPTOS("BIMS").Total = 0

            ' A single record object carries values across iterations. Most fields are overwritten
            ' from the current row, while HorasExtraTotales keeps a running sum of all rows.
            Dim oCONCEPTOHRS As New CLS_TIEMPoEXTRA
            For Each DATAROW As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                'Aqui acumulamos las horas extras semana y evitamos ir en la base de datos.
                oCONCEPTOHRS.DescansoActuales = DATAROW.DescansoActuales
                oCONCEPTOHRS.DescansoAnteriores = DATAROW.DescansoAnteriores
                oCONCEPTOHRS.DescansoTotal = DATAROW.DescansoTotal

                oCONCEPTOHRS.FestivoActual = DATAROW.FestivoActual
                oCONCEPTOHRS.FestivoAnteriores = DATAROW.FestivoAnteriores
                oCONCEPTOHRS.FestivoTotal = DATAROW.FestivoTotal

                oCONCEPTOHRS.HorasExtraActuales = DATAROW.HorasExtraActuales
                oCONCEPTOHRS.HorasExtraAnteriores = DATAROW.HorasExtraAnteriores
                oCONCEPTOHRS.HorasExtraTotales += DATAROW.HorasExtraTotales

                oCONCEPTOHRS.ClavePeriodo = DATAROW.ClavePeriodo

                oCONCEPTOHRS.Total = IIf(oCONCEPTOHRS.Semana <> DATAROW.Semana, 1, 0)
                oCONCEPTOHRS.Semana = DATAROW.Semana
                oCONCEPTOHRS.IsSemanaTrunca = DATAROW.IsSemanaTrunca

                Dim Dobles() As Double
                Dim Tiples() As Double
                Dim Desc() As Double
                Dim Festivo() As Double
                Dim montoAnterior As Double = 0.0
                ' Nine is the weekly threshold: hours up to nine are paid double and hours beyond
                ' it are paid triple.
                Dim nExentos As Integer = 9
                Dim montoActual As Double
                Dim DiasActual As Double = 0.0
                ' ValorExento is passed as the helpers' nExentos, making the exempt ceiling for
                ' doubles and rest days 5 times the daily UMA or minimum wage, times 1.
                Dim ValorExento As Double = 1
                oCONCEPTOHRS.Total = 0
                Dim mTotalPeriodicoHorExt_Actual As Double = 0.0

                ' A normal week works from the current-period fields (HorasExtraActuales,
                ' FestivoActual, DescansoActuales); a truncated week uses the previous-period
                ' fields instead.
                If oCONCEPTOHRS.IsSemanaTrunca = False Then 'Semana normal
                    ' For example, 12 hours at SueldoDiario 400 become 9 double hours worth 900
                    ' and 3 triple hours worth 450. Exactly 9 hours fall to the Else branch.
                    If oCONCEPTOHRS.HorasExtraActuales > nExentos Then '(Periodo Actual)
                        mTotalPeriodicoHorExt_Actual = nExentos
                        ' The result array holds the total pay in slot 0 and the exempt part in
                        ' slot 1, so the taxable part posted to 10 is slot 0 minus slot 1.
                        Dobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mTotalPeriodicoHorExt_Actual, 0, ValorExento, oCONCEPTOS("10").Exento_UMA)
                        oCONCEPTOS("10").Cap1 += mTotalPeriodicoHorExt_Actual
                        oCONCEPTOS("10").Total += Dobles(0)
                        oCONCEPTOS("EX10").Total += Dobles(1)
                        oCONCEPTOS("10").Exento += Dobles(1)
                        oCONCEPTOS("10").Gravado += (Dobles(0) - Dobles(1))

                        ' These are the hours left over for the triple rate once the nine double
                        ' hours are taken.
                        mTotalPeriodicoHorExt_Actual = (oCONCEPTOHRS.HorasExtraActuales - nExentos) 'Las horas extras que quedan por caluclar después de las 9 primeras horasextras del periodo.
                        'Capturado--------------
                        If mCap1_11 <> 0 And oCONCEPTOS("11").Capturado = True Then
                            ' A nonzero captured hour count for 11 replaces the computed hours
                            ' beyond nine, once, in the first week that reaches here.
                            mTotalPeriodicoHorExt_Actual = mCap1_11
                            ' Zeroing the saved value makes the substitution happen for only one
                            ' week.
                            mCap1_11 = 0
                        End If
                        'Capturado--------------
                        Tiples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mTotalPeriodicoHorExt_Actual)
                        ' Hours and amounts accumulate across weeks. Triples carry no exemption,
                        ' so 11's Exento is forced to 0 and the whole amount is added to Gravado.
                        oCONCEPTOS("11").Cap1 += mTotalPeriodicoHorExt_Actual
                        oCONCEPTOS("11").Total += Tiples(0)
                        oCONCEPTOS("11").Exento = 0
                        oCONCEPTOS("11").Gravado += Tiples(0)
                    Else 'El total fue menos a 9 horas
                        ' At nine hours or fewer, all of the hours are paid double and no triples
                        ' are computed, unless a captured 11 count is applied just below.
                        mTotalPeriodicoHorExt_Actual = (oCONCEPTOHRS.HorasExtraActuales)
                        Dobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mTotalPeriodicoHorExt_Actual, 0, ValorExento, oCONCEPTOS("10").Exento_UMA)
                        oCONCEPTOS("10").Cap1 += mTotalPeriodicoHorExt_Actual
                        oCONCEPTOS("10").Total += Dobles(0)
                        oCONCEPTOS("EX10").Total += Dobles(1)
                        oCONCEPTOS("10").Exento += Dobles(1)
                        oCONCEPTOS("10").Gravado += (Dobles(0) - Dobles(1))
                        'Es menor(Periodo Actual)
                        If mCap1_11 <> 0 And oCONCEPTOS("11").Capturado = True Then
                            ' With a captured 11 count, that count is paid at triple rate even in
                            ' a week that did not exceed nine hours, and only once.
                            mTotalPeriodicoHorExt_Actual = mCap1_11
                            mCap1_11 = 0

                            Tiples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mTotalPeriodicoHorExt_Actual)
                            oCONCEPTOS("11").Cap1 += mTotalPeriodicoHorExt_Actual
                            oCONCEPTOS("11").Total += Tiples(0)
                            oCONCEPTOS("11").Exento = 0
                            oCONCEPTOS("11").Gravado += Tiples(0)
                        End If
                    End If
                    ' A nonzero Cap2 on 17 is a captured holiday amount. Total is set to it
                    ' instead of accumulating, only the exempt part is computed from the holiday
                    ' hours, and Gravado becomes that amount minus the exempt part accumulated so
                    ' far.
                    If oCONCEPTOS("17").Cap2 <> 0 Then  'if exist captured festivo 
                        mTotalPeriodicoHorExt_Actual = oCONCEPTOHRS.FestivoActual
                        Festivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mTotalPeriodicoHorExt_Actual, Dobles(1), ValorExento, oCONCEPTOS("17").Exento_UMA)
                        oCONCEPTOS("17").Total = oCONCEPTOS("17").Cap2
                        oCONCEPTOS("EX17").Total += Festivo(1)
                        oCONCEPTOS("17").Exento += Festivo(1)
                        oCONCEPTOS("17").Gravado = (oCONCEPTOS("17").Total - oCONCEPTOS("17").Exento)
                    Else
                        ' Without a captured amount, holiday hours, pay, exemption and taxable
                        ' part accumulate week by week, the same way as the doubles.
                        mTotalPeriodicoHorExt_Actual = oCONCEPTOHRS.FestivoActual
                        Festivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mTotalPeriodicoHorExt_Actual, Dobles(1), ValorExento, oCONCEPTOS("17").Exento_UMA)
                        oCONCEPTOS("17").Cap1 += mTotalPeriodicoHorExt_Actual
                        oCONCEPTOS("17").Total += Festivo(0)
                        oCONCEPTOS("EX17").Total += Festivo(1)
                        oCONCEPTOS("17").Exento += Festivo(1)
                        oCONCEPTOS("17").Gravado += (Festivo(0) - Festivo(1))
                    End If
                    ' Rest days are paid at double the daily salary per day, and the result is
                    ' accumulated into 18 and EX18.
                    mTotalPeriodicoHorExt_Actual = oCONCEPTOHRS.DescansoActuales
                    Desc = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mTotalPeriodicoHorExt_Actual, Dobles(1) + Festivo(1), ValorExento, oCONCEPTOS("18").Exento_UMA)
                    oCONCEPTOS("18").Cap1 += mTotalPeriodicoHorExt_Actual
                    oCONCEPTOS("18").Total += Desc(0)
                    oCONCEPTOS("EX18").Total += Desc(1)
                    oCONCEPTOS("18").Exento += Desc(1)
                    oCONCEPTOS("18").Gravado += (Desc(0) - Desc(1))
                Else 'Semana trunca
                    ' In a truncated week, the double-hour helper is called twice with the same
                    ' hours. The first result is held in montoAnterior, montoActual and
                    ' DiasActual, the second call receives montoActual as its prior amount, and
                    ' only the second result is posted.
                    If oCONCEPTOHRS.HorasExtraAnteriores > nExentos Then '(Periodo Anterior)
                        mTotalPeriodicoHorExt_Actual = nExentos
                        Dobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mTotalPeriodicoHorExt_Actual, 0, ValorExento, oCONCEPTOS("10").Exento_UMA)

                        montoAnterior = Dobles(0)
                        montoActual = Dobles(1)
                        DiasActual = Dobles(2)
                        Dobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mTotalPeriodicoHorExt_Actual, montoActual, ValorExento, oCONCEPTOS("10").Exento_UMA)
                        oCONCEPTOS("10").Cap1 += mTotalPeriodicoHorExt_Actual
                        oCONCEPTOS("10").Total += Dobles(0)
                        oCONCEPTOS("EX10").Total += Dobles(1)
                        oCONCEPTOS("10").Exento += Dobles(1)
                        oCONCEPTOS("10").Gravado += (Dobles(0) - Dobles(1))

                        '----------------Fin Horas Dobles-----------------------------------'
                        mTotalPeriodicoHorExt_Actual = (oCONCEPTOHRS.HorasExtraAnteriores - nExentos) 'Las horas extras que quedan por caluclar después de las 9 primeras horasextras del periodo.
                        ' Triple hours from the previous-period portion are paid here. The
                        ' captured 11 substitution used in normal weeks is not applied in this
                        ' branch.
                        Tiples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mTotalPeriodicoHorExt_Actual)
                        montoAnterior = Tiples(0)
                        montoActual = Tiples(1)
                        DiasActual = Tiples(2)
                        oCONCEPTOS("11").Cap1 += mTotalPeriodicoHorExt_Actual
                        oCONCEPTOS("11").Total += Tiples(0)
                        oCONCEPTOS("11").Exento = 0
                        oCONCEPTOS("11").Gravado += Tiples(0)
                    Else 'Es menor
                        'Horas Dobles
                        mTotalPeriodicoHorExt_Actual = oCONCEPTOHRS.HorasExtraAnteriores
                        ' At nine previous-period hours or fewer, the double-hour calculation is
                        ' repeated in the same two-call sequence, and no triples are computed.
                        Dobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mTotalPeriodicoHorExt_Actual, 0, ValorExento, oCONCEPTOS("10").Exento_UMA)
                        montoAnterior = Dobles(0)
                        montoActual = Dobles(1)
                        DiasActual = Dobles(2)
                        Dobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mTotalPeriodicoHorExt_Actual, montoActual, ValorExento, oCONCEPTOS("10").Exento_UMA)
                        oCONCEPTOS("10").Cap1 += mTotalPeriodicoHorExt_Actual
                        oCONCEPTOS("10").Total += Dobles(0)
                        oCONCEPTOS("EX10").Total += Dobles(1)
                        oCONCEPTOS("10").Exento += Dobles(1)
                        oCONCEPTOS("10").Gravado += (Dobles(0) - Dobles(1))
                    End If

                    ' This is the same captured-holiday handling as in a normal week, but driven
                    ' by the previous-period holiday hours.
                    If oCONCEPTOS("17").Cap2 <> 0 Then  'if exist captured festivo 
                        mTotalPeriodicoHorExt_Actual = oCONCEPTOHRS.FestivoAnteriores
                        Festivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mTotalPeriodicoHorExt_Actual, Dobles(1), ValorExento, oCONCEPTOS("17").Exento_UMA)
                        oCONCEPTOS("17").Total = oCONCEPTOS("17").Cap2
                        oCONCEPTOS("EX17").Total += Festivo(1)
                        oCONCEPTOS("17").Exento += Festivo(1)
                        oCONCEPTOS("17").Gravado = (oCONCEPTOS("17").Total - oCONCEPTOS("17").Exento)
                    Else
                        mTotalPeriodicoHorExt_Actual = oCONCEPTOHRS.FestivoAnteriores
                        Festivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mTotalPeriodicoHorExt_Actual, Dobles(1), ValorExento, oCONCEPTOS("17").Exento_UMA)
                        montoAnterior = Festivo(0)
                        montoActual = Festivo(1)
                        DiasActual = Festivo(2)
                        ' The second holiday call receives the first call's total pay
                        ' (montoAnterior) as its prior amount; only its result is accumulated.
                        Festivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mTotalPeriodicoHorExt_Actual, montoAnterior, ValorExento, oCONCEPTOS("17").Exento_UMA)
                        oCONCEPTOS("17").Cap1 += mTotalPeriodicoHorExt_Actual
                        oCONCEPTOS("17").Total += Festivo(0)
                        oCONCEPTOS("EX17").Total += Festivo(1)
                        oCONCEPTOS("17").Exento += Festivo(1)
                        oCONCEPTOS("17").Gravado += (Festivo(0) - Festivo(1))
                    End If
                    mTotalPeriodicoHorExt_Actual = oCONCEPTOHRS.DescansoAnteriores
                    Desc = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mTotalPeriodicoHorExt_Actual, Dobles(1) + Festivo(1), ValorExento, oCONCEPTOS("18").Exento_UMA)
                    montoAnterior = Desc(0)
                    montoActual = Desc(1)
                    DiasActual = Desc(2)
                    ' The rest-day calculation also runs twice, passing the first call's total
                    ' into the second, and only the second call's result is posted to 18 and EX18.
                    Desc = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mTotalPeriodicoHorExt_Actual, montoAnterior, ValorExento, oCONCEPTOS("18").Exento_UMA)
                    oCONCEPTOS("18").Cap1 += mTotalPeriodicoHorExt_Actual
                    oCONCEPTOS("18").Total += Desc(0)
                    oCONCEPTOS("EX18").Total += Desc(1)
                    oCONCEPTOS("18").Exento += Desc(1)
                    oCONCEPTOS("18").Gravado += (Desc(0) - Desc(1))
                End If
            Next
        Catch ex As Exception
            ' An error in any week stops the loop, leaving the weeks already processed accumulated
            ' in the concepts.
            MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Triple-rate pay: the daily salary divided by 8, times 3, times the hours, placed in slots 0
    ''' and 2 with slot 1 (exempt) left at 0. For example, 400 a day and 3 hours give 450. Zero or
    ''' negative hours return all zeros; after an error the function returns Nothing, and indexing
    ''' it in the caller raises an error there.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()

        ' CALC(3) declares four slots, indexed 0 to 3, all starting at 0.
        Dim CALC(3) As Double

        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    CALC(0) = (.SueldoDiario) / 8 * 3 * (Horas)
                    CALC(2) = CALC(0)
                    CALC(2) = CALC(0)
                End If
            End With

            Return CALC
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Double-rate overtime pay with its exempt part. Slot 0 is SueldoDiario / 8 * 2 * Horas. A
    ''' salary at or below the minimum-wage parameter makes all of it exempt and leaves slot 2 at 0.
    ''' Otherwise half is exempt up to a ceiling of rate * 5 * nExentos, and slot 2 holds the rest.
    ''' Here MontoAnterior is accepted but not read.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal ExentoUMA As Boolean) As Double()

        'SI MANDAN UNA HORA EN CALCULO, DEBE DE TRAER LOS MNT SIGU. ACUM - (ALGO) TRUNCADA
        Dim CALC(3) As Double

        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    ' The exemption rate is the daily UMA when the concept is flagged Exento_UMA
                    ' and the minimum wage otherwise. IIf evaluates both parameters and returns
                    ' Object, hence the CDbl conversion.
                    Dim variableUma = CDbl(IIf(ExentoUMA = True, MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf))
                    'NUEVA VARIABLE PARA EL CALCULO DE NUMERO_DIAS EXENTOS, POR AHORA SE IGUALA AL PARAMETRO DE SALARIO MINIMO
                    'PQ ESTA VARIABLE YA ESTA DECLARADA COMO PARAMETRO Y EN CAMBIO AL DECLARAR LA VARIABLE DSMN DEBE QUITAR EL SALARIO MINIMO 
                    Dim nExentosTMP As Double = MOD_GLOBAL.gPARAMS02.SalarioMinimoDf

                    ' With the caller's nExentos of 1 and a rate of 100, the ceiling is 500 per
                    ' call.
                    Dim MontoTope1Exento As Double = variableUma * 5 * nExentos

                    ' CALCULO SOLO SI QUEDARON HRS POR CALCULAR H.E. DOBLES
                    CALC(0) = .SueldoDiario / 8 * 2 * (Horas)  'CALCULO TOTAL
                    'ESTO NO SE HACE, PORQUE LA DOBLE NO CALCULA I.M.P. HAY QUE DETERMINARLO DE LA TRIPLE.


                    ''---------------- ESTA LOGICA SOLO APLICA PARA FISCAL
                    If .SueldoDiario <= nExentosTMP Then
                        ' Workers at or below the minimum-wage parameter get the whole amount
                        ' exempt, regardless of the ceiling.
                        CALC(1) = CALC(0)
                    Else
                        ' For example, 9 hours at 400 a day pay 900, and half is 450. With a
                        ' ceiling of 500, 450 is exempt and 450 remains; with a ceiling of 400,
                        ' 400 is exempt and 500 remains.
                        If CALC(0) / 2 <= MontoTope1Exento Then
                            CALC(1) = CALC(0) / 2
                            CALC(2) = CALC(0) / 2
                        Else
                            CALC(1) = MontoTope1Exento
                            CALC(2) = CALC(0) - MontoTope1Exento
                        End If
                    End If

                End If
            End With
            Return CALC
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rest-day pay is computed per day as SueldoDiario * 2 * Dias. It uses the same exemption rule
    ''' as doubles: fully exempt at or below the minimum wage, otherwise half up to rate * 5 *
    ''' nExentos.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal ExentoUMA As Boolean) As Double()

        'SI MANDAN UNA HORA EN CALCULO, DEBE DE TRAER LOS MNT SIGU. ACUM - (ALGO) TRUNCADA
        Dim CALC(3) As Double

        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    Dim variableUma = CDbl(IIf(ExentoUMA = True, MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf))
                    'NUEVA VARIABLE PARA EL CALCULO DE NUMERO_DIAS EXENTOS, POR AHORA SE IGUALA AL PARAMETRO DE SALARIO MINIMO
                    'PQ ESTA VARIABLE YA ESTA DECLARADA COMO PARAMETRO Y EN CAMBIO AL DECLARAR LA VARIABLE DSMN DEBE QUITAR EL SALARIO MINIMO 
                    Dim nExentosTMP As Double = MOD_GLOBAL.gPARAMS02.SalarioMinimoDf

                    ' Unlike the holiday helper, the ceiling here uses the nExentos passed in,
                    ' which is 1 from the overtime routine.
                    Dim MontoTope1Exento As Double = variableUma * 5 * nExentos

                    ' CALCULO SOLO SI QUEDARON HRS POR CALCULAR H.E. DOBLES
                    CALC(0) = .SueldoDiario * 2 * (Dias)  'CALCULO TOTAL
                    'ESTO NO SE HACE, PORQUE LA DOBLE NO CALCULA I.M.P. HAY QUE DETERMINARLO DE LA TRIPLE.


                    '------------------------------------
                    If .SueldoDiario <= nExentosTMP Then
                        CALC(1) = CALC(0)
                    Else
                        If CALC(0) / 2 <= MontoTope1Exento Then
                            CALC(1) = CALC(0) / 2
                            CALC(2) = CALC(0) / 2
                        Else
                            CALC(1) = MontoTope1Exento
                            CALC(2) = CALC(0) - MontoTope1Exento
                        End If
                    End If

                End If
            End With

            Return CALC
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Holiday pay uses the same formula as rest days (SueldoDiario * 2 * Dias). It differs in how
    ''' the exempt ceiling is counted: the nExentos argument is replaced by the number of days
    ''' rounded up.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal ExentoUMA As Boolean) As Double()

        'SI MANDAN UNA HORA EN CALCULO, DEBE DE TRAER LOS MNT SIGU. ACUM - (ALGO) TRUNCADA
        Dim CALC(3) As Double

        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    Dim variableUma = CDbl(IIf(ExentoUMA = True, MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf))
                    'NUEVA VARIABLE PARA EL CALCULO DE NUMERO_DIAS EXENTOS, POR AHORA SE IGUALA AL PARAMETRO DE SALARIO MINIMO
                    'PQ ESTA VARIABLE YA ESTA DECLARADA COMO PARAMETRO Y EN CAMBIO AL DECLARAR LA VARIABLE DSMN DEBE QUITAR EL SALARIO MINIMO 
                    Dim nExentosTMP As Double = MOD_GLOBAL.gPARAMS02.SalarioMinimoDf

                    ' Rounds the days up to a whole number: 1.5 becomes 2 and 3 stays 3. Dias is
                    ' known to be positive here, so truncation never meets a negative value.
                    nExentos = CDbl(IIf((Dias - Decimal.Truncate(CDec(Dias))) > 0, Decimal.Truncate(CDec(Dias)) + 1, Decimal.Truncate(CDec(Dias))))

                    ' For example, 1.5 days at 400 pay 1200, and half is 600. With a rate of 100
                    ' over 2 rounded days, the ceiling is 1000, so 600 is exempt and 600 remains.
                    Dim MontoTope1Exento As Double = variableUma * 5 * nExentos

                    ' CALCULO SOLO SI QUEDARON HRS POR CALCULAR H.E. DOBLES
                    CALC(0) = .SueldoDiario * 2 * (Dias)  'CALCULO TOTAL
                    'ESTO NO SE HACE, PORQUE LA DOBLE NO CALCULA I.M.P. HAY QUE DETERMINARLO DE LA TRIPLE.

                    ''---------------- ESTA LOGICA SOLO APLICA PARA FISCAL
                    If .SueldoDiario <= nExentosTMP Then
                        CALC(1) = CALC(0)
                    Else
                        If CALC(0) / 2 <= MontoTope1Exento Then
                            CALC(1) = CALC(0) / 2
                            CALC(2) = CALC(0) / 2
                        Else
                            CALC(1) = MontoTope1Exento
                            CALC(2) = CALC(0) - MontoTope1Exento
                        End If
                    End If

                End If
            End With
            Return CALC
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "DEDUCCIONES"

    ''' <summary>
    ''' Salary advance "12" uses the same first-nonzero rule over Cap1 to Cap3 as entry "03", and
    ''' keeps its prior Total when all three are zero. Although it sits under deductions, its total
    ''' is added to "PGR1" and marked fully taxable, like the perceptions.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("12").Cap1 <> 0 Then
                oCONCEPTOS("12").Total = oCONCEPTOS("12").Cap1
            ElseIf oCONCEPTOS("12").Cap2 <> 0 Then
                oCONCEPTOS("12").Total = oCONCEPTOS("12").Cap2
            ElseIf oCONCEPTOS("12").Cap3 <> 0 Then
                oCONCEPTOS("12").Total = oCONCEPTOS("12").Cap3
            End If

            oCONCEPTOS("PGR1").Total += oCONCEPTOS("12").Total

            oCONCEPTOS("12").Exento = 0
            oCONCEPTOS("12").Gravado = oCONCEPTOS("12").Total - oCONCEPTOS("12").Exento
        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

#End Region

End Class
