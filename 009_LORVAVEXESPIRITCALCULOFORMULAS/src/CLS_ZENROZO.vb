' Computes payroll concept amounts for one worker in one period, each procedure handling one
' concept key in the shared concept collection. Most procedures follow the same decision: a
' captured day count in Cap1 is multiplied by the worker's daily salary, otherwise a captured
' amount in Cap2 is taken as is, otherwise the total is zero. When nothing was captured, the days
' come from a companion day-count concept instead. The procedures pass state to each other only
' through that collection: some write day counts that others read, and DNOM is set by the salary
' procedure and then added to by the seventh-day procedure, so that call order matters. Each
' procedure writes Total, Exento and Gravado back into the concept, returns no value, and reports
' any exception in a message box instead of raising it.
Imports LORVAVEX.ESPIRIT.STRUCTURES

Partial Public Class CLS_ZENROZO : Implements I_FORMULARIO

    Private OPERACION As String

#Region " ZENROZO "
    ''' <summary>
    ''' Computes concept 01 from days times SueldoDiario. The days come from a captured value, from
    ''' DVIG, or from an in-period salary-validity calculation that runs only when modo is "N". Cap1
    ''' and Total are overwritten in place. DNOM.Total is assigned here and later incremented by
    ''' p_02_SeptimoDia, so this procedure must run first or that addition is lost.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                ByVal modo As String) As Object

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        ' The captured path gives priority to days over an amount. For example,
                        ' with Cap1 = 7 and SueldoDiario = 300 the total is 2100. If Cap1 = 0 and
                        ' Cap2 = 1500, the total is 1500 and DNOM is left untouched.
                        If mCONCEPTOS.Item("01").Capturado Then
                            If mCONCEPTOS.Item("01").Cap1 <> 0 Then
                                ' Only the captured-days path stores the day count in DNOM. The
                                ' Cap2 and zero paths keep whatever DNOM already held.
                                mCONCEPTOS.Item("DNOM").Total = mCONCEPTOS.Item("01").Cap1
                                mCONCEPTOS.Item("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("01").Cap1
                            ElseIf mCONCEPTOS.Item("01").Cap2 <> 0 Then
                                mCONCEPTOS.Item("01").Total = mCONCEPTOS.Item("01").Cap2
                            Else
                                mCONCEPTOS.Item("01").Total = 0
                            End If
                        ElseIf Not mCONCEPTOS.Item("01").Capturado Then
                            ' When 01 was not captured but DVIG was, DVIG's total is the day
                            ' count. The result then depends only on that count and the daily
                            ' salary.
                            If mCONCEPTOS.Item("DVIG").Capturado Then
                                mCONCEPTOS.Item("01").Cap1 = mCONCEPTOS.Item("DVIG").Total
                                mCONCEPTOS.Item("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("01").Cap1
                            Else
                                ' Cap1 is filled from DVIG here as well, even though DVIG was not
                                ' captured. It feeds the fallback multiplication below when the
                                ' validity path is not taken.
                                mCONCEPTOS.Item("01").Cap1 = mCONCEPTOS.Item("DVIG").Total
                                ' The kardex is loaded only on this fully uncaptured path. The
                                ' validation on the next line uses the company key and the
                                ' period's payroll type. Because And evaluates both operands, the
                                ' validation call runs even when modo is not "N".
                                mTRABAJADOR.LoadKardexBasico()
                                If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim().ToString(), .TipoNomina.ToString().Trim()) And modo = "N" Then
                                    mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, .TipoNomina.ToString().Trim())
                                    ' On this path the amount computed by the in-period validity
                                    ' routine becomes the total as is, without being multiplied by
                                    ' Cap1.
                                    mCONCEPTOS.Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                                Else
                                    mCONCEPTOS.Item("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("01").Cap1
                                End If
                            End If
                        End If
                        ' Salary is fully taxable. Exento is forced to zero, so Gravado equals
                        ' Total, for example 2100 taxable out of 2100.
                        mCONCEPTOS.Item("01").Exento = 0
                        mCONCEPTOS.Item("01").Gravado = (mCONCEPTOS.Item("01").Total) - mCONCEPTOS.Item("01").Exento
                    End With

                End With
            End With
        Catch ex As Exception
            ' An exception stops the calculation where it happened and leaves any fields already
            ' written. The message is prefixed with the procedure name so the failing concept can
            ' be identified.
            System.Windows.Forms.MessageBox.Show("p_01_SUELDO_ : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes concept 02 from days times SueldoDiario. When uncaptured, the days come from SEPD,
    ''' and the PagoVigencia setting chooses between SEPD's Cap1 and its Total.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS.Item("02")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' Captured days are added to DNOM, so the days already set by p_01_Sueldo
                        ' accumulate. For example, 6 salary days plus 1 here gives 7. SEPD.Total
                        ' is overwritten with the same count.
                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        mCONCEPTOS.Item("SEPD").Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                Else
                    ' When the setting is "NO", SEPD's captured Cap1 is used. Any other value uses
                    ' SEPD's computed Total.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If

                    ' For example, Cap1 = 1 and SueldoDiario = 300 give a total of 300. The same
                    ' formula applies whichever SEPD field supplied the days.
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario  'M-DIAS
                End If

                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_02_SeptimoDia : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes concept 02A as a negative amount, so the absence reduces pay. The absence days are
    ''' exchanged with DIASF: captured days are written into DIASF, while uncaptured runs read the
    ''' days back from DIASF. Exento is zero, so Gravado is negative too.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS.Item("02A")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        ' For example, 2 days at a daily salary of 300 give a total of -600.
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    ' A captured amount entered as a positive number is made negative, so 250
                    ' becomes -250. A value that is already negative or zero stays as it is.
                    If .Total > 0 Then .Total = .Total * -1
                Else
                    ' With nothing captured, DIASF supplies both Cap1 and the day count. A DIASF
                    ' total of 0 gives a total of 0.
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total
                    .Total = (mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario) * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_02A_FaltaInjust : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same sign and day-exchange rules as p_02A_FaltaInjust, applied to concept 02B with DINCAP as
    ''' its day-count concept.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS.Item("02B")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    If .Total > 0 Then .Total = .Total * -1
                Else
                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                    .Total = (mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario) * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_02B_IncapEG : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same sign and day-exchange rules as p_02A_FaltaInjust, applied to concept 02C with DIASM as
    ''' its day-count concept.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS.Item("02C")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    If .Total > 0 Then .Total = .Total * -1
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASM").Total
                    .Total = (mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario) * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_02C_IncapMaternidad : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same sign and day-exchange rules as p_02A_FaltaInjust, applied to concept 02D with DIAST as
    ''' its day-count concept.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS.Item("02D")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIAST").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    If .Total > 0 Then .Total = .Total * -1
                Else
                    .Cap1 = mCONCEPTOS.Item("DIAST").Total
                    .Total = (mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario) * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_02D_IncapRT : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same sign and day-exchange rules as p_02A_FaltaInjust, applied to concept 02E with DIASO as
    ''' its day-count concept.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS.Item("02E")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASO").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    If .Total > 0 Then .Total = .Total * -1
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASO").Total
                    .Total = (mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario) * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_02E_PermisoSolidario : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same sign and day-exchange rules as p_02A_FaltaInjust, applied to concept 02F with DIASP as
    ''' its day-count concept.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS.Item("02F")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASP").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    If .Total > 0 Then .Total = .Total * -1
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASP").Total
                    .Total = (mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario) * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_02F_PermisoSSueldo : " + ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Concept 02G is negative when computed from days, using DIASR as its day-count concept. It
    ''' also accepts a third captured field, Cap3. Captured amounts in Cap2 or Cap3 keep the sign
    ''' they were entered with, because no positive-to-negative conversion follows.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS.Item("02G")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ' Cap3 is consulted only when both Cap1 and Cap2 are zero.
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else

                    ' DIASR supplies the day count when nothing was captured. The total is then
                    ' always days times salary, made negative.
                    .Cap1 = mCONCEPTOS.Item("DIASR").Total
                    .Total = (mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario) * -1

                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_02G_Retardos : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same rules as p_02G_Retardos, including the Cap3 fallback and the unchanged sign of captured
    ''' amounts, applied to concept 02H with DIASS as its day-count concept.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS.Item("02H")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASS").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASS").Total
                    .Total = (mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario) * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_02H_Suspendido : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Concept 02I follows the same day-exchange pattern with DIASC, but the result stays positive.
    ''' For example, 2 days at 300 add 600 to pay instead of subtracting it.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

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
                    .Total = (mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario)
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_02I_PermisoCSueldo : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Concept 02P works like p_02I_PermisoCSueldo with DPXP as its day-count concept, and its
    ''' result is also positive.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS.Item("02P")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DPXP").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = (mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario)
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_02P_PermisoPaternidad : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Concept 03 is only a captured amount taken from Cap1. When it was not captured, Total keeps
    ''' whatever value it already had, and Gravado is derived from that value in full.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS

                If .Item("03").Capturado Then
                    .Item("03").Total = .Item("03").Cap1
                End If
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento

            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_03_COMISIONES_ : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Concept 04 either comes from a captured count times the CuartosExtras setting, a captured
    ''' amount, or a lookup through CLS_CALCULO.CalculoCuartosExtras over the period dates. The
    ''' lookup's first row supplies the count and the cost.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim dt As New DataTable
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim Row As DataRow
                        Dim Costo_Total As Double = 0
                        Dim Total_Cuartos As Integer = 0

                        ' Total is reset first, so repeated runs never carry over an earlier
                        ' amount when the lookup returns nothing.
                        mCONCEPTOS.Item("04").Total = 0

                        If mCONCEPTOS.Item("04").Capturado Then
                            ' The CuartosExtras setting acts as the unit price here. For example,
                            ' 3 captured at 50 give a total of 150.
                            If mCONCEPTOS.Item("04").Cap1 <> 0 Then '  pudieron capturar Dias y No tiempos
                                mCONCEPTOS.Item("04").Total = mCONCEPTOS.Item("04").Cap1 * gPARAMS02.CuartosExtras
                            ElseIf mCONCEPTOS.Item("04").Cap2 <> 0 Then
                                mCONCEPTOS.Item("04").Total = mCONCEPTOS.Item("04").Cap2
                            Else
                                mCONCEPTOS.Item("04").Total = 0
                            End If
                        Else

                            ' The company key, worker key and period boundaries define the lookup.
                            ' The same CuartosExtras setting and the uppercased form key are
                            ' passed along.
                            dt = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim(), mTRABAJADOR.Clave.Trim(), .FechaInicial, .FechaFinal,
                                  gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim())

                            ' If the lookup returns Nothing, Cap1 is kept and Total stays at the 0
                            ' set above. If it returns a table with no rows, Cap1 and Total both
                            ' become 0.
                            If Not dt Is Nothing Then
                                If dt.Rows.Count > 0 Then
                                    Row = dt.Rows(0)
                                    ' A DBNull column counts as 0, so a row with a null cost gives
                                    ' a total of 0 rather than an error.
                                    Costo_Total = IIf(Not IsDBNull(Row("COSTO_TOTAL")), Row("COSTO_TOTAL"), 0)
                                    Total_Cuartos = IIf(Not IsDBNull(Row("TOTAL_CUARTOS")), Row("TOTAL_CUARTOS"), 0)
                                End If
                                mCONCEPTOS.Item("04").Cap1 = Total_Cuartos
                                mCONCEPTOS.Item("04").Total = Costo_Total
                            End If
                        End If
                        mCONCEPTOS.Item("04").Exento = 0
                        mCONCEPTOS.Item("04").Gravado = (mCONCEPTOS.Item("04").Total - mCONCEPTOS.Item("04").Exento)
                    End With
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 05 pays pending days at the daily salary. The days come from a captured DPEND, from
    ''' a captured 05 amount, or, for a worker who was hired or re-entered during the previous
    ''' period, from the gap between that movement and this period's start.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                .Item("DPEND").Total = 0
                .Item("05").Total = 0

                ' DPEND takes precedence over a captured 05. If DPEND is captured with Cap1 = 0,
                ' both totals stay at the 0 set above, even when 05 has its own capture.
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = (.Item("DPEND").Total * mTRABAJADOR.SueldoDiario)
                    End If
                ElseIf .Item("05").Capturado Then
                    If .Item("05").Cap1 <> 0 Then
                        .Item("05").Total = .Item("05").Cap1
                    End If
                Else
                    ' Automatic days apply only when all of these hold: the previous period had no
                    ' perceptions, the last movement is "A" or "R", and that movement falls inside
                    ' the previous period's dates.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") _
                        AndAlso mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And
                       mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                        ' The day count is the difference from the movement date to the period
                        ' start. For example, a movement on day 10 and a period starting on day 15
                        ' give 5 days, or 1500 at a daily salary of 300.
                        .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                        ' A movement after the period start would give a negative count, so it is
                        ' clamped to 0 and produces no payment.
                        If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0

                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = (.Item("DPEND").Total * mTRABAJADOR.SueldoDiario)
                    End If
                End If

                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento

            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_05_DIAS_PENDIENTES_ : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Concept 06 is only a captured amount from Cap1 and is treated as fully exempt. When it was
    ''' not captured, the previous Total is kept.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS

                If .Item("06").Capturado Then
                    .Item("06").Total = .Item("06").Cap1
                End If
                ' The whole total goes to Exento and Gravado is zero, so 500 captured gives 500
                ' exempt and 0 taxable.
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0

            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_06_RembolsoInfonavit : " + ex.Message)
        End Try

    End Function

#End Region

End Class
