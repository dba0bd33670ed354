' Computes one employee's pay and absence concepts for a period by reading and writing entries of
' a concept collection keyed by code, such as "01", "02A" or "PGR1". Most rules pick Total from
' Cap1 (a day or room count), Cap2 or Cap3 (direct amounts) when the entry was captured, and
' otherwise multiply a day counter held in another entry by the daily wage; Exento is then zeroed
' so Gravado equals Total. Salary, fee, commission and extra-room rules add into PGR1, while most
' absence rules write negative totals. Rules share day counters, so p_01_Sueldo, which assigns
' DNOM, must run before p_02_SeptimoDia, which adds to it.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports Espirit_INVERT
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_MELTANIA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Each pay rule below works on one employee and one period, and writes its results into the
    ''' concept collection it is given. Errors are caught and shown in a message box and, except in
    ''' p_01_Sueldo, are not raised again. There the run goes on with whatever values were already
    ''' written. No function
    ''' assigns a return value, so each one returns Nothing.
    ''' </summary>
    Dim OPERACION As String

#Region "PAGOS"

#Region "SUELDOS, ASIMILABLES Y HONORARIOS"

#Region "p_01_SUELDO"
    ''' <summary>
    ''' Salary for the period. Captured Cap1 is days worked, priced at the daily wage and written to
    ''' DNOM, and captured Cap2 is a direct amount. When the entry is not captured, the day count
    ''' comes from DVIG.Total whether or not DVIG was captured. E.g. 15 days at a daily wage of 300
    ''' gives Total 4500 and DNOM 15.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                ByVal modo As String) As Object

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    ' Cap1 takes priority over Cap2, and a captured entry with both at zero pays
                    ' nothing.
                    If .Item("01").Capturado = True Then
                        If .Item("01").Cap1 <> 0 Then
                            ' DNOM is assigned, not added, so any days put there earlier in the
                            ' run are replaced; p_02_SeptimoDia adds to it afterwards.
                            .Item("DNOM").Total = .Item("01").Cap1
                            .Item("01").Total = (mTRABAJADOR.SueldoDiario * .Item("01").Cap1) ' DIAS TRABAJADOS
                        ElseIf .Item("01").Cap2 <> 0 Then
                            .Item("01").Total = .Item("01").Cap2 ' directo
                        Else
                            .Item("01").Total = 0
                        End If
                    Else
                        If .Item("DVIG").Capturado = True Then
                            ' Cap1 is overwritten with the DVIG days so the stored entry shows the
                            ' days behind its Total.
                            .Item("01").Cap1 = .Item("DVIG").Total
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        Else
                            .Item("01").Cap1 = .Item("DVIG").Total
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        End If
                    End If

                    ' Nothing is exempt, so the whole amount is taxable; the other rules below
                    ' split their totals the same way.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                    ' PGR1 is only ever added to, here and in the other salary-type rules, so its
                    ' starting value for the run comes from the caller.
                    .Item("PGR1").Total += .Item("01").Total 'SUELDOS

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " + ex.Message)
            ' Rethrowing after the message lets the caller stop; values written before the failure
            ' stay in the collection.
            Throw
        End Try

    End Function

#End Region

#Region "p_01A_Honorarios"

    ''' <summary>
    ''' Fees: a captured Cap1 is the fixed amount; otherwise the full monthly salary is paid, with
    ''' no proration by days or period. E.g. uncaptured with SueldoMensual 12000 gives Total 12000,
    ''' which is also added to PGR1.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("01A").Capturado = True Then
                        .Item("01A").Total = .Item("01A").Cap1  'MONTO FIJO

                    Else
                        .Item("01A").Total = mTRABAJADOR.SueldoMensual
                    End If
                    ' Added to PGR1 before the tax split; the order has no effect because the
                    ' split touches only the "01A" entry.
                    .Item("PGR1").Total += .Item("01A").Total 'SUELDOS

                    .Item("01A").Exento = 0
                    .Item("01A").Gravado = .Item("01A").Total - .Item("01A").Exento
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " + ex.Message)
        End Try

    End Function

#End Region

