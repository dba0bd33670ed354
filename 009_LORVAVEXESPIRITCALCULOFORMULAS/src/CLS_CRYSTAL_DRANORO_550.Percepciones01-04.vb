' Computes one worker's payroll amounts for one period: base pay, fee-based pay, commissions,
' extra-quarter pay and a set of suspension and leave deductions. Each method reads and writes
' entries of the shared concept collection by code. A captured concept takes its figures from
' Cap1, Cap2 or Cap3, where Cap1 usually counts days to multiply by the daily salary. A derived
' concept instead reads days from a companion counter concept. Several methods add their total
' into the PGR1 accumulator, so calling one twice counts it twice. Each method sets Exento to
' zero, so Gravado equals Total.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Data
Imports System.Windows.Forms
Imports LORVAVEX.ZALBENO.MOD_GLOBAL

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS


Partial Public Class CLS_CRYSTAL_DRANORO_550
    Implements I_FORMULARIO

    Dim OPERACION As String

    ''' <summary>
    ''' Computes base pay in concept 01 as days times SueldoDiario, unless an amount was captured.
    ''' It also sets the day counter DNOM when captured days are given. DNOM is assigned here, while
    ''' p_02_SeptimoDia adds to it, so this method has to run first for those days to be combined.
    ''' </summary>
    Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                           ByVal modo As String)
        'Internal variables

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Captured values are checked in order Cap1, Cap2: days win over a direct
                    ' amount, and if both are zero the pay is zero.
                    If .Item("01").Capturado Then
                        '------------------------
                        If .Item("01").Cap1 <> 0 Then
                            .Item("DNOM").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ' Cap2 is taken as a ready-made amount and is not multiplied, so DNOM is
                        ' left untouched on this path.
                        ElseIf .Item("01").Cap2 <> 0 Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If
                        '-------------------------------------------------
                    ElseIf .Item("DVIG").Capturado Then
                        .Item("01").Cap1 = .Item("DVIG").Total
                        .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                    Else
                        .Item("01").Cap1 = .Item("DVIG").Total
                        .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                    End If
                    ' Nothing of base pay is exempt here, so the whole total is taxable.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                    ' PGR1 accumulates across methods. Because this adds rather than assigns, PGR1
                    ' must be reset elsewhere before a new run.
                    .Item("PGR1").Total += .Item("01").Total
                End With
            End With

            Exit Function

        Catch ex As Exception
            ' The exception is shown to the user and not rethrown, so the caller carries on with
            ' whatever concept values were already written.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets concept 01A to the captured Cap1 amount, or else to the worker's monthly salary, and
    ''' adds the result to PGR1.
    ''' </summary>
    Function p_01A_Honorarios( _
                                   ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try


            With mCONCEPTOS
                With mTRABAJADOR
                    ' Cap1 is used as a full amount here, not as a day count. Cap2 and Cap3 are
                    ' ignored.
                    If mCONCEPTOS.Item("01A").Capturado Then
                        mCONCEPTOS.Item("01A").Total = mCONCEPTOS.Item("01A").Cap1
                    Else
                        ' SueldoMensual is copied as is, with no proration by period or days.
                        mCONCEPTOS.Item("01A").Total = .SueldoMensual
                    End If
                    ' PGR1 is increased before Exento and Gravado are set. The order has no effect
                    ' on the result, but an error in the later lines would leave PGR1 already
                    ' increased.
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("01A").Total
                    mCONCEPTOS.Item("01A").Exento = 0
                    mCONCEPTOS.Item("01A").Gravado = mCONCEPTOS.Item("01A").Total - mCONCEPTOS.Item("01A").Exento
                End With
            End With

            Exit Function

        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the captured Cap1 amount for concept 01B when present and always adds the concept's
    ''' total to PGR1.
    ''' </summary>
    Function p_01B_HonorariosAsimilables( _
                                   ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                ' When 01B is not captured, Total is left as it already stands. PGR1 then receives
                ' whatever value the concept held before this call.
                If .Item("01B").Capturado Then
                    .Item("01B").Total = .Item("01B").Cap1
                End If

                .Item("PGR1").Total += .Item("01B").Total
                .Item("01B").Exento = 0
                .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento

            End With


            Exit Function

        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try
    End Function

#Region "Suspensiones"
    ''' <summary>
    ''' Computes seventh-day pay in concept 02 from captured days or amounts, or else from the SEPD
    ''' counter. The result is not added to PGR1.
    ''' </summary>
    Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        'Internal variables

        Dim mCONCEPTO As CLS_CONCEPTO

        Try

            mCONCEPTO = mCONCEPTOS.Item("02")

            ' The captured values are tried in order Cap1, Cap2, Cap3. Only Cap1 is treated as
            ' days and multiplied by the daily salary; the others are amounts used as is.
            If mCONCEPTO.Capturado Then
                'los conceptos que se pueden capturar no deben de obtener la cantidad automaticamente del detalle del mismo
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
                    ' This adds to DNOM instead of replacing it, so captured seventh days stack on
                    ' the base-pay days set by p_01_Sueldo. Example: 15 + 2 = 17.
                    mCONCEPTOS.Item("DNOM").Total += mCONCEPTO.Cap1
                    ' SEPD is overwritten with the captured days, so the counter shows the figure
                    ' actually paid.
                    mCONCEPTOS.Item("SEPD").Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                ' The comparison is exact and case-sensitive, so only the text "NO" selects
                ' SEPD.Cap1. Any other value, including "no" or an empty string, selects
                ' SEPD.Total.
                If gPARAMS02.PagoVigencia = "NO" Then
                    mCONCEPTO.Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                Else
                    mCONCEPTO.Cap1 = mCONCEPTOS.Item("SEPD").Total
                End If

                ' Example: 2 seventh days at a SueldoDiario of 300 give 600.
                mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
            End If

            ' Concept 02 is read again by key here, although mCONCEPTO already refers to the item
            ' fetched from the same key.
            mCONCEPTOS.Item("02").Exento = 0
            mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento


            Exit Function

        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the deduction for unjustified absences in concept 02A from captured days or
    ''' amounts, or else from the DIASF day counter.
    ''' </summary>
    Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        'Internal variables

        Dim mCONCEPTO As CLS_CONCEPTO

        Try
            mCONCEPTO = mCONCEPTOS.Item("02A")
            If mCONCEPTO.Capturado Then
                'los conceptos que se pueden capturar no deben de obtener la cantidad automaticamente del detalle del mismo
                If mCONCEPTO.Cap1 <> 0 Then
                    ' Captured days are copied into DIASF so the counter matches the deduction.
                    ' Example: 3 days at 300 give -900.
                    mCONCEPTOS.Item("DIASF").Total = mCONCEPTO.Cap1
                    mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    ' Cap2 and Cap3 are stored exactly as entered, with no sign change. A
                    ' deduction given as an amount therefore needs to be entered as a negative
                    ' number to match the day-based path.
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                ' Cap1 is filled from the counter so the day count appears on the concept, as it
                ' does for the captured path.
                mCONCEPTO.Cap1 = mCONCEPTOS.Item("DIASF").Total

                If mCONCEPTOS.Item("DIASF").Total >= 15 Then
                    mCONCEPTO.Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                Else
                    mCONCEPTO.Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                End If
            End If

            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

            Exit Function

        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the sick-leave deduction in concept 02B. It uses the same pattern as
    ''' p_02A_FaltaInjust, with DINCAP as the day counter: days times SueldoDiario, negated.
    ''' </summary>
    Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        'Internal variables

        Dim mCONCEPTO As CLS_CONCEPTO

        Try
            mCONCEPTO = mCONCEPTOS.Item("02B")

            If mCONCEPTO.Capturado Then
                'los conceptos que se pueden capturar no deben de obtener la cantidad automaticamente del detalle del mismo
                If mCONCEPTO.Cap1 <> 0 Then
                    ' Example: 4 disability days at 250 per day give DINCAP.Total = 4 and a total
                    ' of -1000.
                    mCONCEPTOS.Item("DINCAP").Total = mCONCEPTO.Cap1
                    mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                mCONCEPTO.Cap1 = mCONCEPTOS.Item("DINCAP").Total

                mCONCEPTO.Total = mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1

            End If

            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

            Exit Function

        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the maternity-leave deduction in concept 02C. Days come from captured Cap1 or the
    ''' DIASM counter and are multiplied by SueldoDiario and negated. Cap2 and Cap3 are taken as
    ''' plain amounts.
    ''' </summary>
    Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        'Internal variables

        Dim mCONCEPTO As CLS_CONCEPTO

        Try
            mCONCEPTO = mCONCEPTOS.Item("02C")

            If mCONCEPTO.Capturado Then
                'los conceptos que se pueden capturar no deben de obtener la cantidad automaticamente del detalle del mismo
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASM").Total = mCONCEPTO.Cap1
                    mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                mCONCEPTO.Cap1 = mCONCEPTOS.Item("DIASM").Total

                mCONCEPTO.Total = mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario * -1

            End If

            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

            Exit Function

        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the work-risk disability deduction in concept 02D, using the DIAST day counter.
    ''' Captured days overwrite the counter; derived days are read from it and also copied into
    ''' Cap1.
    ''' </summary>
    Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        'Internal variables

        Dim mCONCEPTO As CLS_CONCEPTO

        Try
            mCONCEPTO = mCONCEPTOS.Item("02D")

            If mCONCEPTO.Capturado Then
                'los conceptos que se pueden capturar no deben de obtener la cantidad automaticamente del detalle del mismo
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIAST").Total = mCONCEPTO.Cap1
                    mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                mCONCEPTO.Cap1 = mCONCEPTOS.Item("DIAST").Total

                mCONCEPTO.Total = mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario * -1

            End If

            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

            Exit Function

        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the deduction for concept 02E with DIASO as its day counter. It follows the same
    ''' captured-or-derived pattern, where days times daily salary are negated.
    ''' </summary>
    Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        'Internal variables

        Dim mCONCEPTO As CLS_CONCEPTO

        Try
            mCONCEPTO = mCONCEPTOS.Item("02E")

            If mCONCEPTO.Capturado Then
                'los conceptos que se pueden capturar no deben de obtener la cantidad automaticamente del detalle del mismo
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASO").Total = mCONCEPTO.Cap1
                    mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                mCONCEPTO.Cap1 = mCONCEPTOS.Item("DIASO").Total

                mCONCEPTO.Total = mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario * -1

            End If

            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

            Exit Function

        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the unpaid-leave deduction for concept 02F with DIASP as its day counter. Example:
    ''' 2 days at 300 give -600.
    ''' </summary>
    Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        'Internal variables

        Dim mCONCEPTO As CLS_CONCEPTO

        Try
            mCONCEPTO = mCONCEPTOS.Item("02F")

            If mCONCEPTO.Capturado Then
                'los conceptos que se pueden capturar no deben de obtener la cantidad automaticamente del detalle del mismo
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASP").Total = mCONCEPTO.Cap1
                    mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                mCONCEPTO.Cap1 = mCONCEPTOS.Item("DIASP").Total

                mCONCEPTO.Total = mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario * -1

            End If

            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

            Exit Function

        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the deduction for late arrivals in concept 02G. Its counter DIASR is in day units,
    ''' so the total is that count times SueldoDiario, negated.
    ''' </summary>
    Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        'Internal variables

        Dim mCONCEPTO As CLS_CONCEPTO

        Try
            mCONCEPTO = mCONCEPTOS.Item("02G")

            If mCONCEPTO.Capturado Then
                'los conceptos que se pueden capturar no deben de obtener la cantidad automaticamente del detalle del mismo
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASR").Total = mCONCEPTO.Cap1
                    mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                mCONCEPTO.Cap1 = mCONCEPTOS.Item("DIASR").Total

                mCONCEPTO.Total = mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

            Exit Function

        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the suspension deduction for concept 02H using the DIASS day counter. It follows
    ''' the same precedence: Cap1 as days, then Cap2, then Cap3 as amounts, and zero if all are
    ''' empty.
    ''' </summary>
    Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        'Internal variables

        Dim mCONCEPTO As CLS_CONCEPTO

        Try
            mCONCEPTO = mCONCEPTOS.Item("02H")

            If mCONCEPTO.Capturado Then
                'los conceptos que se pueden capturar no deben de obtener la cantidad automaticamente del detalle del mismo
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASS").Total = mCONCEPTO.Cap1
                    mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                mCONCEPTO.Cap1 = mCONCEPTOS.Item("DIASS").Total

                mCONCEPTO.Total = mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

            Exit Function

        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 02I from captured values or from the DIASC day counter.
    ''' </summary>
    Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        'Internal variables

        Dim mCONCEPTO As CLS_CONCEPTO

        Try
            mCONCEPTO = mCONCEPTOS.Item("02I")

            ' Example for the captured path: Cap1 = 1 at 300 per day sets DIASC.Total = 1 and the
            ' total to -300.
            If mCONCEPTO.Capturado Then
                'los conceptos que se pueden capturar no deben de obtener la cantidad automaticamente del detalle del mismo
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASC").Total = mCONCEPTO.Cap1
                    mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                ' On the derived path the day count comes from DIASC and is then multiplied by
                ' SueldoDiario.
                mCONCEPTO.Cap1 = mCONCEPTOS.Item("DIASC").Total

                mCONCEPTO.Total = mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario

            End If

            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

            Exit Function

        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 02P from a captured amount, or else from the day counter DPXP times
    ''' SueldoDiario.
    ''' </summary>
    Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        'Internal variables

        Dim mCONCEPTO As CLS_CONCEPTO

        Try

            mCONCEPTO = mCONCEPTOS.Item("02P")

            If mCONCEPTO.Capturado Then
                'los conceptos que se pueden capturar no deben de obtener la cantidad automaticamente del detalle del mismo
                If mCONCEPTO.Cap1 <> 0 Then

                    ' Here Cap1 is a ready-made amount, not a day count: captured 1200 yields a
                    ' total of 1200. Cap2 and Cap3 are never consulted.
                    mCONCEPTO.Total = mCONCEPTO.Cap1

                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                ' DPXP is read but never written by this method. Example: 5 days at 300 give 1500,
                ' with no sign change.
                mCONCEPTO.Cap1 = mCONCEPTOS.Item("DPXP").Total

                mCONCEPTO.Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
            End If

            mCONCEPTOS.Item("02P").Exento = 0
            mCONCEPTOS.Item("02P").Gravado = mCONCEPTOS.Item("02P").Total - mCONCEPTOS.Item("02P").Exento


            Exit Function

        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the deduction for concept 02J with DIASX as the day counter. Captured Cap1 days
    ''' overwrite DIASX; otherwise DIASX is read, copied into Cap1, multiplied by SueldoDiario and
    ''' negated.
    ''' </summary>
    Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        'Internal variables

        Dim mCONCEPTO As CLS_CONCEPTO

        Try
            mCONCEPTO = mCONCEPTOS.Item("02J")

            If mCONCEPTO.Capturado Then
                'los conceptos que se pueden capturar no deben de obtener la cantidad automaticamente del detalle del mismo
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASX").Total = mCONCEPTO.Cap1
                    mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                mCONCEPTO.Cap1 = mCONCEPTOS.Item("DIASX").Total

                mCONCEPTO.Total = mCONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario * -1

            End If

            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

            Exit Function

        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function


