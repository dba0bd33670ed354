' Computes one payroll period's amounts for a set of perception concepts for one worker. Each
' result is written into the shared concept collection rather than returned. Each method takes an
' amount from the concept's captured fields Cap1, Cap2 and Cap3, or derives it from the worker's
' daily salary, a minimum-wage figure, global parameters or other concepts' totals. It then splits
' that amount into Exento and Gravado. Some methods also add their taxable or exempt part into
' running group concepts (PGR1, PGR2, PGR3, EXEN), so each must run once per calculation. Errors
' are shown in a message box and swallowed, and any writes made before the error stay in place.
Imports ESPIRIT.CLASES
Imports ESPIRIT.CLASES_NOMINA
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms
Imports ESPIRIT.CLASES_MEDICA_EVENTS
Imports ESPIRIT
Imports ESPIRIT.DATOS
Imports System.text
Imports System.Data.SqlClient
Partial Public Class CLS_SOLVER
    Implements I_FORMULARIO

#Region "Calculos Primas"
    ''' <summary>
    ''' Takes the first non-zero of Cap1, Cap2 and Cap3 as the total, without checking Capturado.
    ''' With Cap1 0, Cap2 150 and Cap3 200, the total is 150. When all three are zero, Total keeps
    ''' whatever value it already had, and that value is still added to PGR1.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Caps are compared with <> 0, so a negative captured value is accepted as the
                ' total.
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If
                ' PGR1 grows with +=, so a second call in the same calculation counts this amount
                ' twice.
                .Item("PGR1").Total += .Item("22").Total
                ' The whole amount is taxable: Exento is zero, so Gravado equals Total.
                .Item("22").Exento = 0.0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            ' The exception is only reported and the caller carries on. If the failure comes after
            ' Total was set, for example on a missing PGR1 key, that Total stays written.
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same pattern as concept 22 but consults only Cap1 and Cap2. A value held only in Cap3 is
    ''' ignored, and Total keeps its prior value.
    ''' </summary>
    Public Function p_23_COMPENSACION_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("23").Cap1 <> 0 Then
                    .Item("23").Total = .Item("23").Cap1
                ElseIf .Item("23").Cap2 <> 0 Then
                    .Item("23").Total = .Item("23").Cap2
                End If
                .Item("PGR1").Total += .Item("23").Total
                .Item("23").Exento = 0.0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_COMPENSACION_F_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 24 uses the first non-zero Cap, adds its total to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_24_LIDER_DE_SERVICIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("24").Cap1 <> 0 Then
                    .Item("24").Total = .Item("24").Cap1
                ElseIf .Item("24").Cap2 <> 0 Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf .Item("24").Cap3 <> 0 Then
                    .Item("24").Total = .Item("24").Cap3
                End If
                .Item("PGR1").Total += .Item("24").Total
                .Item("24").Exento = 0.0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_LIDER_DE_SERVICIO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Keys are strings, so "24A" is a separate entry from "24" with its own captures and total,
    ''' though it feeds the same PGR1 accumulator.
    ''' </summary>
    Public Function p_24A_LIDER_DE_CALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
                .Item("24A").Exento = 0.0
                .Item("24A").Gravado = .Item("24A").Total - .Item("24A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24A_LIDER_DE_CALIDAD_() : " & ex.Message)
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Concept 27 follows the same first-non-zero choice among Cap1 to Cap3, with no exempt part
    ''' and its total added to PGR1.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
                .Item("27").Exento = 0.0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 29 uses the same rule. With every Cap at zero, the existing Total is what gets added
    ''' to PGR1.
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
                .Item("29").Exento = 0.0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function
