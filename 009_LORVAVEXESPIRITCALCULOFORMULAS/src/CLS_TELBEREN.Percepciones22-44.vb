' Computes individual payroll earning concepts for one worker and period, each method writing its
' result into the shared concept collection rather than returning a value. Every method settles a
' concept's Total, either from captured values (Cap1, Cap2, Cap3) or from extra per-worker data,
' absences and salary figures, and most then split it into Exento and Gravado. Several methods
' also add into running group totals such as PGR1, PGR2, PGR3 and EXEN, so each method must run at
' most once per calculation. Some formulas read day counts already placed in the DVIG and DVAC
' items, so those must be filled first. Errors are shown in a message box and swallowed, leaving
' any partial updates in place.
Imports System.Windows.Forms

Imports LORVAVEX.ESPIRIT.APROCESA
Imports LORVAVEX.ESPIRIT.APROCESA.FUNCIONES
Imports LORVAVEX.ESPIRIT.APROCESA.FUNCIONES.TRABAJADOR
Imports LORVAVEX.ESPIRIT.APROCESA.FUNCIONES.AUSENTISMO
Imports LORVAVEX.ESPIRIT.APROCESA.FUNCIONES.CALCULO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CORE.TRABAJADOR
Imports LORVAVEX.ESPIRIT.CORE.UTILERIAS

Imports LORVAVEX.INCIDENCIAS.USO_COMUN.ESPIRIT.CONSTANTES

Partial Public Class CLS_TELBEREN
    Implements I_FORMULARIO

