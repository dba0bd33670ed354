' Computes payroll concept values for one worker and period. Each result is written into the Total
' of an entry in the shared concept collection, and day counts also go into its Cap1; nothing is
' returned. Every method first checks for a captured value: when the concept is Capturado, its
' Cap1 is copied to Total and nothing else runs. The two tax methods derive a proportional tax
' from CLS_IMPUESTOS calculations on a monthly salary, and they read totals of other concepts that
' must already be computed. The day-count methods count rows in global DataTables for the worker,
' inside a date window chosen from gPARAMS02 settings and the period.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_NOMINA_BASE
    Implements I_FORMULARIO

#Region "Calculo de Conceptos Capturados"

#Region "Conceptos Nuevos"
    ''' <summary>
    ''' Concept 84 only accepts a captured value: Total becomes Cap1 when Capturado is set, and
    ''' otherwise Total is left as it was. The function declares no return type and has no Return,
    ''' so callers get Nothing and must read the result from the concept.
    ''' </summary>
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84").Capturado Then
                    .Item("84").Total = .Item("84").Cap1
                End If
            End With
        Catch ex As Exception
            ' Each method catches its own exception and shows it in a message box prefixed with
            ' the method name, so one failing formula does not stop the others. Totals already
            ' assigned before the failure stay in place.
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture-only rule as concept 84, applied to key "85".
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Same capture-only rule applied to key "86". The three methods in this region differ only in
    ''' the key they read and write.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

