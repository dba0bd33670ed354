' Computes payroll perception concepts 41A through 44Z for one worker by reading and writing
' entries of the shared concept collection passed in, keyed by concept code. Each routine first
' honours captured values (Capturado with Cap1..Cap3), otherwise derives the amount from worker,
' period, other concepts, annual accumulations or balances. It then sets Exento/Gravado and often
' adds to running totals such as PGR1, PSGR or EX44 with +=, so running a routine twice double
' counts. Several routines read or overwrite concepts that others fill (40B, 44, 44A, 28, 54, 71),
' so call order matters. Errors are shown in a MessageBox and swallowed, leaving any updates
' already made.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_VTA
    Implements I_FORMULARIO
#Region "DECLARACION DE CONCEPTO"


    ''' <summary>
    ''' Attendance bonus: takes a captured amount, adds a month-end amount for some positions of
    ''' company "012", mirrors the result into 53E and adds it to PGR1 as fully taxable.
    ''' </summary>
    Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS

                '*****CALCULO DEL PREMIO DE ASISTENCIA **********
                If .Item("41A").Capturado Then
                    ' Cap2 wins over Cap1 when it is non-zero; if the concept is not captured,
                    ' Total keeps whatever value it already held.
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If

                '------------------------------------------------------------
                '*********COSTO DIRECTO COMPAÑIA TAXI ***************
                '----------------------------------------------------------
                With mTRABAJADOR
                    ' The bonus below is only added on the month-end period. Mid is 1-based, so
                    ' for a position key "ABCD605X" Mid(…,5,3) gives "605" and adds 100. The three
                    ' code groups don't overlap, so at most one addition applies per call.
                    If .ClaveCompania.Trim = "012" And
                        mPERIODO.IsMesFin Then
                        '---------------  GERENTE DE CUENTA -----------------
                        If Mid(.ClavePuesto.Trim, 5, 3) = "605" Or _
                            Mid(.ClavePuesto.Trim, 5, 3) = "615" Or _
                                Mid(.ClavePuesto.Trim, 5, 3) = "623" Then
                            ' Added on top of any captured amount rather than replacing it.
                            mCONCEPTOS.Item("41A").Total += 100
                        End If
                        '---------------  GERENTE DE AREA -----------------
                        If Mid(.ClavePuesto.Trim, 5, 3) = "610" Or _
                            Mid(.ClavePuesto.Trim, 5, 3) = "628" Then
                            mCONCEPTOS.Item("41A").Total += 150
                        End If
                        '---------------  EJECUTIVO DE CUENTA -----------------
                        If Mid(.ClavePuesto.Trim, 5, 3) = "612" Or _
                            Mid(.ClavePuesto.Trim, 5, 3) = "613" Or _
                              Mid(.ClavePuesto.Trim, 5, 3) = "616" Or _
                               Mid(.ClavePuesto.Trim, 5, 3) = "601" Or _
                               Mid(.ClavePuesto.Trim, 5, 3) = "607" Or _
                               Mid(.ClavePuesto.Trim, 5, 3) = "608" Then
                            mCONCEPTOS.Item("41A").Total += 80
                        End If
                    End If
                End With

                '-----------------------------------------------------------
                '************* PREMIO DE ASISTENCIA PGR *******************
                '-----------------------------------------------------------
                .Item("53E").Total = .Item("41A").Total

                ' PGR1 is a running sum that other concept routines in this class also add to, so
                ' each routine must run once per calculation.
                .Item("PGR1").Total += .Item("41A").Total

                ' The whole amount is treated as taxable: Gravado always equals Total here.
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Perfect attendance: captured Cap1, or for company "005" branch "005" the captured Cap1 of
    ''' concept 40B; the result goes to PGR1 as fully taxable.
    ''' </summary>
    Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    '*****CALCULO DEL Asistencia Perfecta **********
                    If mCONCEPTOS.Item("41B").Capturado Then
                        ' Only Cap1 is used for this concept; Cap2 and Cap3 are ignored.
                        mCONCEPTOS.Item("41B").Total = mCONCEPTOS.Item("41B").Cap1
                    Else
                        '-------- compa;ia NUTRICIONAL -----------
                        If .ClaveCompania.Trim = "005" And
                           .ClaveSucursal.Trim = "005" Then
                            ' Reads the captured value of 40B, not its Total, so it depends on 40B
                            ' having been captured. In every other uncaptured case Total is left
                            ' unchanged.
                            mCONCEPTOS.Item("41B").Total = mCONCEPTOS.Item("40B").Cap1
                        End If
                    End If

                End With
                .Item("PGR1").Total += .Item("41B").Total
                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Attendance bonus paid in daily salaries; also copies the amount into concept 40B (total,
    ''' exempt, taxable) in both the captured and the eligible uncaptured case.
    ''' </summary>
    Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                With mTRABAJADOR

                    '*****CALCULO DEL Asistencia Perfecta **********
                    If mCONCEPTOS.Item("41C").Capturado Then
                        ' Cap1 is a number of days: Cap1 = 2 with SueldoDiario 400 gives 800.
                        mCONCEPTOS.Item("41C").Total = mCONCEPTOS.Item("41C").Cap1 * .SueldoDiario
                        ' Overwrites 40B completely, so any 40B value set earlier in the
                        ' calculation is replaced.
                        mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("41C").Total
                        mCONCEPTOS.Item("40B").Exento = 0
                        mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento
                    Else
                        If .ClaveCompania.Trim = "002" And
                           .CategoriaFactor = "S" And
                           (.TipoTrabajador.Trim = "SNA" Or .TipoTrabajador.Trim = "SPA") And
                            (.ClaveDepartamento.Trim = "304" Or .ClaveDepartamento.Trim = "1022") Then
                            ' Eligible workers get one daily salary by default, removed by the
                            ' check below.
                            mCONCEPTOS.Item("41C").Total = .SueldoDiario
                            ' The bonus is lost if DAUS differs from DIASO or DIASR is non-zero.
                            ' Example: DAUS 2, DIASO 2, DIASR 0 keeps it; DAUS 3, DIASO 2 gives a
                            ' difference of 1 and sets Total to 0.
                            If mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIASO").Total <> 0 Or mCONCEPTOS.Item("DIASR").Total <> 0 Then
                                mCONCEPTOS.Item("41C").Total = 0

                            End If
                            mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("41C").Total
                            mCONCEPTOS.Item("40B").Exento = 0
                            mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento
                        End If
                    End If


                End With
                ' When not captured and not eligible, the existing 41C Total is still added to
                ' PGR1.
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Productivity bonus: captured Cap1 or the existing Total, added to PGR1 as fully taxable.
    ''' </summary>
    Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                '*****CALCULO DEL PREMIO DE ASISTENCIA **********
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
    ''' <summary>
    ''' Sales productivity: same pattern as 41D, captured Cap1 or existing Total, added to PGR1 and
    ''' fully taxable.
    ''' </summary>
    Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                '*****CALCULO DEL PREMIO DE ASISTENCIA **********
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

    ''' <summary>
    ''' Savings fund: uses a captured amount or computes salary × adjusted days × rate, caps it,
    ''' splits exempt/taxable against a yearly ceiling, feeds PSGR, and can reduce concept 13 for
    ''' some workers of company "001". MOD_CALCULO "F" is treated separately.
    ''' </summary>
    Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                       ByVal MOD_CALCULO As String)

        Dim nUMA As Double
        Dim tOPExento As Double
        Dim sALDOACUMULADO As Double
        Dim vacacionesNoIncidentes As Double = 0
        Dim diasVacacionesCalculo As Double = 0
        Dim diasSalario As Double = 0
        Dim fondoAhorro As Double = 0


        Try
            With mPERIODO
                Dim wTrab = mTRABAJADOR
                Dim wConceptos = mCONCEPTOS
                Dim wAnuales = mANUALES

                ' IIf evaluates both branches. nUMA uses the AplicaUma text "SI" and limite uses
                ' the Exento_UMA flag; each picks between the UMA and the minimum wage
                ' independently.
                nUMA = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim limite As Double = IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                vacacionesNoIncidentes = wConceptos.Item("DVAC").Total
                ' In mode "F", DVAC days are left out of both the cap and the days count.
                If MOD_CALCULO = "F" Then
                    vacacionesNoIncidentes = 0
                End If
                ' Cap base: ten times the monthly value at 13 %, converted below to a per-day
                ' amount times the days paid. With nUMA 100 the base is 100×30×10×0.13 = 3900,
                ' i.e. 130 per day, so 15 days gives 1950.
                sALDOACUMULADO = (nUMA * 30 * 10) * 0.13
                sALDOACUMULADO = (sALDOACUMULADO / 30) * (wConceptos.Item("DNOM").Total + vacacionesNoIncidentes + wConceptos.Item("SEPD").Total + wConceptos.Item("DPEND").Total + wConceptos.Item("DIASO").Total)
                ' Exempt ceiling uses limite the same way, minus what EX42 already accumulated
                ' this period; it is clamped at 0 so the exempt part never goes negative.
                tOPExento = (limite * 30 * 10) * 0.13
                tOPExento = tOPExento - wAnuales.Item("EX42").AcumuladoMensual
                tOPExento = IIf((tOPExento <= 0), 0, tOPExento)
                Dim diasNatDEL_mes = .Dias

                'FONDO DE AHORRO
                If mCONCEPTOS.Item("42").Capturado Then
                    ' A captured zero is honoured as zero, not replaced by the formula. In this
                    ' branch the whole captured amount becomes exempt and the caps below are not
                    ' applied.
                    If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                        ' si tiene captura la tomamos como correcta.
                        mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                        fondoAhorro = mCONCEPTOS.Item("42").Total
                    Else
                        fondoAhorro = 0
                        mCONCEPTOS.Item("42").Total = fondoAhorro
                    End If

                    ' In mode "F", unless the concept is flagged IsFiniquito, the fund is wiped
                    ' and the capture flag cleared, so Exento also ends at 0.
                    If MOD_CALCULO = "F" And Not mCONCEPTOS.Item("42").IsFiniquito Then
                        fondoAhorro = 0
                        mCONCEPTOS.Item("42").Cap1 = fondoAhorro
                        mCONCEPTOS.Item("42").Cap2 = fondoAhorro
                        mCONCEPTOS.Item("42").Cap3 = fondoAhorro
                        mCONCEPTOS.Item("42").Total = fondoAhorro
                        mCONCEPTOS.Item("42").Capturado = False
                    End If
                    wConceptos.Item("42").Exento = fondoAhorro
                Else
                    ' The parameter list must be comma-delimited with commas at both ends:
                    ' ",304,1022," matches department "304" through ",304,". A match exits before
                    ' any 42, EX42 or PSGR value is written.
                    If InStr(gPARAMS02.NoPagaFondoDepto, "," + wTrab.ClaveDepartamento.Trim + ",", CompareMethod.Binary) Then
                        Exit Function
                    End If

                    If InStr(gPARAMS02.NoPagaFondoPuesto, "," + wTrab.ClavePuesto.Trim + ",", CompareMethod.Binary) Then
                        Exit Function
                    End If
                    'codigo de la razon de los dias

                    Dim DIAS_trab = wConceptos.Item("DVIG").Total + vacacionesNoIncidentes + wConceptos.Item("SEPD").Total + wConceptos.Item("DPEND").Total
                    ' Days counted for the formula: vacation (if included), DIASC, DPEND and SEPD,
                    ' minus DAUS less DIASO. Example: DVIG 15, DIASC 2, DAUS 3, DIASO 1 gives 15 +
                    ' 2 − 2 = 15, clamped at 0.
                    diasVacacionesCalculo = vacacionesNoIncidentes + wConceptos.Item("DIASC").Total + wConceptos.Item("DPEND").Total + wConceptos.Item("SEPD").Total
                    diasSalario = wConceptos.Item("DAUS").Total - wConceptos.Item("DIASO").Total
                    DIAS_trab = wConceptos.Item("DVIG").Total + diasVacacionesCalculo - diasSalario
                    If DIAS_trab <= 0 Then DIAS_trab = 0

                    Dim tasa As Double
                    ' Rate is chosen by the first character of the worker type: "S" uses
                    ' FondoAhorroSp, anything else FondoAhorroCp.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        tasa = gPARAMS02.FondoAhorroSp
                    Else
                        tasa = gPARAMS02.FondoAhorroCp
                    End If
                    ' Example: SueldoDiario 500, 15 days, rate 0.13 gives 975.
                    fondoAhorro = wTrab.SueldoDiario * DIAS_trab * tasa
                    ' Cap1 keeps the day count, not the amount.
                    wConceptos.Item("42").Cap1 = DIAS_trab
                    wConceptos.Item("42").Total = fondoAhorro


                    If MOD_CALCULO = "F" And Not mCONCEPTOS.Item("42").IsFiniquito Then
                        fondoAhorro = 0
                        mCONCEPTOS.Item("42").Cap1 = fondoAhorro
                        mCONCEPTOS.Item("42").Cap2 = fondoAhorro
                        mCONCEPTOS.Item("42").Cap3 = fondoAhorro
                        mCONCEPTOS.Item("42").Total = fondoAhorro
                        mCONCEPTOS.Item("42").Capturado = False
                    End If

                    ' The amount is capped at the per-day ceiling, then Exento is the smaller of
                    ' the amount and the remaining yearly ceiling. Example: fund 975, ceiling 600
                    ' gives Exento 600 and 375 taxable.
                    If fondoAhorro > sALDOACUMULADO Then fondoAhorro = sALDOACUMULADO
                    If fondoAhorro > tOPExento Then
                        wConceptos.Item("42").Exento = tOPExento
                    Else
                        wConceptos.Item("42").Exento = fondoAhorro
                    End If

                End If


                ' Rewrites Total with the capped amount, replacing the uncapped value stored
                ' earlier.
                wConceptos.Item("42").Total = fondoAhorro
                wConceptos.Item("EX42").Total = wConceptos.Item("42").Exento
                ' Only the taxable part (Total minus exempt) is added to PSGR.
                wConceptos.Item("PSGR").Total += wConceptos.Item("42").Total - wConceptos.Item("EX42").Total

                ' This runs after PSGR was increased above, and that increase is undone
                ' here.
                If .TipoNomina = 6 Then
                    wConceptos.Item("PSGR").Total -= wConceptos.Item("42").Total - wConceptos.Item("EX42").Total
                    ' Clearing 42 and EX42 here makes the company "001" step below subtract
                    ' nothing from concept 13.
                    wConceptos.Item("42").Total = 0
                    wConceptos.Item("EX42").Total = 0
                    wConceptos.Item("42").Exento = 0
                    wConceptos.Item("42").Gravado = 0
                End If


                ' Rows are looked up by worker key; apostrophes are doubled so the key can sit
                ' inside the quoted DataTable.Select filter.
                If wTrab.ClaveCompania.Trim = "001" Then
                    ' --------------------- CXP ----------------------
                    Dim results() As DataRow
                    results = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & wTrab.Clave.Trim.Replace("'", "''") & "'")
                    Dim compEJECUTIVOS As Boolean = False
                    If results.Length > 0 Then
                        ' A missing row or a DBNull COMP_EJECUTIVA both mean the deduction below
                        ' is not applied.
                        compEJECUTIVOS = IIf(Not IsDBNull(results(0).Item("COMP_EJECUTIVA")), results(0).Item("COMP_EJECUTIVA"), False)
                    End If
                    If compEJECUTIVOS AndAlso wConceptos.Item("13").Total > 0 Then

                        ' Only runs when concept 13 is positive; its total is reduced by the fund
                        ' and made fully taxable.
                        wConceptos.Item("13").Total -= wConceptos.Item("42").Total
                        wConceptos.Item("13").Exento = 0
                        wConceptos.Item("13").Gravado = wConceptos.Item("13").Total - wConceptos.Item("13").Exento

                    End If
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Savings fund interest: takes the first non-zero of Cap1, Cap2, Cap3 when captured, otherwise
    ''' keeps Total. Exento and Gravado are both forced to 0 and nothing is added to PGR1.
    ''' </summary>
    Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS.Item("42A")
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

    ''' <summary>
    ''' Fuel vouchers: captured Cap1 or existing Total, added to PGR1 and fully taxable. Concept 43
    ''' is also written by p_43_LiquidacionFondoAhorroTrabajador, so whichever runs last sets its
    ''' Total.
    ''' </summary>
    Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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

    ''' <summary>
    ''' Worker savings refund: first non-zero capture, or the balance of "54" when no capture
    ''' exists, which is then made fully exempt and added to EX44.
    ''' </summary>
    Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS.Item("44")
                ' On the captured path Exento, Gravado and EX44 are not touched.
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
                    ' When no "54" balance exists Total stays as it was.
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = .Total
                        .Gravado = 0

                        ' EX44 is shared with p_44A, which adds the company refund too, so it ends
                        ' as the sum of both exempt refunds.
                        mCONCEPTOS.Item("EX44").Total += .Total
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Company savings refund: same logic as p_44 using balance "54A", also accumulating into EX44.
    ''' </summary>
    Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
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
                    If mSALDOS.Item("54A") IsNot Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = .Total
                        .Gravado = 0

                        mCONCEPTOS.Item("EX44").Total += .Total
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Worker fund settlement for concept 43: first non-zero capture, otherwise the annual
    ''' accumulation of 54 minus half of concept 71.
    ''' </summary>
    Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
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
                    ' Division binds before subtraction: AcumuladoAnual 1000 and 71 Total 200 give
                    ' 1000 − 100 = 900. Exento and Gravado are not set here.
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Company fund settlement for concept 43A, using the same capture order and the same 54/71
    ''' formula as p_43_LiquidacionFondoAhorroTrabajador.
    ''' </summary>
    Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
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
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Combined savings fund settlement: totals 44, 44A and 28 into 44Z unless captured, then
    ''' zeroes those three so the amount only appears once. It must run after the routines that fill
    ''' 44, 44A and 28.
    ''' </summary>
    Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        ' If all three captures are 0, Total becomes 0.
                        .Item("44Z").Total = .Item("44Z").Cap3
                    Else
                        .Item("44Z").Total = 0
                    End If

                Else
                    ' Example: 44 = 500, 44A = 500, 28 = 100 gives 44Z = 1100.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                ' Zeroed even on the captured path, so the source concepts are cleared whatever
                ' 44Z ends up with; EX44 is left as accumulated.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0
                '-------------------------------------
                '   TOPE EXENTO SIN EXCEDENTE 
                .Item("44Z").Exento = 0
                ' Both parts stay 0, so 44Z carries no exempt or taxable split of its own.
                .Item("44Z").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function

#End Region


End Class
