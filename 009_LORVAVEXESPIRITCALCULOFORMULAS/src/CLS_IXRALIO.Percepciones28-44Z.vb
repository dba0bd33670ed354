' Computes individual payroll concepts for one worker. Each method reads captured values and
' totals from a shared CLS_COLLECTION_CONCEPTOS keyed by concept code, then writes back Total,
' Exento and Gravado for its own code. Most methods take the first nonzero of Cap1, Cap2 and Cap3
' when a value was captured. Otherwise they derive the amount from other concepts, worker data,
' gPARAMS02 parameters or balances in mSALDOS. Several methods also add into the group
' accumulators PGR1, PGR2, PGR3 or EXEN, so running a method twice in one calculation counts its
' amount twice. Methods rely on earlier results such as concepts 01, 02, 14, 54, 71, 44, 44A and
' 28, so the caller's order matters, and every method catches its own exceptions and shows them in
' a message box instead of raising them.
Partial Public Class CLS_IXRALIO
    Implements I_FORMULARIO

#Region "PERCEPCIONES OTRAS"

    ''' <summary>
    ''' Sets concept 28 from the first nonzero capture, adds it whole to PGR1 and marks it fully
    ''' taxable. Captures are checked without looking at Capturado. When Cap1, Cap2 and Cap3 are all
    ''' zero, Total keeps whatever value it already held, and that value is still added to PGR1. The
    ''' function returns no value; its results live in the concept objects.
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
                ' With Exento forced to zero, Gravado equals Total; for example a Total of 300
                ' gives Exento 0 and Gravado 300.
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With
        Catch ex As Exception
            ' Any failure, such as a missing concept key, is shown to the user and swallowed, so
            ' the calculation carries on with whatever fields were already written.
            MessageBox.Show("p_28_INTERESES_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the concept 28 rule to concept 29: first nonzero capture regardless of Capturado,
    ''' the whole amount added to PGR1, and nothing exempt.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " + ex.Message)
        End Try
    End Function
#End Region

