' Computes the payroll perception concepts 41A through 44Z for one worker, writing amounts into a
' shared concept collection that each function reads and updates by concept key. Each function
' checks whether the concept was captured by hand (Capturado with Cap1 to Cap3); if not, it
' derives a default from the worker, the period, other concepts or balances. It then splits the
' total into Exento and Gravado, and many functions also add the taxable amount to the running
' accumulators PGR1 or PSGR. Several functions copy values into or out of other keys (53E, 40B,
' EX42, EX44, EX44A, 44Z), so the order in which the caller runs them changes the results. Any
' exception is shown in a MessageBox and then swallowed, which leaves the concepts as they were
' when it failed.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.NOM_DB.CLS_LAYOUT


Partial Public Class CLS_IXLEDOR

    Implements I_FORMULARIO

#Region "Percepciones Gravables"

    Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' When not captured, Total keeps whatever value the concept already had, and the
            ' month-end bonuses below are added on top of that value.
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim PERIODO As CLS_PERIODO = mPERIODO
                If .Item("41A").Capturado Then
                    ' A nonzero Cap2 takes priority over Cap1, so Cap1 is used only when Cap2 is
                    ' zero.
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If

                ' The bonus applies only to company 012 in the period flagged as month end, and it
                ' keys on the three characters at positions 5 to 7 of the trimmed position key.
                ' For example, a key whose characters 5 to 7 are "610" adds 150.
                If TRABAJADOR.ClaveCompania.Trim = "012" And PERIODO.IsMesFin Then

                    ' The three code groups share no codes, so at most one of these bonuses is
                    ' added.
                    If Mid(TRABAJADOR.ClavePuesto.Trim, 5, 3) = "605" Or
                       Mid(TRABAJADOR.ClavePuesto.Trim, 5, 3) = "615" Or
                       Mid(TRABAJADOR.ClavePuesto.Trim, 5, 3) = "623" Then
                        .Item("41A").Total += 100
                    End If
                    If Mid(TRABAJADOR.ClavePuesto.Trim, 5, 3) = "610" Or
                      Mid(TRABAJADOR.ClavePuesto.Trim, 5, 3) = "628" Then
                        .Item("41A").Total += 150
                    End If
                    If Mid(TRABAJADOR.ClavePuesto.Trim, 5, 3) = "612" Or
                       Mid(TRABAJADOR.ClavePuesto.Trim, 5, 3) = "613" Or
                       Mid(TRABAJADOR.ClavePuesto.Trim, 5, 3) = "616" Or
                      Mid(TRABAJADOR.ClavePuesto.Trim, 5, 3) = "601" Or
                      Mid(TRABAJADOR.ClavePuesto.Trim, 5, 3) = "607" Or
                      Mid(TRABAJADOR.ClavePuesto.Trim, 5, 3) = "608" Then
                        .Item("41A").Total += 80
                    End If
                End If

                ' 53E is overwritten with the final 41A amount, bonus included, so anything that
                ' reads 53E must run after this function.
                .Item("53E").Total = .Item("41A").Total

                .Item("PGR1").Total += .Item("41A").Total
                ' 41A is fully taxable: Exento is forced to zero, so Gravado equals Total.
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function

    Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                ' A captured value wins. Otherwise, only company 005 with branch 005 copies the
                ' captured Cap1 of concept 40B. For any other worker Total stays as it was.
                If .Item("41B").Capturado Then
                    .Item("41B").Total = .Item("41B").Cap1
                ElseIf TRABAJADOR.ClaveCompania.Trim = "005" And TRABAJADOR.ClaveSucursal.Trim = "005" Then
                    .Item("41B").Total = .Item("40B").Cap1
                End If

                .Item("PGR1").Total += .Item("41B").Total
                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try
    End Function

    Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                ' Cap1 is read as a number of days and priced at the daily salary. For example,
                ' Cap1 = 2 and SueldoDiario = 300 gives 600. Both branches mirror the amount into
                ' 40B as fully taxable, but only 41C is added to PGR1.
                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * TRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                ElseIf TRABAJADOR.ClaveCompania.Trim = "002" And
                       TRABAJADOR.CategoriaFactor = "S" And
                       (TRABAJADOR.TipoTrabajador.Trim = "SNA" Or TRABAJADOR.TipoTrabajador.Trim = "SPA") And
                       (TRABAJADOR.ClaveDepartamento.Trim = "304" Or TRABAJADOR.ClaveDepartamento.Trim = "1022") Then
                    .Item("41C").Total = TRABAJADOR.SueldoDiario
                    ' The day's salary is dropped to zero unless DAUS equals DIASO and DIASR is
                    ' zero. For example, DAUS = 1 and DIASO = 0 leaves a difference of 1, so 41C
                    ' becomes 0.
                    If Not (.Item("DAUS").Total - .Item("DIASO").Total = 0) Or Not (.Item("DIASR").Total = 0) Then
                        .Item("41C").Total = 0
                    End If
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try
    End Function

    Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Only a captured Cap1 sets the amount; otherwise the existing Total is passed
                ' through and counted as fully taxable.
                If .Item("41D").Capturado Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If
                .Item("PGR1").Total += .Item("41D").Total
                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Same pattern as 41D: a captured Cap1 or the existing Total is added to PGR1 and
                ' marked fully taxable.
                If .Item("41E").Capturado Then
                    .Item("41E").Total = .Item("41E").Cap1
                End If
                .Item("PGR1").Total += .Item("41E").Total
                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Percepcion Exenta"

    ''' <summary>
    ''' MOD_CALCULO "F" marks a calculation in which only concepts flagged IsFiniquito keep a
    ''' savings-fund amount. Non-finiquito concepts are zeroed and un-captured in both branches.
    ''' </summary>
    Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)

        Dim PFondoAhorro, ImporteExcedente, TopeExento As Double
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim CONCEPTOS, ANUALES As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Dim DiasAporte As Double
        Dim DiasAporteEmpresa As Double = 0
        Dim DiasDescontar As Double = 0
        Try

            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            ANUALES = mANUALES
            ' The daily base for the per-period exempt cap comes from the concept's AplicaUma
            ' flag. The base for the monthly limit uses the separate Exento_UMA flag, so the two
            ' caps can use different bases.
            Dim TopeGravable As Double = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim TopeExentoIMSS As Double = IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            DiasAporte = CONCEPTOS.Item("DVAC").Total
            If MOD_CALCULO = "F" Then
                DiasAporte = 0
            End If
            ' The base times 30 × 10 × 0.13 equals 39 times the base. It is then prorated by day
            ' count. For example, base 100 gives 3900, and 15 counted days give 3900 / 30 × 15 =
            ' 1950.
            TopeExento = TopeGravable * 30 * 10 * 0.13
            TopeExento = TopeExento / 30 * (CONCEPTOS.Item("DNOM").Total + DiasAporte +
                        CONCEPTOS.Item("SEPD").Total + CONCEPTOS.Item("DPEND").Total +
                        CONCEPTOS.Item("DIASO").Total)

            ' Monthly exempt room is 39 times its base, less the exempt amount already accumulated
            ' this month in EX42, floored at zero. For example, 3900 − 3000 leaves 900.
            ImporteExcedente = TopeExentoIMSS * 30 * 10 * 0.13
            ImporteExcedente -= ANUALES.Item("EX42").AcumuladoMensual
            ImporteExcedente = IIf(ImporteExcedente <= 0, 0, ImporteExcedente)
            DiasAporteEmpresa = PERIODO.Dias

            ' A captured amount skips both the exclusion lists and the caps. Its whole value
            ' becomes Exento, so it adds nothing to PSGR.
            If mCONCEPTOS.Item("42").Capturado Then
                If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                    mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                    PFondoAhorro = mCONCEPTOS.Item("42").Total
                Else
                    PFondoAhorro = 0
                    mCONCEPTOS.Item("42").Total = PFondoAhorro
                End If

                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                    PFondoAhorro = 0
                    mCONCEPTOS.Item("42").Cap1 = PFondoAhorro
                    mCONCEPTOS.Item("42").Cap2 = PFondoAhorro
                    mCONCEPTOS.Item("42").Cap3 = PFondoAhorro
                    mCONCEPTOS.Item("42").Total = PFondoAhorro
                    mCONCEPTOS.Item("42").Capturado = False

                End If
                CONCEPTOS.Item("42").Exento = PFondoAhorro
            Else
                ' The department and position lists are searched as comma-delimited text with the
                ' key wrapped in commas, so "30" never matches ",304,". An entry is found only
                ' when a comma stands on each side of it. A match leaves function 42 entirely,
                ' skipping the payroll-type and company 001 steps below as well.
                If InStr(gPARAMS02.NoPagaFondoDepto, "," & TRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                    Exit Function
                End If
                If InStr(gPARAMS02.NoPagaFondoPuesto, "," & TRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                    Exit Function
                End If
                DiasAporteEmpresa = CONCEPTOS.Item("DVIG").Total + DiasAporte + CONCEPTOS.Item("SEPD").Total + CONCEPTOS.Item("DPEND").Total
                ' DiasAporte still holds the vacation days (DVAC) here, or zero in mode "F". It is
                ' then reused for DAUS minus DIASO.
                DiasDescontar = DiasAporte + CONCEPTOS.Item("DIASC").Total + CONCEPTOS.Item("DPEND").Total + CONCEPTOS.Item("SEPD").Total
                DiasAporte = CONCEPTOS.Item("DAUS").Total - CONCEPTOS.Item("DIASO").Total 'Variable utilizada para no hacer otra
                ' The company contribution days are the valid days plus the deducted days, minus
                ' the net absences. For example, DVIG 15, DiasDescontar 0, DAUS 2 and DIASO 0 give
                ' 13 days.
                DiasAporteEmpresa = CONCEPTOS.Item("DVIG").Total + DiasDescontar - DiasAporte

                If DiasAporteEmpresa <= 0 Then
                    DiasAporteEmpresa = 0

                End If

                ' Worker types starting with "S" use the FondoAhorroSp rate and all others use
                ' FondoAhorroCp. For example, 300 salary × 13 days × a 0.05 rate gives 195.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    PFondoAhorro = gPARAMS02.FondoAhorroSp
                Else
                    PFondoAhorro = gPARAMS02.FondoAhorroCp
                End If
                PFondoAhorro = TRABAJADOR.SueldoDiario * DiasAporteEmpresa * PFondoAhorro

                ' Cap1 records the computed day count and not an amount, even though the concept
                ' is not marked as captured.
                CONCEPTOS.Item("42").Cap1 = DiasAporteEmpresa
                CONCEPTOS.Item("42").Total = PFondoAhorro
                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                    PFondoAhorro = 0
                    mCONCEPTOS.Item("42").Cap1 = PFondoAhorro
                    mCONCEPTOS.Item("42").Cap2 = PFondoAhorro
                    mCONCEPTOS.Item("42").Cap3 = PFondoAhorro
                    mCONCEPTOS.Item("42").Total = PFondoAhorro
                    mCONCEPTOS.Item("42").Capturado = False

                End If

                ' The cap replaces PFondoAhorro itself, so the Total written below is limited to
                ' the prorated cap and not only the exempt part.
                If PFondoAhorro > TopeExento Then
                    PFondoAhorro = TopeExento
                End If

                ' Exento is the smaller of the capped amount and the remaining monthly room.
                If PFondoAhorro > ImporteExcedente Then
                    CONCEPTOS.Item("42").Exento = ImporteExcedente
                Else
                    CONCEPTOS.Item("42").Exento = PFondoAhorro
                End If

            End If
            ' Both branches finish here. EX42 mirrors the exempt part, and only the non-exempt
            ' remainder is added to PSGR.
            CONCEPTOS.Item("42").Total = PFondoAhorro
            CONCEPTOS.Item("EX42").Total = CONCEPTOS.Item("42").Exento
            CONCEPTOS.Item("PSGR").Total += CONCEPTOS.Item("42").Total - CONCEPTOS.Item("EX42").Total


            'Comun en Fiscal y Sindicalizada

            With mCONCEPTOS

                ' Payroll type 6 clears every 42 figure after PSGR has already been incremented
                ' above.
                If PERIODO.TipoNomina = 6 Then
                    .Item("42").Total = 0
                    .Item("EX42").Total = 0
                    .Item("42").Exento = 0
                    .Item("42").Gravado = 0
                End If

                If TRABAJADOR.ClaveCompania.Trim = "001" Then
                    ' Single quotes in the worker key are doubled so the DataTable.Select filter
                    ' expression stays valid. Only the first matching row is read, and a DBNull
                    ' COMP_EJECUTIVA counts as False.
                    Dim implementos() As DataRow = MOD_TABLAS.gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                    Dim competenciaEjecutiva As Boolean = False
                    If implementos.Length > 0 Then
                        competenciaEjecutiva = IIf(Not IsDBNull(implementos(0).Item("COMP_EJECUTIVA")), implementos(0).Item("COMP_EJECUTIVA"), False)
                    End If

                    ' For executive-competence workers with a positive concept 13, the
                    ' savings-fund total is taken out of 13, and what remains of 13 becomes fully
                    ' taxable.
                    If competenciaEjecutiva AndAlso .Item("13").Total > 0 Then
                        .Item("13").Total -= .Item("42").Total
                        .Item("13").Exento = 0
                        .Item("13").Gravado = .Item("13").Total - .Item("13").Exento

                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

    Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("42A")
                ' A captured concept takes the first nonzero of Cap1, Cap2 and Cap3, or zero if
                ' all are zero. Uncaptured, Total is left as it was. Exento and Gravado are zeroed
                ' in every case.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
                .Exento = 0
                .Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try

    End Function

#End Region

#Region "Percepciones Gravables"

    ''' <summary>
    ''' This function writes concept key 43, the same key written by
    ''' p_43_LiquidacionFondoAhorroTrabajador, so whichever runs later sets its Total.
    ''' </summary>
    Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("43").Capturado Then
                    .Item("43").Total = .Item("43").Cap1
                End If
                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try
    End Function

    Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("44")
                ' A captured value uses the first nonzero Cap. Otherwise Total takes the balance
                ' stored under key 54 when that balance exists; when it is absent, Total is left
                ' unchanged.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                    End If

                End If
                ' The whole returned amount is exempt, and EX44 mirrors it for later use.
                mCONCEPTOS.Item("EX44").Total = .Total
                .Exento = .Total
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("44A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Same rule as concept 44, but using the balance stored under key 54A.
                    If Not mSALDOS.Item("54A") Is Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                    End If

                End If
                ' EX44A mirrors the amount, which is entirely exempt.
                mCONCEPTOS.Item("EX44A").Total = .Total
                .Exento = .Total
                .Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

    Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("43")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' The default is the annual accumulation of 54 less half of concept 71's
                    ' total. For example, 5000 − 800 / 2 = 4600. Exento and Gravado are not set
                    ' here.
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            ' The captured rule is the same as for concept 43: the first nonzero Cap, else zero.
            With mCONCEPTOS.Item("43A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' This uses the same formula as the worker share: the annual accumulation
                    ' of 54A less half of concept 71.
                    .Total = mCONCEPTOS.Item("54A").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

    Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' With all three Caps at zero, a captured 44Z keeps its previous Total, because
                ' this branch has no Else.
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' Uncaptured, 44Z collects 44, 44A and 28. p_44 and p_44A must therefore run
                    ' first, since their totals are read here before being cleared.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If

                ' Clearing the source totals keeps the amounts from being counted twice, but their
                ' Exento values and EX44 and EX44A are left unchanged.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0

                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
