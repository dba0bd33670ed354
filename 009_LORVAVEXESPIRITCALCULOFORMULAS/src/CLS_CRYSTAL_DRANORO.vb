' Computes one worker's payroll perceptions for one period and writes them into a shared concept
' collection keyed by short codes; every function sets Total, Exento (0 in every function here)
' and Gravado on its own entry, and none returns a value. Most formulas take captured inputs first
' (Cap1 as days times SueldoDiario, else Cap2, else Cap3 as amounts), and otherwise read day
' counters that earlier steps stored in other entries such as DVIG, SEPD, DIASF or DINCAP. The
' salary, fee, commission and extra-quarters functions add their Total into the PGR1 accumulator
' with +=, so PGR1 must start at zero and each of them must run once per calculation. DNOM is
' assigned by the salary formula and then incremented by the seventh-day formula, so p_01_Sueldo
' has to run before p_02_SeptimoDia. Errors are caught per function, shown in a message box, and
' the calculation goes on with whatever partial values were already written.
#Region "IMPORTACIONES"

Imports Espirit.Constantes.CLS_COLLECTION_TARIFAS
Imports Espirit.Constantes.MOD_FECHAS

Imports System.IO.Path
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Windows.Forms

#End Region

Partial Public Class CLS_CRYSTAL_DRANORO
    Implements I_FORMULARIO

#Region "VARIABLES LOCALES"

    Private OPERACION As String


#End Region

