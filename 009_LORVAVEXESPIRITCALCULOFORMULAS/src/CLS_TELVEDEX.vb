' Fills in the amount concepts for one worker and one period, each method working on concepts
' looked up by code in the shared mCONCEPTOS collection. Each method checks its concept's
' Capturado flag: when set, Cap1 is treated as a day count or an amount and Cap2 or Cap3 as
' amounts; when clear, the day count is read from a counter concept and multiplied by
' mTRABAJADOR.SueldoDiario. Methods also write into other concepts (DNOM, SEPD, the DIAS counters,
' PGR1), so call order matters: p_02_SeptimoDia reads concept 01's Total, which p_01_Sueldo sets.
' Exceptions are caught and shown in a message box, never rethrown, and no method returns a value.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_CONCEPTO
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_COLLECTION_CONCEPTOS
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_SALDOS
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_SALDOS_COLLECTION
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_TIEMPoEXTRA
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_TIEMPoEXTRA_COLLECTION

Imports System.Data.OleDb
Imports System.Data.DataTable
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms
Partial Public Class CLS_TELVEDEX

    Implements I_FORMULARIO
    Private OPERACION As String

#Region "CONCEPTOS"

    'TRADICIONALES
    Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
         ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
         ByVal modo As String)
        ' Works out concept 01 from one of three sources: a captured day count or amount, a day
        ' count taken from DVIG or DNOM, or a vig_sueldo_diario value produced by the worker's
        ' kardex movement check when modo is "N".
        Try
            ' The inner With is the one in effect, so every leading dot below means the concept
            ' collection; worker members are always reached through mTRABAJADOR by name.
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("01").Capturado Then
                        ' Cap1 wins over Cap2; if both are zero the captured concept ends at zero.
                        If .Item("01").Cap1 <> 0.0 Then
                            ' DNOM is overwritten, not added to, with the captured day count;
                            ' p_02_SeptimoDia later adds its own captured days on top of this
                            ' value.
                            .Item("DNOM").Total = .Item("01").Cap1
                            ' For example, a Cap1 of 7 days with SueldoDiario 300 gives a Total of
                            ' 2100.
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ElseIf .Item("01").Cap2 <> 0.0 Then
                            ' A captured amount in Cap2 is taken as the Total as entered, and DNOM
                            ' is left unchanged.
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0.0
                        End If
                    Else
                        'NUEVA FORMA DE CALCULO DEL SUELDO PERIODO QUE CUBRE LOS SUELDOS POR PERIODO CUANDO SE ASIGNAN DENTRO DEL PERIODO
                        If .Item("DVIG").Capturado Then
                            ' A captured DVIG concept takes priority over the PagoVigencia setting
                            ' and also skips the kardex check, so the Total is always SueldoDiario
                            ' times DVIG's Total.
                            .Item("01").Cap1 = .Item("DVIG").Total
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        Else
                            ' Only the exact value "NO" selects the DNOM day count; any other
                            ' setting, including an empty one, selects DVIG.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                .Item("01").Cap1 = .Item("DNOM").Total
                            Else
                                .Item("01").Cap1 = .Item("DVIG").Total
                            End If

                            'Verifica si existe un Movimiento de Sueldo capturado con una vigencia dentro del Periodo
                            'De ser así toma como sueldo diario a partir de esa fecha esta nueva variable
                            mTRABAJADOR.LoadKardexBasico()
                            ' And, unlike AndAlso, evaluates both sides, so
                            ' GetValidaSueldosVigenciaMovimiento runs in every mode; only mode "N"
                            ' can take the vig_sueldo_diario path. LoadKardexBasico is called just
                            ' before it on each pass through this branch.
                            If (mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim) = True And modo = "N") Then
                                ' This call receives the worker both as its target and as its
                                ' argument, and its result is read back from
                                ' mTRABAJADOR.vig_sueldo_diario on the next line.
                                mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim)
                                ' The Total comes straight from vig_sueldo_diario; the Cap1 day
                                ' count chosen above stays on the concept but is not used in this
                                ' product.
                                .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                            Else
                                ' Same formula as the captured case: with 15 days in Cap1 and
                                ' SueldoDiario 200, the Total is 3000.
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                            End If
                        End If

                    End If

                    ' Exento is fixed at zero, so Gravado always equals the Total just computed.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                End With
            End With
        Catch ex As Exception
            ' On an error the concept keeps whatever fields were set before the failure, and the
            ' message names the method so the failing concept can be found.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try

    End Function
    ' 02 L SEPTIMO DIA
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Computes concept 02, but only for periods whose Categoria starts with "S"; it uses
        ' concept 01's Total, so p_01_Sueldo must already have run on the same collection.
        Try
            Dim dPERIODO As CLS_PERIODO
            Dim dCONC As CLS_CONCEPTO

            dPERIODO = mPERIODO
            dCONC = mCONCEPTOS.Item("02")
            ' Total is cleared first so a period with another category ends with a zero Total
            ' instead of a value left over from an earlier run.
            dCONC.Total = 0.0
            ' Only the first character of Categoria is tested, and the test is case-sensitive
            ' under the default binary string comparison; an empty Categoria fails the test.
            If Mid(dPERIODO.Categoria, 1, 1) = "S" Then
                With dCONC
                    If .Capturado Then
                        If .Cap1 <> 0.0 Then
                            ' For example, Cap1 of 1 day at SueldoDiario 300 gives 300; the same
                            ' days are added to DNOM and copied into SEPD, so the DNOM set by
                            ' p_01_Sueldo grows by this amount.
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                            mCONCEPTOS.Item("DNOM").Total += .Cap1
                            mCONCEPTOS.Item("SEPD").Total = .Cap1
                        ElseIf .Cap2 <> 0.0 Then
                            ' Cap2 and then Cap3 are taken as amounts as entered; neither one
                            ' changes DNOM or SEPD.
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0.0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0.0
                        End If
                    Else
                        ' Same PagoVigencia switch as in p_01_Sueldo, but it reads SEPD: its Cap1
                        ' when the setting is "NO", otherwise its Total.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                        Else
                            .Cap1 = mCONCEPTOS.Item("SEPD").Total
                        End If
                        mTRABAJADOR.LoadKardexBasico()
                        ' When the kardex check passes, the Total is a fixed fraction of concept
                        ' 01's Total: a 2100 salary total gives 2100 × 0.1666 = 349.86. Unlike
                        ' p_01_Sueldo, this check ignores modo.
                        If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim(), dPERIODO.TipoNomina.ToString.Trim) = True Then
                            .Total = mCONCEPTOS("01").Total * 0.1666
                        Else
                            ' Otherwise SueldoDiario is spread over six days and paid per DVIG
                            ' day: 300 / 6 × 6 DVIG days = 300. In both branches Cap1 is set but
                            ' not used in the Total.
                            .Total = mTRABAJADOR.SueldoDiario / 6.0 * mCONCEPTOS.Item("DVIG").Total
                        End If

                    End If

                    ' Exento and Gravado are set only inside the category branch, so for other
                    ' categories they keep whatever values they held before this call.
                    mCONCEPTOS.Item("02").Exento = 0.0
                    mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)

        End Try
    End Function
    ' 02A FALTAS INJUSTIFICADAS
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' Concept 02A sets the pattern that the methods through 02H, 02L and 02U repeat, each
            ' with its own counter concept. A captured Cap1 is a day count: it is written to the
            ' counter and priced negatively, e.g. 2 days at SueldoDiario 250 gives -500.
            With mCONCEPTOS.Item("02A")
                If .Capturado Then
                    If .Cap1 <> 0.0 Then
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0.0 Then
                        ' Cap2 and Cap3 are stored as entered, without the -1 applied to day
                        ' counts, and the DIASF counter is not updated on these paths.
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    ' With nothing captured, DIASF's Total supplies both Cap1 and the Total; a
                    ' zero day count gives a zero Total.
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total
                    .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0.0
                ' Exento is always zero here, so Gravado equals the Total, negative sign included.
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)

        End Try

    End Function
    ' 02B R INCAPACIDAD ENFERMEDAD GENERAL 
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                 ByVal mPERIODO As CLS_PERIODO, _
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            ' Same pattern as 02A, using DINCAP as the day counter.
            With mCONCEPTOS.Item("02B")
                If .Capturado Then
                    If .Cap1 <> 0.0 Then
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0.0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                    .Total = mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)

        End Try

    End Function

    ' 02C AM INCAPACIDAD AMATERNIDAD    
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                 ByVal mPERIODO As CLS_PERIODO, _
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            ' Same pattern as 02A, using DIASM as the day counter.
            With mCONCEPTOS.Item("02C")
                If .Capturado Then
                    If .Cap1 <> 0.0 Then
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0.0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASM").Total
                    .Total = mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Same pattern as 02A for concept 02D, using DIAST as the day counter.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                 ByVal mPERIODO As CLS_PERIODO, _
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS.Item("02D")
                If .Capturado Then
                    If .Cap1 <> 0.0 Then
                        mCONCEPTOS.Item("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0.0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIAST").Total
                    .Total = mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)

        End Try

    End Function

    ' 02E O PERMISO SOLIDARIO 
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                 ByVal mPERIODO As CLS_PERIODO, _
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            ' Same pattern as 02A, using DIASO as the day counter.
            With mCONCEPTOS.Item("02E")
                If .Capturado Then
                    If .Cap1 <> 0.0 Then
                        mCONCEPTOS.Item("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0.0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASO").Total
                    .Total = mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)

        End Try

    End Function

    ' 02F P PERMISO SIN SUELDO
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            ' Same pattern as 02A, using DIASP as the day counter.
            With mCONCEPTOS.Item("02F")
                If .Capturado Then
                    If .Cap1 <> 0.0 Then
                        mCONCEPTOS.Item("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0.0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASP").Total
                    .Total = mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)

        End Try

    End Function

    ' 02G R RETARDOS        
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            ' Same pattern as 02A, using DIASR as the day counter; the captured Cap1 is still
            ' multiplied by SueldoDiario as a count of days.
            With mCONCEPTOS.Item("02G")
                If .Capturado Then
                    If .Cap1 <> 0.0 Then
                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0.0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASR").Total
                    .Total = mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)

        End Try

    End Function

    ' 02H R SUSPENDIDO        
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            ' Same pattern as 02A, using DIASS as the day counter.
            With mCONCEPTOS.Item("02H")
                If .Capturado Then
                    If .Cap1 <> 0.0 Then
                        mCONCEPTOS.Item("DIASS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0.0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASS").Total
                    .Total = mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)

        End Try

    End Function

    ' 02I C PERMISO CON SUELDO
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                 ByVal mPERIODO As CLS_PERIODO, _
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            ' Same structure as 02A, with DIASC as the counter, but without the -1, so day counts
            ' give positive totals: 2 days at SueldoDiario 250 gives 500.
            With mCONCEPTOS.Item("02I")
                If .Capturado Then
                    If .Cap1 <> 0.0 Then
                        mCONCEPTOS.Item("DIASC").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0.0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASC").Total
                    .Total = mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)

        End Try

    End Function

    ' 02J X      
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            ' Same positive form as 02I, using DIASX as the day counter; p_02J_DESCANSO_X_VAC
            ' below also writes concept 02J.
            With mCONCEPTOS.Item("02J")
                If .Capturado Then
                    If .Cap1 <> 0.0 Then
                        mCONCEPTOS.Item("DIASX").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0.0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASX").Total
                    .Total = mCONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Writes concept 02J like p_02J_DescansoXVac, with two differences: a captured Cap1 is taken
    ''' as the amount itself, not as days, and the resulting Total is added to PGR1.
    ''' </summary>
    Function p_02J_DESCANSO_X_VAC(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                ' The inner With mTRABAJADOR is in effect here, so .SueldoDiario below is the
                ' worker's; concepts are reached through mCONCEPTOS by name.
                With mTRABAJADOR

                    If mCONCEPTOS.Item("02J").Capturado Then
                        ' Cap2 and Cap3 are never read, so a captured value must be in Cap1; the
                        ' DIASX counter is left unchanged.
                        mCONCEPTOS.Item("02J").Total = mCONCEPTOS.Item("02J").Cap1
                    Else
                        mCONCEPTOS.Item("02J").Cap1 = mCONCEPTOS.Item("DIASX").Total
                        mCONCEPTOS.Item("02J").Total = mCONCEPTOS.Item("DIASX").Total * .SueldoDiario
                    End If
                    ' PGR1 is added to rather than assigned, so every call on the same collection
                    ' adds 02J's Total to PGR1 again.
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("02J").Total
                    mCONCEPTOS.Item("02J").Exento = 0
                    mCONCEPTOS.Item("02J").Gravado = mCONCEPTOS.Item("02J").Total - mCONCEPTOS.Item("02J").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DESCANSO_X_VAC : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 02K has no day count and no counter concept: only a captured Cap1 amount sets the
    ''' Total, and that Total is added to PGR1.
    ''' </summary>
    Function P_02K_PERMISOS_AL_50(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("02K").Capturado Then
                    ' When 02K is not captured, its Total keeps whatever value it already held,
                    ' and that value is still added to PGR1 on the next line.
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

    ''' <summary>
    ''' Same pattern as 02A for concept 02L, using DIASJ as the day counter.
    ''' </summary>
    Public Function p_02L_FaltaJust(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                 ByVal mPERIODO As CLS_PERIODO, _
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("02L")

                If .Capturado Then
                    If .Cap1 <> 0.0 Then
                        mCONCEPTOS.Item("DIASJ").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0.0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASJ").Total
                    .Total = mCONCEPTOS.Item("DIASJ").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02L_FaltaJust : " & ex.Message)


        End Try
    End Function

    ''' <summary>
    ''' Concept 02M is computed only when captured: Cap1 days are priced negatively, otherwise Cap2
    ''' is taken as entered; there is no Cap3 path and no counter concept.
    ''' </summary>
    Public Function p_02M_DiasPagadosMas(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                 ByVal mPERIODO As CLS_PERIODO, _
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("02M")
                If .Capturado Then
                    If .Cap1 <> 0.0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0.0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0.0
                    End If
                End If
                ' When 02M is not captured its Total is left untouched, and Gravado is derived
                ' from that existing value.
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02M_DiasPagadosMas : " & ex.Message)


        End Try

    End Function
    'permiso que disfruta el padre un día más del que marca la ley y no  se le descuenta de vacaciones 

    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Concept 02P uses Cap1 in two ways: when captured it is the amount itself (Cap2 and Cap3
        ' are ignored), and when not captured it holds the day count copied from DPXP, priced
        ' positively at SueldoDiario.
        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    If .Cap1 <> 0.0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0.0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)

        End Try

    End Function

    ' 02U PERMISO SIN GOCE DE APOYO
    Public Function p_02U_PermisoSinGoceApoyo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                 ByVal mPERIODO As CLS_PERIODO, _
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            ' Same pattern as 02A, using DIASU as the day counter.
            With mCONCEPTOS.Item("02U")
                If .Capturado Then
                    If .Cap1 <> 0.0 Then
                        mCONCEPTOS.Item("DIASU").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0.0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASU").Total
                    .Total = mCONCEPTOS.Item("DIASU").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02U_PermisoSinGoceApoyo : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Same positive form as 02I for concept 02Z, using DIASZ as the day counter: 3 days at
    ''' SueldoDiario 200 gives 600.
    ''' </summary>
    Public Function p_02Z_PermisoConGoceContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("02Z")
                If .Capturado Then
                    If .Cap1 <> 0.0 Then
                        mCONCEPTOS.Item("DIASZ").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0.0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASZ").Total
                    .Total = mCONCEPTOS.Item("DIASZ").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02Z_PermisoConGoceContingencia : " & ex.Message)
        End Try
    End Function
#End Region

End Class