#Region "p_01B_HonorariosAsimilables"

    ''' <summary>
    ''' Only a captured Cap1 sets Total; when not captured, whatever Total already holds is kept and
    ''' still added to PGR1. Cap2 and Cap3 are not read here.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                If .Item("01B").Capturado Then
                    .Item("01B").Total = .Item("01B").Cap1
                End If
                .Item("PGR1").Total += .Item("01B").Total 'SUELDOS

                .Item("01B").Exento = 0
                .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " + ex.Message)
        End Try

    End Function

#End Region

#End Region

#Region "FALTAS"

#Region "p_02_SeptimoDia"

    ''' <summary>
    ''' Seventh-day pay, a positive amount that is not added to PGR1. A captured Cap1 is a day count
    ''' priced at the daily wage, added to DNOM and assigned to SEPD; Cap2 and then Cap3 are direct
    ''' amounts. E.g. Cap1 1 at 300 gives Total 300 and DNOM grows by 1.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS.Item("02")

                If .Capturado = True Then 'se tomo de la captura

                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' Added, so the days set earlier by p_01_Sueldo are kept; running
                        ' p_01_Sueldo after this rule would replace them.
                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        mCONCEPTOS.Item("SEPD").Total = .Cap1 'SEPTIMO DIA
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else 'se tomo del sistema (alta)

                    ' PagoVigencia decides which SEPD field holds the days: Cap1 when it is
                    ' exactly "NO", otherwise Total, so any other text, including a different case
                    ' or padding, takes Total.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If

                ' Written through mCONCEPTOS.Item("02"), which is the same entry as the With
                ' target.
                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " + ex.Message)
        End Try


    End Function

#End Region


#Region "p_02A_FaltaInjust"

    ''' <summary>
    ''' Unjustified absences as a negative amount. A captured Cap1 is the number of days, stored in
    ''' DIASF and priced at the daily wage with the sign flipped; Cap2 or Cap3 are taken as given,
    ''' so their sign is whatever was captured. E.g. 2 days at 300 gives -600.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS.Item("02A")

                If .Capturado = True Then

                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else

                    ' When not captured, the days come from DIASF and are mirrored into Cap1 so
                    ' the entry shows them.
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total
                    ' Both sides of the 15-day mark give the same negative product: 20 days at 300
                    ' gives -6000, and 3 days gives -900.
                    If mCONCEPTOS.Item("DIASF").Total >= 15 Then 'Es FINIQUITO
                        .Total = (mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario) * -1
                    Else
                        .Total = (mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario) * -1
                    End If

                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " + ex.Message)
        End Try


    End Function

#End Region

#Region "p_02B_IncapEG"

    ''' <summary>
    ''' Same pattern with DINCAP as the day counter: captured Cap1 days are stored there and
    ''' deducted at the daily wage, and when not captured the days are read back from it. E.g.
    ''' DINCAP 4 at 250 gives Total -1000 and Cap1 4.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS.Item("02B")

                If .Capturado = True Then

                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else

                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                    .Total = (mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario) * -1



                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " + ex.Message)
        End Try


    End Function

#End Region

#Region "p_02C_IncapMaternidad"

    ''' <summary>
    ''' Same pattern with DIASM as the day counter; the amount is negative, e.g. 7 days at 200 gives
    ''' -1400.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS.Item("02C")

                If .Capturado = True Then

                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else

                    .Cap1 = mCONCEPTOS.Item("DIASM").Total
                    .Total = (mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario) * -1

                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " + ex.Message)
        End Try

    End Function

#End Region

#Region "p_02D_IncapRT"

    ''' <summary>
    ''' Same pattern with DIAST as the day counter: captured days overwrite DIAST, and otherwise
    ''' DIAST supplies them; e.g. 3 days at 300 gives -900.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS.Item("02D")

                If .Capturado = True Then

                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIAST").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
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

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " + ex.Message)
        End Try

    End Function

#End Region

#Region "p_02E_PermisoSolidario"

    ''' <summary>
    ''' Same pattern with DIASO as the day counter; a captured Cap2 or Cap3 bypasses the counter and
    ''' leaves DIASO untouched.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS.Item("02E")

                If .Capturado = True Then

                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASO").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else

                    .Cap1 = mCONCEPTOS.Item("DIASO").Total
                    .Total = (mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario) * -1


                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " + ex.Message)
        End Try

    End Function

#End Region

#Region "p_02F_PermisoSSueldo"

    ''' <summary>
    ''' Same pattern with DIASP as the day counter; e.g. DIASP 1 at 420 gives Total -420 and Cap1 1.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS.Item("02F")

                If .Capturado = True Then

                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASP").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else

                    .Cap1 = mCONCEPTOS.Item("DIASP").Total
                    .Total = (mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario) * -1


                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " + ex.Message)
        End Try

    End Function

#End Region

#Region "p_02G_Retardos"

    ''' <summary>
    ''' Same pattern with DIASR as the counter, so each counted unit costs a full daily wage; e.g. 2
    ''' at 300 gives -600.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS.Item("02G")

                If .Capturado = True Then

                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else

                    .Cap1 = mCONCEPTOS.Item("DIASR").Total
                    .Total = (mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario) * -1


                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " + ex.Message)
        End Try

    End Function

#End Region

#Region "p_02H_Suspendido"

    ''' <summary>
    ''' Same pattern with DIASS as the day counter; the entry is not added to PGR1, so the deduction
    ''' reaches pay only through whatever later sums these totals.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS.Item("02H")

                If .Capturado = True Then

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
            MessageBox.Show("p_02H_Suspendido : " + ex.Message)
        End Try

    End Function

#End Region


