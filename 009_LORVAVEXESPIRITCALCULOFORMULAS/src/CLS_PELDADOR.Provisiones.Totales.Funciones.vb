' Computes the Total of payroll concepts for one worker and period, each method reading and
' writing entries in the shared concepts collection by key. Some concepts are provisions worked
' out from day counts and daily wages; others add up perceptions ("P") or deductions ("D"); others
' split the net pay by payment type or work out exempt and taxed amounts. Because each step reads
' totals that earlier steps wrote, order matters: perceptions must be final before PERC and DEDU
' are summed, those two before CHEQ, TOTA or TARJ, and EXEN before EXDED/EXNDE. Exceptions are
' shown in a message box and swallowed, so a failed step leaves its targets unchanged. Two helpers
' read capture values for a worker through a stored procedure.
Imports System.Data.SqlClient
Imports LORVAVEX.BaseDeDatos
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.INTERFASE

Partial Public Class CLS_PELDADOR
    Implements I_FORMULARIO

    ''' <summary>
    ''' Writes PVAC's Total and returns nothing. A captured value wins; otherwise the provision is
    ''' the table's yearly vacation days divided by 365, times the paid days, times the daily wage.
    ''' </summary>
    Public Function c_PVAC_ProvisionVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTO = mCONCEPTOS.Item("PVAC")
            ' CInt rounds to the nearest whole number, with halves going to the even number, so
            ' fractional day totals from DVIG and DICG lose precision here.
            Dim dias_vigentes As Integer = CInt(mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DICG").Total)
            Dim dias_vacaciones As Integer = CInt(mCONCEPTOS.Item("DVAC").Total)
            Dim dias_pendientes As Integer = CInt(mCONCEPTOS.Item("DPEND").Total)
            Dim faltas_injustificadas As Integer = CInt((mCONCEPTOS.Item("DINCAP").Total))
            Dim dias_maternidad As Integer = CInt(mCONCEPTOS.Item("DIASM").Total)
            Dim dicg As Integer = CInt(mCONCEPTOS.Item("DIAST").Total)
            Dim dias_ausentismo As Integer = CInt(mCONCEPTOS.Item("DAUS").Total)
            'Verifica si el concepto fue capturado
            If mCONCEPTO.Capturado Then 'Si fué capturado {->
                ' The captured value is the first nonzero of Cap1, Cap2, Cap3. For example, Cap1 =
                ' 0 and Cap2 = 350 gives Total 350; all three zero gives Total 0.
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
                'Si fué capturado }
            Else 'Si no fué capturado {->
                ' Seniority is the number of completed years plus one. A worker hired in December
                ' whose period ends the next January gets 0 + 1 = 1. Within the first year the value is 1.
                Dim antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim calculo As Double
                ' Looks up the row for this worker type and seniority year, with seniority
                ' compared as text in the filter. Several matching rows mean only the first is
                ' used.
                Dim registros_integracion As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & antiguedad & "'")
                If registros_integracion.Length > 0 Then
                    ' The "/" operator is floating-point division, so 12/365 is not cut to zero.
                    ' Example: 12 days, 10 + 3 + 2 = 15 paid days, wage 500 gives 12/365 × 15 ×
                    ' 500 ≈ 246.58.
                    calculo = CInt(registros_integracion(0)("dias_vacaciones")) / 365 * (dias_vigentes + dias_vacaciones + dias_pendientes) * mTRABAJADOR.SueldoDiario

                End If
                ' When no table row matches, calculo keeps its default 0, so PVAC is set to 0
                ' rather than left as it was.
                mCONCEPTO.Total = calculo
            End If
        Catch ex As Exception
            MessageBox.Show("c_PVAC_ProvisionVacaciones : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same flow as the PVAC provision, scaled by the premium percentage from the same table row.
    ''' Writes PROPV's Total.
    ''' </summary>
    Public Function c_PROPV_ProvisionPrimaVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTO = mCONCEPTOS.Item("PROPV")
            Dim dias_vigentes As Integer = CInt(mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DICG").Total)
            Dim dias_vacaciones As Integer = CInt(mCONCEPTOS.Item("DVAC").Total)
            Dim dias_pendientes As Integer = CInt(mCONCEPTOS.Item("DPEND").Total)
            Dim faltas_injustificadas As Integer = CInt((mCONCEPTOS.Item("DINCAP").Total))
            Dim dias_maternidad As Integer = CInt(mCONCEPTOS.Item("DIASM").Total)
            Dim dicg As Integer = CInt(mCONCEPTOS.Item("DIAST").Total)
            Dim dias_ausentismo As Integer = CInt(mCONCEPTOS.Item("DAUS").Total)
            'Verifica si el concepto fue capturado
            If mCONCEPTO.Capturado Then 'Si fué capturado {->
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
                'Si fué capturado }
            Else 'Si no fué capturado {->
                Dim antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim calculo As Double
                Dim registros_integracion As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & antiguedad & "'")
                If registros_integracion.Length > 0 Then
                    ' Both columns go through implicit conversion from the DataRow object, so a
                    ' DBNull value raises an exception and the Catch leaves PROPV unchanged.
                    Dim diasVacaciones As Integer = registros_integracion(0)("dias_vacaciones")
                    Dim prima As Double = registros_integracion(0)("porcentaje_prima")
                    ' Example: 12 days, 15 paid days, wage 500 and porcentaje_prima 25 give 246.58
                    ' × 0.25 ≈ 61.64. Unlike PVAC, this uses the integrated wage's counterpart
                    ' nowhere; it uses SueldoDiario.
                    calculo = ((diasVacaciones) / 365 * (dias_vigentes + dias_vacaciones + dias_pendientes) * mTRABAJADOR.SueldoDiario) * (prima / 100)
                End If
                mCONCEPTO.Total = calculo
            End If
        Catch ex As Exception
            MessageBox.Show("c_PROPV_ProvisionPrimaVacaciones : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes SAR's Total: a captured value, or otherwise 2% of the integrated daily wage over the
    ''' paid days. It uses no seniority table.
    ''' </summary>
    Public Function c_SAR_ProvisionSAR(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTO = mCONCEPTOS.Item("SAR")
            Dim dias_vigentes As Integer = CInt(mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DICG").Total)
            Dim dias_vacaciones As Integer = CInt(mCONCEPTOS.Item("DVAC").Total)
            Dim dias_pendientes As Integer = CInt(mCONCEPTOS.Item("DPEND").Total)
            Dim faltas_injustificadas As Integer = CInt((mCONCEPTOS.Item("DINCAP").Total))
            Dim dias_maternidad As Integer = CInt(mCONCEPTOS.Item("DIASM").Total)
            Dim dicg As Integer = CInt(mCONCEPTOS.Item("DIAST").Total)
            Dim dias_ausentismo As Integer = CInt(mCONCEPTOS.Item("DAUS").Total)
            'Verifica si el concepto fue capturado
            If mCONCEPTO.Capturado Then 'Si fué capturado {->
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
                'Si fué capturado }
            Else 'Si no fué capturado {->
                ' Example: SueldoIntegrado 600 and 15 paid days give 600 × 15 × 0.02 = 180.
                mCONCEPTO.Total = (mTRABAJADOR.SueldoIntegrado * (dias_vigentes + dias_vacaciones + dias_pendientes) * 0.02)
            End If
        Catch ex As Exception
            MessageBox.Show("c_SAR_ProvisionSAR : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Resets and rebuilds PERC and NOGR from every concept in the collection. It must run after
    ''' all perception totals are final, because later net-pay steps read PERC.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                ' VB's And does not short-circuit, so both sides are always evaluated. A
                ' perception counts toward PERC only when its Totaliza flag is set.
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS.Item("PERC").Total += mCONCEPTO.Total
                End If
                ' NOGR sums perceptions whose class is AJUSTE, whatever their Totaliza flag, so
                ' one concept can add to both PERC and NOGR.
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS.Item("NOGR").Total += mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Resets DEDU and adds every deduction-type concept whose Totaliza flag is set. Like PERC, it
    ''' must run before CHEQ or TOTA is derived.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTOS.Item("DEDU").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS.Item("DEDU").Total += mCONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured CHEQ takes the first nonzero of Cap1 to Cap3. When all are zero, the
                ' last branch sets Total to Cap1, which is 0.
                If .Item("CHEQ").Capturado Then
                    If .Item("CHEQ").Cap1 <> 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap1
                    ElseIf .Item("CHEQ").Cap2 <> 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap2
                    ElseIf .Item("CHEQ").Cap3 <> 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap3
                    ElseIf .Item("CHEQ").Cap1 = 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap1
                    End If
                Else
                    ' Pay type is compared after trimming and upper-casing. For any other pay
                    ' type, CHEQ keeps whatever Total it already had.
                    If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                        .Item("CHEQ").Total = .Item("PERC").Total - .Item("DEDU").Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net pay for card or check workers, worked out from PERC minus only concepts 51, 59, 65 and
    ''' REDO instead of the full DEDU total. Nothing is written for other pay types.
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
    ''' Cash counterpart of the CHEQ method. A captured value wins; otherwise TOTA = PERC − DEDU
    ''' only when the pay type is EFECTIVO.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("TOTA").Capturado Then
                    If .Item("TOTA").Cap1 <> 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap1
                    ElseIf .Item("TOTA").Cap2 <> 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap2
                    ElseIf .Item("TOTA").Cap3 <> 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap3
                    ElseIf .Item("TOTA").Cap1 = 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap1
                    End If
                Else
                    If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                        .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Puts the net pay into exactly one of TARJ, CHEQ or TOTA by pay type, after zeroing all
    ''' three. An unrecognised pay type leaves all three at zero. Example: PERC 5000 and DEDU 800
    ''' for TARJETA give TARJ 4200.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim total As Double
                total = .Item("PERC").Total - .Item("DEDU").Total
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = total
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = total
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = total
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim TotalCon As Double = 0.0
            For Each mCONCEPTO In mCONCEPTOS
                ' And binds tighter than Or, so this reads as (perception with nonzero total) Or
                ' key "49". Concept 49 adds its Exento whatever its type or total.
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 Or mCONCEPTO.Clave.Trim = "49" Then


                    TotalCon += mCONCEPTO.Exento
                End If
            Next
            ' Overwrites EXEN with the fresh sum, so running this again gives the same result.
            mCONCEPTOS.Item("EXEN").Total = TotalCon

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Splits EXEN by the subsidy factor, given as a percentage, and needs EXEN to be computed
    ''' first. Example: factor 53 and EXEN 1000 give EXDED 530 and EXNDE 470. When the factor is 0,
    ''' EXDED and EXNDE keep their earlier totals.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim subsidio As Double = gPARAMS02.FactorSubcidio / 100
                    Dim exdeducible As Double = .Item("EXEN").Total * subsidio
                    Dim exno_deducible As Double = .Item("EXEN").Total - exdeducible
                    .Item("EXDED").Total = exdeducible
                    .Item("EXNDE").Total = exno_deducible
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only wraps GENERA_PERCEPCION_GRAVADA_ so that any exception it raises is reported under this
    ''' concept's name.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim StrBusca As String
            ' Reset first, because the loop only adds to the total.
            mCONCEPTOS.Item("2%SN").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                ' The surrounding commas make the search look for ",key," inside the comma-separated
                ' list, with a leading comma added to it. A nonzero InStr position counts as found.
                StrBusca = "," & mCONCEPTO.Clave.Trim & ","
                ' Spaces are removed from the configured list first. A key matches only when a
                ' comma follows it in the list, so the last listed key needs a trailing comma in
                ' the setting to be included.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), StrBusca) And mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 And mCONCEPTO.Totaliza Then
                    ' Each qualifying perception adds its total times the configured factor.
                    ' Example: totals 8000 and 2000 with a factor of 0.02 add 200.
                    mCONCEPTOS.Item("2%SN").Total += mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Zeroes the net-pay concept that fits the pay type: CHEQ for card or check, and TOTA for any
    ''' other value, including cash or an empty type.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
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
    ''' Loops over every concept, but the result of each InStr test only overwrites a local
    ''' variable, so no concept is changed.
    ''' </summary>
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim bolIncluirIETU As Boolean
            For Each mCONCEPTO In mCONCEPTOS
                bolIncluirIETU = InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim)
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Delegates to EXENTOS_INDEMNIZACION_G_ and reports its exceptions under this method's name.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns column cap1 from the first row that sp_CAL_Get_No_Prima_ returns for the worker, or
    ''' 0 when there are no rows. On an exception it shows a message and returns Nothing.
    ''' </summary>
    Public Function Get_No_Primas_(ByVal clave_trabajador As String)
        Dim SQLcon As SqlConnection = Nothing
        Dim Comand As SqlCommand
        Dim Adato As SqlDataAdapter
        Dim Datos As New DataTable
        Dim no_primas As Double
        Try
            SQLcon = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQLcon.Open()

            Comand = New SqlCommand
            Comand.Connection = SQLcon
            ' CommandTimeout is in seconds, so this allows a very long-running procedure before
            ' the call fails.
            Comand.CommandTimeout = 30000
            Comand.CommandType = CommandType.StoredProcedure
            Comand.CommandText = "sp_CAL_Get_No_Prima_"

            Comand.Parameters.Add("@clave_trabajador", CObj(clave_trabajador))

            Adato = New SqlClient.SqlDataAdapter(Comand)
            Adato.Fill(Datos)
            If Datos.Rows.Count > 0 Then

                ' Implicit conversion to Double. A DBNull in cap1 raises an exception, which is
                ' then reported by the Catch.
                no_primas = Datos.Rows(0).Item("cap1")

            End If
            Return no_primas

        Catch ex As Exception
            MessageBox.Show("Get_No_Primas_: " & ex.Message)
        Finally
            ' The Finally closes the connection on both success and failure, including when Open
            ' itself failed after the object was created.
            If SQLcon IsNot Nothing Then SQLcon.Close()
        End Try
    End Function
    ''' <summary>
    ''' Same stored-procedure call as Get_No_Primas_, but it reads column cap2 from the first row,
    ''' with the same 0 and Nothing results.
    ''' </summary>
    Public Function Get_No_Primas2_(ByVal clave_trabajador As String)
        Dim SQLcon As SqlConnection = Nothing
        Dim Comand As SqlCommand
        Dim Adato As SqlDataAdapter
        Dim Datos As New DataTable
        Dim no_primas As Double
        Try
            SQLcon = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQLcon.Open()

            Comand = New SqlCommand
            Comand.Connection = SQLcon
            Comand.CommandTimeout = 30000
            Comand.CommandType = CommandType.StoredProcedure
            Comand.CommandText = "sp_CAL_Get_No_Prima_"

            Comand.Parameters.Add("@clave_trabajador", CObj(clave_trabajador))

            Adato = New SqlClient.SqlDataAdapter(Comand)
            Adato.Fill(Datos)
            If Datos.Rows.Count > 0 Then

                no_primas = Datos.Rows(0).Item("cap2")

            End If
            Return no_primas

        Catch ex As Exception
            MessageBox.Show("Get_No_Primas2_: " & ex.Message)
        Finally
            If SQLcon IsNot Nothing Then SQLcon.Close()
        End Try
    End Function

    ''' <summary>
    ''' Fills in perceptions that still have a zero total from their captured values and resets
    ''' their exempt and taxed split. The annual, balance, overtime and operation parameters are not
    ''' read here.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                         ByVal Operacion As String)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                ' Type is compared case-insensitively. Concepts that already have a nonzero total
                ' are skipped entirely, so their Exento and Gravado stay as they are.
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0 Then 'Es percepcion y no tiene total
                    If mCONCEPTO.Capturado Then
                        'Verifica si el concepto fue capturado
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
                    ' Runs for every zero-total perception, captured or not, so an uncaptured one
                    ' ends with Exento 0 and Gravado 0.
                    mCONCEPTO.Exento = 0
                    ' ClaseCon is compared without trimming and with exact case, so only exactly
                    ' "NORMAL" makes the whole total taxable; any other class gets Gravado 0.
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

End Class
