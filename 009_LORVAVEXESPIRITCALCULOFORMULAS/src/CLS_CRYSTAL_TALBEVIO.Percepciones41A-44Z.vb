' Computes the Total, Exento and Gravado fields of the concept entries 41A through 44Z in the
' shared mCONCEPTOS collection, for the mTRABAJADOR and mPERIODO passed in, as part of the partial
' class CLS_CRYSTAL_TALBEVIO. Most methods follow one pattern: a captured value (Capturado with
' Cap1, Cap2, Cap3) wins. Otherwise a rule based on worker keys, other concept totals, mSALDOS or
' gPARAMS02 fills Total, and several methods then add the result to the group entries PGR1 or
' PSGR. The methods read entries that other calls write, so call order matters: 40B, DNOM, DVAC,
' DAUS, DIASO, 13, 71, 44, 44A and 28 must already hold their values when they are read here, and
' p_44Z zeroes 44, 44A and 28 after summing them. Every method traps exceptions by showing a
' MessageBox and returning, so any changes made before the failure stay in the collection.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_CRYSTAL_TALBEVIO

    Implements I_FORMULARIO

#Region "GRUPO COMPENSACION"


    ''' <summary>
    ''' Sets 41A from its captured value, using a nonzero Cap2 in place of Cap1; when 41A is not
    ''' captured, Total keeps the value it already had. For company "012" in a period where IsMesFin
    ''' is true, it then adds a fixed amount chosen by characters 5 to 7 of the trimmed ClavePuesto,
    ''' on top of any captured value. The final total is copied into 53E and added to PGR1, and the
    ''' whole amount is Gravado.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try


            With mCONCEPTOS

                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If

                'PREMIO DE ASISTENCIA DE NO ADMINISTRATIVOS
                If mTRABAJADOR.ClaveCompania.Trim = "012" And mPERIODO.IsMesFin Then
                    ' Mid is 1-based, so "ABCD605X" yields "605" and adds 100. A ClavePuesto
                    ' shorter than five characters yields an empty string and matches none of the
                    ' three groups. The groups do not overlap, so at most one amount is added.
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "605" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "615" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "623" Then
                        .Item("41A").Total += 100
                    End If
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "610" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "628" Then
                        .Item("41A").Total += 150
                    End If
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "612" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "613" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "616" Or _
                    Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "601" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "607" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "608" Then
                        .Item("41A").Total += 80
                    End If
                End If

                'una parte del premio de asistencia
                .Item("53E").Total = .Item("41A").Total

                ' PGR1 is accumulated, not assigned, so each call adds 41A again to whatever PGR1
                ' already holds.
                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0
                ' Exento is forced to 0 first, so Gravado always equals Total; 41B, 41C, 41D, 41E
                ' and p_43_ValesGasolina_ follow the same rule.
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fills 41B from Cap1 when it is captured. Otherwise only company "005" with branch "005" gets
    ''' a value, copied from the Cap1 of entry 40B, and every other case leaves Total unchanged. The
    ''' result is added to PGR1 and is fully Gravado.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS

                If .Item("41B").Capturado Then
                    .Item("41B").Total = .Item("41B").Cap1
                ElseIf mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then '--SOLO PLANTA
                    ' Reads 40B.Cap1, not the 40B.Total that p_41C writes, so this branch does not
                    ' depend on p_41C having run first.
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

    ''' <summary>
    ''' Computes 41C either from captured days times SueldoDiario or, for a narrow group of workers,
    ''' as one SueldoDiario that any shortfall cancels. It mirrors the result into entry 40B as a
    ''' fully Gravado amount. When neither branch applies, 40B is left untouched and 41C keeps its
    ''' previous Total. In all cases 41C is added to PGR1.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                If .Item("41C").Capturado Then
                    ' Cap1 is treated as a count of days: Cap1 = 2 with SueldoDiario = 400 gives
                    ' 800, which is also written to 40B.
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario

                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

                ElseIf mTRABAJADOR.ClaveCompania.Trim = "002" _
                And mTRABAJADOR.CategoriaFactor = "S" _
                And (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") _
                And (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then

                    ' The award is a single day of SueldoDiario, before the shortfall check below.
                    .Item("41C").Total = mTRABAJADOR.SueldoDiario

                    ' Any difference between DAUS and DIASO, or any nonzero DIASR, cancels the
                    ' award. DAUS 3 with DIASO 3 and DIASR 0 keeps it, while DAUS 1 with DIASO 0
                    ' sets 41C to 0. The test is <> 0, so a negative difference also cancels it.
                    If (.Item("DAUS").Total - .Item("DIASO").Total) <> 0 _
                        Or (.Item("DIASR").Total) <> 0 Then
                        .Item("41C").Total = 0
                    End If

                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

                End If

                ' Added to PGR1 on every path, including when 41C kept its previous value; 40B
                ' itself is not added here.
                .Item("PGR1").Total += .Item("41C").Total

                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento


            End With

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses the captured Cap1 as 41D when Capturado is set, otherwise keeps the existing Total,
    ''' then adds it to PGR1 and marks it fully Gravado.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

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
    ''' Applies the 41D pattern to entry 41E: the captured Cap1 or the existing Total is added to
    ''' PGR1, with Exento 0 so Gravado equals Total.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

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