#Region "p_02I_PermisoCSueldo"

    ''' <summary>
    ''' Same pattern with DIASC as the day counter, but the total is positive, e.g. 2 days at 300
    ''' gives +600.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS.Item("02I")

                If .Capturado = True Then

                    If .Cap1 <> 0 Then
                        ' When captured, days are paid at the daily wage, the same as the
                        ' non-captured branch.
                        mCONCEPTOS.Item("DIASC").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else

                    .Cap1 = mCONCEPTOS.Item("DIASC").Total
                    .Total = (mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario) 'Como la incapacidad de enfermedad es con derecho a sueldo, es sin importar que el concepto sea de faltas, el proceso debe ser diferente.

                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " + ex.Message)
        End Try

    End Function

#End Region

#Region "p_02P_PermisoPaternidad"

    ''' <summary>
    ''' When captured, Cap1 is the amount itself, not days, and Cap2 and Cap3 are not read; DPXP is
    ''' not written back. When not captured, DPXP days are paid at the daily wage as a positive
    ''' amount, e.g. 5 days at 300 gives 1500.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
       ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS.Item("02P")

                If .Capturado = True Then

                    If .Cap1 <> 0 Then
                        .Total = .Cap1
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
            MessageBox.Show("p_02P_PermisoPaternidad : " + ex.Message)
        End Try

    End Function

#End Region

#Region "p_02J_DescansoXVac"

    ''' <summary>
    ''' Same negative pattern with DIASX as the day counter; e.g. 6 days at 250 gives -1500.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS.Item("02J")

                If .Capturado = True Then

                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASX").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else

                    .Cap1 = mCONCEPTOS.Item("DIASX").Total
                    .Total = (mCONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario) * -1


                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " + ex.Message)
        End Try

    End Function

#End Region


#End Region

#Region "COMISIONES"

#Region "p_03_Comisiones"

    ''' <summary>
    ''' Commissions have no capture check: the first non-zero of Cap1, Cap2 and Cap3 becomes Total,
    ''' e.g. Cap1 0 and Cap2 800 gives 800. When all three are zero, Total keeps its previous value,
    ''' which is still added to PGR1.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                .Item("PGR1").Total += .Item("03").Total 'SUELDOS


                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " + ex.Message)
        End Try


    End Function
#End Region

#End Region

#Region "EXTRAS"
#Region "p_04_CuartosExtras"

    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object


        Try
            Dim oDATOS As New DataTable
            Dim vl_cuartos_extras As Double = 0
            Dim vl_total_cuartos As Integer = 0
            Dim row As DataRow

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO

                        'CONSULTAR LAS INCIDENCIAS 
                        'SELECT PARA OBTENER EL TOTAL DE LAS INCIDENCIAS
                        mCONCEPTOS.Item("04").Total = 0

                        If mCONCEPTOS.Item("04").Capturado = True Then 'EN NOMINA
                            ' When captured, Cap1 rooms are priced at the configured per-room rate
                            ' and Cap2 is added as a direct amount; e.g. 3 rooms at 150 plus 20
                            ' gives 470.
                            mCONCEPTOS.Item("04").Total = mCONCEPTOS.Item("04").Cap1 * gPARAMS02.CuartosExtras 'CUARTOS EXTRAS
                            mCONCEPTOS.Item("04").Total += mCONCEPTOS.Item("04").Cap2 'CUARTOS EXTRAS

                        Else 'EN ALTA
                            ' When not captured, room count and cost are looked up for this
                            ' company and employee between the period's start and end dates,
                            ' passing the per-room rate and the upper-cased form key.
                            oDATOS = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, .FechaInicial, .FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper().Trim)
                            If oDATOS IsNot Nothing Then
                                If oDATOS.Rows.Count > 0 Then

                                    row = oDATOS.Rows(0)
                                    ' Only the first row is read, and DBNull columns become 0.
                                    vl_cuartos_extras = IIf(IsDBNull(row("COSTO_TOTAL")) = False, row("COSTO_TOTAL"), 0)
                                    vl_total_cuartos = IIf(IsDBNull(row("TOTAL_CUARTOS")) = False, row("TOTAL_CUARTOS"), 0)
                                End If
                                ' With no rows both locals stay 0, so Cap1 and Total become 0;
                                ' when the lookup returns Nothing, Cap1 keeps its earlier value
                                ' and Total stays at the reset 0.
                                mCONCEPTOS.Item("04").Cap1 = vl_total_cuartos
                                mCONCEPTOS.Item("04").Total = vl_cuartos_extras
                            End If
                        End If
                        ' Added to PGR1 from both branches.
                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("04").Total 'SUELDOS


                        mCONCEPTOS.Item("04").Exento = 0
                        mCONCEPTOS.Item("04").Gravado = mCONCEPTOS.Item("04").Total - mCONCEPTOS.Item("04").Exento

                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " + ex.Message)
        End Try


    End Function
#End Region

#End Region

#End Region

End Class