#Region "PERCEPCIONES"

    ''' <summary>
    ''' Salary for the period. When "01" is captured, Cap1 is read as days: with SueldoDiario 300
    ''' and Cap1 15, Total becomes 4500 and DNOM.Total becomes 15. When it is not captured, the day
    ''' count comes from DVIG.Total, or from the worker's salary validity movements during regular
    ''' payroll.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        ' A captured entry with all three capture fields at zero yields Total 0,
                        ' not a derived salary.
                        If mCONCEPTOS.Item("01").Capturado Then
                            If mCONCEPTOS.Item("01").Cap1 <> 0 Then
                                mCONCEPTOS.Item("DNOM").Total = mCONCEPTOS.Item("01").Cap1
                                ' DNOM is assigned here, not accumulated; p_02_SeptimoDia later
                                ' adds its days with +=, so calling it before this function would
                                ' lose those days.
                                mCONCEPTOS.Item("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("01").Cap1
                            ElseIf mCONCEPTOS.Item("01").Cap2 <> 0 Then
                                ' Cap2 is taken as a ready amount, with no multiplication by
                                ' SueldoDiario.
                                mCONCEPTOS.Item("01").Total = mCONCEPTOS.Item("01").Cap2
                            Else
                                mCONCEPTOS.Item("01").Total = 0
                            End If
                        Else
                            ' A captured DVIG counter supplies the worked days: DVIG.Total 14 with
                            ' SueldoDiario 300 gives 4200.
                            If mCONCEPTOS.Item("DVIG").Capturado Then
                                mCONCEPTOS.Item("01").Cap1 = mCONCEPTOS.Item("DVIG").Total
                                mCONCEPTOS.Item("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("01").Cap1
                            Else
                                ' Cap1 is filled from DVIG.Total even on this path, so the entry
                                ' shows the day count whichever branch sets Total below.
                                mCONCEPTOS.Item("01").Cap1 = mCONCEPTOS.Item("DVIG").Total
                                'PARA VALIDAR VIGENCIAS DE SUELDO DEL PERIODO
                                mTRABAJADOR.LoadKardexBasico()
                                ' The condition uses And rather than AndAlso, so
                                ' GetValidaSueldosVigenciaMovimiento runs even when modo is not
                                ' "N"; the movement-based salary applies only when both parts are
                                ' true.
                                If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim(), mPERIODO.TipoNomina.ToString.Trim()) And modo = "N" Then
                                    'FUNCION PARA VALIDAR MOVIMIENTO EN EL PERIODO Y SUELDO.
                                    mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString().Trim())
                                    ' vig_sueldo_diario is used as the whole period amount and is
                                    ' not multiplied by Cap1, unlike every other branch.
                                    mCONCEPTOS.Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                                Else
                                    ' This fallback is the plain days-times-daily-salary product,
                                    ' with Cap1 holding DVIG.Total.
                                    mCONCEPTOS.Item("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("01").Cap1
                                End If
                            End If
                        End If

                        ' Every shown formula leaves Exento at 0, so Gravado always equals Total.
                        mCONCEPTOS.Item("01").Exento = 0 'NO EXENTA NADA. TODO SE GRAVA.

                        mCONCEPTOS.Item("01").Gravado = mCONCEPTOS.Item("01").Total - mCONCEPTOS.Item("01").Exento
                        With mCONCEPTOS
                            ' The salary is added to PGR1; this runs on every branch, including a
                            ' captured zero, which adds nothing.
                            .Item("PGR1").Total += mCONCEPTOS("01").Total
                        End With

                    End With

                End With

            End With

        Catch ex As Exception
            ' The exception only shows a message; if it happens after Total is set but before this
            ' addition, PGR1 misses the salary.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)

        End Try

    End Function


    ''' <summary>
    ''' Fees: a captured entry takes Cap1 as the amount, otherwise the worker's SueldoMensual is
    ''' paid in full, with no proration by days (SueldoMensual 12000 gives Total 12000).
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR

                    If mCONCEPTOS.Item("01A").Capturado Then
                        mCONCEPTOS.Item("01A").Total = mCONCEPTOS.Item("01A").Cap1
                    Else
                        mCONCEPTOS.Item("01A").Total = .SueldoMensual
                    End If
                    ' PGR1 is updated before Exento and Gravado are set; the order is harmless
                    ' because those two fields do not change Total.
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("01A").Total
                    mCONCEPTOS.Item("01A").Exento = 0 'NO EXENTA NADA. TODO SE GRAVA.

                    mCONCEPTOS.Item("01A").Gravado = mCONCEPTOS.Item("01A").Total - mCONCEPTOS.Item("01A").Exento

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)

        End Try

    End Function


    ''' <summary>
    ''' Assimilated fees: only a captured entry sets Total, from Cap1.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS

                ' When "01B" is not captured, Total keeps whatever the entry already held, and
                ' that value still goes into PGR1 and Gravado.
                If .Item("01B").Capturado Then
                    .Item("01B").Total = .Item("01B").Cap1

                End If
                .Item("PGR1").Total += .Item("01B").Total
                .Item("01B").Exento = 0 ', SI No el TOTAL ,QUE NO AFECTE IMPUESTO

                .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Seventh-day pay. A captured Cap1 gives days times SueldoDiario (1 day at 300 gives 300) and
    ''' also records those days in DNOM and SEPD; Cap2 or Cap3 are used as amounts. Unlike the
    ''' salary, this concept is not added to PGR1.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' DNOM is incremented here on top of the salary days set by p_01_Sueldo
                        ' (15 plus 1 gives 16).
                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        ' SEPD.Total is overwritten with the captured days, so later readers of
                        ' SEPD see the captured count.
                        mCONCEPTOS.Item("SEPD").Total = .Cap1
                    ' The first nonzero of Cap2 or Cap3 is taken as a fixed amount; if all
                    ' captures are zero, Total is 0.
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else

                    'SETIMO DIA VIGENCIA
                    If MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                        'CAP1 trae dias en vigencia
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        ' When the validity payment parameter is anything other than "NO", the day
                        ' count comes from SEPD.Total instead of SEPD.Cap1.
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If

                    ' With SEPD giving 2 days and SueldoDiario 300, Total is 600.
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If

                mCONCEPTOS.Item("02").Exento = 0 'NO EXENTA NADA. TODO SE GRAVA.

                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Unjustified absences, stored as a negative amount. A captured Cap1 of 2 days at SueldoDiario
    ''' 300 gives Total -600 and sets DIASF.Total to 2. Cap2 and Cap3 are copied with their sign
    ''' unchanged, so they must already be negative if they are meant to deduct.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02A")

                If .Capturado Then

                    If .Cap1 <> 0 Then

                        mCONCEPTOS.Item("DIASF").Total = .Cap1

                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

                    ElseIf .Cap2 <> 0 Then

                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then

                        .Total = .Cap3

                    Else

                        .Total = 0

                    End If
                Else

                    ' Without capture, the day count comes from the DIASF counter and is mirrored
                    ' into Cap1.
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total

                    If mCONCEPTOS.Item("DIASF").Total >= 15 Then

                        .Total = (mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario) * -1

                    Else

                        .Total = ((mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario)) * -1

                    End If

                End If

                .Exento = 0 'No se exenta nada de este concepto
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)

        End Try

    End Function

    'IncapEG
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' Illness incapacity. It follows the same rule as the absences: captured Cap1 days at
        ' SueldoDiario become a negative Total and are written to DINCAP, Cap2 or Cap3 are copied
        ' as given, and without capture the days are read back from DINCAP.Total (3 days at 300
        ' gives -900).
        Try
            With mCONCEPTOS.Item("02B")

                If .Capturado Then

                    If .Cap1 <> 0 Then

                        mCONCEPTOS.Item("DINCAP").Total = .Cap1

                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

                    ElseIf .Cap2 <> 0 Then

                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then

                        .Total = .Cap3

                    Else

                        .Total = 0

                    End If
                Else


                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                    ' The product is negated, so more days give a larger deduction.
                    .Total = (mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario) * -1

                End If

                .Exento = 0 'No se exenta nada de este concepto
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)

        End Try

    End Function

    'IncapMaternidad
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' Maternity incapacity, a negative days-times-SueldoDiario amount whose day counter is
        ' DIASM; a captured Cap1 overwrites DIASM.Total, and without capture DIASM.Total feeds
        ' both Cap1 and the product.
        Try
            With mCONCEPTOS.Item("02C")

                If .Capturado Then

                    If .Cap1 <> 0 Then

                        mCONCEPTOS.Item("DIASM").Total = .Cap1

                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

                    ElseIf .Cap2 <> 0 Then

                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then

                        .Total = .Cap3

                    Else

                        .Total = 0

                    End If
                Else


                    .Cap1 = mCONCEPTOS.Item("DIASM").Total
                    ' DIASM.Total of 0 gives Total 0, so no deduction is applied.
                    .Total = (mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario) * -1

                End If

                .Exento = 0 'No se exenta nada de este concepto
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)

        End Try

    End Function

    'IncapRT
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' Work-risk incapacity, with counter DIAST: captured days are written to DIAST and negated
        ' into Total, and without capture DIAST.Total is read back, so 4 days at 250 gives -1000.
        Try
            With mCONCEPTOS.Item("02D")

                If .Capturado Then

                    If .Cap1 <> 0 Then

                        mCONCEPTOS.Item("DIAST").Total = .Cap1

                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

                    ElseIf .Cap2 <> 0 Then

                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then

                        .Total = .Cap3

                    Else

                        .Total = 0

                    End If
                Else


                    .Cap1 = mCONCEPTOS.Item("DIAST").Total
                    .Total = (mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario) * -1

                End If

                .Exento = 0 'No se exenta nada de este concepto
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)

        End Try

    End Function

    'PermisoSolidario
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' Solidarity leave, negative and tied to counter DIASO in the same captured-or-counter
        ' pattern as the other deductions.
        Try
            With mCONCEPTOS.Item("02E")

                If .Capturado Then

                    If .Cap1 <> 0 Then

                        mCONCEPTOS.Item("DIASO").Total = .Cap1

                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

                    ElseIf .Cap2 <> 0 Then

                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then

                        .Total = .Cap3

                    Else

                        .Total = 0

                    End If
                Else


                    .Cap1 = mCONCEPTOS.Item("DIASO").Total
                    ' With DIASO.Total 1 and SueldoDiario 300, Total is -300.
                    .Total = (mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario) * -1

                End If

                .Exento = 0 'No se exenta nada de este concepto
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)

        End Try

    End Function

    'PermisoSinSueldo
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' Unpaid leave, negative and tied to counter DIASP; a captured Cap1 sets DIASP.Total,
        ' otherwise DIASP.Total sets Cap1.
        Try
            With mCONCEPTOS.Item("02F")

                If .Capturado Then

                    If .Cap1 <> 0 Then

                        mCONCEPTOS.Item("DIASP").Total = .Cap1

                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

                    ElseIf .Cap2 <> 0 Then

                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then

                        .Total = .Cap3

                    Else

                        .Total = 0

                    End If
                Else


                    .Cap1 = mCONCEPTOS.Item("DIASP").Total
                    ' With DIASP.Total 2 and SueldoDiario 300, Total is -600.
                    .Total = (mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario) * -1

                End If

                .Exento = 0 'No se exenta nada de este concepto
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)

        End Try

    End Function

    'Retardos
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' Late arrivals, with counter DIASR; Cap1 is a day count multiplied by the full
        ' SueldoDiario and negated, so a fractional day value is needed for partial deductions.
        Try
            With mCONCEPTOS.Item("02G")

                If .Capturado Then

                    If .Cap1 <> 0 Then

                        mCONCEPTOS.Item("DIASR").Total = .Cap1

                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

                    ElseIf .Cap2 <> 0 Then

                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then

                        .Total = .Cap3

                    Else

                        .Total = 0

                    End If
                Else


                    .Cap1 = mCONCEPTOS.Item("DIASR").Total
                    ' With DIASR.Total 0.5 and SueldoDiario 300, Total is -150.
                    .Total = (mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario) * -1

                End If

                .Exento = 0 'No se exenta nada de este concepto
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)

        End Try

    End Function

    'Suspendido
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' Suspension, negative and tied to counter DIASS in the same captured-or-counter pattern.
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
                    ' With DIASS.Total 3 and SueldoDiario 300, Total is -900.
                    .Total = (mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario) * -1

                End If

                .Exento = 0 'No se exenta nada de este concepto
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)

        End Try

    End Function

    'PermisoConSueldo
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' Paid leave: the same pattern with counter DIASC, but the product is not negated, so
        ' Total is a positive payment (2 days at 300 gives 600).
        Try
            With mCONCEPTOS.Item("02I")

                If .Capturado Then

                    If .Cap1 <> 0 Then

                        mCONCEPTOS.Item("DIASC").Total = .Cap1

                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario

                    ElseIf .Cap2 <> 0 Then

                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then

                        .Total = .Cap3

                    Else

                        .Total = 0

                    End If
                Else


                    .Cap1 = mCONCEPTOS.Item("DIASC").Total
                    .Total = (mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario)

                End If

                .Exento = 0 'No se exenta nada de este concepto
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)

        End Try

    End Function

    'PermisoPaternidad
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' Paternity leave, positive. When captured, Cap1 is taken as an amount rather than days,
        ' and Cap2 and Cap3 are ignored. Without capture, the days come from DPXP.Total times
        ' SueldoDiario (5 days at 300 gives 1500).
        Try
            With mCONCEPTOS.Item("02P")

                If .Capturado Then

                    If .Cap1 <> 0 Then

                        .Total = .Cap1

                    Else

                        .Total = 0

                    End If
                Else


                    ' DPXP is only read here; unlike the other leave formulas, nothing in this
                    ' function writes a captured count back to it.
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = (mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario)

                End If

                .Exento = 0 'No se exenta nada de este concepto
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)

        End Try

    End Function

    'DescansoXVaca
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' Vacation rest days, negative and tied to counter DIASX; captured days are written to
        ' DIASX, otherwise DIASX.Total is read back.
        Try
            With mCONCEPTOS.Item("02J")

                If .Capturado Then

                    If .Cap1 <> 0 Then

                        mCONCEPTOS.Item("DIASX").Total = .Cap1

                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

                    ElseIf .Cap2 <> 0 Then

                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then

                        .Total = .Cap3

                    Else

                        .Total = 0

                    End If
                Else


                    .Cap1 = mCONCEPTOS.Item("DIASX").Total
                    ' With DIASX.Total 6 and SueldoDiario 300, Total is -1800.
                    .Total = (mCONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario) * -1

                End If

                .Exento = 0 'No se exenta nada de este concepto
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)

        End Try

    End Function


    ''' <summary>
    ''' Commissions. The capture flag is not checked: the first nonzero of Cap1, Cap2 or Cap3
    ''' becomes Total. If all three are zero, Total keeps its previous value, which is still added
    ''' to PGR1.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS

                If .Item("03").Cap1 <> 0 Then

                    .Item("03").Total = .Item("03").Cap1

                ElseIf .Item("03").Cap2 <> 0 Then

                    .Item("03").Total = .Item("03").Cap2

                ElseIf .Item("03").Cap3 <> 0 Then

                    .Item("03").Total = .Item("03").Cap3

                End If

                ' The commission joins the taxable perception accumulator, like salary and fees.
                .Item("PGR1").Total += .Item("03").Total

                .Item("03").Exento = 0 'NO EXENTA NADA. TODO SE GRAVA.

                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Extra quarters. Total is reset to 0 first, so a failed or empty lookup leaves 0. A captured
    ''' entry is Cap1 quarters times the gPARAMS02.CuartosExtras rate plus Cap2 as an extra amount
    ''' (3 at 150 plus 100 gives 550). Otherwise CLS_CALCULO returns the count and cost for the
    ''' worker's company and the period dates.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim dt As New DataTable
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO

                        Dim dr As DataRow
                        Dim importe_total_cuartos As Double = 0
                        Dim count_cuartos As Integer = 0

                        'Se llena formula
                        mCONCEPTOS.Item("04").Total = 0

                        If mCONCEPTOS.Item("04").Capturado Then

                            ' Cap2 is added on top of the rate product, not used as an alternative
                            ' to it.
                            mCONCEPTOS.Item("04").Total = mCONCEPTOS.Item("04").Cap1 * LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.CuartosExtras
                            mCONCEPTOS.Item("04").Total += mCONCEPTOS.Item("04").Cap2

                        Else

                            ' The lookup receives the company and worker keys trimmed, the period
                            ' bounds, the same rate parameter, and the form key in upper case.
                            dt = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim(),
                                                      mTRABAJADOR.Clave.Trim(),
                                                      mPERIODO.FechaInicial,
                                                      mPERIODO.FechaFinal,
                                                      LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.CuartosExtras,
                                                      LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.ClaveFormulario.ToUpper.Trim)

                            ' A Nothing table skips both assignments, so Cap1 keeps its old value
                            ' and Total stays 0.
                            If Not dt Is Nothing Then

                                ' Only the first row is read; with no rows, both values fall back
                                ' to their initial 0.
                                If dt.Rows.Count > 0 Then

                                    dr = dt.Rows(0)

                                    ' DBNull in either column becomes 0 before conversion, so a
                                    ' row with no cost yields Total 0.
                                    importe_total_cuartos = CDbl(IIf(Not IsDBNull(dr("COSTO_TOTAL")), dr("COSTO_TOTAL"), 0))
                                    count_cuartos = CInt(IIf(Not IsDBNull(dr("TOTAL_CUARTOS")), dr("TOTAL_CUARTOS"), 0))

                                End If

                                ' The computed count is stored in Cap1 so the entry shows the
                                ' quarters that the lookup's total cost stands for.
                                mCONCEPTOS.Item("04").Cap1 = count_cuartos
                                mCONCEPTOS.Item("04").Total = importe_total_cuartos

                            End If

                        End If

                        ' The extra-quarters total is added to PGR1 on both branches.
                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("04").Total

                        mCONCEPTOS.Item("04").Exento = 0 'NO EXENTA NADA. TODO SE GRAVA.



                        mCONCEPTOS.Item("04").Gravado = mCONCEPTOS.Item("04").Total - mCONCEPTOS.Item("04").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            ' Because dt is created before the Try, an error in the lookup still leaves a valid
            ' empty table, and Total stays at the 0 set above.
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function


#End Region

End Class