#Region "PRESTACIONES"


    ''' <summary>
    ''' Computes entry 42 and its Exento part EX42, either from a captured amount or as SueldoDiario
    ''' times counted days times a percentage, capped by ceilings derived from UMA_Diario or
    ''' SalarioMinimoDf. The portion above Exento is added to PSGR. MOD_CALCULO "F" drops the DVAC
    ''' days and clears 42 unless the entry IsFiniquito. TipoNomina 6 clears the result afterwards.
    ''' For company "001", the amount is subtracted from concept 13 when the worker's row in
    ''' gdtDATOsEXTRAS has COMP_EJECUTIVA set.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                     ByVal MOD_CALCULO As String)

        Dim dblDIAS_SALARIO_MINIMO As Double
        Dim dblDIAS_SALARIO_MINIMO_EXENTO As Double
        Dim dblTopeActual As Double

        Dim cdblPROMEDIO_VACACION As Double

        Try

            With mPERIODO

                With mTRABAJADOR

                    With mCONCEPTOS
                        ' The daily values for the ceiling and for the Exento ceiling are chosen
                        ' independently: AplicaUma is compared with the string "SI", while
                        ' Exento_UMA is used as a boolean.
                        dblDIAS_SALARIO_MINIMO = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        dblDIAS_SALARIO_MINIMO_EXENTO = IIf(mCONCEPTOS("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        cdblPROMEDIO_VACACION = .Item("DVAC").Total
                        If MOD_CALCULO = "F" Then
                            cdblPROMEDIO_VACACION = 0
                        End If


                        ' Ceiling = daily value × 30 × 10 × 0.13, then prorated by the counted
                        ' days. A daily value of 100 gives 3900, i.e. 130 per day, so 15 counted
                        ' days give a ceiling of 1950.
                        dblTopeActual = dblDIAS_SALARIO_MINIMO * 30 * 10 * 0.13
                        dblTopeActual = (dblTopeActual / 30) * (.Item("DNOM").Total + _
                                                                cdblPROMEDIO_VACACION + _
                                                                    .Item("SEPD").Total + _
                                                                        .Item("DPEND").Total + _
                                                                            .Item("DIASO").Total)
                        Dim dblTopeExento As Double
                        ' The Exento ceiling is the same full amount without prorating. It is
                        ' reduced by what EX42 already accumulated in the month and floored at 0
                        ' below: 3900 with 3000 accumulated leaves 900, and 4000 accumulated
                        ' leaves 0.
                        dblTopeExento = dblDIAS_SALARIO_MINIMO_EXENTO * 30 * 10 * 0.13
                        dblTopeExento -= mANUALES("EX42").AcumuladoMensual

                        'se limita a cero
                        dblTopeExento = IIf(dblTopeExento <= 0, 0, dblTopeExento)

                        ' Only Case Else exists, so the block runs for every value of Dias.
                        Select Case mPERIODO.Dias

                            Case Else

                                Dim dblTotalDiasAdicionales As Double
                                Dim dblDiasAjuste As Double
                                Dim dblDiasProcesoNomina As Double

                                Dim DIAS_FALTANTES As Double

                                Dim dblPorcentaje As Double
                                ' On the captured path, Total takes Cap1, or 0 when Cap1 is 0.
                                ' That whole amount becomes Exento with neither ceiling applied,
                                ' so nothing is added to PSGR for it.
                                If mCONCEPTOS("42").Capturado Then

                                    If mCONCEPTOS("42").Cap1 <> 0 Then
                                        mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                                        dblDiasAjuste = mCONCEPTOS("42").Total
                                    Else
                                        dblDiasAjuste = 0
                                        mCONCEPTOS("42").Total = dblDiasAjuste
                                    End If


                                    ' In MOD_CALCULO "F", a captured 42 not marked IsFiniquito is
                                    ' discarded: all Cap values and Total are zeroed and Capturado
                                    ' is cleared, so a later call treats the entry as not
                                    ' captured.
                                    If (MOD_CALCULO = "F" And Not mCONCEPTOS("42").IsFiniquito) Then
                                        dblDiasAjuste = 0
                                        mCONCEPTOS("42").Cap1 = dblDiasAjuste
                                        mCONCEPTOS("42").Cap2 = dblDiasAjuste
                                        mCONCEPTOS("42").Cap3 = dblDiasAjuste
                                        mCONCEPTOS("42").Total = dblDiasAjuste
                                        mCONCEPTOS("42").Capturado = False
                                    End If

                                    .Item("42").Exento = dblDiasAjuste

                                Else

                                    ' InStr returns a position, and any nonzero position counts as
                                    ' True. The key is wrapped in commas, so a list entry matches
                                    ' only when it is bounded by commas on both sides, including
                                    ' the first and last entries. Exit Function here skips every
                                    ' later step and leaves 42 and EX42 with their previous
                                    ' values.
                                    If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then Exit Function
                                    If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then Exit Function

                                    dblTotalDiasAdicionales = .Item("DVIG").Total + cdblPROMEDIO_VACACION + .Item("SEPD").Total + .Item("DPEND").Total
                                    dblDiasProcesoNomina = cdblPROMEDIO_VACACION + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total
                                    DIAS_FALTANTES = .Item("DAUS").Total - .Item("DIASO").Total

                                    ' Counted days = DVIG + DVAC (when used) + DIASC + DPEND +
                                    ' SEPD − (DAUS − DIASO), floored at 0 below. For example, DVIG
                                    ' 15 with DAUS 2 and the rest 0 gives 13.
                                    dblTotalDiasAdicionales = .Item("DVIG").Total + dblDiasProcesoNomina - DIAS_FALTANTES

                                    If dblTotalDiasAdicionales <= 0 Then
                                        dblTotalDiasAdicionales = 0
                                    End If


                                    ' A TipoTrabajador starting with "S" takes FondoAhorroSp; any
                                    ' other, including an empty one, takes FondoAhorroCp.
                                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                        dblPorcentaje = gPARAMS02.FondoAhorroSp
                                    Else
                                        dblPorcentaje = gPARAMS02.FondoAhorroCp
                                    End If

                                    ' Example: SueldoDiario 500 × 13 days × 0.1 = 650 before the
                                    ' ceilings.
                                    dblDiasAjuste = (mTRABAJADOR.SueldoDiario * dblTotalDiasAdicionales * dblPorcentaje)

                                    ' Cap1 stores the counted days, not an amount, while Total
                                    ' holds the amount; Total is overwritten again after the
                                    ' ceilings.
                                    .Item("42").Cap1 = dblTotalDiasAdicionales
                                    .Item("42").Total = dblDiasAjuste

                                    ' Applies the captured path's discard rule after the
                                    ' computation, so MOD_CALCULO "F" yields zeros for an entry
                                    ' not marked IsFiniquito.
                                    If (MOD_CALCULO = "F" And Not mCONCEPTOS("42").IsFiniquito) Then
                                        dblDiasAjuste = 0
                                        mCONCEPTOS("42").Cap1 = dblDiasAjuste
                                        mCONCEPTOS("42").Cap2 = dblDiasAjuste
                                        mCONCEPTOS("42").Cap3 = dblDiasAjuste
                                        mCONCEPTOS("42").Total = dblDiasAjuste
                                        mCONCEPTOS("42").Capturado = False
                                    End If

                                    ' Total is capped by the prorated ceiling, and Exento is the
                                    ' smaller of the capped amount and the remaining Exento
                                    ' ceiling. 650 against a ceiling of 1950 with 900 remaining
                                    ' gives Exento 650; with 400 remaining, Exento is 400 and 250
                                    ' lies above it.
                                    If dblDiasAjuste > dblTopeActual Then
                                        dblDiasAjuste = dblTopeActual
                                    End If

                                    If dblDiasAjuste > dblTopeExento Then
                                        .Item("42").Exento = dblTopeExento
                                    Else
                                        .Item("42").Exento = dblDiasAjuste
                                    End If
                                End If

                                ' EX42 mirrors Exento, so PSGR receives Total − EX42, which is 250
                                ' in the last example above.
                                .Item("42").Total = dblDiasAjuste
                                .Item("EX42").Total = .Item("42").Exento


                                .Item("PSGR").Total += (.Item("42").Total - .Item("EX42").Total)

                        End Select

                        ' Runs after the PSGR update, so it clears the 42 and EX42 fields but not
                        ' the amount already added to PSGR.
                        If mPERIODO.TipoNomina = 6 Then
                            .Item("42").Total = 0
                            .Item("EX42").Total = 0
                            .Item("42").Exento = 0
                            .Item("42").Gravado = 0
                        End If

                        If mTRABAJADOR.ClaveCompania.Trim = "001" Then
                            Dim drDatosExtras As DataRow()
                            Dim blnCompEjecutiva As Boolean
                            ' Single quotes in the key are doubled so the DataTable.Select filter
                            ' stays a valid string literal; only the first matching row is read.
                            drDatosExtras = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                            blnCompEjecutiva = False
                            If drDatosExtras.Length > 0 Then
                                ' A DBNull COMP_EJECUTIVA, or no matching row, counts as False.
                                blnCompEjecutiva = IIf(Not IsDBNull(drDatosExtras(0)("COMP_EJECUTIVA")), drDatosExtras(0)("COMP_EJECUTIVA"), False)
                            End If
                            ' Concept 13 is reduced by the final 42 Total, which is already zero
                            ' for TipoNomina 6, and becomes fully Gravado; no floor is applied to
                            ' the result.
                            If blnCompEjecutiva AndAlso .Item("13").Total > 0 Then
                                .Item("13").Total -= .Item("42").Total
                                .Item("13").Exento = 0
                                .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                            End If
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try

        ' Returns Nothing whether or not an exception was caught, so callers get no status back.
        Return Nothing

    End Function

    ''' <summary>
    ''' When captured, sets 42A to the first nonzero of Cap1, Cap2 and Cap3 (or 0); otherwise it
    ''' keeps its Total. Exento and Gravado are both set to 0, and the amount is not added to PGR1
    ''' or PSGR.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS("42A")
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
    ''' Takes only three parameters, unlike the others. A captured Cap1 replaces Total, which is
    ''' then added to PGR1 as fully Gravado. Entry 43 is also written by
    ''' p_43_LiquidacionFondoAhorroTrabajador, so whichever runs later sets its final Total.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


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
    ''' Sets 44 to the first nonzero captured value. When 44 is not captured, it takes the Saldo of
    ''' mSALDOS entry "54" if that entry exists; with neither, Total is unchanged. Exento and
    ''' Gravado are both 0, and p_44Z later folds this Total into 44Z.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                         ByVal mPERIODO As CLS_PERIODO,
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS("44")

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
                ElseIf mSALDOS("54") IsNot Nothing Then
                    .Total = mSALDOS("54").Saldo
                End If

                .Exento = 0
                .Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Mirrors p_44 for entry 44A, reading mSALDOS entry "54A"; p_44Z also consumes and zeroes this
    ''' Total.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                      ByVal mPERIODO As CLS_PERIODO,
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS("44A")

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
                ElseIf mSALDOS("54A") IsNot Nothing Then
                    .Total = mSALDOS("54A").Saldo
                End If

                .Exento = 0
                .Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fills entry 43 from the first nonzero captured value, or otherwise from the yearly
    ''' accumulation of 54 less half of 71's Total as it stands when called: 8000 − 1000 / 2 = 7500.
    ''' Exento, Gravado and PGR1 are not touched here.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                         ByVal mPERIODO As CLS_PERIODO,
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS("43")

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
                    .Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same capture precedence as p_43_LiquidacionFondoAhorroTrabajador but writes entry
    ''' 43A; Exento and Gravado are left as they were.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                      ByVal mPERIODO As CLS_PERIODO,
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS("43A")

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
                    ' Same formula as concept 43, but based on 54A. Example: 12000 − 3000 / 2
                    ' = 10500.
                    .Total = mCONCEPTOS("54A").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets 44Z either from the first nonzero captured value or as the sum of 44, 44A and 28, then
    ''' zeroes those three sources in every case. Unlike the other capture chains, when all three
    ''' Cap values are 0 the previous Total of 44Z is kept. Example: 44 = 5000, 44A = 5000 and 28 =
    ''' 200 give 10200. Because the sources are cleared, a second uncaptured call sets 44Z to 0, so
    ''' 44 and 44A must be computed before this runs.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    .Item("44Z").Total = .Item("44").Total + _
                                         .Item("44A").Total + _
                                         .Item("28").Total
                End If

                ' Clearing happens even when 44Z was captured, so the captured value replaces the
                ' three source amounts rather than adding to them.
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
