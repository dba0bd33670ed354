' Works out one worker's payroll concepts for a period by reading and writing entries of a shared
' concept collection looked up by string keys. Each method fills one concept from the first
' non-zero captured field (Cap1, Cap2, Cap3) when Capturado is set. Otherwise it derives Cap1 from
' a companion day-count entry and multiplies it by the worker's SueldoDiario. Order matters:
' p_01_Sueldo seeds "01" and "DNOM", which p_02_SeptimoDia then adds to. Any exception goes to a
' MessageBox, leaving whatever was written before it.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.ADO_NOMINA
Imports Minetra_App.Entidad

Partial Public Class CLS_BAHIA
    Implements I_FORMULARIO

    Private OPERACION As String
    ''' <summary>
    ''' Fills concept "01". Only modo "N" allows the salary-change path. mANUALES, mSALDOS and
    ''' mTIEMPoEXTRA are not read here.
    ''' </summary>
    Public Function p_01_Sueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, modo As String)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        ' Captured values win over anything derived from the day-count entries.
                        If mCONCEPTOS.Item("01").Capturado Then
                            If mCONCEPTOS.Item("01").Cap1 <> 0 Then
                                ' Captured days overwrite "DNOM" here, and p_02_SeptimoDia later
                                ' adds to it, so this method has to run first for that sum to be
                                ' right.
                                mCONCEPTOS.Item("DNOM").Total = mCONCEPTOS.Item("01").Cap1

                                ' Cap1 counts days, so with SueldoDiario 300 and Cap1 7 the total
                                ' is 2100.
                                mCONCEPTOS.Item("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("01").Cap1
                            Else
                                If mCONCEPTOS.Item("01").Cap2 <> 0 Then
                                    ' Cap2 is taken as a finished amount with no multiplication,
                                    ' and "DNOM" is left as it was.
                                    mCONCEPTOS.Item("01").Total = mCONCEPTOS.Item("01").Cap2

                                Else

                                    mCONCEPTOS.Item("01").Total = 0
                                End If
                            End If
                        Else
                            'PREGUNTAR SI SE LE PAGO CON VIGENCIA
                            If gPARAMS02.PagoVigencia = "NO" Then
                                ' Any PagoVigencia value other than "NO" takes the days from
                                ' "DVIG" instead of "DNOM".
                                mCONCEPTOS.Item("01").Cap1 = mCONCEPTOS.Item("DNOM").Total
                            Else
                                mCONCEPTOS.Item("01").Cap1 = mCONCEPTOS.Item("DVIG").Total
                            End If

                            'PREGUNTAR SI TUBO CAMBIO DE SUELDO
                            mTRABAJADOR.LoadKardexBasico()
                            ' Inside the nested With blocks, .TipoNomina resolves to mPERIODO, the
                            ' innermost With target. Because this is And rather than AndAlso, the
                            ' salary check still runs when modo is not "N".
                            If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim(), .TipoNomina.ToString.Trim) = True And modo = "N" Then 'revisar si hubo cambio de sueldo
                                mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, .TipoNomina.ToString.Trim())
                                ' On this path the total is vig_sueldo_diario, read right after
                                ' the call above, and is not multiplied by Cap1.
                                mCONCEPTOS.Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                            Else
                                mCONCEPTOS.Item("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("01").Cap1
                            End If


                        End If
                        ' No part of the concept is exempt, so Gravado always equals the whole
                        ' total on every path.
                        mCONCEPTOS.Item("01").Exento = 0
                        mCONCEPTOS.Item("01").Gravado = mCONCEPTOS.Item("01").Total
                    End With
                End With
            End With
        Catch ex As Exception
            ' A missing key or failed call ends the method here, leaving "01" partly updated.
            MessageBox.Show("p_01_SUELDO_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Fills concept "02". When it is not captured, its amount is merged into "01" and then zeroed,
    ''' so "02" itself ends at 0.
    ''' </summary>
    Public Function p_02_SeptimoDia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)
                        ' Uses += on "DNOM", so this relies on p_01_Sueldo having set "DNOM"
                        ' first. Running it twice counts the days twice.
                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        mCONCEPTOS.Item("SEPD").Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else


                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' The "NO" setting reads the Cap1 of "SEPD", while the other setting reads
                        ' its Total.
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1

                    Else
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If
                    ' With SueldoDiario 300 and 1 day, the total is 300, and all of it is passed
                    ' on to "01" below.
                    .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)

                    ' "DVIG" is raised whichever PagoVigencia branch chose the days above.
                    mCONCEPTOS.Item("DVIG").Total += .Cap1
                    mCONCEPTOS.Item("DNOM").Total += .Cap1
                    mCONCEPTOS.Item("01").Total += .Total
                    mCONCEPTOS.Item("01").Gravado += .Total
                    ' "01".Cap1 ends up as the "DVIG" day count even when p_01_Sueldo took it from
                    ' "DNOM". For example, "DVIG" at 6 plus 1 gives 7.
                    mCONCEPTOS.Item("01").Cap1 = mCONCEPTOS.Item("DVIG").Total
                    ' Zeroing "SEPD" and this concept keeps the amount from being counted both
                    ' here and in "01". Gravado below therefore also comes out 0.
                    mCONCEPTOS.Item("SEPD").Total = 0
                    .Total = 0
                End If
                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento

            End With
        Catch Ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " + Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills the deduction concept "02A", tied to day entry "DIASF". Days times SueldoDiario are
    ''' negated, so 2 days at 300 gives -600. The other 02 methods down to p_02J follow the same
    ''' pattern with their own day entries.
    ''' </summary>
    Public Function p_02A_FaltaInjust(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS.Item("02A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        ' Captured days are also written back to "DIASF", so the day entry matches
                        ' what was charged.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If .Cap2 <> 0 Then
                            ' A Cap2 or Cap3 amount keeps the sign it was entered with, unlike the
                            ' Cap1 path, which negates.
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    ' When not captured, the flow reverses: the day entry feeds Cap1, so Cap1
                    ' always shows the days used.
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total
                    .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                ' Gravado copies the total, so it is negative whenever a deduction applied.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same negated-days pattern for concept "02B", linked to day entry "DINCAP". Captured days are
    ''' stored there, and when not captured they are read from there.
    ''' </summary>
    Public Function p_02B_IncapEG(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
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

    ''' <summary>
    ''' Same negated-days pattern for concept "02C", linked to day entry "DIASM".
    ''' </summary>
    Public Function p_02C_IncapMaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02C")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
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

    ''' <summary>
    ''' Same negated-days pattern for concept "02D", linked to day entry "DIAST".
    ''' </summary>
    Public Function p_02D_IncapRT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02D")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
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

    ''' <summary>
    ''' Same negated-days pattern for concept "02E", linked to day entry "DIASO".
    ''' </summary>
    Public Function p_02E_PermisoSolidario(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02E")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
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

    ''' <summary>
    ''' Same negated-days pattern for concept "02F", linked to day entry "DIASP".
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02F")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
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

    ''' <summary>
    ''' Same negated-days pattern for concept "02G", linked to day entry "DIASR". Cap1 still counts
    ''' whole days at SueldoDiario.
    ''' </summary>
    Public Function p_02G_Retardos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02G")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASR").Total
                    .Total = mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch Ex As Exception
            MessageBox.Show("p_02G_Retardos : " + Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same negated-days pattern for concept "02H", linked to day entry "DIASS".
    ''' </summary>
    Public Function p_02H_Suspendido(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02H")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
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

    ''' <summary>
    ''' Concept "02I" follows the 02 pattern with day entry "DIASC" but is not negated, so 2 days at
    ''' 300 gives +600.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02I")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASC").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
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

    ''' <summary>
    ''' In concept "02P", a captured Cap1 is a finished amount, while a derived Cap1 holds days from
    ''' "DPXP". The same field therefore means different things on the two paths, and Cap2 and Cap3
    ''' are ignored.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    If .Cap1 <> 0 Then

                        ' No day entry is updated here, unlike the other 02 methods.
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    ' For example, 5 days in "DPXP" at SueldoDiario 300 gives 1500.
                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same negated-days pattern for concept "02J", linked to day entry "DIASX".
    ''' </summary>
    Public Function p_02J_DescansoXVac(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02J")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASX").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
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

    ''' <summary>
    ''' Concept "03" ignores Capturado and takes the first non-zero of Cap1, Cap2 and Cap3 as an
    ''' amount.
    ''' </summary>
    Public Function p_03_Comisiones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            'REVISAR DE DONDE SACA EL DATO O CAPTURISTA
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                Else
                    If .Item("03").Cap2 <> 0 Then
                        .Item("03").Total = .Item("03").Cap2
                    Else
                        ' If all three fields are zero, Total keeps its earlier value rather than
                        ' being reset to 0.
                        If .Item("03").Cap3 <> 0 Then
                            .Item("03").Total = .Item("03").Cap3
                        End If
                    End If
                End If
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' For a captured "04", Cap1 times the gPARAMS02.CuartosExtras rate is added to Cap2. For
    ''' example, Cap1 3 at rate 50 with Cap2 20 gives 170.
    ''' </summary>
    Public Function p_04_CuartosExtras(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("04").Capturado Then
                    If .Item("04").Cap1 <> 0 Then
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    Else
                        .Item("04").Total = 0
                    End If
                    ' Cap2 is added even when Cap1 is zero, so an amount alone still counts.
                    .Item("04").Total += .Item("04").Cap2
                End If
                ' When not captured, Total is left as it was and only Gravado is recomputed from
                ' it.
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " + ex.Message)
        End Try
    End Function

    Public Function p_05_DiasPendientes(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' "DPEND" is cleared on every call so an old day count cannot carry over. "05" is
                ' not cleared, so it keeps its old values when no branch below sets it.
                .Item("DPEND").Total = 0
                'PARA CORREGIR LOS DIAS PENDIENTES EN CASO DE SER CAPTURADOS

                If .Item("DPEND").Capturado Then
                    ' A captured entry with Cap1 zero leaves the days at 0 and does not fall
                    ' through to the automatic calculation below.
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = (.Item("DPEND").Total * mTRABAJADOR.SueldoDiario)
                    End If
                Else
                    ' The automatic path needs no earlier PercPeriodoAnt and a last movement of
                    ' "A" or "R". Plain And and Or evaluate every operand.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" _
                    Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        ' The bounds are inclusive, so a movement on either end date of the
                        ' earlier period still counts.
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then

                            ' Counts calendar days from the movement date to this period's
                            ' FechaInicial. For example, a movement six days before the start
                            ' gives 6, which at SueldoDiario 300 makes "05" 1800.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = (.Item("DPEND").Total * mTRABAJADOR.SueldoDiario)
                        End If
                    End If

                End If

                ' Gravado follows whatever Total "05" holds, including a value from an earlier run
                ' when no branch applied.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "06" uses the same first-non-zero rule as "03", with no Capturado check. When all
    ''' fields are zero, the old Total stays.
    ''' </summary>
    Public Function p_06_Destajos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("06").Cap1 <> 0 Then
                    .Item("06").Total = .Item("06").Cap1
                Else
                    If .Item("06").Cap2 <> 0 Then
                        .Item("06").Total = .Item("06").Cap2
                    Else
                        If .Item("06").Cap3 <> 0 Then
                            .Item("06").Total = .Item("06").Cap3
                        End If
                    End If
                End If
                .Item("06").Exento = 0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_DESTAJOS_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For a captured "07", Cap1 days at SueldoDiario are added to the Cap2 amount. For example, 2
    ''' days at 300 plus 50 gives 650. When not captured, Total is left as it was.
    ''' </summary>
    Public Function p_07_NivelacionPuesto(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("07").Capturado Then
                    .Item("07").Total = (.Item("07").Cap1 * mTRABAJADOR.SueldoDiario) + .Item("07").Cap2
                End If

                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_NivelacionPuesto_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For a captured "08", each Cap1 unit is worth twice SueldoDiario, plus Cap2. For example,
    ''' Cap1 1 at 300 with Cap2 0 gives 600.
    ''' </summary>
    Public Function p_08_DescDespensa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("08").Capturado Then
                    .Item("08").Total = (.Item("08").Cap1 * (mTRABAJADOR.SueldoDiario * 2)) + .Item("08").Cap2
                End If

                ' As in the other methods, nothing is exempt, so Gravado equals Total even when
                ' Total was not recomputed.
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08_DescDespensa_() : " + ex.Message)
        End Try
    End Function

End Class
