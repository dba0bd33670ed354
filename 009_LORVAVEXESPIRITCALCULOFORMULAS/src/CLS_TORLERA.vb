' Computes payroll concept amounts for one worker by reading and writing entries of a shared
' concept collection keyed by short codes, priced from the worker's daily or monthly salary. Each
' method follows the same path: if the concept was captured, its Cap1, Cap2 or Cap3 values decide
' the Total; otherwise a day count is pulled from a companion counter concept and multiplied by
' the daily salary. Every method then sets Exento to zero and Gravado to Total, so the whole
' amount is reported as taxable, and absence deductions are stored as negative totals. Some
' methods also add their Total into the PGR1 accumulator. p_01_Sueldo overwrites the DNOM day
' total while p_02_SeptimoDia adds to it, so the order of those two calls matters.
Imports LORVAVEX.ESPIRIT.CALCULO


Partial Public Class CLS_TORLERA
    Implements I_FORMULARIO


    Dim OPERACION As String

#Region "METODO 01: Percepciones Gravadas"

    '/// Sueldo
    Public Function p_01_Sueldo(mTRABAJADOR As CLS_TRABAJADORc,
                                 mPERIODO As CLS_PERIODO,
                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 mANUALES As CLS_COLLECTION_CONCEPTOS,
                                 mSALDOS As CLS_SALDOS_COLLECTION,
                                 mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                 modo As String) As Object

        ' The Object return value is never assigned, so the function returns Nothing; results
        ' travel only through the concept items it changes. The period and modo arguments are read
        ' only on the non-captured path.
        Try

            'p_01 =Sueldo
            Dim t = mTRABAJADOR
            Dim c = mCONCEPTOS
            Dim p = mPERIODO


            ' A captured Cap1 is a day count: it becomes the DNOM day total and is multiplied by
            ' the daily salary, e.g. 15 days at 350 gives 5250. A nonzero Cap2 is taken as a
            ' finished amount, and with both zero the salary is zero.
            If c.Item("01").Capturado = True Then
                If c.Item("01").Cap1 <> 0 Then

                    c.Item("DNOM").Total = c.Item("01").Cap1
                    c.Item("01").Total = t.SueldoDiario * c.Item("01").Cap1

                ElseIf c.Item("01").Cap2 <> 0 Then
                    c.Item("01").Total = c.Item("01").Cap2
                Else
                    c.Item("01").Total = 0
                End If

            Else
                ' Without capture the days come from DVIG.Total in both branches; DVIG's own
                ' Capturado flag only decides whether salary-validity movements are looked up.
                If (c.Item("DVIG").Capturado = True) Then
                    c.Item("01").Cap1 = c.Item("DVIG").Total
                    c.Item("01").Total = t.SueldoDiario * c.Item("01").Cap1
                Else
                    c.Item("01").Cap1 = c.Item("DVIG").Total
                    ' The basic kardex is loaded before the validity check below runs.
                    t.LoadKardexBasico()

                    ' VB's And evaluates both sides, so GetValidaSueldosVigenciaMovimiento is
                    ' called even when modo is not "N". Only in mode "N" with a true result is the
                    ' total read from vig_sueldo_diario after
                    ' MovimientoEnPeriodoActualVigenciasSueldoDiario runs, instead of days times
                    ' the current daily salary.
                    If t.GetValidaSueldosVigenciaMovimiento(t.ClaveCompania.Trim, p.TipoNomina.ToString().Trim()) And modo = "N" Then
                        t.MovimientoEnPeriodoActualVigenciasSueldoDiario(t, p.TipoNomina.ToString().Trim())
                        c.Item("01").Total = t.vig_sueldo_diario
                    Else
                        c.Item("01").Total = t.SueldoDiario * c.Item("01").Cap1
                    End If
                End If

            End If

            c.Item("01").Exento = 0
            c.Item("01").Gravado = c.Item("01").Total() - c.Item("01").Exento

            ' PGR1 is only ever added to, so it accumulates across every method that feeds it;
            ' running this method twice for the same worker counts the salary twice.
            c.Item("PGR1").Total += c.Item("01").Total

        Catch ex As Exception
            ' Any failure, such as a missing concept key, is shown and swallowed, so processing
            ' continues and the concept may be left partly updated, for example with Total set but
            ' Gravado not yet recalculated.
            MessageBox.Show("p_01_SUELDO_ : " + ex.Message)
        End Try

    End Function

    '/// Honorarios
    Public Function p_01A_Honorarios(mTRABAJADOR As CLS_TRABAJADORc,
                                 mPERIODO As CLS_PERIODO,
                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 mANUALES As CLS_COLLECTION_CONCEPTOS,
                                 mSALDOS As CLS_SALDOS_COLLECTION,
                                 mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            'p_01A =Honorarios
            Dim c = mCONCEPTOS
            Dim t = mTRABAJADOR


            ' A captured Cap1 is the fee amount itself; otherwise the worker's monthly salary is
            ' paid whole, with no proration by days.
            If c.Item("01A").Capturado = True Then
                c.Item("01A").Total = c.Item("01A").Cap1
            Else
                c.Item("01A").Total = t.SueldoMensual
            End If


            c.Item("PGR1").Total += c.Item("01A").Total

            c.Item("01A").Exento = 0
            c.Item("01A").Gravado = c.Item("01A").Total - c.Item("01A").Exento

        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " + ex.Message)
        End Try

    End Function

    '/// Honorarios Asimilables 
    Public Function p_01B_HonorariosAsimilables(mTRABAJADOR As CLS_TRABAJADORc,
                                 mPERIODO As CLS_PERIODO,
                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 mANUALES As CLS_COLLECTION_CONCEPTOS,
                                 mSALDOS As CLS_SALDOS_COLLECTION,
                                 mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            'p_01B =Honorarios Asimilables
            Dim c = mCONCEPTOS

            ' Without capture Total keeps whatever value it already holds, and that value is still
            ' added to PGR1 below.
            If c.Item("01B").Capturado = True Then
                c.Item("01B").Total = c.Item("01B").Cap1
            End If

            c.Item("PGR1").Total += c.Item("01B").Total
            c.Item("01B").Exento = 0
            c.Item("01B").Gravado = c.Item("01B").Total - c.Item("01B").Exento

        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " + ex.Message)
        End Try

    End Function

#End Region

#Region "METODO 02: Percepciones  Exentas"

    '/// Septimo Dia
    '                                                  {v2.2.1.00}
    '   MOD_GLOBAL_PARAMS.PagoVigencia = GLOBAL_PARAMS.PagoSD
    '   Aplica:			 
    '           No: S.D. pendientes entraran en     F1 Nominas
    '           De forma Normal solo se presenta  en Vigencias de Sueldo
    '           Se Usa para Pago de S.D. ANTERIORES "CONGELADOS/Liquidados" via PagoLiquidacion

    ' Poliza del S.D.: 
    '           Se controla por el Sist. Config.>Loparamsoc|DescuentosSD => Struct'Parampar.SepdDescNoTrab'
    '           Se controla via vigencia: Kardex>Concepto02 los S.D pagados no se controlan e /poliza de aver en Asistencias

    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object


        Try
            ' The With block targets concept 02; the DNOM, SEPD and global parameter lookups
            ' inside it refer to other entries of the same collection.
            With mCONCEPTOS.Item("02")

                If .Capturado Then

                    ' A captured Cap1 is a count of rest days: it is priced at the daily salary,
                    ' added to the DNOM day total and stored as the SEPD total, e.g. 2 days at 300
                    ' gives 600 and adds 2 to DNOM. Cap2 and Cap3 are direct amounts tried in that
                    ' order.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        mCONCEPTOS.Item("SEPD").Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else

                    ' When PagoVigencia is "NO" the day count is taken from SEPD.Cap1, otherwise
                    ' from SEPD.Total; either way it is priced at the current daily salary. The
                    ' string comparison is exact, so any other value, including a different case,
                    ' picks SEPD.Total.
                    If MOD_GLOBAL.gPARAMS02.PagoVigencia() = "NO" Then
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If

                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If

            End With
            ' Unlike the salary methods, this result is not added to PGR1.
            mCONCEPTOS.Item("02").Exento = 0
            mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento


        Catch ex As Exception

            MessageBox.Show("p_02_SeptimoDia : " + ex.Message)
        End Try
    End Function

    '/// Faltas injustificadas
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object


        Try
            With mCONCEPTOS.Item("02A")

                If .Capturado Then

                    ' Captured days set the DIASF counter and produce a negative total, e.g. 3
                    ' days at 250 gives -750; Cap2 and Cap3 are used as entered, with no sign
                    ' change.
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
                    ' Not captured: the day count is copied from DIASF into Cap1 and priced at the
                    ' daily salary as a deduction.
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total

                    If mCONCEPTOS.Item("DIASF").Total >= 15 Then
                        .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    Else
                        .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    End If

                End If

                ' Gravado carries the same negative value as Total.
                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " + ex.Message)
        End Try
    End Function

    '/// Faltas por Incapacidad
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object


        Try

            With mCONCEPTOS.Item("02B")

                ' Same scheme as unjustified absences with DINCAP as the day counter: captured
                ' days set DINCAP and are negated, otherwise DINCAP's total is read back into Cap1
                ' and priced negatively.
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
                    .Total = mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " + ex.Message)
        End Try
    End Function

    '/// Faltas por Incapacidad
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object


        Try

            With mCONCEPTOS.Item("02C")

                ' Same absence scheme, with DIASM as the day counter.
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
                    .Total = mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " + ex.Message)
        End Try
    End Function

    '/// Faltas por Inapcidad RT
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object


        Try

            With mCONCEPTOS.Item("02D")

                ' Same absence scheme, with DIAST as the day counter.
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
                    .Total = mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " + ex.Message)
        End Try
    End Function

    '/// Permiso solidario (Faltas por Inapcidad)
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object


        Try

            With mCONCEPTOS.Item("02E")

                ' Same absence scheme, with DIASO as the day counter.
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
                    .Total = mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " + ex.Message)
        End Try
    End Function

    '/// Permiso Sin Sueldo (Faltas por Inapcidad)
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object


        Try

            With mCONCEPTOS.Item("02F")

                ' Same absence scheme, with DIASP as the day counter.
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
                    .Total = mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " + ex.Message)
        End Try
    End Function

    '/// Falta por Retardos.
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object


        Try

            With mCONCEPTOS.Item("02G")

                If .Capturado Then

                    ' DIASR is reset to zero first, so when Cap1 is zero the day counter stays at
                    ' zero for any later reader.
                    mCONCEPTOS.Item("DIASR").Total = 0
                    Dim _d As Double = 0
                    Dim _h As Double = 0
                    Dim _m As Double = 0

                    ' Unlike the other absence concepts, all three captures are combined: Cap1 in
                    ' days, Cap2 in hours at a fixed 8-hour day, Cap3 in minutes. For a daily
                    ' salary of 240 with 1 day, 2 hours and 30 minutes: -240, -60 and -15, total
                    ' -315.
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        _d = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    End If

                    If .Cap2 <> 0 Then
                        _h = (.Cap2 * (mTRABAJADOR.SueldoDiario / 8)) * -1
                    End If

                    If .Cap3 <> 0 Then
                        _m = ((.Cap3 * ((mTRABAJADOR.SueldoDiario / 8) / 60)) * -1)
                    End If

                    .Total = _d + _h + _m

                Else

                    ' Not captured: only whole days from DIASR are deducted; no hours or minutes
                    ' apply.
                    .Cap1 = mCONCEPTOS.Item("DIASR").Total
                    .Total = mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario * -1

                End If


                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " + ex.Message)
        End Try
    End Function

    '/// Falta por Suspendido
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object


        Try

            With mCONCEPTOS.Item("02H")

                ' Same absence scheme, with DIASS as the day counter.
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
            MessageBox.Show("p_02H_Suspendido : " + ex.Message)
        End Try
    End Function

    '/// Permiso con Sueldo
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object


        Try

            With mCONCEPTOS.Item("02I")

                If .Capturado Then

                    ' Paid leave: same capture scheme with DIASC as the counter, but the total
                    ' stays positive, e.g. 2 days at 300 gives 600.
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
                    .Total = mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " + ex.Message)
        End Try
    End Function


    '/// Permiso por Paternidad
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object


        Try

            With mCONCEPTOS.Item("02P")

                ' When captured, Cap1 is taken as the amount itself, not as days; otherwise the
                ' days in DPXP are priced at the daily salary as a positive amount.
                If .Capturado Then
                    .Total = .Cap1
                Else
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " + ex.Message)
        End Try
    End Function

    '/// Permiso por Matrimonio
    Public Function p_02Q_PermisoMatrimonio(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object


        Try

            With mCONCEPTOS.Item("02Q")

                ' Same as paternity leave, with DMAT supplying the days.
                If .Capturado Then
                    .Total = .Cap1
                Else
                    .Cap1 = mCONCEPTOS.Item("DMAT").Total
                    .Total = mCONCEPTOS.Item("DMAT").Total * mTRABAJADOR.SueldoDiario
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02Q_PermisoMatrimonio : " + ex.Message)
        End Try
    End Function

    '/// Permiso por Defuncion.
    Public Function p_02S_PermisoDefunsion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object


        Try

            With mCONCEPTOS.Item("02S")

                ' Same as paternity leave, with DDEF supplying the days.
                If .Capturado Then
                    .Total = .Cap1
                Else
                    .Cap1 = mCONCEPTOS.Item("DDEF").Total
                    .Total = mCONCEPTOS.Item("DDEF").Total * mTRABAJADOR.SueldoDiario
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02S_PermisoDefunsion : " + ex.Message)
        End Try
    End Function

    '/// Permiso por Horas.
    '///V2.1.1.1 
    Public Function p_02T_Permiso_Por_Horas(mTRABAJADOR As CLS_TRABAJADORc,
                                  mPERIODO As CLS_PERIODO,
                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  mSALDOS As CLS_SALDOS_COLLECTION,
                                  mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object


        Try

            'P_02T (POR HORAS)
            Dim c = mCONCEPTOS
            Dim t = mTRABAJADOR

            'SI FUE CAPTURADO NO ES DIA
            If c.Item("02T").Capturado = True Then
                ' Cap1 is hours priced at one eighth of the daily salary and negated, e.g. 3 hours
                ' at 400 a day gives -150. Without capture Total is left as it was.
                c.Item("02T").Total = ((t.SueldoDiario / 8) * c.Item("02T").Cap1) * -1
            End If

            c.Item("02T").Exento = 0
            c.Item("02T").Gravado = c.Item("02T").Total - c.Item("02T").Exento

        Catch ex As Exception
            MessageBox.Show("p_02T_Permiso_Por_Horas : " + ex.Message)
        End Try
    End Function

    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object


        Try

            With mCONCEPTOS.Item("02J")

                ' Same absence scheme, with DIASX as the day counter and a negative total.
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
                    .Total = mCONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " + ex.Message)
        End Try
    End Function

#End Region


#Region "METODO 03: Comisiones y Bonos"

    '/// Comisiones
    Public Function p_03_Comisiones(mTRABAJADOR As CLS_TRABAJADORc,
                                 mPERIODO As CLS_PERIODO,
                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 mANUALES As CLS_COLLECTION_CONCEPTOS,
                                 mSALDOS As CLS_SALDOS_COLLECTION,
                                 mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            'p_03 =Comision
            With mCONCEPTOS

                ' Capturado is not checked; the first nonzero of Cap1, Cap2 and Cap3 becomes
                ' Total. If all three are zero Total keeps its previous value, which is still
                ' added to PGR1.
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If


                .Item("PGR1").Total += .Item("03").Total

                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " + ex.Message)
        End Try

    End Function

#End Region

#Region "METODO 04: HORAS"

    '/// Cuartos extras
    Public Function p_04_CuartosExtras(mTRABAJADOR As CLS_TRABAJADORc,
                                  mPERIODO As CLS_PERIODO,
                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  mSALDOS As CLS_SALDOS_COLLECTION,
                                  mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object


        Try

            'p_04 =Cuartos extras
            Dim c = mCONCEPTOS
            Dim t = mTRABAJADOR

            ' Total is cleared first, so an uncaptured concept ends at zero rather than keeping an
            ' earlier value.
            c.Item("04").Total = 0

            If c.Item("04").Capturado = True Then
                ' Cap1 counts hours at one eighth of the daily salary and Cap2 is an amount added
                ' on top; e.g. 400 a day, Cap1 of 3 and Cap2 of 20 gives 150 + 20 = 170. The
                ' result is not added to PGR1.
                c.Item("04").Total = ((t.SueldoDiario / 8) * c.Item("04").Cap1)
                c.Item("04").Total += c.Item("04").Cap2
            End If

            c.Item("04").Exento = 0
            c.Item("04").Gravado = c.Item("04").Total - c.Item("04").Exento


        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " + ex.Message)
        End Try

    End Function

#End Region

End Class
