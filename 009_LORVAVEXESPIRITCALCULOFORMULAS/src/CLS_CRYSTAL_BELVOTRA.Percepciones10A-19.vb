' Computes payroll perceptions 10A through 19 for one worker. Each public routine reads its
' concept's captured values (Capturado, Cap1, Cap2, Cap3) from the shared concepts collection,
' sets Total, and splits it into Exento and Gravado. Most taxed concepts also add their Total to
' the PGR1 accumulator, and some post their exempt part to EX10, EX17, EX18, EX19 or EXEN. Exempt
' limits are multiples of either the daily UMA or the minimum wage from gPARAMS02, chosen per
' concept. Order matters: 10C caps its exemption against the Exento already stored on 10, 17 and
' 18, and PGR1 is added to rather than set, so running a routine twice counts it twice. The two
' private helpers return the same double-pay exempt/taxed split as an array instead of writing
' into the collection.
Imports System.Windows.Forms
Imports Espirit_INVERT

Partial Public Class CLS_CRYSTAL_BELVOTRA
    Implements I_FORMULARIO
    ''' <summary>
    ''' Returns an array in which slot 0 is the double pay for Dias days, slot 1 the exempt part,
    ''' slot 2 the taxed part, and slot 3 the running exempt total after this amount. If Dias is
    ''' zero or negative, every slot stays 0. If an error occurs, the message is shown and the
    ''' function returns Nothing.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

        Try
            With mTRABAJADOR
                Dim Retorno(4) As Double
                Dim xDescansoExento As Double
                If Dias > 0 Then
                    ' The exempt limit is five daily bases per exempt unit. For example, a base of
                    ' 100 with nExentos 2 gives a limit of 1000.
                    xDescansoExento = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * nExentos
                    ' Double pay at the daily salary. For example, SueldoDiario 400 and Dias 1.5
                    ' give 1200.
                    Retorno(0) = (.SueldoDiario * 2) * Dias
                    'HASTA 15 SML  TODO GRAVADO HASTA UNA U.M.I OTRA PARTE EXENTA
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        ' A worker earning at most the minimum wage gets the whole amount exempt.
                        ' This test uses the minimum wage even when ExentoUMA is set, and the
                        ' taxed slot stays 0.
                        Retorno(1) = Retorno(0)
                        Retorno(3) = Retorno(0)
                    ElseIf Retorno(0) / 2 <= xDescansoExento Then
                        ' Otherwise half is exempt when that half fits under the limit. For
                        ' example, a total of 800 with a limit of 500 gives 400 exempt and 400
                        ' taxed.
                        Retorno(1) = Retorno(0) / 2
                        Retorno(2) = Retorno(0) / 2
                        Retorno(3) = Retorno(0) / 2
                    Else
                        ' When half exceeds the limit, only the limit is exempt. For example, a
                        ' total of 1200 with a limit of 500 gives 500 exempt and 700 taxed.
                        Retorno(1) = xDescansoExento
                        Retorno(2) = Retorno(0) - (xDescansoExento)
                        Retorno(3) = xDescansoExento
                    End If
                    ' This cumulative check can override any branch above. With a limit of 500,
                    ' AcumEx 200 and 400 exempt here, the sum of 600 exceeds 500. Exempt then
                    ' becomes 300, taxed becomes the total minus 300, and the running total is
                    ' pinned at 500. Once AcumEx alone reaches the limit, exempt is floored at 0.
                    If AcumEx + Retorno(3) > xDescansoExento Then
                        'Se sobrepasa el limite exento 
                        Retorno(1) = xDescansoExento - AcumEx   'Entonces Asignamos a EX lo que falta para el limite 
                        'Revisamos si entonces no excede a cero
                        If Retorno(1) < 0 Then Retorno(1) = 0
                        Retorno(2) = Retorno(0) - Retorno(1)
                        Retorno(3) = xDescansoExento
                    Else
                        Retorno(3) = AcumEx + Retorno(3) 'Vamos acumulando en EX.
                    End If

                End If
                SUB_DESCANSO_ = Retorno
            End With
        Catch ex As Exception
            ' The user sees the error, and the function returns Nothing instead of an array.
            System.Windows.Forms.MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
            Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Computes the same split as SUB_DESCANSO_. The difference is that the nExentos argument is
    ''' replaced by Dias rounded up to a whole day before the limit is built.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

        Try
            With mTRABAJADOR
                Dim Retorno(4) As Double
                Dim xDescansoExento As Double
                Dim uma_diario As Double
                If Dias > 0 Then
                    uma_diario = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Rounds Dias up: 2.5 becomes 3 and 2 stays 2, so a partial day earns a full
                    ' day's exempt limit.
                    nExentos = IIf(Dias - Convert.ToDouble(Decimal.Truncate(Dias)) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                    ' For example, a daily base of 100 and three exempt days give a limit of 1500.
                    xDescansoExento = uma_diario * 5 * nExentos
                    Retorno(0) = (.SueldoDiario * 2) * Dias
                    'HASTA 15 SML  TODO GRAVADO HASTA UNA U.M.I OTRA PARTE EXENTA
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        ' As in SUB_DESCANSO_, the all-exempt case compares the salary with the
                        ' minimum wage regardless of ExentoUMA.
                        Retorno(1) = Retorno(0)
                        Retorno(3) = Retorno(0)
                    ElseIf Retorno(0) / 2 <= xDescansoExento Then
                        Retorno(1) = Retorno(0) / 2
                        Retorno(2) = Retorno(0) / 2
                        Retorno(3) = Retorno(0) / 2
                    Else
                        Retorno(1) = xDescansoExento
                        Retorno(2) = Retorno(0) - (xDescansoExento)
                        Retorno(3) = xDescansoExento
                    End If
                    ' Caps against AcumEx exactly as SUB_DESCANSO_ does, and returns the new
                    ' running exempt total in slot 3.
                    If AcumEx + Retorno(3) > xDescansoExento Then
                        'Se sobrepasa el limite exento 
                        Retorno(1) = xDescansoExento - AcumEx   'Entonces Asignamos a EX lo que falta para el limite 
                        'Revisamos si entonces no excede a cero
                        If Retorno(1) < 0 Then Retorno(1) = 0
                        Retorno(2) = Retorno(0) - Retorno(1)
                        Retorno(3) = xDescansoExento
                    Else
                        Retorno(3) = AcumEx + Retorno(3) 'Vamos acumulando en EX.
                    End If
                End If
                SUB_FESTIVO_ = Retorno
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Concept 10A takes a captured Cap1 as Total and otherwise keeps the Total already on the
    ''' item. The whole amount is taxed and added to PGR1.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS

                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If
                ' PGR1 accumulates, so running this routine twice in one calculation adds 10A
                ' twice.
                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Concept 10C runs only when captured. It pays Cap1 at twice one seventh of the daily salary;
    ''' for example, Cap1 3 and SueldoDiario 700 give 3 × 100 × 2 = 600. Being Overridable, a
    ''' derived class can replace this rule.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("10C").Capturado Then
                    .Item("10C").Total = .Item("10C").Cap1 * (mTRABAJADOR.SueldoDiario / 7) * 2
                    ' Resetting both parts means a zero Total leaves them at 0 and adds nothing to
                    ' EX10 or EXEN.
                    .Item("10C").Exento = 0
                    .Item("10C").Gravado = 0
                    Dim uma As Double = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The limit is five times the chosen daily base, for example 500 for a base of
                    ' 100.
                    Dim dblExento As Double = uma * 5
                    If .Item("10C").Total <> 0 Then

                        ' Unlike the other routines, this all-exempt test compares the salary with
                        ' the chosen base (UMA or minimum wage). It also skips the shared cap
                        ' below.
                        If mTRABAJADOR.SueldoDiario <= uma Then
                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0
                        Else
                            ' Half of the total is exempt up to the limit. For example, a Total of
                            ' 1400 with a limit of 500 gives 500 exempt and 900 taxed.
                            If .Item("10C").Total / 2 <= dblExento Then
                                .Item("10C").Exento = .Item("10C").Total / 2
                                .Item("10C").Gravado = .Item("10C").Total / 2
                            Else
                                .Item("10C").Exento = dblExento
                                .Item("10C").Gravado = .Item("10C").Total - dblExento
                            End If
                            'Ahora Validamos contra el 10
                            Dim ExIYV As Double = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                            ' Concepts 10, 17 and 18 share this same limit, so their Exento values
                            ' must already be computed. With a limit of 500 and 300 already exempt
                            ' there, 10C's 500 exempt drops to 200 and taxed rises to 1200. If
                            ' they already use the whole limit, 10C's exempt becomes 0.
                            If ExIYV + .Item("10C").Exento > dblExento Then
                                .Item("10C").Exento = dblExento - ExIYV
                                If .Item("10C").Exento < 0 Then .Item("10C").Exento = 0
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                            End If
                        End If

                        ' The exemption goes to both EX10 and EXEN. The 10C Total is not added to
                        ' PGR1 in this routine.
                        .Item("EX10").Total += .Item("10C").Exento
                        .Item("EXEN").Total += .Item("10C").Exento
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Concept 12 follows the 10A pattern: a captured Cap1 or the existing Total, fully taxed and
    ''' added to PGR1.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If .Item("12").Capturado Then
                    .Item("12").Total = .Item("12").Cap1
                End If
                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Concept 13 applies only to company keys 001 through 005. For any other company, Total is set
    ''' to 0 while Exento and Gravado keep their prior values. A captured non-zero Cap1 is paid as
    ''' is. A captured Cap3 of 1, or no capture at all, triggers the calculation, and any other
    ''' captured case pays 0.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim dblUMA As Double
        Dim dblProporcional As Double
        Dim dblFaltasCobrar As Double
        Dim dblCalCD As Double = 0
        Dim dblCalDF As Double = 0

        Dim bCalculoManual As Boolean = False

        Try
            With mTRABAJADOR
                dblUMA = IIf(mCONCEPTOS("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim nPeriodoDias As Integer = mPERIODO.Dias
                Dim dclMontoCalculado As Double = 0

                ' Total starts at 0, so every early exit below leaves the concept unpaid.
                mCONCEPTOS("13").Total = dclMontoCalculado
                If .ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Or .ClaveCompania.Trim = "003" Or .ClaveCompania.Trim = "004" Or .ClaveCompania.Trim = "005" Then
                    If mCONCEPTOS("13").Capturado Then
                        If mCONCEPTOS("13").Cap1 <> 0 Then
                            mCONCEPTOS("13").Total = mCONCEPTOS("13").Cap1
                            dclMontoCalculado = mCONCEPTOS("13").Total

                        ElseIf mCONCEPTOS("13").Cap3 = 1 Then
                            'CALCULO EL VALOR DE FONDO                               
                            bCalculoManual = True
                        Else
                            'Si es capturado, se editado el valor y es cero
                            dclMontoCalculado = 0
                            mCONCEPTOS("13").Total = dclMontoCalculado
                        End If
                    Else
                        bCalculoManual = True
                    End If

                    If bCalculoManual Then
                        'PROCEDO A CALCULAR EL VALOR 
                        'Primero para el calculo del concepto 13, busco en la colleccion de los datos extras
                        Dim drDatosExtra() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & .Clave.Trim.Replace("'", "''") & "'")

                        Dim Es_Ejecutivo As Boolean = False
                        If drDatosExtra.Length > 0 Then

                            ' A null COMP_EJECUTIVA, or no row at all, counts as not executive,
                            ' which leaves Total and Gravado at 0.
                            Es_Ejecutivo = IIf(Not IsDBNull(drDatosExtra(0)("COMP_EJECUTIVA")), drDatosExtra(0)("COMP_EJECUTIVA"), False)

                        End If

                        If Es_Ejecutivo Then

                            ' These department and position exclusions are a plain substring
                            ' search in the parameter lists, without the comma wrapping used in
                            ' p_19. A match exits before Exento and Gravado are set.
                            If InStr(gPARAMS02.NoPagaFondoDepto, .ClaveDepartamento.Trim) Then Exit Function
                            If InStr(gPARAMS02.NoPagaFondoPuesto, .ClavePuesto.Trim) Then Exit Function
                            dblFaltasCobrar = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("SEPD").Total
                            dblCalCD = mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total
                            dblCalDF = mCONCEPTOS("DAUS").Total

                            ' The days to charge are DVIG + DVAC + DIASC + DPEND − DAUS + DIASO,
                            ' floored at 0 on the next lines.
                            dblFaltasCobrar = mCONCEPTOS("DVIG").Total + dblCalCD - dblCalDF
                            dblFaltasCobrar = dblFaltasCobrar + mCONCEPTOS("DIASO").Total
                            If dblFaltasCobrar <= 0 Then dblFaltasCobrar = 0
                            ' These three steps reduce to 1.3 daily bases per day: (base × 10 × 30
                            ' × 0.13) / 30 × days.
                            dblProporcional = (dblUMA * 10) * 30 * 0.13
                            dblProporcional = dblProporcional / 30
                            dblProporcional = dblProporcional * dblFaltasCobrar
                            ' Pay is 0.13 of the daily salary per day, held to the cap. For
                            ' example, a base of 100, salary 1500 and 10 days give 1950 against a
                            ' cap of 1300, so 1300 is paid.
                            dclMontoCalculado = (.SueldoDiario * 0.13) * dblFaltasCobrar
                            If dclMontoCalculado > dblProporcional Then dclMontoCalculado = dblProporcional
                            ' The calculated amount is kept in Cap2 as well as in Total.
                            mCONCEPTOS("13").Cap2 = dclMontoCalculado
                            mCONCEPTOS("13").Total = dclMontoCalculado
                        End If
                    End If
                    ' Concept 13 is entirely taxed, and this routine does not add it to PGR1.
                    mCONCEPTOS("13").Exento = 0
                    mCONCEPTOS("13").Gravado = dclMontoCalculado
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Concept 13A takes a captured Cap1 or the existing Total, fully taxed and added to PGR1.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If .Item("13A").Capturado Then
                    .Item("13A").Total = .Item("13A").Cap1
                End If
                .Item("PGR1").Total += .Item("13A").Total
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Concept 14 takes Cap1 whenever it is non-zero, whether or not the item is marked captured. A
    ''' zero Cap1 keeps the existing Total.
    ''' </summary>
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If .Item("14").Cap1 <> 0 Then
                    .Item("14").Total = .Item("14").Cap1
                End If
                .Item("PGR1").Total += .Item("14").Total
                .Item("14").Exento = 0
                .Item("14").Gravado = .Item("14").Total - .Item("14").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Concept 15 pays Cap1 days at double the daily salary plus the flat Cap2. Both branches
    ''' amount to Cap1 × SueldoDiario × 2, since a zero Cap1 gives 0 either way. For example, Cap1
    ''' 2, salary 300 and Cap2 50 give 1250, all taxed and added to PGR1.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                .Item("15").Total += .Item("15").Cap2
                .Item("PGR1").Total += .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Concept 16, when captured, is Cap1 days at the daily salary, or the flat Cap2 when Cap1 is
    ''' 0. When not captured, the existing Total stays. The whole amount is exempt and is not added
    ''' to PGR1.
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("16").Capturado Then
                    If .Item("16").Cap1 <> 0 Then
                        .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario   'Se toma captura al punto 1 - Dias
                    Else
                        .Item("16").Total = .Item("16").Cap2    'Si el Dia esta obligado, se toma de CAP2
                    End If
                End If
                .Item("16").Exento = .Item("16").Total
                .Item("16").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Concepts 16A, 16B and 17B share one pattern: a captured Cap1 replaces Total, Cap2 is always
    ''' added on top, and the result is fully taxed and added to PGR1.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If .Item("16A").Capturado Then
                    .Item("16A").Total = .Item("16A").Cap1
                End If
                ' Cap2 is added even when not captured, so it stacks on whatever Total was already
                ' on the item.
                .Item("16A").Total += .Item("16A").Cap2
                .Item("PGR1").Total += .Item("16A").Total
                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as 16A, applied to concept 16B.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If .Item("16B").Capturado Then
                    .Item("16B").Total = .Item("16B").Cap1
                End If
                .Item("16B").Total += .Item("16B").Cap2
                .Item("PGR1").Total += .Item("16B").Total
                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as 16A, applied to concept 17B.
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If .Item("17B").Capturado Then
                    .Item("17B").Total = .Item("17B").Cap1
                End If
                .Item("17B").Total += .Item("17B").Cap2
                .Item("PGR1").Total += .Item("17B").Total
                .Item("17B").Exento = 0
                .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Concept 17 pays Cap1 days at double salary plus the flat Cap2, whether or not captured. Half
    ''' the total is exempt, capped at five daily bases when Cap1 is under 2 and at ten bases
    ''' otherwise.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim uma As Double = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2
                .Item("PGR1").Total += .Item("17").Total
                .Item("17").Exento = 0

                ' For example, with a base of 100 and salary 400, Cap1 1 gives 800, and half (400)
                ' is under 500, so 400 is exempt. Cap1 3 gives 2400, and half (1200) is over 1000,
                ' so 1000 is exempt and 1400 taxed.
                If .Item("17").Cap1 < 2 Then
                    If .Item("17").Total / 2 > uma * 5 Then
                        .Item("17").Exento = uma * 5
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
                    End If
                Else
                    If .Item("17").Total / 2 > uma * 10 Then
                        .Item("17").Exento = uma * 10
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
                    End If
                End If

                ' EX17 is overwritten, not accumulated. The 10C routine reads concept 17's Exento
                ' for its shared cap, so this must run first.
                .Item("EX17").Total = .Item("17").Exento
                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Concept 18 follows exactly the rules of concept 17 on its own items and writes EX18. Its
    ''' Exento also feeds the 10C cap.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim uma As Double = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("18").Cap2
                .Item("PGR1").Total += .Item("18").Total
                .Item("18").Exento = 0

                If .Item("18").Cap1 < 2 Then
                    If .Item("18").Total / 2 > uma * 5 Then
                        .Item("18").Exento = uma * 5
                    Else
                        .Item("18").Exento = .Item("18").Total / 2
                    End If
                Else
                    If .Item("18").Total / 2 > uma * 10 Then
                        .Item("18").Exento = uma * 10
                    Else
                        .Item("18").Exento = .Item("18").Total / 2
                    End If
                End If

                .Item("EX18").Total = .Item("18").Exento
                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Concept 19 gives Cap2 days precedence and skips every exclusion for them. Otherwise Cap1
    ''' days are paid only if the worker passes the type, department, position and Sunday-rest
    ''' checks. Each day pays SueldoDiario × PrimaDominical, with up to one daily base per day
    ''' exempt.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' With nothing captured or entered, the routine leaves every value of the concept
                ' untouched.
                If mCONCEPTOS("19").Cap1 = 0 And mCONCEPTOS("19").Cap2 = 0 And Not mCONCEPTOS("19").Capturado Then
                    Exit Function
                End If

                Dim monto_uma_sml As Double
                If .Item("19").Cap2 <> 0 Then

                    .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                    monto_uma_sml = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Up to one daily base per Cap2 day is exempt, and EX19 receives the same
                    ' exempt amount.
                    If .Item("19").Total > monto_uma_sml * .Item("19").Cap2 Then
                        .Item("EX19").Total = monto_uma_sml * .Item("19").Cap2
                        .Item("19").Exento = monto_uma_sml * .Item("19").Cap2
                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                    Else
                        .Item("EX19").Total = .Item("19").Total
                        .Item("19").Exento = .Item("19").Total
                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                    End If

                ElseIf .Item("19").Cap1 <> 0 Then

                    ' Each exclusion list is searched for the key wrapped in commas, so an entry
                    ' matches only when the list has commas on both sides of it. An excluded
                    ' worker has Capturado cleared, and the routine exits with Total unchanged.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then
                        .Item("19").Capturado = False
                        Exit Function
                    End If

                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then
                        .Item("19").Capturado = False
                        Exit Function
                    End If

                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                        .Item("19").Capturado = False
                        Exit Function
                    End If

                    ' A worker whose first or second rest day is Sunday gets no premium for Cap1
                    ' days.
                    If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                        .Item("19").Capturado = False
                        Exit Function
                    End If


                    .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                    monto_uma_sml = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' For example, salary 600, a factor of 0.25 and 2 days give 300 against an
                    ' exempt ceiling of 200 for a base of 100. That leaves 200 exempt and 100
                    ' taxed.
                    If .Item("19").Total > monto_uma_sml * .Item("19").Cap1 Then
                        .Item("EX19").Total = monto_uma_sml * .Item("19").Cap1
                        .Item("19").Exento = monto_uma_sml * .Item("19").Cap1
                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                    Else
                        .Item("EX19").Total = .Item("19").Total
                        .Item("19").Exento = .Item("19").Total
                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
            Exit Function
        End Try
    End Function
End Class
