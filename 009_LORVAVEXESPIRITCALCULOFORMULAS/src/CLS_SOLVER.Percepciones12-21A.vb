' Computes payroll perception concepts 12 through 21A as one part of the partial class CLS_SOLVER.
' Each public method reads the captured inputs of one concept (Cap1, Cap2, Cap3, Capturado) from
' the shared concept collection. It sets that concept's Total, Exento and Gravado, and adds the
' taxed share to the "PGR1" accumulator and any exempt share to "EXEN" or a concept such as
' "EX19"/"EX21". Methods that read other concepts depend on call order: p_20 and p_20A must run
' before p_21, and p_20A's default reads "DVAC".Total. The two private helpers split double-pay
' days into exempt and taxed parts. Errors are shown in a message box and swallowed, so the run
' continues.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_TABLAS

Partial Public Class CLS_SOLVER
    Implements I_FORMULARIO

    ''' <summary>
    ''' Returns an array where (0) is double pay for the days, (1) the exempt share and (2) the
    ''' taxed share. Example: SueldoDiario 300, minimum 200, Dias 4 and nExentos 1 give (0)=2400 and
    ''' a half of 1200. That is over the cap of 1000, so (1)=1000 and (2)=1400.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        Dim vFunction(3) As Double
        Try
            Dim Trabajador = mTRABAJADOR
            Dim Periodo = mPERIODO
            If Dias > 0 Then
                Dim SMG As Double = GetSalarioMinimo_(Trabajador, Periodo)
                ' The exempt cap is five minimum-wage units for each exempt day counted in
                ' nExentos.
                Dim aSubsidio As Double = SMG * 5 * nExentos
                vFunction(0) = (Trabajador.SueldoDiario * 2) * Dias
                ' A worker earning at or below the minimum gets the whole amount as exempt, and
                ' (2) stays 0.
                If Trabajador.SueldoDiario <= SMG Then
                    vFunction(1) = vFunction(0)
                Else
                    ' Above the minimum, only half of the pay can be exempt, and that half is
                    ' further limited by aSubsidio.
                    If vFunction(0) / 2 <= aSubsidio Then
                        vFunction(1) = vFunction(0) / 2
                        vFunction(2) = vFunction(0) / 2
                    Else
                        vFunction(1) = aSubsidio
                        vFunction(2) = vFunction(0) - aSubsidio
                    End If
                End If
            End If
            ' When Dias is zero or negative, the array comes back as all zeros.
            SUB_DESCANSO_ = vFunction
        Catch ex As Exception
            ' On an exception, the return value is never assigned, so the caller receives Nothing
            ' instead of an array.
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Splits the pay the same way as SUB_DESCANSO_. The difference is that the nExentos argument
    ''' is replaced by a count derived from Dias itself.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        Dim vFunction(3) As Double
        Try
            Dim Trabajador = mTRABAJADOR
            Dim Periodo = mPERIODO
            If Dias > 0 Then
                Dim SMG As Double = GetSalarioMinimo_(Trabajador, Periodo)
                'Se debe de afectar los exentos
                nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Add(Decimal.Truncate(Dias), 1), Decimal.Truncate(Dias))
                ' At this point nExentos is Dias rounded up to a whole day, so 2.5 days gives 3
                ' and 2 days gives 2. With a minimum of 200, the 3 becomes a cap of 3000.
                Dim aSubsidio As Double = SMG * 5 * nExentos
                vFunction(0) = (Trabajador.SueldoDiario * 2) * Dias
                If Trabajador.SueldoDiario <= SMG Then
                    vFunction(1) = vFunction(0)
                Else
                    If vFunction(0) / 2 <= aSubsidio Then
                        vFunction(1) = vFunction(0) / 2
                        vFunction(2) = vFunction(0) / 2
                    Else
                        vFunction(1) = aSubsidio
                        vFunction(2) = vFunction(0) - aSubsidio
                    End If
                End If
            End If
            SUB_FESTIVO_ = vFunction
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function


#Region " PERCEPCIONES"

    ''' <summary>
    ''' Fully taxed concept "12": days in Cap1 times the daily wage, plus a direct amount in Cap2.
    ''' Example: Cap1 2, SueldoDiario 300 and Cap2 100 give a Total of 700, all of it taxed.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador = mTRABAJADOR
            Dim collConceptos = mCONCEPTOS
            ' When Cap1 is zero, Total is not reassigned, so Cap2 is added to whatever Total
            ' already holds.
            If collConceptos("12").Cap1 <> 0 Then
                collConceptos("12").Total = collConceptos("12").Cap1 * Trabajador.SueldoDiario
            End If
            collConceptos("12").Total += collConceptos("12").Cap2

            ' The full Total goes to PGR1 because this concept has no exempt share.
            collConceptos("PGR1").Total += collConceptos("12").Total

            collConceptos("12").Exento = 0
            collConceptos("12").Gravado = collConceptos("12").Total - collConceptos("12").Exento

        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same days-times-wage-plus-amount rule as concept "12", applied to concept "13". The
    ''' result is fully taxed and added to PGR1.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador = mTRABAJADOR
            Dim collConceptos = mCONCEPTOS
            If collConceptos("13").Cap1 <> 0 Then
                collConceptos("13").Total = collConceptos("13").Cap1 * Trabajador.SueldoDiario
            End If
            collConceptos("13").Total += collConceptos("13").Cap2

            collConceptos("PGR1").Total += collConceptos("13").Total

            collConceptos("13").Exento = 0
            collConceptos("13").Gravado = collConceptos("13").Total - collConceptos("13").Exento

        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero value among Cap1, Cap2 and Cap3 as a direct amount. Later fields are
    ''' ignored once one is found.
    ''' </summary>
    Public Function p_13A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim collConceptos = mCONCEPTOS
            ' If all three are zero, Total keeps its previous value, and that value is still added
            ' to PGR1.
            If collConceptos("13A").Cap1 <> 0 Then
                collConceptos("13A").Total = collConceptos("13A").Cap1
            ElseIf collConceptos("13A").Cap2 <> 0 Then
                collConceptos("13A").Total = collConceptos("13A").Cap2
            ElseIf collConceptos("13A").Cap3 <> 0 Then
                collConceptos("13A").Total = collConceptos("13A").Cap3
            End If


            collConceptos("PGR1").Total += collConceptos("13A").Total

            collConceptos("13A").Exento = 0
            collConceptos("13A").Gravado = collConceptos("13A").Total - collConceptos("13A").Exento

        Catch ex As Exception
            MessageBox.Show("p_13A_GRATIFICACION_ESPECIAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is a taxed amount and Cap2 an exempt amount, both entered directly. The two are kept
    ''' apart rather than split by a rule.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim collConceptos = mCONCEPTOS
            Dim aExento, aGravado As Double
            If collConceptos("14").Cap1 <> 0 Then
                aGravado = collConceptos("14").Cap1
            End If
            If collConceptos("14").Cap2 <> 0 Then
                aExento = collConceptos("14").Cap2
            End If
            ' Example: Cap1 500 and Cap2 200 give a Total of 700. PGR1 gets 500 and EXEN gets 200.
            collConceptos("14").Total = aGravado + aExento

            collConceptos("PGR1").Total += aGravado
            collConceptos("EXEN").Total += aExento
            collConceptos("14").Exento = aExento
            collConceptos("14").Gravado = aGravado

        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Each unit in Cap1 is paid at double the daily wage. For example, 3 with SueldoDiario 300
    ''' gives 1800, all taxed.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim collConceptos = mCONCEPTOS
            ' A captured entry with a zero Cap1 forces Total to 0. An uncaptured entry still
            ' multiplies by Cap1, so a zero there gives 0 as well.
            If collConceptos("15").Capturado Then
                If collConceptos("15").Cap1 <> 0 Then
                    collConceptos("15").Total = collConceptos("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                Else
                    collConceptos("15").Total = 0
                End If
            Else
                collConceptos("15").Total = collConceptos("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
            End If

            collConceptos("PGR1").Total += collConceptos("15").Total

            collConceptos("15").Exento = 0
            collConceptos("15").Gravado = collConceptos("15").Total - collConceptos("15").Exento

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same rule as concept "12": Cap1 days times the daily wage, plus the Cap2 amount,
    ''' fully taxed.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador = mTRABAJADOR
            Dim collConceptos = mCONCEPTOS
            If collConceptos("16").Cap1 <> 0 Then
                collConceptos("16").Total = collConceptos("16").Cap1 * Trabajador.SueldoDiario
            End If
            collConceptos("16").Total += collConceptos("16").Cap2

            collConceptos("PGR1").Total += collConceptos("16").Total

            collConceptos("16").Exento = 0
            collConceptos("16").Gravado = collConceptos("16").Total - collConceptos("16").Exento

        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is used directly as the amount, with no daily-wage factor. The whole amount is taxed.
    ''' </summary>
    Public Function p_16A_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim collConceptos = mCONCEPTOS

            collConceptos("16A").Total = collConceptos("16A").Cap1

            collConceptos("PGR1").Total += collConceptos("16A").Total

            collConceptos("16A").Exento = 0
            collConceptos("16A").Gravado = collConceptos("16A").Total - collConceptos("16A").Exento

        Catch ex As Exception
            MessageBox.Show("p_16A_EVENTOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Like "16A", Cap1 is the amount itself, fully taxed and added to PGR1.
    ''' </summary>
    Public Function p_16B_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim collConceptos = mCONCEPTOS

            collConceptos("16B").Total = collConceptos("16B").Cap1

            collConceptos("PGR1").Total += collConceptos("16B").Total

            collConceptos("16B").Exento = 0
            collConceptos("16B").Gravado = collConceptos("16B").Total - collConceptos("16B").Exento

        Catch ex As Exception
            MessageBox.Show("p_16B_PMOMES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sunday premium. This method writes "19"'s Total, Exento and Gravado and the "EX19" total.
    ''' Nothing here adds to PGR1 or EXEN.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador = mTRABAJADOR
            Dim collConceptos = mCONCEPTOS
            ' Nothing runs unless a count is present or the concept is marked as captured. Cap2 is
            ' checked first, so it wins over Cap1.
            If collConceptos("19").Cap1 <> 0 Or collConceptos("19").Cap2 <> 0 Or collConceptos("19").Capturado Then
                If collConceptos("19").Cap2 <> 0 Then
                    ' Total is the Sundays count times the daily wage times the PrimaDominical
                    ' factor. With a factor of 0.25, 2 Sundays at 300 give 150.
                    collConceptos("19").Total = collConceptos("19").Cap2 * Trabajador.SueldoDiario * gPARAMS02.PrimaDominical

                    ' The exempt unit per Sunday is the daily UMA when Exento_UMA is set, and the
                    ' DF minimum wage otherwise.
                    Dim eSMD As Double = IIf(collConceptos("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The exemption is limited to one unit per Sunday. Continuing the example with
                    ' a unit of 100, the cap is 200 and 150 is below it, so all 150 is exempt.
                    If collConceptos("19").Total > (eSMD * collConceptos("19").Cap2) Then
                        collConceptos("EX19").Total = eSMD * collConceptos("19").Cap2
                        collConceptos("19").Exento = eSMD * collConceptos("19").Cap2
                        collConceptos("19").Gravado = collConceptos("19").Total - collConceptos("19").Exento
                    Else
                        collConceptos("EX19").Total = collConceptos("19").Total
                        collConceptos("19").Exento = collConceptos("19").Total
                        collConceptos("19").Gravado = collConceptos("19").Total - collConceptos("19").Exento
                    End If

                ElseIf collConceptos("19").Cap1 <> 0 Then
                    ' Each exclusion list is matched with commas on both sides of the key. A list
                    ' must therefore look like ",A,B," for its first and last entries to match.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & Trabajador.TipoTrabajador.Trim & ",") <> 0 Then
                        ' An excluded worker has Capturado cleared and leaves before Total is
                        ' computed, so Total keeps its prior value. These exclusions apply only on
                        ' the Cap1 path, not when Cap2 is used.
                        collConceptos("19").Capturado = False
                        Exit Function
                    End If
                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & Trabajador.ClaveDepartamento.Trim & ",") <> 0 Then
                        collConceptos("19").Capturado = False
                        Exit Function
                    End If
                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & Trabajador.ClavePuesto.Trim & ",") <> 0 Then
                        collConceptos("19").Capturado = False
                        Exit Function
                    End If
                    ' A worker whose rest day is Sunday gets no premium. The comparison needs the
                    ' exact uppercase text "DOMINGO".
                    If Trabajador.Descanso1.Trim = "DOMINGO" Or Trabajador.Descanso2.Trim = "DOMINGO" Then
                        collConceptos("19").Capturado = False
                        Exit Function
                    End If
                    ' Same formula and per-Sunday exempt cap as the Cap2 path, with Cap1 as the
                    ' count of Sundays.
                    collConceptos("19").Total = collConceptos("19").Cap1 * Trabajador.SueldoDiario * gPARAMS02.PrimaDominical

                    Dim eSMD As Double = IIf(collConceptos("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If collConceptos("19").Total > (eSMD * collConceptos("19").Cap1) Then
                        collConceptos("EX19").Total = eSMD * collConceptos("19").Cap1
                        collConceptos("19").Exento = eSMD * collConceptos("19").Cap1
                        collConceptos("19").Gravado = collConceptos("19").Total - collConceptos("19").Exento
                    Else
                        collConceptos("EX19").Total = collConceptos("19").Total
                        collConceptos("19").Exento = collConceptos("19").Total
                        collConceptos("19").Gravado = collConceptos("19").Total - collConceptos("19").Exento
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation pay chooses the first nonzero source among Cap1, Cap2, Cap3 and the "DVAC" total.
    ''' That source is multiplied by the daily wage and the result is fully taxed.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador = mTRABAJADOR
            Dim collConceptos = mCONCEPTOS
            If collConceptos("20").Cap1 <> 0 Then
                collConceptos("20").Total = collConceptos("20").Cap1 * Trabajador.SueldoDiario
                ' Only the Cap1 path records the days into "DVAC".Cap1, where other code can read
                ' them.
                collConceptos("DVAC").Cap1 = collConceptos("20").Cap1

            ElseIf collConceptos("20").Cap2 <> 0 Then
                collConceptos("20").Total = collConceptos("20").Cap2 * mTRABAJADOR.SueldoDiario

            ElseIf collConceptos("20").Cap3 <> 0 Then
                collConceptos("20").Total = collConceptos("20").Cap3 * mTRABAJADOR.SueldoDiario

            ElseIf collConceptos("DVAC").Total > 0 Then
                ' Example: a DVAC total of 6 with SueldoDiario 300 gives 1800. If every source is
                ' zero, Total keeps its previous value.
                collConceptos("20").Total = Trabajador.SueldoDiario * collConceptos("DVAC").Total


            End If
            ' Concept "20"'s Total is one of the inputs p_21_PRIMA_VACACIONAL_PROPORCIONAL_ reads,
            ' so this method must run first.
            collConceptos("PGR1").Total += collConceptos("20").Total

            collConceptos("20").Exento = 0
            collConceptos("20").Gravado = collConceptos("20").Total - collConceptos("20").Exento
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pay for vacation days not taken. A captured entry uses Cap1 days, and an uncaptured one
    ''' falls back to the "DVAC" total.
    ''' </summary>
    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim collConceptos = mCONCEPTOS
            ' Both captured branches copy Cap1 into "DVAC".Cap1, including a zero.
            If collConceptos("20A").Capturado Then
                If collConceptos("20A").Cap1 <> 0 Then
                    collConceptos("20A").Total = collConceptos("20A").Cap1 * mTRABAJADOR.SueldoDiario
                    collConceptos("DVAC").Cap1 = collConceptos("20A").Cap1
                Else
                    collConceptos("20A").Total = 0
                    collConceptos("DVAC").Cap1 = collConceptos("20A").Cap1
                End If
            Else
                ' Example: a DVAC total of 4 with SueldoDiario 300 gives 1200, all taxed.
                collConceptos("20A").Total = mTRABAJADOR.SueldoDiario * collConceptos("DVAC").Total
            End If

            collConceptos("PGR1").Total += collConceptos("20A").Total

            collConceptos("20A").Exento = 0
            collConceptos("20A").Gravado = collConceptos("20A").Total - collConceptos("20A").Exento

        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Dispatches on TipoPrimaVacacional: "P" runs the proportional method and "A" runs the
    ''' anniversary method. Any other value leaves every concept unchanged.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim collConceptos = mCONCEPTOS
            Dim Trabajador = mTRABAJADOR
            Dim Periodo = mPERIODO
            Dim collAnuales = mCONCEPTOSANUALES
            If gPARAMS02.TipoPrimaVacacional = "P" Then
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(Trabajador, Periodo, collConceptos, collAnuales)
            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                p_21_PRIMA_VACACIONAL_ANIVERSARIO_(Trabajador, Periodo, collConceptos, collAnuales)
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the vacation premium from captured inputs or from vacation pay. It then splits the
    ''' premium against an annual exempt cap of 15 minimum-wage units, which is reduced by the
    ''' "EX21" amount already exempted this year.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim collConceptos = mCONCEPTOS
            Dim Trabajador = mTRABAJADOR
            Dim Periodo = mPERIODO
            Dim collAnuales = mCONCEPTOSANUALES
            ' Example: a minimum of 200 gives an annual cap of 3000.
            Dim SMG As Double = GetSalarioMinimo_(Trabajador, Periodo) * 15
            Dim ConceptoAnterior As CLS_CONCEPTO
            Dim SaldoExento As Double

            If collConceptos("21").Capturado Then
                If collConceptos("21").Cap1 <> 0 Then
                    ' Cap1 is days paid at a fixed 25% premium. Cap2 is a direct amount. Cap3 is a
                    ' percentage applied to the combined vacation pay of "20" and "20A".
                    collConceptos("21").Total = collConceptos("21").Cap1 * Trabajador.SueldoDiario * 0.25
                ElseIf collConceptos("21").Cap2 <> 0 Then
                    collConceptos("21").Total = collConceptos("21").Cap2
                ElseIf collConceptos("21").Cap3 <> 0 Then

                    collConceptos("21").Total = (collConceptos("20").Total + collConceptos("20A").Total) * (collConceptos("21").Cap3 / 100)
                Else
                    collConceptos("21").Total = 0
                End If
            Else
                ' An uncaptured premium is 25% of concepts "20" and "20A". Example: 1800 plus 1200
                ' gives 750.
                collConceptos("21").Total = (collConceptos("20").Total + collConceptos("20A").Total) * 0.25

            End If

            ' With annual data, the remaining exemption is the cap minus what "EX21" has
            ' accumulated. On the first period of the year, the full cap is available.
            If Not collAnuales Is Nothing Then
                ConceptoAnterior = collAnuales("EX21")
                If Periodo.IsAnioInicio Then
                    SaldoExento = SMG
                Else
                    SaldoExento = SMG - ConceptoAnterior.AcumuladoAnual
                End If
                ' Accumulation beyond the cap would otherwise give a negative allowance. Flooring
                ' it at 0 makes the whole premium taxed.
                If SaldoExento < 0 Then SaldoExento = 0
                ' Example: a cap of 3000 with 2500 accumulated leaves 500. A premium of 800 then
                ' gives 500 exempt and 300 added to PGR1.
                If SaldoExento > collConceptos("21").Total Then
                    collConceptos("EX21").Total = collConceptos("21").Total
                    collConceptos("21").Exento = collConceptos("21").Total
                    collConceptos("21").Gravado = collConceptos("21").Total - collConceptos("21").Exento
                Else
                    collConceptos("EX21").Total = SaldoExento
                    collConceptos("PGR1").Total += collConceptos("21").Total - SaldoExento
                    collConceptos("21").Exento = SaldoExento
                    collConceptos("21").Gravado = collConceptos("21").Total - collConceptos("21").Exento
                End If
            Else
                ' Without annual data, the cap of 15 units is applied to this period alone.
                If collConceptos("21").Total > SMG Then
                    collConceptos("EX21").Total = SMG
                    collConceptos("PGR1").Total += collConceptos("21").Total - SMG
                    collConceptos("21").Exento = SMG
                    collConceptos("21").Gravado = collConceptos("21").Total - collConceptos("21").Exento
                Else
                    collConceptos("EX21").Total = collConceptos("21").Total
                    collConceptos("21").Exento = collConceptos("21").Total
                    collConceptos("21").Gravado = collConceptos("21").Total - collConceptos("21").Exento
                End If
            End If
            ' EXEN receives whatever exempt amount was just stored in "EX21".
            collConceptos("EXEN").Total += collConceptos("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the vacation premium only in the period that contains the work anniversary. The days
    ''' and percentage come from the integration table for the worker's type and seniority, and the
    ''' same annual exempt cap as the proportional method applies.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim collConceptos = mCONCEPTOS
            Dim Trabajador = mTRABAJADOR
            Dim Periodo = mPERIODO
            Dim collAnuales = mCONCEPTOSANUALES

            Dim ConceptoAnterior As CLS_CONCEPTO

            Dim SaldoExento As Double
            Dim aNumAnio As Integer = 0
            Dim PorPrima As Integer = 0
            Dim aNoAnios As Double = 0
            Dim dtRes() As DataRow
            Dim SMG As Double = GetSalarioMinimo_(Trabajador, Periodo) * 15
            Dim FechaAnterior As Date
            ' FechaIngreso is used unless it is unset (Date.MinValue), in which case FechaAlta is
            ' used instead.
            FechaAnterior = IIf(Trabajador.FechaIngreso = Date.MinValue, Trabajador.FechaAlta, Trabajador.FechaIngreso)

            ' The anniversary is taken in the year of the period end, or in the year of the
            ' period start when the period crosses into a new year. A start date on February
            ' 29 falls on February 28 in other years.
            Dim Aniversario As Date = FechaAnterior.AddYears(Periodo.FechaFinal.Year - FechaAnterior.Year)
            If Aniversario > Periodo.FechaFinal Then Aniversario = FechaAnterior.AddYears(Periodo.FechaInicial.Year - FechaAnterior.Year)
            ' The hire date must come before the period, and the anniversary must fall between the
            ' period start and end inclusive. Otherwise no premium is computed.
            If FechaAnterior < Periodo.FechaInicial And Periodo.FechaInicial <= Aniversario And Periodo.FechaFinal >= Aniversario Then
                ' Seniority counts whole 365-day years up to two months before the period start,
                ' plus one. Example: hired 2018-03-10, period starting 2024-03-04: 2126 days gives
                ' 5.82, truncated to 5, so 6 years.
                aNoAnios = DateDiff(DateInterval.Day, FechaAnterior, Periodo.FechaInicial.AddMonths(-2)) / 365
                aNoAnios = Decimal.Truncate(aNoAnios)
                aNoAnios += 1
                ' Quotes in the worker type are doubled so the filter expression stays valid.
                ' Seniority is compared as a quoted value.
                dtRes = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & aNoAnios & "'")
                ' With no matching row, days and percentage both stay 0, so the premium is 0.
                If dtRes.Length > 0 Then
                    aNumAnio = dtRes(0).Item("dias_vacaciones")
                    PorPrima = dtRes(0).Item("porcentaje_prima")
                End If

                ' Example: 12 days at a wage of 300 with 25% gives 900. That amount then goes
                ' through the same exempt-cap split as the proportional method.
                collConceptos("21").Total = aNumAnio * Trabajador.SueldoDiario * (PorPrima / 100)
                If Not collAnuales Is Nothing Then
                    ConceptoAnterior = collAnuales("EX21")
                    If Periodo.IsAnioInicio Then
                        SaldoExento = SMG
                    Else
                        SaldoExento = SMG - ConceptoAnterior.AcumuladoAnual
                    End If
                    If SaldoExento < 0 Then SaldoExento = 0
                    If SaldoExento > collConceptos("21").Total Then
                        collConceptos("EX21").Total = collConceptos("21").Total
                        collConceptos("21").Exento = collConceptos("21").Total
                        collConceptos("21").Gravado = collConceptos("21").Total - collConceptos("21").Exento
                    Else
                        collConceptos("EX21").Total = SaldoExento
                        collConceptos("PGR1").Total += collConceptos("21").Total - SaldoExento
                        collConceptos("21").Exento = SaldoExento
                        collConceptos("21").Gravado = collConceptos("21").Total - collConceptos("21").Exento
                    End If
                Else
                    If collConceptos("21").Total > SMG Then
                        collConceptos("EX21").Total = SMG
                        collConceptos("PGR1").Total += collConceptos("21").Total - SMG
                        collConceptos("21").Exento = SMG
                        collConceptos("21").Gravado = collConceptos("21").Total - collConceptos("21").Exento
                    Else
                        collConceptos("EX21").Total = collConceptos("21").Total
                        collConceptos("21").Exento = collConceptos("21").Total
                        collConceptos("21").Gravado = collConceptos("21").Total - collConceptos("21").Exento
                    End If
                End If

            End If
            ' This line runs even when the anniversary test fails. In that case it adds whatever
            ' "EX21".Total holds at that point.
            collConceptos("EXEN").Total += collConceptos("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A manually captured premium is fully taxed. It is either days times wage times a percentage,
    ''' or a direct amount.
    ''' </summary>
    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim collConceptos = mCONCEPTOS
            Dim Trabajador = mTRABAJADOR

            If collConceptos("21A").Capturado Then
                ' The days-times-rate formula needs both Cap1 and Cap2 to be nonzero. For example,
                ' 6 days at 300 with Cap2 25 gives 450. Otherwise a nonzero Cap3 is used as the
                ' amount.
                If collConceptos("21A").Cap1 <> 0 AndAlso collConceptos("21A").Cap2 <> 0 Then
                    collConceptos("21A").Total = collConceptos("21A").Cap1 * Trabajador.SueldoDiario * (collConceptos("21A").Cap2 / 100)
                ElseIf collConceptos("21A").Cap3 <> 0 Then
                    collConceptos("21A").Total = collConceptos("21A").Cap3
                End If
            End If

            ' An uncaptured "21A" is added to PGR1 with whatever Total it already has.
            collConceptos("PGR1").Total += collConceptos("21A").Total

            collConceptos("21A").Exento = 0
            collConceptos("21A").Gravado = collConceptos("21A").Total - collConceptos("21A").Exento
        Catch ex As Exception
            MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function


#End Region


End Class
