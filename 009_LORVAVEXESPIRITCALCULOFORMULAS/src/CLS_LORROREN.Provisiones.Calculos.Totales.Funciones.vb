' These functions work out one worker's payroll figures on a shared collection of concepts keyed
' by short codes such as "PERC", "DEDU" or "50". Each function reads the Total of some concepts
' and writes the Total of others, so the call order matters. c_PERC_PERCEPCIONES_ and
' c_DEDU_DEDUCCIONES_ must run after the concepts they sum, and the payment functions read PERC
' and DEDU. c_EXEN_DEDUCIBLE_ splits the EXEN value that c_EXEN_EXENTOS_NOMINA_ writes. Settings
' come from gPARAMS02 and lookups from dbTIPOSINTEGRACION, and every function catches its own
' exceptions and shows a message box, so totals written before a failure remain and the run
' continues.
Imports System.Math
Imports MINETRA.RELACION_LABORAL
Imports MinetraLogic
Imports System.Data.SqlClient

Partial Public Class CLS_LORROREN
    Implements I_FORMULARIO


    ''' <summary>
    ''' PVAC is the table's vacation days for this worker type and seniority year, divided by 365,
    ''' times the days counted (DNOM + DPEND + extra day), times the daily wage. Example: 12 days,
    ''' DNOM 15, DPEND 0, extra 1 and a daily wage of 300 give 12/365 × 16 × 300 ≈ 157.81.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                With mTRABAJADOR

                    With mPERIODO

                        ' The month length comes from the month of FechaInicial, not FechaFinal.
                        Dim DiasDelMes As Integer = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        Dim DIA_EXTRAS As Integer = 0
                        ' The extra day applies only when all five conditions hold. And does not
                        ' short-circuit, so every operand is evaluated even after one is False.
                        If (DiasDelMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True) Then
                            DIA_EXTRAS = 1
                        End If

                        ' Completed years of service, and the +1 makes the first year 1. Someone
                        ' hired in December whose period ends the next January gets 0 + 1 = 1.
                        Dim AF_AUX As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                        Dim dias As Double

                        ' The filter is built by joining text, so a quote character in
                        ' TipoTrabajador makes the expression invalid. The exception then goes to
                        ' the catch block and PVAC keeps its previous Total.
                        Dim filaDIAS() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & AF_AUX & "'")

                        ' Only the first matching row is used. When no row matches, PVAC becomes 0
                        ' and not an error.
                        If filaDIAS.Length > 0 Then
                            dias = (CInt(filaDIAS(0)("dias_vacaciones")) / 365) * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + DIA_EXTRAS) * mTRABAJADOR.SueldoDiario
                        Else
                            dias = 0
                        End If

                        mCONCEPTOS.Item("PVAC").Total = dias
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' PROPV uses the same lookup as PVAC, scaled by porcentaje_prima/100 and without the extra
    ''' day. Example: 12 days, 15 days counted, a daily wage of 300 and 25% give 12/365 × 15 × 300 ×
    ''' 0.25 ≈ 36.99.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim AF_AUX As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim IMPORTE As Double


                Dim filaDIAS() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & AF_AUX & "'")

                If filaDIAS.Length > 0 Then
                    ' Assigning the field to an Integer rounds any fractional day count before the
                    ' division.
                    Dim dias As Integer = filaDIAS(0)("dias_vacaciones")
                    Dim porcentajePv As Double = filaDIAS(0)("porcentaje_prima")
                    IMPORTE = ((dias / 365) * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario) * (porcentajePv / 100)
                Else
                    IMPORTE = 0
                End If


                .Item("PROPV").Total = IMPORTE
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' SAR is SueldoIntegrado × (period Dias + extra day − DAUS) × 0.02. Example: 500 × (15 + 1 −
    ''' 2) × 0.02 = 140. When absences exceed the days, the result is negative.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim DiasDelMes As Integer = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        Dim DIA_EXTRAS As Integer = 0
                        If (DiasDelMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True) Then
                            DIA_EXTRAS = 1
                        End If

                        Dim DIAS_AUX As Double


                        Dim DIAS_AUSENTISMO_INCAPACIDAD As Integer
                        ' DAUS is filled from DiasAusentismo by c_NO_CALCULADO_INCAPACITADO.
                        ' Converting it to Integer rounds any fractional Total.
                        DIAS_AUSENTISMO_INCAPACIDAD = mCONCEPTOS.Item("DAUS").Total
                        ' The innermost With is mPERIODO, so .Dias is the period's day count.
                        DIAS_AUX = mTRABAJADOR.SueldoIntegrado * ((.Dias + DIA_EXTRAS) - (DIAS_AUSENTISMO_INCAPACIDAD)) * 0.02


                        mCONCEPTOS.Item("SAR").Total = DIAS_AUX
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' AYDE gets the fixed 210.0 only for an active worker of type "SAB" in company "003" and
    ''' branch "043". In every other case AYDE is left as it was, not set to 0.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If .Activo Then
                        If .TipoTrabajador.Trim() = "SAB" Then
                            If .ClaveCompania.Trim = "003" And .ClaveSucursal.Trim = "043" Then
                                mCONCEPTOS.Item("AYDE").Total = 210.0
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
    ''' Both totals are reset before the loop, so calling this again recomputes them instead of
    ''' adding twice. The two tests are independent, so an "AJUSTE" perception that also has
    ''' Totaliza set counts in both PERC and NOGR.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0
            Dim mCONCEPTO As CLS_CONCEPTO = Nothing
            '. Al total de percepciones se suman todos las percepciones totalizables
            For Each mCONCEPTO In mCONCEPTOS
                With mCONCEPTO
                    If .TipoConcepto.Trim = "P" And .Totaliza = True Then
                        mCONCEPTOS.Item("PERC").Total += mCONCEPTO.Total
                    End If
                    ' NOGR does not check Totaliza, so it includes "AJUSTE" perceptions that PERC
                    ' leaves out.
                    If .TipoConcepto.Trim = "P" And .ClaseCon.Trim = "AJUSTE" Then
                        mCONCEPTOS.Item("NOGR").Total += mCONCEPTO.Total
                    End If
                End With
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' DEDU is reset, then it sums every "D" concept with Totaliza set. The comparison is
    ''' case-sensitive on the trimmed type.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            mCONCEPTOS.Item("DEDU").Total = 0
            Dim mCONCEPTO As CLS_CONCEPTO = Nothing
            For Each mCONCEPTO In mCONCEPTOS
                With mCONCEPTO
                    If .TipoConcepto.Trim = "D" And .Totaliza = True Then
                        mCONCEPTOS.Item("DEDU").Total += mCONCEPTO.Total
                    End If
                End With
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The net (PERC − DEDU) goes to exactly one of TARJ, CHEQ or TOTA, chosen by the trimmed,
    ''' upper-cased TipoPago. Any other payment type leaves all three at 0. A negative net is passed
    ''' through unchanged.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The net is read before the resets below, so it needs PERC and DEDU from their
                ' own functions, which must already have run.
                Dim IMPORTE As Double = .Item("PERC").Total - .Item("DEDU").Total

                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0


                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = IMPORTE
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = IMPORTE
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = IMPORTE
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This works like c_CHEQ_NOMINA_ELECTRONICA_, and when DEDU is nonzero it first calls
    ''' CreaSobreGiro and sets SGIRO. Example: PERC 1000 and DEDU 1200 give a net of −200, so SGIRO
    ''' becomes 200 and −200 still goes to the payment concept. When DEDU is 0, SGIRO is not
    ''' touched.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO

                        Dim IMPORTE As Double = mCONCEPTOS.Item("PERC").Total - mCONCEPTOS.Item("DEDU").Total
                        If mCONCEPTOS.Item("DEDU").Total <> 0 Then
                            ' Inside the With blocks, .SecuenciaActual and .Clave resolve to
                            ' mPERIODO, while the worker key is named explicitly.
                            CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, .SecuenciaActual, IMPORTE, .Clave.Trim)
                            If IMPORTE < 0 Then
                                Dim SOBREGIRO As Double = IMPORTE * -1
                                mCONCEPTOS.Item("SGIRO").Total = SOBREGIRO
                            Else
                                mCONCEPTOS.Item("SGIRO").Total = 0
                            End If
                        End If


                        mCONCEPTOS.Item("CHEQ").Total = 0
                        mCONCEPTOS.Item("TOTA").Total = 0
                        mCONCEPTOS.Item("TARJ").Total = 0

                        If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                            mCONCEPTOS.Item("TARJ").Total = IMPORTE
                        ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                            mCONCEPTOS.Item("CHEQ").Total = IMPORTE
                        ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                            mCONCEPTOS.Item("TOTA").Total = IMPORTE
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For card or cheque, CHEQ1 is PERC minus concepts 51, 59, 65 and REDO, not minus DEDU. For
    ''' any other payment type CHEQ1 is left unchanged.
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
    ''' TOTA is set only for cash payment and left untouched otherwise. This differs from the
    ''' payment functions above, which reset it.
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
    ''' EXEN sums Exento over every perception with a nonzero Total. Concept "49" is always
    ''' included, whatever its type or Total. The sum starts from a local 0, so each call recomputes
    ''' EXEN.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO = Nothing
            Dim IMPORTE_EXENTO_NOMINA As Double = 0

            For Each mCONCEPTO In mCONCEPTOS
                With mCONCEPTO
                    If (.TipoConcepto.Trim = "P" And .Total <> 0) Or (.Clave.Trim = "49") Then
                        IMPORTE_EXENTO_NOMINA += .Exento
                    End If
                End With
            Next
            mCONCEPTOS.Item("EXEN").Total = IMPORTE_EXENTO_NOMINA
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' EXEN is split by FactorSubcidio as a percentage: EXDED = EXEN × factor/100, and EXNDE gets
    ''' the rest. Example: EXEN 1000 with a factor of 53 gives 530 and 470. A factor of 0 leaves
    ''' both concepts unchanged.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim AUX_PORCENTAJE_DED As Double = (gPARAMS02.FactorSubcidio / 100)
                    Dim AUX_MP_DED As Double = .Item("EXEN").Total * AUX_PORCENTAJE_DED
                    Dim AUX_EXEN_NDED As Double = .Item("EXEN").Total - AUX_MP_DED
                    .Item("EXDED").Total = AUX_MP_DED
                    .Item("EXNDE").Total = AUX_EXEN_NDED
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' This only wraps GENERA_PERCEPCION_GRAVADA_, so an exception from it is shown under this
    ''' function's name.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 2%SN, B2%N and BIETU are reset first, then built up in one pass over the concepts.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0

            Dim mCONCEPTO As CLS_CONCEPTO = Nothing
            Dim BUSCA As String
            For Each mCONCEPTO In mCONCEPTOS
                ' The key must match a whole entry of Conceptos2pSn between commas, spaces
                ' ignored, so "5" matches neither "50," nor "15,".
                BUSCA = "," & mCONCEPTO.Clave.Trim & ","
                With mCONCEPTO
                    ' InStr returns a position, and And with the Boolean test gives a nonzero
                    ' value only when both hold. For 2%SN, a concept must be in the list, be a
                    ' "P", have a nonzero Total and have Totaliza set. Example: a Total of 1000 at
                    ' a rate of 0.02 adds 20 to 2%SN and 1000 to B2%N.
                    If (InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", BUSCA) And .TipoConcepto.Trim = "P") And (.Total <> 0) And .Totaliza = True Then
                        mCONCEPTOS.Item("2%SN").Total += .Total * gPARAMS02._2PorcientoSobreNomina
                        mCONCEPTOS.Item("B2%N").Total += .Total
                    End If
                    ' ConceptosIETU is a comma-separated list, and a key counts only when it
                    ' equals a whole entry.
                    If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCONCEPTO.Clave.Trim & ",") <> 0 Then
                        ' BIETU has no type, Total or Totaliza filter, so any listed concept is
                        ' added, deductions included.
                        mCONCEPTOS.Item("BIETU").Total += .Total
                    End If
                End With
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' DINCAP and DAUS are copied from the worker so later steps such as SAR can read them. For
    ''' card or cheque only CHEQ is zeroed, for every other payment type only TOTA is zeroed, and
    ''' TARJ is never touched.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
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
    ''' Nothing happens unless 01A has at least one nonzero capture. Then 01A, 61 and 50 are worked
    ''' out in that order, each from the one before. Example: 01A Cap1 100 at TipoCambio 20 gives
    ''' 2000, half of which is 1000. With 65A at 150, 61 becomes 850, and with CHEQ at 300, 50
    ''' becomes 550.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                Dim DiasDelMes As Integer = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                With mCONCEPTOS
                    Dim IMPORTE_01A As Double
                    Dim IMPORTE_50_PESOS As Double = .Item("50").Total

                    ' Cap1 is a foreign amount converted at TipoCambio, while Cap2 and Cap3 are
                    ' taken as is. Example: 100 × 20 = 2000, and half of that is 1000.
                    If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                        If .Item("01A").Cap1 <> 0 Then

                            .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                            IMPORTE_01A = (.Item("01A").Total / 2)
                        ElseIf .Item("01A").Cap2 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap2
                            IMPORTE_01A = (.Item("01A").Total / 2)
                        ElseIf .Item("01A").Cap3 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap3
                            IMPORTE_01A = (.Item("01A").Total / 2)
                        End If

                        ' A captured 61 wins, in the order Cap1, Cap2, Cap3. Only when none is
                        ' captured is 61 derived from half of 01A.
                        If .Item("61").Cap1 <> 0 Then
                            .Item("61").Total = .Item("61").Cap1
                        ElseIf .Item("61").Cap2 <> 0 Then
                            .Item("61").Total = .Item("61").Cap2
                        ElseIf .Item("61").Cap3 <> 0 Then
                            .Item("61").Total = .Item("61").Cap3
                        Else
                            ' The derived value is stored as Cap1, marked Capturado, and passed to
                            ' InsertIncidencia with the worker key.
                            .Item("61").Total = IMPORTE_01A - .Item("65A").Total
                            .Item("61").Cap1 = .Item("61").Total
                            .Item("61").Capturado = True
                            .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                        End If

                        ' A captured 50 in Cap1 is itself reduced by CHEQ and written back to
                        ' Cap1. This means CHEQ must already hold this run's value.
                        If .Item("50").Cap1 <> 0 Then
                            .Item("50").Cap1 = .Item("50").Cap1 - .Item("CHEQ").Total
                            .Item("50").Total = .Item("50").Cap1
                            .Item("50").Capturado = True
                            .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        ElseIf .Item("50").Cap2 <> 0 Then
                            .Item("50").Total = .Item("50").Cap2
                        ElseIf .Item("50").Cap3 <> 0 Then
                            .Item("50").Total = .Item("50").Cap3
                        Else
                            ' With no capture, 50 is 61 minus CHEQ, so 61 must be set above before
                            ' this step.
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

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO = Nothing

            For Each mCONCEPTO In mCONCEPTOS
                With mCONCEPTO
                    If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) <> 0 Then
                    End If
                End With
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' This step only touches perceptions whose Total is still 0; the type is compared upper-cased.
    ''' A captured one takes the first nonzero of Cap1, Cap2 or Cap3, or 0 if all are 0. Perceptions
    ''' that already have a Total keep their Exento and Gravado.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)

        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS

                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0 Then
                    If (mCONCEPTO.Capturado) Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    End If
                    mCONCEPTO.Exento = 0

                    ' The comparison trims ClaseCon and is case-sensitive. Exento is always
                    ' reset to 0 here.
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon.Trim = "NORMAL", mCONCEPTO.Total, 0)
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The taxable part (Total − Exento) of one concept is added to PGR1, PGR2 or PGR3 when
    ''' Reglamento is 80, 86 or 79. Any other value adds nothing. Example: Total 1000 and Exento 400
    ''' with Reglamento 80 add 600 to PGR1. These totals are never reset here, so calling this twice
    ''' for the same concept adds its amount twice.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 86
                    mCONCEPTOS.Item("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 79
                    mCONCEPTOS.Item("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

End Class
