' Computes payroll concept amounts for one worker in one period, with one function per concept key
' in a shared concept collection. Each function checks the concept's Capturado flag: captured
' entries use Cap1 as a quantity times a rate, or Cap2 (and for 02H, Cap3) as a flat amount;
' uncaptured entries pull their quantity from a companion counter concept or an external
' calculation. Results are written back into the collection as Total, Exento and Gravado, and the
' functions return Nothing. Some functions write counters that others read, so call order matters:
' p_01 overwrites DNOM.Total and p_02 then adds to it.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.VB6.BD
Imports LORVAVEX.ESPIRIT.ION
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO

Partial Public Class CLS_CRYSTAL_TORTANOR_523
    Implements I_FORMULARIO
    Dim mOPERACION As String

#Region " MOD:  p_01  SUELDO "
    ' 01_Sueldo
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String) As Object
        Try
            Dim tra As CLS_TRABAJADORc = mTRABAJADOR
            Dim con As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Example: Cap1 = 7 and SueldoDiario = 300 give Total = 2100 and DNOM.Total = 7. When
            ' Cap1 is 0 and Cap2 is 1500, Total is 1500 and no day count is recorded.
            If con("01").Capturado = True Then
                If con("01").Cap1 <> 0 Then
                    con("DNOM").Total = con("01").Cap1
                    con("01").Total = tra.SueldoDiario * con("01").Cap1
                Else
                    If con("01").Cap2 <> 0 Then
                        con("01").Total = con("01").Cap2
                    Else
                        con("01").Total = 0
                    End If
                End If
            Else
                ' Both branches take Cap1 from DVIG.Total, so the day count depends only on DVIG's
                ' current total, whether or not DVIG was captured.
                If con("DVIG").Capturado = True Then
                    con("01").Cap1 = con("DVIG").Total
                    con("01").Total = tra.SueldoDiario * con("01").Cap1
                Else
                    con("01").Cap1 = con("DVIG").Total
                    con("01").Total = tra.SueldoDiario * con("01").Cap1
                End If
            End If

            ' Exento is forced to zero, so the full Total is reported as Gravado. This Total minus
            ' Exento pattern closes most of the concepts in this class.
            con("01").Exento = 0
            con("01").Gravado = con("01").Total - con("01").Exento
        Catch ex As Exception
            ' An exception skips the remaining assignments, so Total, Exento and Gravado may keep
            ' values from before the failure. The caller only sees the message box.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " MOD:  p_02  SEPTIMO DIA "
    ''' <summary>
    ''' Seventh-day concept "02". A captured Cap1 is priced at the daily salary, added onto
    ''' DNOM.Total (which p_01 sets by assignment, so p_01 must run first), and stored as
    ''' SEPD.Total. Uncaptured, the days come from SEPD.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS("02")

                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' The += accumulates onto DNOM. Running this twice in one pass would count
                        ' the days twice.
                        mCONCEPTOS("DNOM").Total += .Cap1
                        mCONCEPTOS("SEPD").Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            .Total = 0
                        End If
                    End If
                Else

                    ' Any PagoVigencia value other than "NO" reads SEPD.Total instead of
                    ' SEPD.Cap1. Example: with SEPD.Cap1 = 1, SEPD.Total = 2 and a daily salary of
                    ' 300, "NO" gives Total 300 and any other value gives 600.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS("SEPD").Total
                    End If

                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If

            End With
            ' Applied after the With block, but it targets the same "02" entry.
            mCONCEPTOS("02").Exento = 0
            mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento

        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function
#End Region

#Region " MOD:  p_02A  FALTA INJUST(a)O "
    ''' <summary>
    ''' Unexcused-absence deduction "02A", with day counter DIASF. A captured Cap1 is priced at the
    ''' daily salary and negated; a captured Cap2 is a flat amount. Example: Cap1 = 2 and salary 300
    ''' give Total -600 and DIASF.Total = 2.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS("02A")

                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        ' The captured day count is written back to DIASF so that readers of the
                        ' counter see the same days used here.
                        mCONCEPTOS("DIASF").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            .Total = 0
                        End If
                    End If

                    ' The sign flip makes a flat Cap2 deduction negative whether it was entered as
                    ' 500 or -500; both end as -500. A Cap1 result is already negative unless the
                    ' salary is negative.
                    If .Total > 0 Then
                        .Total = .Total * -1
                    End If

                Else
                    ' Uncaptured, the days come from DIASF.Total and are mirrored into Cap1. This
                    ' branch has no sign normalization, so a negative counter or salary would
                    ' produce a positive Total.
                    .Cap1 = mCONCEPTOS("DIASF").Total
                    .Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                ' Inside the With, these apply to "02A". Gravado equals the negative Total.
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function
#End Region

