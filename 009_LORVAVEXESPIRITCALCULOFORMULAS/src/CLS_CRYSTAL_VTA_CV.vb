' Computes one worker's payroll concepts for one period. Every function reads and writes entries
' of the shared concept collection, keyed by code strings such as "01", "DNOM" or "PGR1". Most
' functions follow one pattern: if the concept was captured, Cap1 is a day count multiplied by
' SueldoDiario, and Cap2 or Cap3 is an amount taken as is; otherwise the day count comes from a
' companion concept. p_01_Sueldo, p_01A_Honorarios, p_01B_HonorariosAsimilables, p_03_Comisiones
' and p_04_CuartosExtras add their Total into the running "PGR1" total, so call order and call
' count matter, and p_02_SeptimoDia adds to the DNOM value that p_01_Sueldo may assign. Every
' function sets Exento to 0 and Gravado to Total, and each shows any exception in a message box
' instead of rethrowing it.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_VTA_CV
    Implements I_FORMULARIO


    Dim OPERACION As String


    ''' <summary>
    ''' Works out concept "01". If it was captured, a nonzero Cap1 counts days (for example, 7 days
    ''' × SueldoDiario 300 = 2100), a nonzero Cap2 is taken as the amount, and otherwise the Total
    ''' is 0. If it was not captured, the day count comes from DVIG.Total, and the worker's
    ''' salary-validity movements may replace the days × salary product, but only when modo is "N".
    ''' The result is added to PGR1.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                  ByVal modo As String) _
                             As Object


        Try


            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        ' The Cap1/Cap2 priority holds: when both are nonzero, Cap2 is ignored.
                        If mCONCEPTOS("01").Capturado Then
                            If mCONCEPTOS("01").Cap1 <> 0 Then
                                ' DNOM.Total is assigned here, not accumulated, so anything
                                ' already in DNOM is overwritten; p_02_SeptimoDia later adds its
                                ' own days on top of this value.
                                mCONCEPTOS("DNOM").Total = mCONCEPTOS("01").Cap1
                                mCONCEPTOS("01").Total = (mTRABAJADOR.SueldoDiario * mCONCEPTOS("01").Cap1)
                            ElseIf mCONCEPTOS("01").Cap2 <> 0 Then
                                mCONCEPTOS("01").Total = mCONCEPTOS("01").Cap2
                            Else
                                mCONCEPTOS("01").Total = 0
                            End If
                        Else


                            If mCONCEPTOS("DVIG").Capturado = True Then

                                ' Cap1 is filled from DVIG, so the stored concept keeps the day
                                ' count that the product below was based on.
                                mCONCEPTOS("01").Cap1 = mCONCEPTOS("DVIG").Total
                                mCONCEPTOS("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("01").Cap1

                            Else


                                ' Cap1 is copied from DVIG before the movement check, so it is set
                                ' on both inner paths; only the fallback below multiplies by it.
                                mCONCEPTOS("01").Cap1 = mCONCEPTOS("DVIG").Total

                                ' Runs only when neither 01 nor DVIG was captured, and before the
                                ' movement check and the period-movement call below.
                                mTRABAJADOR.LoadKardexBasico()

                                ' VB's And does not short-circuit, so
                                ' GetValidaSueldosVigenciaMovimiento is called even when modo is
                                ' not "N". TipoNomina is read from mPERIODO, the innermost With
                                ' target. A Nothing ClaveCompania makes Trim throw, which lands in
                                ' the Catch.
                                If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim(), .TipoNomina.ToString.Trim()) And modo = "N" Then
                                    ' The Total is then read from vig_sueldo_diario after this
                                    ' call and used as the amount itself, not multiplied by Cap1.
                                    mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, .TipoNomina.ToString.Trim())

                                    'si hay movimientos tomo de forma diferente
                                    mCONCEPTOS("01").Total = mTRABAJADOR.vig_sueldo_diario

                                Else
                                    'dias normal
                                    mCONCEPTOS("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("01").Cap1

                                End If

                            End If

                        End If

                        ' The whole amount is treated as taxable, so Gravado always equals Total
                        ' here.
                        mCONCEPTOS("01").Exento = 0
                        mCONCEPTOS("01").Gravado = mCONCEPTOS("01").Total - mCONCEPTOS("01").Exento

                        ' PGR1 is only ever added to and never reset here, so calling this
                        ' function twice in one calculation counts the salary twice.
                        With mCONCEPTOS.Item("PGR1")
                            .Total = .Total + mCONCEPTOS("01").Total

                        End With


                    End With
                End With
            End With

        Catch ex As Exception

            ' No Return statement exists, so the function yields Nothing, whether or not an
            ' exception occurred. Any entries written before the failure, such as DNOM, keep their
            ' new values.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)

        End Try


    End Function


    ''' <summary>
    ''' Works out concept "01A". A captured Cap1 is taken as the amount directly, not multiplied by
    ''' days; otherwise the worker's SueldoMensual is used. Either way the amount is added to PGR1.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                             As Object
        Try


            With mCONCEPTOS
                With mTRABAJADOR

                    If mCONCEPTOS.Item("01A").Capturado Then
                        mCONCEPTOS.Item("01A").Total = mCONCEPTOS.Item("01A").Cap1
                    Else
                        ' Inside the inner With, SueldoMensual belongs to mTRABAJADOR; a zero
                        ' monthly salary gives a zero Total with no error.
                        mCONCEPTOS.Item("01A").Total = .SueldoMensual
                    End If

                    ' PGR1 is updated before Exento and Gravado are set, which is harmless because
                    ' only Total is read.
                    With mCONCEPTOS.Item("PGR1")
                        .Total = .Total + mCONCEPTOS("01A").Total
                    End With

                    mCONCEPTOS.Item("01A").Exento = 0
                    mCONCEPTOS.Item("01A").Gravado = mCONCEPTOS("01A").Total - mCONCEPTOS("01A").Exento


                End With
            End With

        Catch ex As Exception

            MessageBox.Show("p_01A_Honorarios : " & ex.Message)

        End Try


    End Function

    ''' <summary>
    ''' Works out concept "01B". Only a captured Cap1 sets Total; when the concept is not captured,
    ''' whatever Total it already held is still added to PGR1 and marked fully taxable.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                             As Object
        Try


            With mCONCEPTOS

                If .Item("01B").Capturado Then
                    .Item("01B").Total = .Item("01B").Cap1
                End If

                With .Item("PGR1")
                    .Total = .Total + mCONCEPTOS("01B").Total
                End With

                .Item("01B").Exento = 0
                .Item("01B").Gravado = mCONCEPTOS("01B").Total - mCONCEPTOS("01B").Exento

            End With

        Catch ex As Exception

            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)

        End Try


    End Function



    ''' <summary>
    ''' Works out concept "02". A captured Cap1 counts days: it sets Total to days × SueldoDiario,
    ''' adds the days to DNOM.Total and records them in SEPD.Total; Cap2, then Cap3, are amounts
    ''' taken as is. When not captured, the days come from SEPD. Unlike the salary concepts, this
    ''' Total is not added to PGR1.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                             As Object
        Try


            With mCONCEPTOS.Item("02")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' This relies on DNOM already holding the salary days that p_01_Sueldo
                        ' assigns; if p_01_Sueldo ran afterwards with a captured Cap1, these added
                        ' days would be overwritten.
                        mCONCEPTOS.Item("DNOM").Total = mCONCEPTOS.Item("DNOM").Total + .Cap1
                        mCONCEPTOS.Item("SEPD").Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else

                    ' The comparison is exact and case-sensitive, so any value other than "NO"
                    ' (including "no" or an empty string) takes the SEPD.Total path.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS("SEPD").Total
                    End If
                    ' Example: SEPD gives 1 day and SueldoDiario is 300, so Total = 300.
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
    ''' Works out concept "02A" as a deduction. A captured Cap1 records the days in DIASF.Total and
    ''' sets Total to the negated product (for example, 2 days × 300 = -600). Cap2 and Cap3 are
    ''' stored with the sign they were entered with, not negated.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                             As Object
        Try


            With mCONCEPTOS.Item("02A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        .Total = -1 * (.Cap1 * mTRABAJADOR.SueldoDiario)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' When not captured, the days come from DIASF.Total. Whether DIASF is 15 or
                    ' more or less, the result is -(DIASF days × SueldoDiario). DIASF must already
                    ' be filled before this runs, or the deduction is 0.
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total
                    If mCONCEPTOS.Item("DIASF").Total >= 15 Then
                        .Total = -1 * (mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario)
                    Else
                        .Total = -1 * (mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario)
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception

            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)

        End Try


    End Function

    ''' <summary>
    ''' Works out concept "02B" as a deduction, using DINCAP as its day counter. The pattern is the
    ''' same as p_02A_FaltaInjust: captured days are written to DINCAP and negated times
    ''' SueldoDiario, and Cap2 or Cap3 are kept as entered.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                             As Object
        Try


            With mCONCEPTOS.Item("02B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        .Total = -1 * (.Cap1 * mTRABAJADOR.SueldoDiario)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' When not captured, DINCAP.Total must already hold the days; a zero count
                    ' gives a zero deduction.
                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                    .Total = -1 * (mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception

            MessageBox.Show("p_02B_IncapEG : " & ex.Message)

        End Try


    End Function
    ''' <summary>
    ''' Works out concept "02C" as a deduction, using DIASM as its day counter. Captured days are
    ''' written to DIASM and charged as -(days × SueldoDiario).
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                            As Object
        Try


            With mCONCEPTOS.Item("02C")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        .Total = -1 * (.Cap1 * mTRABAJADOR.SueldoDiario)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' When not captured, the days are read back from DIASM, so the counter must be
                    ' set before this call.
                    .Cap1 = mCONCEPTOS.Item("DIASM").Total
                    .Total = -1 * (mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception

            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)

        End Try


    End Function

    ''' <summary>
    ''' Works out concept "02D" as a deduction, using DIAST as its day counter, with the same
    ''' captured and derived branches as the other day-based deductions.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                           As Object
        Try


            With mCONCEPTOS.Item("02D")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIAST").Total = .Cap1
                        .Total = -1 * (.Cap1 * mTRABAJADOR.SueldoDiario)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Example: DIAST holds 3 and SueldoDiario is 250, so Total = -750 and Gravado
                    ' = -750.
                    .Cap1 = mCONCEPTOS.Item("DIAST").Total
                    .Total = -1 * (mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception

            MessageBox.Show("p_02D_IncapRT : " & ex.Message)

        End Try


    End Function

    ''' <summary>
    ''' Works out concept "02E" as a deduction, using DIASO as its day counter. A captured Cap1
    ''' overwrites DIASO.Total with the captured days.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                            As Object
        Try


            With mCONCEPTOS.Item("02E")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASO").Total = .Cap1
                        .Total = -1 * (.Cap1 * mTRABAJADOR.SueldoDiario)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' When not captured, Cap1 mirrors DIASO.Total, so the stored concept shows the
                    ' days that the deduction was based on.
                    .Cap1 = mCONCEPTOS.Item("DIASO").Total
                    .Total = -1 * (mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception

            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)

        End Try


    End Function

    ''' <summary>
    ''' Works out concept "02F" as a deduction, using DIASP as its day counter: captured or stored
    ''' days are multiplied by SueldoDiario and negated.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                            As Object
        Try


            With mCONCEPTOS.Item("02F")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASP").Total = .Cap1
                        .Total = -1 * (.Cap1 * mTRABAJADOR.SueldoDiario)
                    ' Cap2 and Cap3 are only consulted when Cap1 is zero. They bypass DIASP, so
                    ' the counter keeps its previous value.
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASP").Total
                    .Total = -1 * (mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception

            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)

        End Try


    End Function

    ''' <summary>
    ''' Works out concept "02G" as a deduction, using DIASR as its day counter. Cap1 is charged at
    ''' the full SueldoDiario rate per unit.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                            As Object
        Try


            With mCONCEPTOS.Item("02G")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        .Total = -1 * (.Cap1 * mTRABAJADOR.SueldoDiario)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' When not captured, the amount is DIASR.Total × SueldoDiario, negated.
                    .Cap1 = mCONCEPTOS.Item("DIASR").Total
                    .Total = -1 * (mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception

            MessageBox.Show("p_02G_Retardos : " & ex.Message)

        End Try


    End Function

    ''' <summary>
    ''' Works out concept "02H" as a deduction, using DIASS as its day counter, with the same
    ''' captured and derived branches as the other day-based deductions.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                            As Object
        Try


            With mCONCEPTOS.Item("02H")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASS").Total = .Cap1
                        .Total = -1 * (.Cap1 * mTRABAJADOR.SueldoDiario)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' When not captured, Cap1 mirrors DIASS.Total and the deduction is -(DIASS ×
                    ' SueldoDiario).
                    .Cap1 = mCONCEPTOS.Item("DIASS").Total
                    .Total = -1 * (mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception

            MessageBox.Show("p_02H_Suspendido : " & ex.Message)

        End Try


    End Function

    ''' <summary>
    ''' Works out concept "02I", using DIASC as its day counter. It follows the deduction pattern
    ''' but multiplies by 1 instead of -1, so the result is a positive amount: for example, 3 days ×
    ''' 300 = 900.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                             As Object
        Try


            With mCONCEPTOS.Item("02I")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASC").Total = .Cap1
                        .Total = 1 * (.Cap1 * mTRABAJADOR.SueldoDiario)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' When not captured, the days come from DIASC.Total and the amount stays
                    ' positive.
                    .Cap1 = mCONCEPTOS.Item("DIASC").Total
                    .Total = 1 * (mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario)

                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception

            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)

        End Try


    End Function

    ''' <summary>
    ''' Works out concept "02P". A captured nonzero Cap1 is taken as the amount directly, not
    ''' multiplied by SueldoDiario, and no day counter is written. When not captured, DPXP.Total
    ''' days × SueldoDiario gives a positive Total.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                                  As Object
        Try


            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else

                    ' Cap1 records the DPXP day count only on this derived path; on the captured
                    ' path Cap1 already holds the amount.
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
    ''' Works out concept "02J" as a deduction, using DIASX as its day counter: captured or stored
    ''' days × SueldoDiario, negated. Cap2 and Cap3 are kept as entered.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                            As Object
        Try


            With mCONCEPTOS.Item("02J")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASX").Total = .Cap1
                        .Total = -1 * (.Cap1 * mTRABAJADOR.SueldoDiario)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' When not captured, DIASX.Total supplies both Cap1 and the multiplier, so a
                    ' zero counter gives a zero deduction.
                    .Cap1 = mCONCEPTOS.Item("DIASX").Total
                    .Total = -1 * (mCONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception

            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)

        End Try


    End Function


    ''' <summary>
    ''' Works out concept "03" from the first nonzero of Cap1, Cap2 and Cap3, without checking
    ''' Capturado. If all three are zero, Total keeps whatever value it held on entry, and that
    ''' value is still added to PGR1. Example: Cap1 0 and Cap2 1500 give 1500.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                             As Object
        Try


            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If

                With .Item("PGR1")
                    .Total = .Total + mCONCEPTOS("03").Total
                End With

                .Item("03").Exento = 0
                .Item("03").Gravado = mCONCEPTOS("03").Total - mCONCEPTOS("03").Exento

            End With

        Catch ex As Exception

            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)

        End Try


    End Function

    ''' <summary>
    ''' Works out concept "04". Total is reset to 0 first. A captured entry charges Cap1 units at
    ''' the gPARAMS02.CuartosExtras rate plus Cap2 as an extra amount; otherwise units and cost come
    ''' from CLS_CALCULO.CalculoCuartosExtras for the period's dates. The result is added to PGR1.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                        As Object


        ' The empty table created here is replaced by the result of the calculation call on the
        ' non-captured path.
        Dim mDATOS As New DataTable

        Try

            With mCONCEPTOS
                With mTRABAJADOR

                    With mPERIODO
                        Dim dr As DataRow

                        Dim mImporte As Double = 0
                        Dim mCuartosTotal As Integer = 0


                        ' Clearing Total first means that a Nothing result from the calculation,
                        ' or an exception before the assignment, leaves 04 at 0 rather than at a
                        ' stale value.
                        mCONCEPTOS.Item("04").Total = 0

                        If mCONCEPTOS.Item("04").Capturado = True Then

                            ' Example: Cap1 = 4, a CuartosExtras rate of 50 and Cap2 = 100 give 4
                            ' × 50 + 100 = 300.
                            mCONCEPTOS.Item("04").Total = mCONCEPTOS.Item("04").Cap1 * gPARAMS02.CuartosExtras
                            mCONCEPTOS.Item("04").Total = mCONCEPTOS.Item("04").Total + mCONCEPTOS.Item("04").Cap2

                        Else


                            ' The company key, the worker key and the period's FechaInicial and
                            ' FechaFinal select the data; the form key is uppercased and trimmed
                            ' before it is passed.
                            mDATOS = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim(), mTRABAJADOR.Clave.Trim(), .FechaInicial, .FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim())

                            ' If the call returns Nothing, Cap1 keeps its previous value and Total
                            ' stays 0 from the reset above.
                            If mDATOS IsNot Nothing Then
                                If mDATOS.Rows.Count > 0 Then
                                    ' Only the first row is read; any further rows are ignored.
                                    dr = mDATOS.Rows(0)
                                    ' DBNull columns become 0. With Option Strict Off, the Object
                                    ' values convert implicitly, and a fractional TOTAL_CUARTOS is
                                    ' rounded when it is assigned to the Integer.
                                    mImporte = (IIf(Not IsDBNull(dr("COSTO_TOTAL")), dr("COSTO_TOTAL"), 0))
                                    mCuartosTotal = (IIf(Not IsDBNull(dr("TOTAL_CUARTOS")), dr("TOTAL_CUARTOS"), 0))
                                End If

                                ' An empty table still reaches these assignments, so both Cap1 and
                                ' Total become 0.
                                mCONCEPTOS.Item("04").Cap1 = mCuartosTotal
                                mCONCEPTOS.Item("04").Total = mImporte
                            End If


                        End If

                        ' This adds the extra-room amount to the PGR1 running total, as the salary
                        ' and commission concepts do.
                        With mCONCEPTOS.Item("PGR1")
                            .Total = .Total + mCONCEPTOS("04").Total
                        End With

                        mCONCEPTOS.Item("04").Exento = 0
                        mCONCEPTOS.Item("04").Gravado = mCONCEPTOS("04").Total - mCONCEPTOS("04").Exento

                    End With
                End With
            End With


        Catch ex As Exception

            ' The exception is only displayed; PGR1 may already include this Total if the failure
            ' happened after it was added.
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)

        End Try


    End Function

End Class
