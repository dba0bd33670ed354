' Computes payroll perception concepts for one worker by reading each concept's captured values
' from mCONCEPTOS and writing back its Total, Exento and Gravado. Most functions take the first
' non-zero of Cap1, Cap2 and Cap3. Some instead derive the Total from the worker's salary, dates
' and absences and from gPARAMS02 rates. Several add to the shared PGR1, PGR2, PGR3 or EXEN
' accumulators, so each should run once per calculation. Functions that read concepts 01, 02,
' DVIG, DVAC, 54 or 71 need those filled first.
Imports System.Data.OleDb
Imports System.Data.SqlClient

Partial Public Class CLS_RALMEDOR
    Implements I_FORMULARIO

#Region "PERCEPCIONES"


#Region "INFONAVIT y RIESGO"

    'CONCEPTO 24A INFONAVIT Y RIESGO_ LIDER
#Region "24A INFONAVIT Y RIEGO_ LIDER"
    ''' <summary>
    ''' Takes the first non-zero of Cap1, Cap2 and Cap3 as the Total; when all three are zero the
    ''' Total keeps whatever it already held. The whole Total is added to PGR1 and counted as
    ''' taxable, so with Cap1 0 and Cap2 250 the Total is 250, PGR1 grows by 250 and Gravado is 250.
    ''' Because PGR1 is incremented, a second call in the same calculation counts the concept twice.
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
                .Item("24A").Exento = 0
                .Item("24A").Gravado = .Item("24A").Total - .Item("24A").Exento

            End With
        Catch ex As Exception
            ' A failure is only shown to the user and swallowed; any change made before it, such
            ' as the PGR1 increment, stays in place.
            MessageBox.Show("p_24A_LIDER_DE_CALIDAD_() : " & ex.Message)
        End Try
    End Function

#End Region

    'CONCEPTO 27 AYUDA DE RENTAS
#Region "27 AYUDA DE RENTAS"
    ''' <summary>
    ''' Applies the same first-non-zero capture rule and PGR1 accumulation as concept 24A to concept
    ''' 27; the worker and period are accepted but not read.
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
                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
    End Function

#End Region

    'CONCEPTO 29 OTRAS PERCEPCIONES