#Region " MOD:  p_02B  INCAPACIDAD E.G. "
    ''' <summary>
    ''' Same deduction pattern as 02A for concept "02B", with DINCAP as the day counter: captured
    ''' days are negated and written to DINCAP, flat amounts are forced negative, and uncaptured
    ''' days are read from DINCAP.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS("02B")

                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            .Total = 0
                        End If
                    End If

                    ' Normalizes captured flat amounts to a negative deduction, as in 02A.
                    If .Total > 0 Then
                        .Total = .Total * -1
                    End If

                Else
                    ' Uncaptured, DINCAP.Total supplies both the displayed Cap1 and the day count
                    ' priced at the daily salary.
                    .Cap1 = mCONCEPTOS("DINCAP").Total
                    .Total = mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function
#End Region

#Region " MOD:  p_02C  INCAPACIDAD MATERNIDAD "
    ''' <summary>
    ''' Same deduction pattern for concept "02C", using DIASM as the shared day counter in both
    ''' directions.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS("02C")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            .Total = 0
                        End If
                    End If

                    ' Positive captured results are negated so that 02C always reduces pay when
                    ' captured.
                    If .Total > 0 Then
                        .Total = .Total * -1
                    End If

                Else
                    .Cap1 = mCONCEPTOS("DIASM").Total
                    .Total = mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function
#End Region

#Region " MOD:  p_02D  INCAPACIDAD RT "
    ''' <summary>
    ''' Same deduction pattern for concept "02D", using DIAST as the day counter.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS("02D")

                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            .Total = 0
                        End If
                    End If

                    ' Sign normalization for captured entries, matching the other deduction
                    ' concepts.
                    If .Total > 0 Then
                        .Total = .Total * -1
                    End If

                Else
                    .Cap1 = mCONCEPTOS("DIAST").Total
                    .Total = mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try

    End Function
#End Region

#Region " MOD:  p_02E  PERMISO SOLIDARIO "
    ''' <summary>
    ''' Same deduction pattern for concept "02E", using DIASO as the day counter.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS("02E")

                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            .Total = 0
                        End If
                    End If

                    If .Total > 0 Then
                        .Total = .Total * -1
                    End If

                Else
                    ' Uncaptured: the days come from DIASO.Total. Example: 3 days at 250 gives
                    ' Total -750.
                    .Cap1 = mCONCEPTOS("DIASO").Total
                    .Total = mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try

    End Function
#End Region

#Region " MOD:  p_02F  PERMISO S/SUELDO "
    ''' <summary>
    ''' Same deduction pattern for concept "02F", using DIASP as the day counter.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS("02F")

                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            .Total = 0
                        End If
                    End If

                    ' A captured Cap2 of 400 becomes -400 here; a Cap1 result is already negative.
                    If .Total > 0 Then
                        .Total = .Total * -1
                    End If

                Else
                    .Cap1 = mCONCEPTOS("DIASP").Total
                    .Total = mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function
#End Region

#Region " MOD:  p_02G  RETARDOS "
    ''' <summary>
    ''' Same deduction pattern for concept "02G", using DIASR as the day counter. Cap1 is still
    ''' multiplied by the full daily salary, just as the day-based concepts are.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS("02G")

                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            .Total = 0
                        End If
                    End If

                    If .Total > 0 Then
                        .Total = .Total * -1
                    End If

                Else
                    .Cap1 = mCONCEPTOS("DIASR").Total
                    .Total = mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function
#End Region

