' Payroll calculation steps for one worker and one period. Each method reads captured values (Cap1
' to Cap3 and the Capturado flag), worker fields and global tables, and writes Totals into the
' shared CLS_COLLECTION_CONCEPTOS, keyed by concept code. The methods are linked only through
' those totals. DVIG subtracts DVAC and DPXP; DAUS and DINCAP then lower DVIG; and c_49 and the
' provision methods read DVIG, DVAC, DPEND, DAUS and DINCAP, so the day methods have to run first.
' REDO splits TOTA and adds the remainder to DEDU, so it belongs after both are built. Every
' method catches its own exceptions, shows them in a MessageBox and returns normally, so the
' caller gets no signal that a step failed.
Imports System.Windows.Forms

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_TABLAS


Partial Public Class CLS_RALMEDOR

    Implements I_FORMULARIO
#Region "Implements"

    ''' <summary>
    ''' Sets the 65H total to the first nonzero capture among Cap1, Cap2 and Cap3, in that order,
    ''' without checking Capturado. Example: Cap1 0, Cap2 120 and Cap3 50 give a total of 120. When
    ''' all three are zero, the empty Else leaves the total as it was rather than resetting it to
    ''' zero.
    ''' </summary>
    Public Function d_65H_POBLADO_APOYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("65H").Cap1 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap1
                ElseIf .Item("65H").Cap2 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap2
                ElseIf .Item("65H").Cap3 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap3
                Else

                End If
            End With

        Catch ex As Exception
            ' The exception is shown and swallowed, so the function returns normally and 65H may
            ' keep its previous total.
            MessageBox.Show("d_65H_POBLADO_APOYO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Acts only when 65I is flagged Capturado. The total becomes Cap1, or zero when Cap1 is zero.
    ''' Cap2 and Cap3 are never consulted, and an uncaptured 65I keeps whatever total it already
    ''' had.
    ''' </summary>
    Public Function d_65I_CxC_HERRAMIENTAS_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("65I").Capturado Then
                    If .Item("65I").Cap1 <> 0 Then
                        .Item("65I").Total = .Item("65I").Cap1
                    Else
                        ' This explicit zero clears any earlier total for a captured concept with
                        ' an empty Cap1, unlike the Cap1-to-Cap3 methods, which leave it alone.
                        .Item("65I").Total = 0
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_65I_CxC_HERRAMIENTAS_TRAB_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the 65I rule to 65J: Capturado gates the update, and then Cap1 or zero becomes the
    ''' total.
    ''' </summary>
    Public Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("65J").Capturado Then
                    If .Item("65J").Cap1 <> 0 Then
                        .Item("65J").Total = .Item("65J").Cap1
                    Else
                        .Item("65J").Total = 0
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_65J_CxC_TURIBONOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' First nonzero of Cap1, Cap2 and Cap3 becomes the 66A total. A negative capture counts as
    ''' nonzero and is copied with its sign.
    ''' </summary>
    Public Function d_66A_CURSO_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("66A").Cap1 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap1
                ElseIf .Item("66A").Cap2 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap2
                ElseIf .Item("66A").Cap3 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap3
                Else

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_66A_CURSO_INGLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first-nonzero capture rule for 66B. With every capture at zero, the 66B total is not
    ''' touched.
    ''' </summary>
    Public Function d_66B_CURSO_FRANCES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("66B").Cap1 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap1
                ElseIf .Item("66B").Cap2 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap2
                ElseIf .Item("66B").Cap3 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap3
                Else

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_66B_CURSO_FRANCES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first-nonzero capture rule for 66C. Example: Cap1 0, Cap2 0, Cap3 75 gives 75.
    ''' </summary>
    Public Function d_66C_DESC_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("66C").Cap1 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap1
                ElseIf .Item("66C").Cap2 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap2
                ElseIf .Item("66C").Cap3 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap3
                Else

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_66C_DESC_CALZADO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first-nonzero capture rule for 67. Precedence is strict: with Cap1 -30 and Cap2 100 the
    ''' total is -30, because only an exact zero falls through to the next capture.
    ''' </summary>
    Public Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("67").Cap1 <> 0 Then
                    .Item("67").Total = .Item("67").Cap1
                ElseIf .Item("67").Cap2 <> 0 Then
                    .Item("67").Total = .Item("67").Cap2
                ElseIf .Item("67").Cap3 <> 0 Then
                    .Item("67").Total = .Item("67").Cap3
                Else

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_67_AJUSTE_SUELDO_NETO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first-nonzero capture rule for 68. The total is replaced, not added to, so a repeated
    ''' call gives the same result.
    ''' </summary>
    Public Function d_68_DESC_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("68").Cap1 <> 0 Then
                    .Item("68").Total = .Item("68").Cap1
                ElseIf .Item("68").Cap2 <> 0 Then
                    .Item("68").Total = .Item("68").Cap2
                ElseIf .Item("68").Cap3 <> 0 Then
                    .Item("68").Total = .Item("68").Cap3
                Else

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_68_DESC_VENTAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first-nonzero capture rule for 69. The worker and period arguments are not read.
    ''' </summary>
    Public Function d_69_OTROS_DESCUENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("69").Cap1 <> 0 Then
                    .Item("69").Total = .Item("69").Cap1
                ElseIf .Item("69").Cap2 <> 0 Then
                    .Item("69").Total = .Item("69").Cap2
                ElseIf .Item("69").Cap3 <> 0 Then
                    .Item("69").Total = .Item("69").Cap3
                Else

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_69_OTROS_DESCUENTOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For a captured 79, Cap1 is a quantity priced from the daily salary, Cap2 is a ready amount,
    ''' and neither set gives zero. An uncaptured 79 keeps its existing total.
    ''' </summary>
    Public Function d_79_HorasNoLaboradas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS.Item("79")
                If .Capturado Then
                    If .Cap1 <> 0.0 Then
                        ' Divides SueldoDiario by 8 and multiplies by Cap1. Example: SueldoDiario
                        ' 400 and Cap1 3 give 400 / 8 * 3 = 150.
                        .Total = (mTRABAJADOR.SueldoDiario / 8) * .Cap1
                    ElseIf .Cap2 <> 0.0 Then
                        ' Cap2 is used only when Cap1 is zero, and it is copied directly without
                        ' any salary factor.
                        .Total = .Cap2
                    Else
                        .Total = 0.0
                    End If
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("d_79_HorasNoLaboradas() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For workers whose trimmed, upper-cased TipoPago is "EFECTIVO", splits TOTA into a whole
    ''' amount and a cents remainder. Any other pay type leaves TOTA, REDO and DEDU unchanged. TOTA
    ''' must already be final when this runs.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with zero digits uses round-half-to-even. Example: TOTA 1234.56
                    ' becomes 1235, and 1234.50 becomes 1234.
                    Dim ImporteEntero As Double = Math.Round(.Item("TOTA").Total, 0)
                    ' The remainder is negative when TOTA was rounded up. Example: 1234.56 - 1235
                    ' = -0.44. Rounding it to 2 places removes floating-point noise from the
                    ' subtraction.
                    Dim ImporteDecimal As Double = .Item("TOTA").Total - ImporteEntero
                    ImporteDecimal = Math.Round(ImporteDecimal, 2)

                    .Item("REDO").Total = ImporteDecimal
                    .Item("TOTA").Total = ImporteEntero
                    ' DEDU takes the remainder so that it still accounts for what was moved out of
                    ' TOTA. A negative remainder such as -0.44 lowers DEDU by 0.44.
                    .Item("DEDU").Total += .Item("REDO").Total


                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums the concepts listed in gPARAMS02.ConceptosPrevisionSocial into 49 and splits it into
    ''' exempt and taxed parts. The cap is the minimum wage times the days from DVIG, DVAC and
    ''' DPEND, so those day totals must be computed first.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        With Me
            Try

                Dim vMAX_PS As Double
                Dim vConcepto As Object
                Dim SAlario_Minimo_Prop As Double

                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOS
                            ' The sum is stored in an Integer, so fractional day totals are
                            ' rounded to a whole number before the cap is computed.
                            Dim vDiasLaborados As Integer = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total
                            SAlario_Minimo_Prop = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * vDiasLaborados
                            ' Drops the cents of the proportional minimum, so the exempt cap is
                            ' always a whole amount.
                            SAlario_Minimo_Prop = Decimal.Truncate(SAlario_Minimo_Prop)
                            ' Adds each listed concept onto the current 49 total instead of
                            ' replacing it. A second call in the same calculation would add the
                            ' concepts again.
                            For Each vConcepto In gPARAMS02.ConceptosPrevisionSocial
                                .Item("49").Total += .Item(vConcepto).Total
                            Next
                            ' The exempt part is the smaller of 49 and the cap. Example: a minimum
                            ' of 200 for 15 days gives a cap of 3000; a 49 total of 3500 gives
                            ' EX49 3000 and a taxed part of 500.
                            vMAX_PS = IIf(.Item("49").Total <= SAlario_Minimo_Prop, .Item("49").Total, SAlario_Minimo_Prop)
                            .Item("EX49").Total = vMAX_PS
                            ' EXEN and PGR1 are accumulated, so they collect this exempt and taxed
                            ' part alongside whatever other methods add to them.
                            .Item("EXEN").Total += .Item("EX49").Total
                            .Item("PGR1").Total += .Item("49").Total - .Item("EX49").Total
                            .Item("49").Exento = vMAX_PS
                            .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                        End With
                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
            End Try
        End With
    End Function


    ''' <summary>
    ''' DVAC comes from the capture when it is captured, otherwise from the worker's DiasVacaciones.
    ''' A captured DVAC with Cap1 zero, or a worker value of zero or less, leaves the existing total
    ''' in place. DVIG reads this result, so this method must run before it.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim vDiasVacaciones As Integer

        With Me

            Try

                With mTRABAJADOR

                    With mCONCEPTOS

                        If .Item("DVAC").Capturado Then
                            If .Item("DVAC").Cap1 <> 0 Then
                                .Item("DVAC").Total = .Item("DVAC").Cap1
                            End If
                        Else
                            ' Taken from the worker only when the concept was not captured, so a
                            ' manual entry always overrides the worker's field.
                            vDiasVacaciones = mTRABAJADOR.DiasVacaciones
                            If vDiasVacaciones > 0 Then .Item("DVAC").Total = vDiasVacaciones
                        End If

                    End With


                End With


            Catch ex As Exception
                MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
            End Try

        End With
    End Function

    ''' <summary>
    ''' Counts paternity-leave days as one per matching row in gdtAUSENTISMOSc, unless DPXP was
    ''' captured; in that case Cap1 is used as is, even zero. DVIG subtracts this total, so this
    ''' method must run before it.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                         ByVal mPERIODO As CLS_PERIODO,
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR

                With mCONCEPTOS
                    With mPERIODO
                        Dim vDIAS As Integer = 0
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            Dim vSQL As String
                            Dim FI, FF As Date


                            ' A TipoCorteAusentismo of "A" counts absences between the period's
                            ' cut dates. Any other value uses the period's start and end dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FI = mPERIODO.FechaCorteInicial
                                FF = mPERIODO.FechaCorteFinal
                            Else
                                FI = mPERIODO.FechaInicial
                                FF = mPERIODO.FechaFinal
                            End If

                            ' When the worker's last movement falls inside the window, counting
                            ' starts from that date, so days before it are ignored. Example: a
                            ' window from the 1st to the 15th with a movement on the 10th counts
                            ' from the 10th.
                            If mTRABAJADOR.FechaUltimoMov >= FI And mTRABAJADOR.FechaUltimoMov <= FF Then
                                FI = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Matches the worker key, with single quotes doubled so the filter
                            ' expression stays valid, the fha194 date range (both ends inclusive,
                            ' formatted dd/MM/yyyy) and the type 'PP'.
                            vSQL = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "')" &
                                " and (fha194>='" & Format(FI, "dd/MM/yyyy") & "' and fha194<='" & Format(FF, "dd/MM/yyyy") & "')" &
                                " and (tipo ='PP')"

                            ' The number of rows is the day count, so each absence row stands for
                            ' one day and duplicate rows are each counted.
                            vDIAS = gdtAUSENTISMOSc.Select(vSQL).Length

                            ' Both Cap1 and Total receive the count, so readers of either field
                            ' see the same number.
                            mCONCEPTOS.Item("DPXP").Cap1 = vDIAS
                            mCONCEPTOS.Item("DPXP").Total = vDIAS

                        End If

                    End With


                End With

            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' DVIG takes Cap1 when it is nonzero or the concept is captured. Otherwise it is 15 when
    ''' concept 50 is captured, or else DiasTrabajados minus DVAC and DPXP. The result is floored at
    ''' zero. DVAC and DPXP must be computed before this method.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTB As CLS_TRABAJADORc

        With Me

            Try
                mTB = mTRABAJADOR
                With mTRABAJADOR
                    With mPERIODO

                        With mCONCEPTOS
                            ' Any nonzero Cap1 counts as a manual entry even without the Capturado
                            ' flag, and a captured zero forces DVIG to zero.
                            If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                                .Item("DVIG").Total = .Item("DVIG").Cap1
                            Else

                                If .Item("50").Capturado Then
                                    ' The fixed 15 ignores both the worker's days and the period
                                    ' length.
                                    .Item("DVIG").Total = 15
                                ElseIf gPARAMS02.PagoConfianza Then

                                    ' Every remaining branch, including both PagoConfianza
                                    ' sub-branches, computes the same expression. Example:
                                    ' DiasTrabajados 15, DVAC 3 and DPXP 2 give 10.
                                    If (mTRABAJADOR.TipoTrabajador.Trim = "CA" Or mTRABAJADOR.TipoTrabajador.Trim = "CAA") And mPERIODO.IsMesFin Then
                                        ' Si el Quincena es de Cierre de mes y Directa para los Confianza
                                        If mPERIODO.Dias >= 15 And mTRABAJADOR.DiasTrabajados > 15 Then
                                            .Item("DVIG").Total = (mTRABAJADOR.DiasTrabajados) - .Item("DVAC").Total - .Item("DPXP").Total
                                        Else
                                            .Item("DVIG").Total = (mTRABAJADOR.DiasTrabajados) - .Item("DVAC").Total - .Item("DPXP").Total
                                        End If
                                    Else
                                        .Item("DVIG").Total = (mTRABAJADOR.DiasTrabajados) - .Item("DVAC").Total - .Item("DPXP").Total
                                    End If

                                Else
                                    .Item("DVIG").Total = (mTRABAJADOR.DiasTrabajados) - .Item("DVAC").Total - .Item("DPXP").Total
                                End If
                            End If

                            ' The floor at zero applies only here. DAUS and DINCAP subtract from
                            ' DVIG later without re-applying it.
                            If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0

                        End With
                    End With
                End With


            Catch ex As Exception
                ' mTB is set before any other work inside the Try, so the worker key is available
                ' for the error message.
                MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTB.Clave.Trim & "): " & ex.Message)
            End Try

        End With
    End Function

    ''' <summary>
    ''' A manual DAUS adds its Cap1 to the worker's DiasAusentismo and takes only the Cap1 part out
    ''' of DVIG. Otherwise DAUS is the worker's value and DVIG is left unchanged. DVIG must already
    ''' be computed.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        With Me
            Try

                With mTRABAJADOR
                    With mCONCEPTOS
                        If .Item("DAUS").Cap1 <> 0 Or .Item("DAUS").Capturado Then
                            .Item("DAUS").Total = .Item("DAUS").Cap1 + mTRABAJADOR.DiasAusentismo
                            ' Example: Cap1 2 with a worker value of 1 gives DAUS 3, and DVIG goes
                            ' from 10 to 8. The result can go below zero because no floor is
                            ' applied here.
                            .Item("DVIG").Total = .Item("DVIG").Total - .Item("DAUS").Cap1
                        Else
                            .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                        End If
                    End With

                End With

            Catch ex As Exception
                MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
            End Try

        End With
    End Function

    ''' <summary>
    ''' Copies the worker's DiasDescanso into DDESC without checking any capture, so a captured
    ''' value is overwritten.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        With Me
            Try


                With mTRABAJADOR
                    With mCONCEPTOS
                        .Item("DDESC").Total = mTRABAJADOR.DiasDescanso
                    End With
                End With

            Catch ex As Exception
                MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
            End Try

        End With
    End Function

    ''' <summary>
    ''' A manual DINCAP uses Cap1 as the total and takes the same days out of DVIG. Otherwise the
    ''' total is the worker's DiasIncapacidad and DVIG is left as it is. DVIG must be computed
    ''' before this method.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                    ' Subtracting here is what keeps captured incapacity days from being paid as
                    ' worked days. DVIG is not floored afterwards.
                    .Item("DVIG").Total -= .Item("DINCAP").Cap1
                Else
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad

                End If

            End With


        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Builds the employer provision amounts from the newest rate row, the worker's integrated
    ''' salary and the period days less absences. PROIV, PROCV and PIMSP are overwritten rather than
    ''' accumulated. DAUS and DINCAP must be final before this runs.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With Me
            Try

                Dim vTOPE_APOYO_VACACIONES, vTOPE_CLASIFICACION,
                    vCUOTA_FIJA_PATRONAL, vEXCEDENTE_SALARIO_OBRERO, vTASA_PENSIONADOS_IMSS, vTASA_DCNNMP, vTASA_INSTITUCIONAL_INF,
                    vTasaRetiro, vPENSIONADOS, vRIESGO_TRABAJO, vTASAGUARDERIA, vTasaVejezPatronal,
                    vIMPORTE_EMR, vKMT_INFONAVIT As Double
                Dim vDiasProporcionales As Integer
                Dim vPERIODO As CLS_PERIODO = mPERIODO
                Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


                Dim rsPorcIMSS As DataRow()
                Dim rPorcIMSS As DataRow
                Dim vDiasAusentismo, vDiasAusentismoIncapacidad As Integer
                Dim rRegPatronal() As DataRow
                Dim rRegPatronal1 As DataRow
                Dim vIMPORTE_IMSS, vIMPORTE_INFONAVIT, vIMPORTE_CEyV,
                   vIMPORTE_RIESGO_TRABAJO, vIMPORTE_EYM_PATRON, vIMPORTE_GUARD,
                   vIMPORTE_VEJEZ_PAT, vIMPORTE_ACTUALIZACION_VEJEZ_PAT, vSUELDO_INTEGRADO As Double
                Dim vSUELDO_Minimo_GENERAL As Double

                vSUELDO_Minimo_GENERAL = gPARAMS02.SalarioMinimoDf
                ' Two thresholds derived from the general minimum wage: 25 times it for the
                ' capped-base branches and 3 times it for the excess-salary amount. Example: a
                ' minimum of 200 gives 5000 and 600.
                vTOPE_CLASIFICACION = vSUELDO_Minimo_GENERAL * 25
                vTOPE_APOYO_VACACIONES = vSUELDO_Minimo_GENERAL * 3
                ' Takes the newest rate row dated up to now, because the filter plus the
                ' descending sort puts it first. The current date is concatenated as text, so the
                ' comparison depends on how that text is parsed.
                rsPorcIMSS = dbPORCIMSS.Select("FECHA<='" & Now() & "'", "FECHA DESC")
                ' With no matching row, every rate stays zero and all the amounts below come out
                ' as zero.
                If rsPorcIMSS.Length > 0 Then
                    rPorcIMSS = rsPorcIMSS(0)
                    vCUOTA_FIJA_PATRONAL = rPorcIMSS.Item("cfp")
                    vEXCEDENTE_SALARIO_OBRERO = rPorcIMSS.Item("cpp")
                    vPENSIONADOS = rPorcIMSS.Item("pdp")
                    vTASA_PENSIONADOS_IMSS = rPorcIMSS.Item("crpp")
                    vTASA_INSTITUCIONAL_INF = rPorcIMSS.Item("ivp")
                    vTASAGUARDERIA = rPorcIMSS.Item("guard")
                    vKMT_INFONAVIT = rPorcIMSS.Item("ivst")
                    ' Only retiro, cvp and APINF are guarded against database nulls. The other
                    ' columns are assigned directly, so a null in one of them lands in the Catch.
                    vTasaRetiro = IIf(IsDBNull(rPorcIMSS.Item("retiro")), 0, rPorcIMSS.Item("retiro"))
                    vTasaVejezPatronal = IIf(IsDBNull(rPorcIMSS.Item("cvp")), 0, rPorcIMSS.Item("cvp"))
                    vTASA_DCNNMP = IIf(IsDBNull(rPorcIMSS.Item("APINF")), 0, rPorcIMSS.Item("APINF"))
                End If

                ' vDiasAusentismoIncapacidad receives the DAUS total and vDiasAusentismo the
                ' DINCAP total. Every amount subtracts vDiasAusentismo from the period days. Only
                ' the risk, guard, INFONAVIT-named and vejez amounts also subtract
                ' vDiasAusentismoIncapacidad.
                vDiasAusentismoIncapacidad = vCONCEPTOS.Item("DAUS").Total
                vDiasAusentismo = vCONCEPTOS.Item("DINCAP").Total
                ' The work-risk rate comes from the worker's first employer-registration row, or
                ' is zero when the worker has none.
                rRegPatronal = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Replace("'", "''") & "'")
                If rRegPatronal.Length > 0 Then
                    rRegPatronal1 = rRegPatronal(0)
                    vRIESGO_TRABAJO = rRegPatronal1("RIESGO_TRABAJO")
                Else
                    vRIESGO_TRABAJO = 0
                End If

                ' Based on the minimum wage, not the worker's salary. Example: minimum 200, 15
                ' days, no DINCAP and cfp 20 give 200 * 15 * 0.20 = 600.
                vIMPORTE_IMSS = vSUELDO_Minimo_GENERAL * (vPERIODO.Dias - vDiasAusentismo) * (vCUOTA_FIJA_PATRONAL / 100)

                ' Only the salary above three minimum wages is charged. Example: a threshold of
                ' 600 and SueldoIntegrado 800 give (800 - 600) * days * cpp / 100, and a salary of
                ' 600 or less gives zero.
                If mTRABAJADOR.SueldoIntegrado > vTOPE_APOYO_VACACIONES Then
                    vIMPORTE_CEyV = (mTRABAJADOR.SueldoIntegrado - vTOPE_APOYO_VACACIONES) * (vPERIODO.Dias - vDiasAusentismo) * (vEXCEDENTE_SALARIO_OBRERO / 100)
                Else
                    vIMPORTE_CEyV = 0.0
                End If

                vIMPORTE_EYM_PATRON = mTRABAJADOR.SueldoIntegrado * (vPERIODO.Dias - vDiasAusentismo) * (vPENSIONADOS / 100)
                vIMPORTE_EMR = mTRABAJADOR.SueldoIntegrado * (vPERIODO.Dias - vDiasAusentismo) * (vTASA_PENSIONADOS_IMSS / 100)
                ' Subtracts both day counts, so with 15 period days, 1 DINCAP day and 2 DAUS days,
                ' 12 days are charged.
                vIMPORTE_RIESGO_TRABAJO = mTRABAJADOR.SueldoIntegrado * (vPERIODO.Dias - (vDiasAusentismo + vDiasAusentismoIncapacidad)) * (vRIESGO_TRABAJO / 100)

                ' At or above 25 minimum wages, the base is the minimum wage times the ivst factor
                ' instead of the actual salary, which caps this amount for high earners.
                If mTRABAJADOR.SueldoIntegrado >= vTOPE_CLASIFICACION Then
                    vIMPORTE_INFONAVIT = vSUELDO_Minimo_GENERAL * vKMT_INFONAVIT * (vPERIODO.Dias - (vDiasAusentismo + vDiasAusentismoIncapacidad)) * (vTASA_INSTITUCIONAL_INF / 100)
                Else
                    vIMPORTE_INFONAVIT = mTRABAJADOR.SueldoIntegrado * (vPERIODO.Dias - (vDiasAusentismo + vDiasAusentismoIncapacidad)) * (vTASA_INSTITUCIONAL_INF / 100)
                End If

                vIMPORTE_GUARD = mTRABAJADOR.SueldoIntegrado * (vPERIODO.Dias - (vDiasAusentismo + vDiasAusentismoIncapacidad)) * (vTASAGUARDERIA / 100)

                ' Same capped-base rule as the amount above, applied with the cvp rate.
                If mTRABAJADOR.SueldoIntegrado >= vTOPE_CLASIFICACION Then
                    vIMPORTE_VEJEZ_PAT = vSUELDO_Minimo_GENERAL * vKMT_INFONAVIT * (vPERIODO.Dias - (vDiasAusentismo + vDiasAusentismoIncapacidad)) * (vTasaVejezPatronal / 100)
                    vDiasProporcionales = vCONCEPTOS.Item("DVIG").Total + vCONCEPTOS.Item("DVAC").Total + vCONCEPTOS.Item("DPEND").Total
                    vIMPORTE_ACTUALIZACION_VEJEZ_PAT = ((vTASA_DCNNMP / 100))
                Else
                    vIMPORTE_VEJEZ_PAT = mTRABAJADOR.SueldoIntegrado * (vPERIODO.Dias - (vDiasAusentismo + vDiasAusentismoIncapacidad)) * (vTasaVejezPatronal / 100)
                    vSUELDO_INTEGRADO = mTRABAJADOR.SueldoIntegrado
                    vDiasProporcionales = vCONCEPTOS.Item("DVIG").Total + vCONCEPTOS.Item("DVAC").Total + vCONCEPTOS.Item("DPEND").Total
                    vIMPORTE_ACTUALIZACION_VEJEZ_PAT = ((vTASA_DCNNMP / 100))
                End If


                ' PROIV and PROCV hold the INFONAVIT-named and vejez parts on their own, and PIMSP
                ' holds the sum of all eight amounts, those two included.
                vCONCEPTOS.Item("PROIV").Total = vIMPORTE_INFONAVIT
                vCONCEPTOS.Item("PROCV").Total = vIMPORTE_VEJEZ_PAT
                vCONCEPTOS.Item("PIMSP").Total = vIMPORTE_IMSS + vIMPORTE_CEyV + vIMPORTE_EYM_PATRON + vIMPORTE_EMR + vIMPORTE_RIESGO_TRABAJO + vIMPORTE_INFONAVIT + vIMPORTE_GUARD + vIMPORTE_VEJEZ_PAT

            Catch ex As Exception
                MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Provisions PINFP at a flat 5 percent of the integrated salary over the period days less the
    ''' DAUS total. It does not use the rate table or the minimum-wage cap, and DAUS must already be
    ''' final.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With Me
            Try
                Dim vDiasAusentismo As Integer


                With mTRABAJADOR

                    With mCONCEPTOS

                        vDiasAusentismo = .Item("DAUS").Total
                        ' Example: SueldoIntegrado 500, 15 period days and DAUS 1 give 500 * 14 *
                        ' 0.05 = 350. More absence days than period days give a negative
                        ' provision.
                        .Item("PINFP").Total = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - vDiasAusentismo) * (5 / 100))
                    End With

                End With


            Catch ex As Exception
                MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
            End Try
        End With
    End Function
#End Region

End Class
