' Computes the pay concepts 10A through 19 for one worker. Each method reads captured inputs
' (Cap1, Cap2, Cap3, Capturado) from its concept in the shared mCONCEPTOS collection and writes
' back a Total split into Exento and Gravado. Many methods also add into running accumulators such
' as PGR1, EX10 and EXEN, or assign EX17, EX18 and EX19, so each should run once per calculation,
' after the concepts it reads; for example, 10, 17 and 18 must come before 10C. Exempt limits are
' multiples of a daily base chosen between gPARAMS02.UMA_Diario and gPARAMS02.SalarioMinimoDf.
' Every method reports exceptions in a message box instead of rethrowing.
Imports System.Windows.Forms

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_CRYSTAL_CUN_034
    Implements I_FORMULARIO

    ''' <summary>
    ''' Splits pay for Dias days at double wage into array slots: 0 is the gross amount, 1 the
    ''' exempt part, 2 the taxed part, and 3 the exempt total counted against the cap once AcumEx,
    ''' the exemption already used, is included. The cap ExentoEn is five daily bases times
    ''' nExentos. When Dias is zero or negative, every slot stays 0. If an exception is caught, the
    ''' result is never assigned, so Nothing is returned.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim ExentoEn As Double
        Dim SuePDTO(4) As Double
        Try
            Dim t As CLS_TRABAJADORc = mTRABAJADOR

            If Dias > 0 Then
                ExentoEn = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * nExentos

                SuePDTO(0) = t.SueldoDiario * 2 * Dias ' multiplicar Dias por el doble del sueldo
                ' Workers earning at most the minimum wage get the whole double pay as exempt, so
                ' slot 2 stays 0 and the half split below is skipped.
                If t.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    SuePDTO(1) = SuePDTO(0)
                    SuePDTO(3) = SuePDTO(0)
                Else
                    ' Above the minimum wage, half the double pay can be exempt, up to ExentoEn.
                    ' Example: SueldoDiario 500, Dias 2, base 100 and nExentos 1 give gross 2000
                    ' and ExentoEn 500; half is 1000, so exempt is 500 and taxed is 1500.
                    If SuePDTO(0) / 2 <= ExentoEn Then
                        SuePDTO(1) = SuePDTO(0) / 2
                        SuePDTO(2) = SuePDTO(0) / 2
                        SuePDTO(3) = SuePDTO(0) / 2
                    Else
                        SuePDTO(1) = ExentoEn
                        SuePDTO(2) = SuePDTO(0) - ExentoEn  'gravados
                        SuePDTO(3) = ExentoEn
                    End If
                End If

                ' Applies the cap across concepts. With AcumEx 200 in the example, 200 + 500
                ' exceeds 500, so exempt drops to 300 and slot 3 is pinned at the cap. Only slots
                ' 1 and 3 change here; slot 2 keeps the value set above.
                If AcumEx + SuePDTO(3) > ExentoEn Then
                    SuePDTO(1) = ExentoEn - AcumEx
                    ' Clamps the case where AcumEx alone already exceeds the cap, so no negative
                    ' exemption is returned.
                    If SuePDTO(1) < 0 Then SuePDTO(1) = 0
                    SuePDTO(3) = ExentoEn
                Else
                    SuePDTO(3) = AcumEx + SuePDTO(3)
                End If
            End If

            SUB_DESCANSO_ = SuePDTO

        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same split and slot layout as SUB_DESCANSO_, except that the nExentos argument is
    ''' replaced by a count derived from Dias.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim ExentoEn As Double
        Dim SuePDTO(4) As Double
        Try
            Dim t As CLS_TRABAJADORc = mTRABAJADOR

            If Dias > 0 Then
                ExentoEn = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Rounds Dias up to whole days: 2.5 becomes 3 and 2 stays 2, so a partial day
                ' earns a full day's cap.
                nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))

                ' Example: a base of 100 with 3 counted days gives a cap of 1500.
                ExentoEn = ExentoEn * 5 * nExentos 'exento en cantidad

                SuePDTO(0) = t.SueldoDiario * 2 * Dias ' multiplicar Dias por el doble del sueldo
                If t.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    SuePDTO(1) = SuePDTO(0)
                    SuePDTO(3) = SuePDTO(0)
                Else
                    If SuePDTO(0) / 2 <= ExentoEn Then
                        SuePDTO(1) = SuePDTO(0) / 2 'exento
                        SuePDTO(2) = SuePDTO(0) / 2 'gravados
                        SuePDTO(3) = SuePDTO(0) / 2
                    Else
                        SuePDTO(1) = ExentoEn
                        SuePDTO(2) = SuePDTO(0) - ExentoEn  'gravados
                        SuePDTO(3) = ExentoEn
                    End If
                End If

                If AcumEx + SuePDTO(3) > ExentoEn Then
                    SuePDTO(1) = ExentoEn - AcumEx
                    If SuePDTO(1) < 0 Then SuePDTO(1) = 0
                    SuePDTO(3) = ExentoEn
                Else
                    SuePDTO(3) = AcumEx + SuePDTO(3)
                End If
            End If

            SUB_FESTIVO_ = SuePDTO

        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 10A is fully taxed. A captured Cap1 becomes the Total; otherwise the Total already
    ''' on the concept is kept. The Total is added to PGR1 with +=, so calling this twice in one run
    ''' counts it twice.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS
                If .Item("10A").Capturado = True Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If
                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is Cap1 times a seventh of SueldoDiario, doubled; for example, Cap1 3 and SueldoDiario
    ''' 700 give 600. Nothing happens unless the concept is captured, so an uncaptured 10C keeps its
    ''' previous figures. The exempt limit Doble is five daily bases, with the base chosen by
    ''' AplicaUma.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim UMA As Double
            Dim Doble As Double

            With mCONCEPTOS
                If .Item("10C").Capturado = True Then
                    .Item("10C").Total = .Item("10C").Cap1 * (mTRABAJADOR.SueldoDiario / 7) * 2
                    .Item("10C").Exento = 0
                    .Item("10C").Gravado = 0
                    UMA = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Doble = UMA * 5

                    If .Item("10C").Total <> 0 Then
                        ' This full-exemption test compares the wage against the selected base
                        ' itself, not against the minimum wage as the private helpers do.
                        If mTRABAJADOR.SueldoDiario <= UMA Then
                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0
                        Else
                            ' Half is exempt up to Doble. With base 100, Doble is 500, so a Total
                            ' of 1400 gives exempt 500 and taxed 900.
                            If .Item("10C").Total / 2 <= Doble Then
                                .Item("10C").Exento = .Item("10C").Total / 2
                                .Item("10C").Gravado = .Item("10C").Total / 2
                            Else
                                .Item("10C").Exento = Doble
                                .Item("10C").Gravado = .Item("10C").Total - Doble
                            End If

                            ' The exempt amounts already recorded on concepts 10, 17 and 18 share
                            ' this cap, so those concepts must be computed before this method for
                            ' them to count.
                            Dim AcumEx As Double = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento

                            ' This branch runs only when AcumEx exceeds Doble, so Math.Max yields
                            ' 0 and the whole 10C amount becomes taxed. When AcumEx is at or below
                            ' Doble, the earlier split stands.
                            If AcumEx > Doble Then
                                .Item("10C").Exento = Math.Max(Doble - AcumEx, 0)
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                            End If

                        End If
                        ' EX10 and EXEN are running sums, incremented rather than assigned.
                        .Item("EX10").Total += .Item("10C").Exento
                        .Item("EXEN").Total += .Item("10C").Exento
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same fully taxed Cap1-to-PGR1 pattern as p_10A_HorasDobles, for concept 12.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                If .Item("12").Capturado = True Then
                    .Item("12").Total = .Item("12").Cap1
                End If
                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Acts only for companies 001 through 005; for any other company, Total is zeroed and Exento
    ''' and Gravado are left as they were. A nonzero Cap1 is used directly as the amount. A zero
    ''' Cap1 with Cap3 equal to 1, or an uncaptured concept, leads to an amount computed from
    ''' gdtDATOsEXTRAS; any other captured case gives 0. DiasReales ends up holding the money
    ''' amount, which becomes Gravado.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim UMAd As Double
        Dim DiasBase As Double
        Dim DiasReales As Double
        Dim DiasFaltas As Double
        Dim Bono As Double
        Dim Se_importo As Boolean = False

        Dim Exe As Double = 0
        Dim Gra As Double = 0
        Try


            With mCONCEPTOS
                UMAd = IIf((.Item("13").AplicaUma = "SI"), gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                DiasBase = mPERIODO.Dias
                DiasReales = 0
                DiasFaltas = 0
                Bono = 0
                ' Resets Total to 0 before any branch, so an early exit below leaves the concept
                ' at zero.
                .Item("13").Total = DiasReales

                If mTRABAJADOR.ClaveCompania.Trim = "001" Or
                mTRABAJADOR.ClaveCompania.Trim = "002" Or
                mTRABAJADOR.ClaveCompania.Trim = "003" Or
                mTRABAJADOR.ClaveCompania.Trim = "004" Or
                mTRABAJADOR.ClaveCompania.Trim = "005" Then

                    If mCONCEPTOS.Item("13").Capturado = True Then
                        If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                            mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                            DiasReales = mCONCEPTOS.Item("13").Total
                        Else
                            If mCONCEPTOS.Item("13").Cap3 = 1 Then
                                Se_importo = True
                            Else
                                DiasReales = 0
                                mCONCEPTOS.Item("13").Total = DiasReales
                                Se_importo = False
                            End If
                        End If
                    Else
                        Se_importo = True
                    End If

                    If Se_importo = True Then
                        Dim DRV(-1) As DataRow
                        Dim Fondo As Boolean = False

                        ' Single quotes in the worker key are doubled so the DataTable.Select
                        ' filter string stays well formed. Only the first matching row is read.
                        DRV = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                        If DRV.Length > 0 Then
                            ' A DBNull COMP_EJECUTIVA value counts as False, so that worker gets
                            ' no computed amount.
                            Fondo = IIf(IsDBNull(DRV(0).Item("COMP_EJECUTIVA")) = False, DRV(0).Item("COMP_EJECUTIVA"), False)
                        End If

                        If Fondo = True Then

                            ' Exclusion lists are comma-separated, with spaces stripped and commas
                            ' added at both ends, so a key matches only as a whole entry:
                            ' department 12 matches "10, 12" but not "112". A blank department or
                            ' position key skips its check. Excluded workers leave with Total 0
                            ' and Exento and Gravado untouched.
                            If mTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                                Exit Function
                            ElseIf mTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                Exit Function


                            Else
                                DiasBase = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total
                                DiasReales = mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total
                                DiasFaltas = mCONCEPTOS.Item("DAUS").Total
                                ' Base days are DVIG + (DVAC + DIASC + DPEND) − DAUS + DIASO,
                                ' floored at 0 below. Example: DVIG 15, DAUS 2 and the others 0
                                ' give 13.
                                DiasBase = (mCONCEPTOS.Item("DVIG").Total + DiasReales) - DiasFaltas + mCONCEPTOS.Item("DIASO").Total


                                If DiasBase <= 0 Then
                                    DiasBase = 0
                                End If

                                ' The cap works out to UMAd × 1.3 per base day, which is 13% of
                                ' ten daily bases; the candidate amount is 13% of SueldoDiario per
                                ' base day. Example: UMAd 100, DiasBase 15 and SueldoDiario 2000
                                ' give a cap of 1950 and a candidate of 3900, so 1950 is paid.
                                Bono = UMAd * 10 * 30 * 0.13 / 30 * (DiasBase)
                                DiasReales = mTRABAJADOR.SueldoDiario * 0.13 * (DiasBase)

                                If DiasReales > Bono Then
                                    DiasReales = Bono

                                End If

                                ' Cap2 keeps a copy of the computed amount alongside Total.
                                mCONCEPTOS.Item("13").Cap2 = DiasReales
                                mCONCEPTOS.Item("13").Total = DiasReales
                            End If
                        End If
                    End If
                    ' The whole amount is taxed. When Fondo is False, DiasReales stays 0, so Total
                    ' and Gravado are both 0.
                    .Item("13").Exento = 0
                    .Item("13").Gravado = DiasReales
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same fully taxed Cap1-to-PGR1 pattern as p_10A_HorasDobles, for concept 13A.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("13A").Capturado = True Then
                    .Item("13A").Total = .Item("13A").Cap1
                End If
                .Item("PGR1").Total += .Item("13A").Total
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Decides on a nonzero Cap1 rather than on Capturado. With Cap1 zero, the prior Total is kept
    ''' and is still added to PGR1.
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
        End Try
    End Function

    ''' <summary>
    ''' Pays Cap1 times twice SueldoDiario whether or not the concept is captured, but a captured
    ''' Cap1 of 0 forces 0. Cap2 is then added as a direct amount; for example, Cap1 1, SueldoDiario
    ''' 400 and Cap2 50 give 850, all taxed. PGR1 is not touched here.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = _
                        .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = _
                    .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                .Item("15").Total += .Item("15").Cap2
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only when captured, Total becomes Cap1 days at SueldoDiario, or the Cap2 amount when Cap1 is
    ''' 0; otherwise the prior Total is kept. The whole Total is exempt.
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                If .Item("16").Capturado Then
                    If .Item("16").Cap1 <> 0 Then
                        .Item("16").Total = _
                        .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        .Item("16").Total = .Item("16").Cap2
                    End If
                End If
                .Item("16").Exento = .Item("16").Total
                .Item("16").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured Cap1 replaces Total, then Cap2 is always added. When the concept is not captured,
    ''' Cap2 goes on top of whatever Total already holds, so repeated calls in one run keep growing
    ''' it.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                If .Item("16A").Capturado = True Then
                    .Item("16A").Total = .Item("16A").Cap1
                End If
                .Item("16A").Total += .Item("16A").Cap2
                .Item("PGR1").Total += .Item("16A").Total
                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same Cap1-plus-Cap2 pattern as p_16A_COMPENSACION_GRATIFICACION_, for concept
    ''' 16B.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                If .Item("16B").Capturado = True Then
                    .Item("16B").Total = .Item("16B").Cap1
                End If
                .Item("16B").Total += .Item("16B").Cap2
                .Item("PGR1").Total += .Item("16B").Total
                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same Cap1-plus-Cap2 pattern as p_16A_COMPENSACION_GRATIFICACION_, for concept
    ''' 17B.
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                If .Item("17B").Capturado = True Then
                    .Item("17B").Total = .Item("17B").Cap1
                End If
                .Item("17B").Total += .Item("17B").Cap2
                .Item("PGR1").Total += .Item("17B").Total
                .Item("17B").Exento = 0
                .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Total is always recomputed as Cap1 days at double SueldoDiario plus a Cap2 amount. Half the
    ''' Total is exempt, capped at 5 daily bases when Cap1 is below 2 and at 10 from 2 on. Example:
    ''' Cap1 3, SueldoDiario 400 and base 100 give 2400; half is 1200, which exceeds 1000, so exempt
    ''' is 1000 and taxed is 1400. EX17 is assigned, not summed, and p_10C_HORAS_EXTRAS_FIJAS_ reads
    ''' this exempt amount.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim UMA As Double

        Try


            With mCONCEPTOS
                UMA = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                .Item("17").Total = (.Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("17").Cap2
                .Item("PGR1").Total += .Item("17").Total
                .Item("17").Exento = 0

                If .Item("17").Cap1 < 2 Then
                    If .Item("17").Total / 2 > UMA * 5 Then
                        .Item("17").Exento = UMA * 5
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
                    End If
                Else
                    If .Item("17").Total / 2 > UMA * 10 Then
                        .Item("17").Exento = UMA * 10
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
                    End If
                End If

                .Item("EX17").Total = .Item("17").Exento
                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same formula and caps as p_17_FESTIVOTRABAJADO_, for concept 18. It writes EX18,
    ''' and p_10C_HORAS_EXTRAS_FIJAS_ reads its exempt amount.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim UMA As Double

        Try


            With mCONCEPTOS
                UMA = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                .Item("18").Total = (.Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("18").Cap2
                .Item("PGR1").Total += .Item("18").Total
                .Item("18").Exento = 0

                If .Item("18").Cap1 < 2 Then
                    If .Item("18").Total / 2 > UMA * 5 Then
                        .Item("18").Exento = UMA * 5
                    Else
                        .Item("18").Exento = .Item("18").Total / 2
                    End If
                Else
                    If .Item("18").Total / 2 > UMA * 10 Then
                        .Item("18").Exento = UMA * 10
                    Else
                        .Item("18").Exento = .Item("18").Total / 2
                    End If
                End If

                .Item("EX18").Total = .Item("18").Exento
                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Total is days × SueldoDiario × gPARAMS02.PrimaDominical, with the exempt part limited to one
    ''' daily base per day. The base is chosen by the Boolean Exento_UMA rather than the AplicaUma
    ''' text used elsewhere. Nothing is done when Cap1 and Cap2 are both zero and the concept is not
    ''' captured.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim UMA As Double

        Try


            With mCONCEPTOS
                If .Item("19").Cap1 = 0 And .Item("19").Cap2 = 0 And Not .Item("19").Capturado Then
                Else

                    ' A nonzero Cap2 takes priority and skips the exclusion checks below. Example:
                    ' Cap2 2, SueldoDiario 300 and premium 0.25 give 150, which is under the limit
                    ' of 200 with base 100, so all of it is exempt.
                    If .Item("19").Cap2 <> 0 Then
                        .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                        UMA = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If .Item("19").Total > UMA * .Item("19").Cap2 Then
                            .Item("EX19").Total = UMA * .Item("19").Cap2
                            .Item("19").Exento = UMA * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If

                    ElseIf .Item("19").Cap1 <> 0 Then

                        ' These lists are not given commas at both ends before the search, so a
                        ' first or last entry matches only if the stored parameter itself starts
                        ' and ends with a comma. An excluded worker, including one with Sunday as
                        ' either rest day, leaves with Capturado set to False and the concept's
                        ' amounts untouched.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        ElseIf mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then 'EXISTE 2 DESCANSOS
                            .Item("19").Capturado = False
                            Exit Function

                        End If


                        .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        UMA = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Above the limit, exempt is one base per Cap1 day and the rest is taxed;
                        ' EX19 mirrors the exempt amount.
                        If .Item("19").Total > UMA * .Item("19").Cap1 Then
                            .Item("EX19").Total = UMA * .Item("19").Cap1
                            .Item("19").Exento = UMA * .Item("19").Cap1
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If

                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

End Class
