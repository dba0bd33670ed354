' Computes payroll concept amounts for one worker and one period by reading and writing entries of
' a shared concept collection keyed by concept codes. Each method first checks whether its concept
' was captured by hand; if so, a day count in Cap1 is multiplied by the daily wage, or an amount
' in Cap2 or Cap3 is used as given, and otherwise the days are taken from a counter concept (DVIG,
' SEPD, DIASF and the like) that must already hold a value. Concepts 01, 01A, 01B, 03 and 04 add
' their totals into PGR1, while the 02-series concepts do not. Captured day counts are written
' back into counter concepts such as DNOM and SEPD, so the order of calls changes the results.
' Each method ends by setting Exento to zero and Gravado to Total, and shows any exception in a
' message box instead of rethrowing it.
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.DATOS.UTILES
Imports System.Windows.Forms
Partial Public Class CLS_RENVOTIX
    Implements I_FORMULARIO

    Dim OPERACION As String
    ''' <summary>
    ''' Does nothing; the formula methods below take all their inputs as parameters and change only
    ''' the objects passed to them.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Computes base salary concept 01. No Return statement is reached, so the caller gets Nothing,
    ''' and the result lives only in the changed concept entries and worker. modo matters only on
    ''' the automatic path, where "N" allows the vigencia-based wage.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                , ByVal mPERIODO As CLS_PERIODO _
                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                , ByVal modo As String) As Object
        Try
            ' The With mPERIODO block closes before the PGR1 line, so the .Item there resolves to
            ' mCONCEPTOS. The other references inside name mCONCEPTOS explicitly and do not depend
            ' on the With blocks.
            With mTRABAJADOR


                With mCONCEPTOS
                    With mPERIODO


                    ' The captured path tries Cap1 as days first, then Cap2 as an amount, and
                    ' falls back to zero. For example, Cap1 = 7 with SueldoDiario = 300 gives
                    ' Total 2100 and DNOM 7.
                    If mCONCEPTOS.Item("01").Capturado = True Then
                            If mCONCEPTOS.Item("01").Cap1 <> 0.0 Then

                                ' DNOM is overwritten here, not added to. p_02_SeptimoDia later
                                ' adds its own days to DNOM, so 01 has to run before 02 for DNOM
                                ' to hold both counts.
                                mCONCEPTOS.Item("DNOM").Total = mCONCEPTOS.Item("01").Cap1
                                mCONCEPTOS.Item("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("01").Cap1
                            ElseIf mCONCEPTOS.Item("01").Cap2 <> 0.0 Then
                                mCONCEPTOS.Item("01").Total = mCONCEPTOS.Item("01").Cap2
                            Else
                                mCONCEPTOS.Item("01").Total = 0.0
                            End If
                        Else

                        ' On the automatic path the days come from DVIG.Total. They are copied
                        ' into Cap1 so that the concept records the day count actually used.
                        If mCONCEPTOS.Item("DVIG").Capturado = True Then


                            mCONCEPTOS.Item("01").Cap1 = mCONCEPTOS.Item("DVIG").Total
                            mCONCEPTOS.Item("01").Total = mTrabajador.SueldoDiario * mCONCEPTOS.Item("01").Cap1
                        Else

                            ' Cap1 gets DVIG's total here as well, so both automatic branches
                            ' report the same day count and differ only in the wage that is
                            ' applied.
                            mCONCEPTOS.Item("01").Cap1 = mCONCEPTOS.Item("DVIG").Total
                            ' Runs on every automatic pass where DVIG is not captured, whatever
                            ' modo holds, before the check below.
                            mTrabajador.LoadKardexBasico()

                            ' Because this is And rather than AndAlso,
                            ' GetValidaSueldosVigenciaMovimiento is called even when modo is not
                            ' "N". The modo comparison is exact and case-sensitive.
                            If mTrabajador.GetValidaSueldosVigenciaMovimiento(mTrabajador.ClaveCompania.Trim(), mPeriodo.TipoNomina.ToString().Trim()) = True And modo = "N" Then


                                ' This call fills vig_sueldo_diario on the worker. That value then
                                ' becomes the whole Total directly and is not multiplied by Cap1.
                                mTrabajador.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTrabajador, mPeriodo.TipoNomina.ToString().Trim())
                                mCONCEPTOS.Item("01").Total = mTrabajador.vig_sueldo_diario

                            Else
                                ' Without a qualifying movement, or when modo is not "N", the
                                ' salary is days times the current wage, e.g. 15 × 400 = 6000.
                                mCONCEPTOS.Item("01").Total = mTrabajador.SueldoDiario * mCONCEPTOS.Item("01").Cap1
                            End If

                        End If

                    End If


                    ' Salary carries no exempt part, so Gravado always equals Total.
                    mCONCEPTOS.Item("01").Exento = 0.0
                    mCONCEPTOS.Item("01").Gravado = mCONCEPTOS.Item("01").Total - mCONCEPTOS.Item("01").Exento


                    End With

                    ' PGR1 accumulates with +=, so calling p_01_Sueldo twice without PGR1 being
                    ' reset counts the salary twice.
                    .Item("PGR1").Total += mCONCEPTOS.Item("01").Total

                End With




            End With


        Catch ex As Exception
            ' The error is only displayed. Entries written before the failure keep their new
            ' values, and PGR1 may be missing this salary.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Fee concept 01A: a captured Cap1 is the amount itself. Otherwise the worker's full
    ''' SueldoMensual is used, whatever the period length or the days worked.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                     , ByVal mPERIODO As CLS_PERIODO _
                                     , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                     , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                     , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                     , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS

                If .Item("01A").Capturado = True Then
                    .Item("01A").Total = .Item("01A").Cap1
                Else
                    .Item("01A").Total = mTRABAJADOR.SueldoMensual
                End If

                ' PGR1 is updated before Exento and Gravado are set, so it already includes 01A if
                ' a later line throws.
                .Item("PGR1").Total += .Item("01A").Total

                .Item("01A").Exento = 0.0
                .Item("01A").Gravado = .Item("01A").Total - .Item("01A").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 01B is only set from a captured Cap1. When it is not captured, Total keeps whatever
    ''' value the entry had on entry, and that value is still added to PGR1 and made fully taxable.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                     , ByVal mPERIODO As CLS_PERIODO _
                                     , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                     , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                     , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                     , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS

                If .Item("01B").Capturado = True Then
                    .Item("01B").Total = .Item("01B").Cap1
                End If


                .Item("PGR1").Total += .Item("01B").Total

                .Item("01B").Exento = 0.0
                .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Seventh-day concept 02: captured Cap1 days are paid at the daily wage and also recorded in
    ''' DNOM and SEPD, while Cap2 or Cap3 are taken as amounts. The result is not added to PGR1.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                      , ByVal mPERIODO As CLS_PERIODO _
                                      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                      , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                      , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                      , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02")

                If .Capturado = True Then
                    If .Cap1 <> 0.0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' DNOM is incremented on top of the salary days that p_01_Sueldo stored,
                        ' while SEPD.Total is overwritten with this day count.
                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        mCONCEPTOS.Item("SEPD").Total = .Cap1
                    ElseIf .Cap2 <> 0.0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else

                    'Validamos que tipo de pago tendra por aumento de salario.
                    '  PRIMERO=SE PAGAN LOS DIAS POR LA DIFERENCIA DE SUELDOS EN EL PERIODO 
                    '  COMPLETO=SE PAGA EL ACUMULADO DE DIAS HASTA LA FECHA COMPLETO POR LA DIFERENCIA DE SUELDOS
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' A PagoVigencia of exactly "NO" takes the days from SEPD.Cap1. Any other
                        ' value, including lowercase "no", takes them from SEPD.Total.
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If

                    ' For example, 1 day at a SueldoDiario of 300 gives a Total of 300.
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario

                End If
                mCONCEPTOS.Item("02").Exento = 0.0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Unjustified-absence concept 02A, a deduction: captured Cap1 = 2 with SueldoDiario 250 sets
    ''' DIASF to 2 and Total to -500.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                      , ByVal mPERIODO As CLS_PERIODO _
                                      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                      , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                      , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                      , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02A")

                If .Capturado = True Then
                    If .Cap1 <> 0.0 Then
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        ' Multiplying by -1 makes the concept reduce pay, which holds only for the
                        ' Cap1 day path.
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0.0 Then
                        ' Cap2 and Cap3 are stored as given without the sign change applied to
                        ' Cap1, so Total carries whatever sign was entered.
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    ' On the automatic path the day count comes from DIASF, which must already be
                    ' filled for a non-zero deduction.
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total
                    ' Both branches compute -(DIASF × SueldoDiario), so the 15-day threshold does
                    ' not change the amount; 16 or 3 days are charged the same way per day.
                    If mCONCEPTOS.Item("DIASF").Total >= 15 Then
                        .Total = (mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario) * -1
                    Else
                        .Total = (mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario) * -1
                    End If

                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sickness-incapacity deduction 02B follows the 02A pattern, with DINCAP as its day counter: a
    ''' captured Cap1 overwrites DINCAP, and the automatic path reads it back.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                      , ByVal mPERIODO As CLS_PERIODO _
                                      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                      , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                      , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                      , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02B")

                If .Capturado = True Then
                    If .Cap1 <> 0.0 Then
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0.0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                    ' Negative days times wage, e.g. DINCAP 3 at 200 gives -600. A zero count
                    ' gives 0.
                    .Total = (mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario) * -1

                End If


                .Exento = 0.0
                .Gravado = .Total - .Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Maternity-incapacity deduction 02C uses DIASM as its day counter, following the same
    ''' captured-days, captured-amount and automatic paths as 02A.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                      , ByVal mPERIODO As CLS_PERIODO _
                                      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                      , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                      , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                      , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02C")

                If .Capturado = True Then
                    If .Cap1 <> 0.0 Then
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0.0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASM").Total
                    .Total = (mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario) * -1

                End If


                .Exento = 0.0
                .Gravado = .Total - .Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Work-risk incapacity deduction 02D uses DIAST as its day counter in the same way, and its
    ''' result stays out of PGR1.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                      , ByVal mPERIODO As CLS_PERIODO _
                                      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                      , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                      , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                      , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02D")

                If .Capturado = True Then
                    If .Cap1 <> 0.0 Then
                        mCONCEPTOS.Item("DIAST").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0.0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIAST").Total
                    .Total = (mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario) * -1

                End If


                .Exento = 0.0
                .Gravado = .Total - .Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Concept 02E is a deduction counted in DIASO: captured days are stored there and charged
    ''' negatively at the daily wage.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                      , ByVal mPERIODO As CLS_PERIODO _
                                      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                      , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                      , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                      , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02E")

                If .Capturado = True Then
                    If .Cap1 <> 0.0 Then
                        mCONCEPTOS.Item("DIASO").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0.0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASO").Total
                    .Total = (mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario) * -1

                End If


                .Exento = 0.0
                .Gravado = .Total - .Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Concept 02F deducts the days recorded in DIASP at the daily wage and stores a captured Cap1
    ''' back into DIASP.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                      , ByVal mPERIODO As CLS_PERIODO _
                                      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                      , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                      , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                      , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02F")

                If .Capturado = True Then
                    If .Cap1 <> 0.0 Then
                        mCONCEPTOS.Item("DIASP").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0.0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASP").Total
                    .Total = (mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario) * -1

                End If


                .Exento = 0.0
                .Gravado = .Total - .Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Late-arrival concept 02G treats each unit in DIASR as a full day's wage. For example, DIASR
    ''' 2 at 300 gives -600.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                      , ByVal mPERIODO As CLS_PERIODO _
                                      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                      , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                      , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                      , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02G")

                If .Capturado = True Then
                    If .Cap1 <> 0.0 Then
                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0.0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASR").Total
                    .Total = (mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario) * -1

                End If


                .Exento = 0.0
                .Gravado = .Total - .Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Suspension concept 02H deducts DIASS days at the daily wage, with the same handling of Cap2
    ''' and Cap3 amounts.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                      , ByVal mPERIODO As CLS_PERIODO _
                                      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                      , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                      , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                      , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02H")

                If .Capturado = True Then
                    If .Cap1 <> 0.0 Then
                        mCONCEPTOS.Item("DIASS").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0.0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASS").Total
                    .Total = (mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario) * -1

                End If


                .Exento = 0.0
                .Gravado = .Total - .Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Paid-leave concept. A captured Cap1 is recorded in DIASC, and the days are paid.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                      , ByVal mPERIODO As CLS_PERIODO _
                                      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                      , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                      , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                      , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02I")

                If .Capturado = True Then
                    If .Cap1 <> 0.0 Then
                        mCONCEPTOS.Item("DIASC").Total = .Cap1
                        ' No -1 factor here, unlike the absence concepts, so 2 days at 300 gives
                        ' +600. The amount is still not added to PGR1.
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)
                    ElseIf .Cap2 <> 0.0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASC").Total
                    .Total = (mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario)

                End If


                .Exento = 0.0
                .Gravado = .Total - .Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Paternity concept 02P: a captured Cap1 is taken as the amount, not as days, nothing is
    ''' written to DPXP, and Cap2 and Cap3 are ignored. Otherwise DPXP days are paid positively,
    ''' e.g. 5 × 300 = 1500.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                      , ByVal mPERIODO As CLS_PERIODO _
                                      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                      , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                      , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                      , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02P")

                If .Capturado = True Then
                    If .Cap1 <> 0.0 Then
                        .Total = (.Cap1)
                    Else
                        .Total = 0.0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = (mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario)

                End If


                .Exento = 0.0
                .Gravado = .Total - .Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Concept 02J is negative, using DIASX as its day counter. A captured Cap1 replaces DIASX, and
    ''' otherwise DIASX supplies Cap1.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                      , ByVal mPERIODO As CLS_PERIODO _
                                      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                      , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                      , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                      , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02J")

                If .Capturado = True Then
                    If .Cap1 <> 0.0 Then
                        mCONCEPTOS.Item("DIASX").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0.0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASX").Total
                    .Total = (mCONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario) * -1

                End If


                .Exento = 0.0
                .Gravado = .Total - .Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Commission concept 03 does not look at Capturado. It takes the first non-zero of Cap1, Cap2
    ''' and Cap3 as the amount, and when all three are zero Total keeps its value from entry.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                    , ByVal mPERIODO As CLS_PERIODO _
                                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                    , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                    , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                    , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("03").Cap1 <> 0.0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0.0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0.0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If

                .Item("PGR1").Total += .Item("03").Total

                .Item("03").Exento = 0.0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Extra-rooms concept 04 is either computed from captured counts or looked up through
    ''' CLS_CALCULO for the period, then added to PGR1.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                    , ByVal mPERIODO As CLS_PERIODO _
                                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                    , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                    , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                    , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim dtTabla As New DataTable
        Try
            With mCONCEPTOS
                Dim ROW As DataRow
                Dim costo As Double = 0
                Dim cuartos As Integer = 0
                ' Resetting Total makes both paths start from 0. If the lookup returns Nothing, 04
                ' contributes 0 and Cap1 keeps its prior value.
                .Item("04").Total = 0

                If .Item("04").Capturado Then
                    ' Captured Cap1 counts rooms at the gPARAMS02.CuartosExtras rate, and Cap2 is
                    ' added as an extra amount, e.g. 3 × 150 + 50 = 500.
                    .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    .Item("04").Total += .Item("04").Cap2

                Else
                    ' Passes the trimmed company and worker keys, the period's start and end
                    ' dates, the rate and the upper-cased, trimmed form key. Only the first
                    ' returned row is used.
                    dtTabla = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, mPERIODO.FechaInicial, mPERIODO.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)
                    If dtTabla IsNot Nothing Then
                        If dtTabla.Rows.Count > 0 Then
                            ROW = dtTabla.Rows(0)
                            ' IIf evaluates both arms, but the DBNull check keeps a null column
                            ' from being converted, and it maps to 0.
                            costo = IIf(Not IsDBNull(ROW("COSTO_TOTAL")), ROW("COSTO_TOTAL"), 0)
                            cuartos = IIf(Not IsDBNull(ROW("TOTAL_CUARTOS")), ROW("TOTAL_CUARTOS"), 0)
                        End If
                        ' With a table of zero rows, cost and rooms stay 0, so Cap1 and Total are
                        ' both set to 0.
                        .Item("04").Cap1 = cuartos
                        .Item("04").Total = costo
                    End If
                End If
                ' The 04 total joins PGR1 even when it is 0, which has no effect on the sum.
                .Item("PGR1").Total += .Item("04").Total
                .Item("04").Exento = 0.0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento

            End With
        Catch ex As Exception
            ' The message is shown and swallowed. PGR1 may lack this amount if the lookup failed.
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try

    End Function
End Class
