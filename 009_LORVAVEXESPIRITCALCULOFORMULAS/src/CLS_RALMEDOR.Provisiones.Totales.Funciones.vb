' Payroll formula routines for one worker in a period: provisions, totals, exempt and taxed
' splits, and the foreign-currency split. Each public routine reads other concepts' Totals from
' the shared concept collection and writes its result into one or more keyed concepts. The
' routines return no value, and any exception is shown in a message box and swallowed. A routine
' therefore relies on the concepts it reads having been computed first: DVIG, DVAC and DPEND
' before the provisions, DAUS before SAR, PERC and DEDU before CHEQ and TOTA, EXEN before its
' split, and CHEQ before the 01A routine. The protected and private helpers at the end sort a
' concept's taxed part into its bucket, set deduction totals from captures or balances, and find
' the last hire anniversary.
Imports System.Windows.Forms

Partial Public Class CLS_RALMEDOR
    Implements I_FORMULARIO

#Region " SUBCONJUNTO PROVISIONES Y SAR "
    'PROVISION AGUINALDO
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim vPROAG As Double
            Dim drsDATATABLE() As System.Data.DataRow
            Dim vANTIG As Integer
            vCONCEPTOS = mCONCEPTOS
            ' DateDiff by year compares only the year parts, so one is taken off while the
            ' anniversary is still after the period end. The +1 makes this
            ' the seniority year being worked, which is the key looked up in the table.
            vANTIG = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            If DateAdd(DateInterval.Year, vANTIG - 1, mTRABAJADOR.FechaIngreso) > mPERIODO.FechaFinal Then vANTIG -= 1

            ' The filter is built by concatenation from the trimmed worker type and the seniority
            ' year, both quoted. Only the first matching row is used.
            drsDATATABLE = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & vANTIG & "'")
            ' With no matching row vPROAG stays 0, so PROAG is set to 0 below rather than left
            ' unchanged.
            If drsDATATABLE.Length > 0 Then
                ' CInt rounds the table's day count first. For example, 15 bonus days, 15 days
                ' from DVIG+DVAC+DPEND and a daily wage of 300 give 15/365*15*300 = 184.93.
                vPROAG = CInt(drsDATATABLE(0)("dias_aguinaldo")) / 365 * (vCONCEPTOS("DVIG").Total + vCONCEPTOS("DVAC").Total + vCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            vCONCEPTOS("PROAG").Total = vPROAG
        Catch ex As Exception
            ' The message stops the routine, so a failure before the assignment leaves PROAG with
            ' whatever value it already had.
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    'PROVISIÓN AGUINALDO
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Uses the same lookup and formula as c_PROAG, but writes to AGUI, so both concepts get
        ' equal values from equal inputs.
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim vAGUI As Double
            Dim drsDATATABLE() As System.Data.DataRow
            Dim vANTIG As Integer
            vCONCEPTOS = mCONCEPTOS
            ' Worked case: hired in March of year Y, period ending in June of Y+5. DateDiff gives
            ' 5 and +1 gives 6; the fifth anniversary in March Y+5 is not after June, so 6 stays.
            ' Hired in September, the same anniversary falls after June, so the value drops to 5.
            vANTIG = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            If DateAdd(DateInterval.Year, vANTIG - 1, mTRABAJADOR.FechaIngreso) > mPERIODO.FechaFinal Then vANTIG -= 1

            drsDATATABLE = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & vANTIG & "'")
            If drsDATATABLE.Length > 0 Then
                vAGUI = CInt(drsDATATABLE(0)("dias_aguinaldo")) / 365 * (vCONCEPTOS("DVIG").Total + vCONCEPTOS("DVAC").Total + vCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            vCONCEPTOS("AGUI").Total = vAGUI
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function
    'PROVISION VACACIONES 
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim vPVAC As Double
            Dim drsDATATABLE() As System.Data.DataRow
            Dim vANTIG As Integer
            vCONCEPTOS = mCONCEPTOS
            vANTIG = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            If DateAdd(DateInterval.Year, vANTIG - 1, mTRABAJADOR.FechaIngreso) > mPERIODO.FechaFinal Then vANTIG -= 1

            drsDATATABLE = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & vANTIG & "'")
            If drsDATATABLE.Length > 0 Then
                ' Same proration as the bonus provision, but driven by the table's vacation days
                ' instead.
                vPVAC = CInt(drsDATATABLE(0)("dias_vacaciones")) / 365 * (vCONCEPTOS("DVIG").Total + vCONCEPTOS("DVAC").Total + vCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            ' Written even when no table row matched, so a missing seniority row yields 0.
            vCONCEPTOS("PVAC").Total = vPVAC
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function
    'PROVISION PRIMA VACACIONES 
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim vPROPV As Double
            Dim drsDATATABLE() As System.Data.DataRow
            Dim vANTIG As Integer
            Dim vDIAS_VACAS As Integer
            Dim vPORC_PRIMA As Double
            vCONCEPTOS = mCONCEPTOS
            vANTIG = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            If DateAdd(DateInterval.Year, vANTIG - 1, mTRABAJADOR.FechaIngreso) > mPERIODO.FechaFinal Then vANTIG -= 1

            drsDATATABLE = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & vANTIG & "'")
            If drsDATATABLE.Length > 0 Then
                vDIAS_VACAS = CInt(drsDATATABLE(0)("dias_vacaciones"))
                ' The percentage is stored in percent units and divided by 100 below. CDbl keeps
                ' its fraction, while the day count is rounded by CInt.
                vPORC_PRIMA = CDbl(drsDATATABLE(0)("porcentaje_prima"))
                ' Example: 12 vacation days, 15 days worked, a wage of 300 and 25 percent give
                ' 12/365*15*300*0.25 = 36.99.
                vPROPV = vDIAS_VACAS / 365 * (vCONCEPTOS("DVIG").Total + vCONCEPTOS("DVAC").Total + vCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario * (vPORC_PRIMA / 100)
            End If

            vCONCEPTOS("PROPV").Total = vPROPV
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    'PROVISION SAR
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim vSAR As Double
                Dim vAUS As Integer

                ' CInt rounds the absence total, so fractional absences are rounded before being
                ' subtracted from the period's days.
                vAUS = CInt(.Item("DAUS").Total)
                ' Example: an integrated wage of 400, a period of 15 days and 2 absence days give
                ' 400*13*0.02 = 104.
                vSAR = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - vAUS) * (2 / 100)
                .Item("SAR").Total = vSAR
            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region " SUBCONJUNTOS TERCIARIOS EXPRESIONES "
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTO As CLS_CONCEPTO
            ' Reset first so that rerunning the routine does not add onto the previous sum.
            mCONCEPTOS("PERC").Total = 0

            For Each vCONCEPTO In mCONCEPTOS
                ' VB's And evaluates both sides. Only concepts typed "P" after trimming that also
                ' have Totaliza set are added.
                If vCONCEPTO.TipoConcepto.Trim = "P" And vCONCEPTO.Totaliza Then
                    mCONCEPTOS("PERC").Total += vCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTO As CLS_CONCEPTO
            ' Reset before summing, for the same reason as PERC.
            mCONCEPTOS("DEDU").Total = 0
            For Each vCONCEPTO In mCONCEPTOS
                ' Only concepts typed "D" after trimming with Totaliza set are summed.
                If vCONCEPTO.TipoConcepto.Trim = "D" And vCONCEPTO.Totaliza Then
                    mCONCEPTOS("DEDU").Total += vCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The comparison ignores case and surrounding spaces. For any other payment type CHEQ
            ' is left untouched, and the net amount goes through c_TOTA instead.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    ' Unlike CHEQ, only the four listed concepts are subtracted from PERC rather
                    ' than the whole DEDU sum. Each of these keys is read from the collection.
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Only the cash payment type sets TOTA. A type that is neither card, cheque nor cash
            ' leaves both TOTA and CHEQ unchanged here.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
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
            Dim vCONCEPTO As CLS_CONCEPTO
            Dim vEXENTO As Double

            vEXENTO = 0

            ' Exento is summed over every concept in the collection, regardless of type or
            ' Totaliza. This includes deductions, whose Exento fnAplicaSaldoSyDeducciones sets to
            ' 0.
            For Each vCONCEPTO In mCONCEPTOS
                vEXENTO = vEXENTO + vCONCEPTO.Exento
            Next

            mCONCEPTOS("EXEN").Total = vEXENTO

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim vPorcentaje As Double
                Dim vDeducible As Double
                Dim vNoDeducible As Double

                ' When the factor is 0, EXDED and EXNDE keep their previous values instead of
                ' being zeroed.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    vPorcentaje = gPARAMS02.FactorSubcidio / 100
                    ' Example: EXEN 1000 with a factor of 30 gives EXDED 300 and EXNDE 700. The
                    ' two parts always add back to EXEN.
                    vDeducible = .Item("EXEN").Total * vPorcentaje
                    vNoDeducible = .Item("EXEN").Total - vDeducible

                    .Item("EXDED").Total = vDeducible
                    .Item("EXNDE").Total = vNoDeducible
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTO As CLS_CONCEPTO
            Dim vPGR1 As Double
            Dim vPGR2 As Double
            Dim vPGR3 As Double

            vPGR1 = 0
            vPGR2 = 0
            vPGR3 = 0

            For Each vCONCEPTO In mCONCEPTOS
                ' Reglamento values 80, 86 and 79 feed PGR1, PGR2 and PGR3 respectively. Any other
                ' value is not counted.
                Select Case vCONCEPTO.Reglamento
                    Case 80
                        vPGR1 = vPGR1 + vCONCEPTO.Gravado
                    Case 86
                        vPGR2 = vPGR2 + vCONCEPTO.Gravado
                    Case 79
                        vPGR3 = vPGR3 + vCONCEPTO.Gravado
                End Select
            Next
            ' These assignments overwrite the buckets, whereas fnREGLAMENTO_IMPUESTOS adds to them
            ' one concept at a time.
            mCONCEPTOS("PGR1").Total = vPGR1
            mCONCEPTOS("PGR2").Total = vPGR2
            mCONCEPTOS("PGR3").Total = vPGR3

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim vCONCEPTO As CLS_CONCEPTO
            Dim vCVE_CONCEPTO As String

            ' Reset before accumulating, so a rerun does not double the amount.
            mCONCEPTOS("2%SN").Total = 0

            For Each vCONCEPTO In mCONCEPTOS
                ' Spaces are also stripped from the parameter list below, so "SUEL, HEX," behaves
                ' like "SUEL,HEX,". For example, key HEX is searched as ",HEX," inside
                ' ",SUEL,HEX,".
                vCVE_CONCEPTO = vCONCEPTO.Clave.Trim & ","
                ' The commas put around the key mean a key matches only a whole entry of the
                ' list, so the last entry of Conceptos2pSn needs a trailing comma
                ' too. Only nonzero perceptions that total are counted.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & vCVE_CONCEPTO) And vCONCEPTO.TipoConcepto.Trim = "P" And vCONCEPTO.Total <> 0 And vCONCEPTO.Totaliza Then
                    ' The factor is applied as stored, with no division by 100. For example, a
                    ' stored 0.02 on a Total of 5000 adds 100.
                    mCONCEPTOS("2%SN").Total = mCONCEPTOS("2%SN").Total + (vCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina)
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's incapacity, vacation and absence days into their concepts. It then
    ''' zeroes the net-pay concept matching the payment type: CHEQ for card or cheque, and TOTA for
    ''' every other type.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                .Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
                .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or _
                   UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then

                    .Item("CHEQ").Total = 0

                Else

                    .Item("TOTA").Total = 0

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vPeriodo As CLS_PERIODO
            Dim vConceptos As CLS_COLLECTION_CONCEPTOS

            vPeriodo = mPERIODO
            vConceptos = mCONCEPTOS

            Dim vDiasEnElMes As Integer
            Dim vMontoDivisas As Double
            Dim vMontoCheque As Double


            vDiasEnElMes = DateTime.DaysInMonth(Year(vPeriodo.FechaInicial), Month(vPeriodo.FechaInicial))
            vMontoDivisas = vConceptos("50").Total

            ' Runs only when 01A has some capture.
            If vConceptos("01A").Cap1 <> 0 Or _
               vConceptos("01A").Cap2 <> 0 Or _
               vConceptos("01A").Cap3 <> 0 Then
                ' The first nonzero capture wins, in the order Cap1, Cap2, Cap3. The outer test
                ' guarantees that one branch runs, so vMontoCheque is always set inside this
                ' block.
                If vConceptos("01A").Cap1 <> 0 Then
                    ' Cap1 is multiplied by TipoCambio, while Cap2 and Cap3 are taken as is. For
                    ' example, 1000 × 20 = 20000, and half of it, 10000, is the cheque share.
                    vConceptos("01A").Total = vConceptos("01A").Cap1 * gPARAMS02.TipoCambio
                    vMontoCheque = vConceptos("01A").Total / 2
                ElseIf vConceptos("01A").Cap2 <> 0 Then
                    vConceptos("01A").Total = vConceptos("01A").Cap2
                    vMontoCheque = vConceptos("01A").Total / 2
                ElseIf vConceptos("01A").Cap3 <> 0 Then
                    vConceptos("01A").Total = vConceptos("01A").Cap3
                    vMontoCheque = vConceptos("01A").Total / 2
                End If
                ' A captured 61 is used as is. Only when no capture exists is it derived from the
                ' cheque share.
                If vConceptos("61").Cap1 <> 0 Then
                    vConceptos("61").Total = vConceptos("61").Cap1
                ElseIf vConceptos("61").Cap2 <> 0 Then
                    vConceptos("61").Total = vConceptos("61").Cap2
                ElseIf vConceptos("61").Cap3 <> 0 Then
                    vConceptos("61").Total = vConceptos("61").Cap3
                Else
                    ' Example: a cheque share of 10000 and 65A of 1500 give 61 = 8500. Storing
                    ' this in Cap1, marking it captured and recording an incidence under the
                    ' worker's key makes later runs take the Cap1 branch.
                    vConceptos("61").Total = vMontoCheque - vConceptos("65A").Total
                    vConceptos("61").Cap1 = vConceptos("61").Total
                    vConceptos("61").Capturado = True
                    vConceptos("61").InsertIncidencia(mTRABAJADOR.Clave)
                End If
                '--ACTUAALIZA EL MONTO EN DIVISAS--
                If vConceptos("50").Cap1 <> 0 Then
                    ' The current CHEQ total is subtracted from the captured Cap1, and the result
                    ' is stored back as the capture, so CHEQ must already be calculated.
                    vConceptos("50").Cap1 = vConceptos("50").Cap1 - vConceptos("CHEQ").Total

                    vConceptos("50").Total = vConceptos("50").Cap1
                    vConceptos("50").Capturado = True
                    vConceptos("50").InsertIncidencia(mTRABAJADOR.Clave)
                ElseIf vConceptos("50").Cap2 <> 0 Then
                    vConceptos("50").Total = vConceptos("50").Cap2
                ElseIf vConceptos("50").Cap3 <> 0 Then
                    vConceptos("50").Total = vConceptos("50").Cap3
                Else
                    ' Without a capture, 50 is derived from 61 minus CHEQ. For example, 8500 -
                    ' 3000 = 5500, which is then saved as a captured incidence.
                    vConceptos("50").Cap1 = vConceptos("61").Total - vConceptos("CHEQ").Total
                    vConceptos("50").Total = vConceptos("50").Cap1
                    vConceptos("50").Capturado = True
                    vConceptos("50").InsertIncidencia(mTRABAJADOR.Clave)
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region " IETU "
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTO As CLS_CONCEPTO

            For Each vCONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, vCONCEPTO.Clave.Trim) Then
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Adds one concept's taxed part, Total minus Exento, to the bucket for its Reglamento. For
    ''' example, Total 1000 with Exento 400 under 86 adds 600 to PGR2. Calling it twice for the same
    ''' concept adds the amount twice.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Select Case mCONCEPTO.Reglamento
                    Case 80
                        .Item("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                    Case 86
                        .Item("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                    Case 79
                        .Item("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                    Case Else
                End Select
            End With
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the Total of each deduction concept, where the type comparison ignores case and
    ''' surrounding spaces. A captured deduction takes its first nonzero capture. An uncaptured one
    ''' that manages a balance is delegated to fnCALCULaSALDoCONCEPTo, but only when AplicaSaldos is
    ''' set; otherwise its Total is left as it was.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                                                   ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            Dim vCONCEPTO As CLS_CONCEPTO
            For Each vCONCEPTO In mCONCEPTOS
                If vCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    If vCONCEPTO.Capturado Then
                        If vCONCEPTO.Cap1 <> 0 Then
                            vCONCEPTO.Total = vCONCEPTO.Cap1
                        ElseIf vCONCEPTO.Cap2 <> 0 Then
                            vCONCEPTO.Total = vCONCEPTO.Cap2
                        ElseIf vCONCEPTO.Cap3 <> 0 Then
                            vCONCEPTO.Total = vCONCEPTO.Cap3
                        Else
                            ' A deduction marked captured with all three captures at zero ends
                            ' with a Total of 0, not its previous value.
                            vCONCEPTO.Total = 0
                        End If
                    Else
                        If AplicaSaldos Then
                            If vCONCEPTO.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(vCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Both fields are cleared for every deduction, captured or not, so deductions
                    ' add nothing to the Exento and Gravado sums taken afterwards from these
                    ' fields.
                    vCONCEPTO.Exento = 0
                    vCONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the most recent hire anniversary strictly before now, built from the hire day and
    ''' month. A 29 February hire date falls back to the 28th in non-leap years.
    ''' </summary>
    Private Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim FechaUtlAniversario As Date
        Dim vDia As Integer
        Dim vMes As Integer
        Dim vFecha As String

        vMes = FechaIngreso.Month
        vDia = FechaIngreso.Day

        If vMes = 2 And vDia = 29 Then
            If DateTime.IsLeapYear(Date.Now.Year) = False Then
                ' The date is built as day/month/year text and parsed by Convert.ToDateTime, which
                ' uses the current culture, so the result depends on that culture's date order.
                vFecha = CStr(vDia - 1) & "/" & vMes & "/" & Date.Now.Year.ToString
            Else
                vFecha = CStr(vDia) & "/" & vMes & "/" & Date.Now.Year.ToString
            End If
        Else
            vFecha = CStr(vDia) & "/" & vMes & "/" & Date.Now.Year.ToString
        End If
        FechaUtlAniversario = Convert.ToDateTime(vFecha)
        ' An anniversary falling earlier today counts as a difference of 0 days, so it is not
        ' taken and the previous year's date is returned instead.
        If DateDiff(DateInterval.Day, FechaUtlAniversario, Date.Now) > 0 Then
            fnUltimoAniversario = FechaUtlAniversario
        Else
            If vMes = 2 And vDia = 29 Then
                If DateTime.IsLeapYear(Date.Now.Year - 1) = False Then
                    ' The leap-year check is repeated for the previous year, because that year may
                    ' differ from the current one.
                    vFecha = CStr(vDia - 1) & "/" & vMes & "/" & (Date.Now.Year - 1).ToString
                Else
                    vFecha = CStr(vDia) & "/" & vMes & "/" & (Date.Now.Year - 1).ToString
                End If
            Else
                vFecha = CStr(vDia) & "/" & vMes & "/" & (Date.Now.Year - 1).ToString
            End If
            fnUltimoAniversario = Convert.ToDateTime(vFecha)
        End If
    End Function
End Class