#Region "29 OTRAS PERCEPCIONES"
    ''' <summary>
    ''' Applies the same first-non-zero capture rule and PGR1 accumulation as concept 24A to concept
    ''' 29.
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
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

#End Region

    'AGUINALDO EN PRINCIPIO ENTRA EN CONTINUIDAD
#Region "30 AGUINALDO "
    ''' <summary>
    ''' When captured, Cap1 is a day count multiplied by the worker's SueldoDiario, Cap2 is a ready
    ''' amount, and both zero yield 0. When not captured, Cap1 is still used as days times
    ''' SueldoDiario. The function is Overridable, so a derived class can replace it.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("30").Capturado = True Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario

                End If

                ' The exempt cap is 30 times the GetSalarioMinimo_ value, reduced by what EX30 has
                ' already exempted this year in mANUALES and floored at zero, so the yearly
                ' exemption is shared across payments. With 100 from GetSalarioMinimo_, 1000
                ' accumulated and a Total of 2500, the cap is 2000: EX30 and Exento get 2000, and
                ' PGR2 and Gravado grow by 500.
                Dim lEXENTO As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                lEXENTO = lEXENTO - mANUALES.Item("EX30").AcumuladoAnual

                lEXENTO = IIf(lEXENTO < 0, 0, lEXENTO)
                If .Item("30").Total > lEXENTO Then
                    .Item("EX30").Total = lEXENTO
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = lEXENTO
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    ' A Total at or under the cap is exempt in full, so EX30 equals the Total and
                    ' PGR2 grows by zero.
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Handles concept 30 at termination. A captured Cap1 is used directly as an amount, not as
    ''' days. An uncaptured concept is prorated from the days between the year start and FechaBaja.
    ''' The same EX30 cap and PGR2 split as in p_30_AGUINALDO_ follow.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Inside this inner With only mTRABAJADOR members bind to a leading dot, which is
                ' why the concept collection is written out in full until End With.
                With mTRABAJADOR
                    If mCONCEPTOS.Item("30").Capturado = True Then
                        If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                            mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1
                        ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                            mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                        Else
                            mCONCEPTOS.Item("30").Total = 0
                        End If
                    Else
                        ' The year start is 1 January of the year of the termination date. It
                        ' is moved to the hire date when hiring was later that
                        ' year.
                        Dim lIniciaEjer As Date = "01/01/" & .FechaBaja.Year.ToString
                        ' The year-start string has day and month both 01, so its conversion to
                        ' Date gives the same result whichever order the culture reads.
                        If .FechaIngreso >= lIniciaEjer Then lIniciaEjer = .FechaIngreso

                        Dim dtAUSEN As DataTable = .GetAusentismos
                        Dim lDiasInpagados As Integer = 0
                        If Not dtAUSEN Is Nothing Then
                            ' Counts one row per absence dated from the year start to FechaBaja,
                            ' both ends included, whose type is F, P, X or S. Date literals
                            ' between # in a DataTable.Select filter are read month first, hence
                            ' the MM/dd/yyyy format. A missing absence table leaves the count at
                            ' zero.
                            Dim lFiltro As String = "(fecha_ausentismo>=#" & Format(lIniciaEjer, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                            lDiasInpagados = dtAUSEN.Select(lFiltro).Length
                        End If
                        ' DateDiff counts day boundaries, so 1 January to 15 March gives 73, one
                        ' short of the inclusive span that the later increment restores.
                        Dim lDiasTrabajados As Integer = DateDiff(DateInterval.Day, lIniciaEjer, .FechaBaja)
                        'Obtiene el total de dias del los del ejercicio
                        'Resta los dias ausentados que no se pagaron
                        lDiasTrabajados = lDiasTrabajados - lDiasInpagados

                        'Siempre se suma uno por que tomo en cuenta el dia de ingreso
                        If .FechaBaja >= lIniciaEjer Then
                            lDiasTrabajados = lDiasTrabajados + 1
                        Else
                            ' A termination date before the year start yields no days at all,
                            ' rather than a negative count.
                            lDiasTrabajados = 0
                        End If

                        ' The daily accrual rate is PrestacionAguinaldo spread over 365 days. With
                        ' PrestacionAguinaldo 15, 71 days (73 minus 3 unpaid absences plus 1) and
                        ' SueldoDiario 200, Cap1 becomes 15 × 71 / 365 ≈ 2.918 days and the Total
                        ' ≈ 583.56.
                        Dim lCOEFICIENTE As Double = mTRABAJADOR.PrestacionAguinaldo / 365
                        Dim lDIAS As Integer = lDiasTrabajados


                        Dim lCANTIDAD As Double = lCOEFICIENTE * lDIAS * mTRABAJADOR.SueldoDiario


                        ' Cap1 is overwritten with the accrued days, which is the same days
                        ' meaning that p_30_AGUINALDO_ multiplies by SueldoDiario.
                        mCONCEPTOS.Item("30").Cap1 = (lCOEFICIENTE * lDIAS)
                        mCONCEPTOS.Item("30").Total = lCANTIDAD


                    End If
                End With
                ' After the inner With ends, a leading dot again means mCONCEPTOS. The exempt cap
                ' and PGR2 split repeat those of p_30_AGUINALDO_, including the reduction by the
                ' yearly EX30 accumulation.
                Dim lEXENTO As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30

                lEXENTO = lEXENTO - mANUALES.Item("EX30").AcumuladoAnual

                lEXENTO = IIf(lEXENTO < 0, 0, lEXENTO)
                If .Item("30").Total > lEXENTO Then
                    .Item("EX30").Total = lEXENTO
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = lEXENTO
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

    'PARTICIPACION DE LOS TRABAJADORES EN LAS UTILIDADES ( PTU )
#Region "31  PTU PAGO"
    ''' <summary>
    ''' Captured values set the Total by the first non-zero of Cap1, Cap2 and Cap3, or 0, while an
    ''' uncaptured concept 31 keeps the Total already stored. Only the innermost With binds, so
    ''' every .Item here refers to mCONCEPTOS.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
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

                        ' The exempt cap is 15 times the GetSalarioMinimo_ value and, unlike
                        ' concept 30, is not reduced by any yearly accumulation. With 100 from
                        ' GetSalarioMinimo_ and a Total of 2000, EX31 and Exento are 1500, and
                        ' PGR3 and Gravado grow by 500.
                        Dim lEXENTO As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                        If .Item("31").Total() > lEXENTO Then
                            .Item("EX31").Total = lEXENTO
                            .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total
                            .Item("31").Exento = lEXENTO
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        Else
                            ' A Total at or below the cap is exempt in full and adds nothing to
                            ' PGR3.
                            .Item("EX31").Total = .Item("31").Total()
                            .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total
                            .Item("31").Exento = .Item("31").Total
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        End If
                    End With
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

#End Region

    'COMPENSACION PARTICIPACION DE LOS TRABAJADORES EN LAS UTILIDADES ( PTU )
#Region "31A  COMPENSACION PTU "
    ''' <summary>
    ''' Applies the same first-non-zero capture rule and PGR1 accumulation as concept 24A to concept
    ''' 31A, with nothing exempt.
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
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region "31B GARANTIA PTU"

    ''' <summary>
    ''' Applies the same first-non-zero capture rule and PGR1 accumulation as concept 24A to concept
    ''' 31B, with nothing exempt.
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
                .Item("31B").Exento = 0
                .Item("31B").Gravado = .Item("31B").Total - .Item("31B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_31B_GARANTIA_PTU_() : " & ex.Message)
        End Try
    End Function

#End Region

    'CONCEPTO 32B GRATIFICACION RETIRO FIN DE ANO
#Region "32B GRATIFICACION RETIRO FIN ANO"
    ''' <summary>
    ''' Only a captured concept 32B gets a Total, taken from Cap1 even when it is zero; an
    ''' uncaptured one keeps its Total. Exento, Gravado and the PGR accumulators are not touched
    ''' here.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("32B").Capturado = True Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

#End Region

    'CONCEPTO 40 PREMIO DE PUNTUALIDAD
#Region "40 PREMIO DE PUNTUALIDAD"
    ''' <summary>
    ''' Captured values set the Total by the first non-zero of Cap1, Cap2 and Cap3, or 0. Otherwise
    ''' the Total is a rate times the sum of the Totals of concepts 01 and 02, so those must be
    ''' computed first. A worker type whose trimmed value starts with C takes PremioPuntualidadCp;
    ''' any other, including an empty one, takes PremioPuntualidadSp. With 01 at 3000, 02 at 0 and a
    ''' rate of 0.1, the Total is 300.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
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
                    Dim sueldo As Double = mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("02").Total
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" Then
                        .Total = sueldo * gPARAMS02.PremioPuntualidadCp
                    Else
                        .Total = sueldo * gPARAMS02.PremioPuntualidadSp
                    End If
                End If

                ' Nothing is exempt. Unlike concept 24A, the taxable amount is not added to PGR1
                ' here.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

#End Region

    'CONCEPTO 41 PREMIO POR ASISTENCIA
#Region "41 PREMIO POR ASISTENCIA"
    ''' <summary>
    ''' Follows the same structure as the punctuality premium, but for concept 41 with the
    ''' PremioAsistenciaCp and PremioAsistenciaSp rates. It likewise depends on concepts 01 and 02
    ''' being filled first and adds nothing to any PGR accumulator.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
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
                    Dim sueldo As Double = mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("02").Total
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" Then
                        .Total = sueldo * gPARAMS02.PremioAsistenciaCp
                    Else
                        .Total = sueldo * gPARAMS02.PremioAsistenciaSp
                    End If
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

#End Region

#Region "42 FONDO DE AHORRO"
    ''' <summary>
    ''' A captured concept 42 takes Cap1 as its Total, or 0, and leaves Exento, Gravado, EX42 and
    ''' EXEN untouched. Otherwise the contribution is SueldoDiario times a rate, limited by a cap,
    ''' and the result is recorded as fully exempt.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("42").Capturado = True Then
                            If .Item("42").Cap1 <> 0 Then
                                .Item("42").Total = .Item("42").Cap1
                            Else
                                .Item("42").Total = 0
                            End If
                        Else 'Si el concepto no fue capturado

                            'Por aca se va a omitir la condicion del tipo de trabajador porque se solicito que no sean acumuables

                            Dim TopeFondoAhorro As Double
                            ' The cap is the GetSalarioMinimo_ value × 30.4166 × 10 × 0.13, then
                            ' halved. With 100 it is 3954.158 before halving and 1977.079 after.
                            TopeFondoAhorro = (CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * 30.4166 * 10 * 0.13) 'TOPE FONDO X 30 PERIODO
                            TopeFondoAhorro = (TopeFondoAhorro / 2)


                            Dim DiasPeriodo As Integer = mPERIODO.Dias
                            ' Sums the Totals of DVIG, DVAC and 02, so those concepts must be
                            ' computed first. Storing the sum in an Integer rounds any fraction to
                            ' the nearest whole number, with halves going to the even one.
                            Dim DiasTrabajados As Integer = .Item("DVIG").Total + .Item("DVAC").Total + .Item("02").Total


                            Dim lPORCENTAJE_FONDO_AHORRO As Double
                            ' The rate is chosen by a leading S, the reverse of the test in
                            ' concepts 40 and 41, so a type starting with any other letter gets
                            ' FondoAhorroCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "S" Then
                                lPORCENTAJE_FONDO_AHORRO = gPARAMS02.FondoAhorroSp
                            Else
                                lPORCENTAJE_FONDO_AHORRO = gPARAMS02.FondoAhorroCp
                            End If


                            Dim Cantidad As Double
                            Cantidad = mTRABAJADOR.SueldoDiario * DiasPeriodo * lPORCENTAJE_FONDO_AHORRO

                            ' The cap test uses the full period, but the amount paid uses the days
                            ' worked. With SueldoDiario 500, 15 period days, 14 days worked, rate
                            ' 0.13 and the cap above, 975 fits, so the amount is 500 × 0.13 × 14 =
                            ' 910. With SueldoDiario 1500, the 2925 exceeds the cap, which is
                            ' prorated to 1977.079 / 15 × 14 ≈ 1845.27.
                            If Cantidad <= TopeFondoAhorro Then
                                Cantidad = (mTRABAJADOR.SueldoDiario * lPORCENTAJE_FONDO_AHORRO) * DiasTrabajados
                            Else
                                Cantidad = ((TopeFondoAhorro / DiasPeriodo) * DiasTrabajados)

                            End If

                            ' The whole amount goes to both 42 and EX42, and EX42 is added into
                            ' the shared EXEN accumulator. On this path Exento equals the Total,
                            ' so Gravado always ends at zero.
                            .Item("42").Total = Cantidad
                            .Item("EX42").Total = Cantidad
                            .Item("EXEN").Total += .Item("EX42").Total

                            'MUY IMPORTANTE SI EL EXENTO PODRIA SER MAYOR A LO SUELDO DIARIO LA DIFERENCIA TIENE QUE PASARSE A CAPITAL GRAVABLE
                            'ESTO ES POR LOS DIAS QUE NO SE LABORAN

                            .Item("42").Exento = Cantidad
                            .Item("42").Gravado = .Item("42").Total - .Item("42").Exento
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
#End Region

    '42A INTERESES DE FONDO DE AHORRO
#Region "42A INTERESES DE FONDO DE AHORRO"
    ''' <summary>
    ''' Captured values set the Total by the first non-zero of Cap1, Cap2 and Cap3, or 0; an
    ''' uncaptured concept keeps its Total. Exento and Gravado are both zeroed whatever the Total
    ''' is, so the amount is counted as neither exempt nor taxable here.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("42A")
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

#End Region

    'CONCEPTO 44 DEVOLUCION DEL FONDO DE AHORRO DEL TRABAJADOR ( LIQUIDACION DEL TRABAJADOR )
#Region "44 DEVOLUCION DEL FONDO DE AHORRO DEL TRABAJADOR. LIQUIDACION"
    ''' <summary>
    ''' Applies the same capture rule as concept 42A to concept 44, also setting Exento and Gravado
    ''' to 0.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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

                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

