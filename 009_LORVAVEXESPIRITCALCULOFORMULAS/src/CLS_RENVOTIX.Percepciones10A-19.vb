' Computes the payroll perception concepts from code 10A to 19 for one worker, as partial routines
' of the class that implements the formula interface. Each routine reads captured inputs (Cap1,
' Cap2, Cap3, Capturado) from the shared concept collection and writes Total, Exento and Gravado
' back onto the same item. Several routines also add into aggregate items such as PGR1, EX10,
' EXEN, EX17, EX18 and EX19. Exemption limits come from a daily base in gPARAMS02, which is the
' UMA or the minimum wage depending on the concept's flag. Order matters because 10C reads the
' exempt amounts that 10, 17 and 18 have already set. Errors are shown in a message box and are
' not rethrown.
Imports System.Windows.Forms
Imports LORVAVEX
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.CALCULO.RUTINAS

Partial Public Class CLS_RENVOTIX
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO

#Region "FUNCIONES Y RUTINAS DEL SISTEMA"
    ''' <summary>
    ''' Splits double-pay days into exempt and taxed parts. The result array holds vr(0) as the
    ''' total, vr(1) as the exempt part for this call, vr(2) as the taxed part and vr(3) as the
    ''' running accumulated exemption. For example, with a base of 100 and nExentos 1,
    ''' ExentoConcepto is 500. With SueldoDiario 300 above the minimum and Dias 2, vr(0) is 1200 and
    ''' half of it, 600, exceeds 500, so vr = {1200, 500, 700, 500}. If AcumEx is 200, then vr(1)
    ''' becomes 300 and vr(3) stays at 500.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal Dias As Double, _
                                  ByVal MontoAnterior As Double, _
                                  ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        ' When an exception is caught, the message is shown and the function ends without a
        ' Return, so callers receive Nothing instead of an array.
        Try
            Dim vr(4) As Double
            Dim ExentoConcepto As Double = 0
            With mTRABAJADOR
                ' When Dias is zero or negative, every element stays 0 and the zero array is
                ' returned.
                If Dias > 0 Then
                    ExentoConcepto = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5.0 * nExentos
                    vr(0) = .SueldoDiario * 2.0 * Dias
                    ' A worker at or below the minimum wage has the whole amount exempt. vr(2) is
                    ' left at 0 in that case.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        vr(1) = vr(0)
                        vr(3) = vr(0)
                    Else
                        ' Above the minimum wage, only half of the double pay can be exempt, and
                        ' it is capped at five days of the base times nExentos.
                        If vr(0) / 2.0 <= ExentoConcepto Then
                            vr(1) = vr(0) / 2.0
                            vr(2) = vr(0) / 2.0
                            vr(3) = vr(0) / 2.0
                        Else
                            vr(1) = ExentoConcepto
                            vr(2) = vr(0) - ExentoConcepto
                            vr(3) = ExentoConcepto
                        End If
                    End If
                    ' Applies the exemption already used earlier (AcumEx). The exempt part is cut
                    ' to whatever room remains under ExentoConcepto, never below zero, and the
                    ' running total is pinned at the cap.
                    If AcumEx + vr(3) > ExentoConcepto Then
                        vr(1) = ExentoConcepto - AcumEx
                        If vr(1) < 0.0 Then vr(1) = 0
                        vr(3) = ExentoConcepto
                    Else
                        vr(3) = AcumEx + vr(3)
                    End If

                End If
            End With
            Return vr
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works the same way as SUB_DESCANSO_, except that the nExentos argument is replaced by the
    ''' number of days rounded up. For example, Dias 2.5 gives 3 and Dias 2 stays 2, so with a base
    ''' of 100 the cap is 100 * 5 * 3 = 1500.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal Dias As Double, _
                                 ByVal MontoAnterior As Double, _
                                 ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim vr(4) As Double
            Dim ExentoConcepto As Double = 0
            With mTRABAJADOR
                If Dias > 0 Then
                    Dim Exento_Dia As Double = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The fractional part of Dias decides the round-up, so any partial day counts
                    ' as a whole exempt day.
                    nExentos = IIf((Dias - Convert.ToDouble(Decimal.Truncate(Dias))) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                    ExentoConcepto = Exento_Dia * 5.0 * nExentos
                    vr(0) = .SueldoDiario * 2.0 * Dias
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        vr(1) = vr(0)
                        vr(3) = vr(0)
                    Else
                        If vr(0) / 2.0 <= ExentoConcepto Then
                            vr(1) = vr(0) / 2.0
                            vr(2) = vr(0) / 2.0
                            vr(3) = vr(0) / 2.0

                        Else
                            vr(1) = ExentoConcepto
                            vr(2) = vr(0) - ExentoConcepto
                            vr(3) = ExentoConcepto
                        End If
                    End If
                    ' As in the rest-day helper, the accumulated exemption limits this call's
                    ' exempt part and the running total is held at the cap.
                    If AcumEx + vr(3) > ExentoConcepto Then
                        vr(1) = ExentoConcepto - AcumEx
                        If vr(1) < 0.0 Then vr(1) = 0
                        vr(3) = ExentoConcepto
                    Else
                        vr(3) = AcumEx + vr(3)
                    End If
                End If
            End With
            ' The array is only returned on success. An exception leaves the function returning
            ' Nothing after the message box.
            Return vr
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Double hours are paid as the captured amount and are fully taxable. When 10A is not
    ''' captured, the Total already on the item is kept and still added to PGR1.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If
                ' PGR1 accumulates with +=, so each routine that adds to it must run once per
                ' calculation or the total is counted twice.
                .Item("PGR1").Total += .Item("10A").Total

                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fixed overtime is paid as Cap1 times the hourly rate (SueldoDiario / 7) times 2. For
    ''' example, SueldoDiario 700 and Cap1 3 give 3 * 100 * 2 = 600. The exempt share is half,
    ''' capped at five days of the base. Unlike the other concepts, 10C adds to EX10 and EXEN and
    ''' not to PGR1.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim SalarioExento As Double
            Dim ExentoConcepto As Double
            Dim TOTEX10 As Double
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("10C").Capturado Then
                        ' Exento and Gravado are reset here, so a captured 10C with a zero Total
                        ' ends with both at 0 and adds nothing to the aggregates.
                        .Item("10C").Total = .Item("10C").Cap1 * (mTRABAJADOR.SueldoDiario / 7.0) * 2.0
                        .Item("10C").Exento = 0
                        .Item("10C").Gravado = 0
                        SalarioExento = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ExentoConcepto = SalarioExento * 5.0
                        If .Item("10C").Total <> 0 Then
                            ' The full amount is exempt when the worker's daily salary is at or
                            ' below the selected base, which is the UMA or the minimum wage
                            ' depending on AcumaUma.
                            If mTRABAJADOR.SueldoDiario <= SalarioExento Then
                                .Item("10C").Exento = .Item("10C").Total
                                .Item("10C").Gravado = 0
                            Else

                                If .Item("10C").Total / 2.0 <= ExentoConcepto Then
                                    .Item("10C").Exento = .Item("10C").Total / 2.0
                                    .Item("10C").Gravado = .Item("10C").Total / 2.0
                                Else
                                    .Item("10C").Exento = ExentoConcepto
                                    .Item("10C").Gravado = .Item("10C").Total - ExentoConcepto
                                End If
                                ' Exemptions already taken by concepts 10, 17 and 18 count against
                                ' the same five-day cap, so those routines must run first. Inside
                                ' this branch TOTEX10 exceeds the cap, so the difference is
                                ' negative and is clamped to 0. The whole 10C amount then becomes
                                ' taxable.
                                TOTEX10 = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                                If TOTEX10 > ExentoConcepto Then
                                    .Item("10C").Exento = ExentoConcepto - TOTEX10
                                    If .Item("10C").Exento < 0.0 Then .Item("10C").Exento = 0
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                End If
                            End If
                            ' EX10 and EXEN receive the final exempt amount, including the case
                            ' where it was reduced by the shared cap.
                            .Item("EX10").Total += .Item("10C").Exento
                            .Item("EXEN").Total += .Item("10C").Exento
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Salary compensation is the captured amount and is fully taxable. When 12 is not captured,
    ''' its existing Total is kept and added to PGR1.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
        End Try
    End Function

    ''' <summary>
    ''' Executive compensation applies only to company keys 001 to 005. It is either the captured
    ''' Cap1 amount or 13% of the daily salary times the qualifying days, capped at 13% of ten days
    ''' of the base per thirty days. The whole amount is taxable.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim xEXEN As Double
                        Const x13FACTOR As Double = 0.13
                        Dim TotDiasCasinoReal As Double
                        Dim TotDiasFICTCasinoPag As Double = 0.0
                        Dim TotDiasFaltTrab As Double = 0.0
                        Dim bSumalo As Boolean = False

                        Dim TotDiasPart As Double
                        Dim PgoCompEjecutMax As Double
                        Dim ExentoConcepto As Double

                        ' The base is chosen per concept. It feeds only the ceiling in
                        ' PgoCompEjecutMax, not an exemption.
                        xEXEN = IIf(mCONCEPTOS.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        TotDiasCasinoReal = mPERIODO.Dias

                        ExentoConcepto = 0.0
                        ' Total is cleared first. For other companies, and for exits through
                        ' salir, Total stays 0 while Exento and Gravado keep their previous
                        ' values.
                        .Item("13").Total = ExentoConcepto

                        If mTRABAJADOR.ClaveCompania.Trim = "001" Or mTRABAJADOR.ClaveCompania.Trim = "002" Or mTRABAJADOR.ClaveCompania.Trim = "003" _
                        Or mTRABAJADOR.ClaveCompania.Trim = "004" Or mTRABAJADOR.ClaveCompania.Trim = "005" Then
                            ' agregue para cuando te sea capturado el 13
                            If mCONCEPTOS.Item("13").Capturado Then
                                ' A nonzero Cap1 is used as the amount directly. With Cap1 zero,
                                ' Cap3 = 1 asks for the computed amount, and any other Cap3 forces
                                ' zero. A concept that is not captured always gets the computed
                                ' amount.
                                If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                                    ExentoConcepto = mCONCEPTOS.Item("13").Total
                                Else
                                    If mCONCEPTOS.Item("13").Cap3 = 1 Then
                                        bSumalo = True
                                    Else
                                        ExentoConcepto = 0
                                        mCONCEPTOS.Item("13").Total = ExentoConcepto
                                    End If
                                End If
                            Else
                                bSumalo = True
                            End If
                            If bSumalo = True Then
                                ' Single quotes in the worker key are doubled so the DataTable
                                ' filter expression stays valid. Only the first matching row's
                                ' COMP_EJECUTIVA flag is read, and DBNull counts as False.
                                Dim fILAsss() As System.Data.DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & "'")

                                Dim bCompEjecutiva As Boolean = False

                                If fILAsss.Length > 0 Then

                                    bCompEjecutiva = IIf(Not IsDBNull(fILAsss(0)("COMP_EJECUTIVA")), fILAsss(0)("COMP_EJECUTIVA"), False)

                                End If

                                If bCompEjecutiva = True Then

                                    ' Commas are wrapped around both the parameter list and the
                                    ' key, and spaces are removed from the list, so only whole
                                    ' entries match. A blank department or position key is never
                                    ' looked up. A match jumps to salir and skips the Exento and
                                    ' Gravado assignments.
                                    If mTRABAJADOR.ClaveDepartamento.Trim() <> "" AndAlso InStr("," & gPARAMS02.NoPagaFondoDepto.Replace(" ", "") & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim() & ",") > 0 Then GoTo salir


                                    If mTRABAJADOR.ClavePuesto.Trim() <> "" AndAlso InStr("," & gPARAMS02.NoPagaFondoPuesto.Replace(" ", "") & ",", "," & mTRABAJADOR.ClavePuesto.Trim() & ",") > 0 Then GoTo salir

                                    TotDiasPart = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total

                                    TotDiasFaltTrab = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPEND").Total

                                    TotDiasFICTCasinoPag = .Item("DAUS").Total


                                    ' The participating days are DVIG plus DVAC, DIASC and DPEND,
                                    ' minus the DAUS days, plus DIASO. This replaces the sum
                                    ' computed just above it. A negative result is clamped to 0.
                                    TotDiasPart = .Item("DVIG").Total + TotDiasFaltTrab - TotDiasFICTCasinoPag

                                    TotDiasPart += .Item("DIASO").Total


                                    If TotDiasPart <= 0.0 Then TotDiasPart = 0.0

                                    ' The expression reduces to base * 1.3 * days. For example,
                                    ' with a base of 100 and 15 days the cap is 1950. A
                                    ' SueldoDiario of 1200 gives 1200 * 0.13 * 15 = 2340, which is
                                    ' capped to 1950. A SueldoDiario of 800 gives 1560, which is
                                    ' paid as is.
                                    PgoCompEjecutMax = xEXEN * 10 * 30 * x13FACTOR / 30 * TotDiasPart

                                    ExentoConcepto = mTRABAJADOR.SueldoDiario * x13FACTOR * TotDiasPart

                                    If ExentoConcepto > PgoCompEjecutMax Then ExentoConcepto = PgoCompEjecutMax

                                    ' Cap2 keeps a copy of the computed amount alongside Total.
                                    .Item("13").Cap2 = ExentoConcepto

                                    .Item("13").Total = ExentoConcepto

                                End If
                            End If

                            .Item("13").Exento = 0
                            ' The variable named ExentoConcepto holds the payment itself here, so
                            ' Gravado equals the whole amount and Exento is 0.
                            .Item("13").Gravado = ExentoConcepto
                        End If
                    End With
                End With
            End With