#Region " MOD:  p_02H  SUSPENDIDO "
    ''' <summary>
    ''' Suspension deduction "02H", using the DIASS counter. It differs from the other deductions by
    ''' adding Cap3 as a third flat-amount fallback, consulted only when both Cap1 and Cap2 are
    ''' zero.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS("02H")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            ' Example: Cap1 = 0, Cap2 = 0, Cap3 = 200 gives Total 200, which the
                            ' following sign check turns into -200.
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If

                    If .Total > 0 Then
                        .Total = .Total * -1
                    End If

                Else
                    .Cap1 = mCONCEPTOS("DIASS").Total
                    .Total = mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function
#End Region

#Region " MOD:  p_02I  PERMISO CON SUELDO "
    ''' <summary>
    ''' Paid-leave concept "02I", using the DIASC counter. Its branches match the deductions, but
    ''' nothing is negated, so the result adds to pay. Example: 2 days at 300 gives +600.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02I")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASC").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            .Total = 0
                        End If
                    End If
                Else
                    ' Uncaptured: the day count comes from DIASC.Total and is mirrored into Cap1.
                    .Cap1 = mCONCEPTOS("DIASC").Total
                    .Total = mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Concept "02P", with the same positive pattern as 02I but using DPXP as the day counter, read
    ''' when uncaptured and written when Cap1 is captured.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02P")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DPXP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            .Total = 0
                        End If
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DPXP").Total
                    .Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function
#Region " MOD: p_03 COMISIONES "
    ' 03_COMISIONES
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' Commissions concept "03". Only a captured entry changes Total, by taking Cap1 as a
        ' monetary amount. Uncaptured, Total keeps whatever value the collection already held. The
        ' whole amount is then taxable.
        Try
            Dim con As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If con("03").Capturado = True Then
                con("03").Total = con("03").Cap1
            End If
            con("03").Exento = 0.0#
            con("03").Gravado = con("03").Total - con("03").Exento
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " MOD: p_04 CUARTOS EXTRAS "
    ''' <summary>
    ''' Concept "04": captured entries use Cap1 as a count priced at the unit rate
    ''' gPARAMS02.CuartosExtras, or Cap2 as a flat amount. Uncaptured entries take both count and
    ''' amount from an external calculation for the worker and period.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim con As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim tra As CLS_TRABAJADORc = mTRABAJADOR
        Dim per As CLS_PERIODO = mPERIODO
        Dim dt As New DataTable
        Try
            Dim reg As DataRow
            Dim imp As Double = 0
            Dim cant As Integer = 0
            ' Total starts at zero so that an uncaptured entry whose query returns Nothing ends
            ' with Total 0. In that case Cap1 keeps its previous value.
            con("04").Total = 0.0

            If con("04").Capturado = True Then
                If con("04").Cap1 <> 0.0 Then
                    ' Example: Cap1 = 3 and a rate of 150 give Total 450.
                    con("04").Total = con("04").Cap1 * gPARAMS02.CuartosExtras
                Else
                    If con("04").Cap2 <> 0.0 Then
                        con("04").Total = con("04").Cap2
                    Else
                        con("04").Total = 0.0
                    End If
                End If

            Else

                ' Company and worker keys are trimmed and the form key is upper-cased before the
                ' call. The rate is passed along, so the amount comes back already priced.
                dt = CALCULO.CLS_CALCULO.CalculoCuartosExtras(tra.ClaveCompania.Trim(), tra.Clave.Trim(), per.FechaInicial, per.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper().Trim())

                If Not dt Is Nothing Then
                    If dt.Rows.Count > 0 Then
                        ' Only the first row is read. Extra rows are ignored.
                        reg = dt.Rows.Item(0)
                        ' DBNull columns fall back to 0. IIf evaluates both arguments, which is
                        ' harmless here because both are plain values.
                        imp = CDbl(IIf(IsDBNull(reg("COSTO_TOTAL")) = False, reg("COSTO_TOTAL"), 0))
                        cant = CInt(IIf(IsDBNull(reg("TOTAL_CUARTOS")) = False, reg("TOTAL_CUARTOS"), 0))

                    End If

                    ' A table that exists but has no rows leaves cant and imp at their initial
                    ' zeros, so Cap1 and Total are both cleared.
                    con("04").Cap1 = cant
                    con("04").Total = imp
                End If

            End If
            con("04").Exento = 0.0#
            con("04").Gravado = con("04").Total - con("04").Exento


        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try

    End Function