#Region "PERCEPCIONES"

    '30	AGUINALDO                                                                 Pagado

    '31	PTU                                                                       Pagado

    '31A	COMPENSACION PTU                                                          Pagado

    '40	MOVILIDAD																 Pagado

    '41	PREMIO ASISTENCIA                                                         Pagado

    '42	PREMIO PUNTUALIDAD                                                        Pagado

    '42A	INTERESES POR FONDO DE AHORRO                                             Pagado
    '22	LIQUIDACION DE FONDO DE AHORRO DE TRABAJADOR A EMPRESA PERIODO ANTERIOR   Pagado

    '23	LIQUIDACION DE FONDO DE AHORRO DE EMPRESA A TRABAJADOR PERIODO ANTERIOR   Pagado

    '44	DEVOLUCION DE FONDO DE AHORRO DE TRABAJADOR A EMPRESA                     Pagado
    '44A	DEVOLUCION DE FONDO DE AHORRO DE EMPRESA A TRABAJADOR                     Pagado
    '43	LIQUIDACION DE FONDO DE AHORRO DE TRABAJADOR A EMPRESA                  O Pagado
    '43A	LIQUIDACION DE FONDO DE AHORRO DE EMPRESA A TRABAJADOR                  O Pagado
    '44Z	LIQUIDACION DE FONDO DE AHORRO DE EMPRESA A TRABAJADOR PERIODO ANTERIOR O Pagado
    ' ----------------------------------------------------------------------------------
    '43	LIQUIDACION DE FONDO DE AHORRO DE TRABAJADOR A EMPRESA                    Pagado
    '43A	LIQUIDACION DE FONDO DE AHORRO DE EMPRESA A TRABAJADOR                    Pagado
    '44	DEVOLUCION DE FONDO DE AHORRO DE TRABAJADOR A EMPRESA                     Pagado
    '44A	DEVOLUCION DE FONDO DE AHORRO DE EMPRESA A TRABAJADOR                     Pagado
    '44Z	LIQUIDACION DE FONDO DE AHORRO DE EMPRESA A TRABAJADOR PERIODO ANTERIOR   Pagado
    ' 28    INTERESES                                                                 Pagado

    ' 29    OTRAS PERCEPCIONES

    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Computes concept 30 and splits it into an exempt part, stored both in EX30 and in
        ' Exento, and a taxable part that is added to PGR2. The exempt limit is 30 times
        ' UMA_Diario or SalarioMinimoDf, chosen by Exento_UMA, minus what mANUALES already records
        ' in EX30 as exempt for the year.
        Try
            With mCONCEPTOS
                ' When captured, Cap1 is multiplied by SueldoDiario while Cap2 is taken as a plain
                ' amount; Cap3 is not consulted, and all-zero captures give 0.
                If .Item("30").Capturado = True Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    ' Without a capture Cap1 still drives the amount, multiplied by SueldoDiario;
                    ' for example Cap1 15 with SueldoDiario 400 gives 6000.
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If

                ' IIf evaluates both products before choosing one, so gPARAMS02 must supply both
                ' values.
                Dim tmp As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                ' Equality is tested on the string forms of the two Doubles. A limit that exactly
                ' matches the yearly exempt accumulated becomes 0 here and then 0.01 below.
                If CStr(tmp) = CStr(mANUALES("EX30").AcumuladoAnual) Then
                    tmp = 0
                Else
                    tmp -= mANUALES("EX30").AcumuladoAnual
                End If
                ' The remaining limit never drops below 0.01. With a limit of 3000 and 3500
                ' already exempt this year, tmp is -500 and becomes 0.01, so nearly all of Total
                ' becomes taxable.
                tmp = IIf(tmp <= 0, 0.01, tmp)

                ' Worked example: a limit of 3000 with 1000 already exempt this year leaves tmp at
                ' 2000. A Total of 2500 then gives EX30 and Exento 2000, Gravado 500, and PGR2
                ' grows by 500.
                If .Item("30").Total > tmp Then
                    .Item("EX30").Total = tmp
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = tmp
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    ' When Total fits under the remaining limit it is all exempt, so the PGR2
                    ' addition below adds zero.
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " + ex.Message)
        End Try
    End Function

    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Computes concept 31 with an exempt limit of 15 times UMA_Diario or SalarioMinimoDf,
        ' chosen by Exento_UMA, and adds only the excess to PGR3. Unlike concept 30, nothing
        ' already exempt earlier in the year is subtracted from this limit.
        Try
            With mCONCEPTOS
                ' Without a capture Total is left as it was on entry, so an amount placed there
                ' earlier still flows into the split below.
                If .Item("31").Capturado = True Then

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

                Dim tmp As Double = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                ' Example: a SalarioMinimoDf of 200 gives a limit of 3000. A Total of 5000 yields
                ' EX31 and Exento 3000, Gravado 2000, and PGR3 grows by 2000, while a Total of
                ' 2500 is entirely exempt.
                If .Item("31").Total > tmp Then
                    .Item("EX31").Total = tmp
                    .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = tmp
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " + ex.Message)
        End Try
    End Function

    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 31A is fully taxable, and its whole Total is added to PGR2; when it is not
        ' captured, the Total already present is what gets added.
        Try
            With mCONCEPTOS
                If .Item("31A").Capturado = True Then
                    ' Cap3 acts as a direct amount that overrides the product of Cap1 and Cap2;
                    ' for example Cap1 10 and Cap2 150 give 1500 when Cap3 is zero.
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
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " + ex.Message)
        End Try



    End Function


    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 32B takes Cap1, else Cap2, when captured; Cap3 is not considered. Otherwise it
        ' keeps its existing Total. The whole amount is added to PGR2 and treated as taxable.
        Try
            With mCONCEPTOS

                If mCONCEPTOS("32B").Capturado = True Then
                    If mCONCEPTOS("32B").Cap1 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                    ElseIf mCONCEPTOS("32B").Cap2 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2
                    Else
                        mCONCEPTOS("32B").Total = 0
                    End If
                End If

                .Item("PGR2").Total += .Item("32B").Total

                mCONCEPTOS("32B").Exento = 0
                mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " + ex.Message)
        End Try

    End Function

    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Computes concept 40 from a capture or, failing that, as a percentage of the combined
        ' Totals of concepts 01 and 02, so those two must already be calculated. The result is
        ' fully taxable and is not added to any group accumulator here.
        Try
            Dim tmp_UMA As Double = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            With mCONCEPTOS("40")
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
                    Dim tmp As Double = mCONCEPTOS("01").Total + mCONCEPTOS("02").Total
                    ' CategoriaFactor is trimmed and compared exactly to "C"; any other value,
                    ' including an empty one, uses PremioPuntualidadSp. Example: 01 at 4000 and 02
                    ' at 1000 with a factor of 0.1 give 500.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        .Total = tmp * gPARAMS02.PremioPuntualidadCp
                    Else
                        .Total = tmp * gPARAMS02.PremioPuntualidadSp
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " + ex.Message)
        End Try
    End Function

    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Mirrors the concept 40 calculation for concept 41, using the PremioAsistencia factors
        ' instead; concepts 01 and 02 must be computed first.
        Try
            Dim tmp_UMA As Double = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            With mCONCEPTOS("41")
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
                    Dim tmp As Double = mCONCEPTOS("01").Total + mCONCEPTOS("02").Total
                    ' Any CategoriaFactor other than a trimmed "C" falls through to
                    ' PremioAsistenciaSp.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        .Total = tmp * gPARAMS02.PremioAsistenciaCp
                    Else
                        .Total = tmp * gPARAMS02.PremioAsistenciaSp
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " + ex.Message)
        End Try
    End Function

    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                     ByVal MOD_CALCULO As String)
        ' Computes concept 42 either from a capture or from counted days times SueldoDiario, plus
        ' concept 14, times a percentage. The result is then capped at a ceiling derived from
        ' UMA_Diario or SalarioMinimoDf. The capped amount is stored as Total, EX42 and Exento and
        ' added to EXEN, so it is fully exempt and Gravado ends at zero.
        Try
            Dim daux As Double = 0
            Dim dauxAus As Double = 0
            With mTRABAJADOR
                With mPERIODO
                    Dim UMA As Double = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Ceiling example: with a value of 100, the expression is 100 × 30.4166 × 10 ×
                    ' 0.13 / 2 = 1977.079.
                    Dim tmp_CalcAux As Double = (UMA * 30.4166 * 10 * 0.13) / 2

                    Dim DiasAF As Double = .Dias
                    Dim auxiliar As Double
                    Dim porcentaje As Double
                    If mCONCEPTOS("42").Capturado Then
                        ' A captured amount comes only from Cap1; Cap2 and Cap3 are ignored, and a
                        ' zero Cap1 yields 0.
                        If mCONCEPTOS("42").Cap1 <> 0 Then
                            mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                            auxiliar = mCONCEPTOS("42").Total
                        Else
                            auxiliar = 0
                            mCONCEPTOS("42").Total = auxiliar
                        End If
                        ' In mode "F", a concept not flagged IsFiniquito is wiped: all captures
                        ' and Total go to zero and Capturado is cleared. A later run on the same
                        ' collection therefore takes the derived branch.
                        If MOD_CALCULO = "F" And Not mCONCEPTOS("42").IsFiniquito Then
                            auxiliar = 0
                            mCONCEPTOS("42").Cap1 = auxiliar
                            mCONCEPTOS("42").Cap2 = auxiliar
                            mCONCEPTOS("42").Cap3 = auxiliar
                            mCONCEPTOS("42").Total = auxiliar
                            mCONCEPTOS("42").Capturado = False
                        End If

                        ' These Exento and Gravado values are provisional; the block after the If
                        ' overwrites both.
                        mCONCEPTOS("42").Exento = auxiliar
                        mCONCEPTOS("42").Gravado = mCONCEPTOS("42").Total - mCONCEPTOS("42").Exento
                    Else

                        Dim general_v As Double = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("SEPD").Total
                        daux = mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DDESC").Total + mCONCEPTOS("SEPD").Total
                        dauxAus = mCONCEPTOS("DAUS").Total
                        ' The day count is DNOM plus DVAC, DIASC, DPEND, DDESC and SEPD, minus
                        ' DAUS, floored at zero so heavy DAUS cannot produce a negative amount.
                        general_v = mCONCEPTOS("DNOM").Total + daux - dauxAus
                        If general_v <= 0 Then
                            general_v = 0
                        End If
                        ' Only the first character of the trimmed TipoTrabajador is checked; "S"
                        ' selects FondoAhorroSp, and anything else selects FondoAhorroCp.
                        If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                            porcentaje = gPARAMS02.FondoAhorroSp
                        Else
                            porcentaje = gPARAMS02.FondoAhorroCp
                        End If
                        ' Example: SueldoDiario 500, 15 counted days, concept 14 at 0 and a
                        ' percentage of 0.13 give (7500 + 0) × 0.13 = 975. The day count is kept
                        ' in Cap1.
                        auxiliar = (mTRABAJADOR.SueldoDiario * general_v + mCONCEPTOS("14").Total) * porcentaje
                        mCONCEPTOS("42").Cap1 = general_v
                        mCONCEPTOS("42").Total = auxiliar
                        If MOD_CALCULO = "F" And Not mCONCEPTOS("42").IsFiniquito Then
                            auxiliar = 0
                            mCONCEPTOS("42").Cap1 = auxiliar
                            mCONCEPTOS("42").Cap2 = auxiliar
                            mCONCEPTOS("42").Cap3 = auxiliar
                            mCONCEPTOS("42").Total = auxiliar
                            mCONCEPTOS("42").Capturado = False
                        End If
                    End If

                    ' The ceiling applies to captured and derived amounts alike. With the 1977.079
                    ' ceiling, 975 stays as it is, while a captured 3000 is cut to 1977.079.
                    If auxiliar > tmp_CalcAux Then
                        auxiliar = tmp_CalcAux
                    End If

                    mCONCEPTOS("42").Total = auxiliar
                    mCONCEPTOS("EX42").Total = auxiliar
                    ' EXEN is accumulated rather than assigned, so this exempt amount is added
                    ' once per call.
                    mCONCEPTOS("EXEN").Total += mCONCEPTOS("EX42").Total
                    mCONCEPTOS("42").Exento = auxiliar
                    mCONCEPTOS("42").Gravado = mCONCEPTOS("42").Total - mCONCEPTOS("42").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " + ex.Message)
        End Try
    End Function

    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Concept 42A takes the first nonzero capture when captured and otherwise keeps its
        ' existing Total. It is recorded with both Exento and Gravado at zero.
        Try
            With mCONCEPTOS("42A")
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
            MessageBox.Show("p_42A_InteresesFondoAhorro : " + ex.Message)
        End Try
    End Function

