' Computes one worker's earnings concepts for a payroll run. Each method fills Total, Exento and
' Gravado for one item of the shared mCONCEPTOS collection, and every method here sets Exento to
' 0, so Gravado equals Total. A concept either takes captured values (Capturado, with Cap1 as a
' day count and Cap2/Cap3 as amounts) or gets its days from helper items such as DVIG, SEPD, DIASF
' or DNOM and multiplies them by SueldoDiario. Most 02-family concepts store negative totals.
' Concepts 01, 01A, 01B, 03 and 04 also add into the PGR1 running total, so calling one twice
' counts it twice.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_BELVOTRA
    Implements I_FORMULARIO
    Private OPERACION As String


#Region "PERCEPCIONES"


    ''' <summary>
    ''' Pays the base salary for concept 01. The days come from the capture (Cap1), from DVIG, or
    ''' from a salary-validity calculation. The modo parameter is found only on this method and
    ''' decides whether that validity path can run.
    ''' </summary>
    Public Function p_01_Sueldo(
    ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
    ByVal modo As String) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        ' A captured Cap1 is a day count and is multiplied by the daily salary. A
                        ' captured Cap2 is a ready amount and is copied as it is. When both are 0,
                        ' Total is 0.
                        If mCONCEPTOS.Item("01").Capturado = True Then
                            If mCONCEPTOS.Item("01").Cap1 <> 0 Then
                                ' DNOM is overwritten here, while p_02_SeptimoDia adds to it with
                                ' +=. DNOM holds both day counts only if this method runs before
                                ' p_02_SeptimoDia.
                                mCONCEPTOS.Item("DNOM").Total = mCONCEPTOS.Item("01").Cap1
                                mCONCEPTOS.Item("01").Total = (mTRABAJADOR.SueldoDiario) * mCONCEPTOS.Item("01").Cap1
                            ElseIf mCONCEPTOS.Item("01").Cap2 <> 0 Then
                                ' This amount path leaves DNOM untouched. Cap2 = 5000 gives Total
                                ' 5000 whatever SueldoDiario is.
                                mCONCEPTOS.Item("01").Total = mCONCEPTOS.Item("01").Cap2
                            Else
                                mCONCEPTOS.Item("01").Total = 0
                            End If
                        Else
                            ' A captured DVIG gives the days to pay and skips the salary-validity
                            ' check below.
                            If mCONCEPTOS.Item("DVIG").Capturado = True Then
                                mCONCEPTOS.Item("01").Cap1 = mCONCEPTOS.Item("DVIG").Total
                                mCONCEPTOS.Item("01").Total = (mTRABAJADOR.SueldoDiario) * mCONCEPTOS.Item("01").Cap1
                            Else
                                'validar cuando hay cambio de sueldo en el periodo calcular despues de la fecha de movimiento
                                mCONCEPTOS.Item("01").Cap1 = mCONCEPTOS.Item("DVIG").Total
                                ' Cap1 was already set from DVIG.Total above. The kardex is loaded
                                ' only on this path, right before the validity check.
                                mTRABAJADOR.LoadKardexBasico()

                                ' Because of the innermost With, .TipoNomina is read from
                                ' mPERIODO. VB's And evaluates both sides, so
                                ' GetValidaSueldosVigenciaMovimiento runs even when modo is not
                                ' "N".
                                If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim(), .TipoNomina.ToString().Trim()) And modo = "N" Then
                                    ' The worker object is passed to its own method. The result is
                                    ' read back from vig_sueldo_diario on the next line.
                                    mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, .TipoNomina.ToString().Trim())
                                    ' vig_sueldo_diario is taken as the whole amount and is not
                                    ' multiplied by Cap1.
                                    mCONCEPTOS.Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                                Else
                                    ' Example: DVIG.Total = 15 and SueldoDiario = 400 give Cap1 =
                                    ' 15 and Total = 6000.
                                    mCONCEPTOS.Item("01").Total = (mTRABAJADOR.SueldoDiario) * mCONCEPTOS.Item("01").Cap1
                                End If

                            End If
                        End If


                        mCONCEPTOS.Item("01").Exento = 0
                        mCONCEPTOS.Item("01").Gravado = mCONCEPTOS.Item("01").Total - mCONCEPTOS.Item("01").Exento
                        ' PGR1 accumulates with +=, so it relies on being reset before the
                        ' concepts of a calculation run.
                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("01").Total

                    End With
                End With
            End With
        Catch ex As Exception
            ' Errors are shown and then passed on to the caller. Whatever was assigned before the
            ' failure stays, so PGR1 can miss this amount. Like every method here, the
            ' function returns Nothing.
            MessageBox.Show("p_01_SUELDO_ : " + ex.Message)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Pays concept 01A. A capture gives the amount in Cap1; otherwise the worker's monthly salary
    ''' is paid whole, with no day proration.
    ''' </summary>
    Public Function p_01A_Honorarios(
        ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("01A").Capturado = True Then
                        mCONCEPTOS.Item("01A").Total = mCONCEPTOS.Item("01A").Cap1
                    Else
                        ' Inside the nested With blocks, .SueldoMensual resolves to mTRABAJADOR,
                        ' the innermost target.
                        mCONCEPTOS.Item("01A").Total = .SueldoMensual
                    End If
                    ' PGR1 is updated before Exento and Gravado. The order does not matter,
                    ' because only Total is read.
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("01A").Total
                    mCONCEPTOS.Item("01A").Exento = 0
                    mCONCEPTOS.Item("01A").Gravado = mCONCEPTOS.Item("01A").Total - mCONCEPTOS.Item("01A").Exento
                End With
            End With
        Catch ex As Exception
            ' Unlike p_01_Sueldo, this handler only shows the message. The caller continues as if
            ' the call had succeeded, with whatever was assigned so far.
            MessageBox.Show("p_01A_Honorarios : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays concept 01B from the captured Cap1 and adds it to PGR1.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(
        ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ' When the concept is not captured, Total keeps whatever value it already held,
                ' and that value still goes into PGR1 below.
                If .Item("01B").Capturado = True Then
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
    ''' Pays the seventh day (concept 02) at the daily salary. Unlike 01, it does not add into PGR1.
    ''' </summary>
    Public Function p_02_SeptimoDia(
        ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' DNOM is increased rather than set. Captured 2 days added to DNOM = 12
                        ' from p_01_Sueldo give 14.
                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        ' SEPD.Total records the captured rest days and is the same field the
                        ' non-captured path can read.
                        mCONCEPTOS.Item("SEPD").Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        ' The Cap2 and Cap3 amounts are copied as they are, and they leave DNOM
                        ' and SEPD unchanged.
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    'Validar vigencia 02_SeptimoDia
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' With PagoVigencia "NO" the rest days come from SEPD.Cap1; any other
                        ' value uses SEPD.Total. gPARAMS02 is global state, read and not passed
                        ' in.
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If
                    ' Example: Cap1 = 1 and SueldoDiario = 400 give Total 400.
                    .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)
                End If
                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deducts unjustified absences (concept 02A) at the daily salary, syncing the day count with
    ''' DIASF.
    ''' </summary>
    Public Function p_02A_FaltaInjust(
        ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02A")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        ' The day count is made negative, so 2 days at 400 give Total -800.
                        ' Gravado follows the negative value.
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        ' Cap2 and Cap3 are copied without the *-1 applied to days. Cap2 = 500
                        ' gives Total +500.
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without a capture, the days come from DIASF.Total and are stored back into
                    ' Cap1.
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total
                    If mCONCEPTOS.Item("DIASF").Total >= 15 Then 'conservar lo que traen las incidencias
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

    ''' <summary>
    ''' Deducts general-illness incapacity days (concept 02B), using DINCAP as the day source or
    ''' sink, in the same pattern as 02A.
    ''' </summary>
    Public Function p_02B_IncapEG(
        ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02B")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        ' A captured Cap1 overwrites DINCAP.Total, so a later read of DINCAP sees
                        ' the captured days.
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Example: DINCAP.Total = 3 and SueldoDiario = 300 give Cap1 = 3 and Total =
                    ' -900.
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

    ''' <summary>
    ''' Deducts maternity incapacity days (concept 02C) through DIASM, with the same
    ''' captured-versus-counted logic as 02B.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(
        ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02C")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        ' The days are turned negative; a captured Cap2 or Cap3 below keeps its
                        ' own sign.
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

    ''' <summary>
    ''' Deducts work-risk incapacity days (concept 02D) through DIAST.
    ''' </summary>
    Public Function p_02D_IncapRT(
        ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
                    ' Cap1 takes the counted days, so later readers of 02D.Cap1 see the same value
                    ' as DIAST.Total.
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

    ''' <summary>
    ''' Deducts solidarity-leave days (concept 02E) through DIASO.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(
        ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02E")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASO").Total = .Cap1
                        ' Example: Cap1 = 1 and SueldoDiario = 350 give DIASO.Total = 1 and Total
                        ' = -350.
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

    ''' <summary>
    ''' Deducts unpaid-leave days (concept 02F) through DIASP.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(
        ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
                    ' If DIASP.Total is 0, Cap1 and Total both end at 0.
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

    ''' <summary>
    ''' Deducts lateness (concept 02G) through DIASR. Each unit in DIASR or Cap1 is charged one full
    ''' daily salary.
    ''' </summary>
    Public Function p_02G_Retardos(
        ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02G")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        ' Example: Cap1 = 2 at SueldoDiario 250 gives DIASR.Total = 2 and Total =
                        ' -500.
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

    ''' <summary>
    ''' Deducts suspension days (concept 02H) through DIASS.
    ''' </summary>
    Public Function p_02H_Suspendido(
        ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
                    ' Cap1 mirrors DIASS.Total, so the captured and counted paths leave Cap1 and
                    ' DIASS.Total equal.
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

    ''' <summary>
    ''' Pays leave-with-pay days (concept 02I) through DIASC. Unlike its neighbours in the 02
    ''' family, it has no *-1, so Total is positive.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(
        ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS.Item("02I")
                If .Capturado = True Then
                    ' Captured days go to DIASC and are paid, as the counted ones are.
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
                    ' Example: DIASC.Total = 2 and SueldoDiario = 400 give Cap1 = 2 and Total =
                    ' 800.
                    .Cap1 = mCONCEPTOS.Item("DIASC").Total
                    .Total = (mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays paternity leave (concept 02P). It returns a positive total and has no Cap2/Cap3
    ''' branches.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(
        ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        ' The captured Cap1 is an amount here, not a day count, and it is not
                        ' multiplied by the salary. Cap1 = 1200 gives Total 1200.
                        .Total = (.Cap1)
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without a capture, the days come from DPXP.Total and are multiplied by the
                    ' daily salary. Unlike the other day concepts, DPXP is never written back
                    ' here.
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

    ''' <summary>
    ''' Deducts rest days taken as vacation (concept 02J) through DIASX, with a negative total like
    ''' 02A.
    ''' </summary>
    Public Function p_02J_DescansoXVac(
        ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02J")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASX").Total = .Cap1
                        ' Example: Cap1 = 3 and SueldoDiario = 300 give DIASX.Total = 3 and Total
                        ' = -900.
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

    ''' <summary>
    ''' Pays commissions (concept 03) from the first non-zero of Cap1, Cap2 and Cap3. Capturado is
    ''' not checked.
    ''' </summary>
    Public Function p_03_Comisiones(
        ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ' Cap1 wins over Cap2 and Cap3. Cap1 = 0, Cap2 = 700 and Cap3 = 900 give Total
                ' 700.
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                ' When all three captures are 0, no branch runs and the previous Total is added
                ' into PGR1.
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays extra rooms (concept 04), either from the capture and the global rate or from the
    ''' totals returned by CLS_CALCULO.CalculoCuartosExtras.
    ''' </summary>
    Public Function p_04_CuartosExtras(
        ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim cuartos_extras As New DataTable
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim row As DataRow
                        Dim monto As Double = 0
                        Dim total_cuartos As Integer = 0
                        ' Resetting Total first means a Nothing result below leaves 0, not a stale
                        ' amount.
                        mCONCEPTOS.Item("04").Total = 0
                        If mCONCEPTOS.Item("04").Capturado = True Then
                            ' Example: Cap1 = 3 rooms at a CuartosExtras rate of 150 plus Cap2 =
                            ' 50 give Total 500.
                            mCONCEPTOS.Item("04").Total = mCONCEPTOS.Item("04").Cap1 * gPARAMS02.CuartosExtras
                            mCONCEPTOS.Item("04").Total += mCONCEPTOS.Item("04").Cap2
                        Else
                            ' .FechaInicial and .FechaFinal are read from mPERIODO, the innermost
                            ' With. The rate and the form key come from gPARAMS02.
                            cuartos_extras = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim(), mTRABAJADOR.Clave.Trim(),
                                                                              .FechaInicial, .FechaFinal,
                                                                              gPARAMS02.CuartosExtras,
                                                                              gPARAMS02.ClaveFormulario.ToUpper().Trim)
                            If cuartos_extras IsNot Nothing Then
                                If cuartos_extras.Rows.Count > 0 Then
                                    ' Only the first row is read. Its COSTO_TOTAL gives the amount
                                    ' and its TOTAL_CUARTOS gives the room count.
                                    row = cuartos_extras.Rows(0)
                                    ' A DBNull column becomes 0, so a row with no cost gives Total
                                    ' 0.
                                    monto = IIf(Not IsDBNull(row("COSTO_TOTAL")), row("COSTO_TOTAL"), 0)
                                    total_cuartos = IIf(Not IsDBNull(row("TOTAL_CUARTOS")), row("TOTAL_CUARTOS"), 0)
                                End If
                                ' An empty table still reaches these lines, so Cap1 and Total both
                                ' become 0. A Nothing table leaves Cap1 as it was.
                                mCONCEPTOS.Item("04").Cap1 = total_cuartos
                                mCONCEPTOS.Item("04").Total = monto
                            End If
                        End If
                        ' Both branches, and a Nothing result, feed PGR1. In the Nothing case the
                        ' amount added is the 0 set above.
                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("04").Total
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

End Class