#Region "Calculos Servicios"
    ''' <summary>
    ''' Overridable, so a derived class can replace the whole calculation. The annual collection is
    ''' passed so the exemption already used in earlier periods can be subtracted from this period's
    ''' limit.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_( _
                                                ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            ' tambien denominada gratificacion anual '
            'Aguinaldo % sueldo diario
            If (mCONCEPTOS("30").Capturado = True) Then
                ' When captured, Cap1 is a count of daily salaries and Cap2 a fixed amount, and
                ' Cap1 wins if both are set. With Cap1 15 and SueldoDiario 200, Total is 3000.
                If (mCONCEPTOS("30").Cap1 <> 0) Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf (mCONCEPTOS("30").Cap2 <> 0) Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                Else
                    ' Captured with neither Cap1 nor Cap2 set clears any previous total; Cap3 is
                    ' not consulted.
                    mCONCEPTOS("30").Total = 0.0
                End If
                '-----Aguinaldo % sueldo diario-----'
            Else
                ' When not captured, Cap1 is still multiplied by the daily salary, so a zero Cap1
                ' gives a zero total.
                mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            'determinando el Exento
            Dim vExentoAnual As Double = (GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30)
            ' Subtracts the exemption already accumulated this year under EX30, so the limit
            ' shrinks across payments. A limit of 3000 with 1000 already used leaves 2000.
            vExentoAnual = vExentoAnual - (mANUALES("EX30").AcumuladoAnual)
            ' Clamps at zero so an accumulated exemption above the limit cannot make the exempt
            ' part negative.
            vExentoAnual = IIf((vExentoAnual < 0), 0, vExentoAnual)

            ' Splits Total at the remaining limit. With 2000 remaining and Total 2500, EX30 and
            ' Exento are 2000, Gravado is 500 and PGR2 grows by 500. With Total 1500, everything
            ' is exempt and PGR2 grows by 0.
            If (mCONCEPTOS("30").Total > vExentoAnual) Then

                ' EX30 carries the same exempt figure as concept 30's Exento, holding it as a
                ' concept of its own.
                mCONCEPTOS("EX30").Total = vExentoAnual
                mCONCEPTOS("PGR2").Total += (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)

                mCONCEPTOS("30").Exento = vExentoAnual
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            Else
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                mCONCEPTOS("PGR2").Total += (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)

                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            End If
        Catch ex As System.Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The taxable excess over a minimum-wage limit goes to PGR3, not PGR1.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
            End With
            With mPERIODO
            End With
            With mCONCEPTOS
                ' Total is set here only when captured, from the first non-zero Cap or zero.
                ' Otherwise the value already in Total is used as the payment.
                If .Item("31").Capturado = True Then
                    If .Item("31").Cap1 <> 0 Then
                        .Item("31").Total = .Item("31").Cap1
                    ElseIf .Item("31").Cap2 <> 0 Then
                        .Item("31").Total = .Item("31").Cap2
                    ElseIf .Item("31").Cap3 <> 0 Then
                        .Item("31").Total = .Item("31").Cap3
                    Else
                        .Item("31").Total = 0.0
                    End If
                End If
                ' The limit is the minimum-wage figure times 15. Unlike concept 30, it is not
                ' reduced by any annual accumulation, so the full limit applies on every call.
                Dim vAux As Double = (GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15)

                ' With a minimum of 100 the limit is 1500. A Total of 4000 gives EX31 and Exento
                ' 1500, Gravado 2500, and adds 2500 to PGR3. A Total of 1000 is fully exempt.
                If (.Item("31").Total > vAux) Then
                    .Item("EX31").Total = vAux
                    .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)

                    .Item("31").Exento = vAux
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)

                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Independent of concept 31's limit: the first non-zero Cap is taken, the whole amount is
    ''' taxable, and it goes to PGR1.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
                .Item("31A").Exento = 0.0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same treatment as 31A. With no Cap set, the prior Total is kept and still added to PGR1.
    ''' </summary>
    Public Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
                .Item("31B").Exento = 0.0
                .Item("31B").Gravado = .Item("31B").Total - .Item("31B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31B_GARANTIA_PTU_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unlike the PGR1 concepts, this total goes to PGR2, and it is recomputed only when Capturado
    ''' is set.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Cap3 is not consulted. With neither Cap1 nor Cap2 set, the total is reset to
                ' zero.
                If mCONCEPTOS("32B").Capturado Then
                    If mCONCEPTOS("32B").Cap1 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                    ElseIf mCONCEPTOS("32B").Cap2 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2
                    Else
                        mCONCEPTOS("32B").Total = 0.0
                    End If
                End If

                ' Runs for the non-captured case too, so an uncaptured concept adds whatever Total
                ' it already carried.
                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS("32B").Exento = 0.0
                mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Calculo Prestaciones"
    ''' <summary>
    ''' For the non-captured path, concepts 01 and 02 must already be calculated, because their
    ''' totals form the base of the premium.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mMontoParaCalcularPrestacion As Double = 0.0
            Dim SalarioMinimoDefault As Double = gPARAMS02.SalarioMinimoDf
            With mCONCEPTOS("40")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    ' The base is the sum of concepts 01 and 02. With 3000 and 500 and a rate of
                    ' 0.1, Total is 350.
                    mMontoParaCalcularPrestacion = mCONCEPTOS("01").Total + mCONCEPTOS("02").Total
                    ' Only the first character of the trimmed type is checked. "C" selects the Cp
                    ' rate; anything else, including an empty type, selects Sp. A Nothing type
                    ' throws and ends in the message box.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then
                        .Total = mMontoParaCalcularPrestacion * gPARAMS02.PremioPuntualidadCp
                    Else
                        .Total = mMontoParaCalcularPrestacion * gPARAMS02.PremioPuntualidadSp
                    End If
                End If

                ' Neither the captured nor the computed premium is exempt, and no group
                ' accumulator is updated, unlike concepts 22 through 32B.
                .Exento = 0.0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors the punctuality premium using the attendance rates, with the same dependency on
    ''' concepts 01 and 02 being computed first.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mMontoParaCalcularPrestacion As Double = 0.0

            Dim SalarioMinimoDefault As Double = gPARAMS02.SalarioMinimoDf
            With mCONCEPTOS("41")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    mMontoParaCalcularPrestacion = mCONCEPTOS("01").Total + mCONCEPTOS("02").Total
                    ' Same first-character selection: "C" uses PremioAsistenciaCp, and every other
                    ' type uses PremioAsistenciaSp.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then
                        .Total = mMontoParaCalcularPrestacion * gPARAMS02.PremioAsistenciaCp
                    Else
                        .Total = mMontoParaCalcularPrestacion * gPARAMS02.PremioAsistenciaSp
                    End If
                End If

                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, only Cap1 counts. Otherwise the company contribution is computed from days
    ''' worked, limited by a figure derived from the minimum wage, and made fully exempt.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
            End With
            With mTRABAJADOR
            End With
            With mCONCEPTOS
                If mCONCEPTOS("42").Capturado = True Then
                    If mCONCEPTOS("42").Cap1 <> 0 Then
                        mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                    Else
                        ' A captured entry with Cap1 zero clears the total. On this path EX42,
                        ' EXEN, Exento and Gravado are not written.
                        mCONCEPTOS("42").Total = 0.0
                    End If

                Else
                    'Determinando el Exento
                    Dim mExentoPorDia As Double = (CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * 30.4166 * 10 * 0.13)
                    ' Halved after the product. With a minimum of 100 the figure is 100 × 30.4166
                    ' × 10 × 0.13 / 2, about 1977.08.
                    mExentoPorDia = mExentoPorDia / 2

                    Dim DiasQuincena As Integer = mPERIODO.Dias,
                        DiasLaborados As Integer

                    ' Days come from the DVIG and DVAC totals, which must be computed before this
                    ' method. Assigning to Integer rounds any fractional total.
                    DiasLaborados = (mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total)

                    'Calculo de la Aportacion Empresa
                    Dim mFondoAhorro As Double
                    Dim PorcentajeAportacionEmpresa As Double

                    ' The test here is on "S": "S" uses FondoAhorroSp, and every other type,
                    ' including empty, uses FondoAhorroCp, the reverse of the premium methods' "C"
                    ' test.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        PorcentajeAportacionEmpresa = gPARAMS02.FondoAhorroSp
                    Else
                        PorcentajeAportacionEmpresa = gPARAMS02.FondoAhorroCp
                    End If

                    ' Example: SueldoDiario 500, 15 days worked and a rate of 0.13 give 975, under
                    ' a limit of 1977.08.
                    mFondoAhorro = mTRABAJADOR.SueldoDiario * DiasLaborados * PorcentajeAportacionEmpresa

                    'Calculo de la Aportacion en razon de dias 
                    If mFondoAhorro <= mExentoPorDia Then
                        ' At or under the limit, the same product is kept.
                        mFondoAhorro = mTRABAJADOR.SueldoDiario * PorcentajeAportacionEmpresa * DiasLaborados
                    Else
                        ' Above the limit, the contribution becomes the limit prorated by days.
                        ' With a limit of 1977.08, a 15-day period and 15 days worked, a 2340
                        ' contribution drops to 1977.08. A period of zero days makes this
                        ' floating-point division yield an infinite or NaN value rather than
                        ' throw.
                        mFondoAhorro = mExentoPorDia / DiasQuincena * DiasLaborados
                    End If

                    ' The whole contribution is exempt: EX42 repeats it, EXEN accumulates it with
                    ' +=, and Gravado ends at zero. Nothing is added to the PGR groups.
                    .Item("42").Total = mFondoAhorro
                    .Item("EX42").Total = mFondoAhorro
                    .Item("EXEN").Total += .Item("EX42").Total

                    .Item("42").Exento = mFondoAhorro
                    .Item("42").Gravado = .Item("42").Total - .Item("42").Exento
                End If
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured amount is set. Exento and Gravado are both forced to zero whatever Total
    ''' holds, so this concept counts toward neither part.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                               mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("42A")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                End If
                .Exento = 0.0
                .Gravado = 0.0
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture rule as 42A. With Capturado off, Total keeps its prior value, while Exento and
    ''' Gravado are still zeroed.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                         ByVal mPERIODO As CLS_PERIODO, _
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                         mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("44")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                End If
                .Exento = 0.0
                .Gravado = 0.0
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets Total only when captured, and leaves Exento and Gravado as they were.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                       ByVal mPERIODO As CLS_PERIODO, _
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                       mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("44A")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                End If
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Captured amounts use the first non-zero Cap. Otherwise the total comes from concepts 54 and
    ''' 71 in the period collection, not from mANUALES.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                          ByVal mPERIODO As CLS_PERIODO, _
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                          mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("43")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    ' With concept 54 accumulated at 10000 and concept 71 at 3000, Total is 10000
                    ' − 1500 = 8500. Concept 71 must already be computed for this period.
                    .Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
                End If
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same formula from concepts 54 and 71 as concept 43, so both give the same
    ''' non-captured total. Exento and Gravado are not written.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("43A")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    .Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
                End If
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

#End Region
End Class
