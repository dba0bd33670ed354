' Per-worker payroll formulas that read and write named concept totals in one shared concept
' collection, keyed by codes such as DVIG, DIAS, PERC, DEDU, CHEQ and TOTA. Each method takes the
' worker, the period and the collection, and changes only collection entries and their capture
' fields. Many read totals that another method writes, so order matters: DIAS before DVIG, DVIG
' before DAUS and DINCAP subtract from it, day counts before the provisions, PERC and DEDU before
' CHEQ or TOTA, and those before the rounding step. Each method catches any exception and shows
' its message in a message box instead of raising it.
Imports System.Windows.Forms

Partial Public Class CLS_BRISAVAN : Implements I_FORMULARIO

    ''' <summary>
    ''' Rounds net pay to a whole unit and books the removed fraction as REDO, adding it to DEDU.
    ''' Cash workers are rounded on TOTA and everyone else on CHEQ, so CHEQ, TOTA and DEDU must
    ''' already be computed. Math.Round here rounds halves to even: a TOTA of 1234.56 becomes 1235
    ''' with REDO -0.44, and 1234.50 becomes 1234 with REDO 0.50.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                     ByVal mPERIODO As CLS_PERIODO,
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then

                    Dim TOT As Double = Math.Round(.Item("TOTA").Total, 0)
                    Dim REDO As Double = .Item("TOTA").Total - TOT
                    REDO = Math.Round(REDO, 2)
                    .Item("REDO").Total = REDO
                    .Item("TOTA").Total = TOT
                    ' REDO is added to DEDU rather than replacing it, so running this twice would
                    ' add it twice; c_DEDU_DEDUCCIONES_ rebuilds DEDU from scratch.
                    .Item("DEDU").Total += .Item("REDO").Total

                Else

                    Dim CHEQ As Double = Math.Round(.Item("CHEQ").Total, 0)
                    Dim REDO As Double = .Item("CHEQ").Total - CHEQ
                    REDO = Math.Round(REDO, 2)
                    .Item("REDO").Total = REDO
                    .Item("CHEQ").Total = CHEQ
                    .Item("DEDU").Total += .Item("REDO").Total

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Splits concept 49 into an exempt part capped at the minimum wage times the paid days, and a
    ''' taxable remainder. The cap is truncated to a whole number. For example, a minimum wage of
    ''' 100 over 15 days gives a cap of 1500; if 49 sums to 1800, EX49 is 1500 and 300 goes to PGR1
    ''' and to 49.Gravado.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                   ByVal mPERIODO As CLS_PERIODO,
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' Paid days are current days plus vacation days plus DPEND, so DVIG and
                        ' DIAS must already be set.
                        Dim DIAS_TOTAL As Integer = .Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total
                        Dim SALARIO_TOPE As Double = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * DIAS_TOTAL

                        SALARIO_TOPE = Decimal.Truncate(SALARIO_TOPE)
                        With mCONCEPTOS

                            For Each C As Object In gPARAMS02.ConceptosPrevisionSocial

                                ' 49 is not reset before this loop, so any amount already in 49 is
                                ' kept and the listed concepts are added on top.
                                .Item("49").Total += .Item(C).total

                            Next

                        End With

                        ' Takes the smaller of the accumulated 49 total and the cap; IIf evaluates
                        ' both arguments before choosing.
                        Dim EX_49 As Double = [IIf](.Item("49").Total <= SALARIO_TOPE, .Item("49").Total, SALARIO_TOPE)

                        .Item("EX49").Total = EX_49

                        ' EXEN and PGR1 are increased here, but c_EXEN_EXENTOS_NOMINA_ and
                        ' c_PGR1_PERCEPCION_GRAVADA_ overwrite them with fresh sums. Those sums
                        ' still include 49 through the Exento and Gravado values set below.
                        .Item("EXEN").Total += .Item("EX49").Total

                        .Item("PGR1").Total += (.Item("49").Total - .Item("EX49").Total)

                        .Item("49").Exento = EX_49

                        .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets vacation days (DIAS). A captured entry uses Cap1 only when it is nonzero. An uncaptured
    ''' entry uses the worker's DiasVacaciones only when it is positive. In either case a zero
    ''' leaves the previous DIAS total in place.
    ''' </summary>
    Public Function c_DIAS_DIAS_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DIAS").Capturado Then
                        If .Item("DIAS").Cap1 <> 0 Then
                            .Item("DIAS").Total = .Item("DIAS").Cap1
                        End If
                    Else
                        Dim DIAS_VACACIONES As Integer

                        DIAS_VACACIONES = mTRABAJADOR.DiasVacaciones

                        If DIAS_VACACIONES > 0 Then
                            .Item("DIAS").Total = DIAS_VACACIONES
                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes current worked days (DVIG) as days worked minus vacation days, unless a capture
    ''' overrides it. With PagoConfianza on and a worker type starting with "C", a fully worked 13-
    ''' or 14-day period, or a period of 15 or more with more than 15 days worked, is paid as 15
    ''' days. For example, 14 of 14 days with 2 vacation days gives 13.
    ''' </summary>
    Public Overridable Function c_DVIG_DIAS_TRABAJADOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim oTRABAJADOR As CLS_TRABAJADORc

        Try
            oTRABAJADOR = mTRABAJADOR
            With mPERIODO
                With mCONCEPTOS
                    ' A nonzero Cap1 or the Capturado flag takes the captured value as is, even
                    ' when Cap1 is zero.
                    If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                        .Item("DVIG").Total = .Item("DVIG").Cap1
                    Else
                        If gPARAMS02.PagoConfianza Then
                            If Mid(oTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then
                                If (mPERIODO.Dias = 13 And oTRABAJADOR.DiasTrabajados = 13) Or (mPERIODO.Dias = 14 And oTRABAJADOR.DiasTrabajados = 14) Then
                                    .Item("DVIG").Total = 15 - .Item("DIAS").Total
                                ElseIf mPERIODO.Dias >= 15 And oTRABAJADOR.DiasTrabajados > 15 Then
                                    .Item("DVIG").Total = 15 - .Item("DIAS").Total
                                Else
                                    ' Confidence workers who don't meet either full-period case,
                                    ' such as 10 of 15 days, fall back to actual days worked.
                                    .Item("DVIG").Total = oTRABAJADOR.DiasTrabajados - .Item("DIAS").Total
                                End If
                            Else
                                .Item("DVIG").Total = oTRABAJADOR.DiasTrabajados - .Item("DIAS").Total
                            End If
                        Else
                            .Item("DVIG").Total = oTRABAJADOR.DiasTrabajados - .Item("DIAS").Total
                        End If
                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets absence days (DAUS). A captured entry adds Cap1 to the worker's recorded absences and
    ''' takes only Cap1 off DVIG, so DVIG must already be computed. Otherwise DAUS is just the
    ''' recorded absences and DVIG is left unchanged.
    ''' </summary>
    Public Function c_DAUS_DIAS_AUSENTISMO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Copies the worker's rest days into DDESC with no capture override.
    ''' </summary>
    Public Function c_DDESC_DIAS_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR

                mCONCEPTOS.Item("DDESC").Total = mTRABAJADOR.DiasDescanso

            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets disability days the same way as absences. A captured Cap1 replaces the total and is
    ''' taken off DVIG. Otherwise the worker's recorded disability days are used and DVIG is left as
    ''' it is.
    ''' </summary>
    Public Function c_DINCAP_DIAS_INCAPACIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Seniority counts completed anniversaries plus one. A hire in December
                ' followed by a period ending the next January gives seniority 1.
                Dim Antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                ' Stays 0 when no factor row matches, so AGUI is then written as 0.
                Dim Aguinaldo As Double
                ' The factor table is filtered by worker type, with single quotes doubled to keep
                ' the filter expression valid, and by the seniority value compared as a quoted
                ' literal. Only the first matching row is used.
                Dim FACTOR() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & Antiguedad & "'")

                If FACTOR.Length > 0 Then
                    ' The yearly bonus days are prorated over 365 and applied to paid days at the
                    ' daily wage. For example, 15 bonus days, 15 paid days and a wage of 200 give
                    ' 15/365*15*200 ≈ 123.29.
                    Aguinaldo = CInt(FACTOR(0)("dias_aguinaldo")) / 365 * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If

                .Item("AGUI").Total = Aguinaldo

            End With

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Accrues the vacation provision exactly like the bonus provision, with seniority as completed
    ''' years plus one. It uses the dias_vacaciones column of the same factor row and writes 0 to
    ''' PVAC when no row matches.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim Antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim Vacaciones As Double
                Dim FACTOR() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & Antiguedad & "'")

                If FACTOR.Length > 0 Then
                    ' For example, 12 vacation days, 15 paid days and a wage of 200 give
                    ' 12/365*15*200 ≈ 98.63.
                    Vacaciones = CInt(FACTOR(0)("dias_vacaciones")) / 365 * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If

                .Item("PVAC").Total = Vacaciones

            End With

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Accrues SAR as 2% of the integrated daily wage over the period's days minus absences. It
    ''' reads the DAUS total, so c_DAUS_DIAS_AUSENTISMO_ must run first. For example, a wage of 300
    ''' over 15 days with 1 absence gives 300*14*0.02 = 84.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        Dim DIAS_AUSENTISMO As Integer = .Item("DAUS").Total
                        Dim SAR As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - DIAS_AUSENTISMO) * 0.02

                        .Item("SAR").Total = SAR
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds PERC from zero as the sum of every concept of type "P" whose Totaliza flag is set.
    ''' Running it more than once gives the same result as long as the other totals are unchanged.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                .Item("PERC").Total = 0

                For Each oCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                    With oCONCEPTO
                        If .TipoConcepto.Trim = "P" And .Totaliza Then
                            mCONCEPTOS.Item("PERC").Total += .Total
                        End If
                    End With
                Next
            End With
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds DEDU from zero as the sum of every "D" concept with Totaliza set. This replaces any
    ''' REDO added earlier, so the rounding step has to run after it.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                .Item("DEDU").Total = 0

                For Each oCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                    With oCONCEPTO
                        If .TipoConcepto.Trim = "D" And .Totaliza Then
                            mCONCEPTOS.Item("DEDU").Total += .Total
                        End If
                    End With
                Next

            End With
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Net pay for card or cheque workers is PERC minus DEDU. For any other payment type CHEQ is
    ''' left unchanged.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                If UCase(.TipoPago.Trim) = "TARJETA" Or UCase(.TipoPago.Trim) = "CHEQUE" Then
                    With mCONCEPTOS
                        .Item("CHEQ").Total = .Item("PERC").Total - .Item("DEDU").Total
                    End With
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For card or cheque workers, CHEQ1 is PERC minus concepts 51, 59 and 65 and the rounding
    ''' REDO. It reads REDO, so its value depends on whether rounding has already run.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                If UCase(.TipoPago.Trim) = "TARJETA" Or UCase(.TipoPago.Trim) = "CHEQUE" Then
                    With mCONCEPTOS
                        .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                    End With
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Net pay for cash workers is PERC minus DEDU, written to TOTA. Other payment types leave TOTA
    ''' unchanged.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR

                If UCase(.TipoPago.Trim) = "EFECTIVO" Then
                    With mCONCEPTOS
                        .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                    End With
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Replaces EXEN with the sum of the Exento part of every concept in the collection, with no
    ''' filter on type or Totaliza.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim Exento As Double = 0

                For Each oCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                    Exento += oCONCEPTO.Exento
                Next

                .Item("EXEN").Total = Exento

            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds PGR1, PGR2 and PGR3 by summing the Gravado part of each concept into the group
    ''' chosen by its Reglamento value. Concepts with any other Reglamento value are not counted.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim PGR1, PGR2, PGR3 As Double
                PGR1 = 0 : PGR2 = 0 : PGR3 = 0

                For Each oCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                    Select Case oCONCEPTO.Reglamento
                        Case 80 : PGR1 += oCONCEPTO.Gravado
                        Case 86 : PGR2 += oCONCEPTO.Gravado
                        Case 79 : PGR3 += oCONCEPTO.Gravado
                    End Select
                Next

                .Item("PGR1").Total = PGR1
                .Item("PGR2").Total = PGR2
                .Item("PGR3").Total = PGR3

            End With
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Accumulates 2%SN as the listed percepcion totals times the payroll tax rate in gPARAMS02.
    ''' Only concepts of type "P" are counted, and each must be in Conceptos2pSn, have a nonzero
    ''' total and have Totaliza set.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim val As String
                .Item("2%SN").Total = 0

                For Each oCONCEPTO As CLS_CONCEPTO In mCONCEPTOS

                    With oCONCEPTO

                        ' Wrapping the key in commas makes "1" match only the key "1" and not part
                        ' of "10". For example, the list "01, 02,03," becomes ",01,02,03," and
                        ' contains ",02,".
                        val = "," & .Clave.Trim & ","

                        ' Matches the whole key between commas in the list with its spaces
                        ' removed, so each key in Conceptos2pSn
                        ' must be followed by a comma, including the last one.
                        If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), val) And .TipoConcepto.Trim = "P" And .Total <> 0 And .Totaliza Then

                            mCONCEPTOS.Item("2%SN").Total += .Total * gPARAMS02._2PorcientoSobreNomina

                        End If

                    End With

                Next

            End With
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Used for a worker who is not calculated. It copies the disability, vacation and absence days
    ''' from the worker record and sets net pay to zero: CHEQ for card or cheque, TOTA for any other
    ''' payment type.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                .Item("DIAS").Total = mTRABAJADOR.DiasVacaciones
                .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = 0
                Else
                    .Item("TOTA").Total = 0
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the foreign-currency concept 01A, then derives 61 and 50 from it. Both derived
    ''' values are written back as captured incidents, so a later run picks them up from Cap1.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    Dim DiasMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    Dim DiasLaborados As Integer = DiasMes - .Item("50").Total
                    Dim TotalDivisa As Double

                    ' All three captures of 01A at zero skips everything, so 61 and 50 keep
                    ' whatever totals they already had.
                    If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then

                        ' Cap1 is converted with the exchange rate only when Cap2 is also nonzero;
                        ' otherwise a nonzero Cap3 is taken as the amount. With only Cap1 set, the
                        ' 01A total is left unchanged and TotalDivisa stays 0. For example, Cap1
                        ' 100 at a rate of 20 gives 2000 and a TotalDivisa of 1000.
                        If .Item("01A").Cap1 <> 0 AndAlso .Item("01A").Cap2 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                            TotalDivisa = .Item("01A").Total / 2
                        ElseIf .Item("01A").Cap3 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap3
                            TotalDivisa = .Item("01A").Total / 2
                        End If

                        'PARA LAS ULTIMAS TRES QUINCENAS DEL AÑO
                        If .Item("61").Cap1 <> 0 Then
                            .Item("61").Total = .Item("61").Cap1
                        ElseIf .Item("61").Cap2 <> 0 Then
                            .Item("61").Total = .Item("61").Cap2
                        ElseIf .Item("61").Cap3 <> 0 Then
                            .Item("61").Total = .Item("61").Cap3
                        Else
                            ' The first nonzero capture of 61 wins. Failing that, 61 is half of
                            ' 01A minus 65A, for example 1000 - 150 = 850. It is then stored as a
                            ' captured Cap1 and recorded as an incident for the worker.
                            .Item("61").Total = TotalDivisa - .Item("65A").Total
                            .Item("61").Cap1 = .Item("61").Total
                            .Item("61").Capturado = True
                            .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                        End If

                        If .Item("50").Cap1 <> 0 Then
                            ' Cap1 of 50 is overwritten with itself minus CHEQ, so each run
                            ' through this branch lowers the stored capture again.
                            .Item("50").Cap1 = (.Item("50").Cap1 - .Item("CHEQ").Total)
                            .Item("50").Total = .Item("50").Cap1
                            .Item("50").Capturado = True
                            .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        ElseIf .Item("50").Cap2 <> 0 Then
                            .Item("50").Total = .Item("50").Cap2
                        ElseIf .Item("50").Cap3 <> 0 Then
                            .Item("50").Total = .Item("50").Cap3
                        Else
                            ' With no capture, 50 is 61 minus CHEQ, for example 850 - 300 = 550.
                            ' It is saved as Cap1, so the next run takes the Cap1 branch above.
                            .Item("50").Cap1 = .Item("61").Total - .Item("CHEQ").Total
                            .Item("50").Total = .Item("50").Cap1
                            .Item("50").Capturado = True
                            .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

End Class