#Region "PERCEPCIONES"
    ''' <summary>
    ''' Sets concept 22 from its first captured value, or else from the worker's bono_productividad
    ''' extra data, but only for a few hard-coded worker keys in specific period sequences; the
    ''' whole Total is taxable and it is not added to PGR1.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' A captured concept always wins; only Cap1 is read here, even if Cap2 or Cap3
                ' hold values.
                If .Item("22").Capturado Then
                    .Item("22").Total = .Item("22").Cap1
                Else
                    Dim mDATOS_EXTRA As Double
                    Dim mDatos() As System.Data.DataRow
                    mDATOS_EXTRA = 0
                    ' Single quotes in the key are doubled so the DataTable filter string stays
                    ' valid; only the first matching row is used.
                    mDatos = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                    If mDatos.Length > 0 Then
                        ' A null bono_productividad column counts as 0, and a worker with no
                        ' extra-data row also gets 0.
                        mDATOS_EXTRA = IIf(IsDBNull(mDatos(0).Item("bono_productividad")), 0, mDatos(0).Item("bono_productividad"))
                    End If
                    ' Only periods whose category starts with "Q" can receive the bonus; in any
                    ' other case Total keeps whatever value it already held.
                    If Mid(mPERIODO.Categoria, 1, 1) = "Q" Then
                        ' Sequence 2 pays three specific worker keys, and sequence 1 pays one
                        ' other key; all other workers and sequences leave Total unchanged.
                        If (mPERIODO.SecuenciaActual = 2 AndAlso (mTRABAJADOR.Clave.Trim = "000006" Or mTRABAJADOR.Clave.Trim = "000199" Or mTRABAJADOR.Clave.Trim = "000307")) Then
                            .Item("22").Total = mDATOS_EXTRA
                        End If
                        If mPERIODO.SecuenciaActual = 1 AndAlso mTRABAJADOR.Clave.Trim = "000302" Then
                            .Item("22").Total = mDATOS_EXTRA
                        End If
                    End If
                End If

                ' Nothing is exempt, so Gravado equals Total.
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento

            End With
        Catch ex As Exception
            ' The exception is shown and swallowed, so the caller continues with whatever concept
            ' values were set before the failure.
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prorates a captured period amount for concept 23 by the days worked in DVIG, then adds the
    ''' result to PGR1 and marks it all taxable.
    ''' </summary>
    Public Function p_23_OTRAS_PERCEPCIONES_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mDIAS As Integer
                ' Categories starting with "S" use 7 days and all others use 15, so the Cap1
                ' amount is read as a full-period figure.
                mDIAS = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 7, 15)

                If .Item("23").Capturado Then
                    If .Item("23").Cap1 <> 0 Then
                        ' Example: Cap1 = 1500, a 15-day category and DVIG = 12 give 1500 / 15 *
                        ' 12 = 1200.
                        .Item("23").Total = (.Item("23").Cap1 / mDIAS) * .Item("DVIG").Total
                    End If
                End If

                ' When the concept is not captured or Cap1 is 0, Total keeps its prior value and
                ' that value is still added to PGR1, so calling this twice counts it twice.
                .Item("PGR1").Total += .Item("23").Total

                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_OTRAS_PERCEPCIONES_F_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes concept 24 from the first nonzero of Cap1, Cap2 and Cap3, without checking Capturado,
    ''' adds it to PGR1 and treats it as fully taxable.
    ''' </summary>
    Public Function p_24_LIDER_DE_SERVICIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' Precedence is Cap1, then Cap2, then Cap3; if all three are zero, Total is left
                ' as it was and that value still flows into PGR1.
                If .Item("24").Cap1 <> 0 Then
                    .Item("24").Total = .Item("24").Cap1
                ElseIf .Item("24").Cap2 <> 0 Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf .Item("24").Cap3 <> 0 Then
                    .Item("24").Total = .Item("24").Cap3
                End If

                .Item("PGR1").Total += .Item("24").Total

                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_24_LIDER_DE_SERVICIO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero rule as concept 24, applied to concept 24A, with the amount added to PGR1
    ''' and fully taxable.
    ''' </summary>
    Public Function p_24A_LIDER_DE_CALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("24A").Cap1 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap1
                ElseIf .Item("24A").Cap2 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap2
                ElseIf .Item("24A").Cap3 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap3
                End If

                .Item("PGR1").Total += .Item("24A").Total

                .Item("24A").Exento = 0
                .Item("24A").Gravado = .Item("24A").Total - .Item("24A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24A_LIDER_DE_CALIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero capture rule for concept 27; the result is added to PGR1 and has no
    ''' exempt part.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("27").Cap1 <> 0 Then
                    .Item("27").Total = .Item("27").Cap1
                ElseIf .Item("27").Cap2 <> 0 Then
                    .Item("27").Total = .Item("27").Cap2
                ElseIf .Item("27").Cap3 <> 0 Then
                    .Item("27").Total = .Item("27").Cap3
                End If

                .Item("PGR1").Total += .Item("27").Total

                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero capture rule for concept 29, accumulated into PGR1 and fully taxable.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If

                .Item("PGR1").Total += .Item("29").Total

                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the year-end bonus (concept 30) from captured days or amount and splits it against
    ''' an annual exemption cap of 30 minimum salaries, less what EX30 has already exempted this
    ''' year.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mEXENTO As Double

            ' When captured, Cap1 is a number of days multiplied by the daily salary, and Cap2 is
            ' a direct amount used only when Cap1 is zero.
            If mCONCEPTOS.Item("30").Capturado Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                ' When not captured, Cap1 is still read as days, so an empty Cap1 yields a zero
                ' bonus.
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            ' Example: a minimum salary of 200 gives a cap of 6000; with 4000 already accumulated
            ' in EX30, 2000 remains, and a negative remainder is floored at 0.
            mEXENTO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
            mEXENTO -= mANUALES.Item("EX30").AcumuladoAnual
            mEXENTO = IIf(mEXENTO < 0, 0, mEXENTO)

            ' Continuing the example, a Total of 3000 sets EX30 to 2000, adds 1000 to PGR2 and
            ' leaves Gravado at 1000.
            If mCONCEPTOS.Item("30").Total > mEXENTO Then
                mCONCEPTOS.Item("EX30").Total = mEXENTO
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mEXENTO
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                ' Here the whole bonus fits within the remaining cap, so EX30 takes the full Total
                ' and PGR2 gains 0.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Variant of the year-end bonus for a leaving worker: when it is not captured, it is prorated
    ''' from the later of January 1 of the leaving year and the hire date, up to the leaving date,
    ''' less certain absences. It then uses the same exemption split as p_30_AGUINALDO_.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim mTrab As CLS_TRABAJADOR
                mTrab = mTRABAJADOR
                ' Here captured Cap1 is taken as an amount, not as days as in p_30_AGUINALDO_.
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    Dim mPrestacion As Double
                    Dim mDevolucion As Integer
                    Dim mImporte As Double
                    Dim mDiasProp As Integer
                    Dim mFechaProp As Date

                    ' The year is the leaving year. A hire date later than January 1
                    ' replaces it.
                    mFechaProp = CDate("01/01/" & mTrab.FechaBaja.Year.ToString)
                    If mTrab.FechaIngreso >= mFechaProp Then
                        mFechaProp = mTrab.FechaIngreso
                    End If

                    ' Absence days default to 0 when the worker has no absence table, so the
                    ' proration then uses the full span.
                    Dim mAUSENTISMOS As DataTable
                    Dim mFiltro As String
                    Dim mDiasIncap As Integer

                    mAUSENTISMOS = mTrab.GetAusentismos
                    If Not mAUSENTISMOS Is Nothing Then

                        ' Dates are written as MM/dd/yyyy inside # delimiters, the literal form
                        ' DataTable filter expressions accept; only types F, P, X and S inside the
                        ' proration window are counted.
                        mFiltro = "(fecha_ausentismo>=#" & Format(mFechaProp, "MM'/'dd'/'yyyy") & "#) AND " &
                                  "(fecha_ausentismo<=#" & Format(mTrab.FechaBaja, "MM'/'dd'/'yyyy") & "#) AND " &
                                  "(tipo_ausentismo IN ('F','P','X','S'))"

                        ' Each matching absence row counts as one day removed from the proration.
                        mDiasIncap = mAUSENTISMOS.Select(mFiltro).Length
                    End If


                    ' Example: a start of January 1, a leaving date of January 10 and 2 absences
                    ' give 9 - 2 + 1 = 8 days; the +1 makes both end dates inclusive.
                    mDiasProp = DateDiff(DateInterval.Day, mFechaProp, mTrab.FechaBaja)
                    mDiasProp -= mDiasIncap
                    ' A leaving date before the start of the window, such as a hire after the
                    ' leaving date, forces the days to 0.
                    If mTrab.FechaBaja >= mFechaProp Then
                        mDiasProp += 1
                    Else
                        mDiasProp = 0
                    End If

                    ' PrestacionAguinaldo is spread over 365 days; for example, 15 / 365 * 8 days
                    ' gives about 0.3288 days, and at a daily salary of 500 that is about 164.38.
                    mPrestacion = mTrab.PrestacionAguinaldo / 365
                    mDevolucion = mDiasProp
                    mImporte = (mPrestacion * mDevolucion * mTrab.SueldoDiario)

                    ' Cap1 is overwritten with the prorated day count, so the concept shows the
                    ' days while Total holds the money.
                    .Item("30").Cap1 = (mPrestacion * mDevolucion)
                    .Item("30").Total = mImporte
                End If

                ' Exemption cap, accumulation check and PGR2 posting match p_30_AGUINALDO_
                ' exactly.
                Dim mEXENTO As Double
                mEXENTO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                mEXENTO -= mANUALES.Item("EX30").AcumuladoAnual
                mEXENTO = IIf(mEXENTO < 0, 0, mEXENTO)
                If .Item("30").Total > mEXENTO Then
                  .Item("EX30").Total = mEXENTO
                  .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                  .Item("30").Exento = mEXENTO
                  .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                  .Item("EX30").Total = .Item("30").Total
                  .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                  .Item("30").Exento = .Item("30").Total
                  .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_GARDAZO_fin.p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits the profit-sharing payment (concept 31) into exempt and taxable parts, using a cap of
    ''' 15 minimum salaries, and adds the taxable part to PGR3.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mEXENTO As Double

                ' Uncaptured Total is not computed here, so any value already set for concept 31
                ' is what gets split.
                If .Item("31").Capturado Then
                    If .Item("31").Cap1 <> 0 Then
                        .Item("31").Total = .Item("31").Cap1
                    ElseIf .Item("31").Cap2 <> 0 Then
                        .Item("31").Total = .Item("31").Cap2
                    ElseIf .Item("31").Cap3 <> 0 Then
                        .Item("31").Total = .Item("31").Cap3
                    Else
                        .Item("31").Total = 0
                    End If
                End If

                ' Unlike the year-end bonus, this cap is not reduced by any annual accumulation.
                ' Example: a minimum salary of 200 gives 3000, so a payment of 5000 posts 2000 to
                ' PGR3.
                mEXENTO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                If .Item("31").Total > mEXENTO Then
                    .Item("EX31").Total = mEXENTO
                    .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = mEXENTO
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    ' A payment at or under the cap is fully exempt and adds 0 to PGR3.
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero capture rule for concept 31A; the amount goes into PGR1 and is fully
    ''' taxable.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31A").Cap1 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap1
                ElseIf .Item("31A").Cap2 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap2
                ElseIf .Item("31A").Cap3 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap3
                End If

                .Item("PGR1").Total += .Item("31A").Total

                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero capture rule for concept 31B, accumulated into PGR1 and fully taxable.
    ''' </summary>
    Public Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("31B").Cap1 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap1
                ElseIf .Item("31B").Cap2 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap2
                ElseIf .Item("31B").Cap3 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap3
                End If

                .Item("PGR1").Total += .Item("31B").Total

                .Item("31B").Exento = 0
                .Item("31B").Gravado = .Item("31B").Total - .Item("31B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31B_GARANTIA_PTU_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies only Cap1 into Total when concept 32B is captured; it sets no Exento or Gravado and
    ''' adds to no group total.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("32B").Capturado Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 40 from captured values, or else from the worker's p_puntualidad daily rate
    ''' multiplied by the days in DVIG plus DVAC; it is fully taxable and not added to PGR1.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS.Item("40")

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
                        Dim mDATOS_EXTRA As Double
                        Dim mDatos() As System.Data.DataRow

                        ' Total is reset first, so a worker without an extra-data row ends at 0
                        ' instead of keeping an old value.
                        .Total = 0
                        mDatos = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")

                        If mDatos.Length > 0 Then

                            mDATOS_EXTRA = IIf(IsDBNull(mDatos(0).Item("p_puntualidad")), 0, mDatos(0).Item("p_puntualidad"))
                            ' Example: a rate of 20 with DVIG = 13 and DVAC = 2 gives 20 * 15 =
                            ' 300.
                            mDATOS_EXTRA *= mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total

                        End If

                        .Total = mDATOS_EXTRA
                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same shape as p_40_PremioPuntualidad, but it uses the p_asistencia column for concept 41.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS.Item("41")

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
                        Dim mDATOS_EXTRA As Double
                        Dim mDatos() As System.Data.DataRow

                        .Total = 0
                        mDatos = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")

                        If mDatos.Length > 0 Then

                            mDATOS_EXTRA = IIf(IsDBNull(mDatos(0).Item("p_asistencia")), 0, mDatos(0).Item("p_asistencia"))
                            ' The daily rate is paid on worked days plus vacation days; for
                            ' example, 25 * (13 + 2) = 375.
                            mDATOS_EXTRA *= mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total

                        End If

                        .Total = mDATOS_EXTRA
                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the savings-fund contribution (concept 42) as a share of salary for the period's
    ''' days, capped, and fully exempt; the exempt amount also goes into EXEN.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        ' A captured value only sets Total from Cap1; Exento, Gravado, EX42 and
                        ' EXEN are not touched in that path.
                        If mCONCEPTOS.Item("42").Capturado Then
                            If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                                mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                            Else
                                mCONCEPTOS.Item("42").Total = 0
                            End If
                        Else
                            Dim MontoMaximo As Double
                            Dim DiaXMes As Integer
                            Dim Empresa As Double
                            Dim Trabajador As Double
                            ' Example: a minimum salary of 100 gives 100 * 30.4166 * 10 * 0.13 =
                            ' 3954.158, halved to 1977.079 as the cap.
                            MontoMaximo = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * 30.4166 * 10 * 0.13

                            MontoMaximo = MontoMaximo / 2

                            DiaXMes = mPERIODO.Dias
                            Dim Dias As Integer
                            ' Dias is an Integer, so fractional DVIG plus DVAC values are rounded
                            ' when assigned.
                            Dias = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total

                            ' Worker types starting with "S" use FondoAhorroSp and all others use
                            ' FondoAhorroCp as the contribution rate.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                Empresa = gPARAMS02.FondoAhorroSp
                            Else
                                Empresa = gPARAMS02.FondoAhorroCp
                            End If
                            Trabajador = mTRABAJADOR.SueldoDiario * (Dias) * Empresa

                            ' Example: a salary of 500, 15 days and a rate of 0.13 give 975, which
                            ' is under 1977.079 and so is kept.
                            If Trabajador <= MontoMaximo Then
                                Trabajador = mTRABAJADOR.SueldoDiario * Empresa * Dias
                            Else
                                ' Above the cap, the cap is prorated by the period's day count;
                                ' for example, 1977.079 / 15 * 15 = 1977.079.
                                Trabajador = (MontoMaximo / DiaXMes) * Dias
                            End If

                            mCONCEPTOS.Item("42").Total = Trabajador
                            ' EX42 mirrors the full amount and EXEN accumulates it, so a second
                            ' call adds it twice.
                            mCONCEPTOS.Item("EX42").Total = Trabajador
                            mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX42").Total

                            mCONCEPTOS.Item("42").Exento = Trabajador
                            mCONCEPTOS.Item("42").Gravado = mCONCEPTOS.Item("42").Total - mCONCEPTOS.Item("42").Exento
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 42A from the first nonzero captured value; both Exento and Gravado are forced
    ''' to 0 whatever the Total.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("42A")

                ' When not captured, Total keeps any previously set value.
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
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets concept 44 from the first nonzero captured value, leaving Total as it was when not
    ''' captured.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                         ByVal mPERIODO As CLS_PERIODO,
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")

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

                ' Both parts are zeroed, so this concept adds nothing to the exempt or taxable
                ' figures.
                .Exento = 0
                .Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function


#End Region


#Region "DEDUCCIONES"

#End Region

#Region "OBLIGACIONES"
#End Region

End Class
