' Fills in a set of keyed concept entries inside the shared mCONCEPTOS collection for one worker
' and one period. Each function picks its amount from captured values (Cap1, Cap2, Cap3) or from
' counters that other entries hold, such as DVIG, SEPD and DIASF. Day counts are multiplied by
' mTRABAJADOR.SueldoDiario, and the deduction-style entries are negated. Every function sets
' Exento to 0 and Gravado to the same value as Total. Entries 01, 01A, 03 and 04 are also added
' into PGR1. Results are written into the items rather than returned. The shared counters (DNOM,
' PGR1) make call order and resetting matter.
Imports Microsoft
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO


Partial Public Class CLS_CRYSTAL_PELTENO
    Implements I_FORMULARIO
    Dim OPERACION As String

#Region "PERCEPCIONES"

    ''' <summary>
    ''' Total for "01" comes from one of three sources. A captured Cap1 is a day count times
    ''' SueldoDiario. Otherwise a captured Cap2 is a flat amount. If nothing was captured, the day
    ''' count is read from DVIG. For example, Cap1 = 7 and SueldoDiario = 300 give Total 2100.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        ' In the captured day-count case, DNOM.Total is overwritten with Cap1, not
                        ' added to. p_02_SeptimoDia later adds its own days to DNOM with +=, so
                        ' this function must run before it, or those days are lost.
                        If mCONCEPTOS.Item("01").Capturado = True Then
                            If mCONCEPTOS.Item("01").Cap1 <> 0 Then
                                mCONCEPTOS.Item("DNOM").Total = mCONCEPTOS.Item("01").Cap1
                                mCONCEPTOS.Item("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("01").Cap1
                            ElseIf mCONCEPTOS.Item("01").Cap2 <> 0 Then
                                mCONCEPTOS.Item("01").Total = mCONCEPTOS.Item("01").Cap2
                            Else
                                mCONCEPTOS.Item("01").Total = 0
                            End If
                        Else
                            ' When "01" itself was not captured, the day count comes from DVIG.
                            ' Whether DVIG was captured decides between the plain days × rate
                            ' formula and the validity check below.
                            If mCONCEPTOS.Item("DVIG").Capturado = True Then
                                mCONCEPTOS.Item("01").Cap1 = mCONCEPTOS.Item("DVIG").Total
                                mCONCEPTOS.Item("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("01").Cap1
                            Else
                                ' Cap1 is copied from DVIG before branching, so the day count is
                                ' recorded even when the total comes from vig_sueldo_diario rather
                                ' than from Cap1.
                                mCONCEPTOS.Item("01").Cap1 = mCONCEPTOS.Item("DVIG").Total
                                ' Called ahead of the validity check on the next line; keep this
                                ' order when moving these steps.
                                mTRABAJADOR.LoadKardexBasico()

                                ' And does not short-circuit, so
                                ' GetValidaSueldosVigenciaMovimiento runs even when modo is not
                                ' "N". The alternative path is taken only when both conditions
                                ' hold.
                                If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, .TipoNomina.ToString.Trim) And modo = "N" Then
                                    ' The worker object is passed to its own method. Afterwards
                                    ' vig_sueldo_diario is used as the whole Total, not multiplied
                                    ' by Cap1.
                                    mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, .TipoNomina.ToString.Trim)
                                    mCONCEPTOS.Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                                Else
                                    mCONCEPTOS.Item("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("01").Cap1
                                End If

                            End If
                        End If
                        ' With Exento fixed at 0, Gravado always equals Total. The subtraction
                        ' keeps the form used by every entry in this region.
                        mCONCEPTOS.Item("01").Exento = 0
                        mCONCEPTOS.Item("01").Gravado = mCONCEPTOS.Item("01").Total - mCONCEPTOS.Item("01").Exento

                        ' PGR1 accumulates with +=. It must be reset before a run, and calling
                        ' this function twice adds the amount twice.
                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("01").Total
                    End With
                End With
            End With
        Catch ex As Exception

            ' Any exception stops the remaining steps. Assignments already made stay in the
            ' collection, and the caller only sees a message box, with no error returned.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured Cap1 becomes Total directly; otherwise Total is the worker's SueldoMensual. PGR1
    ''' is increased before Exento is set, which is harmless because only Total is read.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("01A").Capturado = True Then
                        mCONCEPTOS.Item("01A").Total = mCONCEPTOS.Item("01A").Cap1
                    Else
                        mCONCEPTOS.Item("01A").Total = .SueldoMensual
                    End If
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("01A").Total
                    mCONCEPTOS.Item("01A").Exento = 0
                    mCONCEPTOS.Item("01A").Gravado = mCONCEPTOS.Item("01A").Total - mCONCEPTOS.Item("01A").Exento
                End With
            End With
        Catch ex As Exception

            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same computation as p_01A_Honorarios, including the PGR1 accumulation. Only the error text
    ''' differs, so a change to one needs the same change in the other.
    ''' </summary>
    Public Function p_01A_HonorariosPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("01A").Capturado = True Then
                        mCONCEPTOS.Item("01A").Total = mCONCEPTOS.Item("01A").Cap1
                    Else
                        mCONCEPTOS.Item("01A").Total = .SueldoMensual
                    End If
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("01A").Total
                    mCONCEPTOS.Item("01A").Exento = 0
                    mCONCEPTOS.Item("01A").Gravado = mCONCEPTOS.Item("01A").Total - mCONCEPTOS.Item("01A").Exento
                End With
            End With
        Catch ex As Exception

            MessageBox.Show("p_01A_HonorariosPeriodoEspecial : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Total is overwritten only when "01B" was captured. Otherwise it keeps whatever value the
    ''' entry already held. This entry is not added to PGR1.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("01B").Capturado = True Then
                    .Item("01B").Total = .Item("01B").Cap1
                End If

                .Item("01B").Exento = 0
                .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 is a day count. It is paid at SueldoDiario, added to DNOM and copied to
    ''' SEPD.Total. For example, DNOM 6 from p_01 plus Cap1 = 1 gives DNOM 7 and Total 300 at a
    ''' daily rate of 300.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS.Item("02")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        mCONCEPTOS.Item("SEPD").Total = .Cap1
                    ' Cap2 and then Cap3 are taken as flat amounts. The first nonzero value wins,
                    ' and neither DNOM nor SEPD changes.
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' The string comparison is exact and case-sensitive. Only "NO" reads
                    ' SEPD.Cap1; any other PagoVigencia value, including empty, reads SEPD.Total.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If
                    ' The derived day count is paid at SueldoDiario. This entry does not touch
                    ' PGR1 or DNOM in the non-captured path.
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If
                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 is a day count. It is stored in DIASF and charged as a negative amount; for
    ''' example, 2 days at 300 give -600. Cap2 and Cap3 are stored with the sign they were captured
    ''' with, not negated.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
                    ' Without capture, the day count comes from DIASF and is copied into Cap1, so
                    ' the entry shows the days it was charged for.
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total


                    If mCONCEPTOS.Item("DIASF").Total >= 15 Then

                        .Total = (mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario) * -1
                    Else

                        .Total = (mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario) * -1
                    End If

                End If
                ' Gravado takes the negative Total as well, so this entry reduces the taxable sum
                ' that is built from Gravado values.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as p_02A_FaltaInjust, with DINCAP as the day counter. A captured Cap1 is
    ''' written to DINCAP and negated; Cap2 and Cap3 pass through unchanged.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
                    .Total = ((mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario) * -1)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same negated days × SueldoDiario pattern, with DIASM holding the day count in both
    ''' directions.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
                    .Total = ((mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario) * -1)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same negated days × SueldoDiario pattern, with DIAST as the day counter.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
                    .Total = ((mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario) * -1)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same negated days × SueldoDiario pattern, with DIASO as the day counter.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
                    .Total = ((mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario) * -1)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same negated days × SueldoDiario pattern, with DIASP as the day counter.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
                    .Total = ((mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario) * -1)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same negated days × SueldoDiario pattern, with DIASR as the day counter. Cap1 is treated as
    ''' whole days at the daily rate.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
                    .Total = ((mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario) * -1)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same negated days × SueldoDiario pattern, with DIASS as the day counter.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
                    .Total = ((mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario) * -1)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Paid-permit concept, with its day count in DIASC. A captured Cap1 is paid as Cap1 *
    ''' SueldoDiario.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS.Item("02I")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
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
                    ' The non-captured path is also positive. It reads DIASC and pays days ×
                    ' SueldoDiario without the sign flip used by the neighbouring entries.
                    .Cap1 = mCONCEPTOS.Item("DIASC").Total
                    .Total = (mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 is a flat amount, not a day count. DPXP is not updated, and Cap2 and Cap3
    ''' are ignored. Without capture, DPXP days are paid at SueldoDiario as a positive amount.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same negated days × SueldoDiario pattern, with DIASX as the day counter.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
                    .Total = ((mCONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario) * -1)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' There is no Capturado check. The first nonzero of Cap1, Cap2 and Cap3 becomes Total. If all
    ''' three are 0, Total keeps its previous value, and that value is still added to PGR1.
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
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function

    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' The table is declared outside Try so it exists for the whole function. It is only filled
        ' in the non-captured branch.
        Dim tblCuartos As New DataTable
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO

                        Dim dr As DataRow = Nothing
                        Dim dblCosto As Double = 0
                        Dim intCuartosExtras As Integer = 0

                        ' Total starts at 0. So if the lookup returns Nothing, the entry ends at 0
                        ' and PGR1 gets nothing, while Cap1 keeps its old value.
                        mCONCEPTOS.Item("04").Total = 0

                        If mCONCEPTOS.Item("04").Capturado = True Then
                            ' A captured Cap1 is a unit count priced at gPARAMS02.CuartosExtras,
                            ' and Cap2 is added as a flat amount. For example, Cap1 = 3, a rate of
                            ' 50 and Cap2 = 20 give 170.
                            mCONCEPTOS.Item("04").Total = mCONCEPTOS.Item("04").Cap1 * gPARAMS02.CuartosExtras
                            mCONCEPTOS.Item("04").Total += mCONCEPTOS.Item("04").Cap2
                        Else
                            ' The calculation receives trimmed keys, the period dates, the same
                            ' rate and the upper-cased form key. Only the first returned row is
                            ' read.
                            tblCuartos = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, .FechaInicial, .FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)
                            If Not tblCuartos Is Nothing Then
                                If tblCuartos.Rows.Count > 0 Then
                                    dr = tblCuartos.Rows(0)

                                    ' IIf evaluates both arguments. A DBNull in either column
                                    ' falls back to 0, so a row of nulls yields 0 units and 0
                                    ' cost.
                                    dblCosto = CDbl(IIf(Not IsDBNull(dr("COSTO_TOTAL")), dr("COSTO_TOTAL"), 0))
                                    intCuartosExtras = CInt(IIf(Not IsDBNull(dr("TOTAL_CUARTOS")), dr("TOTAL_CUARTOS"), 0))
                                End If

                                ' An empty table still reaches these assignments, setting Cap1 and
                                ' Total to 0. Only a Nothing table skips them.
                                mCONCEPTOS.Item("04").Cap1 = intCuartosExtras
                                mCONCEPTOS.Item("04").Total = dblCosto
                            End If
                        End If
                        ' The entry joins the same PGR1 accumulation as "01", "01A" and "03", so
                        ' it is double counted if the function runs twice without a reset.
                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("04").Total
                        mCONCEPTOS.Item("04").Exento = 0
                        mCONCEPTOS.Item("04").Gravado = mCONCEPTOS.Item("04").Total - mCONCEPTOS.Item("04").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try

    End Function


#End Region
End Class
