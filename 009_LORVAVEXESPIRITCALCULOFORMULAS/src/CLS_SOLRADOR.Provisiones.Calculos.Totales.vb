Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Partial Public Class CLS_SOLRADOR
    Implements I_FORMULARIO

#Region "CALCULOS PARA TODOS LOS EMPLEADOS..."
#Region "Cálculos para provisiones"
    ''' <summary>
    ''' Provisions AGUI as dias_aguinaldo/365 × (DNOM + DPEND) × daily wage, using the
    ''' integration-table row that matches the worker type and seniority. For example, 15 days, DNOM
    ''' + DPEND = 7 and a daily wage of 300 give 15/365 × 7 × 300 ≈ 86.30.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim coleccionDeTiposIntegracion As DataRow()
            With mCONCEPTOS
                ' Seniority is completed years of service plus 1, so someone hired in December
                ' whose period ends in January gets 1.
                Dim mAntiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                ' The filter compares antiguedad as a quoted string and doubles any single quote
                ' in the worker type, so the DataTable filter expression stays well formed.
                coleccionDeTiposIntegracion = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mAntiguedad & "'")
                Dim valor As Double = 0
                If coleccionDeTiposIntegracion.Length > 0 Then
                    ' VB's / operator does floating division, so the integer day count divided by
                    ' 365 keeps its fraction. When no row matches, valor stays 0 and AGUI is still
                    ' overwritten with 0.
                    valor = CInt(coleccionDeTiposIntegracion(0)("dias_aguinaldo")) / 365 * (.Item("DNOM").Total _
                                                                                        + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If
                .Item("AGUI").Total = valor
            End With
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same lookup and formula as the AGUI provision, but uses the dias_vacaciones column and
    ''' writes PVAC. For example, 12 days × 7 / 365 × 300 ≈ 69.04.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim coleccionDeTiposIntegracion As DataRow()
            With mCONCEPTOS
                Dim mAntiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                coleccionDeTiposIntegracion = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mAntiguedad & "'")
                Dim valor As Double = 0
                If coleccionDeTiposIntegracion.Length > 0 Then
                    valor = CInt(coleccionDeTiposIntegracion(0)("dias_vacaciones")) / 365 * (.Item("DNOM").Total _
                                                                                + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If
                .Item("PVAC").Total = valor
            End With
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies the PVAC formula and then scales it by porcentaje_prima, which is treated as a
    ''' whole-number percent. For example, 12 days, 7 paid days, a daily wage of 300 and 25 give
    ''' 69.04 × 0.25 ≈ 17.26.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim coleccionDeTiposIntegracion As DataRow()
            With mCONCEPTOS
                Dim mAntiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                coleccionDeTiposIntegracion = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mAntiguedad & "'")
                Dim valor As Double = 0
                If coleccionDeTiposIntegracion.Length > 0 Then
                    Dim mDiasVacaciones As Integer = CInt(coleccionDeTiposIntegracion(0)("dias_vacaciones"))
                    Dim mPorcentajePrimaVacacioal As Double = CDbl(coleccionDeTiposIntegracion(0)("porcentaje_prima"))
                    valor = (mDiasVacaciones / 365 * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario) * (mPorcentajePrimaVacacioal / 100)
                End If
                .Item("PROPV").Total = valor
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes SAR as integrated wage × (period days − DAUS) × 0.02, so DAUS must already be
    ''' filled in, for example by c_NO_CALCULADO_INCAPACITADO. For example, 400 × (7 − 2) × 0.02 =
    ''' 40.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim valor As Double = 0
                ' CInt rounds a fractional DAUS total to the nearest integer, with ties going to
                ' even, before the subtraction.
                Dim mdau As Integer = CInt(.Item("DAUS").Total)
                valor = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - mdau) * 0.02
                ' If absences equal or exceed the period days, the product is zero or negative,
                ' and SAR is clamped to 0.
                valor = CDbl(IIf(valor <= 0, 0, valor))
                .Item("SAR").Total = valor
            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

#End Region
    ''' <summary>
    ''' Sets AYDE to the fixed amount 210 only for an active worker whose type, company and branch
    ''' all match the literals. In every other case AYDE keeps whatever Total it already had,
    ''' because nothing resets it.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If .Activo Then
                        If .TipoTrabajador.Trim = "SAB" Then
                            If (.ClaveCompania.Trim = "003") And (.ClaveSucursal.Trim = "043") Then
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
    ''' Rebuilds PERC and NOGR from scratch on each call by summing the Totals of the type-P
    ''' concepts in the collection.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' Elimino
                .Item("PERC").Total = 0
                .Item("NOGR").Total = 0
                ' Los concetos de tipo P de percepción
                For Each c As CLS_CONCEPTO In mCONCEPTOS
                    With c
                        ' PERC takes only the P concepts that are flagged to totalize. NOGR, on
                        ' the next line, takes P concepts of class AJUSTE whether or not they
                        ' totalize, so one concept can count toward both sums.
                        If (.TipoConcepto.Trim = "P") And (.Totaliza) Then mCONCEPTOS.Item("PERC").Total += .Total
                        If (.TipoConcepto.Trim = "P") And (.ClaseCon.Trim = "AJUSTE") Then mCONCEPTOS.Item("NOGR").Total += .Total
                    End With
                Next
            End With
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Resets DEDU and sums into it every type-D concept that totalizes. It produces the DEDU value
    ''' that the payment-split functions subtract from PERC.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' Elimino
                .Item("DEDU").Total = 0
                ' Los concetos de tipo D de Deducción
                For Each c As CLS_CONCEPTO In mCONCEPTOS
                    With c
                        If (.TipoConcepto.Trim = "D") And (.Totaliza) Then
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
    ''' Routes the net pay (PERC − DEDU) into exactly one of TARJ, CHEQ or TOTA according to the
    ''' payment type, matched case-insensitively after trimming. For example, PERC 5000 and DEDU
    ''' 1200 with "cheque" give CHEQ 3800, TARJ 0 and TOTA 0.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim mVAlor As Double = .Item("PERC").Total - .Item("DEDU").Total
                ' All three targets are zeroed first, so a payment type other than the three
                ' listed leaves each of them at 0.
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = mVAlor
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = mVAlor
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = mVAlor
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works like c_CHEQ_NOMINA_ELECTRONICA_, and additionally records an overdraft whenever DEDU
    ''' is nonzero. When DEDU is 0, SGIRO is not touched.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim mVAlor As Double = .Item("PERC").Total - .Item("DEDU").Total
                        If .Item("DEDU").Total <> 0 Then
                            ' CreaSobreGiro is called with the signed net, even when the net is
                            ' positive, together with the worker key, the current sequence and the
                            ' period key.
                            Call CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mVAlor, mPERIODO.Clave.Trim)
                            ' SGIRO stores the size of a negative net as a positive number. For
                            ' example, PERC 1000 and DEDU 1300 give a net of −300 and SGIRO 300,
                            ' and the payment concept below still receives −300.
                            If mVAlor < 0 Then
                                Dim mSobreGiroIBGC As Double = mVAlor * -1
                                .Item("SGIRO").Total = mSobreGiroIBGC
                            Else
                                .Item("SGIRO").Total = 0
                            End If
                        End If
                        .Item("CHEQ").Total = 0
                        .Item("TOTA").Total = 0
                        .Item("TARJ").Total = 0
                        If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                            .Item("TARJ").Total = mVAlor
                        ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                            .Item("CHEQ").Total = mVAlor
                        ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                            .Item("TOTA").Total = mVAlor
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For card or check payments, sets CHEQ1 to PERC minus the sum of concepts 51, 59, 65 and REDO
    ''' rather than minus DEDU. For other payment types, CHEQ1 is left unchanged.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            ' VB's Or evaluates both comparisons; either match is enough.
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
    ''' For cash payments only, sets TOTA to PERC − DEDU. Unlike the payment-split functions, it
    ''' does not zero TOTA for other payment types, so an earlier value there survives.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Sums the Exento amounts into EXEN, always overwriting EXEN with the fresh accumulator.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim c As CLS_CONCEPTO
            Dim mTotalExento As Double = 0
            With mCONCEPTOS
                ' Los concetos de tipo P de percepción
                For Each c In mCONCEPTOS
                    With c
                        ' And binds tighter than Or, so the test reads as (type P and nonzero
                        ' total) or key "49". Concept 49 is therefore counted whatever its type or
                        ' total.
                        If (.TipoConcepto.Trim = "P") And (.Total <> 0) Or .Clave.Trim = "49" Then
                            mTotalExento += .Exento
                        End If
                    End With
                Next
                .Item("EXEN").Total = mTotalExento
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Splits EXEN into a deductible part (EXDED) and the remainder (EXNDE) using FactorSubcidio as
    ''' a percent. For example, EXEN 1000 and factor 30 give EXDED 300 and EXNDE 700. When the
    ''' factor is 0, both concepts keep their previous values.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim mFactor As Double = gPARAMS02.FactorSubcidio / 100
                    Dim mExentoDed As Double = .Item("EXEN").Total * mFactor
                    Dim mExentoNDed As Double = .Item("EXEN").Total - mExentoDed
                    .Item("EXDED").Total = mExentoDed
                    .Item("EXNDE").Total = mExentoNDed
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Buckets each concept's Gravado amount by its Reglamento value: 80 goes to PGR1, 86 to PGR2
    ''' and 79 to PGR3. Any other value is ignored. All three targets are overwritten every call,
    ''' even with 0.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim c As CLS_CONCEPTO
            Dim mTotalReg01 As Double = 0
            Dim mTotalReg02 As Double = 0
            Dim mTotalReg03 As Double = 0
            With mCONCEPTOS
                For Each c In mCONCEPTOS
                    With c
                        Select Case .Reglamento
                            Case 80 : mTotalReg01 += .Gravado
                            Case 86 : mTotalReg02 += .Gravado
                            Case 79 : mTotalReg03 += .Gravado
                        End Select
                    End With
                Next
                .Item("PGR1").Total = mTotalReg01
                .Item("PGR2").Total = mTotalReg02
                .Item("PGR3").Total = mTotalReg03

            End With
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Resets and then accumulates 2%SN, its base B2%N, and BIETU from lists of concept keys kept
    ''' in gPARAMS02.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim c As CLS_CONCEPTO
            Dim s As String
            With mCONCEPTOS
                ' inicializo
                .Item("2%SN").Total = 0
                .Item("B2%N").Total = 0
                .Item("BIETU").Total = 0
                ' Los concetos de tipo P de percepción
                For Each c In mCONCEPTOS
                    With c
                        ' The key gets a trailing comma and the search string gets a leading
                        ' comma, so key 1 does not match inside an entry like 10 or 21.
                        s = .Clave.Trim & ","
                        ' InStr returns a position rather than a Boolean. And-ing it with True
                        ' (−1) keeps the position, which is nonzero whenever the key is found. The
                        ' test also requires a totalizing type-P concept with a nonzero total.
                        If (InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & s) And _
                                        (.TipoConcepto.Trim = "P") And _
                                        (.Total <> 0) And _
                                        (.Totaliza) _
                                        ) Then
                            ' Accumulates the concept's total times the configured rate, and adds
                            ' the total itself to B2%N. For example, a rate of 0.02 on a total of
                            ' 1000 adds 20 to 2%SN and 1000 to B2%N.
                            mCONCEPTOS.Item("2%SN").Total += (.Total * gPARAMS02._2PorcientoSobreNomina)
                            mCONCEPTOS.Item("B2%N").Total += .Total
                        End If
                        ' The IETU list matches the whole key between commas, without the type
                        ' or Totaliza filters.
                        If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & .Clave.Trim & ",") Then
                            mCONCEPTOS.Item("BIETU").Total += .Total
                        End If
                    End With
                Next
            End With
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes REMA only when the operation mode starts with "A". In any other mode, REMA keeps
    ''' its previous Total.
    ''' </summary>
    Public Function c_REMA_REMANENTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                    .Item("REMA").Total = 0
                    ' A positive captured Cap1 becomes REMA minus everything already routed to
                    ' TOTA, CHEQ and TARJ, so the payment-split function must run first. For
                    ' example, Cap1 5000 with 3800 paid gives REMA 1200. Otherwise REMA stays at
                    ' the 0 set just above.
                    If .Item("REMA").Cap1 > 0 Then
                        .Item("REMA").Total = .Item("REMA").Cap1 - (.Item("TOTA").Total + .Item("CHEQ").Total + .Item("TARJ").Total)
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_REMA_REMANENTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured AEAD value wins. Otherwise AEAD becomes 0.1887 of a positive REMA, for example
    ''' 1200 × 0.1887 = 226.44. If REMA is 0 or less and nothing was captured, AEAD is left
    ''' untouched.
    ''' </summary>
    Public Function c_AEAD_APOYO_ACT_DEPORTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("AEAD").Capturado Then
                    .Item("AEAD").Total = .Item("AEAD").Cap1
                Else
                    If .Item("REMA").Total > 0 Then
                        .Item("AEAD").Total = .Item("REMA").Total * 0.1887
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_AEAD_APOYO_ACT_DEPORTIVA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as AEAD with factor 0.3774. For example, REMA 1200 gives AEBE 452.88.
    ''' </summary>
    Public Function c_AEBE_APOYO_BECAS_ESTUDIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("AEBE").Capturado Then
                    .Item("AEBE").Total = .Item("AEBE").Cap1
                Else
                    If .Item("REMA").Total > 0 Then
                        .Item("AEBE").Total = .Item("REMA").Total * 0.3774
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_AEBE_APOYO_BECAS_ESTUDIO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as AEAD with factor 0.0565. For example, REMA 1200 gives AEDE 67.80.
    ''' </summary>
    Public Function c_AEDE_APOYO_DESAYUNO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("AEDE").Capturado Then
                    .Item("AEDE").Total = .Item("AEDE").Cap1
                Else
                    If .Item("REMA").Total > 0 Then
                        .Item("AEDE").Total = .Item("REMA").Total * 0.0565
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_AEDE_APOYO_DESAYUNO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as AEAD with factor 0.1887 applied to REMA, unless AERE was captured.
    ''' </summary>
    Public Function c_AERE_APOYO_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("AERE").Capturado Then
                    .Item("AERE").Total = .Item("AERE").Cap1
                Else
                    If .Item("REMA").Total > 0 Then
                        .Item("AERE").Total = .Item("REMA").Total * 0.1887
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_AERE_APOYO_RETIRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as AEAD with factor 0.1887 applied to REMA, unless AGMD was captured.
    ''' </summary>
    Public Function c_AGMD_APOYO_GASTOS_MEDICOS_DENTALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("AGMD").Capturado Then
                    .Item("AGMD").Total = .Item("AGMD").Cap1
                Else
                    If .Item("REMA").Total > 0 Then
                        .Item("AGMD").Total = .Item("REMA").Total * 0.1887
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_AGMD_APOYO_GASTOS_MEDICOS_DENTALES_ : " & ex.Message)
        End Try
    End Function
#Region "CALCULO INCAPACIDADES "
    ''' <summary>
    ''' Copies the worker's incapacity, vacation and absence day counts into DINCAP, DVAC and DAUS.
    ''' DAUS is the value the SAR provision later subtracts from the period days.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                .Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
                .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                ' For card or check payments only CHEQ is zeroed, so TARJ is not cleared here. For
                ' every other payment type TOTA is zeroed.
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
#End Region
#End Region
End Class