#End Region

#Region "Percepciones"


    ''' <summary>
    ''' Sets commissions in concept 03 from the first nonzero of Cap1, Cap2 or Cap3 and adds the
    ''' result to PGR1.
    ''' </summary>
    Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Internal variables

        Try

            With mCONCEPTOS
                ' There is no Capturado check, so any nonzero captured field is used. If all three
                ' are zero, Total keeps its earlier value, and that value is still added to PGR1.
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If

                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento

            End With

            Exit Function

        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes pay for extra quarters in concept 04. It uses either captured quarters times a
    ''' configured rate, or a per-period summary table returned by CLS_CALCULO.CalculoCuartosExtras,
    ''' and then adds the result to PGR1.
    ''' </summary>
    Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' A new empty table is created here but is replaced by the query result on the derived
        ' path.
        Dim mDt_HORAS_EXTRAS As New DataTable
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO

                        Dim fila As DataRow
                        Dim Costo_total As Double = 0
                        Dim Total_Cuartos As Integer = 0

                        ' Resetting first means that a missing query result leaves the total at
                        ' zero instead of a value from an earlier call.
                        mCONCEPTOS.Item("04").Total = 0

                        If mCONCEPTOS.Item("04").Capturado Then

                            ' Example: Cap1 = 4 quarters, CuartosExtras = 50 and Cap2 = 20 give 4
                            ' × 50 + 20 = 220. Cap2 is an extra amount added on top, not an
                            ' alternative.
                            mCONCEPTOS.Item("04").Total = mCONCEPTOS.Item("04").Cap1 * gPARAMS02.CuartosExtras
                            mCONCEPTOS.Item("04").Total += mCONCEPTOS.Item("04").Cap2
                        Else
                            ' Company and worker keys are trimmed and the form key is trimmed and
                            ' upper-cased before the lookup. The period's FechaInicial and
                            ' FechaFinal bound the range, and the same CuartosExtras rate is
                            ' passed along.
                            mDt_HORAS_EXTRAS = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, _
                                                            mTRABAJADOR.Clave.Trim, _
                                                            .FechaInicial, _
                                                            .FechaFinal, _
                                                            gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)

                            ' If the query returns Nothing, Cap1 is left as it was and the total
                            ' stays at the reset value of zero.
                            If mDt_HORAS_EXTRAS IsNot Nothing Then
                                If mDt_HORAS_EXTRAS.Rows.Count > 0 Then
                                    fila = mDt_HORAS_EXTRAS.Rows.Item(0)
                                    ' Only the first row is read. A DBNull cost or quarter count
                                    ' becomes 0; because IIf evaluates both branches, the column
                                    ' is read even when it is null.
                                    Costo_total = IIf(IsDBNull(fila("COSTO_TOTAL")) = False, fila("COSTO_TOTAL"), 0)
                                    Total_Cuartos = IIf(IsDBNull(fila("TOTAL_CUARTOS")) = False, fila("TOTAL_CUARTOS"), 0)

                                End If
                                ' These run even when the table has no rows, so an empty result
                                ' sets both the quarter count and the cost to zero.
                                mCONCEPTOS.Item("04").Cap1 = Total_Cuartos
                                mCONCEPTOS.Item("04").Total = Costo_total
                            End If
                        End If

                        ' Every path reaches this line, so concept 04 is added to PGR1 once per
                        ' call, including when its total is zero.
                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("04").Total
                        mCONCEPTOS.Item("04").Exento = 0
                        mCONCEPTOS.Item("04").Gravado = mCONCEPTOS.Item("04").Total - mCONCEPTOS.Item("04").Exento
                    End With
                End With
            End With

            Exit Function

        Catch ex As Exception
            ' As in the other methods, the error is only shown and not rethrown. PGR1 is not
            ' increased if the failure happens before the accumulation line.
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function


#End Region

End Class

End Namespace
