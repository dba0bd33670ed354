' Computes the payroll deductions 53 through 65B for one worker and period by setting Total on
' entries of the concept collection, looked up by concept code. A captured entry (Capturado, Cap1
' to Cap3) generally takes priority over any computed value. Several deductions copy or read
' totals of other concepts (45, 42, PERC, 51, 51A, 52, NOGR, DVIG, DVAC, DPEND, SEPD, DAUS), so
' the caller must have computed those first. The code also reads shared global state: the
' gPARAMS02 parameters and the gdtFALTAS, gdtINCAPACIDADES and gdtDESCUENTOsINFONAVIT tables. Each
' method catches its own exceptions and shows them in a message box, so totals written before the
' failing step keep their values.
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_JALSARA : Implements I_FORMULARIO



    ''' <summary>
    ''' Vales de despensa: keeps concepts 53 and 45 equal, copying in either direction depending on
    ''' whether 53 was captured.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then   'SI FUE CAPTURADO

                    ' A captured entry whose Cap1 is zero changes neither total, so both keep
                    ' whatever they held before this call.
                    If .Item("53").Cap1 <> 0 Then    'CAPTURA CAP1
                        .Item("53").Total = .Item("53").Cap1
                        ' The captured amount is also written to concept 45, so any later reader
                        ' of 45 sees the captured figure rather than its computed one.
                        .Item("45").Total = .Item("53").Cap1
                    End If

                Else  'NO CAPTURADO
                    ' The uncaptured path copies concept 45, so 45's Total must already be final;
                    ' if 45 is zero, 53 becomes zero.
                    .Item("53").Total = .Item("45").Total

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Fondo de ahorro: sets concepts 54 and 54A to the same amount, taken from the capture or from
    ''' concept 42. The mSALDOS and mANUALES arguments are not read here.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("54").Capturado Then   'SI FUE CAPTURADO

                    ' As with 53, a capture with Cap1 of zero leaves 54 and 54A unchanged.
                    If .Item("54").Cap1 <> 0 Then    'CAPTURA CAP1
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1

                    End If

                Else  'NO CAPTURADO
                    ' Without a capture, both 54 and 54A mirror concept 42, which must be computed
                    ' before this method runs.
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Pensión alimenticia: uses the captured Cap1, or delegates the computation to
    ''' CLS_CONCEPTO.CalculaPensionAlimenticia using the worker's keys and several already computed
    ''' totals.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Inside the innermost With mPERIODO block, an unqualified member such as .TipoNomina
            ' resolves against mPERIODO, not against the worker or the concepts.
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("55").Capturado Then   'SI FUE CAPTURADO
                            ' A captured entry takes Cap1 as it is, even when it is zero.
                            mCONCEPTOS.Item("55").Total = mCONCEPTOS.Item("55").Cap1
                        Else  'NO CAPTURADO

                            ' The worker's kardex is loaded just before the computation, and only
                            ' on the uncaptured path.
                            mTRABAJADOR.LoadKardexBasico()

                            ' The call reads the totals of PERC, 51, 51A, 52 and NOGR, so those
                            ' concepts must already be computed. Six arguments are passed as
                            ' literal zeros.
                            mCONCEPTOS.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania,
                                                                                       mTRABAJADOR.Clave, .TipoNomina, mPERIODO.Clave,
                                                                                       mCONCEPTOS.Item("PERC").Total, mCONCEPTOS.Item("51").Total,
                                                                                       mCONCEPTOS.Item("51A").Total, mCONCEPTOS.Item("52").Total,
                                                                                       0, 0, 0, 0, 0, 0, mCONCEPTOS.Item("NOGR").Total)

                        End If
                    End With    'mperiodo
                End With    'mconceptos
            End With    'mtrabajador
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Crédito Infonavit: uses a captured amount, or computes the discount from the credit type (1
    ''' to 4), a day count and the worker's salary or credit value. It differs from
    ''' d_56_CreditoInfonavitAjuste in how it gates the credit types and counts the days.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Dim mINFONAVIT_ As CLS_CONCEPTO
        Dim dblDias As Double
        Dim SUELDO As Double
        Dim BASE_SUELDO As Double
        Dim dblMP As Double
        Dim rowINFONAVIT() As System.Data.DataRow
        Dim mPERIODO_ As CLS_PERIODO
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Dim dblDiasDelMes As Double
        Dim ValorCredito As Double = 0

        Try

            mPERIODO_ = mPERIODO
            mTRABAJADOR_ = mTRABAJADOR
            dblDiasDelMes = System.DateTime.DaysInMonth(mPERIODO_.FechaInicial.Year, mPERIODO_.FechaInicial.Month)
            Dim FiltroFa As String
            Dim FiltroIn As String
            Dim rowsFa() As DataRow
            Dim rowsIn() As DataRow
            Dim cantFa As Integer


            mINFONAVIT_ = mCONCEPTOS.Item("56")

            ' Captured amounts are taken in priority order Cap1, Cap2, Cap3. For example, Cap1 = 0
            ' and Cap2 = 250 give a Total of 250; if all three are zero, Total is 0.
            If mINFONAVIT_.Capturado Then   'SI FUE CAPTURADO

                If mINFONAVIT_.Cap1 <> 0 Then    'CAPTURA CAP1
                    mINFONAVIT_.Total = mINFONAVIT_.Cap1
                ElseIf mINFONAVIT_.Cap2 <> 0 Then    'CAPTURA CAP2
                    mINFONAVIT_.Total = mINFONAVIT_.Cap2
                ElseIf mINFONAVIT_.Cap3 <> 0 Then    'CAPTURA CAP3
                    mINFONAVIT_.Total = mINFONAVIT_.Cap3
                Else
                    mINFONAVIT_.Total = 0
                End If

            Else  'NO CAPTURADO


                ' A Tipo_mov_infonavit of 1 forces a zero discount whatever the credit type.
                If mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                    mINFONAVIT_.Total = 0
                Else
                    ' Only credit types 1 to 4 are computed. For any other type, Total keeps the
                    ' value it had on entry.
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then

                        ' Proportional mode starts from DiasCalculoInfonavit and subtracts every
                        ' absence and every incapacity recorded between the credit start date and
                        ' the period end.
                        If mTRABAJADOR.InfonavitProporcional Then
                            dblDias = mTRABAJADOR.DiasCalculoInfonavit
                            ' The filter matches the worker's absences of types F, O, P, R or S,
                            ' with dates formatted dd/MM/yyyy inside the filter string. For
                            ' example, 10 base days with 3 absences and 2 incapacities leave 5
                            ' days.
                            FiltroFa = "(cve146='" & mTRABAJADOR_.Clave.Trim & "') and (fha194>='" & Format(mTRABAJADOR_.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO_.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            rowsFa = gdtFALTAS.Select(FiltroFa)
                            cantFa = rowsFa.Length
                            FiltroIn = "(CLAVE_TRABAJADOR='" & mTRABAJADOR_.Clave.Trim & "') and (FECHA>='" & Format(mTRABAJADOR_.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO_.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            rowsIn = gdtINCAPACIDADES.Select(FiltroIn)
                            cantFa += rowsIn.Length
                            dblDias -= cantFa
                            ' More absences than base days would make the count negative (10 days
                            ' and 12 absences give -2), so the count is floored at zero.
                            If dblDias <= 0 Then
                                dblDias = 0
                            End If
                        Else
                            ' Non-proportional mode adds up the DVIG, DVAC, DPEND and SEPD totals
                            ' and subtracts DAUS. For example, 14 + 1 + 0 + 0 - 2 = 13 days.
                            dblDias = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
                            dblDias -= mCONCEPTOS.Item("DAUS").Total
                        End If
                        dblDiasDelMes = mTRABAJADOR.DiasTopeInfonavit

                        ' Types 1 and 4 charge a percentage of SueldoIntegrado per day counted.
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then


                            ' Credits granted on or before the fixed cutoff date look up their
                            ' percentage in a table, keyed by how many minimum wages the
                            ' integrated salary equals.
                            If CDate(mTRABAJADOR_.FechaOtorgamiento) <= CDate("30/1/1998") Then
                                Dim sm As Double = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR_, mPERIODO_)
                                Dim result As Double = mTRABAJADOR_.SueldoIntegrado / sm

                                ' For example, SueldoIntegrado 500 with a minimum wage of 100
                                ' gives a ratio of 5, which matches a row whose lower bound is
                                ' below 5 and whose upper bound is at least 5. A ratio equal to a
                                ' row's lower bound does not match that row here.
                                rowINFONAVIT = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & result & " AND Rango_superior >= " & result)
                                ' If no row matches, ValorCredito stays 0, and the Total computed
                                ' below is 0.
                                If rowINFONAVIT.Length > 0 Then
                                    ' A credit value of 20, 25 or 30 selects the matching column
                                    ' of the table. Any other value is used directly as the
                                    ' percentage.
                                    If mTRABAJADOR_.ValorCredito = 20 Then
                                        ValorCredito = rowINFONAVIT(0)("20%")
                                    ElseIf mTRABAJADOR_.ValorCredito = 25 Then
                                        ValorCredito = rowINFONAVIT(0)("25%")
                                    ElseIf mTRABAJADOR_.ValorCredito = 30 Then
                                        ValorCredito = rowINFONAVIT(0)("30%")
                                    Else
                                        ValorCredito = mTRABAJADOR.ValorCredito
                                    End If

                                End If

                            Else
                                ' Credits granted after the cutoff use the worker's ValorCredito
                                ' directly as the percentage.
                                ValorCredito = mTRABAJADOR.ValorCredito
                            End If

                            ' For example, a value of 25, SueldoIntegrado 400 and 7 days give 25 ×
                            ' 400 × 7 / 100 = 700.
                            mINFONAVIT_.Total = ValorCredito * (mTRABAJADOR.SueldoIntegrado * dblDias) / 100

                            SUELDO = mTRABAJADOR.SueldoIntegrado
                            BASE_SUELDO = ValorCredito / 100

                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' Type 2 divides ValorCredito by 30 to get a daily amount. For
                            ' example, 3000 / 30 × 15 days = 1500.
                            mINFONAVIT_.Total = (mTRABAJADOR.ValorCredito / 30) * dblDias
                            SUELDO = mTRABAJADOR.ValorCredito / 30


                        ElseIf mTRABAJADOR.TipoCredito = 3 Then

                            dblMP = MOD_GLOBAL.gPARAMS02.SalarioMinimoDf
                            ' Type 3 expresses ValorCredito in minimum wages. For example, a
                            ' minimum of 100, a value of 15 and 30 days give 100 × 15 / 30 × 30 =
                            ' 1500.
                            mINFONAVIT_.Total = dblMP * mTRABAJADOR.ValorCredito / 30 * dblDias
                            SUELDO = dblMP * mTRABAJADOR.ValorCredito / 30
                        End If
                    End If

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Adjustment variant of the Infonavit credit. It is gated by AplicaInfonavit rather than by
    ''' the credit type, and outside proportional mode it takes its days from the period category
    ''' instead of from the day-count concepts.
    ''' </summary>
    Public Function d_56_CreditoInfonavitAjuste(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Dim mINFONAVIT_ As CLS_CONCEPTO
        Dim dblDias As Double
        Dim SUELDO As Double
        Dim BASE_SUELDO As Double
        Dim dblMP As Double
        Dim rowINFONAVIT() As System.Data.DataRow
        Dim mPERIODO_ As CLS_PERIODO
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Dim dblDiasDelMes As Double
        Dim ValorCredito As Double = 0

        Try

            mPERIODO_ = mPERIODO
            mTRABAJADOR_ = mTRABAJADOR
            dblDiasDelMes = System.DateTime.DaysInMonth(mPERIODO_.FechaInicial.Year, mPERIODO_.FechaInicial.Month)
            Dim FiltroFa As String
            Dim FiltroIn As String
            Dim rowsFa() As DataRow
            Dim rowsIn() As DataRow
            Dim cantFa As Integer


            mINFONAVIT_ = mCONCEPTOS.Item("56")

            If mINFONAVIT_.Capturado Then   'SI FUE CAPTURADO

                If mINFONAVIT_.Cap1 <> 0 Then    'CAPTURA CAP1
                    mINFONAVIT_.Total = mINFONAVIT_.Cap1
                ElseIf mINFONAVIT_.Cap2 <> 0 Then    'CAPTURA CAP2
                    mINFONAVIT_.Total = mINFONAVIT_.Cap2
                ElseIf mINFONAVIT_.Cap3 <> 0 Then    'CAPTURA CAP3
                    mINFONAVIT_.Total = mINFONAVIT_.Cap3
                Else
                    mINFONAVIT_.Total = 0
                End If

            Else  'NO CAPTURADO


                If mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                    mINFONAVIT_.Total = 0
                Else

                    ' The credit type is not checked at this level, but the branches below set
                    ' Total only for types 1 to 4.
                    If mTRABAJADOR.AplicaInfonavit Then

                        If mTRABAJADOR.InfonavitProporcional Then
                            ' In proportional mode the days come from DiasCalculoInfonavit,
                            ' floored at zero by the check below.
                            dblDias = mTRABAJADOR.DiasCalculoInfonavit
                            FiltroFa = "(cve146='" & mTRABAJADOR_.Clave.Trim & "') and (fha194>='" & Format(mTRABAJADOR_.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO_.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            rowsFa = gdtFALTAS.Select(FiltroFa)
                            cantFa = 0
                            FiltroIn = "(CLAVE_TRABAJADOR='" & mTRABAJADOR_.Clave.Trim & "') and (FECHA>='" & Format(mTRABAJADOR_.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO_.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            rowsIn = gdtINCAPACIDADES.Select(FiltroIn)
                            cantFa = 0
                            dblDias -= cantFa
                            If dblDias <= 0 Then
                                dblDias = 0
                            End If
                        Else
                            ' The period category fixes the day count: 7 for SEMANAL, 15 for
                            ' QUINCENAL, and mPERIODO.Dias for any other category.
                            If mPERIODO_.Categoria = "SEMANAL" Then
                                dblDias = 7
                            ElseIf mPERIODO_.Categoria = "QUINCENAL" Then
                                dblDias = 15
                            Else
                                dblDias = mPERIODO_.Dias
                            End If

                        End If
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then


                            If CDate(mTRABAJADOR_.FechaOtorgamiento) <= CDate("30/1/1998") Then
                                Dim sm As Double = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR_, mPERIODO_)
                                Dim result As Double = mTRABAJADOR_.SueldoIntegrado / sm

                                ' Unlike d_56_CreditoInfonavit, the lower bound here is inclusive,
                                ' so a ratio exactly equal to a row's Rango_inferior matches that
                                ' row.
                                rowINFONAVIT = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior <= " & result & " AND Rango_superior >= " & result)
                                If rowINFONAVIT.Length > 0 Then
                                    If mTRABAJADOR_.ValorCredito = 20 Then
                                        ValorCredito = rowINFONAVIT(0)("20%")
                                    ElseIf mTRABAJADOR_.ValorCredito = 25 Then
                                        ValorCredito = rowINFONAVIT(0)("25%")
                                    ElseIf mTRABAJADOR_.ValorCredito = 30 Then
                                        ValorCredito = rowINFONAVIT(0)("30%")
                                    Else
                                        ValorCredito = mTRABAJADOR.ValorCredito
                                    End If

                                End If

                            Else
                                ValorCredito = mTRABAJADOR.ValorCredito
                            End If

                            ' Same formula as the non-adjustment method, but with the category
                            ' days. For example, a value of 25, SueldoIntegrado 400 and a
                            ' quincenal period give 25 × 400 × 15 / 100 = 1500.
                            mINFONAVIT_.Total = ValorCredito * (mTRABAJADOR.SueldoIntegrado * dblDias) / 100

                            SUELDO = mTRABAJADOR.SueldoIntegrado
                            BASE_SUELDO = ValorCredito / 100

                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            mINFONAVIT_.Total = (mTRABAJADOR.ValorCredito / 30) * dblDias
                            SUELDO = mTRABAJADOR.ValorCredito / 30


                        ElseIf mTRABAJADOR.TipoCredito = 3 Then

                            dblMP = MOD_GLOBAL.gPARAMS02.SalarioMinimoDf
                            mINFONAVIT_.Total = dblMP * mTRABAJADOR.ValorCredito / 30 * dblDias
                            SUELDO = dblMP * mTRABAJADOR.ValorCredito / 30
                        End If
                    End If
                End If

            End If


        Catch ex As Exception
            MessageBox.Show("d_56_CreditoInfonavitAjuste : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Ajuste Infonavit: takes the first nonzero of Cap1, Cap2, Cap3 without checking Capturado. If
    ''' all are zero, Total is left as it was.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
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
    ''' Infonavit pendiente: only a captured entry sets Total, to Cap1 even when Cap1 is zero.
    ''' Otherwise Total is untouched.
    ''' </summary>
    Public Function d_56B_INFONAVIT_PENDIENTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56B").Capturado Then
                    .Item("56B").Total = .Item("56B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56B_INFONAVIT_PENDIENTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 56C follows the same rule as 56B: a captured Cap1 is copied, and nothing happens
    ''' without a capture.
    ''' </summary>
    Public Function d_56C_CREDITO_INFONAVIT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56C").Capturado Then
                    .Item("56C").Total = .Item("56C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56C_CREDITO_INFONAVIT : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' FONACOT: the amount comes from the captures only; nothing is computed.
    ''' </summary>
    Public Function d_57_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A captured entry uses Cap1 even when it is zero, so Cap2 and Cap3 are consulted
                ' only for uncaptured entries whose Cap1 is zero.
                If .Item("57").Cap1 <> 0 Or .Item("57").Capturado Then
                    .Item("57").Total = .Item("57").Cap1
                ElseIf .Item("57").Cap2 <> 0 Then
                    .Item("57").Total = .Item("57").Cap2
                ElseIf .Item("57").Cap3 <> 0 Then
                    .Item("57").Total = .Item("57").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_57_FONACOT_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Cuota sindical: a capture wins (Cap1, or 0). Otherwise a flat amount from the global
    ''' parameters is charged to workers whose CategoriaFactor is S.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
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
                    ' If the worker is not in category S, or the configured amount is zero, Total
                    ' keeps its prior value.
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Cuota de inscripción sindical: a capture wins (Cap1, or 0). Otherwise the global
    ''' InscripcionSindical amount is charged when the worker's latest movement qualifies.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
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
                    ' Qualifies when the last movement is A, the worker type is SA or SB, and the
                    ' movement falls inside the period or DPEND is positive. Inside the last
                    ' parentheses, And binds tighter than Or. Only the ToUpper call is guarded by
                    ' the Nothing check; the And terms after it are still evaluated.
                    If mTRABAJADOR.UltimoMovimiento IsNot Nothing AndAlso mTRABAJADOR.UltimoMovimiento.ToUpper = "A" And _
                    (mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB") And _
                    (mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And _
                    mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Or _
                    .Item("DPEND").Total > 0) Then
                        .Item("58A").Total = gPARAMS02.InscripcionSindical
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Alimentos (comedor): a capture wins (Cap1, or 0). Otherwise, when the comedor discount is
    ''' enabled, workers earning above a threshold are charged 20% of the minimum wage per day.
    ''' </summary>
    Public Function d_59_ALIMENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    Dim salariominimodf As Double = gPARAMS02.SalarioMinimoDf
                    ' The threshold is 2.4 minimum wages. For example, a minimum of 100 gives 240,
                    ' so a SueldoDiario of 300 is charged and one of 240 is not.
                    Dim salariocomedor As Double = salariominimodf * 2 * 1.2
                    Dim ddesc As Integer
                    If mCONCEPTOS.Item("59").Capturado Then
                        If mCONCEPTOS.Item("59").Cap1 <> 0 Then
                            mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap1
                        Else
                            mCONCEPTOS.Item("59").Total = 0
                        End If
                    Else
                        If mTRABAJADOR.SueldoDiario > salariocomedor AndAlso gPARAMS02.DescuentoComedor Then
                            ' CInt rounds the day total to the nearest integer, with halves going
                            ' to the even number, so 14.5 days count as 14.
                            ddesc = CInt(mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DPEND").Total)
                            ' For example, a minimum of 100 and 15 days give 100 × 0.2 × 15 = 300.
                            ' Workers below the threshold keep their prior Total.
                            mCONCEPTOS.Item("59").Total = salariominimodf * 0.2 * ddesc
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_ALIMENTOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Seguro de vida: takes the first nonzero of Cap1, Cap2, Cap3 without checking Capturado. If
    ''' all are zero, Total is left unchanged.
    ''' </summary>
    Public Function d_60A_SEG_VIDA_CONFI_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Concept 60B uses the same first-nonzero capture rule, and leaves Total unchanged when all
    ''' three captures are zero.
    ''' </summary>
    Public Function d_60B_DEDUCCION_COMP_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    ''' <summary>
    ''' Anticipo de sueldo: the first nonzero capture becomes Total. Without a nonzero capture, the
    ''' prior value stays.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    ''' <summary>
    ''' Préstamo de fondo de ahorro: Total is Cap1 or zero, whether or not the entry is flagged as
    ''' captured. The mSALDOS argument is not read.
    ''' </summary>
    Public Function d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                        ByVal mPERIODO As CLS_PERIODO,
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
    ''' Caja de ahorro: a captured entry sets Total to Cap1, or to 0. An uncaptured entry keeps its
    ''' prior Total.
    ''' </summary>
    Public Function d_64A_CAJA_DE_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
    ''' Habitación: a capture wins (Cap1, or 0). Otherwise workers with a nonblank Referencia are
    ''' charged 20% of the minimum wage for each day of the period.
    ''' </summary>
    Public Function d_65_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO

                        If mCONCEPTOS.Item("65").Capturado Then   'SI FUE CAPTURADO

                            If mCONCEPTOS.Item("65").Cap1 <> 0 Then    'CAPTURA CAP1
                                mCONCEPTOS.Item("65").Total = mCONCEPTOS.Item("65").Cap1
                            Else
                                mCONCEPTOS.Item("65").Total = 0
                            End If

                        Else
                            Dim dblMP As Double = gPARAMS02.SalarioMinimoDf

                            ' A blank Referencia, including one made only of spaces, leaves Total
                            ' unchanged.
                            If mTRABAJADOR.Referencia.Trim <> "" Then
                                ' For example, a minimum of 100 and a 15-day period give 100 × 0.2
                                ' × 15 = 300.
                                mCONCEPTOS.Item("65").Total = dblMP * 0.2 * mPERIODO.Dias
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
    ''' Cuentas por cobrar a empleados: a captured entry sets Total to Cap1, or to 0. Otherwise
    ''' Total is untouched, and mSALDOS is not read.
    ''' </summary>
    Public Function d_65A_CxC_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
    ''' Gafetes: takes the first nonzero of Cap1, Cap2, Cap3, ignoring Capturado. If all are zero,
    ''' Total keeps its prior value.
    ''' </summary>
    Public Function d_65B_GAFETES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65B").Cap1 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap1
                ElseIf .Item("65B").Cap2 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap2
                ElseIf .Item("65B").Cap3 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try

    End Function

End Class