#End Region

    'CONCEPTO 44A DEVOLUCION DEL FONDO DE AHORRO DE EMPRESA ( LIQUIDACION DE LA EMPRESA )
#Region "44A DEVOLUCION DEL FONDO DE AHORRO DE EMPRESA"
    ''' <summary>
    ''' Applies the capture rule to concept 44A only; Exento and Gravado keep whatever values they
    ''' already had.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("44A")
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
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

#End Region

    'CONCEPTO 43 LIQUIDACION DEL FONDO DE AHORRO DEL TRABAJADOR
#Region "43 LIQUIDACION DEL FONDO DE AHORRO DEL TRABAJADOR. LIQUIDACION"
    ''' <summary>
    ''' Captured values set the Total as in the other concepts. Otherwise the Total is the yearly
    ''' accumulation of concept 54 minus half the current Total of concept 71, so both must be
    ''' filled first: 10000 accumulated and 3000 in 71 give 8500. Exento and Gravado are not set
    ''' here.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("43")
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
                    'AL TOTAL DE FONDO AHORRO DEL TRABAJADOR
                    'HAY QUE QUITARLE EL SALDO DE FONDO AHORRO ACREDITADO ASI QUE EMPEZAMOS
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

#End Region


#Region "43A LIQUIDACION DEL FONDO DE AHORRO DE EMPRESA"
    ''' <summary>
    ''' Uses the same capture rule and the same formula (concept 54's yearly accumulation minus half
    ''' of concept 71) as concept 43, writing the result to 43A instead.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("43A")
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
                    'AL TOTAL DE FONDO AHORRO DEL TRABAJADOR
                    'HAY QUE QUITARLE EL SALDO DE FONDO AHORRO ACREDITADO ASI QUE EMPEZAMOS
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

#End Region

#End Region

#End Region




End Class
