' Computes a set of payroll perception concepts, each method reading its inputs from and writing
' its results into the concept collection passed in, keyed by short codes. Each method has the
' same shape: choose a Total from captured values (Cap1, then Cap2, then Cap3) or from a formula
' on worker, period and day data, then split Total into Exento and Gravado so that, when the
' method finishes, the two sum to Total. The R-suffixed variants mirror their plain counterparts,
' read DVIGR and DAUSR where they need day counts, and never add to the PGR1, PGR2 or PGR3
' accumulators. Several plain methods add to those accumulators with +=, so they must be reset
' before a run and each method called once per calculation. Each method catches its own errors and
' shows them in a message box, leaving fields already written as they were.
Partial Public Class CLS_VALVOVIA
    Implements I_FORMULARIO
    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 as Total; if all three are zero, Total keeps
    ''' whatever value it already had, because there is no reset here. The whole amount is taxable.
    ''' </summary>
    Public Function p_25_R_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("25R").Cap1 <> 0 Then
                    .Item("25R").Total = .Item("25R").Cap1
                ElseIf .Item("25R").Cap2 <> 0 Then
                    .Item("25R").Total = .Item("25R").Cap2
                ElseIf .Item("25R").Cap3 <> 0 Then
                    .Item("25R").Total = .Item("25R").Cap3
                End If
                .Item("25R").Exento = 0
                .Item("25R").Gravado = .Item("25R").Total - .Item("25R").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_25_R_INCENTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Resets Total to 0 first, so an uncaptured concept yields 0 rather than a leftover value,
    ''' then adds the result to PGR1 and marks it all taxable.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("27").Total = 0
                If .Item("27").Capturado Then
                    .Item("27").Total = .Item("27").Cap1
                End If
                ' Accumulates with +=, so running this twice in one calculation counts the amount
                ' twice in PGR1.
                .Item("PGR1").Total += .Item("27").Total
                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same reset-then-capture rule as p_27_AYUDA_RENTA_, but the result does not feed PGR1.
    ''' </summary>
    Public Function p_27_R_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("27R").Total = 0
                If .Item("27R").Capturado Then
                    .Item("27R").Total = .Item("27R").Cap1
                End If
                .Item("27R").Exento = 0
                .Item("27R").Gravado = .Item("27R").Total - .Item("27R").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_27_R_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reset, capture and PGR1 accumulation work as in p_27_AYUDA_RENTA_, applied to code 27B.
    ''' </summary>
    Public Function p_27B_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("27B").Total = 0
                If .Item("27B").Capturado Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If
                .Item("PGR1").Total += .Item("27B").Total
                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_27B_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Capture-only variant of 27B; it leaves PGR1 untouched.
    ''' </summary>
    Public Function p_27B_R_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("27BR").Total = 0
                If .Item("27BR").Capturado Then
                    .Item("27BR").Total = .Item("27BR").Cap1
                End If
                .Item("27BR").Exento = 0
                .Item("27BR").Gravado = .Item("27BR").Total - .Item("27BR").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_27B_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' First nonzero of Cap1, Cap2 and Cap3 wins, with Total left unchanged when all are zero;
    ''' whatever Total ends up as, including a stale value, is added to PGR1.
    ''' </summary>
    Public Function p_28_INTERESES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("28").Cap1 <> 0 Then
                    .Item("28").Total = .Item("28").Cap1
                ElseIf .Item("28").Cap2 <> 0 Then
                    .Item("28").Total = .Item("28").Cap2
                ElseIf .Item("28").Cap3 <> 0 Then
                    .Item("28").Total = .Item("28").Cap3
                End If
                .Item("PGR1").Total += .Item("28").Total
                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_28_INTERESES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When not captured, Total is a day multiplier times the DVIG minus DAUS difference, floored
    ''' at zero. For example, DVIG 7 and DAUS 2 give 5, so the total is 45 × 5 = 225, or 22.5 × 5 =
    ''' 112.5 for an S category. The whole amount is exempt.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim vImporteDia As Double
                Dim vDiasOtras As Double = 45 'CONSIDERAMOS 45 DIAS PARA OTRAS PERCEPCIONES
                ' Only the first character of the trimmed category is tested, so any category
                ' starting with S halves the multiplier.
                If Mid(mPERIODO.Categoria.Trim(), 1, 1) = "S" Then
                    vDiasOtras = vDiasOtras / 2
                End If
                vImporteDia = .Item("DVIG").Total - .Item("DAUS").Total
                ' Floors negative differences at zero, so more absence than valid days yields a
                ' zero total instead of a negative one.
                vImporteDia = IIf(vImporteDia < 0, 0, vImporteDia)
                If .Item("29").Capturado Then
                    .Item("29").Total = .Item("29").Cap1
                Else
                    .Item("29").Total = vDiasOtras * vImporteDia
                End If

                .Item("29").Exento = .Item("29").Total
                .Item("29").Gravado = 0
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike p_29_OTRAS_PERCEPCIONES_, the multiplier stays 45 regardless of the period category.
    ''' </summary>
    Public Function p_29_R_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim vImporteDia As Double = .Item("DVIGR").Total - .Item("DAUSR").Total
                vImporteDia = IIf(vImporteDia < 0, 0, vImporteDia)
                If .Item("29R").Capturado Then
                    .Item("29R").Total = .Item("29R").Cap1
                Else
                    .Item("29R").Total = 45 * vImporteDia
                End If

                .Item("29R").Exento = .Item("29R").Total
                .Item("29R").Gravado = 0
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_29_R_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Derives the bonus Total, then splits it against an exempt ceiling of 30 times
    ''' GetSalarioMinimo_, reduced by the EX30 amount already accumulated for the year in mANUALES.
    ''' The exempt part goes to EX30, and only the excess is added to PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            'CONSIDERAMOS AGUINALDO EXENTO
            If mCONCEPTOS.Item("30").Capturado Then
                ' When captured, Cap1 is read as a count of daily wages and Cap2 as a direct
                ' amount; Cap1 takes precedence.
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                ' Uncaptured concepts still use Cap1 as a day count, so a zero Cap1 yields a zero
                ' Total.
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            Dim vEXCENTOAGUINALDO As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30

            ' Subtracts what was already exempted this year and floors at zero. For example, a
            ' minimum of 100 gives 3000; with 1000 accumulated, 2000 remains.
            vEXCENTOAGUINALDO = vEXCENTOAGUINALDO - mANUALES.Item("EX30").AcumuladoAnual
            vEXCENTOAGUINALDO = IIf(vEXCENTOAGUINALDO < 0, 0, vEXCENTOAGUINALDO)

            ' With a ceiling of 2000 and a Total of 2500, EX30 and Exento become 2000, while
            ' Gravado and the PGR2 increment are 500.
            If mCONCEPTOS.Item("30").Total > vEXCENTOAGUINALDO Then
                mCONCEPTOS.Item("EX30").Total = vEXCENTOAGUINALDO
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = vEXCENTOAGUINALDO
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                ' Under the ceiling everything is exempt, so the PGR2 increment computed here is
                ' always zero.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)

                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same Total rules as p_30_AGUINALDO_, but the exempt ceiling is the full 30 times
    ''' GetSalarioMinimo_ with no annual reduction, and EX30 and PGR2 are not written.
    ''' </summary>
    Public Overridable Function p_30_R_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS.Item("30R").Capturado Then
                If mCONCEPTOS.Item("30R").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30R").Total = mCONCEPTOS.Item("30R").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30R").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30R").Total = mCONCEPTOS.Item("30R").Cap2
                Else
                    mCONCEPTOS.Item("30R").Total = 0
                End If
            Else
                ' When not captured, copies Cap1 from code 30 into 30R if 30R has none. The copy
                ' persists on the 30R item, so later runs see it as its own value.
                If mCONCEPTOS.Item("30").Cap1 <> 0 And mCONCEPTOS.Item("30R").Cap1 = 0 Then
                    mCONCEPTOS.Item("30R").Cap1 = mCONCEPTOS.Item("30").Cap1
                End If
                mCONCEPTOS.Item("30R").Total = mCONCEPTOS.Item("30R").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            Dim vEXCENTOAGUINALDO As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30

            vEXCENTOAGUINALDO = IIf(vEXCENTOAGUINALDO < 0, 0, vEXCENTOAGUINALDO)

            If mCONCEPTOS.Item("30R").Total > vEXCENTOAGUINALDO Then
                mCONCEPTOS.Item("30R").Exento = vEXCENTOAGUINALDO
                mCONCEPTOS.Item("30R").Gravado = mCONCEPTOS.Item("30R").Total - mCONCEPTOS.Item("30R").Exento
            Else
                mCONCEPTOS.Item("30R").Exento = mCONCEPTOS.Item("30R").Total
                mCONCEPTOS.Item("30R").Gravado = mCONCEPTOS.Item("30R").Total - mCONCEPTOS.Item("30R").Exento
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_30_R_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, Total is the first nonzero of Cap1, Cap2 and Cap3, or 0; when not captured,
    ''' the existing Total is used as is. The exempt ceiling is 15 times GetSalarioMinimo_.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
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
                Dim vEXCENTOPTU As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                ' With a minimum of 100 the ceiling is 1500; a Total of 2000 sets EX31 and Exento
                ' to 1500, and Gravado and the PGR3 increment to 500.
                If .Item("31").Total > vEXCENTOPTU Then
                    .Item("EX31").Total = vEXCENTOPTU
                    .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = vEXCENTOPTU
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Mirrors p_31_PTU_PAGO_ for 31R without writing EX31 or PGR3.
    ''' </summary>
    Public Function p_31_R_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31R").Capturado Then
                    If .Item("31R").Cap1 <> 0 Then
                        .Item("31R").Total = .Item("31R").Cap1
                    ElseIf .Item("31R").Cap2 <> 0 Then
                        .Item("31R").Total = .Item("31R").Cap2
                    ElseIf .Item("31R").Cap3 <> 0 Then
                        .Item("31R").Total = .Item("31R").Cap3
                    Else
                        .Item("31R").Total = 0
                    End If
                End If
                Dim vEXCENTOPTU As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                If .Item("31R").Total > vEXCENTOPTU Then
                    .Item("31R").Exento = vEXCENTOPTU
                    .Item("31R").Gravado = .Item("31R").Total - .Item("31R").Exento
                Else
                    .Item("31R").Exento = .Item("31R").Total
                    .Item("31R").Gravado = .Item("31R").Total - .Item("31R").Exento
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_31_R_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap3, when nonzero, is taken as the amount; otherwise Total is Cap1 × Cap2, for example 10 ×
    ''' 150 = 1500. When not captured, Total is left as is. The full amount is taxable and added to
    ''' PGR2.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31A").Capturado Then
                    If .Item("31A").Cap3 <> 0 Then
                        .Item("31A").Total = .Item("31A").Cap3
                    Else
                        .Item("31A").Total = .Item("31A").Cap1 * .Item("31A").Cap2
                    End If
                End If
                .Item("PGR2").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 takes precedence over Cap2. When not captured, the existing Total is used. The amount
    ''' is added to PGR2 and treated as fully taxable.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If
                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same selection as p_32B_GRATIF_RETIRO_ without the PGR2 accumulation.
    ''' </summary>
    Public Function p_32B_R_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS.Item("32BR").Capturado Then
                If mCONCEPTOS.Item("32BR").Cap1 <> 0 Then
                    mCONCEPTOS.Item("32BR").Total = mCONCEPTOS.Item("32BR").Cap1
                ElseIf mCONCEPTOS.Item("32BR").Cap2 <> 0 Then
                    mCONCEPTOS.Item("32BR").Total = mCONCEPTOS.Item("32BR").Cap2
                Else
                    mCONCEPTOS.Item("32BR").Total = 0
                End If
            End If
            mCONCEPTOS.Item("32BR").Exento = 0
            mCONCEPTOS.Item("32BR").Gravado = mCONCEPTOS.Item("32BR").Total - mCONCEPTOS.Item("32BR").Exento
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_32B_R_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When not captured, sizes the benefit from the REMA balance against a gross limit, using the
    ''' current PERC and DEDU totals. The result is floored at a minimum and capped at 63 times
    ''' SalarioMinimoZona, so PERC and DEDU must already be computed before this runs.
    ''' </summary>
    Public Function p_39_AYUDA_ALIMENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("39").Total = 0
                ' The product 0.6 × 7 × 15 equals 63, so a SalarioMinimoZona of 100 gives a cap of
                ' 6300.
                Dim vTopeAyudaAlimenot As Double = gPARAMS02.SalarioMinimoZona * 0.6 * 7 * 15
                Dim vTopeBruto As Double = 6167.76
                Dim vAyuinaldo2Sm As Double = 250.0
                ' S categories halve the gross limit to 3083.88 and the floor to 125.
                If Mid(mPERIODO.Categoria.Trim(), 1, 1) = "S" Then
                    vTopeBruto = vTopeBruto / 2
                    vAyuinaldo2Sm = vAyuinaldo2Sm / 2
                End If

                If .Item("39").Capturado Then
                    .Item("39").Total = .Item("39").Cap1
                Else
                    'Ayuda Alimnetos
                    'Verificamos que es un remanente
                    Dim dt As DataTable
                    Dim vREMANENTE As Double
                    ' A captured REMA is used directly; otherwise REMA is read from the first
                    ' row's REMANENTE column, and 0 is used when nothing comes back. The value is
                    ' stored in both Cap1 and Total.
                    If .Item("REMA").Capturado Then
                        .Item("REMA").Total = .Item("REMA").Cap1
                    Else
                        dt = CLS_CALCULO.AfectaRemanenteExtras(mTRABAJADOR.ClaveCompania.Trim(), mTRABAJADOR.Clave.Trim(), 0, "T")
                        If Not dt Is Nothing Then
                            If dt.Rows.Count > 0 Then
                                vREMANENTE = dt.Rows(0).Item("REMANENTE")
                            End If
                        End If
                        .Item("REMA").Cap1 = vREMANENTE
                        .Item("REMA").Total = .Item("REMA").Cap1
                    End If
                    Dim vTOPEAYUDAALIMENTOSCTOTAL As Double
                    ' Below the limit: REMA 5000, PERC 3000 and DEDU 500 give 5000 − 2500 = 2500.
                    ' A result below the floor of 250, such as 100, is raised to 250.
                    If .Item("REMA").Cap1 < vTopeBruto Then
                        'Al ser remante verificamos que miantras el remanente j la ayuda de alimnetos sean menos que el total bruto podremos seguir considerando hasta el limite empleado
                        vTOPEAYUDAALIMENTOSCTOTAL = .Item("PERC").Total - .Item("DEDU").Total
                        vTOPEAYUDAALIMENTOSCTOTAL = .Item("REMA").Cap1 - vTOPEAYUDAALIMENTOSCTOTAL
                        vTOPEAYUDAALIMENTOSCTOTAL = IIf(vTOPEAYUDAALIMENTOSCTOTAL < vAyuinaldo2Sm, vAyuinaldo2Sm, vTOPEAYUDAALIMENTOSCTOTAL)
                        vTOPEAYUDAALIMENTOSCTOTAL = IIf(vTOPEAYUDAALIMENTOSCTOTAL > vTopeAyudaAlimenot, vTopeAyudaAlimenot, vTOPEAYUDAALIMENTOSCTOTAL)
                        .Item("39").Total = vTOPEAYUDAALIMENTOSCTOTAL
                    Else
                        'Debemos considerar que si no es menor al SDA entonces considerados el monto faltante de ayuda de alimetnos
                        vTOPEAYUDAALIMENTOSCTOTAL = .Item("PERC").Total - .Item("DEDU").Total
                        vTOPEAYUDAALIMENTOSCTOTAL = vTopeBruto - vTOPEAYUDAALIMENTOSCTOTAL
                        vTOPEAYUDAALIMENTOSCTOTAL = IIf(vTOPEAYUDAALIMENTOSCTOTAL < 0, vAyuinaldo2Sm, vTOPEAYUDAALIMENTOSCTOTAL)
                        vTOPEAYUDAALIMENTOSCTOTAL = IIf(vTOPEAYUDAALIMENTOSCTOTAL > vTopeAyudaAlimenot, vTopeAyudaAlimenot, vTOPEAYUDAALIMENTOSCTOTAL)
                        .Item("39").Total = vTOPEAYUDAALIMENTOSCTOTAL
                        ' Only when REMA is strictly above the gross limit does this replace the
                        ' value above with one floored and capped the same way, and it uses PERC
                        ' alone without DEDU. At exactly the gross limit, the value from the
                        ' lines above stands.
                        If .Item("REMA").Cap1 > vTopeBruto Then
                            vTOPEAYUDAALIMENTOSCTOTAL = vTopeBruto - .Item("PERC").Total
                            vTOPEAYUDAALIMENTOSCTOTAL = IIf(vTOPEAYUDAALIMENTOSCTOTAL < 0, vAyuinaldo2Sm, vTOPEAYUDAALIMENTOSCTOTAL)
                            vTOPEAYUDAALIMENTOSCTOTAL = IIf(vTOPEAYUDAALIMENTOSCTOTAL > vTopeAyudaAlimenot, vTopeAyudaAlimenot, vTOPEAYUDAALIMENTOSCTOTAL)
                            .Item("39").Total = vTOPEAYUDAALIMENTOSCTOTAL
                        End If

                        'Verificamos si o trayetcoria de dias trabajados del periodo
                        If .Item("DVIG").Total - .Item("DAUS").Total <= 0 Then
                            .Item("39").Total = 0
                        End If
                    End If
                End If
                ' Runs for captured and calculated cases alike. When 39 is captured, REMA is not
                ' refreshed in this call, so Total carries its previous value. Both PERC and DEDU
                ' are subtracted here.
                .Item("REMA").Cap3 = .Item("REMA").Total - .Item("PERC").Total - .Item("DEDU").Total
                ' The whole benefit is exempt.
                .Item("39").Exento = .Item("39").Total
                .Item("39").Gravado = 0
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_39_AYUDA_ALIMENTOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When not captured, Total is SueldoDiario times the DVIG minus DAUS difference, scaled by
    ''' PremioPuntualidadCp when CategoriaFactor is C and by PremioPuntualidadSp otherwise. For
    ''' example, 200 × 6 days × 0.1 gives 120. The difference is not floored here, so it can go
    ''' negative. The whole amount is taxable.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim vSalarioMinimo As Double = gPARAMS02.SalarioMinimoDf

            ' The With block resolves item 40 once, and every . reference below addresses it.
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
                    Dim vIMPORTE As Double = mTRABAJADOR.SueldoDiario * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                    If mTRABAJADOR.CategoriaFactor.Trim() = "C" Then
                        .Total = vIMPORTE * gPARAMS02.PremioPuntualidadCp
                    Else
                        .Total = vIMPORTE * gPARAMS02.PremioPuntualidadSp
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Mirrors p_40_PremioPuntualidad for 40R, using DVIGR and DAUSR as the day counts.
    ''' </summary>
    Public Function p_40_R_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim vSalarioMinimo As Double = gPARAMS02.SalarioMinimoDf

            With mCONCEPTOS.Item("40R")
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
                    Dim vIMPORTE As Double = mTRABAJADOR.SueldoDiario * (mCONCEPTOS.Item("DVIGR").Total - mCONCEPTOS.Item("DAUSR").Total)

                    If mTRABAJADOR.CategoriaFactor.Trim() = "C" Then
                        .Total = vIMPORTE * gPARAMS02.PremioPuntualidadCp
                    Else
                        .Total = vIMPORTE * gPARAMS02.PremioPuntualidadSp
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_40_R_PremioPuntualidad : " & ex.Message)
        End Try
    End Function
End Class
