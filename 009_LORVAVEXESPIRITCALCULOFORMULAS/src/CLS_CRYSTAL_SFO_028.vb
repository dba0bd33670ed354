' Calculates individual concept amounts, each stored in a shared concept collection keyed by a
' code, from either captured values (the Capturado flag plus Cap1/Cap2/Cap3) or from companion
' counter concepts and the worker's daily or monthly salary. The methods share state only through
' the mCONCEPTOS items they read and write. Some methods add into the running "PGR1" total with
' +=, so each of them must run once per calculation. Several methods write or read day counters
' such as "DNOM", "SEPD" and "DIASF", so writers must run before readers and before methods that
' accumulate into the same counter. Each method ends by setting Exento to 0 and Gravado to Total.
' Exceptions are shown in a message box and not rethrown, and every method returns Nothing.
Option Explicit On


Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_SFO_028
    Implements I_FORMULARIO

    Dim OPERACION As String

#Region "Bases"

    ''' <summary>
    ''' Fills concept "01" in one of three ways: from captured days or a captured amount, from the
    ''' "DVIG" counter when that is captured, or from the worker's salary history. The modo argument
    ''' is used only to gate the salary-history path.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String) As Object
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' When captured, Cap1 counts days and Cap2 is a fixed amount. Cap1 takes
                        ' precedence, and both being zero clears the total.
                        If .Item("01").Capturado Then
                            ' For example, with 15 days and a SueldoDiario of 300, "DNOM" is set
                            ' to 15 and Total to 4500. "DNOM" is assigned here, not accumulated,
                            ' so p_02_SeptimoDia must run afterwards for its += on "DNOM" to
                            ' survive.
                            If .Item("01").Cap1 <> 0 Then
                                .Item("DNOM").Total = .Item("01").Cap1
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                            ' Cap2 is taken as a ready amount, and "DNOM" is left untouched on
                            ' this path.
                            ElseIf .Item("01").Cap2 <> 0 Then
                                .Item("01").Total = .Item("01").Cap2
                            Else
                                .Item("01").Total = 0
                            End If
                        Else
                            ' When not captured, the day count always comes from "DVIG".Total,
                            ' whether or not "DVIG" itself was captured.
                            If .Item("DVIG").Capturado Then
                                .Item("01").Cap1 = .Item("DVIG").Total
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                            Else
                                ' Cap1 still records the "DVIG" day count here, so the fallback
                                ' multiplication below has a day figure to use.
                                .Item("01").Cap1 = .Item("DVIG").Total

                                ' The kardex is loaded before the salary-history check that
                                ' follows.
                                Call mTRABAJADOR.LoadKardexBasico()
                                ' VB's And does not short-circuit, so
                                ' GetValidaSueldosVigenciaMovimiento runs even when modo is not
                                ' "N". The history path is taken only when that check returns True
                                ' and modo is exactly "N".
                                If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim) And modo = "N" Then
                                    mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim)
                                    ' On this path Total is the worker's vig_sueldo_diario as it
                                    ' stands after the preceding call. It is not multiplied by
                                    ' Cap1.
                                    .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                                Else
                                    .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                                End If
                            End If
                        End If

                        ' No part of the amount is exempt, so Gravado always equals Total.
                        .Item("01").Exento = 0
                        .Item("01").Gravado = .Item("01").Total - .Item("01").Exento

                        ' "PGR1" accumulates rather than being assigned, so calling this method
                        ' twice in one run counts the amount twice.
                        .Item("PGR1").Total += .Item("01").Total
                    End With
                End With
            End With
        Catch ex As Exception
            ' Errors are reported and swallowed. Any assignments already made to the concepts stay
            ' in place, and the caller continues.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "01A" is a flat amount: the captured Cap1 is used as money, not days, or else the
    ''' worker's SueldoMensual is used. The result is added to "PGR1".
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Only Cap1 is consulted here. Cap2 and Cap3 are ignored even when they are
                    ' nonzero.
                    If .Item("01A").Capturado Then
                        .Item("01A").Total = .Item("01A").Cap1
                    Else
                        .Item("01A").Total = mTRABAJADOR.SueldoMensual
                    End If

                    ' "PGR1" is updated before Exento and Gravado, which is harmless because only
                    ' Total is read.
                    .Item("PGR1").Total += .Item("01A").Total

                    .Item("01A").Exento = 0
                    .Item("01A").Gravado = .Item("01A").Total - .Item("01A").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "01B" is set only when captured, as the Cap1 amount. Otherwise Total keeps whatever
    ''' value it already held, and that value is still added to "PGR1".
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept "02" from captured days or amounts, or from the "SEPD" counter. Unlike
    ''' "01", this amount is not added to "PGR1" in the shown code.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02")
                If .Capturado Then
                    ' Captured days are paid at SueldoDiario and added onto "DNOM" with +=.
                    ' Because p_01_Sueldo assigns "DNOM" outright, it must run first. For example,
                    ' 2 days at 300 gives a Total of 600 and raises "DNOM" from 15 to 17.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        mCONCEPTOS.Item("SEPD").Total = .Cap1
                    ' Cap2, then Cap3, are taken as ready amounts, and neither updates "DNOM" or
                    ' "SEPD".
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Only the exact string "NO" selects the "SEPD" Cap1 source. Any other value,
                    ' including an empty one, uses "SEPD".Total.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If
                    ' The chosen day count is stored in Cap1 before pricing, so the captured and
                    ' derived paths leave Cap1 meaning the same thing.
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario

                End If
            End With

            ' These lines run outside the With block but still target item "02", giving it the
            ' same zero-exempt treatment as the other concepts.
            mCONCEPTOS.Item("02").Exento = 0
            mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "02A" is a deduction: days times SueldoDiario, negated. The same captured-or-derived
    ''' pattern, with its own day counter, is repeated by each of the following 02x absence methods.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Captured days overwrite the "DIASF" counter so that later readers see
                        ' them. For example, 2 days at 300 gives a Total of -600.
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ' Cap2 and Cap3 amounts are stored with the sign as entered and are not
                    ' negated, unlike the Cap1 path.
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' When not captured, the day count is read back from "DIASF", so whatever
                    ' filled that counter must run before this method.
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total
                    ' Both branches compute "DIASF" days × SueldoDiario × -1, so the result is the
                    ' same on either side of 15 days; for example, 16 days at 300 gives -4800.
                    If mCONCEPTOS.Item("DIASF").Total >= 15 Then
                        .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    Else
                        .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    End If
                End If

                ' A negative Total yields a negative Gravado, since Exento is 0.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same deduction pattern as "02A", using "DINCAP" as the day counter for concept "02B".
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
                    ' With no captured value and a zero "DINCAP", Cap1 and Total both become 0.
                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                    .Total = mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same negated day-count pattern for concept "02C", with "DIASM" as its counter.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
                    .Cap1 = mCONCEPTOS.Item("DIASM").Total
                    .Total = mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same negated day-count pattern for concept "02D", with "DIAST" as its counter.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same negated day-count pattern for concept "02E", with "DIASO" as its counter.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same negated day-count pattern for concept "02F", with "DIASP" as its counter.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same negated day-count pattern for concept "02G", with "DIASR" as its counter, and Cap1 is
    ''' multiplied by SueldoDiario.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same negated day-count pattern for concept "02H", with "DIASS" as its counter.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors the absence methods for concept "02I" with "DIASC", but the day amount is positive.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02I")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASC").Total = .Cap1
                        ' No -1 factor here: for example, 3 days at 300 gives +900.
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
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "02P" differs from its neighbours: a captured Cap1 is taken as an amount rather than
    ''' days, and Cap2 and Cap3 are not consulted.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' No day counter is written on the captured path, so "DPXP" keeps its
                        ' existing value.
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    ' When not captured, "DPXP" days are paid at SueldoDiario as a positive
                    ' amount.
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Negated day-count pattern for concept "02J", with "DIASX" as its counter.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "03" ignores the Capturado flag and takes the first nonzero of Cap1, Cap2 and Cap3
    ''' as an amount.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS

                ' If all three captures are zero, Total is not reset and keeps its previous value,
                ' which is still added to "PGR1".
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

    ''' <summary>
    ''' Concept "04" is priced either from captured units and an extra amount or from a database
    ''' calculation over the period's dates, then added to "PGR1".
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' This empty table is replaced by the calculation result on the non-captured path.
        Dim pr_dt_datos As New DataTable
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim pr_dr_rows As DataRow
                        Dim pr_db_total As Double = 0
                        Dim pr_in_cant_cuartos As Integer = 0
                        ' The reset guarantees a 0 Total when the calculation returns no table.
                        .Item("04").Total = 0

                        If .Item("04").Capturado Then
                            ' Cap1 units are priced at the gPARAMS02.CuartosExtras rate, plus Cap2
                            ' as an extra amount. For example, 3 units at a rate of 150 plus 50
                            ' gives a Total of 500.
                            .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                            .Item("04").Total += .Item("04").Cap2
                        Else
                            ' The calculation receives the company, worker, period dates, rate and
                            ' form key. Only the first row of its result is read.
                            pr_dt_datos = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, mPERIODO.FechaInicial, mPERIODO.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)
                            If pr_dt_datos IsNot Nothing Then
                                If pr_dt_datos.Rows.Count > 0 Then
                                    pr_dr_rows = pr_dt_datos.Rows(0)
                                    ' DBNull cells become 0 before conversion. IIf evaluates both
                                    ' arguments, but only the selected value reaches CType.
                                    pr_db_total = CType(IIf(IsDBNull(pr_dr_rows("COSTO_TOTAL")) = False, pr_dr_rows("COSTO_TOTAL"), 0), Double)
                                    pr_in_cant_cuartos = CType(IIf(IsDBNull(pr_dr_rows("TOTAL_CUARTOS")) = False, pr_dr_rows("TOTAL_CUARTOS"), 0), Integer)
                                End If
                                ' With an empty table, both locals stay 0, so Cap1 and Total are
                                ' set to 0. With Nothing, Cap1 is left unchanged and Total stays
                                ' 0.
                                .Item("04").Cap1 = pr_in_cant_cuartos
                                .Item("04").Total = pr_db_total
                            End If

                        End If

                        ' Added to "PGR1" on both paths, including when the Total is 0.
                        .Item("PGR1").Total += .Item("04").Total

                        .Item("04").Exento = 0
                        .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
                    End With
                End With
            End With

        Catch ex As Exception
            ' Errors are shown and swallowed, and "04" keeps whatever was assigned before the
            ' failure.
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

#End Region

End Class
