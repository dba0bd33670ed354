' Computes payroll earning and absence amounts for one worker in one period, one function per
' concept code, each reading and writing entries of the shared concept collection mCONCEPTOS. If a
' concept was captured by hand, Cap1 (usually a count of days or units times SueldoDiario) decides
' Total, or else Cap2 or Cap3 as a ready amount. If not captured, the day count is read from a
' companion counter concept (DVIG, SEPD, DIASF, DINCAP and others) filled earlier, and the
' captured branch writes that counter back for later readers. Every function sets Exento to 0 and
' Gravado to Total. Sueldo, honorarios, comisiones and cuartos extras add into PGR1, so PGR1 must
' be set up before they run, and each must run once per calculation.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms
Imports MinetraCore.v5._2._5._2
Imports MinetraLogic.v5._2._5._2
Imports Procnasa.v5._2._5._2

Partial Public Class CLS_CRYSTAL_LORRITOR
    Implements I_FORMULARIO


    'VARIABLES DE TRABAJO

    Private OPERACION As String

    'MAPEOS DE PAGOS

    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                ByVal modo As String) As Object
        ' Sueldo. When captured with Cap1, e.g. Cap1 = 5 and SueldoDiario = 300, DNOM becomes 5
        ' and Total 1500. A nonzero Cap2 is taken as the amount itself. When nothing is captured,
        ' the day count comes from DVIG.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("01").Capturado Then
                        If .Item("01").Cap1 <> 0 Then
                            ' DNOM is assigned here, while p_02_SeptimoDia adds to it, so this
                            ' function must run before the seventh-day one for DNOM to hold both
                            ' day counts.
                            .Item("DNOM").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ElseIf .Item("01").Cap2 <> 0 Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If
                    Else
                        ' When DVIG itself was captured, its Total is used as the number of days
                        ' worked, e.g. 7 days at 300 gives 2100.
                        If .Item("DVIG").Capturado Then
                            .Item("01").Cap1 = .Item("DVIG").Total
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        Else
                            'modificado 22 enero 2020
                            .Item("01").Cap1 = .Item("DVIG").Total
                            ' The kardex is loaded on every path where neither 01 nor DVIG was
                            ' captured, before the validity check runs.
                            mTRABAJADOR.LoadKardexBasico()

                            ' VB And does not short-circuit, so GetValidaSueldosVigenciaMovimiento
                            ' runs even when modo is not "N". Only when it returns true and modo
                            ' is "N" does the total come from vigencias. In any other mode it
                            ' falls back to SueldoDiario × Cap1.
                            If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim(), mPERIODO.TipoNomina.ToString().Trim()) And modo = "N" Then
                                mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString().Trim())
                                ' vig_sueldo_diario, filled by the previous call, is taken as the
                                ' full Total and is not multiplied by Cap1.
                                .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                            Else
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                            End If
                        End If
                    End If
                    ' The whole amount is treated as taxable: Exento 0, so Gravado equals Total,
                    ' e.g. 1500 gravado for a 1500 total.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                    ' PGR1 accumulates with +=, so a second call in the same calculation would add
                    ' this salary twice.
                    .Item("PGR1").Total += .Item("01").Total
                End With
            End With
        Catch ex As Exception
            ' On an exception the message is shown and the function ends, and any fields already
            ' written, such as DNOM or Cap1, keep their new values.
            MessageBox.Show("p_01_SUELDO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Honorarios: a captured Cap1 is the amount itself, not days, and Cap2 and Cap3 are ignored.
    ''' Without capture the full SueldoMensual is paid, with no proration by days.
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
                    If .Item("01A").Capturado Then
                        .Item("01A").Total = .Item("01A").Cap1
                    Else
                        .Item("01A").Total = mTRABAJADOR.SueldoMensual
                    End If
                    ' PGR1 is summed before Exento and Gravado are set, which does not matter here
                    ' because it only reads Total.
                    .Item("PGR1").Total += .Item("01A").Total
                    .Item("01A").Exento = 0
                    .Item("01A").Gravado = .Item("01A").Total - .Item("01A").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured Cap1 sets the total. When not captured, whatever Total the concept already
    ''' holds is kept and still added to PGR1.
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
                .Item("PGR1").Total += .Item("01B").Total
                .Item("01B").Exento = 0
                .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Seventh day, paid in days times SueldoDiario. Unlike Sueldo, this amount is not added to
    ''' PGR1.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' Adds the captured days to DNOM rather than replacing it, e.g. DNOM 6
                        ' from Sueldo plus Cap1 1 gives 7.
                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        ' SEPD is overwritten with the captured days so later readers see the
                        ' hand-entered count.
                        mCONCEPTOS.Item("SEPD").Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        ' DIAS ADI X VIGENCIA
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' With PagoVigencia "NO" the day count comes from SEPD.Cap1. Any other value
                    ' uses SEPD.Total, e.g. SEPD.Total 1 at 300 gives 300.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS("SEPD").Cap1
                    Else
                        ' Si Pago vig esta activado solo toma el calculo normal SEPD
                        .Cap1 = mCONCEPTOS("SEPD").Total
                    End If


                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If
                ' These lines reach the same "02" entry through the collection, which is the
                ' object the With block already refers to.
                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unjustified absence is a deduction: days times SueldoDiario, negated. E.g. Cap1 = 2 at 300
    ''' gives DIASF 2 and Total -600.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        ' Captured Cap2 or Cap3 amounts are stored as entered, with no sign
                        ' change, so the caller decides whether they are negative.
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without capture, DIASF supplies the days and is copied to Cap1, e.g. DIASF
                    ' 16 at 250 gives Cap1 16 and Total -4000.
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total
                    If mCONCEPTOS.Item("DIASF").Total >= 15 Then
                        .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    Else
                        .Total = (mCONCEPTOS.Item("DIASF").Total) * mTRABAJADOR.SueldoDiario * -1
                    End If
                End If
                ' Negative totals give a negative Gravado, which reduces the taxable base wherever
                ' Gravado values are summed.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Incapacity for general illness follows the same deduction pattern, with DINCAP as the day
    ''' counter. A captured Cap1 overwrites DINCAP.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
                    ' Uncaptured: DINCAP days × SueldoDiario × -1, e.g. 3 days at 200 gives -600.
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
    ''' Maternity incapacity: the same negative day deduction, with DIASM as the counter.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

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
                    ' If DIASM is 0, Cap1 and Total both become 0.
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
    ''' Work-risk incapacity: the same pattern, with DIAST as the day counter.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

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
    ''' Permiso solidario: the same negative deduction, with DIASO as the day counter.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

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
    ''' Unpaid leave: deducts DIASP days at the full SueldoDiario.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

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
    ''' Retardos: each count in DIASR or Cap1 is deducted at one full SueldoDiario, e.g. 2 at 300
    ''' gives -600.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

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
                    .Total = mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Suspension: the same negative day deduction, with DIASS as the counter.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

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
            MessageBox.Show("p_02H_Suspendido : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Paid leave: unlike the other absence concepts, no -1 factor, so Total is positive, e.g. 2
    ''' days at 300 gives 600. It is not added to PGR1.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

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
    ''' Paternity leave: a captured Cap1 is the amount itself, not days, and Cap2 and Cap3 are
    ''' ignored. DPXP is only read, never written.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else

                    ' Uncaptured: DPXP days times SueldoDiario, positive, e.g. 5 days at 280 gives
                    ' 1400.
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

    ''' <summary>
    ''' Rest for vacation: a negative deduction using DIASX as the day counter. A captured Cap1
    ''' overwrites DIASX.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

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
    ''' Comisiones does not check Capturado. The first nonzero of Cap1, Cap2 and Cap3 becomes Total,
    ''' e.g. Cap1 0 and Cap2 800 gives 800. If all three are 0, the existing Total is kept and still
    ''' added to PGR1.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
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
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Extra rooms: a captured count is priced with the gPARAMS02.CuartosExtras rate. Otherwise
    ''' count and cost come from a query over the period dates.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim dtCuartoExtra As New DataTable
            Dim mCOSTO_TOTAL As Double
            Dim mTOTAL_CUARTOS As Integer
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Total is reset first, so if the query returns Nothing, 0 is what reaches
                    ' PGR1.
                    .Item("04").Total = 0
                    If .Item("04").Capturado Then
                        ' Captured: Cap1 rooms × rate plus Cap2 as an extra amount, e.g. 3 × 150 +
                        ' 50 = 500.
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                        .Item("04").Total += .Item("04").Cap2
                    Else
                        ' The query takes company and worker keys, the period's first and last
                        ' dates, the room rate and the upper-cased form key. Only its first row is
                        ' read.
                        dtCuartoExtra = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim(), mTRABAJADOR.Clave.Trim(), mPERIODO.FechaInicial, mPERIODO.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper().Trim())
                        If dtCuartoExtra IsNot Nothing Then
                            If dtCuartoExtra.Rows.Count > 0 Then
                                With dtCuartoExtra.Rows(0)
                                    ' Null columns become 0, so a row with a null cost yields a 0
                                    ' Total while still recording the room count.
                                    mCOSTO_TOTAL = IIf(Not IsDBNull(.Item("COSTO_TOTAL")), .Item("COSTO_TOTAL"), 0)
                                    mTOTAL_CUARTOS = IIf(Not IsDBNull(.Item("TOTAL_CUARTOS")), .Item("TOTAL_CUARTOS"), 0)
                                End With
                            End If
                            ' An empty table leaves both locals at 0, so Cap1 and Total are set to
                            ' 0. A Nothing result skips this and leaves Cap1 untouched.
                            .Item("04").Cap1 = mTOTAL_CUARTOS
                            .Item("04").Total = mCOSTO_TOTAL
                        End If
                    End If
                    .Item("PGR1").Total += .Item("04").Total
                    .Item("04").Exento = 0
                    .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
                End With
            End With
        Catch ex As Exception
            ' A query or conversion failure is shown here. Total keeps the 0 set at the start
            ' unless it was already replaced.
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " + ex.Message)
        End Try
    End Function


End Class