salir:
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The second executive compensation concept is the captured amount, fully taxable and added to
    ''' PGR1.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
        End Try
    End Function

    ''' <summary>
    ''' Unlike the neighbouring concepts, 14 uses a nonzero Cap1 rather than the Capturado flag to
    ''' replace Total. A zero Cap1 keeps the previous Total.
    ''' </summary>
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Double shifts are paid as Cap1 shifts at twice the daily salary, plus the extra amount in
    ''' Cap2. For example, SueldoDiario 400, Cap1 1.5 and Cap2 100 give 1200 + 100 = 1300, all of it
    ''' taxable.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2.0)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2.0)
                End If
                ' Cap2 is added in both branches, so a captured concept with Cap1 zero still pays
                ' Cap2.
                .Item("15").Total += .Item("15").Cap2
                .Item("PGR1").Total += .Item("15").Total

                .Item("15").Exento = 0.0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is read as days at the daily salary, and Cap2 as a direct amount when Cap1 is zero. The
    ''' result is fully exempt and is not added to PGR1.
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTrabajador
                With mCONCEPTOS
                    ' When 16 is not captured, the existing Total is kept and still marked fully
                    ' exempt.
                    If .Item("16").Capturado Then
                        If .Item("16").Cap1 <> 0 Then
                            .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
                        Else
                            .Item("16").Total = .Item("16").Cap2
                        End If

                    End If

                    .Item("16").Exento = .Item("16").Total
                    .Item("16").Gravado = 0
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When 16A is captured, Total is reset to Cap1. Cap2 is then always added, so an uncaptured
    ''' concept adds Cap2 on top of whatever Total it already held.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("16A").Capturado Then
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
    ''' Same pattern as 16A: Total is the captured Cap1 plus Cap2, added to PGR1 and fully taxable.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as 16A: Total is the captured Cap1 plus Cap2, added to PGR1 and fully taxable.
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
        End Try
    End Function

    ''' <summary>
    ''' A worked holiday pays Cap1 days at double salary plus Cap2. Half of that is exempt, capped
    ''' at five days of the base when Cap1 is below 2 and ten days otherwise. For example, with a
    ''' base of 100 and SueldoDiario 400: Cap1 1 gives 800, and half of it, 400, is exempt. Cap1 3
    ''' gives 2400, and half of it, 1200, exceeds 1000, so Exento is 1000 and Gravado is 1400.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    Dim ExentoConcepto As Double = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Total is always recomputed from Cap1 and Cap2, whatever the Capturado flag
                    ' says.
                    .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2.0 + .Item("17").Cap2
                    .Item("PGR1").Total += .Item("17").Total

                    .Item("17").Exento = 0
                    If .Item("17").Cap1 < 2.0 Then
                        If .Item("17").Total / 2.0 > ExentoConcepto * 5.0 Then
                            .Item("17").Exento = ExentoConcepto * 5.0
                        Else
                            .Item("17").Exento = .Item("17").Total / 2.0
                        End If
                    Else
                        If .Item("17").Total / 2.0 > ExentoConcepto * 10.0 Then
                            .Item("17").Exento = ExentoConcepto * 10.0
                        Else
                            .Item("17").Exento = .Item("17").Total / 2.0
                        End If
                    End If

                    ' EX17 is assigned rather than accumulated, so it holds only this concept's
                    ' exemption. 10C later reads 17's Exento through its own item.
                    .Item("EX17").Total = .Item("17").Exento

                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A worked rest day follows the same rule as concept 17: Cap1 days at double salary plus Cap2,
    ''' half exempt, capped at five base days below 2 days and ten base days from 2 days on.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    Dim ExentoConcepto As Double = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2.0 + .Item("18").Cap2
                    .Item("PGR1").Total += .Item("18").Total

                    .Item("18").Exento = 0
                    If .Item("18").Cap1 < 2.0 Then
                        If .Item("18").Total / 2.0 > ExentoConcepto * 5.0 Then
                            .Item("18").Exento = ExentoConcepto * 5.0
                        Else
                            .Item("18").Exento = .Item("18").Total / 2.0
                        End If
                    Else
                        If .Item("18").Total / 2.0 > ExentoConcepto * 10.0 Then
                            .Item("18").Exento = ExentoConcepto * 10.0
                        Else
                            .Item("18").Exento = .Item("18").Total / 2.0
                        End If
                    End If

                    ' EX18 is overwritten rather than added to. The exempt amount on item 18 is
                    ' also counted against the cap in the 10C routine.
                    .Item("EX18").Total = .Item("18").Exento

                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The Sunday premium is days times the daily salary times the PrimaDominical parameter. It is
    ''' exempt up to one day of the base per Sunday. For example, SueldoDiario 400, Cap2 2 and a
    ''' rate of 0.25 give 200. With a base of 100 the cap is 200, so all 200 is exempt.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    ' The routine runs when either day count is nonzero or the concept is
                    ' captured. If it is captured with both counts zero, neither branch matches
                    ' and nothing changes.
                    If Not (.Item("19").Cap1 = 0 And .Item("19").Cap2 = 0) Or .Item("19").Capturado = True Then
                        Dim ExentoConcepto As Double
                        ' Cap2 takes precedence. When it is nonzero, Cap1 and all the exclusion
                        ' checks below are ignored.
                        If .Item("19").Cap2 <> 0 Then
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            ExentoConcepto = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            ' The exemption cap scales with the same day count used for the
                            ' amount, so the cap grows with the number of Sundays paid.
                            If .Item("19").Total > ExentoConcepto * .Item("19").Cap2 Then
                                .Item("EX19").Total = ExentoConcepto * .Item("19").Cap2
                                .Item("19").Exento = ExentoConcepto * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        ElseIf .Item("19").Cap1 <> 0 Then
                            ' evita que cuando este capturado se paguen dias festivos que  
                            ' en la relacion del laudo no corresponden pagarse 

                            ' cap1 laboro
                            'cap2 descanso
                            'cap3 festivo de descanso
                            'cap4 festivo laborado
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then .Item("19").Capturado = False : GoTo salir
                            ' InStr returns a position, and any nonzero position counts as True.
                            ' Unlike the 13 routine, the parameter list is not wrapped in commas,
                            ' so an entry matches only where the stored list itself has commas on
                            ' both sides of it.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then .Item("19").Capturado = False : GoTo salir
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then .Item("19").Capturado = False : GoTo salir

                            ' como esta la relacion con el laudo si cuando laboran un festivo los domingos 
                            ' se les paga la prima domninical 
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                ' Workers whose rest day is Sunday get no premium on this path.
                                ' Capturado is cleared and the amounts already on the item are
                                ' left as they were.
                                .Item("19").Capturado = False
                                GoTo salir
                            End If

                            ' On this path Cap1 supplies the days, and the cap is applied in the
                            ' same way as in the Cap2 branch.
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            ExentoConcepto = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            If .Item("19").Total > ExentoConcepto * .Item("19").Cap1 Then
                                .Item("EX19").Total = ExentoConcepto * .Item("19").Cap1
                                .Item("19").Exento = ExentoConcepto * .Item("19").Cap1
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        End If
                    End If
                End With
            End With
' All the exclusion jumps land here, skipping the premium calculation while leaving Capturado set
' to False.
salir:
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

End Class