#End Region

#Region "DEDUCCIONES OTRAS"

    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Uses the concept 28 pattern for concept 43: first nonzero capture without checking
        ' Capturado, the whole amount added to PGR1, and nothing exempt. Concept 43 is also set by
        ' p_43_LiquidacionFondoAhorroTrabajador, so whichever runs later decides its Total.
        Try
            With mCONCEPTOS
                If .Item("43").Cap1 <> 0 Then
                    .Item("43").Total = .Item("43").Cap1
                ElseIf .Item("43").Cap2 <> 0 Then
                    .Item("43").Total = .Item("43").Cap2
                ElseIf .Item("43").Cap3 <> 0 Then
                    .Item("43").Total = .Item("43").Cap3
                End If

                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_ : " + ex.Message)
        End Try
    End Function

#End Region

#Region "DEDUCCIONES"

    '44	DEVOLUCION DE FONDO DE AHORRO DE TRABAJADOR A EMPRESA                     Pagado

    '44A	DEVOLUCION DE FONDO DE AHORRO DE EMPRESA A TRABAJADOR                     Pagado

    '43	LIQUIDACION DE FONDO DE AHORRO DE TRABAJADOR A EMPRESA                  O Pagado

    '43A	LIQUIDACION DE FONDO DE AHORRO DE EMPRESA A TRABAJADOR                  O Pagado

    '44Z	LIQUIDACION DE FONDO DE AHORRO DE EMPRESA A TRABAJADOR PERIODO ANTERIOR O Pagado

    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                         ByVal mPERIODO As CLS_PERIODO,
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Concept 44 uses a capture when present, otherwise the Saldo of balance 54 in mSALDOS. If
        ' that lookup yields Nothing, Total keeps its prior value. Exento and Gravado are both
        ' zero.
        Try
            With mCONCEPTOS("44")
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
                    ' obtiene el saldo del trabajador
                    If Not mSALDOS("54") Is Nothing Then
                        .Total = mSALDOS("54").Saldo
                    End If
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function

    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                       ByVal mPERIODO As CLS_PERIODO,
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Applies the concept 44 rule to concept 44A, drawing the uncaptured amount from balance
        ' 54A.
        Try
            With mCONCEPTOS("44A")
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
                    ' obtiene el saldo de la empresa
                    If Not mSALDOS("54A") Is Nothing Then
                        .Total = mSALDOS("54A").Saldo
                    End If
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " + ex.Message)
        End Try
    End Function

    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                          ByVal mPERIODO As CLS_PERIODO,
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' When not captured, concept 43 is concept 54's AcumuladoAnual minus half of concept 71's
        ' Total, both read from mCONCEPTOS rather than mANUALES. For example, 12000 and 800 give
        ' 11600. Concept 71 must be calculated beforehand.
        Try

            With mCONCEPTOS("43")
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
                    ' obtiene la liquidacion del trabajador 
                    .Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " + ex.Message)
        End Try


    End Function

    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                        ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Mirrors concept 43 for 43A, using concept 54A's AcumuladoAnual minus half of concept
        ' 71's Total; for example 9000 and 800 give 8600.
        Try
            With mCONCEPTOS("43A")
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
                    ' obtiene la liquidacion de la empresa 
                    .Total = mCONCEPTOS("54A").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " + ex.Message)
        End Try


    End Function

    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 44Z either takes a capture or sums the Totals of 44, 44A and 28, then zeroes
        ' those three in every case. It must run after p_44, p_44A and p_28, since running any of
        ' them afterwards would set their Totals again.
        Try
            With mCONCEPTOS
                If .Item("44Z").Capturado Then
                    ' If 44Z is captured but all three captures are zero, Total keeps its prior
                    ' value.
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' Example: 44 at 5000, 44A at 5000 and 28 at 300 give 10300.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                ' The source totals are cleared even when 44Z was captured, so in that case their
                ' amounts are dropped rather than moved into 44Z.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " + ex.Message)
        End Try


    End Function


#End Region

End Class
