' Computes individual payroll concepts for one worker and one period, reading and writing entries
' of the concept collection by key. Most functions copy a captured amount (Cap1) into the entry's
' Total. The housing insurance concept derives its amount from a policy parameter and a bimonthly
' accumulated amount. The rounding concept adjusts TOTA, REDO and DEDU together, so it has to run
' after those totals exist. The absence-day concepts count rows in the global tables gdtFALTAS,
' gdtAUSENTISMOSc and gdtINCAPACIDADES that match the worker key, a date window and a type. Every
' function reports any exception in a message box with its own name and returns Nothing.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL2
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_CALCULOS
Partial Public Class CLS_IXBEFEN
    Implements I_FORMULARIO
    '------------------------
    'd_65F_ReposicionTarjeta_
    Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Cap1 is copied to Total without checking Capturado, so Total takes whatever Cap1 holds
        ' even when nothing was captured.
        Try
            With mCONCEPTOS
                .Item("65F").Total = .Item("65F").Cap1
            End With
        Catch ex As Exception

            ' The exception is swallowed after the message, so the payroll run continues, and any
            ' Total assigned before the failure stays as it was.
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function
    '------------------------
    'd_66_SEGURO_VIVIENDA_
    Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        ' Concept 66 is computed only when concept 56 already has a nonzero Total in this
        ' collection, so 56 must be calculated before this runs.
        Try
            With mPERIODO
                With mCONCEPTOS
                    With mANUALES
                        '----- 04/01/2008 si tiene la percepcion 56 de vacaciones proporcionales
                        If mCONCEPTOS.Item("56").Total <> 0 Then
                            ' A captured 66 uses the first nonzero of Cap1, Cap2 and Cap3 in that
                            ' order; for example, Cap1 = 0, Cap2 = 0 and Cap3 = 150 gives a Total
                            ' of 150.
                            If mCONCEPTOS.Item("66").Capturado Then
                                If mCONCEPTOS.Item("66").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                ElseIf mCONCEPTOS.Item("66").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap2
                                ElseIf mCONCEPTOS.Item("66").Cap3 <> 0 Then
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap3
                                Else
                                    ' All three captures are zero here, so Total becomes zero.
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                End If
                            Else
                                ' Because the innermost With is mANUALES, .Item("66") reads
                                ' AcumuladoBimestral from the annual collection, not from
                                ' mCONCEPTOS, and the result is written to mCONCEPTOS. For
                                ' example, a policy of 500 with 200 accumulated charges 300, while
                                ' an accumulated amount of 500 or more charges 0.
                                If .Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                    ' The bimester end is tested before the start, so a period
                                    ' flagged as both is charged only the missing difference. A
                                    ' start period charges the full policy and ignores the
                                    ' accumulated amount.
                                    If mPERIODO.IsBimestreFin Then
                                        mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - .Item("66").AcumuladoBimestral
                                    ElseIf mPERIODO.IsBimestreInicio Then
                                        mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit
                                    Else
                                        ' A period that is neither the start nor the end of a
                                        ' bimester also charges only what is still missing from
                                        ' the policy.
                                        mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - .Item("66").AcumuladoBimestral
                                    End If
                                Else
                                    mCONCEPTOS.Item("66").Total = 0
                                End If
                            End If
                        Else
                            ' Without concept 56, Total is forced to zero even when 66 was
                            ' captured.
                            mCONCEPTOS.Item("66").Total = 0
                        End If
                    End With
                End With
            End With
        Catch ex As Exception

            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function
    '------------------------
    'd_67A_DEUDORES_DIVERSOS
    Function d_67A_DEUDORES_DIVERSOS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Total is set only when the concept is marked as captured; otherwise the existing Total
        ' is left untouched rather than reset.
        Try
            With mCONCEPTOS
                If .Item("67A").Capturado Then
                    .Item("67A").Total = .Item("67A").Cap1
                End If
            End With
        Catch ex As Exception

            MessageBox.Show("d_67A_DEUDORES_DIVERSOS : " & ex.Message)
        End Try
    End Function
    '------------------------
    'd_67B_DEUDORES_DIVERSOS2
    Function d_67B_DEUDORES_DIVERSOS2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Follows the same rule as 67A: only a captured entry copies Cap1 into Total.
        Try
            With mCONCEPTOS
                If .Item("67B").Capturado Then
                    .Item("67B").Total = .Item("67B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67B_DEUDORES_DIVERSOS2 : " & ex.Message)
        End Try
    End Function
    '------------------------
    'd_69_NotasConsumo_
    Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Copies Cap1 to Total unconditionally, in the same way as 65F.
        Try
            With mCONCEPTOS
                .Item("69").Total = .Item("69").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function
    '------------------------
    'd_73_CuotaEMME_
    Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Copies Cap1 to Total unconditionally, so an uncaptured entry gets whatever Cap1
        ' currently holds.
        Try
            With mCONCEPTOS
                .Item("73").Total = .Item("73").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function
    '------------------------
    'd_85_ReposicionTarjetaVales_
    Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Copies Cap1 to Total unconditionally.
        Try
            With mCONCEPTOS
                .Item("85").Total = .Item("85").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function
    '------------------------
    'd_86_ReposicionTarjetaNomina_
    Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Copies Cap1 to Total unconditionally.
        Try
            With mCONCEPTOS
                .Item("86").Total = .Item("86").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function
    '------------------------
    'd_99_SobreGiro_
    Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Cap1 is overwritten with the value returned by CLS_CONCEPTO.GetSobreGiro for the trimmed
        ' worker key, the period's current sequence and the period key, so any captured amount is
        ' replaced. Total then mirrors Cap1.
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        mCONCEPTOS.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                        mCONCEPTOS.Item("99").Total = mCONCEPTOS.Item("99").Cap1
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function
    '------------------------
    'd_REDO_REDONDEO_
    Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Only workers whose trimmed, upper-cased TipoPago equals EFECTIVO are rounded; all others
        ' keep TOTA, REDO and DEDU unchanged. TOTA and DEDU must already hold their totals.
        Try
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    Dim xREDO As Double
                    ' Math.Round with zero decimals uses round-half-to-even by default. For
                    ' example, 1234.56 becomes 1235, 1234.40 becomes 1234, and 2.5 becomes 2.
                    Dim xTOTA As Double = System.Math.Round(.Item("TOTA").Total, 0)
                    ' REDO is the original total minus the rounded one. For example, 1234.56 -
                    ' 1235 = -0.44 when rounding up, and 1234.40 - 1234 = 0.40 when rounding down.
                    xREDO = .Item("TOTA").Total - xTOTA
                    ' Rounding to two decimals removes the tiny floating-point residue that the
                    ' Double subtraction leaves.
                    xREDO = System.Math.Round(xREDO, 2)
                    .Item("REDO").Total = xREDO
                    ' TOTA is overwritten only after REDO has been taken from the original value;
                    ' swapping these steps would make REDO always zero.
                    .Item("TOTA").Total = xTOTA
                    ' The rounding difference is added to DEDU, so a rounding down raises
                    ' deductions by the cents dropped and a rounding up lowers them. For example,
                    ' DEDU goes from 100 to 99.56 with REDO = -0.44.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception

            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function
