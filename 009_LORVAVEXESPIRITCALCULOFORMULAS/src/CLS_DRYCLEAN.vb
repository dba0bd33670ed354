' Computes one worker's payroll concepts by reading and writing entries of a shared concept
' collection keyed by codes such as "01", "DNOM", "DIASF" and "PGR1". Most day-based concepts
' follow one pattern. A manual capture treats Cap1 as a day count multiplied by SueldoDiario, and
' Cap2 or Cap3 as a fixed amount. Without a capture, the days come from a counter concept. Concept
' "02" reads the Total that p_01_Sueldo leaves on "01", and several methods add onto PGR1 with +=,
' so the call order and calling each method once per run matter. Every method shows its errors in
' a MessageBox and swallows them, and none assigns a return value, so each returns Nothing.
#Region "Imports"

Imports LORVAVEX.Datos
Imports LORVAVEX.ESPIRIT.MOD_CONSULTAS
Imports System.Windows.Forms

#End Region

Partial Public Class CLS_DRYCLEAN
    Implements I_FORMULARIO

#Region "Campos"

    Dim OPERACION As String

#End Region

#Region "Metodos"

    ''' <summary>
    ''' CALCULA EL SUELDO REGULAR
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ''Razon: No deja cambiar el Sueldo diario en la nomina
        ''   Fecha: 29-08-2012 

        Try
            Dim Trab As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO
            With Conceptos

                ' Capturado marks a manually entered concept. Cap1 (days) wins over Cap2 (amount),
                ' and Cap3 is not consulted here, unlike most other concepts in this class.
                If .Item("01").Capturado = True Then 'Manual

                    If .Item("01").Cap1 <> 0 Then
                        ' Overwrites DNOM with the captured days, so code that later reads DNOM
                        ' sees the manual count. For example, SueldoDiario 300 and Cap1 7 give
                        ' DNOM 7 and a Total of 2100.
                        .Item("DNOM").Total = .Item("01").Cap1
                        .Item("01").Total = Trab.SueldoDiario * .Item("01").Cap1
                    ElseIf .Item("01").Cap2 <> 0 Then
                        ' Cap2 is taken as the final amount, with no multiplication by the daily
                        ' salary.
                        .Item("01").Total = .Item("01").Cap2
                    Else
                        .Item("01").Total = 0
                    End If

                Else

                    ' The parameter picks the day source: exactly "NO" uses DNOM, and any other
                    ' value, including different casing, uses DVIG.
                    If MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                        .Item("01").Cap1 = .Item("DNOM").Total
                    Else
                        .Item("01").Cap1 = .Item("DVIG").Total
                    End If


                    ' The kardex is loaded on the same worker object just before the vigencia
                    ' check and the period call made on it.
                    Trab.LoadKardexBasico()
                    ' When the vigencia check passes, the Total comes from vig_sueldo_diario as
                    ' filled by the period call, and the Cap1 set just above is not used in the
                    ' amount.
                    If Trab.GetValidaSueldosVigenciaMovimiento(Trab.ClaveCompania.Trim(), Periodo.TipoNomina.ToString().Trim()) = True Then
                        Trab.MovimientoEnPeriodoActualVigenciasSueldoDiario(Trab, Periodo.TipoNomina.ToString().Trim())
                        .Item("01").Total = Trab.vig_sueldo_diario
                    Else
                        ' Fallback: days times the daily salary, for example 300 × 7 = 2100.
                        .Item("01").Total = Trab.SueldoDiario * .Item("01").Cap1
                    End If

                End If

                ' Exento is always zero, so Gravado always equals Total for this concept.
                .Item("01").Exento = 0
                .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                ' PGR1 is never cleared here, so whatever it held before the call carries in, and
                ' a second call in the same run would add the salary twice.
                .Item("PGR1").Total += Conceptos("01").Total

            End With

        Catch ex As Exception
            ' The error is only shown, so the concepts may be left partly updated when the caller
            ' continues.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' CALCULA EL SEPTIMO DIA
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Sep As CLS_CONCEPTO
            Dim Periodo As CLS_PERIODO = mPERIODO
            Sep = mCONCEPTOS("02")
            ' Clearing first means a category not starting with "S" ends with Total 0, while its
            ' Exento and Gravado keep their previous values.
            Sep.Total = 0
            ' Only the first character of Categoria is compared. An empty Categoria yields "" from
            ' Mid and gets no seventh day.
            If Mid(Periodo.Categoria, 1, 1) = "S" Then
                If Sep.Capturado Then

                    If Sep.Cap1 <> 0 Then
                        ' Captured days: for example, 1 day at 300 gives 300. DNOM grows by 1, and
                        ' SEPD.Total is replaced by the day count.
                        Sep.Total = Sep.Cap1 * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS("DNOM").Total += Sep.Cap1
                        mCONCEPTOS("SEPD").Total = Sep.Cap1
                    ElseIf Sep.Cap2 <> 0 Then
                        Sep.Total = Sep.Cap2
                    ElseIf Sep.Cap3 <> 0 Then
                        Sep.Total = Sep.Cap3
                    Else
                        Sep.Total = 0
                    End If

                Else

                    If MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                        ' With "NO" the days come from SEPD.Cap1, otherwise from SEPD.Total. In
                        ' either case the Total below is computed without this Cap1.
                        Sep.Cap1 = mCONCEPTOS("SEPD").Cap1
                    Else
                        Sep.Cap1 = mCONCEPTOS("SEPD").Total
                    End If

                    mTRABAJADOR.LoadKardexBasico()
                    If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim(), Periodo.TipoNomina.ToString().Trim()) = True Then
                        ' 0.1666 approximates one sixth of concept "01", so p_01_Sueldo must
                        ' already have set it. For example, 1800 × 0.1666 = 299.88.
                        Sep.Total = mCONCEPTOS("01").Total * 0.1666
                    Else
                        ' A sixth of the daily salary per DVIG day. For example, 300 / 6 × 6 =
                        ' 300.
                        Sep.Total = (mTRABAJADOR.SueldoDiario / 6) * mCONCEPTOS("DVIG").Total
                    End If

                End If
                ' Exento and Gravado are set only inside the "S" branch. Unlike p_01_Sueldo, this
                ' concept is not added to PGR1.
                mCONCEPTOS("02").Exento = 0
                mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)

        End Try

    End Function

    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ''Razon: No deja cambiar el Sueldo diario en la nomina
            ''   Fecha: 29-08-2012 

            Dim F As CLS_CONCEPTO = mCONCEPTOS("02A")

            ' A captured Cap1 is a day count that is also written to DIASF and turned into a
            ' deduction. For example, 2 days × 300 × -1 = -600.
            If F.Capturado Then

                If F.Cap1 <> 0 Then
                    mCONCEPTOS("DIASF").Total = F.Cap1
                    F.Total = F.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf F.Cap2 <> 0 Then
                    ' Cap2 and Cap3 are used as entered, without negation, so a captured amount
                    ' keeps whatever sign it was given.
                    F.Total = F.Cap2
                ElseIf F.Cap3 <> 0 Then
                    F.Total = F.Cap3
                Else
                    F.Total = 0
                End If

            Else

                ' Not captured: the days come from DIASF. Cap1 mirrors them so the concept records
                ' the count its Total was built from.
                F.Cap1 = mCONCEPTOS("DIASF").Total
                F.Total = (mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1)
            End If

            ' Gravado equals the negative Total, because Exento is always zero.
            F.Exento = 0
            F.Gravado = F.Total - F.Exento

        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)

        End Try

    End Function

    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ''Razon: No deja cambiar el Sueldo diario en la nomina
        ''   Fecha: 29-08-2012 

        Try
            Dim P As CLS_CONCEPTO = mCONCEPTOS("02B")
            ' Same deduction pattern as p_02A_FaltaInjust, with DINCAP as the day counter. For
            ' example, 3 days × 300 × -1 = -900.
            If P.Capturado Then

                If P.Cap1 <> 0 Then
                    mCONCEPTOS("DINCAP").Total = P.Cap1
                    P.Total = P.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf P.Cap2 <> 0 Then
                    P.Total = P.Cap2
                ElseIf P.Cap3 <> 0 Then
                    P.Total = P.Cap3
                Else
                    P.Total = 0
                End If

            Else

                ' Not captured: the days are read back from DINCAP.
                P.Cap1 = mCONCEPTOS("DINCAP").Total
                P.Total = (mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1)

            End If
            P.Exento = 0
            P.Gravado = P.Total - P.Exento

        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)

        End Try

    End Function
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ''Razon: No deja cambiar el Sueldo diario en la nomina
        ''   Fecha: 29-08-2012 

        Try
            Dim P As CLS_CONCEPTO = mCONCEPTOS("02C")
            ' Same deduction pattern, with DIASM as the day counter. A captured Cap1 day count
            ' overwrites DIASM.
            If P.Capturado Then

                If P.Cap1 <> 0 Then
                    mCONCEPTOS("DIASM").Total = P.Cap1
                    P.Total = P.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf P.Cap2 <> 0 Then
                    P.Total = P.Cap2
                ElseIf P.Cap3 <> 0 Then
                    P.Total = P.Cap3
                Else
                    P.Total = 0
                End If

            Else
                ' Not captured: the days come from DIASM and give a negative Total.
                P.Cap1 = mCONCEPTOS("DIASM").Total
                P.Total = (mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario * -1)

            End If
            P.Exento = 0
            P.Gravado = P.Total - P.Exento

        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)

        End Try

    End Function
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ''Razon: No deja cambiar el Sueldo diario en la nomina
        ''   Fecha: 29-08-2012 

        Try
            Dim P As CLS_CONCEPTO = mCONCEPTOS("02D")
            ' Same deduction pattern, with DIAST as the day counter.
            If P.Capturado Then

                If P.Cap1 <> 0 Then
                    mCONCEPTOS("DIAST").Total = P.Cap1
                    P.Total = P.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf P.Cap2 <> 0 Then
                    P.Total = P.Cap2
                ElseIf P.Cap3 <> 0 Then
                    P.Total = P.Cap3
                Else
                    P.Total = 0
                End If

            Else

                ' Not captured: DIAST days times the salary, negated.
                P.Cap1 = mCONCEPTOS("DIAST").Total
                P.Total = (mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario * -1)

            End If
            P.Exento = 0
            P.Gravado = P.Total - P.Exento

        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)

        End Try

    End Function

    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ''Razon: No deja cambiar el Sueldo diario en la nomina
        ''   Fecha: 29-08-2012 

        Try

            Dim P As CLS_CONCEPTO = mCONCEPTOS("02E")
            ' Same deduction pattern, with DIASO as the day counter.
            If P.Capturado Then

                If P.Cap1 <> 0 Then
                    mCONCEPTOS("DIASO").Total = P.Cap1
                    P.Total = P.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf P.Cap2 <> 0 Then
                    P.Total = P.Cap2
                ElseIf P.Cap3 <> 0 Then
                    P.Total = P.Cap3
                Else
                    P.Total = 0
                End If

            Else

                ' Not captured: DIASO days times the salary, negated.
                P.Cap1 = mCONCEPTOS("DIASO").Total
                P.Total = (mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario * -1)

            End If
            P.Exento = 0
            P.Gravado = P.Total - P.Exento

        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)

        End Try

    End Function

    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ''Razon: No deja cambiar el Sueldo diario en la nomina
        ''   Fecha: 29-08-2012 

        Try

            Dim P As CLS_CONCEPTO = mCONCEPTOS("02F")
            ' Same deduction pattern, with DIASP as the day counter.
            If P.Capturado Then

                If P.Cap1 <> 0 Then
                    mCONCEPTOS("DIASP").Total = P.Cap1
                    P.Total = P.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf P.Cap2 <> 0 Then
                    P.Total = P.Cap2
                ElseIf P.Cap3 <> 0 Then
                    P.Total = P.Cap3
                Else
                    P.Total = 0
                End If

            Else

                ' Not captured: DIASP days times the salary, negated.
                P.Cap1 = mCONCEPTOS("DIASP").Total
                P.Total = (mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario * -1)

            End If
            P.Exento = 0
            P.Gravado = P.Total - P.Exento

        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)

        End Try

    End Function

    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ''Razon: No deja cambiar el Sueldo diario en la nomina
        ''   Fecha: 29-08-2012 

        Try

            Dim P As CLS_CONCEPTO = mCONCEPTOS("02G")
            ' Same deduction pattern, with DIASR as the day counter. Cap1 counts days here too,
            ' charged at the full daily salary.
            If P.Capturado Then

                If P.Cap1 <> 0 Then
                    mCONCEPTOS("DIASR").Total = P.Cap1
                    P.Total = P.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf P.Cap2 <> 0 Then
                    P.Total = P.Cap2
                ElseIf P.Cap3 <> 0 Then
                    P.Total = P.Cap3
                Else
                    P.Total = 0
                End If

            Else

                ' Not captured: DIASR days times the salary, negated.
                P.Cap1 = mCONCEPTOS("DIASR").Total
                P.Total = (mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario * -1)

            End If
            P.Exento = 0
            P.Gravado = P.Total - P.Exento

        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)

        End Try

    End Function

    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ''Razon: No deja cambiar el Sueldo diario en la nomina
        ''   Fecha: 29-08-2012 

        Try

            Dim P As CLS_CONCEPTO = mCONCEPTOS("02H")
            ' Same deduction pattern, with DIASS as the day counter.
            If P.Capturado Then

                If P.Cap1 <> 0 Then
                    mCONCEPTOS("DIASS").Total = P.Cap1
                    P.Total = P.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf P.Cap2 <> 0 Then
                    P.Total = P.Cap2
                ElseIf P.Cap3 <> 0 Then
                    P.Total = P.Cap3
                Else
                    P.Total = 0
                End If

            Else

                ' Not captured: DIASS days times the salary, negated.
                P.Cap1 = mCONCEPTOS("DIASS").Total
                P.Total = (mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario * -1)

            End If
            P.Exento = 0
            P.Gravado = P.Total - P.Exento

        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)

        End Try

    End Function

    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ''Razon: No deja cambiar el Sueldo diario en la nomina
        ''   Fecha: 29-08-2012 

        Try

            Dim P As CLS_CONCEPTO = mCONCEPTOS("02I")
            ' Same structure as the deductions, but the day path is not negated, so the Total is a
            ' positive amount. For example, 2 days × 300 = 600 with DIASC.
            If P.Capturado Then

                If P.Cap1 <> 0 Then
                    mCONCEPTOS("DIASC").Total = P.Cap1
                    P.Total = P.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf P.Cap2 <> 0 Then
                    P.Total = P.Cap2
                ElseIf P.Cap3 <> 0 Then
                    P.Total = P.Cap3
                Else
                    P.Total = 0
                End If

            Else

                ' Not captured: DIASC days times the salary, kept positive.
                P.Cap1 = mCONCEPTOS("DIASC").Total
                P.Total = (mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario)

            End If
            P.Exento = 0
            P.Gravado = P.Total - P.Exento

        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)

        End Try

    End Function

    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ''Razon: No deja cambiar el Sueldo diario en la nomina
        ''   Fecha: 29-08-2012 

        Try

            Dim P As CLS_CONCEPTO = mCONCEPTOS("02J")
            ' Positive day-based concept with DIASX as the counter. It shares code "02J" with
            ' p_02J_DESCANSO_X_VAC.
            If P.Capturado Then

                If P.Cap1 <> 0 Then
                    mCONCEPTOS("DIASX").Total = P.Cap1
                    P.Total = P.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf P.Cap2 <> 0 Then
                    P.Total = P.Cap2
                ElseIf P.Cap3 <> 0 Then
                    P.Total = P.Cap3
                Else
                    P.Total = 0
                End If

            Else

                ' Not captured: DIASX days times the salary, kept positive.
                P.Cap1 = mCONCEPTOS("DIASX").Total
                P.Total = (mCONCEPTOS("DIASX").Total * mTRABAJADOR.SueldoDiario)

            End If
            P.Exento = 0
            P.Gravado = P.Total - P.Exento

        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)

        End Try

    End Function

    Public Function p_02J_DESCANSO_X_VAC(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Writes the same "02J" concept as p_02J_DescansoXVac, so whichever runs last sets its
        ' Total, and only this method adds it to PGR1.
        Try
            ''Razon: No deja cambiar el Sueldo diario en la nomina
            ''   Fecha: 29-08-2012 

            With mCONCEPTOS
                If .Item("02J").Capturado = True Then
                    ' Here a captured Cap1 is taken as the amount itself, not as days.
                    .Item("02J").Total = .Item("02J").Cap1

                Else
                    ' Not captured: DIASX days times the salary, for example 2 × 300 = 600.
                    .Item("02J").Cap1 = .Item("DIASX").Total
                    .Item("02J").Total = .Item("DIASX").Total * mTRABAJADOR.SueldoDiario

                End If
                ' PGR1 is added before Exento and Gravado are set, which does not change the
                ' result because Gravado depends only on Total.
                .Item("PGR1").Total += .Item("02J").Total
                .Item("02J").Exento = 0
                .Item("02J").Gravado = .Item("02J").Total - .Item("02J").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DESCANSO_X_VAC : " & ex.Message)

        End Try

    End Function

    Function P_02K_PERMISOS_AL_50(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' There is only a captured path. Otherwise the Total keeps whatever value it already had
        ' and is still added to PGR1.
        Try
            ''Razon: No deja cambiar el Sueldo diario en la nomina
            ''   Fecha: 29-08-2012 

            With mCONCEPTOS
                If .Item("02K").Capturado = True Then
                    ' The captured Cap1 is used as the amount.
                    .Item("02K").Total = .Item("02K").Cap1
                End If
                .Item("PGR1").Total += .Item("02K").Total
                .Item("02K").Exento = 0
                .Item("02K").Gravado = .Item("02K").Total - .Item("02K").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("P_02K_PERMISOS_AL_50 : " & ex.Message)

        End Try

    End Function


    Public Function p_02L_FaltaJust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ''Razon: No deja cambiar el Sueldo diario en la nomina
            ''   Fecha: 29-08-2012 

            Dim Fj As CLS_CONCEPTO = mCONCEPTOS("02L")
            ' Same deduction pattern as p_02A_FaltaInjust, with DIASJ as the day counter.
            If Fj.Capturado Then

                If Fj.Cap1 <> 0 Then
                    mCONCEPTOS("DIASJ").Total = Fj.Cap1
                    Fj.Total = Fj.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf Fj.Cap2 <> 0 Then
                    Fj.Total = Fj.Cap2
                ElseIf Fj.Cap3 <> 0 Then
                    Fj.Total = Fj.Cap3
                Else
                    Fj.Total = 0
                End If

            Else

                ' Not captured: DIASJ days times the salary, negated.
                Fj.Cap1 = mCONCEPTOS("DIASJ").Total
                Fj.Total = (mCONCEPTOS("DIASJ").Total * mTRABAJADOR.SueldoDiario * -1)

            End If
            Fj.Exento = 0
            Fj.Gravado = Fj.Total - Fj.Exento

        Catch ex As Exception
            MessageBox.Show("p_02L_FaltaJust : " & ex.Message)

        End Try

    End Function

    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ''Razon: Permiso de paternidad
            ''      Fecha: 10-06-2024 

            Dim Pp As CLS_CONCEPTO = mCONCEPTOS("02P")
            ' A captured Cap1 is the amount itself, and Cap2 and Cap3 are ignored. A zero Cap1
            ' gives a Total of 0.
            If Pp.Capturado Then

                If Pp.Cap1 <> 0 Then
                    Pp.Total = Pp.Cap1
                Else
                    Pp.Total = 0
                End If

            Else

                ' Not captured: DPXP days times the salary, kept positive. For example, 5 × 300 =
                ' 1500.
                Pp.Cap1 = mCONCEPTOS("DPXP").Total
                Pp.Total = (mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario)

            End If
            Pp.Exento = 0
            Pp.Gravado = Pp.Total - Pp.Exento

        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)

        End Try

    End Function

    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ''Razon: No deja cambiar el Sueldo diario en la nomina
        ''   Fecha: 29-08-2012 
        Try

            ' There is no Capturado check. Cap1, Cap2 and Cap3 are tried in that order as amounts,
            ' and when all are zero the Total keeps its previous value.
            With mCONCEPTOS

                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3

                End If

                ' The commission Total, whether new or left over, is added onto PGR1.
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' CALCULA HORAS EXTRAS
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            ' ''Razon: No deja cambiar el Sueldo diario en la nomina
            ' '' Fecha: 29-08-2012 

            With mCONCEPTOS
                ' Only a captured concept is recalculated. Otherwise its existing Total is kept
                ' and still added to PGR1.
                If .Item("04").Capturado Then
                    If .Item("04").Cap1 <> 0 Then
                        ' Cap1 is multiplied by the CuartosExtras parameter. For example, Cap1 4
                        ' with a parameter of 25 gives 100.
                        .Item("04").Total = .Item("04").Cap1 * MOD_GLOBAL.gPARAMS02.CuartosExtras
                    End If
                    ' Cap2 is added on top. Continuing the example, Cap2 50 makes 150. When Cap1
                    ' is zero the prior Total is kept and Cap2 is added onto it.
                    .Item("04").Total += .Item("04").Cap2
                End If

                ' PGR1 accumulates this concept with +=, like the other PGR1 contributors.
                .Item("PGR1").Total += .Item("04").Total
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)

        End Try
    End Function

#End Region

End Class
