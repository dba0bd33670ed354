' Computes one worker's payroll concepts on a shared concept collection: deductions captured by
' hand (67, 68, 69), hours not worked (79), cash or cheque rounding (REDO), the exempt and taxed
' split of social welfare (49), day counts, and employer provisions for social security, housing
' fund, year-end bonus and vacation. Every method reads and writes entries of mCONCEPTOS by code,
' so call order matters. DVAC and DPXP must be set before DVIG. DAUS and DINCAP then subtract
' their captured days from DVIG. The provisions read DVIG, DVAC, DPEND, DAUS and DINCAP, so they
' run after the day counts. Each method catches its own exception, shows it in a message box and
' returns, leaving totals as they were when the failure happened.
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_FORMULAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_ACCESO_DATOS
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_VARIABLES


Partial Public Class CLS_SOLVER
    Implements I_FORMULARIO

#Region "metodos para los ajustes"

    ''' <summary>
    ''' METODO PARA EL CALCULO DE LOS AJUSTES EN EL SUELDO NETO
    ''' </summary>
    ''' <remarks></remarks>
    Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        ' The total of concept 67 is the first nonzero of Cap1, Cap2, Cap3, checked in that order.
        ' Example: Cap1 0, Cap2 150, Cap3 80 gives Total 150. If all three are zero, Total keeps
        ' whatever value it already held.
        Try
            With mCONCEPTOS
                If .Item("67").Cap1 <> 0 Then
                    .Item("67").Total = .Item("67").Cap1
                ElseIf .Item("67").Cap2 <> 0 Then
                    .Item("67").Total = .Item("67").Cap2
                ElseIf .Item("67").Cap3 <> 0 Then
                    .Item("67").Total = .Item("67").Cap3
                End If
            End With

        Catch ex As Exception
            ' Any exception raised while reading or writing the concept is shown and swallowed, so
            ' the calculation carries on with this concept unchanged.
            MessageBox.Show("d_67_AJUSTE_SUELDO_NETO_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' METODO PARA EL CALCULO DEL DESCUENTO POR VENTAS
    ''' </summary>
    ''' <remarks></remarks>
    Function d_68_DESC_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Concept 68 uses the same first-nonzero rule over Cap1, Cap2, Cap3, and keeps its
        ' previous total when all three are zero.
        Try
            With mCONCEPTOS
                If .Item("68").Cap1 <> 0 Then
                    .Item("68").Total = .Item("68").Cap1
                ElseIf .Item("68").Cap2 <> 0 Then
                    .Item("68").Total = .Item("68").Cap2
                ElseIf .Item("68").Cap3 <> 0 Then
                    .Item("68").Total = .Item("68").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_68_DESC_VENTAS_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' METODO PARA EL CALCULO DE OTROS DESCUENTOS
    ''' </summary>
    ''' <remarks></remarks>
    Function d_69_OTROS_DESCUENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 69 follows the same priority as 67 and 68. An earlier nonzero capture always
        ' wins over a later one.
        Try
            With mCONCEPTOS
                If .Item("69").Cap1 <> 0 Then
                    .Item("69").Total = .Item("69").Cap1
                ElseIf .Item("69").Cap2 <> 0 Then
                    .Item("69").Total = .Item("69").Cap2
                ElseIf .Item("69").Cap3 <> 0 Then
                    .Item("69").Total = .Item("69").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_69_OTROS_DESCUENTOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' METODO PARA EL CALCULO DEL CONCEPTO DE HORAS NO LABORADAS
    ''' </summary>
    ''' <remarks></remarks>
    Function d_79_HorasNoLaboradas(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' Only a concept 79 marked as captured is recalculated. An uncaptured one keeps its
            ' existing total.
            With mCONCEPTOS("79")
                If .Capturado Then

                    If .Cap1 <> 0 Then
                        ' Cap1 is multiplied by the daily wage divided by 8. Example: SueldoDiario
                        ' 400 and Cap1 3 give 400 / 8 * 3 = 150.
                        .Total = (mTRABAJADOR.SueldoDiario / 8) * .Cap1

                    ElseIf .Cap2 <> 0 Then
                        ' When Cap1 is zero, Cap2 is taken as the amount itself, with no wage
                        ' conversion.
                        .Total = .Cap2
                    Else

                        ' Unlike concepts 67 to 69, a captured 79 whose Cap1 and Cap2 are both
                        ' zero is reset to 0 instead of keeping its old total.
                        .Total = 0

                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_79_HorasNoLaboradas() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' ESTA FUNCION CALCULA EL PAGO EN EFECTIVO Y SU REDONDEO DE ACUERDO CON EL TIPO DE PAGO DEL TRABAJADOR
    ''' </summary>
    ''' <remarks></remarks>
    Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim newEfectivo As Double
                Dim newRedondeo As Double

                ' The payment type is trimmed and upper-cased before the comparison, so " efectivo
                ' " also takes the cash branch. Every other value rounds CHEQ instead of TOTA.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Round with 0 digits uses the default to-even rule for exact halves. Example:
                    ' TOTA 1234.56 gives 1235 and a residue of 1234.56 - 1235 = -0.44.
                    newEfectivo = Round(.Item("TOTA").Total, 0)
                    newRedondeo = .Item("TOTA").Total - newEfectivo
                    ' Rounding the residue to 2 decimals removes floating-point noise left by the
                    ' subtraction.
                    newRedondeo = Round(newRedondeo, 2)
                    ' REDO gets the signed residue and TOTA the whole amount. The residue is then
                    ' added to DEDU, so rounding up (a negative REDO, such as -0.44) lowers DEDU
                    ' by 0.44.
                    .Item("REDO").Total = newRedondeo
                    .Item("TOTA").Total = newEfectivo
                    .Item("DEDU").Total += .Item("REDO").Total
                Else
                    ' For non-cash payment the same rounding is applied to CHEQ. TOTA is left as
                    ' it was.
                    newEfectivo = Round(.Item("CHEQ").Total, 0)
                    newRedondeo = .Item("CHEQ").Total - newEfectivo
                    newRedondeo = Round(newRedondeo, 2)
                    .Item("REDO").Total = newRedondeo
                    .Item("CHEQ").Total = newEfectivo
                    ' DEDU is accumulated, not assigned. A second call finds CHEQ already whole,
                    ' so it adds a zero residue.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' METODO PARA EL CALCULO DEL CONCEPTO DE PREVISION SOCIAL
    ''' </summary>
    ''' <remarks></remarks>
    Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim pdMontoExento As Double
                        Dim piItem As Object
                        'Calcular el tope de las exenciones
                        Dim piDiasTomadosEnCuenta As Integer = CInt(.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total)
                        ' The cap is the minimum wage returned by GetSalarioMinimo_ times the
                        ' days, with cents dropped. Example: 200.75 * 15 = 3011.25, which
                        ' truncates to 3011.
                        Dim pdTope As Double = (CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * piDiasTomadosEnCuenta)
                        pdTope = Truncate(CDec(pdTope)) ' ElIMINA LOS CENTAVOS
                        ' Totals of each configured concept are added onto 49 with +=, so any
                        ' amount 49 already held stays in the sum. A repeated call counts every
                        ' concept again.
                        For Each piItem In gPARAMS02.ConceptosPrevisionSocial
                            .Item("49").Total += .Item(piItem).Total
                        Next
                        ' The exempt amount is the smaller of the accumulated total and the cap.
                        ' Example: total 3500 and cap 3011 give exempt 3011 and taxed 489. The
                        ' taxed part goes to PGR1, and EXEN grows by 3011.
                        pdMontoExento = IIf(.Item("49").Total <= pdTope, .Item("49").Total, pdTope)
                        .Item("EX49").Total = pdMontoExento
                        ' EXEN and PGR1 are running sums shared with other concepts, so they must
                        ' be initialized before this method runs.
                        .Item("EXEN").Total += .Item("EX49").Total
                        .Item("PGR1").Total += .Item("49").Total - .Item("EX49").Total
                        .Item("49").Exento = pdMontoExento
                        .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    '''  REGLA: 50 Dias de vacaciones
    ''' </summary>
    ''' <remarks></remarks>
    Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim piDiasVacaciones As Integer
            With mTRABAJADOR
                With mCONCEPTOS
                    ' A captured DVAC uses Cap1 only when it is nonzero. A captured DVAC with Cap1
                    ' zero keeps its previous total.
                    If .Item("DVAC").Capturado Then
                        If .Item("DVAC").Cap1 <> 0 Then .Item("DVAC").Total = .Item("DVAC").Cap1
                    Else
                        ' Uncaptured vacation days come from the worker record. Only a positive
                        ' value is written, so zero or negative leaves DVAC as it was.
                        piDiasVacaciones = mTRABAJADOR.DiasVacaciones
                        If piDiasVacaciones > 0 Then .Item("DVAC").Total = piDiasVacaciones
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    '''  REGLA: Dias permiso por Paternidad
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                            ByVal mPERIODO As CLS_PERIODO,
                                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Dias_Permiso As Integer = 0
                        ' A captured value short-circuits the lookup: Cap1 becomes the total and
                        ' the method exits at once.
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                            Exit Function
                        End If
                        Dim Wfecha1, Wfecha2 As DateTime
                        ' Mode "A" counts within the absence cutoff dates. Any other mode counts
                        ' within the period's own start and end dates.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            Wfecha1 = .FechaCorteInicial
                            Wfecha2 = .FechaCorteFinal
                        Else
                            Wfecha1 = .FechaInicial
                            Wfecha2 = .FechaFinal
                        End If

                        ' If the worker's last movement falls inside the window, counting starts
                        ' there. Example: window 01/03 to 15/03 with last movement 10/03 counts
                        ' only 10/03 to 15/03.
                        If (mTRABAJADOR.FechaUltimoMov >= Wfecha1) And (mTRABAJADOR.FechaUltimoMov <= Wfecha2) Then
                            Wfecha1 = mTRABAJADOR.FechaUltimoMov
                        End If
                        ' The filter matches this worker's key, a fha194 date inside the window
                        ' (both ends inclusive) and type 'PP'.
                        Dim clau As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(Wfecha1, "dd/MM/yyyy") & "' and fha194<='" & Format(Wfecha2, "dd/MM/yyyy") & "') and (tipo ='PP')"
                        ' Every matching absence row counts as one day, so two rows on the same
                        ' date count as two days.
                        Dias_Permiso = gdtAUSENTISMOSc.Select(clau).Length
                        ' The count is stored in Cap1 as well as Total, so the value stays in the
                        ' capture field.
                        mCONCEPTOS.Item("DPXP").Cap1 = Dias_Permiso
                        mCONCEPTOS.Item("DPXP").Total = Dias_Permiso
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    '''  REGLA: DIAS TRABAJADOS= DIAS_DEL_PERIODO - DIAS_DE_FALTAS - DIAS_INCAPACIDAD
    ''' </summary>
    ''' <remarks></remarks>
    Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mpTRABAJADOR As CLS_TRABAJADORc
        Try
            With mTRABAJADOR
                mpTRABAJADOR = mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' A nonzero Cap1 or the captured flag makes Cap1 the day count. A captured
                        ' zero therefore yields 0 days.
                        If (.Item("DVIG").Cap1 <> 0) Or (.Item("DVIG").Capturado) Then
                            .Item("DVIG").Total = .Item("DVIG").Cap1
                        Else
                            ' When concept 50 is captured, worked days are fixed at 15 regardless
                            ' of the worker's data.
                            If .Item("50").Capturado Then
                                .Item("DVIG").Total = 15
                            Else
                                ' All four remaining branches give the same result: worker
                                ' DiasTrabajados minus DVAC minus DPXP. Example: 15 - 2 - 1 = 12.
                                ' Both subtrahends must be computed first.
                                If gPARAMS02.PagoConfianza = True Then
                                    If (mpTRABAJADOR.TipoTrabajador.Trim = "CA" Or mpTRABAJADOR.TipoTrabajador.Trim = "CAA") And mPERIODO.IsMesFin Then
                                        If mPERIODO.Dias >= 15 And mpTRABAJADOR.DiasTrabajados > 15 Then
                                            .Item("DVIG").Total = mpTRABAJADOR.DiasTrabajados - .Item("DVAC").Total - .Item("DPXP").Total
                                        Else
                                            .Item("DVIG").Total = mpTRABAJADOR.DiasTrabajados - .Item("DVAC").Total - .Item("DPXP").Total
                                        End If
                                    Else
                                        .Item("DVIG").Total = mpTRABAJADOR.DiasTrabajados - .Item("DVAC").Total - .Item("DPXP").Total
                                    End If
                                Else
                                    .Item("DVIG").Total = mpTRABAJADOR.DiasTrabajados - .Item("DVAC").Total - .Item("DPXP").Total
                                End If


                            End If
                        End If
                        ' A negative result is clamped to zero. Example: 15 - 10 - 7 = -2 becomes
                        ' 0.
                        If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
                    End With
                End With
            End With
        Catch ex As Exception
            ' mpTRABAJADOR is assigned at the start of the Try so the error message can include
            ' the worker's key.
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mpTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    '''  REGLA: No tiene limites
    ''' </summary>
    ''' <remarks></remarks>
    Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' For a captured absence, the total is Cap1 plus the worker's own absence
                    ' days, but only Cap1 is taken off DVIG. Example: Cap1 2 and worker 1 give
                    ' DAUS 3, and DVIG goes from 15 to 13. No clamp is applied here, so DVIG can
                    ' drop below zero.
                    If (.Item("DAUS").Cap1 <> 0) Or (.Item("DAUS").Capturado) Then
                        .Item("DAUS").Total = .Item("DAUS").Cap1 + mTRABAJADOR.DiasAusentismo
                        .Item("DVIG").Total = .Item("DVIG").Total - .Item("DAUS").Cap1
                    Else
                        ' Uncaptured absences come straight from the worker record and leave DVIG
                        ' untouched.
                        .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' REGLA: No tiene limites
    ''' </summary>
    ''' <remarks></remarks>
    Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mTRABAJADOR
                ' Rest days are copied from the worker with no capture override and no bounds.
                mCONCEPTOS("DDESC").Total = .DiasDescanso
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    '''  REGLA: No tiene limites
    ''' </summary>
    ''' <remarks></remarks>
    Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                '   Si el concepto fue capturado anteriormente, el dato persistio
                If (.Item("DINCAP").Cap1 <> 0) Or (.Item("DINCAP").Capturado) Then
                    ' A captured disability count replaces the total and is subtracted from DVIG.
                    ' Example: Cap1 3 turns DVIG 15 into 12. An uncaptured count comes from the
                    ' worker and leaves DVIG alone.
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                    .Item("DVIG").Total = .Item("DVIG").Total - .Item("DINCAP").Cap1
                Else
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Metodos para el calculo de las provisiones"

    ''' <summary>
    '''  ESTA FUNCION CALCULA LA PROVISION DE LAS CUOTAS DE SEGURO SOCIAL DE ACUERDO CON
    '''  LAS ULTIMAS TABLAS DE CUOTA FIJA DE IMSS.
    ''' </summary>
    ''' <remarks></remarks>
    Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim oPeriodo As CLS_PERIODO
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS

        Dim drPorcimsses() As DataRow
        Dim drPorcimss As DataRow

        Dim tSalarioMinimo As Double
        Dim uma25 As Double
        Dim uma3 As Double

        'PORCENTAJES PATRONALES INDEFINIDOS
        Dim PorEnTurRiesoTrab As Double
        Dim PorEntPatEnfMatPatron As Double
        Dim PorEntGenInvVidCeSantPat As Double
        Dim PorGuarderias As Double

        ' PARTES PATRONAL DE LOS SIGUIENTES SEGUROS QUE APLICA A PARTIR DE 1-7-97
        Dim PorEntPatInvVidCeSantPat As Double
        Dim PorGuardPrestSocialPat As Double

        Dim RiesgoTrabajo As Double
        Dim retiro As Double
        Dim cvp As Double
        Dim primaInfonavit As Double

        'CUOTAS DE SEGURO SOCIAL
        Dim cuotaEntGenInvVidCesSant As Double
        Dim cuotaEntEnfMatPatron As Double
        Dim cuotaEntEnfMatPatronEspecie As Double
        Dim cuotaGuarderias As Double
        Dim cuotaRiesgoTrabajo As Double
        Dim cuotaGuardPrestSocial As Double
        Dim dCuotaSeguroSocial As Double
        Dim dAportacionPrestamoInfonavit As Double
        Dim dCotizaVejez As Double
        Dim sdDiasPeriodoCotiza As Double
        Dim TopeLimite As Double

        Try
            oPeriodo = mPERIODO
            oConceptos = mCONCEPTOS

            ' Both wage ceilings are multiples of the configured minimum wage. Example: a minimum
            ' of 100 gives 2500 for 25 times and 300 for 3 times.
            tSalarioMinimo = gPARAMS02.SalarioMinimoDf
            uma25 = tSalarioMinimo * 25
            uma3 = tSalarioMinimo * 3 ' cambio para integrar S.D.I

            ' Se obtienen las cuotas de seguro social para la provision
            ' DE ACUERDO CON LOS CATALOGOS DE PORCENTAJES IMSS VIGENTES EN EL TIEMPO, DETERMINARA CUAL EMPLEAR
            drPorcimsses = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")

            ' The select keeps rows dated no later than now, newest first, so row 0 is the table
            ' in force. If there is no row, every rate stays 0 and each rate-based quota comes out
            ' 0.
            If drPorcimsses.Length > 0 Then
                drPorcimss = drPorcimsses(0)

                ' Rates are stored as percentages and are divided by 100 where they are used. Only
                ' retiro, cvp and APINF are guarded against database nulls, falling back to 0.
                PorEnTurRiesoTrab = CDbl(drPorcimss("cfp"))
                PorEntPatEnfMatPatron = CDbl(drPorcimss("cpp"))
                PorEntGenInvVidCeSantPat = CDbl(drPorcimss("pdp"))
                PorGuarderias = CDbl(drPorcimss("crpp"))
                primaInfonavit = CDbl(drPorcimss("ivp"))
                PorGuardPrestSocialPat = CDbl(drPorcimss("guard"))
                PorEntPatInvVidCeSantPat = CDbl(drPorcimss("ivst"))
                retiro = IIf(Not IsDBNull(drPorcimss("retiro")), drPorcimss("retiro"), 0)
                cvp = IIf(Not IsDBNull(drPorcimss("cvp")), drPorcimss("cvp"), 0)
                dAportacionPrestamoInfonavit = IIf(Not IsDBNull(drPorcimss("APINF")), drPorcimss("APINF"), 0)
            End If

            Dim Faltas As Integer
            Dim Incapacidad As Integer

            ' Absence and disability totals are rounded to whole days with CInt before they enter
            ' the day counts.
            Faltas = CInt(oConceptos.Item("DAUS").Total)
            Incapacidad = CInt(oConceptos.Item("DINCAP").Total)

            ' CUOTAS LEYES SOCIALES
            drPorcimsses = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            ' The work-risk rate comes from the first employer-registry row for this worker's key.
            ' If there is none, it is 0 and the risk quota is 0.
            If drPorcimsses.Length > 0 Then
                drPorcimss = drPorcimsses(0)
                RiesgoTrabajo = CDbl(drPorcimss("RIESGO_TRABAJO"))
            Else
                RiesgoTrabajo = 0
            End If

            '       Cuota FIJA de SEGURO SOCIAL
            dCuotaSeguroSocial = tSalarioMinimo * (oPeriodo.Dias - Incapacidad) * (PorEnTurRiesoTrab / 100)

            '       Sólo aplica si el SD>3 Salario Minimo
            If mTRABAJADOR.SueldoIntegrado > uma3 Then
                ' Only the part of the integrated wage above 3 minimum wages is charged. Example:
                ' SDI 500, ceiling 300, 15 days, 2 disability days and rate 1.1 give 200 * 13 *
                ' 0.011 = 28.6.
                cuotaEntEnfMatPatron = (mTRABAJADOR.SueldoIntegrado - uma3) * (oPeriodo.Dias - Incapacidad) * (PorEntPatEnfMatPatron / 100)
            Else
                cuotaEntEnfMatPatron = 0
            End If

            ' These two quotas subtract only disability days from the period. Risk, housing, guard
            ' and old-age quotas below subtract absences as well.
            cuotaEntGenInvVidCesSant = mTRABAJADOR.SueldoIntegrado * (oPeriodo.Dias - Incapacidad) * (PorEntGenInvVidCeSantPat / 100)
            cuotaGuarderias = mTRABAJADOR.SueldoIntegrado * (oPeriodo.Dias - Incapacidad) * (PorGuarderias / 100)
            ' Example: SDI 500, 15 days, 2 disability and 1 absence at a 0.5 rate give 500 * 12 *
            ' 0.005 = 30.
            cuotaRiesgoTrabajo = mTRABAJADOR.SueldoIntegrado * (oPeriodo.Dias - (Incapacidad + Faltas)) * (RiesgoTrabajo / 100)


            ' cuotas IMSS de INFONAVIT
            If mTRABAJADOR.SueldoIntegrado >= uma25 Then
                ' The base is capped at 25 minimum wages. An SDI at or above the cap is charged as
                ' if it earned exactly uma25.
                cuotaEntEnfMatPatronEspecie = uma25 * (oPeriodo.Dias - (Incapacidad + Faltas)) * (primaInfonavit / 100)
            Else
                cuotaEntEnfMatPatronEspecie = mTRABAJADOR.SueldoIntegrado * (oPeriodo.Dias - (Incapacidad + Faltas)) * (primaInfonavit / 100)
            End If
            cuotaGuardPrestSocial = mTRABAJADOR.SueldoIntegrado * (oPeriodo.Dias - (Incapacidad + Faltas)) * (PorGuardPrestSocialPat / 100)

            'CUOTAS CESANTIA
            If mTRABAJADOR.SueldoIntegrado >= uma25 Then
                ' The old-age quota uses the same 25-times cap on its base, and the same days net
                ' of disability and absences.
                dCotizaVejez = uma25 * (oPeriodo.Dias - (Incapacidad + Faltas)) * (cvp / 100)
                sdDiasPeriodoCotiza = oConceptos.Item("DVIG").Total + oConceptos.Item("DVAC").Total + oConceptos.Item("DPEND").Total
                TopeLimite = dAportacionPrestamoInfonavit / 100
            Else
                dCotizaVejez = (mTRABAJADOR.SueldoIntegrado) * (oPeriodo.Dias - (Incapacidad + Faltas)) * (cvp / 100)
                sdDiasPeriodoCotiza = mTRABAJADOR.SueldoIntegrado
                sdDiasPeriodoCotiza = oConceptos.Item("DVIG").Total + oConceptos.Item("DVAC").Total + oConceptos.Item("DPEND").Total
                TopeLimite = dAportacionPrestamoInfonavit / 100
            End If

            ' PROIV and PROCV expose two components separately. Both are also part of the PIMSP
            ' sum, which adds all eight computed quotas.
            oConceptos.Item("PROIV").Total = cuotaEntEnfMatPatronEspecie
            oConceptos.Item("PROCV").Total = dCotizaVejez

            oConceptos.Item("PIMSP").Total = dCuotaSeguroSocial + cuotaEntEnfMatPatron + cuotaEntGenInvVidCesSant + cuotaGuarderias + cuotaRiesgoTrabajo + cuotaEntEnfMatPatronEspecie + cuotaGuardPrestSocial + dCotizaVejez

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try

    End Function

    '''' <summary>
    ''''  ESTA FUNCION CALCULA LA PROVISION DE LAS CUOTAS DE INFONAVIT
    '''' </summary>
    '''' <remarks></remarks>
    Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Assigning the Double total to an Integer rounds it. The provision is SDI *
                    ' (period days - absences) * 5%. Example: 500 * (15 - 1) * 0.05 = 350.
                    ' Disability days are not subtracted here, unlike in PIMSP.
                    Dim diasAusentismo As Integer = .Item("DAUS").Total
                    .Item("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - diasAusentismo) * (5 / 100)
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

    '''' <summary>
    ''''  ESTA FUNCION CALCULA LA PROVISION DE AGUINALDO
    '''' </summary>
    '''' <remarks></remarks>
    Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim drTiposIntegraciones() As DataRow
        Dim AguiProvis As Double

        Try
            oConceptos = mCONCEPTOS

            '   CALCULA LOS ANIOS   DE ANTIGUEDAD DEL TRABAJADOR POR PERIODOS ANUAL DE LIQUIDACION
            Dim anios_antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' The row is matched on worker type and seniority. If nothing matches, AguiProvis
            ' stays 0 and PROAG is overwritten with 0.
            drTiposIntegraciones = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & anios_antiguedad & "'")
            If drTiposIntegraciones.Length > 0 Then
                ' Provision = bonus days / 365 * (DVIG + DVAC + DPEND) * daily wage. Example: 15 /
                ' 365 * 15 * 400 = 246.58.
                AguiProvis = (CInt(drTiposIntegraciones(0)("dias_aguinaldo")) / 365) * (oConceptos.Item("DVIG").Total + oConceptos.Item("DVAC").Total + oConceptos.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            ' PROAG is assigned, not accumulated, so repeated calls give the same value.
            oConceptos.Item("PROAG").Total = AguiProvis
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

    '''' <summary>
    ''''  ESTA FUNCION CALCULA LA PROVISION DE AGUINALDO
    '''' </summary>
    '''' <remarks></remarks>
    Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim drTiposIntegraciones() As DataRow
        Dim AguiProvis As Double

        Try
            oConceptos = mCONCEPTOS

            '   CALCULA LOS ANIOS   DE ANTIGUEDAD DEL TRABAJADOR POR PERIODOS ANUAL DE LIQUIDACION
            Dim anios_antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' Same lookup and edge cases as the PROAG provision. A missing row leaves AGUI at 0.
            drTiposIntegraciones = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & anios_antiguedad & "'")
            If drTiposIntegraciones.Length > 0 Then
                ' Identical formula to PROAG, but the result is written to AGUI, so both concepts
                ' end up holding the same amount.
                AguiProvis = (CInt(drTiposIntegraciones(0)("dias_aguinaldo")) / 365) * (oConceptos.Item("DVIG").Total + oConceptos.Item("DVAC").Total + oConceptos.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            oConceptos.Item("AGUI").Total = AguiProvis
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try

    End Function

    '''' <summary>
    ''''  ESTA FUNCION CALCULA LA PROVISION DE VACACIONES
    '''' </summary>
    '''' <remarks></remarks>
    Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim drTiposIntegraciones() As DataRow
        Dim VaciProvis As Double

        Try
            oConceptos = mCONCEPTOS

            '   CALCULA LOS ANIOS   DE ANTIGUEDAD DEL TRABAJADOR POR PERIODOS ANUAL DE LIQUIDACION
            Dim anios_antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' The same seniority-plus-one lookup is used here, but the vacation-days column is
            ' read instead of the bonus days.
            drTiposIntegraciones = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & anios_antiguedad & "'")
            If drTiposIntegraciones.Length > 0 Then
                ' Example: 12 vacation days, 15 counted days and daily wage 400 give 12 / 365 * 15
                ' * 400 = 197.26.
                VaciProvis = (CInt(drTiposIntegraciones(0)("dias_vacaciones")) / 365) * (oConceptos.Item("DVIG").Total + oConceptos.Item("DVAC").Total + oConceptos.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            ' PVAC is overwritten on each call, and is 0 when no integration row matches.
            oConceptos.Item("PVAC").Total = VaciProvis
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try

    End Function

#End Region

End Class