#Region "Conceptos de CALCULO -- pag c_"
    '------------------------
    'c_DAGU_DIAS_AGUINALDO_
    Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Aguinaldo days come only from capture; an uncaptured entry keeps its prior Total.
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

    '------------------------
    'c_DPTU_DIAS_PTU_
    Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' PTU days come only from capture; an uncaptured entry keeps its prior Total.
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
#Region "Ausentismos DIASF , DIASJ, DINCAP, DIASM ..."
    '------------------------
    'c_DIASF_DiasFaltaInjustificada
    Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' A captured value always wins. Otherwise days are counted only when PagoVigencia is
        ' exactly "NO"; for any other value Cap1 and Total are left as they were.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim xClave As String
                        Dim xFECHAINI As Date
                        Dim xFECHAFIN As Date
                        Dim xDIAS As Integer = 0
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                ' The leading dot binds to the innermost With, mPERIODO, so these
                                ' dates are period properties. A cut type of "A" uses the cut
                                ' window, and any other value uses the period's own start and end
                                ' dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    xFECHAINI = .FechaCorteInicial
                                    xFECHAFIN = .FechaCorteFinal
                                Else
                                    xFECHAINI = .FechaInicial
                                    xFECHAFIN = .FechaFinal
                                End If
                                ' When the worker's last movement falls inside the window, the
                                ' count starts at that date. For example, with a window of 01/03
                                ' to 15/03 and a last movement on 10/03, only 10/03 to 15/03 is
                                ' counted.
                                If mTRABAJADOR.FechaUltimoMov >= xFECHAINI And mTRABAJADOR.FechaUltimoMov <= xFECHAFIN Then xFECHAINI = mTRABAJADOR.FechaUltimoMov
                                ' The filter matches worker key, an inclusive date range written
                                ' as dd/MM/yyyy text, and type F. Each matching row counts as one
                                ' day, so duplicate rows for one date count twice.
                                xClave = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(xFECHAINI, "dd/MM/yyyy") & "' and fha194<='" & Format(xFECHAFIN, "dd/MM/yyyy") & "') and (tipo ='F')"
                                xDIAS = gdtFALTAS.Select(xClave).Length
                                '&& Agregar Tratamiento para Secciones Sindicales
                                If Mid(.Categoria, 1, 1) = "S" And xDIAS > 7 Then
                                    xDIAS = 7
                                End If
                                ' Cap1 is set as well as Total, so the computed count looks like a
                                ' captured value to later readers of Cap1.
                                mCONCEPTOS.Item("DIASF").Cap1 = xDIAS
                                mCONCEPTOS.Item("DIASF").Total = xDIAS
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception

            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function
    '------------------------
    'c_DPXP_DiasPermisoPaternidad
    Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' This function differs from the other absence counts: it has no PagoVigencia check and no
        ' cap at 7, and it reads gdtAUSENTISMOSc with type PP.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim xClave As String
                        Dim xFECHAINI As Date
                        Dim xFECHAFIN As Date
                        Dim xDIAS = 0
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                xFECHAINI = .FechaCorteInicial
                                xFECHAFIN = .FechaCorteFinal
                            Else
                                xFECHAINI = .FechaInicial
                                xFECHAFIN = .FechaFinal
                            End If
                            ' The window start moves to the last movement date when that date lies
                            ' inside the window, as in the other absence counts.
                            If mTRABAJADOR.FechaUltimoMov >= xFECHAINI And mTRABAJADOR.FechaUltimoMov <= xFECHAFIN Then xFECHAINI = mTRABAJADOR.FechaUltimoMov
                            xClave = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(xFECHAINI, "dd/MM/yyyy") & "' and fha194<='" & Format(xFECHAFIN, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            ' The count is the number of matching absence rows, written to both
                            ' Cap1 and Total.
                            xDIAS = gdtAUSENTISMOSc.Select(xClave).Length
                            mCONCEPTOS.Item("DPXP").Cap1 = xDIAS
                            mCONCEPTOS.Item("DPXP").Total = xDIAS
                        End If
                    End With
                End With
            End With
        Catch ex As Exception

            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function
    '------------------------
    'c_DIASJ_DiasFaltaJustificada
    Overridable Function c_DIASJ_DiasFaltaJustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Follows the same rules as the unjustified-absence count, but selects rows of type J from
        ' gdtFALTAS.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim xClave As String
                        Dim xFECHAINI As Date
                        Dim xFECHAFIN As Date
                        Dim xDIAS As Integer = 0
                        If mCONCEPTOS.Item("DIASJ").Capturado Then
                            mCONCEPTOS.Item("DIASJ").Total = mCONCEPTOS.Item("DIASJ").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    xFECHAINI = .FechaCorteInicial
                                    xFECHAFIN = .FechaCorteFinal
                                Else
                                    xFECHAINI = .FechaInicial
                                    xFECHAFIN = .FechaFinal
                                End If
                                ' The window is narrowed to start at the last movement date when
                                ' that date falls within it.
                                If mTRABAJADOR.FechaUltimoMov >= xFECHAINI And mTRABAJADOR.FechaUltimoMov <= xFECHAFIN Then xFECHAINI = mTRABAJADOR.FechaUltimoMov
                                xClave = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(xFECHAINI, "dd/MM/yyyy") & "' and fha194<='" & Format(xFECHAFIN, "dd/MM/yyyy") & "') and (tipo ='J')"
                                xDIAS = gdtFALTAS.Select(xClave).Length
                                '&& Agregar Tratamiento para Secciones Sindicales
                                If Mid(.Categoria, 1, 1) = "S" And xDIAS > 7 Then
                                    xDIAS = 7
                                End If
                                mCONCEPTOS.Item("DIASJ").Cap1 = xDIAS
                                mCONCEPTOS.Item("DIASJ").Total = xDIAS
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASJ_DiasFaltaJustificada : " & ex.Message)
        End Try
    End Function
    '------------------------
    'c_DINCAP_DiasIncapacidadEG
    Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Incapacity days are capped for every category, not just S: S categories get 7, and all
        ' others get the period's Dias. Both values are read from mPERIODO through the innermost
        ' With.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim xClave As String
                        Dim xFECHAINI As Date
                        Dim xFECHAFIN As Date
                        Dim xDIAS_MAXIMOS As Integer
                        Dim xDIAS As Integer = 0
                        ' The maximum is set before the capture check, but only the counted branch
                        ' applies it; a captured Cap1 is used uncapped.
                        If Mid(.Categoria, 1, 1) = "S" Then
                            xDIAS_MAXIMOS = 7
                        Else
                            xDIAS_MAXIMOS = .Dias
                        End If
                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                ' The window uses TipoCorteIncapacidades rather than
                                ' TipoCorteAusentismo, so incapacities and absences can be cut on
                                ' different windows.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    xFECHAINI = .FechaCorteInicial
                                    xFECHAFIN = .FechaCorteFinal
                                Else
                                    xFECHAINI = .FechaInicial
                                    xFECHAFIN = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= xFECHAINI And mTRABAJADOR.FechaUltimoMov <= xFECHAFIN Then xFECHAINI = mTRABAJADOR.FechaUltimoMov
                                xClave = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(xFECHAINI, "dd/MM/yyyy") & "' and FECHA<='" & Format(xFECHAFIN, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                                xDIAS = gdtINCAPACIDADES.Select(xClave).Length
                                ' IIf evaluates both branches and returns Object, so CInt converts
                                ' back. For example, 16 rows in a 14-day period give 14, and the
                                ' same rows under an S category give 7.
                                xDIAS = CInt(IIf(xDIAS > xDIAS_MAXIMOS, xDIAS_MAXIMOS, xDIAS))
                                mCONCEPTOS.Item("DINCAP").Cap1 = xDIAS
                                mCONCEPTOS.Item("DINCAP").Total = xDIAS
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception

            MessageBox.Show("c_DINCAP_DiasIncapacidadEG : " & ex.Message)
        End Try
    End Function
    '------------------------
    'c_DIASM_DiasIncapacidadMaternidad
    Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' The maternity count follows the same rules as the other incapacity counts, selecting
        ' classification M, with the cap at 7 applied only to S categories.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim xClave As String
                        Dim xFECHAINI As Date
                        Dim xFECHAFIN As Date
                        Dim xDIAS As Integer = 0
                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                ' The incapacity cut parameter selects the window: "A" gives the
                                ' cut dates, and anything else gives the period dates.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    xFECHAINI = .FechaCorteInicial
                                    xFECHAFIN = .FechaCorteFinal
                                Else
                                    xFECHAINI = .FechaInicial
                                    xFECHAFIN = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= xFECHAINI And mTRABAJADOR.FechaUltimoMov <= xFECHAFIN Then xFECHAINI = mTRABAJADOR.FechaUltimoMov
                                xClave = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(xFECHAINI, "dd/MM/yyyy") & "' and FECHA<='" & Format(xFECHAFIN, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                                ' Each matching incapacity row adds one day before the cap is
                                ' applied.
                                xDIAS = gdtINCAPACIDADES.Select(xClave).Length
                                '&& Agregar Tratamiento para Secciones Sindicales
                                If Mid(.Categoria, 1, 1) = "S" And xDIAS > 7 Then
                                    xDIAS = 7
                                End If
                                mCONCEPTOS.Item("DIASM").Cap1 = xDIAS
                                mCONCEPTOS.Item("DIASM").Total = xDIAS
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception

            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function
    '------------------------
    'c_DIAST_DiasIncapacidadRT
    Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' The work-risk count follows the same rules as the maternity count, selecting
        ' classification T from gdtINCAPACIDADES.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim xClave As String
                        Dim xFECHAINI As Date
                        Dim xFECHAFIN As Date
                        Dim xDIAS As Integer = 0
                        If mCONCEPTOS.Item("DIAST").Capturado Then
                            mCONCEPTOS.Item("DIAST").Total = mCONCEPTOS.Item("DIAST").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    xFECHAINI = .FechaCorteInicial
                                    xFECHAFIN = .FechaCorteFinal
                                Else
                                    xFECHAINI = .FechaInicial
                                    xFECHAFIN = .FechaFinal
                                End If
                                ' The window start moves to the last movement date when that date
                                ' falls inside the window.
                                If mTRABAJADOR.FechaUltimoMov >= xFECHAINI And mTRABAJADOR.FechaUltimoMov <= xFECHAFIN Then xFECHAINI = mTRABAJADOR.FechaUltimoMov
                                xClave = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(xFECHAINI, "dd/MM/yyyy") & "' and FECHA<='" & Format(xFECHAFIN, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                                xDIAS = gdtINCAPACIDADES.Select(xClave).Length
                                '&& Agregar Tratamiento para Secciones Sindicales
                                If Mid(.Categoria, 1, 1) = "S" And xDIAS > 7 Then
                                    xDIAS = 7
                                End If
                                mCONCEPTOS.Item("DIAST").Cap1 = xDIAS
                                mCONCEPTOS.Item("DIAST").Total = xDIAS
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception

            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function
    '------------------------
    'c_DIASO_DiasPermisoSolidario
    Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Counts gdtFALTAS rows of type O, under the same capture, PagoVigencia, window and S-cap
        ' rules as the unjustified-absence count.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim xClave As String
                        Dim xFECHAINI As Date
                        Dim xFECHAFIN As Date
                        Dim xDIAS As Integer = 0
                        If mCONCEPTOS.Item("DIASO").Capturado Then
                            mCONCEPTOS.Item("DIASO").Total = mCONCEPTOS.Item("DIASO").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    xFECHAINI = .FechaCorteInicial
                                    xFECHAFIN = .FechaCorteFinal
                                Else
                                    xFECHAINI = .FechaInicial
                                    xFECHAFIN = .FechaFinal
                                End If
                                ' The window start moves to the last movement date when that date
                                ' falls inside the window.
                                If mTRABAJADOR.FechaUltimoMov >= xFECHAINI And mTRABAJADOR.FechaUltimoMov <= xFECHAFIN Then xFECHAINI = mTRABAJADOR.FechaUltimoMov
                                xClave = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(xFECHAINI, "dd/MM/yyyy") & "' and fha194<='" & Format(xFECHAFIN, "dd/MM/yyyy") & "') and (tipo ='O')"
                                xDIAS = gdtFALTAS.Select(xClave).Length
                                '&& Agregar Tratamiento para Secciones Sindicales
                                If Mid(.Categoria, 1, 1) = "S" And xDIAS > 7 Then
                                    xDIAS = 7
                                End If
                                mCONCEPTOS.Item("DIASO").Cap1 = xDIAS
                                mCONCEPTOS.Item("DIASO").Total = xDIAS
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception

            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function
    '------------------------
    'c_DIASP_DiasPermisoSinSueldo
    Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Counts gdtFALTAS rows of type P, a different type from PP, which the paternity count
        ' reads from gdtAUSENTISMOSc. It uses the same capture, PagoVigencia and S-cap rules as
        ' the other absence counts.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim xClave As String
                        Dim xFECHAINI As Date
                        Dim xFECHAFIN As Date
                        Dim xDIAS As Integer = 0
                        If mCONCEPTOS.Item("DIASP").Capturado Then
                            mCONCEPTOS.Item("DIASP").Total = mCONCEPTOS.Item("DIASP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                'la clave de las fechas es la misma
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    xFECHAINI = .FechaCorteInicial
                                    xFECHAFIN = .FechaCorteFinal
                                Else
                                    xFECHAINI = .FechaInicial
                                    xFECHAFIN = .FechaFinal
                                End If
                                ' The window start moves to the last movement date when that date
                                ' falls inside the window.
                                If mTRABAJADOR.FechaUltimoMov >= xFECHAINI And mTRABAJADOR.FechaUltimoMov <= xFECHAFIN Then xFECHAINI = mTRABAJADOR.FechaUltimoMov
                                xClave = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(xFECHAINI, "dd/MM/yyyy") & "' and fha194<='" & Format(xFECHAFIN, "dd/MM/yyyy") & "') and (tipo ='P')"
                                xDIAS = gdtFALTAS.Select(xClave).Length
                                '&& Agregar Tratamiento para Secciones Sindicales
                                If Mid(.Categoria, 1, 1) = "S" And xDIAS > 7 Then
                                    xDIAS = 7
                                End If
                                ' Cap1 and Total both receive the capped count.
                                mCONCEPTOS.Item("DIASP").Cap1 = xDIAS
                                mCONCEPTOS.Item("DIASP").Total = xDIAS
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception

            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo : " & ex.Message)
        End Try
    End Function
#End Region ' "Ausentismos DIASF , DIASJ, DINCAP, DIASM ..."
#End Region ' "Conceptos de CALCULO -- pag c_"

#Region "Conceptos de MANUALES -- pag man_"
#End Region ' "Conceptos de MANUALES -- pag man_"
End Class