#End Region
    ''' <summary>
    ''' Builds concept 51B from the totals of 08A, 31 (net of EX31) and 31A, and includes each one
    ''' only when its Reglamento is 86. Each amount is scaled to a monthly share and added to a
    ''' 30-day salary. The tax increase this causes, compared with the salary alone, gives a rate
    ''' that is applied back to the full amount. The source concepts must already hold their totals
    ''' when this runs.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' calculadoraCAL86 holds the baseline tax on the salary alone for all three comparisons.
        ' calculadora86SinSub is reused by each block and its result is overwritten, so its ISPT
        ' must be read right after its own call.
        Dim calculadoraCAL86 As New CLS_IMPUESTOS
        Dim calculadora86SinSub As New CLS_IMPUESTOS
        Dim calculadoraExenta As New CLS_IMPUESTOS
        Try
            Dim CPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            'FORMULA GENERAL PARA TODOS LOS CONCEPTOS
            ' Capturados, Variables y Fijos
            Dim DiasPeriodo As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            ' The monthly salary here is always 30 daily salaries; for example, SueldoDiario 100
            ' gives 3000.
            Dim SueldoMensual As Double = mTRABAJADOR.SueldoDiario * 30
            Dim Importes86 As Double
            Dim Importes86_Ex31 As Double
            Dim Importes86_Ex31A As Double
            Dim Base_Total_86 As Double
            Dim Base_Dias_86 As Double
            Dim Base_Dias_86_Ex31 As Double
            Dim Base_Dias_86_Ex31A As Double
            Dim Base_Total_86_Ex31 As Double
            Dim Base_Total_86_Ex31A As Double
            Dim Base_Total_86_PTU As Double
            Dim Base_Total_86_PTU_Dias As Double
            Dim DiasPTU As Double
            Dim TotalBase_Dias_86_PTU As Double
            Dim PorcentajeTOT86_PTU As Double
            Dim TotalBaseISR_86_PTU As Double
            Dim ISPTBase86 As Double
            Dim ISPTSueldo86 As Double
            Dim ISPTDif86 As Double
            Dim PorcentajeTot86 As Double
            Dim BaseCalculoTot86 As Double
            Dim Exenta31 As Double
            Dim Exenta31A As Double
            Dim Propia31 As Double
            Dim Propia31A As Double
            ' Both accumulators start at zero. TOT86 is assigned once, from the 08A block, while
            ' TOT86_Ex is summed over the 31 and 31A blocks.
            Dim TOT86_Ex As Double = 0
            Dim TOT86 As Double = 0
            Dim Base_Total_86_REG As Double

            ' The baseline tax is computed once, before the concept blocks, so every difference
            ' below subtracts the same value.
            calculadoraCAL86.CalculoReglamento113SinSubsEmp_(SueldoMensual)
            With CPTOS
                ' A captured 51B wins outright and skips all three blocks, including the clamp to
                ' zero at the end.
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    ' 08A
                    If .Item("08A").Reglamento = 86 Then
                        Importes86 = .Item("08A").Total
                        ' Worked example: an 08A Total of 3650 gives 3650 / 365 * 30.4 = 304 as
                        ' the monthly share. With SueldoMensual 3000 the base is 3304. If the tax
                        ' on 3304 exceeds the tax on 3000 by 30.4, the rate is 30.4 / 304 = 0.1,
                        ' so TOT86 = 3650 * 0.1 = 365.
                        Base_Dias_86 = Importes86 / 365 * 30.4
                        Base_Total_86 = SueldoMensual + Base_Dias_86
                        calculadora86SinSub.CalculoReglamento113SinSubsEmp_(Base_Total_86)
                        ISPTDif86 = calculadora86SinSub.ISPT - calculadoraCAL86.ISPT
                        ' A zero monthly share comes only from a zero amount, and dividing by it
                        ' would give no usable rate, so the guard sets the contribution to 0. Only
                        ' exactly zero is guarded.
                        If Base_Dias_86 <> 0 Then
                            ' The rate is the tax increase per unit of monthly share, and it is
                            ' multiplied by the full amount rather than by the share.
                            PorcentajeTOT86 = ISPTDif86 / Base_Dias_86
                            TOT86 = Importes86 * PorcentajeTOT86
                        Else
                            TOT86 = 0
                        End If
                    Else
                        TOT86 = 0
                    End If

                    ' 31
                    If .Item("31").Reglamento = 86 Then
                        ' Only the part of 31 not covered by EX31 is taxed here. If EX31 exceeds
                        ' 31 the amount is negative, and the final clamp on 51B keeps a negative
                        ' sum from reaching the total.
                        Importes86_Ex31 = .Item("31").Total - .Item("EX31").Total
                        Base_Dias_86_Ex31 = Importes86_Ex31 / 365 * 30.4
                        Base_Total_86_Ex31 = SueldoMensual + Base_Dias_86_Ex31
                        ' The same calculator is reused, so its ISPT now reflects this base and
                        ' replaces the value from the 08A block.
                        calculadora86SinSub.CalculoReglamento113SinSubsEmp_(Base_Total_86_Ex31)
                        ISPTDif86 = calculadora86SinSub.ISPT - calculadoraCAL86.ISPT
                        If Base_Dias_86_Ex31 <> 0 Then
                            PorcentajeTOT86 = ISPTDif86 / Base_Dias_86_Ex31
                            TOT86_Ex += Importes86_Ex31 * PorcentajeTOT86
                        Else
                            TOT86_Ex += 0
                        End If
                    Else
                        TOT86_Ex += 0
                    End If

                    ' 31A
                    If .Item("31A").Reglamento = 86 Then
                        ' Unlike 31, concept 31A is taken at its full Total, with no exempt part
                        ' subtracted.
                        Importes86_Ex31A = .Item("31A").Total
                        Base_Dias_86_Ex31A = Importes86_Ex31A / 365 * 30.4
                        Base_Total_86_Ex31A = SueldoMensual + Base_Dias_86_Ex31A
                        calculadora86SinSub.CalculoReglamento113SinSubsEmp_(Base_Total_86_Ex31A)
                        ISPTDif86 = calculadora86SinSub.ISPT - calculadoraCAL86.ISPT
                        If Base_Dias_86_Ex31A <> 0 Then
                            PorcentajeTOT86 = ISPTDif86 / Base_Dias_86_Ex31A
                            TOT86_Ex += Importes86_Ex31A * PorcentajeTOT86
                        Else
                            TOT86_Ex += 0
                        End If
                    Else
                        TOT86_Ex += 0
                    End If
                    ' The sum of the three contributions is clamped at zero, so 51B is never left
                    ' below 0 after a computed run.
                    .Item("51B").Total = TOT86_Ex + TOT86
                    If .Item("51B").Total < 0 Then .Item("51B").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Builds 51C by applying an average tax rate to PGR3's total. The rate is the ISPT that
    ''' CalculoReglamento113_ gives on the month's salary, divided by that salary. This method uses
    ''' the calculation without the SinSubsEmp_ suffix, unlike the 51B method.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        'FORMULA GENERAL PARA TODOS LOS CONCEPTOS
        ' Capturados, Variables y Fijos
        Dim DiasPeriodo As Integer
        Dim SueldoMensual As Double
        Dim PorcentajeISPT79 As Double = 0
        Dim Total79 As Double
        Dim Calculadora51C As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS.Item("51C")
                ' A captured 51C skips the calculation entirely, so PGR3 is not read in that case.
                If .Capturado Then
                    .Total = .Cap1
                Else
                    DiasPeriodo = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    ' The salary uses the real length of the month containing the period's start
                    ' date. For example, SueldoDiario 100 gives 3100 in a 31-day month and 2800 in
                    ' a 28-day February.
                    SueldoMensual = mTRABAJADOR.SueldoDiario * DiasPeriodo
                    Calculadora51C.CalculoReglamento113_(SueldoMensual)
                    ' Worked example: if ISPT on 3100 is 310, the rate is 0.1, and a PGR3 total of
                    ' 5000 gives 51C = 500. A zero SueldoDiario makes the divisor zero. Double
                    ' division does not throw, so the Try does not catch this, and Total receives
                    ' NaN or an infinity.
                    PorcentajeISPT79 = Calculadora51C.ISPT / SueldoMensual
                    ' PGR3 must already hold its total for this period, so this method has to run
                    ' after whatever computes PGR3.
                    Total79 = mCONCEPTOS.Item("PGR3").Total * PorcentajeISPT79
                    .Total = Total79
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' DAGU and DPTU only accept captured values. When a concept is not captured, nothing is
    ''' written and its Total stays as it was.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                   ByVal mPERIODO As CLS_PERIODO,
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DAGU").Capturado Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture-only rule as DAGU, applied to key "DPTU".
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DPTU").Capturado Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function

#Region "Conceptos XML RETARDOS_FALTAS"
    ''' <summary>
    ''' Counts unjustified-absence rows (tipo 'F') in gdtFALTAS for the worker and stores the count
    ''' in both Cap1 and Total of DIASF. Because Cap1 is written too, anything that later reads Cap1
    ''' sees the computed count, not only a captured one.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                               ByVal mPERIODO As CLS_PERIODO,
                                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Inside the three nested With blocks, a leading dot refers to mPERIODO, the innermost
            ' one. Worker and concept members are reached through their variables by name.
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Filtro As String
                        Dim FIni As DateTime
                        Dim FFin As DateTime
                        Dim lDias As Integer = 0
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            'Verifica si el concepto se pagara o no en base a su FechaBaja
                            If gPARAMS02.PagoVigencia = "NO" Then
                                ' TipoCorteAusentismo "A" makes the window the period's cut-off
                                ' dates; any other value uses the period's own start and end
                                ' dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FIni = .FechaCorteInicial
                                    FFin = .FechaCorteFinal
                                Else
                                    FIni = .FechaInicial
                                    FFin = .FechaFinal
                                End If
                                ' A last-movement date inside the window moves the start to that
                                ' date, so only records from it onward are counted. For example, a
                                ' window of 01/03 to 15/03 with FechaUltimoMov 10/03 counts 10/03
                                ' to 15/03. A date outside the window leaves it unchanged.
                                If mTRABAJADOR.FechaUltimoMov >= FIni And mTRABAJADOR.FechaUltimoMov <= FFin Then
                                    FIni = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' The worker key is trimmed and its single quotes are doubled so
                                ' it stays a valid string literal in the DataTable.Select
                                ' expression. Dates are written as day/month/year, and both bounds
                                ' are inclusive.
                                Filtro = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "')" _
                                 & " and (fha194>='" & Format(FIni, "dd/MM/yyyy") & "'" _
                                 & " and fha194<='" & Format(FFin, "dd/MM/yyyy") & "') and (tipo ='F')"
                                ' Each matching row counts as one day, so two rows with the same
                                ' date add two.
                                lDias = gdtFALTAS.Select(Filtro).Length
                                ' For ClaveTipoNomina "1" the count is capped at 6 (for example, 8
                                ' rows give 6); other payroll types keep the full count.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And lDias > 6 Then lDias = 6
                                mCONCEPTOS.Item("DIASF").Cap1 = lDias
                                mCONCEPTOS.Item("DIASF").Total = lDias
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rows of tipo 'PP' in gdtAUSENTISMOSc for DPXP. Unlike the other counts in this
    ''' region, it has no PagoVigencia check and no cap of 6, so whenever DPXP is not captured and
    ''' no exception occurs, both Cap1 and Total are written.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                             ByVal mPERIODO As CLS_PERIODO,
                                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Filtro As String
                        Dim FIni As DateTime
                        Dim FFin As DateTime
                        Dim lDias As Integer = 0
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            'Verifica si el concepto se pagara o no en base a su FechaBaja
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FIni = .FechaCorteInicial
                                FFin = .FechaCorteFinal
                            Else
                                FIni = .FechaInicial
                                FFin = .FechaFinal
                            End If
                            ' As in the other counts, a last-movement date inside the window
                            ' becomes the new start, so earlier rows in the period are excluded.
                            If mTRABAJADOR.FechaUltimoMov >= FIni And mTRABAJADOR.FechaUltimoMov <= FFin Then
                                FIni = mTRABAJADOR.FechaUltimoMov
                            End If
                            Filtro = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "')" _
                                 & " and (fha194>='" & Format(FIni, "dd/MM/yyyy") & "'" _
                                 & " and fha194<='" & Format(FFin, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            ' This table is filtered on the same cve146, fha194 and tipo columns
                            ' that the gdtFALTAS counts use.
                            lDias = gdtAUSENTISMOSc.Select(Filtro).Length()
                            mCONCEPTOS.Item("DPXP").Cap1 = lDias
                            mCONCEPTOS.Item("DPXP").Total = lDias
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rows in gdtINCAPACIDADES with tipo 'I' and clasificacion 'E' for DINCAP. The
    ''' incapacity methods choose between cut-off and period dates using TipoCorteIncapacidades
    ''' rather than TipoCorteAusentismo, so the two settings can give different windows for the same
    ''' period.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Filtro As String
                        Dim FIni As DateTime
                        Dim FFin As DateTime
                        Dim lDias As Integer = 0
                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            'Verifica si el concepto se pagaŕa o no en base a su FechaBaja
                            If gPARAMS02.PagoVigencia = "NO" Then
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    FIni = .FechaCorteInicial
                                    FFin = .FechaCorteFinal
                                Else
                                    FIni = .FechaInicial
                                    FFin = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= FIni And mTRABAJADOR.FechaUltimoMov <= FFin Then
                                    FIni = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' This table is filtered by CLAVE_TRABAJADOR and FECHA instead of
                                ' cve146 and fha194. The clasificacion term is the only thing that
                                ' separates the three incapacity concepts, which otherwise share
                                ' this filter.
                                Filtro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "')" _
                                     & " and (FECHA>='" & Format(FIni, "dd/MM/yyyy") & "'" _
                                     & " and FECHA<='" & Format(FFin, "dd/MM/yyyy") & "') and (tipo ='I')" _
                                     & " and (clasificacion = 'E')"
                                lDias = gdtINCAPACIDADES.Select(Filtro).Length
                                ' Same cap of 6 for ClaveTipoNomina "1" as the absence counts,
                                ' applied after counting.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And lDias > 6 Then lDias = 6
                                mCONCEPTOS.Item("DINCAP").Cap1 = lDias
                                mCONCEPTOS.Item("DINCAP").Total = lDias
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same incapacity count as DINCAP but with clasificacion 'M', stored in DIASM.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Filtro As String
                        Dim FIni As DateTime
                        Dim FFin As DateTime
                        Dim lDias As Integer = 0
                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else
                            'Verifica si el concepto se pagará o no en base a su FechaBaja
                            If gPARAMS02.PagoVigencia = "NO" Then
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    FIni = .FechaCorteInicial
                                    FFin = .FechaCorteFinal
                                Else
                                    FIni = .FechaInicial
                                    FFin = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= FIni And mTRABAJADOR.FechaUltimoMov <= FFin Then
                                    FIni = mTRABAJADOR.FechaUltimoMov
                                End If
                                Filtro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "')" _
                                     & " and (FECHA>='" & Format(FIni, "dd/MM/yyyy") & "'" _
                                     & " and FECHA<='" & Format(FFin, "dd/MM/yyyy") & "') and (tipo ='I')" _
                                     & " and (clasificacion = 'M')"
                                lDias = gdtINCAPACIDADES.Select(Filtro).Length
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And lDias > 6 Then lDias = 6
                                mCONCEPTOS.Item("DIASM").Cap1 = lDias
                                mCONCEPTOS.Item("DIASM").Total = lDias
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same incapacity count with clasificacion 'T', stored in DIAST. Since each row has a single
    ''' clasificacion value, a record adds to at most one of the three incapacity counts.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Filtro As String
                        Dim FIni As DateTime
                        Dim FFin As DateTime
                        Dim lDias As Integer = 0
                        If mCONCEPTOS.Item("DIAST").Capturado Then
                            mCONCEPTOS.Item("DIAST").Total = mCONCEPTOS.Item("DIAST").Cap1
                        Else
                            'Verifica si el concepto se pagara o no en base a su FechaBaja
                            If gPARAMS02.PagoVigencia = "NO" Then
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    FIni = .FechaCorteInicial
                                    FFin = .FechaCorteFinal
                                Else
                                    FIni = .FechaInicial
                                    FFin = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= FIni And mTRABAJADOR.FechaUltimoMov <= FFin Then
                                    FIni = mTRABAJADOR.FechaUltimoMov
                                End If
                                Filtro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "')" _
                                     & " and (FECHA>='" & Format(FIni, "dd/MM/yyyy") & "'" _
                                     & " and FECHA<='" & Format(FFin, "dd/MM/yyyy") & "') and (tipo ='I')" _
                                     & " and (clasificacion = 'T')"
                                lDias = gdtINCAPACIDADES.Select(Filtro).Length
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And lDias > 6 Then lDias = 6
                                mCONCEPTOS.Item("DIAST").Cap1 = lDias
                                mCONCEPTOS.Item("DIAST").Total = lDias
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts gdtFALTAS rows of tipo 'O' for DIASO, following the same window, start-date and cap
    ''' rules as DIASF.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                             ByVal mPERIODO As CLS_PERIODO,
                                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Filtro As String
                        Dim FIni As DateTime
                        Dim FFin As DateTime
                        Dim lDias As Integer = 0
                        If mCONCEPTOS.Item("DIASO").Capturado Then
                            mCONCEPTOS.Item("DIASO").Total = mCONCEPTOS.Item("DIASO").Cap1
                        Else
                            'Verifica si el concepto se pagara o no en base a su FechaBaja
                            If gPARAMS02.PagoVigencia = "NO" Then
                                ' This reads the absence setting TipoCorteAusentismo, like DIASF,
                                ' not the incapacity setting.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FIni = .FechaCorteInicial
                                    FFin = .FechaCorteFinal
                                Else
                                    FIni = .FechaInicial
                                    FFin = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= FIni And mTRABAJADOR.FechaUltimoMov <= FFin Then
                                    FIni = mTRABAJADOR.FechaUltimoMov
                                End If
                                Filtro = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "')" _
                                 & " and (fha194>='" & Format(FIni, "dd/MM/yyyy") & "'" _
                                 & " and fha194<='" & Format(FFin, "dd/MM/yyyy") & "') and (tipo ='O')"
                                lDias = gdtFALTAS.Select(Filtro).Length
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And lDias > 6 Then lDias = 6
                                mCONCEPTOS.Item("DIASO").Cap1 = lDias
                                mCONCEPTOS.Item("DIASO").Total = lDias
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts gdtFALTAS rows of tipo 'P' for DIASP. The filter uses equality, so 'P' does not match
    ''' the 'PP' rows counted for DPXP, which come from another table in any case.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                            ByVal mPERIODO As CLS_PERIODO,
                                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Filtro As String
                        Dim FIni As DateTime
                        Dim FFin As DateTime
                        Dim lDias As Integer = 0
                        If mCONCEPTOS.Item("DIASP").Capturado Then
                            mCONCEPTOS.Item("DIASP").Total = mCONCEPTOS.Item("DIASP").Cap1
                        Else
                            'Verifica si el concepto se pagara o no en base a su FechaBaja
                            If gPARAMS02.PagoVigencia = "NO" Then
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FIni = .FechaCorteInicial
                                    FFin = .FechaCorteFinal
                                Else
                                    FIni = .FechaInicial
                                    FFin = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= FIni And mTRABAJADOR.FechaUltimoMov <= FFin Then
                                    FIni = mTRABAJADOR.FechaUltimoMov
                                End If
                                Filtro = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "')" _
                                 & " and (fha194>='" & Format(FIni, "dd/MM/yyyy") & "'" _
                                 & " and fha194<='" & Format(FFin, "dd/MM/yyyy") & "') and (tipo ='P')"
                                lDias = gdtFALTAS.Select(Filtro).Length
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And lDias > 6 Then lDias = 6
                                mCONCEPTOS.Item("DIASP").Cap1 = lDias
                                mCONCEPTOS.Item("DIASP").Total = lDias
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts gdtFALTAS rows of tipo 'R' for DIASR. Each matching row adds one to the count, like
    ''' the other codes.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Filtro As String
                        Dim FIni As DateTime
                        Dim FFin As DateTime
                        Dim lDias As Integer = 0
                        If mCONCEPTOS.Item("DIASR").Capturado Then
                            mCONCEPTOS.Item("DIASR").Total = mCONCEPTOS.Item("DIASR").Cap1
                        Else
                            'Verifica si el concepto se pagara o no en base a su FechaBaja
                            If gPARAMS02.PagoVigencia = "NO" Then
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FIni = .FechaCorteInicial
                                    FFin = .FechaCorteFinal
                                Else
                                    FIni = .FechaInicial
                                    FFin = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= FIni And mTRABAJADOR.FechaUltimoMov <= FFin Then
                                    FIni = mTRABAJADOR.FechaUltimoMov
                                End If
                                Filtro = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "')" _
                                 & " and (fha194>='" & Format(FIni, "dd/MM/yyyy") & "'" _
                                 & " and fha194<='" & Format(FFin, "dd/MM/yyyy") & "') and (tipo ='R')"
                                lDias = gdtFALTAS.Select(Filtro).Length()
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And lDias > 6 Then lDias = 6
                                mCONCEPTOS.Item("DIASR").Cap1 = lDias
                                mCONCEPTOS.Item("DIASR").Total = lDias
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts gdtFALTAS rows of tipo 'S' for DIASS. The table holds rows for several tipo codes (F,
    ''' O, P, R and S here), and each method counts only its own code, so one row adds to at most
    ''' one of these concepts.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                       ByVal mPERIODO As CLS_PERIODO,
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Filtro As String
                        Dim FIni As DateTime
                        Dim FFin As DateTime
                        Dim lDias As Integer = 0
                        If mCONCEPTOS.Item("DIASS").Capturado Then
                            mCONCEPTOS.Item("DIASS").Total = mCONCEPTOS.Item("DIASS").Cap1
                        Else
                            'Verifica si el concepto se pagara o no en base a su FechaBaja
                            If gPARAMS02.PagoVigencia = "NO" Then
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FIni = .FechaCorteInicial
                                    FFin = .FechaCorteFinal
                                Else
                                    FIni = .FechaInicial
                                    FFin = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= FIni And mTRABAJADOR.FechaUltimoMov <= FFin Then
                                    FIni = mTRABAJADOR.FechaUltimoMov
                                End If
                                Filtro = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "')" _
                                 & " and (fha194>='" & Format(FIni, "dd/MM/yyyy") & "'" _
                                 & " and fha194<='" & Format(FFin, "dd/MM/yyyy") & "') and (tipo ='S')"
                                lDias = gdtFALTAS.Select(Filtro).Length
                                ' As elsewhere, the cap depends only on ClaveTipoNomina, not on
                                ' the length of the window.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And lDias > 6 Then lDias = 6
                                mCONCEPTOS.Item("DIASS").Cap1 = lDias
                                mCONCEPTOS.Item("DIASS").Total = lDias
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido : " & ex.Message)
        End Try
    End Function

#End Region

#End Region

End Class
