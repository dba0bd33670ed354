' Payroll formula routines for the partial class CLS_BELRETRO. Each reads and writes the Total,
' and sometimes Cap1 and Capturado, of concepts looked up by key in the worker's concept
' collection, using worker and period data and global parameters from gPARAMS02. The totals form a
' chain: per-concept amounts are summed into PERC, DEDU, EXEN and the PGR totals, and the net
' (PERC minus DEDU) is then routed to TARJ, CHEQ or TOTA by the worker's payment type, so a
' routine that reads a total must run after the routine that writes it. Each routine catches its
' own exceptions and shows them in a message box, so a failure keeps any totals already written
' and nothing is rethrown to the caller. The functions declare no return type and set no return
' value.
Imports LORVAVEX.ESPIRIT
Imports System.Windows.Forms
Imports VB = Microsoft.VisualBasic
Partial Public Class CLS_BELRETRO
    Implements I_FORMULARIO
    ''' <summary>
    ''' Computes the SAR provision as 2% of the integrated salary times the net days. Example:
    ''' SueldoIntegrado 500, period Dias 15, category starting "S" (+1), no trust pay, DAUS 2 gives
    ''' 500 * (15 + 1 + 0 - 2) * 0.02 = 140.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim Monto_SAR As Double
                        Dim DiasCatorcenales As Integer
                        Dim DiasAusentismo As Integer
                        Dim PagoConfianza As Integer
                        ' Inside the innermost With, .Categoria, .FechaInicial, .IsMesFin and
                        ' .Dias all resolve to mPERIODO, not to the worker.
                        DiasCatorcenales = IIf(Mid(.Categoria, 1, 1) = "S", 1, 0)
                        Dim DiasMes As Integer
                        DiasMes = DateTime.DaysInMonth(VB.Year(.FechaInicial), VB.Month(.FechaInicial))
                        PagoConfianza = 0
                        ' The extra trust-pay day needs every condition at once: a 31-day month, a
                        ' category starting with "Q", the month-end period, a worker type starting
                        ' with "C", and the PagoConfianza parameter on. VB's And evaluates every
                        ' operand, so TipoTrabajador must not be Nothing.
                        If DiasMes = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                            PagoConfianza = 1
                        End If
                        ' DAUS must already hold the absence days, for example as set by
                        ' c_NO_CALCULADO_INCAPACITADO; a missing value yields a larger provision.
                        DiasAusentismo = mCONCEPTOS.Item("DAUS").Total
                        Monto_SAR = mTRABAJADOR.SueldoIntegrado * (.Dias + DiasCatorcenales + PagoConfianza - DiasAusentismo) * (2 / 100)
                        mCONCEPTOS.Item("SAR").Total = Monto_SAR
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets AYDE to the fixed amount 210, but only for active workers of type "SAB" in company
    ''' "003", branch "043". Otherwise AYDE keeps whatever value it had, since nothing resets it.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If .Activo = True Then
                        If .TipoTrabajador.Trim = "SAB" Then
                            If .ClaveCompania.Trim = "003" And .ClaveSucursal.Trim = "043" Then
                                mCONCEPTOS.Item("AYDE").Total = 210
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds PERC and NOGR from zero by scanning every concept. A perception adds to PERC only
    ''' when flagged Totaliza, and it adds to NOGR whenever its class is "AJUSTE". One concept can
    ''' therefore count in both totals.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mConcepto As CLS_CONCEPTO
            ' The resets make the routine safe to run repeatedly; without them each call would add
            ' onto the previous sums.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            For Each mConcepto In mCONCEPTOS
                If mConcepto.TipoConcepto.Trim = "P" And mConcepto.Totaliza = True Then
                    mCONCEPTOS("PERC").Total += mConcepto.Total
                End If
                If mConcepto.TipoConcepto.Trim = "P" And mConcepto.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += mConcepto.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds DEDU from zero as the sum of every deduction concept (type "D") flagged Totaliza.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mConcepto As CLS_CONCEPTO
            mCONCEPTOS("DEDU").Total = 0
            For Each mConcepto In mCONCEPTOS
                If mConcepto.TipoConcepto.Trim = "D" And mConcepto.Totaliza = True Then
                    mCONCEPTOS("DEDU").Total += mConcepto.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Routes the net pay, PERC minus DEDU, to exactly one of TARJ, CHEQ or TOTA. The pay type is
    ''' compared trimmed and upper-cased. All three are zeroed first, so a payment type other than
    ''' the three listed leaves all of them at 0. Example: PERC 5000, DEDU 1200, type "cheque" gives
    ''' CHEQ 3800.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim TotalNeto As Double
                TotalNeto = .Item("PERC").Total - .Item("DEDU").Total
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = TotalNeto
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = TotalNeto
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = TotalNeto
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same routing as c_CHEQ_NOMINA_ELECTRONICA_, plus overdraft handling. Here the With blocks
    ''' make .SecuenciaActual and .Clave in the CreaSobreGiro call refer to mPERIODO, while the
    ''' first argument is the worker's key.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO

                        Dim TotalNeto As Double
                        TotalNeto = mCONCEPTOS.Item("PERC").Total - mCONCEPTOS.Item("DEDU").Total

                        ' SGIRO and CreaSobreGiro are touched only when DEDU is nonzero; with no
                        ' deductions SGIRO keeps its previous value.
                        If mCONCEPTOS.Item("DEDU").Total <> 0 Then
                            Call CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, .SecuenciaActual, TotalNeto, .Clave.Trim)
                            ' A negative net is stored in SGIRO as a positive amount. Example:
                            ' PERC 1000, DEDU 1300 gives net -300 and SGIRO 300. The negative net
                            ' is still routed to the payment concept below.
                            If TotalNeto < 0 Then
                                Dim TotalSobregiro As Double = TotalNeto * -1
                                mCONCEPTOS.Item("SGIRO").Total = TotalSobregiro
                            Else
                                mCONCEPTOS.Item("SGIRO").Total = 0
                            End If
                        End If

                        mCONCEPTOS.Item("CHEQ").Total = 0
                        mCONCEPTOS.Item("TOTA").Total = 0
                        mCONCEPTOS.Item("TARJ").Total = 0
                        If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                            mCONCEPTOS.Item("TARJ").Total = TotalNeto
                        ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                            mCONCEPTOS.Item("CHEQ").Total = TotalNeto
                        ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                            mCONCEPTOS.Item("TOTA").Total = TotalNeto
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For card or cheque payment, CHEQ1 is PERC minus only concepts 51, 59, 65 and REDO, not the
    ''' full DEDU. For other payment types CHEQ1 is left unchanged.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets TOTA to PERC minus DEDU only for cash payment. Other types leave TOTA as it was,
    ''' because there is no reset here.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Sums the Exento part into EXEN for every perception with a nonzero total, and for concept
    ''' "49" regardless of its type or total. The sum is kept in a local, so EXEN is overwritten,
    ''' not accumulated.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mConcepto As CLS_CONCEPTO
            Dim TotalExento As Double = 0
            For Each mConcepto In mCONCEPTOS
                If (mConcepto.TipoConcepto.Trim = "P" And mConcepto.Total <> 0) Or mConcepto.Clave.Trim = "49" Then
                    TotalExento += mConcepto.Exento
                End If
            Next
            mCONCEPTOS.Item("EXEN").Total = TotalExento
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Splits EXEN by the percentage parameter FactorSubcidio. Example: EXEN 1000 and factor 30
    ''' give EXDED 300 and EXNDE 700. When the factor is 0, EXDED and EXNDE keep their earlier
    ''' values; EXEN must be computed first.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim FactorSubsidio As Double
                    Dim OtrosDeducibles As Double
                    Dim Gravado As Double
                    FactorSubsidio = gPARAMS02.FactorSubcidio / 100
                    OtrosDeducibles = .Item("EXEN").Total * FactorSubsidio
                    Gravado = .Item("EXEN").Total - OtrosDeducibles
                    .Item("EXDED").Total = OtrosDeducibles
                    .Item("EXNDE").Total = Gravado
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds the three taxable totals from each concept's Gravado, grouped by regulation: 80
    ''' into PGR1, 86 into PGR2, 79 into PGR3. Other regulation values are ignored. Assigning the
    ''' locals at the end overwrites the totals.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mConcepto As CLS_CONCEPTO
            Dim gravado80 As Double = 0
            Dim gravado86 As Double = 0
            Dim gravado79 As Double = 0
            For Each mConcepto In mCONCEPTOS
                Select Case mConcepto.Reglamento
                    Case 80
                        gravado80 += mConcepto.Gravado
                    Case 86
                        gravado86 += mConcepto.Gravado
                    Case 79
                        gravado79 += mConcepto.Gravado
                End Select
            Next
            mCONCEPTOS("PGR1").Total = gravado80
            mCONCEPTOS("PGR2").Total = gravado86
            mCONCEPTOS("PGR3").Total = gravado79
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds the 2% payroll-tax base (B2%N), the tax itself (2%SN) and the BIETU base in a single
    ''' pass. All three are reset first so repeated calls do not accumulate.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '2pSn = 2% sobre nomina
            Dim mConcepto As CLS_CONCEPTO
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0

            For Each mConcepto In mCONCEPTOS
                Dim Clave As String
                ' Every key in Conceptos2pSn must be followed by a comma, the last one included.
                ' Otherwise that key is never found. The commas keep "1," from matching
                ' inside "10," or "11,".
                Clave = mConcepto.Clave.Trim & ","
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & Clave) And mConcepto.TipoConcepto.Trim = "P" And mConcepto.Total <> 0 And mConcepto.Totaliza = True Then
                    ' The rate parameter is multiplied in as is, with no division by 100 as in
                    ' c_EXEN_DEDUCIBLE_. It must therefore be stored as a fraction, for example
                    ' 0.02 on a total of 1000 adding 20.
                    mCONCEPTOS("2%SN").Total += (mConcepto.Total * gPARAMS02._2PorcientoSobreNomina)
                    mCONCEPTOS("B2%N").Total += mConcepto.Total
                End If
                ' A concept counts only when its key appears as a whole comma-separated entry
                ' in ConceptosIETU. BIETU takes any concept type, zero totals included.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mConcepto.Clave.Trim & ",") > 0 Then
                    mCONCEPTOS("BIETU").Total += mConcepto.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies the worker's disability and absence day counts into DINCAP and DAUS. It then zeroes
    ''' CHEQ for card or cheque payment, and otherwise TOTA, so TARJ is never cleared here.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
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
    ''' Runs only when 01A has any captured amount. Cap1 takes priority and is converted with
    ''' TipoCambio; Cap3 is used unconverted. Half of the resulting total is the provision. Example:
    ''' Cap1 100 at rate 20 gives 01A 2000 and a provision of 1000. When only Cap2 is set, 01A's
    ''' total is not changed and the provision stays 0.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    Dim DiasMes As Integer
                    DiasMes = DateTime.DaysInMonth(VB.Year(mPERIODO.FechaInicial), VB.Month(mPERIODO.FechaInicial))
                    Dim ImporteProvissionado As Double
                    Dim ImporteFONACOT As Double
                    ImporteFONACOT = .Item("50").Total
                    Dim CH1 As Double
                    Dim CH2 As Double
                    Dim CH3 As Double
                    CH1 = .Item("01A").Cap1
                    CH2 = .Item("01A").Cap2
                    CH3 = .Item("01A").Cap3
                    If CH1 <> 0 Or CH2 <> 0 Or CH3 <> 0 Then
                        If CH1 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                            ImporteProvissionado = .Item("01A").Total / 2
                        ElseIf CH3 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap3
                            ImporteProvissionado = .Item("01A").Total / 2
                        End If

                        CH1 = .Item("61").Cap1
                        CH2 = .Item("61").Cap2
                        CH3 = .Item("61").Cap3

                        ' A captured 61 amount wins, in Cap1, Cap2, Cap3 order. Otherwise 61 is
                        ' the provision minus 65A and is saved as captured in Cap1 with an
                        ' incidence for the worker. A later call on the same objects then takes
                        ' the Cap1 branch, unless the stored amount was 0.
                        If CH1 <> 0 Then
                            .Item("61").Total = .Item("61").Cap1
                        ElseIf CH2 <> 0 Then
                            .Item("61").Total = .Item("61").Cap2
                        ElseIf CH3 <> 0 Then
                            .Item("61").Total = .Item("61").Cap3
                        Else
                            .Item("61").Total = ImporteProvissionado - .Item("65A").Total
                            .Item("61").Cap1 = .Item("61").Total
                            .Item("61").Capturado = True
                            .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                        End If

                        CH1 = .Item("50").Cap1
                        CH2 = .Item("50").Cap2
                        CH3 = .Item("50").Cap3

                        ' With Cap1 set, CHEQ is subtracted from Cap1 in place. Each call
                        ' therefore subtracts again from the already reduced value. Otherwise 50
                        ' is derived from 61; for example 61 = 800 and CHEQ 300 give 50 = 500,
                        ' also stored as captured in Cap1.
                        If CH1 <> 0 Then
                            .Item("50").Cap1 = .Item("50").Cap1 - .Item("CHEQ").Total
                            .Item("50").Total = .Item("50").Cap1
                            .Item("50").Capturado = True 'Valor Verdadero
                            .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        ElseIf CH2 <> 0 Then
                            .Item("50").Total = .Item("50").Cap2
                        ElseIf CH3 <> 0 Then
                            .Item("50").Total = .Item("50").Cap3
                        Else
                            .Item("50").Cap1 = .Item("61").Total - .Item("CHEQ").Total
                            .Item("50").Total = .Item("50").Cap1
                            .Item("50").Capturado = True 'Valor Verdadero
                            .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        End If

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mConcepto As CLS_CONCEPTO
            For Each mConcepto In mCONCEPTOS
                Dim Indice As Integer = 0
                Indice = InStr(gPARAMS02.ConceptosIETU, mConcepto.Clave.Trim)
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the overtime surplus from the REMANENTE value of the first row returned by
    ''' AfectaRemanenteExtras, spread over 7 days. Example: remanente 700, DVIG 7, SEPD 0, DAUS 2
    ''' gives (700 / 7) * 5 = 500. With no rows or no table, SOBRE is left unchanged; a null
    ''' REMANENTE counts as 0.
    ''' </summary>
    Public Function c_SOBRESUELDO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim remanente As Double = 0
                    Dim diasMenos As Double = 0
                    Dim DtSobre As DataTable
                    DtSobre = CLS_CALCULO.AfectaRemanenteExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, 0, "F")
                    If DtSobre IsNot Nothing Then
                        If DtSobre.Rows.Count > 0 Then
                            If Not IsDBNull(DtSobre.Rows(0).Item("REMANENTE")) Then
                                remanente = DtSobre.Rows(0).Item("REMANENTE")
                            End If
                            diasMenos = .Item("DVIG").Total + .Item("SEPD").Total - (.Item("DAUS").Total)
                            .Item("SOBRE").Cap1 = ((remanente) / 7) * diasMenos
                            .Item("SOBRE").Total = .Item("SOBRE").Cap1
                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_SOBRESUELDO() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' For each perception whose total is still 0, takes the first nonzero captured value in Cap1,
    ''' Cap2, Cap3 order. It then clears Exento and makes the full total taxable only when ClaseCon
    ''' is exactly "NORMAL" (untrimmed and case-sensitive). Perceptions that already have a total
    ''' are left entirely untouched.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            Dim mConcepto As CLS_CONCEPTO
            For Each mConcepto In mCONCEPTOS
                If mConcepto.TipoConcepto.Trim.ToUpper = "P" And mConcepto.Total = 0 Then
                    If mConcepto.Capturado = True Then
                        If mConcepto.Cap1 <> 0 Then
                            mConcepto.Total = mConcepto.Cap1
                        ElseIf mConcepto.Cap2 <> 0 Then
                            mConcepto.Total = mConcepto.Cap2
                        ElseIf mConcepto.Cap3 <> 0 Then
                            mConcepto.Total = mConcepto.Cap3
                        Else
                            mConcepto.Total = 0
                        End If
                    End If
                    mConcepto.Exento = 0
                    mConcepto.Gravado = IIf(mConcepto.ClaseCon = "NORMAL", mConcepto.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Like fnAplicaPercepciones but for type "C" concepts, and only those already marked as
    ''' captured with a zero total. Their Exento and Gravado are always cleared, so they never feed
    ''' the PGR totals.
    ''' </summary>
    Protected Sub fnAplicaConceptos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            Dim mConcepto As CLS_CONCEPTO
            For Each mConcepto In mCONCEPTOS
                If mConcepto.TipoConcepto.Trim.ToUpper = "C" And mConcepto.Total = 0 And mConcepto.Capturado = True Then
                    If mConcepto.Capturado = True Then
                        If mConcepto.Cap1 <> 0 Then
                            mConcepto.Total = mConcepto.Cap1
                        ElseIf mConcepto.Cap2 <> 0 Then
                            mConcepto.Total = mConcepto.Cap2
                        ElseIf mConcepto.Cap3 <> 0 Then
                            mConcepto.Total = mConcepto.Cap3
                        Else
                            mConcepto.Total = 0
                        End If
                    End If
                    mConcepto.Exento = 0
                    mConcepto.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaConceptos : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Adds one concept's taxable part (Total minus Exento) to PGR1, PGR2 or PGR3 by regulation 80,
    ''' 86 or 79. It adds to running totals, so those totals must be reset before a full pass.
    ''' c_PGR1_PERCEPCION_GRAVADA_ instead rebuilds the same totals from Gravado.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86
                    mCONCEPTOS("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79
                    mCONCEPTOS("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

End Class
