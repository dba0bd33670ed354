' Fills payroll concept totals for one worker and period by writing into the shared concepts
' collection passed to every method. Almost every method first checks Capturado and, when it is
' set, copies Cap1 into Total instead of computing anything. The two PTU methods use the tax table
' class to turn other concepts' amounts into a taxable share. The day methods count rows for the
' worker in the global DataTables within a date window chosen by gPARAMS02, and write the count to
' both Cap1 and Total. c_DAUS adds up five of those day concepts, so it must run after them.
' Exceptions are caught and shown in a message box and are not rethrown.
Imports LORVAVEX.CONSTANTES

Partial Public Class CLS_PELRIRIO
    Implements I_FORMULARIO

#Region "BONOS"
    'Obtener el importe del bono
    '*************************************
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Acts only when concept 84 was captured; otherwise Total is left with whatever value it
        ' already held, not reset to zero. The worker and period arguments are not read. The
        ' function declares no return type and has no Return, so the caller always gets Nothing.
        Try
            With mCONCEPTOS
                If .Item("84").Capturado Then
                    .Item("84").Total = .Item("84").Cap1
                End If
            End With
        Catch ex As Exception : MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same captured-only pattern as concept 84, applied to concept 85: Cap1 becomes Total, and
    ''' nothing is computed when the concept is not captured.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("85").Capturado Then
                    .Item("85").Total = .Item("85").Cap1
                End If
            End With
        Catch ex As Exception : MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same captured-only pattern, applied to concept 86.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("86").Capturado Then
                    .Item("86").Total = .Item("86").Cap1
                End If
            End With
        Catch ex As Exception : MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds the amount of concept 51B from concepts 08A, 31 and 31A, each used only when its
    ''' Reglamento is 86. For each one, the annual amount is turned into a monthly average (amount /
    ''' 365 * 30.4) and added to a fixed 30-day base. The extra tax that this produces, divided by
    ''' that average, gives a rate, and the rate is applied to the whole amount. Example:
    ''' SueldoDiario 500 gives a base of 15000, and a 3650 total gives 304. If the tax on 15304 is
    ''' 60.8 higher than the tax on 15000, the rate is 0.2 and the result is 730.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' TabNormal keeps the baseline tax on the plain monthly base. TabReducida is reused for
        ' each concept, and its ISPT is read right after every recalculation, so each difference
        ' belongs to the concept just projected.
        Dim TabNormal As New CLS_IMPUESTOS, TabReducida As New CLS_IMPUESTOS
        Dim TabProbablemnte As New CLS_IMPUESTOS

        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            ' The base always uses 30 days, whatever the length of the month.
            ' d_51xx_REGLAMENTO_79_ uses the real number of days in the month instead.
            Dim SBC As Double = mTRABAJADOR.SueldoDiario * 30
            Dim SumaGravada As Double = 0, FactorGravado As Double = 0
            Dim sbDeduccionAnual As Double, ProyeccionAnual As Double, DifReducirAnual As Double
            Dim PromDiario As Double, FactorReducir As Double

            ' The baseline is computed once, and every concept's tax increase below is measured
            ' against it.
            TabNormal.CalculoReglamento113SinSubsEmp_(SBC)

            ' A captured 51B wins over everything: Cap1 is copied and the function leaves before
            ' any of the three concepts is read.
            If conceptos.Item("51B").Capturado Then
                conceptos.Item("51B").Total = conceptos.Item("51B").Cap1
                Exit Function
            End If

            ' The 08A result goes to FactorGravado by assignment, while the 31 and 31A results are
            ' added into SumaGravada. The two parts are only combined at the end.
            If conceptos.Item("08A").Reglamento = 86 Then
                sbDeduccionAnual = conceptos.Item("08A").Total
                PromDiario = sbDeduccionAnual / 365 * 30.4
                ProyeccionAnual = SBC + PromDiario
                TabReducida.CalculoReglamento113SinSubsEmp_(ProyeccionAnual)
                DifReducirAnual = TabReducida.ISPT - TabNormal.ISPT
                ' PromDiario is zero only when the concept amount is zero, so this guard avoids
                ' dividing by zero, and that concept contributes nothing.
                If PromDiario <> 0 Then
                    FactorReducir = DifReducirAnual / PromDiario
                    FactorGravado = sbDeduccionAnual * FactorReducir
                Else
                    FactorGravado = 0
                End If
            Else
                FactorGravado = 0
            End If

            If conceptos.Item("31").Reglamento = 86 Then
                ' For concept 31, the EX31 total is subtracted first, so only the remainder is
                ' projected and charged. If EX31 is larger than 31, the amount is negative and its
                ' contribution comes out negative.
                sbDeduccionAnual = conceptos.Item("31").Total - conceptos.Item("EX31").Total
                PromDiario = sbDeduccionAnual / 365 * 30.4
                ProyeccionAnual = SBC + PromDiario
                TabReducida.CalculoReglamento113SinSubsEmp_(ProyeccionAnual)
                DifReducirAnual = TabReducida.ISPT - TabNormal.ISPT
                If PromDiario <> 0 Then
                    FactorReducir = DifReducirAnual / PromDiario
                    ' A negative amount lowers the projection, so both the tax difference and the
                    ' average are negative. The rate is then positive and the product is negative,
                    ' which reduces the sum.
                    SumaGravada = SumaGravada + (sbDeduccionAnual * FactorReducir)
                Else
                    SumaGravada = SumaGravada + 0
                End If
            Else
                SumaGravada = SumaGravada + 0
            End If

            If conceptos.Item("31A").Reglamento = 86 Then
                ' Concept 31A is used at its full Total, with nothing subtracted.
                sbDeduccionAnual = conceptos.Item("31A").Total
                PromDiario = sbDeduccionAnual / 365 * 30.4
                ProyeccionAnual = SBC + PromDiario
                TabReducida.CalculoReglamento113SinSubsEmp_(ProyeccionAnual)
                DifReducirAnual = TabReducida.ISPT - TabNormal.ISPT
                If PromDiario <> 0 Then
                    FactorReducir = DifReducirAnual / PromDiario
                    SumaGravada = SumaGravada + (sbDeduccionAnual * FactorReducir)
                Else
                    SumaGravada = SumaGravada + 0
                End If
            Else
                SumaGravada = SumaGravada + 0
            End If

            ' 51B is the sum of the three contributions. Negative contributions, such as from
            ' concept 31 when EX31 exceeds it, can push the sum below zero, and the next line
            ' clamps it to 0.
            conceptos.Item("51B").Total = SumaGravada + FactorGravado
            If conceptos.Item("51B").Total < 0 Then conceptos.Item("51B").Total = 0

        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills concept 51C. A captured value is copied; otherwise the PGR3 total is charged at the
    ''' same average tax rate that the worker's monthly base pays. Example: SueldoDiario 400 in a
    ''' 31-day month gives a base of 12400. A tax of 1240 on that base gives a rate of 0.10, so a
    ''' PGR3 total of 5000 yields 500.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim TablaNormal As New CLS_IMPUESTOS

        Try
            Dim ocon_PTU_75_Gravado As CLS_CONCEPTO = mCONCEPTOS.Item("51C")
            If ocon_PTU_75_Gravado.Capturado Then
                ocon_PTU_75_Gravado.Total = ocon_PTU_75_Gravado.Cap1
                Exit Function
            End If

            Dim DiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            ' The month length comes from the period's start date, so the same daily wage gives a
            ' base of 28, 29, 30 or 31 days depending on the month.
            Dim SBC As Double = mTRABAJADOR.SueldoDiario * DiasMes

            ' This calculation uses CalculoReglamento113_, not the SinSubsEmp_ variant used for
            ' 51B.
            TablaNormal.CalculoReglamento113_(SBC)

            ' The rate is the tax divided by the base it was computed on, so it is an average rate
            ' over the whole base, not a marginal one.
            Dim Porcentaje_As_Double As Double = TablaNormal.ISPT / SBC
            Dim FiniquitoCalculado As Double = mCONCEPTOS.Item("PGR3").Total * Porcentaje_As_Double
            ocon_PTU_75_Gravado.Total = FiniquitoCalculado

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function
#End Region


    'Dias de Faltas i
    '*************************************
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts unjustified-absence days (rows of tipo F in gdtFALTAS) for the worker and stores
        ' the count in concept DIASF. A captured value is copied regardless of parameters. When
        ' the concept is not captured and PagoVigencia is anything other than "NO", neither Cap1
        ' nor Total is touched.
        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim Resultado As Integer = 0
            With conceptos
                If .Item("DIASF").Capturado Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1

                ElseIf gPARAMS02.PagoVigencia = "NO" Then
                    Dim Condicion As String

                    Dim FechaInicial, FechaFinal As Date
                    ' With TipoCorteAusentismo "A", the window comes from the period's cut dates;
                    ' any other value uses the period's own start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = oPeriodo.FechaCorteInicial
                        FechaFinal = oPeriodo.FechaCorteFinal
                    Else
                        FechaInicial = oPeriodo.FechaInicial
                        FechaFinal = oPeriodo.FechaFinal
                    End If

                    ' If the worker's last movement falls inside the window, counting starts from
                    ' that date, so earlier rows are ignored. Example: for a window from day 1 to
                    ' day 15 and a last movement on day 10, only days 10 to 15 count.
                    If oTrabajador.FechaUltimoMov >= FechaInicial And oTrabajador.FechaUltimoMov <= FechaFinal Then
                        FechaInicial = oTrabajador.FechaUltimoMov
                    End If


                    ' The filter matches the worker key, a date range written as dd/MM/yyyy text,
                    ' and the row type. Each matching row adds one day, so two rows with the same
                    ' date count as two.
                    Condicion = "(cve146='" & oTrabajador.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='F')"
                    Resultado = gdtFALTAS.Select(Condicion).Length

                    ' For pay type "1", the count is capped at 6; for example, 8 matching rows
                    ' give 6. Other pay types have no cap.
                    If oTrabajador.ClaveTipoNomina.Trim = "1" And Resultado > 6 Then
                        Resultado = 6
                    End If

                    ' Cap1 is written along with Total because c_DAUS_DiasDeAusentismos adds up
                    ' the Cap1 values as well as the Total values.
                    .Item("DIASF").Cap1 = Resultado
                    .Item("DIASF").Total = Resultado

                End If
            End With
        Catch ex As Exception : MessageBox.Show("c_DIASF_DiasFaltaInjustificada : " & ex.Message)
        End Try
    End Function

    'Dias de Permiso de Paternidad PP
    '*************************************
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts paternity-leave days (tipo PP) from gdtAUSENTISMOSc instead of gdtFALTAS. Unlike
        ' the other counters, it does not check PagoVigencia and applies no cap of 6. Its result
        ' is not part of the c_DAUS sum.
        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim Resultado As Integer = 0

            With conceptos
                If .Item("DPXP").Capturado Then
                    .Item("DPXP").Total = .Item("DPXP").Cap1
                Else
                    Dim Condicion As String
                    Dim FechaInicial, FechaFinal As Date
                    ' Uses the same window and last-movement rule as the absence counters.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = oPeriodo.FechaCorteInicial
                        FechaFinal = oPeriodo.FechaCorteFinal
                    Else
                        FechaInicial = oPeriodo.FechaInicial
                        FechaFinal = oPeriodo.FechaFinal
                    End If

                    If oTrabajador.FechaUltimoMov >= FechaInicial And oTrabajador.FechaUltimoMov <= FechaFinal Then
                        FechaInicial = oTrabajador.FechaUltimoMov
                    End If

                    ' The filter uses the same column names as gdtFALTAS, and the type PP.
                    Condicion = "(cve146='" & oTrabajador.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"
                    Resultado = gdtAUSENTISMOSc.Select(Condicion).Length

                    .Item("DPXP").Cap1 = Resultado
                    .Item("DPXP").Total = Resultado
                End If
            End With
        Catch ex As Exception : MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    'Dias de Incapacidad Enfermedad o Maternidad
    '*************************************
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim Resultado As Integer = 0


            With conceptos
                If .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1

                ElseIf gPARAMS02.PagoVigencia = "NO" Then
                    Dim Condicion As String

                    Dim FechaInicial, FechaFinal As Date
                    ' Incapacity counters take their window from TipoCorteIncapacidades, not
                    ' TipoCorteAusentismo, so the two groups can use different date ranges in the
                    ' same period.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        FechaInicial = oPeriodo.FechaCorteInicial
                        FechaFinal = oPeriodo.FechaCorteFinal
                    Else
                        FechaInicial = oPeriodo.FechaInicial
                        FechaFinal = oPeriodo.FechaFinal
                    End If

                    If oTrabajador.FechaUltimoMov >= FechaInicial And oTrabajador.FechaUltimoMov <= FechaFinal Then
                        FechaInicial = oTrabajador.FechaUltimoMov
                    End If

                    Condicion = "(CLAVE_TRABAJADOR='" & oTrabajador.Clave.Trim & "') and (FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                    Resultado = gdtINCAPACIDADES.Select(Condicion).Length

                    ' The cap of 6 for pay type "1" applies here as it does to absences.
                    If oTrabajador.ClaveTipoNomina.Trim = "1" And Resultado > 6 Then
                        Resultado = 6
                    End If

                    .Item("DINCAP").Cap1 = Resultado
                    .Item("DINCAP").Total = Resultado

                End If
            End With
        Catch ex As Exception : MessageBox.Show("c_DINCAP_DiasIncapacidadEG : " & ex.Message)
        End Try
    End Function

    'Dias de Incapacidad Maternidad
    '*************************************
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same procedure as DINCAP, but for rows with clasificacion M, stored in concept DIASM.
        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim Resultado As Integer = 0


            With conceptos
                If .Item("DIASM").Capturado Then
                    .Item("DIASM").Total = .Item("DIASM").Cap1

                ElseIf gPARAMS02.PagoVigencia = "NO" Then
                    Dim Condicion As String

                    Dim FechaInicial, FechaFinal As Date
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        FechaInicial = oPeriodo.FechaCorteInicial
                        FechaFinal = oPeriodo.FechaCorteFinal
                    Else
                        FechaInicial = oPeriodo.FechaInicial
                        FechaFinal = oPeriodo.FechaFinal
                    End If

                    If oTrabajador.FechaUltimoMov >= FechaInicial And oTrabajador.FechaUltimoMov <= FechaFinal Then
                        FechaInicial = oTrabajador.FechaUltimoMov
                    End If

                    ' Only the clasificacion value differs from the DINCAP filter.
                    Condicion = "(CLAVE_TRABAJADOR='" & oTrabajador.Clave.Trim & "') and (FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                    Resultado = gdtINCAPACIDADES.Select(Condicion).Length

                    If oTrabajador.ClaveTipoNomina.Trim = "1" And Resultado > 6 Then
                        Resultado = 6
                    End If

                    .Item("DIASM").Cap1 = Resultado
                    .Item("DIASM").Total = Resultado
                End If
            End With
        Catch ex As Exception : MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

    'Dias de Incapacidad Riesgos De Trabajo
    '*************************************
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same procedure as DINCAP, but for rows with clasificacion T, stored in concept DIAST.
        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim Resultado As Integer = 0


            With conceptos
                If .Item("DIAST").Capturado Then
                    .Item("DIAST").Total = .Item("DIAST").Cap1

                ElseIf gPARAMS02.PagoVigencia = "NO" Then
                    Dim Condicion As String

                    Dim FechaInicial, FechaFinal As Date
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        FechaInicial = oPeriodo.FechaCorteInicial
                        FechaFinal = oPeriodo.FechaCorteFinal
                    Else
                        FechaInicial = oPeriodo.FechaInicial
                        FechaFinal = oPeriodo.FechaFinal
                    End If

                    If oTrabajador.FechaUltimoMov >= FechaInicial And oTrabajador.FechaUltimoMov <= FechaFinal Then
                        FechaInicial = oTrabajador.FechaUltimoMov
                    End If

                    ' Only the clasificacion value differs from the DINCAP and DIASM filters.
                    Condicion = "(CLAVE_TRABAJADOR='" & oTrabajador.Clave.Trim & "') and (FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                    Resultado = gdtINCAPACIDADES.Select(Condicion).Length

                    If oTrabajador.ClaveTipoNomina.Trim = "1" And Resultado > 6 Then
                        Resultado = 6
                    End If

                    .Item("DIAST").Cap1 = Resultado
                    .Item("DIAST").Total = Resultado
                End If
            End With
        Catch ex As Exception : MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    'Dias de Permiso Solidario
    '*************************************
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts rows of tipo O in gdtFALTAS into DIASO, following the same rules as DIASF:
        ' captured copy, PagoVigencia "NO" gate, date window and cap of 6.
        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim Resultado As Integer = 0

            With conceptos
                If .Item("DIASO").Capturado Then
                    .Item("DIASO").Total = .Item("DIASO").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then
                    Dim Condicion As String
                    Dim FechaInicial, FechaFinal As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = oPeriodo.FechaCorteInicial
                        FechaFinal = oPeriodo.FechaCorteFinal
                    Else
                        FechaInicial = oPeriodo.FechaInicial
                        FechaFinal = oPeriodo.FechaFinal
                    End If

                    If oTrabajador.FechaUltimoMov >= FechaInicial And oTrabajador.FechaUltimoMov <= FechaFinal Then
                        FechaInicial = oTrabajador.FechaUltimoMov
                    End If

                    ' Only the tipo value separates this count from the other gdtFALTAS counters.
                    ' A row is counted by whichever counter matches its tipo.
                    Condicion = "(cve146='" & oTrabajador.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='O')"
                    Resultado = gdtFALTAS.Select(Condicion).Length

                    If oTrabajador.ClaveTipoNomina.Trim = "1" And Resultado > 6 Then
                        Resultado = 6
                    End If

                    .Item("DIASO").Cap1 = Resultado
                    .Item("DIASO").Total = Resultado
                End If
            End With
        Catch ex As Exception : MessageBox.Show("c_DIASO_DiasPermisoSolidario : " & ex.Message)
        End Try
    End Function

    'Dias de Permiso Personal
    '*************************************
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts rows of tipo P in gdtFALTAS into DIASP, with the same gating, window and cap as
        ' DIASF.
        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim Resultado As Integer = 0

            With conceptos
                If .Item("DIASP").Capturado Then
                    .Item("DIASP").Total = .Item("DIASP").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then
                    Dim Condicion As String
                    Dim FechaInicial, FechaFinal As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = oPeriodo.FechaCorteInicial
                        FechaFinal = oPeriodo.FechaCorteFinal
                    Else
                        FechaInicial = oPeriodo.FechaInicial
                        FechaFinal = oPeriodo.FechaFinal
                    End If

                    If oTrabajador.FechaUltimoMov >= FechaInicial And oTrabajador.FechaUltimoMov <= FechaFinal Then
                        FechaInicial = oTrabajador.FechaUltimoMov
                    End If

                    Condicion = "(cve146='" & oTrabajador.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='P')"
                    Resultado = gdtFALTAS.Select(Condicion).Length

                    If oTrabajador.ClaveTipoNomina.Trim = "1" And Resultado > 6 Then
                        Resultado = 6
                    End If

                    .Item("DIASP").Cap1 = Resultado
                    .Item("DIASP").Total = Resultado
                End If
            End With
        Catch ex As Exception : MessageBox.Show("c_DIASP_DiasPermisoSinSueldo : " & ex.Message)
        End Try
    End Function

    'Dias de Retardo
    '*************************************
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts rows of tipo R in gdtFALTAS into DIASR. Each row counts as one day, and the cap
        ' of 6 applies for pay type "1".
        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim Resultado As Integer = 0

            With conceptos
                If .Item("DIASR").Capturado Then
                    .Item("DIASR").Total = .Item("DIASR").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then
                    Dim Condicion As String
                    Dim FechaInicial, FechaFinal As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = oPeriodo.FechaCorteInicial
                        FechaFinal = oPeriodo.FechaCorteFinal
                    Else
                        FechaInicial = oPeriodo.FechaInicial
                        FechaFinal = oPeriodo.FechaFinal
                    End If

                    If oTrabajador.FechaUltimoMov >= FechaInicial And oTrabajador.FechaUltimoMov <= FechaFinal Then
                        FechaInicial = oTrabajador.FechaUltimoMov
                    End If

                    Condicion = "(cve146='" & oTrabajador.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='R')"
                    Resultado = gdtFALTAS.Select(Condicion).Length

                    If oTrabajador.ClaveTipoNomina.Trim = "1" And Resultado > 6 Then
                        Resultado = 6
                    End If

                    .Item("DIASR").Cap1 = Resultado
                    .Item("DIASR").Total = Resultado
                End If
            End With
        Catch ex As Exception : MessageBox.Show("c_DIASR_DiasRetardo : " & ex.Message)
        End Try
    End Function

    'Dias de Superdidos por Confidencial
    '*************************************
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts rows of tipo S in gdtFALTAS into DIASS, with the same rules as the other
        ' gdtFALTAS counters.
        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim Resultado As Integer = 0

            With conceptos
                If .Item("DIASS").Capturado Then
                    .Item("DIASS").Total = .Item("DIASS").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then
                    Dim Condicion As String
                    Dim FechaInicial, FechaFinal As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = oPeriodo.FechaCorteInicial
                        FechaFinal = oPeriodo.FechaCorteFinal
                    Else
                        FechaInicial = oPeriodo.FechaInicial
                        FechaFinal = oPeriodo.FechaFinal
                    End If

                    If oTrabajador.FechaUltimoMov >= FechaInicial And oTrabajador.FechaUltimoMov <= FechaFinal Then
                        FechaInicial = oTrabajador.FechaUltimoMov
                    End If

                    Condicion = "(cve146='" & oTrabajador.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='S')"
                    Resultado = gdtFALTAS.Select(Condicion).Length

                    If oTrabajador.ClaveTipoNomina.Trim = "1" And Resultado > 6 Then
                        Resultado = 6
                    End If

                    .Item("DIASS").Cap1 = Resultado
                    .Item("DIASS").Total = Resultado
                End If
            End With

        Catch ex As Exception : MessageBox.Show("c_DIASS_DiasSuspendido : " & ex.Message)
        End Try
    End Function

    'Dias de Ausentismos
    '*************************************
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Adds up the five gdtFALTAS day concepts into DAUS. It reads their stored values and does
        ' not count rows itself, so it gives current results only after those five methods have
        ' run for the same worker. When PagoVigencia is not "NO", DAUS is left as it was.
        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim FechaInicial, FechaFinal As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = oPeriodo.FechaCorteInicial
                    FechaFinal = oPeriodo.FechaCorteFinal
                Else
                    FechaInicial = oPeriodo.FechaInicial
                    FechaFinal = oPeriodo.FechaFinal
                End If

                If oTrabajador.FechaUltimoMov >= FechaInicial And oTrabajador.FechaUltimoMov <= FechaFinal Then
                    FechaInicial = oTrabajador.FechaUltimoMov
                End If

                ' The cap of 6 applies to each type separately, so the sum can go above 6.
                ' Example: DIASF 6 and DIASP 1 give 7. Captured values are added as stored.
                conceptos.Item("DAUS").Cap1 = conceptos.Item("DIASF").Cap1 + conceptos.Item("DIASO").Cap1 + _
                                              conceptos.Item("DIASP").Cap1 + conceptos.Item("DIASR").Cap1 + conceptos.Item("DIASS").Cap1

                ' Total is summed separately from Cap1, so DAUS carries both the stored day counts
                ' and the totals of its parts.
                conceptos.Item("DAUS").Total = conceptos.Item("DIASF").Total + conceptos.Item("DIASO").Total + _
                                               conceptos.Item("DIASP").Total + conceptos.Item("DIASR").Total + conceptos.Item("DIASS").Total
            End If
        Catch ex As Exception : MessageBox.Show("c_DAUS_DiasDeAusentismos : " & ex.Message)
        End Try
    End Function

End Class
