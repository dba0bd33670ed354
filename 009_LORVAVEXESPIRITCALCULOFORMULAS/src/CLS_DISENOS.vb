' Computes one worker's salary and day-based earning and deduction concepts for a payroll period.
' Results are written into the shared concept collection, not into the return value. When a
' concept was captured, Cap1 is read as a count priced by the daily salary or a global rate, or
' Cap2/Cap3 as a fixed amount. Otherwise the count comes from a companion counter concept (DVIG,
' SEPD, DIASF and similar) and is copied into Cap1. Some methods also write those counters, so
' call order matters: p_02_SeptimoDia adds to the DNOM value that p_01_Sueldo sets.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_DISENOS
    Implements I_FORMULARIO
    Dim OPERACION As String

#Region "Percepciones"


    ''' <summary>
    ''' Prices concept 01 in three ways. If captured with Cap1, Cap1 is a day count: DNOM.Total is
    ''' set to it and Total is days times daily salary, e.g. 7 days at 300 gives 2100. If captured
    ''' with only Cap2, Cap2 is the amount. If 01 is not captured, the day count comes from
    ''' DVIG.Total. When DVIG itself was captured, those days are priced directly. Otherwise the
    ''' worker's kardex is loaded and, in mode N with salary-validity movements, the amount comes
    ''' from the validity routine.
    ''' </summary>
    Public Function p_01_Sueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, modo As String) As Object

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("01").Capturado = True Then
                            If .Item("01").Cap1 <> 0 Then
                                .Item("DNOM").Total = .Item("01").Cap1
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                            ElseIf .Item("01").Cap2 <> 0 Then
                                .Item("01").Total = .Item("01").Cap2
                            Else
                                .Item("01").Total = 0
                            End If
                        ' Both uncaptured paths copy DVIG.Total into Cap1 so the saved concept
                        ' shows the days paid; this path skips the kardex load and the validity
                        ' lookup entirely.
                        ElseIf .Item("DVIG").Capturado = True Then
                            .Item("01").Cap1 = .Item("DVIG").Total
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        Else
                            .Item("01").Cap1 = .Item("DVIG").Total
                            mTRABAJADOR.LoadKardexBasico()
                            ' And evaluates both operands, so the validity check runs even when
                            ' modo is not N; only its combination with mode N switches to
                            ' validity-based pricing.
                            If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim) And modo = "N" Then
                                mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim)
                                ' Taken as the concept total as is, without multiplying by the day
                                ' count in Cap1, so whatever the movement routine just left in
                                ' vig_sueldo_diario becomes the paid amount.
                                .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                            Else
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                            End If
                        End If
                        ' No part of this concept is exempt, so Gravado equals Total; the other
                        ' methods in this region end the same way.
                        .Item("01").Exento = 0
                        .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            ' The message names the method; the exception is not rethrown, so the caller proceeds
            ' with whatever values were set before the failure.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Contingency salary 01C: a captured Cap1 is taken as the amount itself, not as days.
    ''' Otherwise it is the global minimum wage times the days in DVIG.Total, e.g. 200 times 7 days
    ''' gives 1400. DVIG must already hold its days when this runs, since it is read directly from
    ''' the collection.
    ''' </summary>
    Public Function p_01C_Sueldo_Contingencia(mTRABAJADOR As CLS_TRABAJADORc,
                               mPERIODO As CLS_PERIODO,
                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               modo As String) As Object

        Try


            With mCONCEPTOS


                If mCONCEPTOS.Item("01C").Capturado = True Then
                    mCONCEPTOS.Item("01C").Total = mCONCEPTOS.Item("01C").Cap1
                Else
                    mCONCEPTOS.Item("01C").Total = gPARAMS02.SalarioMinimoDf * mCONCEPTOS.Item("DVIG").Total
                End If

                mCONCEPTOS.Item("01C").Exento = 0
                mCONCEPTOS.Item("01C").Gravado = mCONCEPTOS.Item("01C").Total - mCONCEPTOS.Item("01C").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_01C_Sueldo_Contingencia : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Seventh-day pay, concept 02. Captured Cap1 days are priced at the daily salary, added to
    ''' DNOM and stored as SEPD.Total; a captured Cap2 is a fixed amount. When not captured, days
    ''' come from SEPD, choosing Cap1 or Total by the PagoVigencia parameter, e.g. 1 day at 300
    ''' gives 300.
    ''' </summary>
    Public Function p_02_SeptimoDia(mTRABAJADOR As CLS_TRABAJADORc,
                               mPERIODO As CLS_PERIODO,
                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               mANUALES As CLS_COLLECTION_CONCEPTOS,
                               mSALDOS As CLS_SALDOS_COLLECTION,
                               mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS.Item("02")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' Adds to DNOM rather than replacing it, so days set by p_01_Sueldo are
                        ' kept; if p_01_Sueldo later takes its captured-days path, its plain
                        ' assignment would discard these days.
                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        mCONCEPTOS.Item("SEPD").Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                Else
                    ' Exactly NO reads SEPD.Cap1; any other value, including empty, reads
                    ' SEPD.Total.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If
            End With

            ' Set after the With block but on the same entry, so 02 ends like the other concepts
            ' with Gravado equal to Total.
            mCONCEPTOS.Item("02").Exento = 0
            mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Deduction 02A yields a negative amount from the days or amount entered. Captured Cap1 days
    ''' are written to DIASF.Total and priced negative, e.g. 2 days at 300 gives -600. A captured
    ''' Cap2 is taken as an amount and then forced negative. When not captured, the days come from
    ''' DIASF.Total. Concepts 02B to 02F repeat this shape with their own counter.
    ''' </summary>
    Public Function p_02A_FaltaInjust(mTRABAJADOR As CLS_TRABAJADORc,
                               mPERIODO As CLS_PERIODO,
                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               mANUALES As CLS_COLLECTION_CONCEPTOS,
                               mSALDOS As CLS_SALDOS_COLLECTION,
                               mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS.Item("02A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If

                    ' Forces a deduction whatever sign was typed: a Cap2 of 500 becomes -500,
                    ' while -500 stays as is.
                    If .Total > 0 Then
                        .Total = .Total * -1
                    End If
                Else
                    ' Cap1 is overwritten with the counter so the stored concept records the days
                    ' deducted.
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total
                    .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Deduction 02B (IncapEG) follows the same rules as 02A, with DINCAP as the day counter it
    ''' writes when captured and reads when not.
    ''' </summary>
    Public Function p_02B_IncapEG(mTRABAJADOR As CLS_TRABAJADORc,
                               mPERIODO As CLS_PERIODO,
                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               mANUALES As CLS_COLLECTION_CONCEPTOS,
                               mSALDOS As CLS_SALDOS_COLLECTION,
                               mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS.Item("02B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If

                    If .Total > 0 Then
                        .Total = .Total * -1
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                    .Total = mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Maternity incapacity deduction 02C is priced like 02A with DIASM as its day counter; a
    ''' captured Cap2 of 1000 ends as -1000.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(mTRABAJADOR As CLS_TRABAJADORc,
                               mPERIODO As CLS_PERIODO,
                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               mANUALES As CLS_COLLECTION_CONCEPTOS,
                               mSALDOS As CLS_SALDOS_COLLECTION,
                               mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS.Item("02C")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If

                    If .Total > 0 Then
                        .Total = .Total * -1
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASM").Total
                    .Total = mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Deduction 02D (IncapRT) follows the 02A rules with DIAST as the day counter, written on
    ''' capture and read otherwise.
    ''' </summary>
    Public Function p_02D_IncapRT(mTRABAJADOR As CLS_TRABAJADORc,
                               mPERIODO As CLS_PERIODO,
                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               mANUALES As CLS_COLLECTION_CONCEPTOS,
                               mSALDOS As CLS_SALDOS_COLLECTION,
                               mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS.Item("02D")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If

                    If .Total > 0 Then
                        .Total = .Total * -1
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIAST").Total
                    .Total = mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Deduction 02E follows the 02A pattern with DIASO as its counter; for example, 3 counted days
    ''' at a daily salary of 250 give -750.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(mTRABAJADOR As CLS_TRABAJADORc,
                              mPERIODO As CLS_PERIODO,
                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              mANUALES As CLS_COLLECTION_CONCEPTOS,
                              mSALDOS As CLS_SALDOS_COLLECTION,
                              mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS.Item("02E")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If

                    If .Total > 0 Then
                        .Total = .Total * -1
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASO").Total
                    .Total = mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Deduction 02F follows the 02A pattern with DIASP as its counter, so a captured Cap1 both
    ''' sets DIASP and prices the days negatively.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(mTRABAJADOR As CLS_TRABAJADORc,
                              mPERIODO As CLS_PERIODO,
                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              mANUALES As CLS_COLLECTION_CONCEPTOS,
                              mSALDOS As CLS_SALDOS_COLLECTION,
                              mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS.Item("02F")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If

                    If .Total > 0 Then
                        .Total = .Total * -1
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASP").Total
                    .Total = mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Deduction 02G (Retardos) combines three captured fields. Cap1 is an amount added as typed.
    ''' Cap2 is hours and Cap3 is minutes, both priced negative from a daily salary spread over
    ''' eight hours. With a daily salary of 400, Cap2 of 2 gives -100 and Cap3 of 30 gives -25, so
    ''' Total is -125 when Cap1 is zero. When not captured, DIASR.Total is read as days.
    ''' </summary>
    Public Function p_02G_Retardos(mTRABAJADOR As CLS_TRABAJADORc,
                              mPERIODO As CLS_PERIODO,
                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              mANUALES As CLS_COLLECTION_CONCEPTOS,
                              mSALDOS As CLS_SALDOS_COLLECTION,
                              mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS.Item("02G")
                If .Capturado Then
                    ' DIASR is cleared on capture so the counter holds zero whenever the amount
                    ' comes from the captured fields.
                    mCONCEPTOS.Item("DIASR").Total = 0
                    Dim mCap1 As Double = 0
                    Dim mCap2 As Double = 0
                    Dim mCap3 As Double = 0

                    If .Cap1 <> 0 Then
                        mCap1 = .Cap1
                    End If

                    If .Cap2 <> 0 Then
                        ' Hourly rate is the daily salary over 8, e.g. 400 / 8 = 50 per hour.
                        mCap2 = .Cap2 * (mTRABAJADOR.SueldoDiario / 8) * -1
                    End If

                    If .Cap3 <> 0 Then
                        ' Per-minute rate is the daily salary over 480 minutes; 400 gives about
                        ' 0.833 per minute.
                        mCap3 = .Cap3 * (mTRABAJADOR.SueldoDiario / 8 / 60) * -1
                    End If

                    ' Unlike 02A, no sign is forced here, so a positive Cap1 can offset or
                    ' outweigh the hour and minute deductions.
                    .Total = mCap1 + mCap2 + mCap3
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASR").Total
                    .Total = mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Deduction 02H (Suspendido): captured Cap1 days are written to DIASS and priced negative.
    ''' Failing Cap1, Cap2 and then Cap3 are taken as an amount with its typed sign, since no sign
    ''' is forced here. When not captured, DIASS.Total supplies the days.
    ''' </summary>
    Public Function p_02H_Suspendido(mTRABAJADOR As CLS_TRABAJADORc,
                              mPERIODO As CLS_PERIODO,
                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              mANUALES As CLS_COLLECTION_CONCEPTOS,
                              mSALDOS As CLS_SALDOS_COLLECTION,
                              mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS.Item("02H")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASS").Total
                    .Total = mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 02I (PermisoCSueldo) pays rather than deducts. Days come from a captured Cap1, also
    ''' written to DIASC, or from DIASC.Total otherwise, and are multiplied by the daily salary. A
    ''' captured Cap2 is a fixed amount.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(mTRABAJADOR As CLS_TRABAJADORc,
                              mPERIODO As CLS_PERIODO,
                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              mANUALES As CLS_COLLECTION_CONCEPTOS,
                              mSALDOS As CLS_SALDOS_COLLECTION,
                              mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS.Item("02I")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASC").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If

                Else
                    .Cap1 = mCONCEPTOS.Item("DIASC").Total
                    .Total = mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Paternity permit 02P is priced like 02I, with DPXP as its day counter and a positive result,
    ''' e.g. 5 days at 300 give 1500.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(mTRABAJADOR As CLS_TRABAJADORc,
                           mPERIODO As CLS_PERIODO,
                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           mANUALES As CLS_COLLECTION_CONCEPTOS,
                           mSALDOS As CLS_SALDOS_COLLECTION,
                           mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DPXP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 02Q uses the same Cap1 amount, Cap2 hours and Cap3 minutes as 02G but with a
    ''' positive sign, e.g. 1.5 hours at a daily salary of 400 give 75. There is no uncaptured
    ''' branch, so Total keeps whatever it already held and only Exento and Gravado are refreshed.
    ''' </summary>
    Public Function p_02Q_Ajuste_Horas_Pendiente_Pago(mTRABAJADOR As CLS_TRABAJADORc,
                           mPERIODO As CLS_PERIODO,
                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           mANUALES As CLS_COLLECTION_CONCEPTOS,
                           mSALDOS As CLS_SALDOS_COLLECTION,
                           mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS.Item("02Q")
                If .Capturado Then
                    Dim mCap1 As Double = 0
                    Dim mCap2 As Double = 0
                    Dim mCap3 As Double = 0

                    If .Cap1 <> 0 Then
                        mCap1 = .Cap1
                    End If


                    If .Cap2 <> 0 Then
                        mCap2 = .Cap2 * (mTRABAJADOR.SueldoDiario / 8)
                    End If

                    If .Cap3 <> 0 Then
                        mCap3 = .Cap3 * (mTRABAJADOR.SueldoDiario / 8 / 60)
                    End If

                    .Total = mCap1 + mCap2 + mCap3

                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02Q_Ajuste_Horas_Pendiente_Pago : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Adjustment 02R pays captured Cap1 days at the daily salary or a captured Cap2 amount, and
    ''' writes no counter concept; when not captured, Total is left as it was.
    ''' </summary>
    Public Function p_02R_Ajuste_Faltas(mTRABAJADOR As CLS_TRABAJADORc,
                           mPERIODO As CLS_PERIODO,
                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           mANUALES As CLS_COLLECTION_CONCEPTOS,
                           mSALDOS As CLS_SALDOS_COLLECTION,
                           mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS.Item("02R")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02R_Ajuste_Faltas : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 03 is only an entered amount: a captured Cap1 becomes Total, otherwise Total keeps
    ''' its existing value.
    ''' </summary>
    Public Function p_03_Comisiones(mTRABAJADOR As CLS_TRABAJADORc,
                               mPERIODO As CLS_PERIODO,
                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               mANUALES As CLS_COLLECTION_CONCEPTOS,
                               mSALDOS As CLS_SALDOS_COLLECTION,
                               mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS
                If mCONCEPTOS.Item("03").Capturado = True Then
                    mCONCEPTOS.Item("03").Total = mCONCEPTOS.Item("03").Cap1
                End If
                mCONCEPTOS.Item("03").Exento = 0
                mCONCEPTOS.Item("03").Gravado = mCONCEPTOS.Item("03").Total - mCONCEPTOS.Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Concept 04 (CuartosExtras) resets Total to zero first. A captured Cap1 is a count multiplied
    ''' by the global CuartosExtras rate, and a captured Cap2 is a fixed amount. Otherwise
    ''' CLS_CALCULO.CalculoCuartosExtras is queried for the worker and period, and the first row
    ''' supplies the cost and the count.
    ''' </summary>
    Public Function p_04_CuartosExtras(mTRABAJADOR As CLS_TRABAJADORc,
                               mPERIODO As CLS_PERIODO,
                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               mANUALES As CLS_COLLECTION_CONCEPTOS,
                               mSALDOS As CLS_SALDOS_COLLECTION,
                               mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim mDATOS As New DataTable
        Dim ROW_DATOS As DataRow
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO

                        Dim TotCuartoExtra As Double = 0
                        Dim TotNoCuartoExtra As Integer = 0

                        ' Zeroed before any branch so a missing query result leaves the concept at
                        ' zero rather than at an earlier amount.
                        mCONCEPTOS.Item("04").Total = 0
                        If mCONCEPTOS.Item("04").Capturado = True Then
                            If mCONCEPTOS.Item("04").Cap1 <> 0 Then
                                'Se paga una cantidad fija configurada
                                mCONCEPTOS.Item("04").Total = mCONCEPTOS.Item("04").Cap1 * gPARAMS02.CuartosExtras

                            ElseIf mCONCEPTOS.Item("04").Cap2 <> 0 Then
                                mCONCEPTOS.Item("04").Total = mCONCEPTOS.Item("04").Cap2
                            Else
                                mCONCEPTOS.Item("04").Total = 0
                            End If
                        Else

                            ' The query receives the trimmed company and worker keys, the period's
                            ' start and end dates, the configured rate and the upper-cased form
                            ' key.
                            mDATOS = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, .FechaInicial, .FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)
                            If mDATOS IsNot Nothing Then
                                ' An empty table leaves both accumulators at zero, so Cap1 and
                                ' Total become zero; a Nothing table skips the assignments and
                                ' Total stays at the zero set above.
                                If mDATOS.Rows.Count > 0 Then
                                    ROW_DATOS = mDATOS.Rows(0)
                                    ' Null columns fall back to zero; with Option Strict Off the
                                    ' count is converted implicitly into the Integer accumulator.
                                    TotCuartoExtra = IIf(Not IsDBNull(ROW_DATOS("COSTO_TOTAL")), ROW_DATOS("COSTO_TOTAL"), 0)
                                    TotNoCuartoExtra = IIf(Not IsDBNull(ROW_DATOS("TOTAL_CUARTOS")), ROW_DATOS("TOTAL_CUARTOS"), 0)
                                End If
                                mCONCEPTOS.Item("04").Cap1 = TotNoCuartoExtra 'Este valor se toma para llenar el concepto en la tabla de animo 2006 y algunas otras tablas
                                mCONCEPTOS.Item("04").Total = TotCuartoExtra
                            End If
                        End If
                        mCONCEPTOS.Item("04").Exento = 0
                        mCONCEPTOS.Item("04").Gravado = mCONCEPTOS.Item("04").Total - mCONCEPTOS.Item("04").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            ' Reported and swallowed like in the other methods; values written before the failure
            ' remain in the collection.
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try

    End Function

#End Region

End Class