#End Region
#Region " MOD: p_05  DIAS PENDIENTES "
    ' 05_DiasPendientes
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String) As Object

        ' Pending-days concept "05", paired with the DPEND day counter. A captured DPEND Cap1
        ' drives the days. Otherwise a captured "05" Cap1 is taken as an amount. Otherwise, for
        ' operation "N" only, the days are derived from dates on the worker record.
        Try
            Dim con As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Both totals are reset so that any path that assigns nothing, such as a captured
            ' DPEND with Cap1 = 0 or a non-"N" operation, ends with zero pending pay.
            con("DPEND").Total = 0.0
            con("05").Total = 0.0

            If con("DPEND").Capturado = True Then
                If con("DPEND").Cap1 <> 0 Then
                    ' Example: DPEND.Cap1 = 4 and a daily salary of 300 give DPEND.Total 4,
                    ' "05".Cap1 4 and "05".Total 1200.
                    con("DPEND").Total = con("DPEND").Cap1
                    con("05").Cap1 = con("DPEND").Total
                    con("05").Total = con("DPEND").Total * mTRABAJADOR.SueldoDiario
                End If
            Else
                If con("05").Capturado = True Then
                    If con("05").Cap1 <> 0 Then
                        ' Unlike the DPEND path, a captured "05" Cap1 is a money amount, not a day
                        ' count.
                        con("05").Total = con("05").Cap1
                    End If
                Else
                    ' Automatic derivation runs only when the operation code, trimmed, is exactly
                    ' "N".
                    If Operacion.Trim = "N" Then
                        ' This path applies when the worker had no perception in the previous
                        ' period and the last movement is "A" or "R" dated within the previous
                        ' period's bounds (inclusive). Days are counted from that movement to the
                        ' current period start.
                        If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                            If CType(mTRABAJADOR.FechaUltimoMov, DateTime) >= CType(mTRABAJADOR.FechaInicialPeriodoAnt, DateTime) And CType(mTRABAJADOR.FechaUltimoMov, DateTime) <= CType(mTRABAJADOR.FechaFinalPeriodoAnt, DateTime) Then
                                ' Example: a movement on the 10th and a current period starting on
                                ' the 16th give 6 days, which at 300 a day is 1800.
                                con("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                ' A movement dated after the period start would produce negative
                                ' days. These are clamped to zero, giving a zero amount.
                                If con("DPEND").Total < 0 Then con("DPEND").Total = 0.0
                                con("05").Cap1 = con("DPEND").Total
                                con("05").Total = con("DPEND").Total * mTRABAJADOR.SueldoDiario
                            End If
                        ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then
                            ' With no last movement recorded, the hire date takes the movement
                            ' date's place under the same previous-period window, the same day
                            ' count and the same zero clamp.
                            If CType(mTRABAJADOR.FechaIngreso, DateTime) >= CType(mTRABAJADOR.FechaInicialPeriodoAnt, DateTime) And CType(mTRABAJADOR.FechaIngreso, DateTime) <= CType(mTRABAJADOR.FechaFinalPeriodoAnt, DateTime) Then
                                con("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)
                                If con("DPEND").Total < 0 Then con("DPEND").Total = 0.0
                                con("05").Cap1 = con("DPEND").Total
                                con("05").Total = con("DPEND").Total * mTRABAJADOR.SueldoDiario
                            End If
                        End If
                    End If
                End If
            End If
            ' Whichever path ran, the full "05" Total is reported as taxable.
            con("05").Exento = 0
            con("05").Gravado = con("05").Total - con("05").Exento
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " MOD:  p_06_REMBOLSO INFONAVIT "
    ''' <summary>
    ''' Concept "06": a captured Cap1 becomes the Total. Uncaptured, Total keeps its prior value.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim con As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If con("06").Capturado = True Then
                con("06").Total = con("06").Cap1
            End If
            ' The reverse of the other concepts: the whole Total is exempt and Gravado is zero.
            ' Example: Total 800 gives Exento 800 and Gravado 0.
            con("06").Exento = con("06").Total
            con("06").Gravado = 0.0
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function
#End Region
End Class
