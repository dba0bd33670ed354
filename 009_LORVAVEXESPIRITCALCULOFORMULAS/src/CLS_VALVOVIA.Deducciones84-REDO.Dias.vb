' Fills payroll concepts for one worker and period: each method reads and writes entries of the
' concept collection by code and returns Nothing. Codes 84, 85, 86 and 90 copy Cap1 into Total, 99
' loads an overdraft amount, and REDO rounds cash pay. The day methods count matching rows in the
' shared tables gdtFALTAS, gdtAUSENTISMOSc and gdtINCAPACIDADES, under settings in gPARAMS02. Each
' code ending in R has a twin method that uses the same inputs but writes the R entry. REDO reads
' TOTA, so it must run after that total is set. Errors are shown in a message box and swallowed.
Partial Public Class CLS_VALVOVIA
    Implements I_FORMULARIO


    '-----------------------------------------: Actualización: Noviembre/2023
    '-- DUPLICADO DE GAFETE		 LIQ_CONCEPTO > "84"
    '-- DUPLICADO DE GAFETE excedente		LIQ_CONCEPTO > "84R"
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Copies the amount entered for concept 84 into its Total only when the entry is marked as
        ' captured. When it is not, Total is left exactly as it was, so any earlier value stays in
        ' place. The worker and period arguments are not read here; they keep the one signature
        ' shared by every concept method.
        Try
            With mCONCEPTOS
                If .Item("84").Capturado Then .Item("84").Total = .Item("84").Cap1
            End With
        Catch ex As Exception
            ' Any exception inside the Try, for example one raised by the collection lookup, is
            ' shown with the method name as a prefix and then dropped. Nothing is rethrown, the
            ' caller carries on, and the entry keeps whatever values it had before the failing
            ' step. The same pattern closes every method below.
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Twin of the 84 method for entry 84R, with the same captured-only rule: an uncaptured 84R
    ''' keeps its previous Total.
    ''' </summary>
    Public Function d_84_R_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84R").Capturado Then .Item("84R").Total = .Item("84R").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_84_R_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function

    '-- REPOSICION DE TARJETA DE VALES		 LIQ_CONCEPTO > "85"
    '-- REPOSICION DE TARJETA DE VALES excedente	 LIQ_CONCEPTO > "85R"
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Unlike 84 and 90, there is no Capturado check here. Total always becomes Cap1, so an
        ' entry never filled in takes whatever Cap1 holds, and a Total set by another step is
        ' overwritten.
        Try
            With mCONCEPTOS
                .Item("85").Total = .Item("85").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same unconditional copy as 85, applied to entry 85R.
    ''' </summary>
    Public Function d_85_R_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("85R").Total = .Item("85R").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_R_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    '-- REPOSICION DE TARJETA DE NOMINA		 LIQ_CONCEPTO > "86"
    '-- REPOSICION DE TARJETA DE NOMINA excedente	 LIQ_CONCEPTO > "86R"
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Unconditional copy from Cap1 to Total for entry 86, following the 85 pattern rather than
        ' the captured-only one.
        Try
            With mCONCEPTOS
                .Item("86").Total = .Item("86").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Entry 86R gets the same unconditional copy as 86.
    ''' </summary>
    Public Function d_86_R_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("86R").Total = .Item("86R").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_R_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    '------------------------------ : "90" DESCUENTO ANTICIPO DE NOMINA 
    '------------------------------ : "90R" DESCUENTO ANTICIPO DE NOMINA 
    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Captured-only copy for concept 90; when nothing was captured, the earlier Total survives
        ' unchanged.
        Try
            With mCONCEPTOS
                If .Item("90").Capturado Then
                    .Item("90").Total = .Item("90").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Single-line form of the 90 rule, applied to entry 90R.
    ''' </summary>
    Public Function d_90_R_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("90R").Capturado Then .Item("90R").Total = .Item("90R").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_R_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function

    '------------------------------ : "99" DEVOLUCION SOBREGIROS
    '------------------------------ : "99R" DEVOLUCION SOBREGIROS
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 99 ignores the Capturado flag entirely.
        Try
            With mCONCEPTOS
                ' Cap1 is replaced by the value GetSobreGiro returns for the trimmed worker key,
                ' the period's current sequence and the period key, so a hand-entered Cap1 is lost
                ' on every run; Total then mirrors it. If the lookup throws, neither field
                ' changes, because the assignment never completes and the Total line is not
                ' reached.
                .Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                .Item("99").Total = .Item("99").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Loads 99R from a GetSobreGiro call with exactly the arguments used for 99, then mirrors Cap1
    ''' into Total in the same order.
    ''' </summary>
    Public Function d_99_R_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("99R").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                .Item("99R").Total = .Item("99R").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_R_SobreGiro_ : " & ex.Message)
        End Try
    End Function

    '------------------------------: Aplica REDONDEO en Efectivo
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Cash-only rounding step. It moves the fraction of TOTA into REDO so the paid total is a
        ' whole amount, and carries that change into DEDU. Running it twice on the same totals
        ' gives REDO zero the second time, since TOTA is already whole, while DEDU keeps the first
        ' adjustment.
        Try
            With mCONCEPTOS
                ' The pay type is trimmed and upper-cased, so " efectivo " also matches. For any
                ' other pay type, REDO, TOTA and DEDU are all left untouched, including any REDO
                ' value from before.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with no rounding mode sends halves to the even whole number:
                    ' 1234.50 becomes 1234 and 1235.50 becomes 1236.
                    Dim mTOTRR As Double = Math.Round(.Item("TOTA").Total, 0)
                    ' The difference is the old total minus the rounded one. It is positive when
                    ' cents were dropped and negative when the total was raised: 1234.56 rounds to
                    ' 1235, giving -0.44, and 1234.40 rounds to 1234, giving 0.40.
                    Dim mDIFE As Double = .Item("TOTA").Total - mTOTRR
                    ' Rounding to two decimals removes binary floating-point residue left by the
                    ' subtraction, such as 0.40000000000009095 becoming 0.4.
                    mDIFE = Math.Round(mDIFE, 2)
                    .Item("REDO").Total = mDIFE
                    .Item("TOTA").Total = mTOTRR

                    ' DEDU changes by exactly the amount TOTA lost, so TOTA plus DEDU is the same
                    ' before and after. With 1234.56, TOTA goes up 0.44 to 1235 and DEDU goes down
                    ' 0.44. This addition must come after the REDO assignment, since it reads
                    ' REDO.Total.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    '------------------------------ : Dias faltas injustificadas
    '------------------------------ : Dias faltas injustificadas	    ---: Liq_Csto=DIASF
    '------------------------------ :                             > Liq_Csto=DIASFR
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                             , ByVal mPERIODO As CLS_PERIODO _
                                                             , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts unjustified absence days for DIASF, and a captured value takes precedence.
        ' Otherwise, only when PagoVigencia is "NO", the count comes from gdtFALTAS rows inside
        ' the worker's date window. With any other PagoVigencia value neither Cap1 nor Total is
        ' written, so both keep their earlier values. Being Overridable, this count can be
        ' replaced in a subclass.
        Try
            With mCONCEPTOS
                Dim MRFiltro$
                Dim registros As Integer = 0

                If .Item("DIASF").Capturado Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                Else
                    'AUS_SM.ValorDias--------------------
                    'Agregado. Ausentismos y Sobre Giros Manuales
                    'Si el parámetro de Pago Retroactivo (PagoVigencia) es falso, se calculan los Días Trabajados a partir de los ausentismos
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' Reached only when PagoVigencia equals "NO"; every setting and date below
                        ' is worked out fresh on each call.
                        Dim FechaInicio As Date, FechaTermino As Date
                        ' TipoCorteAusentismo "A" selects the period's cut-off dates. Any other
                        ' value, including an empty one, falls back to the period's start and end
                        ' dates.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            FechaInicio = mPERIODO.FechaCorteInicial
                            FechaTermino = mPERIODO.FechaCorteFinal
                        Else
                            FechaInicio = mPERIODO.FechaInicial
                            FechaTermino = mPERIODO.FechaFinal
                        End If
                        'Si la fecha del último movimiento esta dentro del periodo -> la fecha de inicio toma el valor de la fecha del movimiento
                        If mTRABAJADOR.FechaUltimoMov >= FechaInicio And mTRABAJADOR.FechaUltimoMov <= FechaTermino Then
                            FechaInicio = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' DataTable.Select filter that keeps rows whose cve146 equals the trimmed
                        ' worker key and whose tipo is F. Their fha194 must also lie between the
                        ' two bounds, which are written as dd/MM/yyyy text. Because the bounds go
                        ' in as quoted strings, how they compare depends on the data type of the
                        ' fha194 column in gdtFALTAS.
                        MRFiltro$ = _
                                        "(cve146='" & mTRABAJADOR.Clave.Trim & "')" & _
                            " and " & _
                                        "(fha194>='" & Format(FechaInicio, "dd/MM/yyyy") & "'" & _
                            " and " & _
                                         "fha194<='" & Format(FechaTermino, "dd/MM/yyyy") & "')" & _
                            " and " & _
                                        "(tipo ='F')"


                        ' Each matching row adds one, so the result is a row count, and zero when
                        ' the worker has no rows in the window.
                        registros = gdtFALTAS.Select(MRFiltro$).Length
                        ' For payroll type "1" the count is capped at 6: 8 matching rows give 6,
                        ' while 8 rows under type "2" stay 8. The trim means a padded "1 " is
                        ' treated the same as "1".
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And registros > 6 Then
                            registros = 6
                        End If

                        ' Cap1 is written as well as Total, so after a computed run the capture
                        ' field holds the counted value too.
                        .Item("DIASF").Cap1 = registros
                        .Item("DIASF").Total = registros
                    End If
                    '--------------------------------
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function
    '------------------------------ : Dias faltas injustificadas	    ---: Liq_Csto=DIASF
    '------------------------------ :                             > Liq_Csto=DIASFR
    Public Overridable Function c_DIASF_R_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                               , ByVal mPERIODO As CLS_PERIODO _
                                                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Twin of c_DIASF_DiasFaltaInjustificada for entry DIASFR, with the same parameters,
        ' window, gdtFALTAS filter and cap of 6. An uncaptured DIASFR therefore ends with the same
        ' count as DIASF. Only DIASFR's own Capturado flag is checked, so one entry of the pair
        ' can be captured while the other is counted.
        Try
            With mCONCEPTOS
                Dim MRFiltro$
                Dim registros As Integer = 0

                If .Item("DIASFR").Capturado Then
                    .Item("DIASFR").Total = .Item("DIASFR").Cap1
                Else
                    'AUS_SM.ValorDias--------------------
                    'Agregado. Ausentismos y Sobre Giros Manuales
                    'Si el parámetro de Pago Retroactivo (PagoVigencia) es falso, se calculan los Días Trabajados a partir de los ausentismos
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' As for DIASF, this block runs only when PagoVigencia is "NO"; otherwise
                        ' DIASFR's fields stay as they were.
                        Dim FechaInicio As Date, FechaTermino As Date
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            FechaInicio = mPERIODO.FechaCorteInicial
                            FechaTermino = mPERIODO.FechaCorteFinal
                        Else
                            FechaInicio = mPERIODO.FechaInicial
                            FechaTermino = mPERIODO.FechaFinal
                        End If
                        'Si la fecha del último movimiento esta dentro del periodo -> la fecha de inicio toma el valor de la fecha del movimiento
                        If mTRABAJADOR.FechaUltimoMov >= FechaInicio And mTRABAJADOR.FechaUltimoMov <= FechaTermino Then
                            FechaInicio = mTRABAJADOR.FechaUltimoMov
                        End If

                        MRFiltro$ = _
                                        "(cve146='" & mTRABAJADOR.Clave.Trim & "')" & _
                            " and " & _
                                        "(fha194>='" & Format(FechaInicio, "dd/MM/yyyy") & "'" & _
                            " and " & _
                                         "fha194<='" & Format(FechaTermino, "dd/MM/yyyy") & "')" & _
                            " and " & _
                                        "(tipo ='F')"


                        registros = gdtFALTAS.Select(MRFiltro$).Length
                        ' The cap reads the same payroll type field as DIASF, so both entries are
                        ' limited to 6 under the same condition.
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And registros > 6 Then
                            registros = 6
                        End If

                        .Item("DIASFR").Cap1 = registros
                        .Item("DIASFR").Total = registros
                    End If
                    '--------------------------------
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_R_DiasFaltaInjustificada_ : " & ex.Message)
        End Try
    End Function

    '------------------------------ : Días Permiso De Paternidad (No Laborados por Permiso Por Paternidad.)
    '------------------------------   Liq_Csto="DPXP"
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                            ByVal mPERIODO As CLS_PERIODO,
                                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts paternity leave days for DPXP from gdtAUSENTISMOSc rows of tipo PP. Unlike the
        ' absence and disability methods, there is no PagoVigencia check and no cap of 6. An
        ' uncaptured entry is therefore recounted on every call and may exceed 6 for any payroll
        ' type.
        Try
            With mCONCEPTOS
                Dim MRFiltro$
                Dim registros As Integer = 0

                If .Item("DPXP").Capturado Then
                    .Item("DPXP").Total = .Item("DPXP").Cap1
                Else
                    Dim FechaInicio As Date, FechaTermino As Date
                    ' Uses the absence setting TipoCorteAusentismo, the same one as DIASF, not the
                    ' disability setting used further down.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicio = mPERIODO.FechaCorteInicial
                        FechaTermino = mPERIODO.FechaCorteFinal
                    Else
                        FechaInicio = mPERIODO.FechaInicial
                        FechaTermino = mPERIODO.FechaFinal
                    End If
                    'Si la fecha del último movimiento esta dentro del periodo -> la fecha de inicio toma el valor de la fecha del movimiento
                    If mTRABAJADOR.FechaUltimoMov >= FechaInicio And mTRABAJADOR.FechaUltimoMov <= FechaTermino Then
                        FechaInicio = mTRABAJADOR.FechaUltimoMov
                    End If

                    ' Uses the same column names as the gdtFALTAS filter, but selects tipo PP and
                    ' is run against gdtAUSENTISMOSc.
                    MRFiltro$ = _
                                    "(cve146='" & mTRABAJADOR.Clave.Trim & "')" & _
                        " and " & _
                                    "(fha194>='" & Format(FechaInicio, "dd/MM/yyyy") & "'" & _
                        " and " & _
                                     "fha194<='" & Format(FechaTermino, "dd/MM/yyyy") & "')" & _
                        " and " & _
                                    "(tipo ='PP')"


                    registros = gdtAUSENTISMOSc.Select(MRFiltro$).Length

                    ' Both Cap1 and Total receive the row count, which is zero when no PP rows
                    ' fall inside the window.
                    .Item("DPXP").Cap1 = registros
                    .Item("DPXP").Total = registros
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Twin of the DPXP method that writes DPXPR. It uses the same table, window and tipo PP, and
    ''' likewise has no PagoVigencia check or cap.
    ''' </summary>
    Public Overridable Function c_DPXP_R_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                          ByVal mPERIODO As CLS_PERIODO,
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim MRFiltro$
                Dim registros As Integer = 0

                ' Only DPXPR's own Capturado flag decides whether its captured value is used
                ' instead of a count.
                If .Item("DPXPR").Capturado Then
                    .Item("DPXPR").Total = .Item("DPXPR").Cap1
                Else
                    Dim FechaInicio As Date, FechaTermino As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicio = mPERIODO.FechaCorteInicial
                        FechaTermino = mPERIODO.FechaCorteFinal
                    Else
                        FechaInicio = mPERIODO.FechaInicial
                        FechaTermino = mPERIODO.FechaFinal
                    End If
                    'Si la fecha del último movimiento esta dentro del periodo -> la fecha de inicio toma el valor de la fecha del movimiento
                    If mTRABAJADOR.FechaUltimoMov >= FechaInicio And mTRABAJADOR.FechaUltimoMov <= FechaTermino Then
                        FechaInicio = mTRABAJADOR.FechaUltimoMov
                    End If

                    MRFiltro$ = _
                                    "(cve146='" & mTRABAJADOR.Clave.Trim & "')" & _
                        " and " & _
                                    "(fha194>='" & Format(FechaInicio, "dd/MM/yyyy") & "'" & _
                        " and " & _
                                     "fha194<='" & Format(FechaTermino, "dd/MM/yyyy") & "')" & _
                        " and " & _
                                    "(tipo ='PP')"


                    registros = gdtAUSENTISMOSc.Select(MRFiltro$).Length

                    .Item("DPXPR").Cap1 = registros
                    .Item("DPXPR").Total = registros
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_R_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    '------------------------------ : Dias incapacidad Enfermedad General
    '------------------------------ : Dias incapacidad Enfermedad General 	        ---: Liq_Csto=DINCAP
    '                                                                              : Liq_Csto=DINCAPR
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                         , ByVal mPERIODO As CLS_PERIODO _
                                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim MRFiltro$
                Dim registros As Integer = 0

                If .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    'AUS_SM.ValorDias--------------------
                    'Agregado. Ausentismos y Sobre Giros Manuales
                    'Si el parámetro de Pago Retroactivo (PagoVigencia) es falso, se calculan los Días Trabajados a partir de los ausentismos
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim FechaInicio As Date, FechaTermino As Date
                        ' The window comes from TipoCorteIncapacidades, a separate setting from
                        ' the absence one. Absence and disability counts can therefore use
                        ' different date ranges within the same period.
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            FechaInicio = mPERIODO.FechaCorteInicial
                            FechaTermino = mPERIODO.FechaCorteFinal
                        Else
                            FechaInicio = mPERIODO.FechaInicial
                            FechaTermino = mPERIODO.FechaFinal
                        End If
                        'Si la fecha del último movimiento esta dentro del periodo -> la fecha de inicio toma el valor de la fecha del movimiento
                        If mTRABAJADOR.FechaUltimoMov >= FechaInicio And mTRABAJADOR.FechaUltimoMov <= FechaTermino Then
                            FechaInicio = mTRABAJADOR.FechaUltimoMov
                        End If

                        MRFiltro$ = _
                                        "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "')" & _
                            " and " & _
                                            "(FECHA>='" & Format(FechaInicio, "dd/MM/yyyy") & "'" & _
                            " and " & _
                                             "FECHA<='" & Format(FechaTermino, "dd/MM/yyyy") & "')" & _
                            " and " & _
                                            "(tipo ='I')" & _
                            " and " & _
                                            "(clasificacion = 'E')"


                        ' Rows classed M or T are not counted here; they are picked up by the
                        ' maternity and work-risk filters further down.
                        registros = gdtINCAPACIDADES.Select(MRFiltro$).Length
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And registros > 6 Then
                            registros = 6
                        End If
                        .Item("DINCAP").Cap1 = registros
                        .Item("DINCAP").Total = registros
                    End If
                    '--------------------------------
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function
    '------------------------------ : Dias incapacidad Enfermedad General
    Public Overridable Function c_DINCAP_R_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                           , ByVal mPERIODO As CLS_PERIODO _
                                                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Twin for DINCAPR, with the same table, window, filter and cap as DINCAP. It checks its
        ' own Capturado flag and writes only DINCAPR.
        Try
            With mCONCEPTOS
                Dim MRFiltro$
                Dim registros As Integer = 0

                If .Item("DINCAPR").Capturado Then
                    .Item("DINCAPR").Total = .Item("DINCAPR").Cap1
                Else
                    'AUS_SM.ValorDias--------------------
                    'Agregado. Ausentismos y Sobre Giros Manuales
                    'Si el parámetro de Pago Retroactivo (PagoVigencia) es falso, se calculan los Días Trabajados a partir de los ausentismos
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' Reached only when PagoVigencia is "NO"; otherwise DINCAPR is left
                        ' unchanged.
                        Dim FechaInicio As Date, FechaTermino As Date
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            FechaInicio = mPERIODO.FechaCorteInicial
                            FechaTermino = mPERIODO.FechaCorteFinal
                        Else
                            FechaInicio = mPERIODO.FechaInicial
                            FechaTermino = mPERIODO.FechaFinal
                        End If
                        'Si la fecha del último movimiento esta dentro del periodo -> la fecha de inicio toma el valor de la fecha del movimiento
                        If mTRABAJADOR.FechaUltimoMov >= FechaInicio And mTRABAJADOR.FechaUltimoMov <= FechaTermino Then
                            FechaInicio = mTRABAJADOR.FechaUltimoMov
                        End If

                        MRFiltro$ = _
                                        "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "')" & _
                            " and " & _
                                            "(FECHA>='" & Format(FechaInicio, "dd/MM/yyyy") & "'" & _
                            " and " & _
                                             "FECHA<='" & Format(FechaTermino, "dd/MM/yyyy") & "')" & _
                            " and " & _
                                            "(tipo ='I')" & _
                            " and " & _
                                            "(clasificacion = 'E')"


                        registros = gdtINCAPACIDADES.Select(MRFiltro$).Length
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And registros > 6 Then
                            registros = 6
                        End If
                        .Item("DINCAPR").Cap1 = registros
                        .Item("DINCAPR").Total = registros
                    End If
                    '-------------------------------
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_R_DiasIncapacidadEG : " & ex.Message)
        End Try
    End Function

    '------------------------------ : Dias incapacidad Maternidad
    '------------------------------ : Dias incapacidad Maternidad 	    ---: Liq_Csto=DIASM
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                                , ByVal mPERIODO As CLS_PERIODO _
                                                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts maternity disability days for DIASM. It follows the same flow as DINCAP, but the
        ' filter keeps gdtINCAPACIDADES rows of clasificacion M.
        Try
            With mCONCEPTOS
                Dim MRFiltro$
                Dim registros As Integer = 0

                If .Item("DIASM").Capturado Then
                    .Item("DIASM").Total = .Item("DIASM").Cap1
                Else
                    'AUS_SM.ValorDias--------------------
                    'Agregado. Ausentismos y Sobre Giros Manuales
                    'Si el parámetro de Pago Retroactivo (PagoVigencia) es falso, se calculan los Días Trabajados a partir de los ausentismos
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim FechaInicio As Date, FechaTermino As Date
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            FechaInicio = mPERIODO.FechaCorteInicial
                            FechaTermino = mPERIODO.FechaCorteFinal
                        Else
                            FechaInicio = mPERIODO.FechaInicial
                            FechaTermino = mPERIODO.FechaFinal
                        End If
                        'Si la fecha del último movimiento esta dentro del periodo -> la fecha de inicio toma el valor de la fecha del movimiento
                        If mTRABAJADOR.FechaUltimoMov >= FechaInicio And mTRABAJADOR.FechaUltimoMov <= FechaTermino Then
                            FechaInicio = mTRABAJADOR.FechaUltimoMov
                        End If

                        MRFiltro$ = _
                                        "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "')" & _
                            " and " & _
                                            "(FECHA>='" & Format(FechaInicio, "dd/MM/yyyy") & "'" & _
                            " and " & _
                                             "FECHA<='" & Format(FechaTermino, "dd/MM/yyyy") & "')" & _
                            " and " & _
                                            "(tipo = 'I')" & _
                            " and " & _
                                            "(clasificacion ='M')"

                        registros = gdtINCAPACIDADES.Select(MRFiltro$).Length
                        ' The same cap of 6 applies to maternity days for payroll type "1"; other
                        ' types keep the full row count.
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And registros > 6 Then
                            registros = 6
                        End If
                        .Item("DIASM").Cap1 = registros
                        .Item("DIASM").Total = registros
                    End If
                    '-------------------------------
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function
    '------------------------------ : Dias incapacidad Maternidad
    Public Overridable Function c_DIASM_R_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                                  , ByVal mPERIODO As CLS_PERIODO _
                                                                  , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Twin for DIASMR, with the maternity filter and the cap. An uncaptured DIASMR ends equal
        ' to an uncaptured DIASM when PagoVigencia is "NO".
        Try
            With mCONCEPTOS
                Dim MRFiltro$
                Dim registros As Integer = 0

                If .Item("DIASMR").Capturado Then
                    .Item("DIASMR").Total = .Item("DIASMR").Cap1
                Else
                    'AUS_SM.ValorDias--------------------
                    'Agregado. Ausentismos y Sobre Giros Manuales
                    'Si el parámetro de Pago Retroactivo (PagoVigencia) es falso, se calculan los Días Trabajados a partir de los ausentismos
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim FechaInicio As Date, FechaTermino As Date
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            FechaInicio = mPERIODO.FechaCorteInicial
                            FechaTermino = mPERIODO.FechaCorteFinal
                        Else
                            FechaInicio = mPERIODO.FechaInicial
                            FechaTermino = mPERIODO.FechaFinal
                        End If
                        'Si la fecha del último movimiento esta dentro del periodo -> la fecha de inicio toma el valor de la fecha del movimiento
                        If mTRABAJADOR.FechaUltimoMov >= FechaInicio And mTRABAJADOR.FechaUltimoMov <= FechaTermino Then
                            FechaInicio = mTRABAJADOR.FechaUltimoMov
                        End If

                        MRFiltro$ = _
                                        "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "')" & _
                            " and " & _
                                            "(FECHA>='" & Format(FechaInicio, "dd/MM/yyyy") & "'" & _
                            " and " & _
                                             "FECHA<='" & Format(FechaTermino, "dd/MM/yyyy") & "')" & _
                            " and " & _
                                            "(tipo ='I')" & _
                            " and " & _
                                            "(clasificacion ='M')"

                        ' Same query against gdtINCAPACIDADES as DIASM; each matching row adds one
                        ' day.
                        registros = gdtINCAPACIDADES.Select(MRFiltro$).Length
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And registros > 6 Then
                            registros = 6
                        End If

                        .Item("DIASMR").Cap1 = registros
                        .Item("DIASMR").Total = registros
                    End If
                    '-------------------------------
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_R_DiasIncapacidadMaternidad : " & ex.Message)
        End Try
    End Function


    '------------------------------ : Dias incapacidad RT
    '------------------------------ : Dias incapacidad RT	    ---: Liq_Csto=DIAST
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                        , ByVal mPERIODO As CLS_PERIODO _
                                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts work-risk disability days for DIAST from gdtINCAPACIDADES rows of clasificacion
        ' T. It follows the DINCAP flow and uses the TipoCorteIncapacidades window.
        Try
            With mCONCEPTOS
                Dim MRFiltro$
                Dim registros As Integer = 0

                If .Item("DIAST").Capturado Then
                    .Item("DIAST").Total = .Item("DIAST").Cap1
                Else
                    'AUS_SM.ValorDias--------------------
                    'Agregado. Ausentismos y Sobre Giros Manuales
                    'Si el parámetro de Pago Retroactivo (PagoVigencia) es falso, se calculan los Días Trabajados a partir de los ausentismos
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim FechaInicio As Date, FechaTermino As Date
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            FechaInicio = mPERIODO.FechaCorteInicial
                            FechaTermino = mPERIODO.FechaCorteFinal
                        Else
                            FechaInicio = mPERIODO.FechaInicial
                            FechaTermino = mPERIODO.FechaFinal
                        End If
                        'Si la fecha del último movimiento esta dentro del periodo -> la fecha de inicio toma el valor de la fecha del movimiento
                        If mTRABAJADOR.FechaUltimoMov >= FechaInicio And mTRABAJADOR.FechaUltimoMov <= FechaTermino Then
                            FechaInicio = mTRABAJADOR.FechaUltimoMov
                        End If

                        MRFiltro$ = _
                                        "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "')" & _
                            " and " & _
                                            "(FECHA>='" & Format(FechaInicio, "dd/MM/yyyy") & "'" & _
                            " and " & _
                                             "FECHA<='" & Format(FechaTermino, "dd/MM/yyyy") & "')" & _
                            " and " & _
                                            "(tipo ='I')" & _
                            " and " & _
                                            "(clasificacion ='T')"


                        ' The row count is capped at 6 for payroll type "1"; other types keep the
                        ' full count.
                        registros = gdtINCAPACIDADES.Select(MRFiltro$).Length
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And registros > 6 Then
                            registros = 6
                        End If
                        ' Writing Cap1 as well as Total leaves the counted value in the capture
                        ' field after the run, as in every other day-count method here when it
                        ' counts.
                        .Item("DIAST").Cap1 = registros
                        .Item("DIAST").Total = registros
                    End If
                    '-------------------------------
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function
End Class
