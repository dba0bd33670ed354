' Payroll formula routines that read and write entries of a shared concepts collection keyed by
' code strings, mostly their Total, and sometimes Cap1, Exento or Gravado. Captured values in
' Cap1, Cap2 or Cap3 take precedence over computed ones. Several methods read totals that other
' methods write, such as "DVIG", "DVAC", "DPXP", "DPEND", "DAUS" and "DINCAP", so each result
' reflects whatever those entries hold when the method is called. Rates and records come from the
' global tables gdtAUSENTISMOSc, dbPORCIMSS, gdtREgPATRONALES and dbTIPOSINTEGRACION and from
' gPARAMS02. Every method catches any exception and shows it in a message box instead of
' rethrowing, so totals written before the failing step stay as they were.
Imports LORVAVEX.ESPIRIT.TABLAS
Imports LORVAVEX.ESPIRIT.CALCULO.PROCESO

Partial Public Class CLS_MELRIVAN
    Implements I_FORMULARIO

#Region "F O R M U L A S    D E    C O N C E P T O S   D E   N O M I N A"

    ''' <summary>
    ''' Copies the first nonzero of Cap1, Cap2 and Cap3 into the Total of "67". If all three are
    ''' zero, Total is not reset and keeps its previous value. For example, Cap1 = 0, Cap2 = 150 and
    ''' Cap3 = 80 give Total = 150.
    ''' </summary>
    Public Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
            MessageBox.Show("d_67_AJUSTE_SUELDO_NETO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero rule applied to "68": Cap1 wins over Cap2, which wins over Cap3, and all
    ''' zeros leave Total unchanged.
    ''' </summary>
    Public Function d_68_DESC_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Same first-nonzero rule applied to "69", with Total unchanged when every capture is zero.
    ''' </summary>
    Public Function d_69_OTROS_DESCUENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Prices the first nonzero capture of "79" at the daily wage divided by 480 (8 × 60). For
    ''' example, SueldoDiario = 480 gives a rate of 1, and Cap1 = 90 gives Total = 90. When "79" is
    ''' not captured, the result is 0.
    ''' </summary>
    Public Function d_79_HorasNoLaboradas(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS.Item("79")
                Dim mSueldoHora As Double = mTRABAJADOR.SueldoDiario / 8 / 60
                ' Total is cleared before the checks, so this concept never keeps a stale value.
                ' That differs from 67–69, which keep their old Total when nothing is captured.
                .Total = 0
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = mSueldoHora * .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = mSueldoHora * .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = mSueldoHora * .Cap3
                    Else
                        .Total = 0
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_79_HorasNoLaboradas() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds the net amount to whole units and books the leftover cents as the signed "REDO"
    ''' total. "TOTA" is rounded when TipoPago is "EFECTIVO" (trimmed and case-insensitive), and
    ''' "CHEQ" is rounded otherwise. For example, TOTA = 1234.56 becomes 1235, and REDO = -0.44 is
    ''' added to DEDU. Math.Round uses banker's rounding at .5, so 1234.5 becomes 1234 (REDO = 0.5)
    ''' while 1235.5 becomes 1236 (REDO = -0.5).
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    Dim mTOTA As Double = Math.Round(.Item("TOTA").Total, 0)
                    Dim mREDO As Double = .Item("TOTA").Total - mTOTA
                    ' Rounding the difference to 2 decimals removes binary floating-point residue
                    ' such as -0.43999999 before the value is stored and added to DEDU.
                    mREDO = Math.Round(mREDO, 2)
                    .Item("REDO").Total = mREDO
                    .Item("TOTA").Total = mTOTA
                    .Item("DEDU").Total += .Item("REDO").Total
                Else
                    ' Any pay type other than "EFECTIVO", including an empty one, takes this
                    ' branch and rounds "CHEQ".
                    Dim mCHEQ As Double = Math.Round(.Item("CHEQ").Total, 0)
                    Dim mREDO As Double = .Item("CHEQ").Total - mCHEQ
                    mREDO = Math.Round(mREDO, 2)
                    .Item("REDO").Total = mREDO
                    .Item("CHEQ").Total = mCHEQ
                    .Item("DEDU").Total += .Item("REDO").Total
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When "DAGU" is captured, Cap1 becomes the Total even if it is zero. When it is not captured,
    ''' Total is left as it was.
    ''' </summary>
    Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Same rule for "DPTU": a capture copies Cap1 into Total, including zero, and otherwise Total
    ''' is untouched.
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

    ''' <summary>
    ''' Caps the exempt part of "49" at the minimum wage times the day count. The day count is DVIG
    ''' + DVAC + DPEND. Totals of the concepts listed in gPARAMS02.ConceptosPrevisionSocial are
    ''' summed into "49", and the part above the cap becomes taxable. For example, a wage of 100 and
    ''' 15 days give a limit of 1500. A sum of 2000 then yields EX49 = 1500 and Exento = 1500, with
    ''' Gravado = 500 and PGR1 increased by 500.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        Dim mTotalConsiderado As Double = 0.0
                        Dim mLimitePrevisionSocial As Double = 0.0
                        ' The three day totals must already be computed, because a missing
                        ' vacation or pending-day count lowers the exemption cap.
                        Dim mDiasCalculo As Integer = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total

                        'El importe se calcula por dias
                        mLimitePrevisionSocial = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * mDiasCalculo
                        ' Truncation drops any fractional part of the cap, so 1234.9 becomes 1234.
                        ' It never rounds up.
                        mLimitePrevisionSocial = Decimal.Truncate(mLimitePrevisionSocial)

                        'REcorremos cada item del parametro
                        For Each mCONCEPTO As Object In gPARAMS02.ConceptosPrevisionSocial
                            ' The sum is added onto the existing Total of "49", which is not reset
                            ' here. Any amount already in "49" is therefore included, and a second
                            ' call adds the listed totals again.
                            .Item("49").Total += .Item(mCONCEPTO).Total
                        Next

                        ' Takes the smaller of the accumulated total and the cap; a total equal to
                        ' the cap is fully exempt.
                        mTotalConsiderado = IIf(.Item("49").Total <= mLimitePrevisionSocial, .Item("49").Total, mLimitePrevisionSocial)

                        .Item("EX49").Total = mTotalConsiderado
                        ' EXEN and PGR1 are accumulated with +=, so they collect the results of
                        ' other concepts as well as this one.
                        .Item("EXEN").Total += .Item("EX49").Total
                        .Item("PGR1").Total += .Item("49").Total - .Item("EX49").Total
                        'Asigna el total al recibo.
                        .Item("49").Exento = mTotalConsiderado
                        .Item("49").Gravado = .Item("49").Total - .Item("49").Exento

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the "DVAC" day count. When the concept is captured, Cap1 is used only if it is nonzero.
    ''' When it is not captured, the worker's DiasVacaciones is used only if it is positive. In
    ''' every other case Total keeps its previous value.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim DiasVacaciones As Integer
                    If .Item("DVAC").Capturado Then
                        If .Item("DVAC").Cap1 <> 0 Then .Item("DVAC").Total = .Item("DVAC").Cap1
                    Else
                        DiasVacaciones = mTRABAJADOR.DiasVacaciones
                        If DiasVacaciones > 0 Then .Item("DVAC").Total = DiasVacaciones
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the worker's absence rows of tipo 'PP' in gdtAUSENTISMOSc whose fha194 falls in the
    ''' date window. The count is written to both Cap1 and Total of "DPXP". A captured "DPXP" skips
    ''' the lookup and uses Cap1. Because the method is Overridable, a derived class can replace the
    ''' whole rule.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim DiasAusentismos As Integer = 0
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else

                            Dim mFechaInicio As Date
                            Dim mFechaFinal As Date
                            ' TipoCorteAusentismo = "A" selects the period's cut-off dates; any
                            ' other value selects the period's own start and end dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFechaInicio = mPERIODO.FechaCorteInicial
                                mFechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                mFechaInicio = mPERIODO.FechaInicial
                                mFechaFinal = mPERIODO.FechaFinal
                            End If

                            ' If the worker's last movement date lies inside the window, the
                            ' window starts at that date, so earlier absences are not counted.
                            If mTRABAJADOR.FechaUltimoMov >= mFechaInicio And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                mFechaInicio = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' The filter embeds the trimmed Clave and both dates, formatted
                            ' dd/MM/yyyy, as quoted literals. Both ends of the date range are
                            ' inclusive.
                            Dim mFILTRO As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            ' The number of matching rows becomes the day count, so each row
                            ' counts as one day.
                            DiasAusentismos = gdtAUSENTISMOSc.Select(mFILTRO).Length

                            mCONCEPTOS.Item("DPXP").Cap1 = DiasAusentismos
                            mCONCEPTOS.Item("DPXP").Total = DiasAusentismos
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the worked days "DVIG" in priority order. A captured "DVIG" uses Cap1, and a captured
    ''' "50" forces 15. Otherwise the value is DiasTrabajados minus DPXP, and DVAC is also
    ''' subtracted for the confianza case. "DVAC" and "DPXP" must hold their final values before
    ''' this runs.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim mrTRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
            ' Keeping a local reference lets the Catch block print the worker's Clave in the
            ' message.
            mrTRABAJADOR = mTRABAJADOR
            With mPERIODO
                With mCONCEPTOS
                    If .Item("DVIG").Capturado Then
                        .Item("DVIG").Total = .Item("DVIG").Cap1
                    ElseIf .Item("50").Capturado Then
                        .Item("DVIG").Total = 15
                    Else
                        If gPARAMS02.PagoConfianza Then
                            ' Extra vacation subtraction applies only when PagoConfianza is on,
                            ' TipoTrabajador is "CA" or "CAA", the period is month-end, the period
                            ' has at least 15 days and the worker has more than 15 worked days.
                            If (mrTRABAJADOR.TipoTrabajador.Trim = "CA" Or mrTRABAJADOR.TipoTrabajador.Trim = "CAA") And mPERIODO.IsMesFin Then
                                If mPERIODO.Dias >= 15 And mrTRABAJADOR.DiasTrabajados > 15 Then
                                    .Item("DVIG").Total = mrTRABAJADOR.DiasTrabajados - .Item("DVAC").Total - .Item("DPXP").Total
                                Else
                                    .Item("DVIG").Total = mrTRABAJADOR.DiasTrabajados - .Item("DPXP").Total
                                End If
                            Else
                                .Item("DVIG").Total = mrTRABAJADOR.DiasTrabajados - .Item("DPXP").Total
                            End If
                        Else
                            .Item("DVIG").Total = mrTRABAJADOR.DiasTrabajados - .Item("DPXP").Total
                        End If
                    End If
                    ' A negative result, or vacation days exceeding worked days, resets Total to 0
                    ' and sets Cap1 to 7. For example, DiasTrabajados = 16 with DVAC = 10 on the
                    ' vacation branch gives 6, and since 10 > 6 the total becomes 0.
                    If .Item("DVIG").Total < 0 Or .Item("DVAC").Total > .Item("DVIG").Total Then
                        .Item("DVIG").Cap1 = 7 : .Item("DVIG").Total = 0
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mrTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets "DAUS". When Cap1 is nonzero or the concept is captured, Total = Cap1 + the worker's
    ''' DiasAusentismo, but only Cap1 is taken out of "DVIG". For example, Cap1 = 2, DiasAusentismo
    ''' = 1 and DVIG = 15 give DAUS = 3 and DVIG = 13. The subtraction repeats on every call, so
    ''' "DVIG" must be set before this and not recomputed after.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DAUS").Cap1 <> 0 Or .Item("DAUS").Capturado Then
                        .Item("DAUS").Total = .Item("DAUS").Cap1 + mTRABAJADOR.DiasAusentismo
                        .Item("DVIG").Total -= .Item("DAUS").Cap1
                    Else
                        .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's rest days into "DDESC" unconditionally, overwriting any previous total.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            mCONCEPTOS.Item("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets "DINCAP". A nonzero Cap1 or a capture uses Cap1 and also subtracts it from "DVIG".
    ''' Otherwise the worker's DiasIncapacidad is used and "DVIG" is left alone. The same ordering
    ''' concern as for "DAUS" applies: "DVIG" must be set first.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                    .Item("DVIG").Total -= .Item("DINCAP").Cap1
                Else
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the "PIMSP" provision as the sum of eight components. Each component is a daily base
    ''' × a day count × a percentage rate / 100. The rates come from the newest dbPORCIMSS row dated
    ''' on or before now, and every rate stays 0 when no such row exists. "PROIV" and "PROCV" also
    ''' receive two of the components separately.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mPERIO As CLS_PERIODO = mPERIODO
            Dim mCONCE As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim salariominimo As Double = gPARAMS02.SalarioMinimoDf
            Dim sueldo25vsm As Double = salariominimo * 25
            Dim sueldo3vsm As Double = salariominimo * 3

            Dim resultArray() As DataRow

            ' Sorting by FECHA descending and taking element 0 picks the most recent rate row that
            ' is already in effect.
            resultArray = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            'Se consulta: 
            '    CFP, CPP, PDP, CRPP, IVP, RV, RI, GP,RPP. 
            '    Si no hay valores, el calculo se hace con 0 (cero)
            Dim CFP As Double
            Dim CPP As Double
            Dim PDP As Double
            Dim CRPP As Double
            Dim RV_RI_GP As Double
            Dim IVP As Double
            Dim GP As Double
            Dim IVST As Double
            Dim RPP As Double
            Dim CVP As Double
            Dim APINF As Double

            Dim RESULT_ROW As DataRow
            If resultArray.Length > 0 Then
                RESULT_ROW = resultArray(0)
                CFP = RESULT_ROW("cfp")
                CPP = RESULT_ROW("cpp")
                PDP = RESULT_ROW("pdp")
                CRPP = RESULT_ROW("crpp")
                IVP = RESULT_ROW("ivp")
                GP = RESULT_ROW("guard")
                IVST = RESULT_ROW("ivst")
                ' Only retiro, cvp and APINF are guarded against DBNull. The other rate columns
                ' are assigned directly, so a null in any of them throws and ends in the message
                ' box.
                RPP = IIf(Not IsDBNull(RESULT_ROW("retiro")), RESULT_ROW("retiro"), 0)
                CVP = IIf(Not IsDBNull(RESULT_ROW("cvp")), RESULT_ROW("cvp"), 0)
                APINF = IIf(Not IsDBNull(RESULT_ROW("APINF")), RESULT_ROW("APINF"), 0)
            End If


            ' The DAUS total is held in "dias" and the DINCAP total in "faltas". Both are read as
            ' stored, so their formulas must have run first.
            Dim dias As Integer = mCONCE("DAUS").Total
            Dim faltas As Integer = mCONCE("DINCAP").Total

            ' The first registry row for the worker supplies the RIESGO_TRABAJO rate. Without a
            ' row, that rate is 0.
            resultArray = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If resultArray.Length > 0 Then
                RESULT_ROW = resultArray(0)
                RV_RI_GP = RESULT_ROW("RIESGO_TRABAJO")
            Else
                RV_RI_GP = 0
            End If

            ' For example, a minimum wage of 100, 15 period days, no DINCAP days and CFP = 20 give
            ' 100 × 15 × 0.20 = 300.
            Dim limitecotizacion As Double = salariominimo * (mPERIO.Dias - faltas) * (CFP / 100)
            Dim TotalExcedente As Double
            ' Only integrated pay strictly above 3 minimum wages contributes, and only the part
            ' above that threshold. For example, pay of 400 against a threshold of 300 with CPP =
            ' 1.1 over 15 days gives 100 × 15 × 0.011 = 16.5.
            If mTRABAJADOR.SueldoIntegrado > sueldo3vsm Then
                TotalExcedente = (mTRABAJADOR.SueldoIntegrado - sueldo3vsm) * (mPERIO.Dias - faltas) * (CPP / 100)
            Else
                TotalExcedente = 0
            End If
            Dim PatronalDinero As Double = mTRABAJADOR.SueldoIntegrado * (mPERIO.Dias - faltas) * (PDP / 100)
            Dim IvDineroPatronal As Double = mTRABAJADOR.SueldoIntegrado * (mPERIO.Dias - faltas) * (CRPP / 100)
            ' From here on, both DINCAP and DAUS days are excluded from the day count, whereas the
            ' components above exclude only DINCAP days.
            Dim RiesgosMasGuarderia As Double = mTRABAJADOR.SueldoIntegrado * (mPERIO.Dias - (faltas + dias)) * (RV_RI_GP / 100)

            Dim IvDineroObrero, IvPension, RiMasGuarderia As Double

            ' At or above 25 minimum wages, the base switches from SueldoIntegrado to the minimum
            ' wage times IVST.
            If mTRABAJADOR.SueldoIntegrado >= sueldo25vsm Then
                IvDineroObrero = salariominimo * IVST * (mPERIO.Dias - (faltas + dias)) * (IVP / 100)
            Else
                IvDineroObrero = mTRABAJADOR.SueldoIntegrado * (mPERIO.Dias - (faltas + dias)) * (IVP / 100)
            End If

            RiMasGuarderia = mTRABAJADOR.SueldoIntegrado * (mPERIO.Dias - (faltas + dias)) * (GP / 100)
            ' The same 25-wage switch applies to the CVP component.
            If mTRABAJADOR.SueldoIntegrado >= sueldo25vsm Then
                IvPension = salariominimo * IVST * (mPERIO.Dias - (faltas + dias)) * (CVP / 100)
                Dim provisionvacacioncuentaobrera = (mCONCE("DVIG").Total + mCONCE("DVAC").Total + mCONCE("DPEND").Total) * (APINF / 100)
            Else
                IvPension = mTRABAJADOR.SueldoIntegrado * (mPERIO.Dias - (faltas + dias)) * (CVP / 100)
                Dim provisionvacacioncuentaobrera = mTRABAJADOR.SueldoIntegrado * (mCONCE("DVIG").Total + mCONCE("DVAC").Total + mCONCE("DPEND").Total) * (APINF / 100)
            End If
            mCONCE("PROIV").Total = IvDineroObrero
            mCONCE("PROCV").Total = IvPension
            ' "PIMSP" is overwritten, not accumulated, so repeated calls give the same result for
            ' the same inputs.
            mCONCE("PIMSP").Total = limitecotizacion + TotalExcedente + PatronalDinero + IvDineroPatronal + RiesgosMasGuarderia + IvDineroObrero + RiMasGuarderia + IvPension

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes "PINFP" as SueldoIntegrado × (period days − DAUS days) × 0.05. For example, 400 ×
    ''' (15 − 0) × 0.05 = 300. DINCAP days are not subtracted here.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim dias As Integer = .Item("DAUS").Total
                    .Item("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - dias) * 0.05
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' DateDiff by year counts calendar-year boundaries crossed, plus 1. A hire in
                ' December with a period ending the next January therefore gives antiguedad 2,
                ' even though barely a month has passed.
                Dim antiguedad As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim dias_win As Double
                Dim resultArray() As DataRow

                ' Matches the integration table on the trimmed worker type and the computed
                ' antiguedad; both are compared as quoted literals.
                resultArray = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
                If resultArray.Length > 0 Then
                    ' The "/" operator divides in floating point, so 15 / 365 is not truncated.
                    ' For example, 15 aguinaldo days, 15 counted days and SueldoDiario = 365 give
                    ' 15/365 × 15 × 365 = 225.
                    dias_win = CInt(resultArray(0)("dias_aguinaldo")) / 365 * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If

                ' With no matching row, dias_win keeps its default of 0, so the provision is
                ' written as 0 rather than left unchanged.
                .Item("PROAG").Total = dias_win
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same antiguedad lookup and proportional formula as c_PROAG_PROVISION_AGUINALDO_,
    ''' but stores the result in "AGUI".
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim antiguedad As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim dias_win As Double
                Dim resultArray() As DataRow

                resultArray = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
                If resultArray.Length > 0 Then
                    dias_win = CInt(resultArray(0)("dias_aguinaldo")) / 365 * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If

                ' "AGUI" is always overwritten, becoming 0 when the table has no row for this
                ' worker type and antiguedad.
                .Item("AGUI").Total = dias_win
            End With
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

#End Region

End Class
