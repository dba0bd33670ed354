' Computes payroll provisions, totals and net-pay concepts for one worker and writes them into a
' concept collection keyed by concept code. Each function reads other entries' Total, Cap1–Cap3,
' Exento or Gravado values and overwrites the Total of its target entry, so call order matters.
' DVIG, DVAC, DPEND and DAUS must be filled before the provisions, PERC and DEDU before CHEQ,
' CHEQ1 and TOTA, EXEN before EXDED, and CHEQ and 65A before the 01A step. Every routine catches
' its own exceptions and shows a message box, so entries that were not yet written keep their
' previous values.
Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.CALCULO.GLOBALES
Partial Public Class CLS_GARDARIO
    Implements I_FORMULARIO

    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim qTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim qCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Assigning the Total to an Integer rounds any fractional absence count to a whole
            ' number before it is subtracted from the period days.
            Dim mDAUS As Integer = qCONCEPTOS.Item("DAUS").Total
            ' Pays the fixed rate only on days actually worked. For example, SueldoIntegrado 300,
            ' Dias 15 and DAUS 2 give 300 × 13 × 0.05 = 195.
            qCONCEPTOS.Item("PINFP").Total = qTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - mDAUS) * 0.05
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim qCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            qCONCEPTOS = mCONCEPTOS
            Dim nValor As Double
            ' Completed years of service are counted, not calendar-year boundaries crossed.
            ' Adding 1 gives the current service year, so a December hire with a period ending the
            ' next January looks up seniority 1.
            Dim nDias As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' Doubling apostrophes keeps the worker type a valid literal in the DataTable filter
            ' expression. antiguedad is compared as a quoted value, and only the first matching
            ' row is used.
            Dim dRows() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim().Replace("'", "''") & "' AND antiguedad = '" & nDias & "'")
            If dRows.Length > 0 Then
                ' This prorates the yearly days from the table by the days counted in this period.
                ' For example, dias_aguinaldo 15, 15 counted days and SueldoDiario 200 give 15/365
                ' × 15 × 200 ≈ 123.29.
                nValor = (CInt(dRows(0)("dias_aguinaldo")) / 365) * (qCONCEPTOS("DVIG").Total + qCONCEPTOS("DVAC").Total + qCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            ' When no table row matches, nValor is still 0, so PROAG is reset to 0 rather than
            ' keeping an earlier value.
            qCONCEPTOS("PROAG").Total = nValor
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim qCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            qCONCEPTOS = mCONCEPTOS
            Dim nValor As Double
            Dim nDias As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim dRows() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim().Replace("'", "''") & "' AND antiguedad = '" & nDias & "'")
            If dRows.Length > 0 Then
                ' This uses the same proration as PROAG, and AGUI also becomes 0 when no row
                ' matches.
                nValor = (CInt(dRows(0)("dias_aguinaldo")) / 365) * (qCONCEPTOS("DVIG").Total + qCONCEPTOS("DVAC").Total + qCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            qCONCEPTOS("AGUI").Total = nValor
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim qCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            qCONCEPTOS = mCONCEPTOS
            Dim nValor As Double
            Dim nDias As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim dRows() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim().Replace("'", "''") & "' AND antiguedad = '" & nDias & "'")
            If dRows.Length > 0 Then
                ' It uses the same proration as the PROAG method but takes dias_vacaciones from
                ' the row. For example, 12 days, 15 counted days and SueldoDiario 200 give about
                ' 98.63.
                nValor = (CInt(dRows(0)("dias_vacaciones")) / 365) * (qCONCEPTOS("DVIG").Total + qCONCEPTOS("DVAC").Total + qCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            qCONCEPTOS("PVAC").Total = nValor
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim qCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            qCONCEPTOS = mCONCEPTOS
            Dim nValor As Double
            Dim nDias As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim dRows() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim().Replace("'", "''") & "' AND antiguedad = '" & nDias & "'")
            If dRows.Length > 0 Then
                Dim nDiasVacaciones As Integer = CInt(dRows(0)("dias_vacaciones"))
                Dim nPorcentaje As Double = CDbl(dRows(0)("porcentaje_prima"))
                ' porcentaje_prima is stored as a whole-number percentage. For example, 12 days,
                ' 15 counted days, SueldoDiario 200 and 25 give 12/365 × 15 × 200 × 0.25 ≈ 24.66.
                nValor = (nDiasVacaciones / 365) * (qCONCEPTOS("DVIG").Total + qCONCEPTOS("DVAC").Total + qCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario * (nPorcentaje / 100)
            End If
            qCONCEPTOS("PROPV").Total = nValor
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim qTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim qCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mDAUS As Integer = qCONCEPTOS.Item("DAUS").Total
            ' This has the same shape as the PINFP calculation at a 0.02 rate. For example, 300 ×
            ' (15 − 2) × 0.02 = 78.
            Dim nValor As Double = qTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - mDAUS) * 0.02
            qCONCEPTOS.Item("SAR").Total = nValor
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTO As CLS_CONCEPTO
            ' Resetting first makes the method repeatable, because the loop adds to PERC rather
            ' than assigning it.
            mCONCEPTOS("PERC").Total = 0
            For Each oCONCEPTO In mCONCEPTOS
                ' The type match is case-sensitive after trimming. Entries not flagged Totaliza
                ' are skipped even when they are of type P.
                If (oCONCEPTO.TipoConcepto.Trim() = "P" And oCONCEPTO.Totaliza) Then
                    mCONCEPTOS("PERC").Total += oCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim oCONCEPTO As CLS_CONCEPTO
            ' DEDU is reset for the same reason as PERC, so a second run does not double the
            ' deductions.
            mCONCEPTOS("DEDU").Total = 0

            For Each oCONCEPTO In mCONCEPTOS
                If (oCONCEPTO.TipoConcepto.Trim() = "D" And oCONCEPTO.Totaliza) Then
                    mCONCEPTOS("DEDU").Total += oCONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try

    End Function

    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The payment-type test ignores case and surrounding spaces. For other payment types
            ' CHEQ is left untouched, not zeroed.
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                With mCONCEPTOS
                    ' PERC and DEDU must already be current. For example, 5000 − 1200 gives a CHEQ
                    ' of 3800.
                    .Item("CHEQ").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try

    End Function

    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                With mCONCEPTOS
                    ' Unlike CHEQ, this subtracts only the four listed concepts and not every
                    ' deduction in DEDU.
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' This is the cash counterpart of CHEQ: TOTA is written only when the payment type is
            ' EFECTIVO.
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTO As CLS_CONCEPTO
            Dim mEXEN As Double = 0
            ' This adds the Exento of every entry in the collection, whatever its type or Totaliza
            ' flag.
            For Each oCONCEPTO In mCONCEPTOS
                mEXEN += oCONCEPTO.Exento
            Next
            mCONCEPTOS("EXEN").Total = mEXEN
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The numeric parameter is tested as a Boolean, so a factor of 0 skips the block
                ' and leaves EXDED and EXNDE at their earlier values.
                If (gPARAMS02.FactorSubcidio) Then
                    Dim mFactor As Double = gPARAMS02.FactorSubcidio / 100
                    ' The factor is a percentage and the two parts always add back to EXEN. For
                    ' example, factor 40 with EXEN 1000 gives EXDED 400 and EXNDE 600.
                    Dim mEXDED As Double = .Item("EXEN").Total * mFactor
                    Dim mEXNDE As Double = .Item("EXEN").Total - mEXDED
                    .Item("EXDED").Total = mEXDED
                    .Item("EXNDE").Total = mEXNDE
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTO As CLS_CONCEPTO
            Dim mPGR1 As Double = 0
            Dim nPGR2 As Double = 0
            Dim nPGR3 As Double = 0

            For Each oCONCEPTO In mCONCEPTOS
                ' Entries are grouped by their Reglamento code, and codes other than the three
                ' listed are ignored. The three targets are assigned outright, which replaces
                ' anything fnREGLAMENTO_IMPUESTOS had added to them earlier.
                Select Case oCONCEPTO.Reglamento
                    Case 80
                        mPGR1 += oCONCEPTO.Gravado
                    Case 86
                        nPGR2 += oCONCEPTO.Gravado
                    Case 79
                        nPGR3 += oCONCEPTO.Gravado
                End Select
            Next

            mCONCEPTOS("PGR1").Total = mPGR1
            mCONCEPTOS("PGR2").Total = nPGR2
            mCONCEPTOS("PGR3").Total = nPGR3

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim oCONCEPTO As CLS_CONCEPTO
            Dim mCLAVE As String
            ' This total is reset because the loop accumulates into it.
            mCONCEPTOS("2%SN").Total = 0
            For Each oCONCEPTO In mCONCEPTOS
                ' Commas are placed around the key and the list so the key is matched only as a
                ' whole entry of the comma-separated parameter list, spaces ignored. A non-zero
                ' InStr position counts as a match.
                mCLAVE = "," & oCONCEPTO.Clave.Trim & ","
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", mCLAVE) And oCONCEPTO.TipoConcepto.Trim() = "P" And oCONCEPTO.Total <> 0 And oCONCEPTO.Totaliza Then
                    ' The rate parameter is multiplied as stored, not divided by 100 the way
                    ' FactorSubcidio is. For example, the key 02 matches the list "01, 02" through
                    ' ",01,02,", and a Total of 1000 adds 1000 × rate.
                    mCONCEPTOS("2%SN").Total = mCONCEPTOS("2%SN").Total + (oCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina)
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function


    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' The worker's day counts are copied into the day concepts read later by the
            ' provisions, where DAUS reduces PINFP and SAR.
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo
            ' Only the net-pay entry matching the payment type is zeroed. Any payment type other
            ' than TARJETA or CHEQUE zeroes TOTA.
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function



    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim qPERIODO As CLS_PERIODO = mPERIODO
            Dim qCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim iDIAS_MES As String = Date.DaysInMonth(VB.Year(qPERIODO.FechaInicial), VB.Month(qPERIODO.FechaInicial))
            Dim mPREST As Double = qCONCEPTOS("50").Total

            Dim nCVD61 As Double = 0

            ' Nothing happens unless something was captured on 01A.
            If qCONCEPTOS("01A").Cap1 <> 0 Or qCONCEPTOS("01A").Cap2 <> 0 Or qCONCEPTOS("01A").Cap3 <> 0 Then
                'ya que se capturo alguno de los conceptos
                If qCONCEPTOS("01A").Cap1 <> 0 Then
                    ' Cap1 is an amount in foreign currency. For example, 100 at an exchange rate
                    ' of 20 gives 2000, and half of it (1000) becomes the default for 61. Cap2 and
                    ' Cap3 are taken as amounts already in local currency.
                    qCONCEPTOS("01A").Total = (qCONCEPTOS("01A").Cap1 * gPARAMS02.TipoCambio)
                    ' Whichever capture supplied 01A, half of the resulting Total becomes the
                    ' default amount for 61.
                    nCVD61 = qCONCEPTOS("01A").Total / 2
                ElseIf qCONCEPTOS("01A").Cap2 <> 0 Then
                    qCONCEPTOS("01A").Total = qCONCEPTOS("01A").Cap2
                    nCVD61 = qCONCEPTOS("01A").Total / 2
                ElseIf qCONCEPTOS("01A").Cap3 <> 0 Then
                    qCONCEPTOS("01A").Total = qCONCEPTOS("01A").Cap3
                    nCVD61 = qCONCEPTOS("01A").Total / 2
                End If

                '61
                If qCONCEPTOS("61").Cap1 <> 0 Then
                    qCONCEPTOS("61").Total = qCONCEPTOS("61").Cap1
                ElseIf qCONCEPTOS("61").Cap2 <> 0 Then
                    qCONCEPTOS("61").Total = qCONCEPTOS("61").Cap2
                ElseIf qCONCEPTOS("61").Cap3 <> 0 Then
                    qCONCEPTOS("61").Total = qCONCEPTOS("61").Cap3
                Else
                    ' Used only when 61 has no captured amount. For example, 01A 2000 gives a
                    ' default of 1000, and with 65A at 150 this sets 61 to 850. Writing it back
                    ' into Cap1 with Capturado set and an incidence recorded makes the derived
                    ' amount look like a capture from then on.
                    qCONCEPTOS("61").Total = nCVD61 - qCONCEPTOS("65A").Total
                    qCONCEPTOS("61").Cap1 = qCONCEPTOS("61").Total
                    qCONCEPTOS("61").Capturado = True
                    qCONCEPTOS("61").InsertIncidencia(mTRABAJADOR.Clave)
                End If

                '50
                If qCONCEPTOS("50").Cap1 <> 0 Then
                    ' CHEQ must already be computed. Cap1 itself is overwritten with the reduced
                    ' amount, so a later run starts from the reduced amount.
                    qCONCEPTOS("50").Cap1 = qCONCEPTOS("50").Cap1 - qCONCEPTOS("CHEQ").Total
                    qCONCEPTOS("50").Total = qCONCEPTOS("50").Cap1
                    qCONCEPTOS("50").Capturado = True
                    qCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                ElseIf qCONCEPTOS("50").Cap2 <> 0 Then
                    qCONCEPTOS("50").Total = qCONCEPTOS("50").Cap2
                ElseIf qCONCEPTOS("50").Cap3 <> 0 Then
                    qCONCEPTOS("50").Total = qCONCEPTOS("50").Cap3
                Else
                    ' 61 has to be settled above before this line runs. For example, 61 at 850 and
                    ' CHEQ at 600 give 50 a value of 250, which is then stored as a capture and
                    ' recorded as an incidence.
                    qCONCEPTOS("50").Cap1 = qCONCEPTOS("61").Total - qCONCEPTOS("CHEQ").Total
                    qCONCEPTOS("50").Total = qCONCEPTOS("50").Cap1
                    qCONCEPTOS("50").Capturado = True
                    qCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim oCONCEPTO As CLS_CONCEPTO

            For Each oCONCEPTO In mCONCEPTOS
                If (InStr(gPARAMS02.ConceptosIETU, oCONCEPTO.Clave.Trim)) Then
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try

    End Function


    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Select Case mCONCEPTO.Reglamento
                    Case 80
                        ' The taxable part is Total minus Exento. For example, Total 1000 and
                        ' Exento 300 under code 80 add 700 to PGR1. The buckets accumulate and are
                        ' never reset here, so the caller must clear them first.
                        .Item("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                    Case 86
                        .Item("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                    Case 79
                        .Item("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                End Select
            End With
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Dim oCONCEPTO As CLS_CONCEPTO
        Try
            For Each oCONCEPTO In mCONCEPTOS
                ' The type test here trims and uppercases, so a lowercase "d" also counts as a
                ' deduction, unlike the DEDU summing.
                If (oCONCEPTO.TipoConcepto.Trim.ToUpper() = "D") Then
                    If (oCONCEPTO.Capturado) Then
                        ' For captured deductions the first non-zero capture, in the order Cap1,
                        ' Cap2, Cap3, becomes the Total. If all three are zero, the Total is 0.
                        If oCONCEPTO.Cap1 <> 0 Then
                            oCONCEPTO.Total = oCONCEPTO.Cap1
                        ElseIf oCONCEPTO.Cap2 <> 0 Then
                            oCONCEPTO.Total = oCONCEPTO.Cap2
                        ElseIf oCONCEPTO.Cap3 <> 0 Then
                            oCONCEPTO.Total = oCONCEPTO.Cap3
                        Else
                            oCONCEPTO.Total = 0
                        End If
                    Else
                        ' Deductions that were not captured keep their Total, unless balances are
                        ' being applied and the concept tracks a balance. In that case
                        ' fnCALCULaSALDoCONCEPTo receives the Operacion string as given.
                        If (AplicaSaldos AndAlso oCONCEPTO.IsManejaSaldo) Then
                            fnCALCULaSALDoCONCEPTo(oCONCEPTO, mSALDOS, Operacion)
                        End If
                    End If
                    ' Clearing the tax breakdown on every deduction keeps deductions out of the
                    ' EXEN sum and the Gravado-based PGR buckets.
                    oCONCEPTO.Exento = 0 'Desglose Impuestos
                    oCONCEPTO.Gravado = 0 'Desglose Impuestos
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try

    End Sub

End Class
