' Computes payroll concepts for one worker and one period, one method per concept code, each
' writing Total, Exento and Gravado onto an entry of the shared mCONCEPTOS collection keyed by
' code. Most methods first check Capturado: a captured entry takes its figures from Cap1, Cap2 or
' Cap3, while an uncaptured one derives them from the worker's daily salary and from day-count
' entries such as DNOM, DVIG, SEPD or DIASF. Several methods write or read the same day-count
' entries, so the order of calls matters, and p_01, p_03, p_04, p_05 and p_06 add their totals
' into the running PGR1 entry, which is never reset here. Every method sets Exento to 0, making
' Gravado equal Total when no exception occurs; only p_01_Sueldo rethrows after showing an error,
' the others show a message box and return.
Imports System.Windows.Forms
Partial Public Class CLS_ALMEVEL
        Implements I_FORMULARIO

    Dim OPERACION As String


    ''' <summary>
    ''' Base salary for concept 01. A captured entry uses Cap1 as days, copying them into DNOM and
    ''' paying them at SueldoDiario, or Cap2 as a fixed amount; with neither, Total is 0. An
    ''' uncaptured entry takes its days from DNOM when the PagoVigencia parameter is "NO" and from
    ''' DVIG otherwise, so those entries must be filled before this runs.
    ''' </summary>
    Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '01-"SUELDOS"
        Try
            With mCONCEPTOS
                Dim Sueldo_Diferencial_Vigencia As Double
                Dim qDias As Double
                Dim qMovDia As Double
                Dim DiasNO As Integer

                If .Item("01").Capturado Then
                    If .Item("01").Cap1 <> 0 Then
                        ' DNOM is assigned here, not added to, so days that p_02_SeptimoDia added
                        ' to DNOM are discarded if that method ran first.
                        .Item("DNOM").Total = .Item("01").Cap1
                        .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                    ElseIf .Item("01").Cap2 <> 0 Then
                        .Item("01").Total = .Item("01").Cap2
                    Else
                        .Item("01").Total = 0
                    End If
                Else
                    If MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                        .Item("01").Cap1 = .Item("DNOM").Total
                    Else
                        .Item("01").Cap1 = .Item("DVIG").Total
                    End If
                    ' When the worker had a salary movement inside the period, the pay is split:
                    ' DiasMovimiento - DiasNO days at the current SueldoDiario and the rest of the
                    ' DVIG days at SalarioAnterior. Example: DVIG 15, DiasMovimiento 5, DiasNO 0,
                    ' SueldoDiario 300, SalarioAnterior 250 gives 300×5 + 250×10 = 4000. This
                    ' branch counts from DVIG whatever PagoVigencia says, while Cap1 still shows
                    ' the days chosen above.
                    If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, mPERIODO.FechaInicial, mPERIODO.FechaFinal) Then
                        DiasNO = 0
                        ' One day moves from the new salary to the old one only for a 16-day
                        ' period whose category starts with "Q", a worker with CategoriaFactor
                        ' "C", PagoConfianza on and a period that ends the month. With the figures
                        ' above, DiasNO 1 gives 300×4 + 250×11 = 3950.
                        If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.Dias = 16 And mTRABAJADOR.CategoriaFactor = "C" And MOD_GLOBAL.gPARAMS02.PagoConfianza And mPERIODO.IsMesFin Then
                            DiasNO = 1
                        End If
                        qMovDia = mTRABAJADOR.SueldoDiario * CDbl(mTRABAJADOR.DiasMovimiento - DiasNO)
                        Sueldo_Diferencial_Vigencia = CDbl(mTRABAJADOR.SalarioAnterior) * CDbl(.Item("DVIG").Total - (mTRABAJADOR.DiasMovimiento - DiasNO))
                        .Item("01").Total = qMovDia + Sueldo_Diferencial_Vigencia
                    Else
                        ' Without a movement the whole day count chosen above is paid at the
                        ' current daily salary, e.g. 15 days at 300 give 4500.
                        .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                    End If
                End If

                .Item("01").Exento = 0
                .Item("01").Gravado = .Item("01").Total - .Item("01").Exento

                ' PGR1 is accumulated with +=, so running this twice on the same collection counts
                ' the salary twice unless PGR1 is cleared in between.
                .Item("PGR1").Total += .Item("01").Total

            End With

        Catch ex As Exception
            ' The error is shown and then passed on to the caller, so totals that were only
            ' partly written are not used as if the calculation had finished.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Seventh-day pay for concept 02; this total is not added into PGR1. An exception only shows a
    ''' message box, and the caller continues with whatever fields were already written.
    ''' </summary>
    Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ''SEPTIMO DIA
        Try
            With mCONCEPTOS("02")
                If .Capturado Then
                    ' Captured days are paid at SueldoDiario, added to DNOM and stored as SEPD's
                    ' Total; p_01_Sueldo reads that DNOM when PagoVigencia is "NO" and it runs
                    ' after this. Example: 1 day at 300 gives 300 and turns a DNOM of 14 into 15.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS("DNOM").Total += .Cap1
                        mCONCEPTOS("SEPD").Total = .Cap1
                    ' Cap2 and then Cap3 are taken as finished amounts; the first nonzero of the
                    ' three wins.
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Uncaptured days come from SEPD: its Cap1 when PagoVigencia is "NO", its
                    ' Total otherwise, matching the DNOM/DVIG choice in p_01_Sueldo.
                    If MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS("SEPD").Total
                    End If
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If

                mCONCEPTOS("02").Exento = 0
                mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Absence deduction for concept 02A, sharing its day count with DIASF in both directions. The
    ''' same pattern repeats in 02B through 02H and in 02J, each with its own counter entry.
    ''' </summary>
    Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '02A-"DEDUCCION DIAS DE FALTA"
        Try
            With mCONCEPTOS("02A")
                'BUSCAR SI EXISTE DE LO CONTRARIO ENVIAR 0
                If .Capturado Then
                    ' Captured days are written to DIASF and charged at the daily salary, giving a
                    ' negative Total: 2 days at 300 give -600. Cap2 and Cap3 amounts are stored
                    ' exactly as entered, with no sign change.
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASF").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Uncaptured, the days come from DIASF.Total and Cap1 is set to them, so the
                    ' entry shows the day count it was computed from; with no days the Total is 0.
                    .Cap1 = mCONCEPTOS("DIASF").Total
                    .Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sickness deduction for concept 02B, following the same rules as p_02A_FaltaInjust with
    ''' DINCAP as the day counter.
    ''' </summary>
    Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '02B-"DEDUCCION POR INCAPACIDAD DE ENFERMEDAD GENERAL"
        Try
            With mCONCEPTOS("02B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DINCAP").Total 'Buscar si existe
                    .Total = mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Maternity deduction for 02C, kept in step with the DIASM counter: captured days overwrite
    ''' DIASM, and uncaptured runs read DIASM back.
    ''' </summary>
    Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '02C-"DEDUCCION POR INCAPACIDAD DE MATERNIDAD"
        Try
            With mCONCEPTOS("02C")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASM").Total 'Buscar si existe
                    .Total = mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 02D deduction using DIAST as its day counter, with the same captured and derived
    ''' rules as 02A.
    ''' </summary>
    Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '02D-"DEDUCCION POR INCAPACIDAD DE ACCIDENTE DE TRABAJO/ENFERMEDAD DE TRABAJO"
        Try
            With mCONCEPTOS("02D")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIAST").Total 'Buscar si existe
                    .Total = mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 02E deduction tied to DIASO; the derived Total is -DIASO × SueldoDiario, e.g. 3 days
    ''' at 200 give -600.
    ''' </summary>
    Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '02E-"DEDUCCION PERMISO SIN GOCE DE SUELDO SOLIDARIO"
        Try
            With mCONCEPTOS("02E")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASO").Total 'Buscar si existe
                    .Total = mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 02F deduction tied to DIASP; when captured, nonzero Cap1 days take precedence over
    ''' the Cap2 and Cap3 amounts.
    ''' </summary>
    Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '02F-"DEDUCCION PERMISO SIN GOCE DE SUELDO"
        Try
            With mCONCEPTOS("02F")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASP").Total 'Buscar si existe
                    .Total = mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 02G deduction tied to DIASR. Each unit in DIASR is charged one full SueldoDiario,
    ''' e.g. 1 unit at 300 gives -300.
    ''' </summary>
    Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '02G-"DEDUCCION RETARDOS"
        Try
            With mCONCEPTOS("02G")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASR").Total 'Buscar si existe
                    .Total = mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 02H deduction tied to DIASS, following the 02A pattern.
    ''' </summary>
    Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '02H-"DEDUCCION POR INCAPACIDAD DE SUSPENCIONES"
        Try
            With mCONCEPTOS("02H")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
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

    ''' <summary>
    ''' Concept 02I tied to DIASC. Captured days give a negative Total, while the derived branch
    ''' multiplies DIASC by SueldoDiario without negating, so 2 days at 300 give -600 captured but
    ''' 600 derived.
    ''' </summary>
    Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '02I-"DEDUCCION PERMISO CON GOCE DE SUELDO"
        Try
            With mCONCEPTOS("02I")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASC").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASC").Total 'Buscar si existe
                    .Total = mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario
                End If

                .Exento = 0
                .Gravado = .Total - .Exento


            End With
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 02P tied to DPXP. When captured, Cap1 is an amount rather than a day count, and Cap2
    ''' and Cap3 are ignored; when derived, DPXP days are paid positively at SueldoDiario, e.g. 5
    ''' days at 300 give 1500, and Cap1 then holds the days.
    ''' </summary>
    Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '02P-"DEDUCCION PERMISO DE PATERNIDAD"
        Try
            With mCONCEPTOS("02P")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DPXP").Total 'Buscar si existe
                    .Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If

                .Exento = 0
                .Gravado = .Total - .Exento


            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 02J deduction tied to DIASX, following the 02A pattern: captured days are written to
    ''' DIASX, and derived runs read them back.
    ''' </summary>
    Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '02J-"DEDUCCION POR VACACIONES EN DESCANSO"
        Try
            With mCONCEPTOS("02J")
                'BUSCAR SI EXISTE DE LO CONTRARIO ENVIAR 0
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASX").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASX").Total
                    .Total = mCONCEPTOS("DIASX").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Commissions for concept 03, taken from the first nonzero of Cap1, Cap2 and Cap3 without
    ''' checking Capturado. When all three are 0, Total keeps whatever value it already had, and
    ''' that value is what goes into PGR1.
    ''' </summary>
    Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '03-"COMISIONES"
        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If

                .Item("PGR1").Total += .Item("03").Total 'Se suma a la variable de promedio

                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Extra-rooms pay for concept 04. Total is reset to 0 first, so an empty or missing lookup
    ''' leaves 0 rather than an earlier value.
    ''' </summary>
    Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim DT As New DataTable
        Dim E_TRABAJADOR As CLS_TRABAJADORc
        Dim E_PERIODO As CLS_PERIODO
        Dim E_CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            E_CONCEPTOS = mCONCEPTOS
            E_TRABAJADOR = mTRABAJADOR
            E_PERIODO = mPERIODO

            Dim Row As DataRow
            Dim OldOnX As Double = 0.0
            Dim CIT As Integer = 0

            E_CONCEPTOS.Item("04").Total = 0.0
            If E_CONCEPTOS.Item("04").Capturado = True Then
                ' Captured: Cap1 units times the gPARAMS02.CuartosExtras parameter, plus Cap2 as
                ' an extra amount, e.g. 3 × 50 + 20 = 170.
                E_CONCEPTOS.Item("04").Total = E_CONCEPTOS.Item("04").Cap1 * gPARAMS02.CuartosExtras
                E_CONCEPTOS.Item("04").Total += E_CONCEPTOS.Item("04").Cap2
            Else
                ' Uncaptured: the figures come from CLS_CALCULO.CalculoCuartosExtras for this
                ' company, worker, period dates, parameter and upper-cased form key; only the
                ' first returned row is read.
                DT = CLS_CALCULO.CalculoCuartosExtras(E_TRABAJADOR.ClaveCompania.Trim(), E_TRABAJADOR.Clave.Trim(), E_PERIODO.FechaInicial, E_PERIODO.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim())

                ' A Nothing table leaves Total at 0 and Cap1 as it was; an empty table, or DBNull
                ' columns, set Cap1 and Total to 0.
                If DT IsNot Nothing Then
                    If DT.Rows.Count > 0 Then
                        Row = DT.Rows(0)
                        OldOnX = IIf(Not IsDBNull(Row("COSTO_TOTAL")), Row("COSTO_TOTAL"), 0)
                        CIT = IIf(Not IsDBNull(Row("TOTAL_CUARTOS")), Row("TOTAL_CUARTOS"), 0)
                    End If

                    E_CONCEPTOS.Item("04").Cap1 = CIT
                    E_CONCEPTOS.Item("04").Total = OldOnX
                End If
            End If

            ' Whatever Total ended up as, including 0, is added into PGR1.
            E_CONCEPTOS.Item("PGR1").Total += E_CONCEPTOS.Item("04").Total 'Se suma a la variable de promedio

            E_CONCEPTOS.Item("04").Exento = 0
            E_CONCEPTOS.Item("04").Gravado = E_CONCEPTOS.Item("04").Total - E_CONCEPTOS.Item("04").Exento

        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pending-days pay for concept 05, with DPEND as the day counter. DPEND.Total is cleared
    ''' first, and concept 05 is only written when days are found, so otherwise its previous Total
    ''' is what reaches PGR1.
    ''' </summary>
    Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '05-"DIAS PENDIENTES"
        Try
            With mCONCEPTOS
                .Item("DPEND").Total = 0

                ' Capture is read from DPEND, not from 05: a captured DPEND with nonzero Cap1
                ' becomes the day count and is paid at SueldoDiario, while a captured DPEND with
                ' Cap1 0 leaves 05 untouched.
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' Days are derived only when nothing was paid last period, the last movement
                    ' is "A" or "R", and its date falls within the previous period's bounds, both
                    ' ends included.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") _
                        AndAlso (mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt) Then
                        ' DateDiff with DayOfYear counts whole days from the movement to the
                        ' current period start: a movement on the 10th with a period starting the
                        ' 16th gives 6 days, or 1800 at a daily salary of 300.
                        .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                End If

                .Item("PGR1").Total += .Item("05").Total 'Se suma a la variable de promedio

                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Piecework for concept 06, using the same first-nonzero rule as p_03_Comisiones: with Cap1 0,
    ''' Cap2 500 and Cap3 200, Total is 500, and that amount is added into PGR1.
    ''' </summary>
    Function p_06_Destajos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '06-"DESTAJOS"
        Try
            With mCONCEPTOS
                If .Item("06").Cap1 <> 0 Then
                    .Item("06").Total = .Item("06").Cap1
                ElseIf .Item("06").Cap2 <> 0 Then
                    .Item("06").Total = .Item("06").Cap2
                ElseIf .Item("06").Cap3 <> 0 Then
                    .Item("06").Total = .Item("06").Cap3
                End If

                .Item("PGR1").Total += .Item("06").Total 'Se suma a la variable de promedio

                .Item("06").Exento = 0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_DESTAJOS_() : " & ex.Message)
        End Try
    End Function

End Class
