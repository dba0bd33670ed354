' Derives the payroll day counts for one worker and period, such as absence, rest, vacation,
' payroll, worked and seventh-day days, plus the exempt and taxed split of concept 49. Every
' method writes its results into the shared concept collection. None of them returns a value.
' Several methods read totals that other methods wrote, so results depend on the order of calls.
' For example, c_DNOM reads SEPD, DVAC and DIASC, c_SEPD reads DNOM and DVIG, and c_49 reads DNOM
' and DPEND. gPARAMS02 switches the rules. Any exception is caught and shown in a message box, and
' assignments made before it are kept.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS


    Partial Public Class CLS_RSA
        Implements I_FORMULARIO
        ''' <summary>
        ''' Runs only when PagoVigencia is "NO". In that case it sets both DAUS.Cap1 and DAUS.Total
        ''' to the sum of five absence concepts: DIASF, DIASO, DIASP, DIASR and DIASS. Any other
        ''' PagoVigencia value leaves DAUS untouched.
        ''' </summary>
        Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try

                With mTRABAJADOR
                    With mCONCEPTOS
                        With mPERIODO

                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim FI As Date, FF As Date

                                ' A TipoCorteAusentismo of "A" selects the cut-off window
                                ' (FechaCorteInicial to FechaCorteFinal). Any other value selects
                                ' the nominal period dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FI = .FechaCorteInicial : FF = .FechaCorteFinal
                                Else
                                    FI = .FechaInicial : FF = .FechaFinal
                                End If
                                ' A last movement that falls inside the window moves the start
                                ' forward. For example, with a window of 01/03 to 15/03 and a
                                ' movement on 05/03, only 05/03 to 15/03 counts. A movement
                                ' outside the window leaves both bounds as they were.
                                If mTRABAJADOR.FechaUltimoMov >= FI And mTRABAJADOR.FechaUltimoMov <= FF Then
                                    FI = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' Cap1 and Total are summed separately, so each of the two keeps
                                ' its own source values.
                                mCONCEPTOS("DAUS").Cap1 = mCONCEPTOS("DIASF").Cap1 + mCONCEPTOS("DIASO").Cap1 + mCONCEPTOS("DIASP").Cap1 + mCONCEPTOS("DIASR").Cap1 + mCONCEPTOS("DIASS").Cap1
                                mCONCEPTOS("DAUS").Total = mCONCEPTOS("DIASF").Total + mCONCEPTOS("DIASO").Total + mCONCEPTOS("DIASP").Total + mCONCEPTOS("DIASR").Total + mCONCEPTOS("DIASS").Total

                            End If

                        End With
                    End With
                End With

            Catch ex As Exception
                MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Sets DIASC, the permission-with-pay days. A captured value is copied from Cap1.
        ''' Otherwise, when PagoVigencia is "NO", the value is a count of type 'C' absence rows for
        ''' this worker. When neither applies, DIASC.Total is not written.
        ''' </summary>
        Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try

                With mTRABAJADOR
                    With mCONCEPTOS
                        With mPERIODO

                            Dim total As Integer = 0

                            ' A manual capture always wins over the computed count, whatever the
                            ' PagoVigencia setting.
                            If mCONCEPTOS("DIASC").Capturado Then
                                mCONCEPTOS("DIASC").Total = mCONCEPTOS("DIASC").Cap1

                            Else

                                If gPARAMS02.PagoVigencia = "NO" Then
                                    Dim filtroausentismo As String
                                    Dim FI As Date, FF As Date

                                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                                        FI = .FechaCorteInicial : FF = .FechaCorteFinal
                                    Else
                                        FI = .FechaInicial : FF = .FechaFinal
                                    End If
                                    If mTRABAJADOR.FechaUltimoMov >= FI And mTRABAJADOR.FechaUltimoMov <= FF Then
                                        FI = mTRABAJADOR.FechaUltimoMov
                                    End If

                                    ' The filter matches rows by the trimmed worker key in cve146.
                                    ' It bounds fha194 by the window, with both dates formatted as
                                    ' dd/MM/yyyy inside quotes, and keeps only type 'C'.
                                    filtroausentismo = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FI, "dd/MM/yyyy") & "' and fha194<='" & Format(FF, "dd/MM/yyyy") & "') and (tipo ='C')"
                                    ' The result is the number of matching rows, not a sum of any
                                    ' day column. For example, three matching rows give a total of
                                    ' 3.
                                    total = gdtAUSENTISMOSc.Select(filtroausentismo).Length
                                    mCONCEPTOS("DIASC").Total = total


                                End If

                            End If

                        End With
                    End With
                End With

            Catch ex As Exception
                MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Follows the same pattern as the DIASC method. It counts type 'D' absence rows into DDESC
        ''' unless a value was captured, and it counts only when PagoVigencia is "NO".
        ''' </summary>
        Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try

                With mTRABAJADOR
                    With mCONCEPTOS
                        With mPERIODO

                            Dim total As Integer = 0

                            ' A captured DDESC is copied from Cap1 unchanged. The row count below
                            ' is then skipped.
                            If mCONCEPTOS("DDESC").Capturado Then
                                mCONCEPTOS("DDESC").Total = mCONCEPTOS("DDESC").Cap1

                            Else

                                If gPARAMS02.PagoVigencia = "NO" Then
                                    Dim filtroausentismo As String
                                    Dim FI As Date, FF As Date

                                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                                        FI = .FechaCorteInicial : FF = .FechaCorteFinal
                                    Else
                                        FI = .FechaInicial : FF = .FechaFinal
                                    End If
                                    If mTRABAJADOR.FechaUltimoMov >= FI And mTRABAJADOR.FechaUltimoMov <= FF Then
                                        FI = mTRABAJADOR.FechaUltimoMov
                                    End If

                                    filtroausentismo = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FI, "dd/MM/yyyy") & "' and fha194<='" & Format(FF, "dd/MM/yyyy") & "') and (tipo ='D')"
                                    total = gdtAUSENTISMOSc.Select(filtroausentismo).Length
                                    mCONCEPTOS("DDESC").Total = total


                                End If

                            End If

                        End With
                    End With
                End With

            Catch ex As Exception
                MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Follows the same capture-or-count pattern for DIASX, using type 'X' absence rows in the
        ''' same date window.
        ''' </summary>
        Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try

                With mTRABAJADOR
                    With mCONCEPTOS
                        With mPERIODO

                            Dim total As Integer = 0

                            If mCONCEPTOS("DIASX").Capturado Then
                                mCONCEPTOS("DIASX").Total = mCONCEPTOS("DIASX").Cap1

                            Else

                                If gPARAMS02.PagoVigencia = "NO" Then
                                    Dim filtroausentismo As String
                                    Dim FI As Date, FF As Date

                                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                                        FI = .FechaCorteInicial : FF = .FechaCorteFinal
                                    Else
                                        FI = .FechaInicial : FF = .FechaFinal
                                    End If
                                    If mTRABAJADOR.FechaUltimoMov >= FI And mTRABAJADOR.FechaUltimoMov <= FF Then
                                        FI = mTRABAJADOR.FechaUltimoMov
                                    End If

                                    ' This filter differs from the DIASC and DDESC filters only in
                                    ' the type code 'X'.
                                    filtroausentismo = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FI, "dd/MM/yyyy") & "' and fha194<='" & Format(FF, "dd/MM/yyyy") & "') and (tipo ='X')"
                                    total = gdtAUSENTISMOSc.Select(filtroausentismo).Length
                                    mCONCEPTOS("DIASX").Total = total


                                End If

                            End If

                        End With
                    End With
                End With

            Catch ex As Exception
                MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Calcula los Dias de Vacaciones por medio de la consulta del 'gdtAUSENTISMOSc'
        ''' </summary>
        Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            ' Counts type 'V' rows into DVAC. Unlike the other counters, it has no capture check
            ' and no PagoVigencia condition, so it overwrites DVAC.Total every time it runs.
            Try

                With mTRABAJADOR
                    With mCONCEPTOS
                        With mPERIODO

                            Dim total As Integer = 0
                            Dim filtroausentismo As String


                            Dim FI As Date, FF As Date

                            ' Vacations choose their window from TipoCorteVacaciones rather than
                            ' TipoCorteAusentismo. The two windows can therefore differ.
                            If gPARAMS02.TipoCorteVacaciones = "A" Then
                                FI = .FechaCorteInicial : FF = .FechaCorteFinal
                            Else
                                FI = .FechaInicial : FF = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= FI And mTRABAJADOR.FechaUltimoMov <= FF Then
                                FI = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' The worker key and window are applied as in the other counters,
                            ' restricted to type 'V'.
                            filtroausentismo = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FI, "dd/MM/yyyy") & "' and fha194<='" & Format(FF, "dd/MM/yyyy") & "') and (tipo ='V')"
                            total = gdtAUSENTISMOSc.Select(filtroausentismo).Length
                            mCONCEPTOS("DVAC").Total = total


                        End With
                    End With
                End With

            Catch ex As Exception
                MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
            End Try

        End Function

        'Dias de Nomina (La resta de días de vacaciones)
        Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            ' Computes DNOM, the payroll days. A captured value is copied into both DNOM and DVIG.
            ' Otherwise PagoVigencia chooses the formula. Under "NO", the absence concepts are
            ' also capped and DAUS is rebuilt.
            Try

                Dim T As CLS_TRABAJADORc = mTRABAJADOR
                Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


                Dim DVAC As Integer = 0
                Dim A As Integer = 0

                Dim sep As Integer

                ' Capture sets DVIG as well, so a later DVIG calculation that checks its own
                ' capture flag will not see this value.
                If C("DNOM").Capturado = True Then
                    C("DNOM").Total = C("DNOM").Cap1
                    C("DVIG").Total = C("DNOM").Cap1
                Else


                    ' For "SI", DNOM starts as worked days minus vacation days.
                    If gPARAMS02.PagoVigencia = "SI" Then

                        C("DNOM").Total = T.DiasTrabajados - C("DVAC").Total
                        sep = C("DNOM").Total
                        ' DVAC and A are still zero in this branch, so this line adds SEPD to the
                        ' result. For example, 7 worked days, 1 vacation day and SEPD 1 give 7 - 1
                        ' + 1 = 7.
                        C("DNOM").Total = sep - (DVAC + A) + C("SEPD").Total


                    Else


                        ' For "NO", sep is worked days plus seventh days, and DVAC holds vacation
                        ' plus paid-permission days.
                        sep = CInt(T.DiasTrabajados + C("SEPD").Total)
                        DVAC = CInt(C("DVAC").Total + C("DIASC").Total)

                        A = CInt(C("DIASF").Total + C("DINCAP").Total + C("DIASM").Total + C("DIAST").Total + C("DIASO").Total + C("DIASP").Total + C("DIASR").Total + C("DIASS").Total)


                        ' DNOM is sep minus DVAC, floored at zero. For example, 7 worked days,
                        ' SEPD 1, DVAC 2 and DIASC 0 give 6.
                        C("DNOM").Total = sep - DVAC
                        If C("DNOM").Total < 0 Then C("DNOM").Total = 0


                        ' Each absence concept is capped at DNOM, so no single absence type
                        ' exceeds the payroll days. For example, DIASF 8 with DNOM 6 becomes 6.
                        C("DIASF").Total = IIf(C("DIASF").Total > C("DNOM").Total, C("DNOM").Total, C("DIASF").Total)
                        C("DINCAP").Total = IIf(C("DINCAP").Total > C("DNOM").Total, C("DNOM").Total, C("DINCAP").Total)
                        C("DIASM").Total = IIf(C("DIASM").Total > C("DNOM").Total, C("DNOM").Total, C("DIASM").Total)
                        C("DIAST").Total = IIf(C("DIAST").Total > C("DNOM").Total, C("DNOM").Total, C("DIAST").Total)
                        C("DIASO").Total = IIf(C("DIASO").Total > C("DNOM").Total, C("DNOM").Total, C("DIASO").Total)
                        C("DIASP").Total = IIf(C("DIASP").Total > C("DNOM").Total, C("DNOM").Total, C("DIASP").Total)
                        C("DIASR").Total = IIf(C("DIASR").Total > C("DNOM").Total, C("DNOM").Total, C("DIASR").Total)
                        C("DIASS").Total = IIf(C("DIASS").Total > C("DNOM").Total, C("DNOM").Total, C("DIASS").Total)

                        ' The capped totals are copied into Cap1, which replaces whatever was
                        ' captured before.
                        C("DIASF").Cap1 = C("DIASF").Total
                        C("DINCAP").Cap1 = C("DINCAP").Total
                        C("DIASM").Cap1 = C("DIASM").Total
                        C("DIAST").Cap1 = C("DIAST").Total
                        C("DIASO").Cap1 = C("DIASO").Total
                        C("DIASP").Cap1 = C("DIASP").Total
                        C("DIASR").Cap1 = C("DIASR").Total
                        C("DIASS").Cap1 = C("DIASS").Total

                        'DAUS--------

                        C("DAUS").Cap1 = C("DIASF").Cap1 + C("DIASO").Cap1 + C("DIASP").Cap1 + C("DIASR").Cap1 + C("DIASS").Cap1
                        C("DAUS").Total = C("DIASF").Total + C("DIASO").Total + C("DIASP").Total + C("DIASR").Total + C("DIASS").Total


                        ' This overwrites the five-concept DAUS.Total from the previous line with
                        ' a sum of all eight capped absence concepts. DAUS.Cap1 keeps the
                        ' five-concept sum.
                        C("DAUS").Total = C("DIASF").Total + C("DINCAP").Total + C("DIASM").Total + C("DIAST").Total + C("DIASO").Total + C("DIASP").Total + C("DIASR").Total + C("DIASS").Total

                    End If

                    ' The zero floor runs after both branches, so it also covers a negative "SI"
                    ' result.
                    If C("DNOM").Total < 0 Then C("DNOM").Total = 0


                End If

            Catch ex As Exception
                MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Splits concept 49 into exempt and taxed parts. The exempt limit is the minimum wage
        ''' times (DNOM + DPEND) days, truncated to a whole amount. The part of 49 up to that limit
        ''' is exempt.
        ''' </summary>
        Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try

                Dim T As CLS_TRABAJADORc = mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        Dim mLimite As Double
                        Dim Concepto As Object
                        Dim Dias As Integer
                        Dim SMGDF As Double

                        ' Dias uses the current DNOM and DPEND totals, so DNOM must already be
                        ' computed.
                        Dias = !DNOM.Total + !DPEND.Total
                        ' For example, a minimum wage of 100.50 and 7 days give 703.5, which is
                        ' truncated to 703 below.
                        SMGDF = GetSalarioMinimo_(T, mPERIODO) * Dias


                        'prevision social truncando salario minimo
                        SMGDF = Decimal.Truncate(SMGDF)


                        ' Each configured concept total is added onto whatever 49.Total already
                        ' holds. Running this method twice adds the concepts twice.
                        For Each Concepto In gPARAMS02.ConceptosPrevisionSocial
                            .Item("49").Total += mCONCEPTOS(Concepto).Total
                        Next



                        ' The limit is the smaller of 49.Total and SMGDF. For example, 49 at 900
                        ' against 703 gives an exempt amount of 703 and a taxed amount of 197.
                        mLimite = IIf(.Item("49").Total <= SMGDF, .Item("49").Total, SMGDF)
                        .Item("EX49").Total = mLimite
                        .Item("EXEN").Total += !EX49.Total
                        ' EXEN and PGR1 accumulate across concepts, so this method adds to their
                        ' totals rather than replacing them.
                        .Item("PGR1").Total += .Item("49").Total - !EX49.Total
                        .Item("49").Exento = mLimite
                        .Item("49").Gravado = .Item("49").Total - .Item("49").Exento

                    End With
                End With

            Catch ex As Exception
                MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
            End Try
        End Function

        'DIAS VACACIONES COMO SE CALCULABA, AHORA SE OBTIENE DEL EMPLEADO DIRECTAMENTE
        Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try


                Dim DVAC As Integer
                Dim T As CLS_TRABAJADORc = mTRABAJADOR
                Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                ' DIAS DE VACACIONES DEL TRABAJADOR

                If C("DVAC").Capturado Then

                    ' A captured value of zero leaves DVAC.Total as it was, instead of setting it
                    ' to 0.
                    If C("DVAC").Cap1 <> 0 Then
                        C("DVAC").Total = C("DVAC").Cap1

                    End If
                Else


                    ' Without a capture, the count comes from the worker's DiasVacaciones. A zero
                    ' or negative value also leaves DVAC.Total unchanged.
                    DVAC = T.DiasVacaciones

                    If DVAC > 0 Then

                        C("DVAC").Total = DVAC
                    End If
                End If

            Catch ex As Exception
                MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)

            End Try
        End Function


        ''' <summary>
        ''' Computes DVIG, the days in force, by subtracting vacation, paid-permission, rest and
        ''' DPXP days from the worker's worked days. Under PagoVigencia "NO" it also subtracts the
        ''' eight absence concepts. The result is floored at zero.
        ''' </summary>
        Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Dim T As CLS_TRABAJADORc
            Dim C As CLS_COLLECTION_CONCEPTOS
            Dim CantidadDias As Integer = 0
            Dim A As Integer = 0
            Try


                T = mTRABAJADOR
                C = mCONCEPTOS


                If C("DVIG").Capturado Then
                    C("DVIG").Total = C("DVIG").Cap1


                Else

                    ' CantidadDias is truncated to an integer by CInt. With the SEPD scaling
                    ' below, fractional totals are rounded at this point.
                    CantidadDias = CInt(C("DVAC").Total + C("DIASC").Total + C("DDESC").Total + C("DPXP").Total)

                    A = CInt(C("DIASF").Total + C("DINCAP").Total + C("DIASM").Total + C("DIAST").Total + C("DIASO").Total + C("DIASP").Total + C("DIASR").Total + C("DIASS").Total)

                    ' For example, 15 worked days minus (2 + 0 + 1 + 0) gives 12. With absences A
                    ' = 3 under "NO", the result is 9.
                    C("DVIG").Total = T.DiasTrabajados - CantidadDias

                    If gPARAMS02.PagoVigencia = "NO" Then

                        C("DVIG").Total -= A


                    End If


                    ' The floor keeps DVIG from going below zero when the listed days exceed the
                    ' worked days.
                    If C("DVIG").Total < 0 Then C("DVIG").Total = 0

                End If

            Catch ex As Exception
                MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & T.Clave.Trim & "): " & ex.Message)
            End Try


        End Function

        ''' <summary>
        ''' Derives seventh days as one sixth of the day counts. Cap1 is taken from DNOM and Total
        ''' from DVIG. When SEPD.Total is below 1, every absence, rest and vacation total of at
        ''' least 1 is scaled by 1.1666, values below 1 become 0, and DAUS is rebuilt from the eight
        ''' scaled absence concepts.
        ''' </summary>
        Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Dim T As CLS_TRABAJADORc
            Try
                Dim septimo As Object
                T = mTRABAJADOR


                With mCONCEPTOS
                    If gPARAMS02.PagoVigencia = "NO" Then
                        septimo = !DNOM.Total / 6
                    Else
                        septimo = !DVIG.Total / 6
                    End If
                    !SEPD.Cap1 = !DNOM.Total / 6
                    !SEPD.Total = !DVIG.Total / 6

                    ' SEPD.Total is below 1 exactly when DVIG.Total is below 6. For example, DIASF
                    ' 3 becomes 3.4998 here.
                    If !SEPD.Total < 1 Then

                        !DIASF.Total = IIf(!DIASF.Total >= 1, !DIASF.Total * 1.1666, 0)
                        !DINCAP.Total = IIf(!DINCAP.Total >= 1, !DINCAP.Total * 1.1666, 0)
                        !DIASM.Total = IIf(!DIASM.Total >= 1, !DIASM.Total * 1.1666, 0)
                        !DIAST.Total = IIf(!DIAST.Total >= 1, !DIAST.Total * 1.1666, 0)
                        !DIASO.Total = IIf(!DIASO.Total >= 1, !DIASO.Total * 1.1666, 0)
                        !DIASP.Total = IIf(!DIASP.Total >= 1, !DIASP.Total * 1.1666, 0)
                        !DIASR.Total = IIf(!DIASR.Total >= 1, !DIASR.Total * 1.1666, 0)
                        !DIASS.Total = IIf(!DIASS.Total >= 1, !DIASS.Total * 1.1666, 0)
                        !DIASC.Total = IIf(!DIASC.Total >= 1, !DIASC.Total * 1.1666, 0)

                        !DDESC.Total = IIf(!DDESC.Total >= 1, !DDESC.Total * 1.1666, 0)
                        !DIASX.Total = IIf(!DIASX.Total >= 1, !DIASX.Total * 1.1666, 0)
                        !DVAC.Total = IIf(!DVAC.Total >= 1, !DVAC.Total * 1.1666, 0)

                        !DAUS.Total = !DIASF.Total + !DINCAP.Total + !DIASM.Total + !DIAST.Total + !DIASO.Total + !DIASP.Total + !DIASR.Total + !DIASS.Total

                    End If

                End With

            Catch ex As Exception
                MessageBox.Show("c_SEPD_SeptimoDia (" & T.Clave.Trim & "): " & ex.Message)
            End Try
        End Function

        'dias Ausentismos 
        Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            ' Sets DAUS from a manual value when Cap1 is nonzero or the concept is flagged as
            ' captured. Otherwise it takes the worker's DiasAusentismo.
            Try
                Dim T As CLS_TRABAJADORc = mTRABAJADOR
                Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


                ' Modificado para que incluya los ausentismos del trabajador

                If C("DAUS").Cap1 <> 0 Or C("DAUS").Capturado Then

                    C("DAUS").Total = C("DAUS").Cap1

                Else
                    ' This replaces any DAUS total that an earlier method computed from the
                    ' concept sums.
                    C("DAUS").Total = T.DiasAusentismo

                End If

                Exit Function
            Catch ex As Exception
                MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Counts special-permission ('PE') rows from the worker's own absence table within the
        ''' nominal period, and stores the count in DPE.
        ''' </summary>
        Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Dim C As CLS_COLLECTION_CONCEPTOS
            Dim P As CLS_PERIODO
            Dim Ausentismos As Data.DataTable
            Dim Filtro As String
            Dim Dias As Integer
            Try
                Dim T As CLS_TRABAJADORc = mTRABAJADOR
                C = mCONCEPTOS
                P = mPERIODO

                ' Shows the period bounds in a message box before counting. A second box after the
                ' count adds the total.
                MessageBox.Show("FechaInicial : " & P.FechaInicial & "   FechaFinal : " & P.FechaFinal)

                ' When the worker returns no table, Dias stays 0 and DPE.Total is set to 0.
                Ausentismos = T.GetAusentismos()
                If Ausentismos IsNot Nothing Then
                    ' The dates use MM/dd/yyyy between # delimiters, which is the DataTable
                    ' expression syntax for date literals, and both bounds are inclusive.
                    Filtro = "(fecha_ausentismo>=#" & Format(P.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(P.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                    Dias = Ausentismos.Select(Filtro).Length
                End If

                MessageBox.Show("FechaInicial : " & P.FechaInicial & "   FechaFinal : " & P.FechaFinal & "  total: " & Dias)
                C("DPE").Total = Dias

            Catch ex As Exception
                MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Copies the worker's DiasDescanso straight into DDESC.Total, ignoring capture flags and
        ''' the period.
        ''' </summary>
        Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            Try
                mCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso

            Catch ex As Exception
                MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
            End Try

        End Function

    End Class

End Namespace
