' Computes the earnings lines of a payroll for one worker and one period, working on a shared
' collection of concepts keyed by short codes such as "01", "02A" or "PGR1". Each p_ function
' handles one code. When the concept is flagged Capturado, it takes the typed-in Cap1, Cap2 or
' Cap3 values; otherwise it derives the value from other concepts, the worker's SueldoDiario or
' SueldoMensual, global parameters in gPARAMS02, or a database query. Several functions write day
' counters or totals that other functions later read, so the order in which a caller runs them
' changes the result. The salary, fee, commission and extra-room functions also add their totals
' into PGR1 with +=.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.DATOS
Imports System.Windows.Forms

Partial Public Class CLS_DRATEREL
    Implements I_FORMULARIO

    Dim OPERACION As String

    ''' <summary>
    ''' Sets the Total of concept "01". A captured day count is paid at SueldoDiario. A captured
    ''' Cap2 is taken as a ready amount. If nothing is captured, the days come from DVIG.Total, and
    ''' the effective-date salary rules may replace the daily-rate result. modo matters only in that
    ''' last case. The function then adds the result into PGR1.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String) As Object

        Try


            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO



            ' Within the captured branch the first non-zero field wins: Cap1 is read as days, Cap2
            ' as an amount. Cap3 is not consulted here. When both are zero, Total is 0.
            If CONCEPTOS.Item("01").Capturado = True Then

                If CONCEPTOS.Item("01").Cap1 <> 0 Then

                    ' DNOM is overwritten rather than accumulated here. p_02_SeptimoDia adds its
                    ' captured days to DNOM with +=, so the final DNOM depends on which of the two
                    ' runs first.
                    CONCEPTOS.Item("DNOM").Total = CONCEPTOS.Item("01").Cap1
                    CONCEPTOS.Item("01").Total = (TRABAJADOR.SueldoDiario * CONCEPTOS.Item("01").Cap1) 'EXISTE EN LOS DIAS NORMALES SE LE PAGA AL TRABAJADOR ENTONCES SE DEJA PARA QUE APAREZCA EN LA HOJA ADICIONAL

                ElseIf CONCEPTOS.Item("01").Cap2 <> 0 Then
                    CONCEPTOS.Item("01").Total = CONCEPTOS.Item("01").Cap2
                Else
                    CONCEPTOS.Item("01").Total = 0
                End If
            Else
                ' When DVIG itself was captured, its Total is used directly as the day count, and
                ' the effective-date check below is skipped.
                If CONCEPTOS.Item("DVIG").Capturado Then
                    CONCEPTOS.Item("01").Cap1 = CONCEPTOS.Item("DVIG").Total
                    CONCEPTOS.Item("01").Total = TRABAJADOR.SueldoDiario * CONCEPTOS.Item("01").Cap1
                Else
                    ' Cap1 gets DVIG.Total even on this path, so the day count shown with the
                    ' concept stays the same whichever way Total is later computed.
                    CONCEPTOS.Item("01").Cap1 = CONCEPTOS.Item("DVIG").Total
                    ' The basic kardex is loaded before the effective-date validation, which runs
                    ' on the same worker object on the next line.
                    TRABAJADOR.LoadKardexBasico()

                    ' VB's And does not short-circuit, so GetValidaSueldosVigenciaMovimiento is
                    ' called even when modo is not "N". The effective-date amount is used only
                    ' when both sides are True.
                    If TRABAJADOR.GetValidaSueldosVigenciaMovimiento(TRABAJADOR.ClaveCompania.Trim(), PERIODO.TipoNomina.ToString.Trim()) And modo = "N" Then
                        TRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(TRABAJADOR, PERIODO.TipoNomina.ToString.Trim())
                        ' Total takes vig_sueldo_diario as it stands after the call above. Unlike
                        ' the other paths, it is not multiplied by Cap1.
                        CONCEPTOS.Item("01").Total = TRABAJADOR.vig_sueldo_diario

                    Else
                        ' Example: SueldoDiario 300 and DVIG.Total 7 give Cap1 = 7 and Total =
                        ' 2100.
                        CONCEPTOS.Item("01").Total = TRABAJADOR.SueldoDiario * CONCEPTOS.Item("01").Cap1

                    End If

                End If
            End If

            ' With Exento fixed at 0, the whole Total becomes Gravado, so 2100 in gives Gravado
            ' 2100.
            CONCEPTOS.Item("01").Exento = 0
            CONCEPTOS.Item("01").Gravado = (CONCEPTOS.Item("01").Total - CONCEPTOS.Item("01").Exento)
            ' PGR1 is accumulated, not assigned. Each call adds Total again, so running this twice
            ' in one pass counts the salary twice.
            CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("01").Total
        Catch ex As Exception
            ' Errors are only shown in a message box and then swallowed. Concepts already changed
            ' before the failing line keep their new values, and the caller continues.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept "01A" to either the captured Cap1 amount or the worker's full SueldoMensual,
    ''' with no proration by days. It then adds that amount into PGR1.
    ''' </summary>
    Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR

            If CONCEPTOS.Item("01A").Capturado = True Then
                ' The captured Cap1 is read as an amount here, not as days. Cap2 and Cap3 are
                ' ignored.
                CONCEPTOS.Item("01A").Total = CONCEPTOS.Item("01A").Cap1
            Else
                CONCEPTOS.Item("01A").Total = TRABAJADOR.SueldoMensual
            End If

            ' PGR1 is added to before Exento and Gravado are set. Gravado does not feed into PGR1,
            ' so the order does not change the sum.
            CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("01A").Total

            CONCEPTOS.Item("01A").Exento = 0
            CONCEPTOS.Item("01A").Gravado = (CONCEPTOS.Item("01A").Total - CONCEPTOS.Item("01A").Exento)
        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "01B" has no derived value. Only a captured Cap1 sets its Total.
    ''' </summary>
    Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS

            ' When the concept is not captured, Total is left at whatever it already held, and
            ' that value is still added into PGR1 below.
            If CONCEPTOS.Item("01B").Capturado = True Then
                CONCEPTOS.Item("01B").Total = CONCEPTOS.Item("01B").Cap1
            End If


            ' Like "01" and "01A", this amount is accumulated into PGR1 with +=.
            CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("01B").Total

            CONCEPTOS.Item("01B").Exento = 0
            CONCEPTOS.Item("01B").Gravado = (CONCEPTOS.Item("01B").Total - CONCEPTOS.Item("01B").Exento)
        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try
    End Function

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            Dim CONCEPTO As CLS_CONCEPTO
            ' Pays concept "02" as days times SueldoDiario. Unlike the "01" functions, it does not
            ' add anything into PGR1.
            CONCEPTO = mCONCEPTOS.Item("02")

            If CONCEPTO.Capturado = True Then                      ' 0924
                ' In the captured case Cap1 is days and Cap2 or Cap3 are ready amounts, checked in
                ' that order. Cap1 = 1 at SueldoDiario 300 gives Total 300.
                If CONCEPTO.Cap1 <> 0 Then                            ' 0924
                    CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario ' 0924
                    ' Captured days are added onto DNOM, which p_01_Sueldo may already have set
                    ' from its own captured days.
                    mCONCEPTOS.Item("DNOM").Total += CONCEPTO.Cap1   ' 0924   ' 0924
                    ' SEPD.Total is overwritten with the captured days. This is the same field
                    ' that the non-captured path reads when PagoVigencia is not "NO".
                    mCONCEPTOS.Item("SEPD").Total = CONCEPTO.Cap1 ' 0924
                ElseIf CONCEPTO.Cap2 <> 0 Then                        ' 0924
                    CONCEPTO.Total = CONCEPTO.Cap2                    ' 0924
                ElseIf CONCEPTO.Cap3 <> 0 Then                        ' 0924

                    CONCEPTO.Total = CONCEPTO.Cap3                    ' 0924
                Else                                                  ' 0924
                    CONCEPTO.Total = 0                                ' 0924
                End If                                                ' 0924
            Else                                                      ' 0924
                'Entra al calculo normal
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' The PagoVigencia parameter decides the day source. "NO" takes SEPD.Cap1, and
                    ' any other value, including an empty one, takes SEPD.Total.
                    CONCEPTO.Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                Else
                    CONCEPTO.Cap1 = mCONCEPTOS.Item("SEPD").Total
                End If


                ' Example: SEPD gives 1 day and SueldoDiario is 300, so Total = 300.
                CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
            End If


            ' All of "02" is recorded as taxable, with Exento at 0.
            mCONCEPTOS.Item("02").Exento = 0
            mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento

        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the negative deduction for concept "02A" from days held in DIASF. This function and
    ''' the "02B" through "02J" functions below share one pattern. A captured Cap1 is taken as days,
    ''' stored into the matching day-counter concept, and priced at SueldoDiario with the sign
    ''' flipped. Cap2 or Cap3 are used as entered, with no sign change. Without capture, the
    ''' counter's Total is copied back into Cap1 and priced the same way.
    ''' </summary>
    Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim CONCEPTO As CLS_CONCEPTO

            CONCEPTO = mCONCEPTOS.Item("02A")

            If CONCEPTO.Capturado = True Then
                If CONCEPTO.Cap1 <> 0 Then
                    ' Captured days overwrite the DIASF counter, so a later non-captured run reads
                    ' those same days back.
                    mCONCEPTOS.Item("DIASF").Total = CONCEPTO.Cap1
                    ' Example: 2 days at SueldoDiario 250 give Total = -500.
                    CONCEPTO.Total = (CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                ' On this path Cap1 mirrors the counter, so the days shown always match the amount
                ' charged.
                CONCEPTO.Cap1 = mCONCEPTOS.Item("DIASF").Total
                If mCONCEPTOS.Item("DIASF").Total >= 15 Then
                    CONCEPTO.Total = (mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario) * -1
                Else
                    CONCEPTO.Total = (mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
            End If

            CONCEPTO.Exento = 0
            ' Gravado is also negative, which lowers the taxable amount by the deducted days.
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as "02A", with the DINCAP counter. Days are priced at SueldoDiario and stored
    ''' as a negative Total.
    ''' </summary>
    Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim CONCEPTO As CLS_CONCEPTO

            CONCEPTO = mCONCEPTOS.Item("02B")

            If CONCEPTO.Capturado = True Then
                If CONCEPTO.Cap1 <> 0 Then
                    ' A captured day count replaces DINCAP.Total. The non-captured path reads that
                    ' same field.
                    mCONCEPTOS.Item("DINCAP").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = (CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                ' Example: DINCAP.Total 3 at SueldoDiario 200 gives Cap1 = 3 and Total = -600.
                CONCEPTO.Cap1 = mCONCEPTOS.Item("DINCAP").Total
                CONCEPTO.Total = (mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario) * -1
            End If

            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as "02A", with the DIASM counter. The result is a negative deduction, unless
    ''' Cap2 or Cap3 are captured as positive amounts.
    ''' </summary>
    Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim CONCEPTO As CLS_CONCEPTO

            CONCEPTO = mCONCEPTOS.Item("02C")

            If CONCEPTO.Capturado = True Then
                If CONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASM").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = (CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                ' DIASM.Total supplies both the displayed days and the deduction. When it is 0,
                ' Total and Gravado are 0.
                CONCEPTO.Cap1 = mCONCEPTOS.Item("DIASM").Total
                CONCEPTO.Total = (mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario) * -1
            End If

            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as "02A", with the DIAST counter. Captured days overwrite DIAST.Total, and
    ''' non-captured runs read it back.
    ''' </summary>
    Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim CONCEPTO As CLS_CONCEPTO

            CONCEPTO = mCONCEPTOS.Item("02D")

            If CONCEPTO.Capturado = True Then
                If CONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIAST").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = (CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                CONCEPTO.Cap1 = mCONCEPTOS.Item("DIAST").Total
                ' Example: DIAST.Total 4 at SueldoDiario 150 gives Total = -600.
                CONCEPTO.Total = (mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario) * -1
            End If

            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same pattern as "02A", with the DIASO counter. Days are priced at SueldoDiario and stored
    ''' with a negative sign.
    ''' </summary>
    Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim CONCEPTO As CLS_CONCEPTO

            CONCEPTO = mCONCEPTOS.Item("02E")

            If CONCEPTO.Capturado = True Then
                If CONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASO").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = (CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                CONCEPTO.Cap1 = mCONCEPTOS.Item("DIASO").Total
                ' Example: DIASO.Total 1 at SueldoDiario 400 gives Total = -400.
                CONCEPTO.Total = (mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario) * -1
            End If

            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same pattern as "02A", with the DIASP counter. A captured Cap1 is days, while Cap2 or Cap3
    ''' are amounts used as entered.
    ''' </summary>
    Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim CONCEPTO As CLS_CONCEPTO

            CONCEPTO = mCONCEPTOS.Item("02F")

            If CONCEPTO.Capturado = True Then
                If CONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASP").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = (CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                CONCEPTO.Cap1 = mCONCEPTOS.Item("DIASP").Total
                ' Example: DIASP.Total 2 at SueldoDiario 180 gives Total = -360.
                CONCEPTO.Total = (mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario) * -1
            End If

            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as "02A", with the DIASR counter. Each unit in the counter is charged one full
    ''' SueldoDiario.
    ''' </summary>
    Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim CONCEPTO As CLS_CONCEPTO

            CONCEPTO = mCONCEPTOS.Item("02G")

            If CONCEPTO.Capturado = True Then
                If CONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASR").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = (CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                CONCEPTO.Cap1 = mCONCEPTOS.Item("DIASR").Total
                ' Example: DIASR.Total 1.5 at SueldoDiario 200 gives Total = -300. A fractional
                ' count is priced proportionally.
                CONCEPTO.Total = (mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario) * -1
            End If

            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as "02A", with the DIASS counter. Captured days replace DIASS.Total before they
    ''' are priced.
    ''' </summary>
    Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim CONCEPTO As CLS_CONCEPTO

            CONCEPTO = mCONCEPTOS.Item("02H")

            If CONCEPTO.Capturado = True Then
                If CONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASS").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = (CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                CONCEPTO.Cap1 = mCONCEPTOS.Item("DIASS").Total
                ' Example: DIASS.Total 3 at SueldoDiario 220 gives Total = -660.
                CONCEPTO.Total = (mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario) * -1
            End If

            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured days and days taken from DIASC both give a positive Total. For example,
    ''' 2 days at SueldoDiario 300 give +600 whether captured or computed.
    ''' </summary>
    Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' Follows the "02A" layout but reads and writes the DIASC counter. Captured Cap2 or Cap3
        ' override the day-based amount.
        Try
            Dim CONCEPTO As CLS_CONCEPTO

            CONCEPTO = mCONCEPTOS.Item("02I")

            If CONCEPTO.Capturado = True Then
                If CONCEPTO.Cap1 <> 0 Then
                    ' Captured days are stored in DIASC the same way as for the deduction
                    ' concepts.
                    mCONCEPTOS.Item("DIASC").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = (CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario)
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                CONCEPTO.Cap1 = mCONCEPTOS.Item("DIASC").Total
                CONCEPTO.Total = (mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario)
            End If
            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays concept "02P". A captured Cap1 is taken directly as the amount, not as days, and Cap2
    ''' and Cap3 are ignored. Without capture, the days in DPXP are paid at SueldoDiario as a
    ''' positive Total.
    ''' </summary>
    Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim CONCEPTO As CLS_CONCEPTO

            CONCEPTO = mCONCEPTOS.Item("02P")

            If CONCEPTO.Capturado = True Then
                If CONCEPTO.Cap1 <> 0 Then
                    ' Nothing is written back to DPXP here, unlike the day-based concepts above.
                    CONCEPTO.Total = CONCEPTO.Cap1
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                CONCEPTO.Cap1 = mCONCEPTOS.Item("DPXP").Total
                ' Example: DPXP.Total 5 at SueldoDiario 300 gives Cap1 = 5 and Total = 1500.
                CONCEPTO.Total = (mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario)
            End If

            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as "02A", with the DIASX counter. Days are priced at SueldoDiario and stored as
    ''' a negative Total.
    ''' </summary>
    Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim CONCEPTO As CLS_CONCEPTO

            CONCEPTO = mCONCEPTOS.Item("02J")

            If CONCEPTO.Capturado = True Then
                If CONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASX").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = (CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                CONCEPTO.Cap1 = mCONCEPTOS.Item("DIASX").Total
                ' Example: DIASX.Total 2 at SueldoDiario 350 gives Total = -700.
                CONCEPTO.Total = (mCONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario) * -1
            End If

            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS


            ' There is no Capturado check here. The first non-zero of Cap1, Cap2 or Cap3 becomes
            ' Total, in that order. If all three are zero, Total keeps its previous value, and
            ' that value is still added into PGR1.
            If CONCEPTOS.Item("03").Cap1 <> 0 Then
                CONCEPTOS.Item("03").Total = CONCEPTOS.Item("03").Cap1
            ElseIf CONCEPTOS.Item("03").Cap2 <> 0 Then
                CONCEPTOS.Item("03").Total = CONCEPTOS.Item("03").Cap2
            ElseIf CONCEPTOS.Item("03").Cap3 <> 0 Then
                CONCEPTOS.Item("03").Total = CONCEPTOS.Item("03").Cap3
            End If

            ' Commissions are accumulated into PGR1 along with the "01" functions and "04".
            CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("03").Total

            CONCEPTOS.Item("03").Exento = 0
            CONCEPTOS.Item("03").Gravado = (CONCEPTOS.Item("03").Total - CONCEPTOS.Item("03").Exento)

        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function


    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Cuartos Extras
    Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' dtsDATOS is declared outside the Try, so it exists before any call is made. A captured
        ' concept never runs the query.
        Dim dtsDATOS As New DataTable

        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            'CALCULAR LOS CUARTOS EXTRAS      Cambio 01  

            Dim drAUX As DataRow
            Dim Costo As Double = 0D
            Dim cuartos As Integer = 0

            ' Total is cleared first, so a query that returns Nothing leaves "04" at 0 rather than
            ' at a stale amount.
            CONCEPTOS.Item("04").Total = 0D


            '     CALCULOS CUARTOS EXTRAS AQUI

            If CONCEPTOS.Item("04").Capturado = True Then
                ' Example: Cap1 = 3 rooms at a CuartosExtras rate of 150, plus Cap2 = 50, gives
                ' Total = 500. Cap2 acts as an extra amount on top.
                CONCEPTOS.Item("04").Total = CONCEPTOS.Item("04").Cap1 * gPARAMS02.CuartosExtras
                CONCEPTOS.Item("04").Total += CONCEPTOS.Item("04").Cap2
            Else
                ' The query is bounded by the worker's company and key and by the period's start
                ' and end dates. It also receives the CuartosExtras rate and the upper-cased form
                ' key.
                dtsDATOS = CLS_CALCULO.CalculoCuartosExtras(TRABAJADOR.ClaveCompania.Trim, TRABAJADOR.Clave.Trim, PERIODO.FechaInicial, PERIODO.FechaFinal,
                                                            gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)
                If dtsDATOS IsNot Nothing Then
                    If dtsDATOS.Rows.Count > 0 Then
                        drAUX = dtsDATOS.Rows(0)
                        ' Only the first row is read. A DBNull COSTO_TOTAL or TOTAL_CUARTOS
                        ' becomes 0, so CDbl and CInt are never given DBNull.
                        Costo = CDbl(IIf(IsDBNull(drAUX.Item("COSTO_TOTAL")) = False, drAUX.Item("COSTO_TOTAL"), 0))
                        cuartos = CInt(IIf(IsDBNull(drAUX.Item("TOTAL_CUARTOS")) = False, drAUX.Item("TOTAL_CUARTOS"), 0))
                    End If
                    ' With an empty table, Costo and cuartos stay 0, so Cap1 and Total are both
                    ' set to 0. With a Nothing table, Cap1 is left untouched.
                    CONCEPTOS.Item("04").Cap1 = cuartos
                    CONCEPTOS.Item("04").Total = Costo
                End If
            End If


            ' The cost from either path is accumulated into PGR1 with +=, like the other earnings
            ' functions.
            CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("04").Total

            CONCEPTOS.Item("04").Exento = 0
            CONCEPTOS.Item("04").Gravado = (CONCEPTOS.Item("04").Total - CONCEPTOS.Item("04").Exento)

        Catch ex As Exception
            ' Errors are shown in a message box and then swallowed. The values already written
            ' before the failure remain.
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function



End Class
