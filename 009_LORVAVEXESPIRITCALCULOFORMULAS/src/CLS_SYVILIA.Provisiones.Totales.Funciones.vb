' Computes one worker's payroll concepts: provisions, perception and deduction totals, net pay by
' payment type, exempt and taxable splits, the 2% payroll tax and foreign-currency amounts. Every
' function reads and writes the Total of entries in the shared concept collection, looked up by
' code, so call order matters. DAUS, DVIG, DVAC and DPEND must be filled before the provisions,
' PERC and DEDU before CHEQ and TOTA, and EXEN before EXDED/EXNDE. Any exception is caught and
' shown in a message box, so the target concept keeps its old or partly updated value.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_SYVILIA
    Implements I_FORMULARIO


    ''' <summary>
    ''' Infonavit provision is 5% of the integrated salary times the period's days minus absence
    ''' days (DAUS). Example: SueldoIntegrado 300, Dias 15, DAUS 2 gives 300 × 13 × 0.05 = 195. DAUS
    ''' is held in an Integer, so any fraction in its total is rounded away before the subtraction.
    ''' </summary>
    Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim no_dias As Integer
                no_dias = .Item("DAUS").Total
                .Item("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - no_dias) * (5 / 100)
            End With
        Catch ex As Exception
            ' On error PINFP is not assigned and keeps whatever total it had before.
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Aguinaldo provision takes the yearly aguinaldo days from the seniority row for the worker's
    ''' type and year count, prorates them over 365, and multiplies by the days counted (DVIG + DVAC
    ''' + DPEND) and the daily salary. Example: 15 aguinaldo days, 15 counted days, SueldoDiario 200
    ''' gives 15/365 × 15 × 200 ≈ 123.29.
    ''' </summary>
    Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim diff As Integer
                Dim proav As Double
                ' The year count is the number of completed years of service plus 1, so someone
                ' still in the first year of service gets 1.
                diff = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                ' The filter matches CLAVE_FACTOR to the trimmed worker type and antiguedad to the
                ' year count, both as quoted text; if several rows match, only the first is used.
                Dim rows As DataRow() = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & diff & "'")
                ' When no row matches, proav keeps its default of 0, so PROAG is set to 0 rather
                ' than left unchanged.
                If rows.Length > 0 Then
                    ' The / operator divides in floating point, so 15/365 is kept as a fraction
                    ' and not truncated to 0.
                    proav = CInt(rows(0)("dias_aguinaldo")) / 365 * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If
                .Item("PROAG").Total = proav
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same formula and lookup as the PROAG provision but the result goes to AGUI; the two are
    ''' separate copies, so a change to one does not reach the other.
    ''' </summary>
    Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim diff As Integer
                Dim proav As Double
                diff = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim rows As DataRow() = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & diff & "'")
                If rows.Length > 0 Then
                    proav = CInt(rows(0)("dias_aguinaldo")) / 365 * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If
                .Item("AGUI").Total = proav
            End With
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Vacation provision uses dias_vacaciones from the seniority row with the same proration.
    ''' Example: 6 vacation days, 15 counted days, SueldoDiario 200 gives 6/365 × 15 × 200 ≈ 49.32;
    ''' no matching row sets PVAC to 0.
    ''' </summary>
    Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim diff As Integer
                Dim pvac As Double
                diff = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim rows As DataRow() = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & diff & "'")
                If rows.Length > 0 Then
                    pvac = CInt(rows(0)("dias_vacaciones")) / 365 * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If
                .Item("PVAC").Total = pvac
            End With
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Vacation premium is the vacation provision scaled by porcentaje_prima, which is stored as a
    ''' percentage and divided by 100. Example: 6 days, 25 percent, 15 counted days, SueldoDiario
    ''' 200 gives 49.32 × 0.25 ≈ 12.33.
    ''' </summary>
    Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim prv As Double
            With mCONCEPTOS
                Dim diff As Integer
                diff = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim rows As DataRow() = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & diff & "'")
                If rows.Length > 0 Then
                    Dim dv As Integer = CInt(rows(0)("dias_vacaciones"))
                    Dim pp As Double = CDbl(rows(0)("porcentaje_prima"))
                    prv = (dv / 365) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (pp / 100)
                End If
                .Item("PROPV").Total = prv
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' SAR provision uses the same base as the Infonavit one but at 2%. Example: 300 × (15 − 2) ×
    ''' 0.02 = 78.
    ''' </summary>
    Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim sar As Double
            With mCONCEPTOS
                Dim no_dias As Integer
                no_dias = .Item("DAUS").Total
                sar = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - no_dias) * (2 / 100)
                .Item("SAR").Total = sar
            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' PERC is reset to 0 first so that running the calculation again does not add on top of an
    ''' earlier sum. Then the total of every concept of type "P" whose Totaliza flag is set is added
    ''' in.
    ''' </summary>
    Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTO As CLS_CONCEPTO
            mCONCEPTOS.Item("PERC").Total = 0.0#
            For Each cCONCEPTO In mCONCEPTOS
                If cCONCEPTO.TipoConcepto.Trim = "P" And cCONCEPTO.Totaliza Then
                    mCONCEPTOS.Item("PERC").Total += cCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Mirrors the perception sum for type "D" concepts into DEDU, again starting from 0 on every
    ''' call.
    ''' </summary>
    Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTO As CLS_CONCEPTO
            mCONCEPTOS.Item("DEDU").Total = 0.0#
            For Each cCONCEPTO In mCONCEPTOS
                If cCONCEPTO.TipoConcepto.Trim = "D" And cCONCEPTO.Totaliza Then
                    mCONCEPTOS.Item("DEDU").Total += cCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Net pay for card or cheque payment (trimmed, case-insensitive) is PERC minus DEDU; any other
    ''' payment type leaves CHEQ untouched. PERC and DEDU must already be summed.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function
    Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    ' Unlike CHEQ, this net amount subtracts only concepts 51, 59, 65 and REDO
                    ' from PERC, not the whole DEDU total.
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cash net pay goes to TOTA with the same PERC minus DEDU formula, only when the payment type
    ''' is EFECTIVO.
    ''' </summary>
    Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' EXEN is the sum of Exento over every concept in the collection, with no filter on type or
    ''' Totaliza. It is built in a local so the result is written once at the end.
    ''' </summary>
    Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTO As CLS_CONCEPTO
            Dim exen As Double
            exen = 0.0#
            For Each cCONCEPTO In mCONCEPTOS
                exen += cCONCEPTO.Exento
            Next
            mCONCEPTOS.Item("EXEN").Total = exen
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Splits EXEN into a deductible part, FactorSubcidio percent of it, and the remainder.
    ''' Example: EXEN 1000 with factor 30 gives EXDED 300 and EXNDE 700. With a factor of 0 neither
    ''' EXDED nor EXNDE is written.
    ''' </summary>
    Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim fs As Double = gPARAMS02.FactorSubcidio / 100
                    Dim saldoex As Double = .Item("EXEN").Total * fs
                    Dim exno As Double = .Item("EXEN").Total - (saldoex)
                    .Item("EXDED").Total = saldoex
                    .Item("EXNDE").Total = exno
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sums Gravado into three buckets by Reglamento: IMSS into PGR1, SAR into PGR2, INFO into
    ''' PGR3; concepts with any other value are skipped. The buckets are overwritten here, whereas
    ''' fnREGLAMENTO_IMPUESTOS adds to them.
    ''' </summary>
    Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTO As CLS_CONCEPTO
            Dim sim As Double = 0.0#
            Dim sai As Double = 0.0#
            Dim spr As Double = 0.0#
            For Each cCONCEPTO In mCONCEPTOS
                Select Case cCONCEPTO.Reglamento
                    Case eTIPODEPAGO.IMSS
                        sim += cCONCEPTO.Gravado
                    Case eTIPODEPAGO.SAR
                        sai += cCONCEPTO.Gravado
                    Case eTIPODEPAGO.INFO
                        spr += cCONCEPTO.Gravado
                End Select
            Next
            mCONCEPTOS.Item("PGR1").Total = sim
            mCONCEPTOS.Item("PGR2").Total = sai
            mCONCEPTOS.Item("PGR3").Total = spr
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 2%SN adds each perception that is listed in Conceptos2pSn, has a nonzero total and is
    ''' Totaliza, multiplied by _2PorcientoSobreNomina. That factor is applied directly, without the
    ''' division by 100 used for other percentages here.
    ''' </summary>
    Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTO As CLS_CONCEPTO
            Dim __concepto2pSN As String
            mCONCEPTOS.Item("2%SN").Total = 0.0#
            For Each cCONCEPTO In mCONCEPTOS
                __concepto2pSN = cCONCEPTO.Clave.Trim & ","
                ' The spaces are removed from the list and a comma is put before the list and on
                ' both sides of the code, so only whole codes match. Example: list "12, 3, 7"
                ' becomes ",12,3,7". Code 1 is searched as ",1," and not found, while code 3 is
                ' found as ",3,". A nonzero InStr position counts as a match.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & __concepto2pSN) And (cCONCEPTO.TipoConcepto.Trim = "P") And (cCONCEPTO.Total <> 0) And (cCONCEPTO.Totaliza) Then
                    mCONCEPTOS.Item("2%SN").Total += cCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For a worker who is not calculated, the day counts are copied from the worker record into
    ''' DINCAP, DVAC and DAUS and the net pay is zeroed. That is CHEQ for card or cheque, and TOTA
    ''' for every other payment type, cash or blank included.
    ''' </summary>
    Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Foreign-currency handling runs only when concept 01A has a nonzero capture. Cap1 is
    ''' converted with TipoCambio, Cap2 and Cap3 are taken as they are, and half of the resulting
    ''' 01A total becomes the base for concept 61.
    ''' </summary>
    Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                Dim dias_mes As Integer = System.DateTime.DaysInMonth(DateAndTime.Year(.FechaInicial), DateAndTime.Month(.FechaInicial))
            End With
            With mCONCEPTOS
                Dim total_base As Double = .Item("50").Total
                If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                    Dim base_complemento As Double
                    If .Item("01A").Cap1 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                        base_complemento = .Item("01A").Total / 2
                    ElseIf .Item("01A").Cap2 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap2
                        base_complemento = .Item("01A").Total / 2
                    ElseIf .Item("01A").Cap3 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap3
                        base_complemento = .Item("01A").Total / 2 'se divide entre 2 para dejarla en $
                    End If
                    ' Concept 61 takes its first nonzero capture. Otherwise it is derived as the
                    ' base minus 65A and written back as a capture with an incidence recorded, so
                    ' on a later run Cap1 is nonzero and the stored value is used. Example: Cap1
                    ' 100 at TipoCambio 20 gives 01A 2000, base 1000, and with 65A at 150, 61 =
                    ' 850.
                    If .Item("61").Cap1 <> 0 Then
                        .Item("61").Total = .Item("61").Cap1
                    ElseIf .Item("61").Cap2 <> 0 Then
                        .Item("61").Total = .Item("61").Cap2
                    ElseIf .Item("61").Cap3 <> 0 Then
                        .Item("61").Total = .Item("61").Cap3
                    Else
                        .Item("61").Total = (base_complemento - .Item("65A").Total)
                        .Item("61").Cap1 = .Item("61").Total
                        .Item("61").Capturado = True
                        .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                    End If

                    ' Cheque _4 (100% de haber conceptos en $ capturados)
                    ' Cheque _5 (50% de haber conceptos en $ capturados)

                    If .Item("50").Cap1 <> 0 Then 'cheque5
                        .Item("50").Cap1 = .Item("50").Cap1 - .Item("CHEQ").Total ' la cheq ya se tenia en $
                        .Item("50").Total = .Item("50").Cap1
                        .Item("50").Capturado = True
                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    ElseIf .Item("50").Cap2 <> 0 Then
                        .Item("50").Total = .Item("50").Cap2
                    ElseIf .Item("50").Cap3 <> 0 Then
                        .Item("50").Total = .Item("50").Cap3
                    Else 'cheque4
                        ' With no capture on 50, it becomes the 61 total minus CHEQ and is stored
                        ' as Cap1. Continuing the example with CHEQ 300: 850 − 300 = 550. After
                        ' this Cap1 is nonzero, so a later call takes the first branch.
                        .Item("50").Cap1 = (.Item("61").Total - .Item("CHEQ").Total) ' la cheq ya se tenia en $
                        .Item("50").Total = .Item("50").Cap1
                        .Item("50").Capturado = True
                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function
    Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTO As CLS_CONCEPTO
            For Each cCONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, cCONCEPTO.Clave.Trim) Then
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds the taxable part of one concept, Total minus Exento, to PGR1, PGR2 or PGR3 by its
    ''' Reglamento. The buckets are not reset here, so each call accumulates on top of the previous
    ''' ones.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case eTIPODEPAGO.IMSS
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case eTIPODEPAGO.SAR
                    mCONCEPTOS.Item("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case eTIPODEPAGO.INFO
                    mCONCEPTOS.Item("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' For every deduction (type "D", any case), a captured concept takes its first nonzero
    ''' capture, Cap1 before Cap2 before Cap3. One with all three at zero is forced to 0. A concept
    ''' that was not captured is passed, along with the balances and the operation, to
    ''' fnCALCULaSALDoCONCEPTo, but only when AplicaSaldos is on and the concept manages a balance.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                             ByVal AplicaSaldos As Boolean, Operacion As String)
        Try
            Dim cCONCEPTO As CLS_CONCEPTO

            For Each cCONCEPTO In mCONCEPTOS
                If cCONCEPTO.TipoConcepto.Trim.ToUpper.Equals("D") Then
                    If cCONCEPTO.Capturado Then
                        If cCONCEPTO.Cap1 <> 0 Then
                            cCONCEPTO.Total = cCONCEPTO.Cap1
                        ElseIf cCONCEPTO.Cap2 <> 0 Then
                            cCONCEPTO.Total = cCONCEPTO.Cap2
                        ElseIf cCONCEPTO.Cap3 <> 0 Then
                            cCONCEPTO.Total = cCONCEPTO.Cap3
                        Else
                            cCONCEPTO.Total = 0
                        End If
                    Else

                        ' Calcula saldos de deducciones
                        If AplicaSaldos Then
                            If cCONCEPTO.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(cCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Every deduction ends with Exento and Gravado at 0, so sums over the whole
                    ' collection, such as the EXEN total or the PGR buckets, get nothing from
                    ' deductions when they run afterwards.
                    cCONCEPTO.Exento = 0.0#
                    cCONCEPTO.Gravado = 0.0#
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub
End Class
