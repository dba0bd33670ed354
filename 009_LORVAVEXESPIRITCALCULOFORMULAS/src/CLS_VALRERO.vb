' Computes one worker's earnings and day-based adjustment concepts for a payroll period. It writes
' every result into the shared concept collection passed as mCONCEPTOS, keyed by concept code. A
' concept marked Capturado takes its value from Cap1, Cap2 or Cap3; otherwise it is derived from a
' day counter and multiplied by the worker's SueldoDiario. Several methods write those day
' counters and add totals into PGR1, so they depend on what ran before them; in one branch
' p_02_SeptimoDia reads the 01 total set by p_01_Sueldo. Wherever a method sets Exento it sets
' zero, so Gravado equals Total.
#Region "Imports"

Imports Espirit_INVERT.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
#End Region

Partial Public Class CLS_VALRERO
    Implements I_FORMULARIO

    Private OPERACION As String

#Region "PERCEPCIONES"

    '********************************************************************************************
    ' DEFINICION DE METODOS  
    '********************************************************************************************
    '01	Sueldo Quincenal
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                modo As String)
        ' Exceptions below are caught and only shown in a message box, so a failure part way
        ' through leaves earlier writes (for example to DNOM) in place and skips the PGR1
        ' accumulation.
        Try
            ' Day counters, the PGR1 accumulator and the concept itself all live in the same
            ' mCONCEPTOS collection, read and written by code.
            With mCONCEPTOS
                ' Captured 01: Cap1 is a day count and Cap2 a fixed amount; Cap1 wins when both
                ' are non-zero, and with neither set the total is zero.
                If .Item("01").Capturado = True Then
                    'Agregar validacion para contemplar DNOM
                    If (.Item("01").Cap1 <> 0) Then
                        ' Captured days overwrite DNOM rather than add to it; p_02_SeptimoDia adds
                        ' its own Cap1 days to DNOM, so it must run after this method for both to
                        ' count.
                        .Item("DNOM").Total = .Item("01").Cap1
                        ' Example: SueldoDiario 300 and Cap1 15 give Total 4500.
                        .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                    ElseIf (.Item("01").Cap2 <> 0) Then
                        ' Cap2 is used as the total amount as entered, with no multiplication by
                        ' the daily wage, and DNOM is left untouched.
                        .Item("01").Total = .Item("01").Cap2
                    Else
                        .Item("01").Total = 0
                    End If
                Else
                    '***********************************************************************************
                    ' CAMBIO POR VIGENCIAS DE SALARIOS
                    ' 18/03/2020
                    '***********************************************************************************
                    If (.Item("DVIG").Capturado) Then
                        ' A captured DVIG total supplies the days directly, bypassing both the
                        ' PagoVigencia parameter and the kardex check below.
                        .Item("01").Cap1 = .Item("DVIG").Total
                        .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                    Else
                        ' With the global PagoVigencia parameter set to NO, the paid days come
                        ' from DNOM; any other value uses the DVIG total even though DVIG was not
                        ' captured.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            .Item("01").Cap1 = .Item("DNOM").Total
                        Else
                            .Item("01").Cap1 = .Item("DVIG").Total
                        End If
                        ' The worker's basic kardex is loaded right before the vigencia check and
                        ' movement calculation that follow; p_02_SeptimoDia uses the same order.
                        mTRABAJADOR.LoadKardexBasico()

                        ' VB's And does not short-circuit, so GetValidaSueldosVigenciaMovimiento
                        ' is called even when modo is not N. The vigencia path is taken only when
                        ' it returns True and modo is N.
                        If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim(), mPERIODO.TipoNomina.ToString.Trim()) = True And modo = "N" Then
                            mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim())
                            ' In that path the total is vig_sueldo_diario as left on the worker by
                            ' the call above, not SueldoDiario times Cap1, although Cap1 was still
                            ' set.
                            .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                        Else
                            ' Example: PagoVigencia NO, a DNOM total of 15 and SueldoDiario 300
                            ' give Cap1 15 and Total 4500.
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        End If

                    End If
                End If
                ' Exento is fixed at zero, so the whole sueldo is taxable and Gravado equals
                ' Total.
                .Item("01").Exento = 0
                .Item("01").Gravado = .Item("01").Total - .Item("01").Exento

                ' The sueldo is added to PGR1 rather than assigned, so running this method twice
                ' for the same worker counts it twice.
                .Item("PGR1").Total += .Item("01").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 02 only for periods whose category starts with S. It reads the 01 total and
    ''' the SEPD and DVIG counters, and it updates DNOM and SEPD when days are captured.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
   ByVal mPERIODO As CLS_PERIODO,
   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim con As CLS_CONCEPTO
            With mPERIODO
                con = mCONCEPTOS.Item("02")
                ' Total is reset first. For a category not starting with S, the concept therefore
                ' ends at zero while its Exento and Gravado keep whatever values they held before.
                con.Total = 0
                'Calcular solo si la categoria del periodo inicia con S.
                If Mid(.Categoria, 1, 1) = "S" Then
                    ' Captured 02 checks Cap1 (days), then Cap2, then Cap3 (both amounts as
                    ' entered); the first non-zero one wins.
                    If con.Capturado Then
                        If con.Cap1 <> 0 Then
                            con.Total = con.Cap1 * mTRABAJADOR.SueldoDiario
                            ' Captured days are added to DNOM, on top of what p_01_Sueldo wrote
                            ' there, and they also set the SEPD counter.
                            mCONCEPTOS("DNOM").Total += con.Cap1
                            mCONCEPTOS("SEPD").Total = con.Cap1
                        ElseIf con.Cap2 <> 0 Then
                            con.Total = con.Cap2
                        ElseIf con.Cap3 <> 0 Then
                            con.Total = con.Cap3
                        Else
                            con.Total = 0
                        End If
                    Else
                        'Cambio : 18/03/2020 agregado la validacion al pago de vigencias de salarios para que trabaje con el Turnware
                        If gPARAMS02.PagoVigencia = "NO" Then
                            ' Cap1 is filled from SEPD: its Cap1 when PagoVigencia is NO, its
                            ' Total otherwise. Neither value feeds the total computed below.
                            con.Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                        Else
                            con.Cap1 = mCONCEPTOS.Item("SEPD").Total
                        End If
                        mTRABAJADOR.LoadKardexBasico()
                        ' When the worker passes the vigencia check, the seventh day is a fixed
                        ' fraction of the 01 total, so p_01_Sueldo must already have set that
                        ' total for this worker.
                        If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim(), .TipoNomina.ToString.Trim()) Then
                            ' Example: a 01 total of 4500 gives 4500 * 0.1666 = 749.70.
                            con.Total = (mCONCEPTOS.Item("01").Total) * 0.1666
                        Else
                            ' Otherwise the result is one sixth of the daily wage per DVIG day:
                            ' SueldoDiario 300 and a DVIG total of 6 give 50 * 6 = 300. DVIG is
                            ' used here whatever PagoVigencia says.
                            con.Total = (mTRABAJADOR.SueldoDiario / 6) * mCONCEPTOS("DVIG").Total


                        End If

                    End If
                    ' Exento and Gravado are set only inside the category S branch. Unlike
                    ' p_01_Sueldo, nothing here adds to PGR1.
                    mCONCEPTOS.Item("02").Exento = 0
                    mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message())
        End Try
    End Function

    '********************************************************************************************
    ' FALTA INJUSTIFICADA
    '********************************************************************************************
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc,
   ByVal mPERIODO As CLS_PERIODO,
   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Unjustified absences: captured Cap1 days set the DIASF counter and give a negative
        ' total. Without capture, the days are read back from DIASF, so that counter has to be
        ' filled before this runs.
        Try
            'Aqui se marcan las faltas injustificadas del bono su valor es Negativo
            'de tal forma q restamos las faltas del sueldo gravado
            With mCONCEPTOS.Item("02A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASF").Total = .Cap1
                        ' Example: Cap1 2 and SueldoDiario 300 give -600.
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        ' Cap2 and Cap3 are stored as entered, without the sign flip applied to
                        ' days, so their own sign decides whether the concept adds or deducts.
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Cap1 is overwritten with the DIASF count, so the concept records the days
                    ' its total was computed from.
                    .Cap1 = mCONCEPTOS("DIASF").Total
                    .Total = (mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                ' Gravado ends equal to Total, so a negative total carries a negative taxable
                ' amount.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Same captured-or-derived pattern as p_02A_FaltaInjust, for concept 02B with the DINCAP day
    ''' counter; totals computed from days are negative.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'Que tenga incapacidades aqui se marcan los dias que se restara del bono
            With mCONCEPTOS.Item("02B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DINCAP").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without capture, DINCAP must already hold the incapacity days; a zero
                    ' counter gives a zero total.
                    .Cap1 = mCONCEPTOS("DINCAP").Total
                    .Total = (mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for concept 02C with the DIASM counter; the day-based total is negative, so it
    ''' reduces pay.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            'Que tenga incapacidades Maternidad aqui se marcan los dias que se restara del bono
            With mCONCEPTOS.Item("02C")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASM").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASM").Total
                    .Total = (mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for concept 02D with the DIAST counter; the day-based total is negative.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
  ByVal mPERIODO As CLS_PERIODO,
  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            'Que tenga incapacidades RT aqui se marcan los dias que se restara del bono
            With mCONCEPTOS.Item("02D")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIAST").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIAST").Total
                    .Total = (mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for concept 02E with the DIASO counter; the day-based total is negative.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc,
  ByVal mPERIODO As CLS_PERIODO,
  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'Que tenga incapacidades Solidario aqui se marcan los dias que se restara del bono
            With mCONCEPTOS.Item("02E")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASO").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASO").Total
                    .Total = (mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for concept 02F with the DIASP counter; the day-based total is negative.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
 ByVal mPERIODO As CLS_PERIODO,
 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'Que tenga permiso sin sueldo aqui se marcan los dias que se restara del bono
            With mCONCEPTOS.Item("02F")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASP").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASP").Total
                    .Total = (mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for concept 02G with the DIASR counter; each counted unit is charged as a full
    ''' daily wage, with a negative total.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
   ByVal mPERIODO As CLS_PERIODO,
   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'Que tenga retardos
            With mCONCEPTOS.Item("02G")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASR").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASR").Total
                    .Total = (mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for concept 02H with the DIASS counter; the day-based total is negative.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'Que tenga suspendido
            With mCONCEPTOS.Item("02H")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASS").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASS").Total
                    .Total = (mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Concept 02I with the DIASC counter follows the same pattern, but its day-based total is
    ''' positive rather than a deduction.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
   ByVal mPERIODO As CLS_PERIODO,
   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'Que tenga Permiso con sueldo 
            With mCONCEPTOS.Item("02I")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASC").Total = .Cap1
                        ' Example: Cap1 3 and SueldoDiario 300 give +900.
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASC").Total
                    .Total = (mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Concept 02J with the DIASX counter; the day-based total is positive. Unlike
    ''' p_02J_DESCANSO_X_VAC, this method treats captured Cap1 as days and does not add to PGR1.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc,
   ByVal mPERIODO As CLS_PERIODO,
   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'Que tenga DESCANSOS POR vacaciones aqui se marcan
            With mCONCEPTOS.Item("02J")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASX").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASX").Total
                    .Total = (mCONCEPTOS("DIASX").Total * mTRABAJADOR.SueldoDiario)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Second calculation of 02J. Captured Cap1 becomes the total directly as an amount, not days;
    ''' the result is added to PGR1, and DIASX is read but never written here.
    ''' </summary>
    Public Function p_02J_DESCANSO_X_VAC(ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS
                If .Item("02J").Capturado = True Then
                    .Item("02J").Total = .Item("02J").Cap1
                Else
                    .Item("02J").Cap1 = .Item("DIASX").Total
                    .Item("02J").Total = .Item("DIASX").Total * mTRABAJADOR.SueldoDiario
                End If
                ' The PGR1 accumulation applies in both branches and happens before Exento and
                ' Gravado are set.
                .Item("PGR1").Total += .Item("02J").Total
                .Item("02J").Exento = 0
                .Item("02J").Gravado = .Item("02J").Total - .Item("02J").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DESCANSO_X_VAC : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Concept 02K: when captured, Cap1 is the amount. When not captured, Total keeps whatever it
    ''' already held, and that value is still added to PGR1.
    ''' </summary>
    Public Function P_02K_PERMISOS_AL_50(ByVal mTRABAJADOR As CLS_TRABAJADORc,
   ByVal mPERIODO As CLS_PERIODO,
   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS
                If .Item("02K").Capturado Then
                    .Item("02K").Total = .Item("02K").Cap1
                End If
                .Item("PGR1").Total += .Item("02K").Total
                .Item("02K").Exento = 0
                .Item("02K").Gravado = .Item("02K").Total - .Item("02K").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("P_02K_PERMISOS_AL_50 : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Concept 02L with the DIASJ counter, same pattern as p_02A_FaltaInjust; the day-based total
    ''' is negative here as well.
    ''' </summary>
    Public Function p_02L_FaltaJust(ByVal mTRABAJADOR As CLS_TRABAJADORc,
   ByVal mPERIODO As CLS_PERIODO,
   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'Que tenga Faltas JUSTIFICADAS
            With mCONCEPTOS.Item("02L")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASJ").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASJ").Total
                    .Total = (mCONCEPTOS("DIASJ").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02L_FaltaJust : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Concept 02U with the DIASU counter; the day-based total is negative.
    ''' </summary>
    Public Function p_02U_PermisoSinGoceApoyo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
   ByVal mPERIODO As CLS_PERIODO,
   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            'Que tenga permiso sin sueldo aqui se marcan los dias que se restara del bono
            With mCONCEPTOS.Item("02U")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASU").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASU").Total
                    .Total = (mCONCEPTOS("DIASU").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02U_PermisoSinGoceApoyo : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Concept 02Z with the DIASZ counter; the day-based total is positive, as in
    ''' p_02I_PermisoCSueldo.
    ''' </summary>
    Public Function p_02Z_PermisoConGoceContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
   ByVal mPERIODO As CLS_PERIODO,
   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            'Que tenga Permiso con sueldo 
            With mCONCEPTOS.Item("02Z")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASZ").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASZ").Total
                    .Total = (mCONCEPTOS("DIASZ").Total * mTRABAJADOR.SueldoDiario)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02Z_PermisoConGoceContingencia : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Concept 02M counts only Cap1 days (negative) and the Cap2 amount; Cap3 is ignored, and no
    ''' day counter is read or written.
    ''' </summary>
    Public Function p_02M_DiasPagadosMas(ByVal mTRABAJADOR As CLS_TRABAJADORc,
   ByVal mPERIODO As CLS_PERIODO,
   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'Dias pagados de mas
            With mCONCEPTOS.Item("02M")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02M_DiasPagadosMas : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Concept 02P: captured Cap1 is taken as the amount itself, not days. Without capture, the
    ''' total is the DPXP days times SueldoDiario, positive.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
ByVal mPERIODO As CLS_PERIODO,
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'Que tenga permiso paternidad
            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    ' Example: a DPXP total of 5 and SueldoDiario 300 give Cap1 5 and Total 1500.
                    .Cap1 = mCONCEPTOS("DPXP").Total
                    .Total = (mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message())
        End Try
    End Function

#End Region


End Class
