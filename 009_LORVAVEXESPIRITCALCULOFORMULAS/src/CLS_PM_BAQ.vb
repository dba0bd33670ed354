' Works out the pay lines (concepts) of one worker for one payroll period, each function handling
' one concept code such as "01", "02A" or "06" inside the shared concept collection passed in.
' Most functions follow one pattern: if the concept is marked as user-captured, Cap1 is read as a
' count of days (or units) and Cap2 as a ready amount; otherwise the value comes from a day-count
' concept such as DVIG, SEPD or DIASF that other code fills before these run. Some functions also
' write back into those day-count concepts or into DNOM and PGR1, so later formulas see the
' updated figures and the order of calls matters. Each function ends by splitting Total into
' Exento and Gravado. Errors are caught and shown in a message box, leaving any values already
' written in place.
#Region "IMPORTS"

Imports Procnasa.CLS_PER
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CONTPAQ
Imports System.DateTime


Imports LORVAVEX.ESPIRIT.LOGIC.BUSINESS

#End Region

Partial Public Class CLS_PM_BAQ
    Implements I_FORMULARIO

    Dim OPERACION As String

    '01 SUELDOS 
     '    / DNOM < - Total días normales de Trabajo
    '\01 < - Dias normales * SD

    'Sueldos
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, modo As String)
        Try
            With mTRABAJADOR

                ' The inner With targets the concept collection, so every .Item here is a concept
                ' lookup; the worker is always named explicitly as mTRABAJADOR even though an
                ' outer With over it is open.
                With mCONCEPTOS
                    'Calculo CAPTURADO POR EL USUARIO
                    If .Item("01").Capturado Then
                        ' Captured days take priority over a captured amount. Cap1 replaces the
                        ' DNOM day count outright and is multiplied by the daily wage, so 7 days
                        ' at a daily wage of 300 gives 2100. Cap2 is used as a finished amount and
                        ' leaves DNOM unchanged.
                        If .Item("01").Cap1 <> 0 Then
                            .Item("DNOM").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ElseIf .Item("01").Cap2 <> 0 Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            ' Capture with both Cap1 and Cap2 at zero gives no wage at all for the
                            ' period.
                            .Item("01").Total = 0
                        End If
                        'CALCULOS AUTOMATICOS
                    Else

                        'Si NO se calculan los dias PENDIENTES (DPEND < - Diferencia entre la fecha del ultimo movimiento y la fecha inicial del periodo)
                        'obtenemos el numero de dias del periodo
                        '\ DNOM < - Total días normales de Trabajo
                        If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                            ' Either value of PagoVigencia leads to the same assignment here: Cap1
                            ' takes the validity days already stored in DVIG's Total.
                            .Item("01").Cap1 = .Item("DVIG").Total
                        Else
                            .Item("01").Cap1 = .Item("DVIG").Total
                        End If

                        ' The basic kardex load runs on every automatic calculation, before the
                        ' validity check and the movement call below, and both of those act on the
                        ' same worker object.
                        CType(mTRABAJADOR, CLS_TRABAJADORc).LoadKardexBasico()
                        ' Because plain And is used rather than AndAlso,
                        ' GetValidaSueldosVigenciaMovimiento is evaluated even when modo is not
                        ' "N". The wage-by-movement path is taken only when that check returns
                        ' True and the mode is "N".
                        If CType(mTRABAJADOR, CLS_TRABAJADORc).GetValidaSueldosVigenciaMovimiento(CType(mTRABAJADOR, CLS_TRABAJADORc).ClaveCompania.Trim, CType(mPERIODO, CLS_PERIODO).TipoNomina.ToString.Trim) = True And modo = "N" Then
                            CType(mTRABAJADOR, CLS_TRABAJADORc).MovimientoEnPeriodoActualVigenciasSueldoDiario(CType(mTRABAJADOR, CLS_TRABAJADORc), CType(mPERIODO, CLS_PERIODO).TipoNomina.ToString.Trim)
                            ' On this path the Total is the worker's vig_sueldo_diario exactly as
                            ' MovimientoEnPeriodoActualVigenciasSueldoDiario left it. It is not
                            ' multiplied by the days in Cap1.
                            .Item("01").Total = CType(mTRABAJADOR, CLS_TRABAJADORc).vig_sueldo_diario
                        Else
                            'el total lo calculamos multiplicando SD * DNOM
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        End If

                    End If
                    ' The whole wage is treated as taxable: Exento is zero, so Gravado equals
                    ' Total.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                End With

            End With
        Catch er As Exception
            ' Any exception ends the calculation with only a message box, so the caller gets no
            ' error signal. Concept values set before the failure stay as they are.
            System.Windows.Forms.MessageBox.Show("p_01_SUELDO_ : " & er.Message)
        Finally

        End Try
    End Function


    ''' <summary>
    ''' ESTE CONCEPTO APLICA PARA EXPERIENCIA (POR AHORA)
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    ''' <remarks></remarks>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                'Calculo CAPTURADO POR EL USUARIO
                If .Item("01B").Capturado Then
                    ' Only a captured value sets the amount; when not captured, Total keeps
                    ' whatever was already stored on concept 01B.
                    .Item("01B").Total = .Item("01B").Cap1()
                End If
                'AGREGA A LA PIRAMIDE
                'NOTA: Esta agregacion onmite la suma del sueldo al SDI que se genera en SUELDO   ( CONCEPTO 101 )
                .Item("PGR1").Total += .Item("01B").Total   'Honorarios no computan para el SD

                ' The PGR1 total was just increased with +=, so each run of this function adds
                ' 01B's current Total again. With Exento at zero, the full fee amount is taxable.
                .Item("01B").Exento = 0
                .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento
            End With
        Catch er As Exception
            System.Windows.Forms.MessageBox.Show("p_01B_HonorariosAsimilables : " & er.Message)
        Finally

        End Try
    End Function

    'Integracion del Septimo dia
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' The With block opens the "02" concept through the collection's default indexer.
            ' Later references to mCONCEPTOS("02") reach the same entry.
            With mCONCEPTOS("02")
                'Calculo CAPTURADO POR EL USUARIO
                If .Capturado Then
                    ' Captured rest days are added to DNOM rather than replacing it, and also
                    ' overwrite SEPD. For example, 1 day at a wage of 300 gives Total 300, and
                    ' DNOM grows from 14 to 15.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS("DNOM").Total += .Cap1
                        mCONCEPTOS("SEPD").Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    'CALCULOS AUTOMATICOS
                Else
                    'Asignar como capturado los dias de Septimo dia
                    'Se manda a la piramide(DNOM), al ser capturado automaticamente se suman nuevamente
                    If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                        ' With PagoVigencia set to "NO", the rest days come from SEPD's Cap1; with
                        ' any other value they come from SEPD's Total. This branch does not change
                        ' DNOM.
                        .Cap1 = mCONCEPTOS("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS("SEPD").Total
                    End If
                    'El total de SeptimoDia es el producto de los dias de Septimo dia * El SD del trabajador
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If
                ' Seventh-day pay is fully taxable: Exento is zero and Gravado equals Total.
                mCONCEPTOS("02").Exento = 0
                mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento
            End With
        Catch er As Exception
            System.Windows.Forms.MessageBox.Show("p_02_SeptimoDia : " & er.Message)
        Finally

        End Try
    End Function

    'Integracion del concepto de FALTAS INJUSTIFICADAS
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02A")
                'Calculo CAPTURADO POR EL USUARIO
                If .Capturado Then
                    ' Absence days are a deduction, so the Total is negative. Captured days also
                    ' overwrite DIASF, the day count that the automatic branch reads.
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASF").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    ' A captured amount entered as a positive number is flipped, so Cap2 = 500
                    ' becomes -500. An amount that is already negative stays as entered.
                    If .Total > 0 Then .Total = .Total * -1
                    'CALCULOS AUTOMATICOS
                Else
                    ' Automatic case: 2 days in DIASF at a wage of 300 gives Cap1 2 and Total
                    ' -600.
                    .Cap1 = mCONCEPTOS("DIASF").Total
                    .Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch er As Exception
            System.Windows.Forms.MessageBox.Show("p_02A_FaltaInjust : " & er.Message)
        Finally

        End Try
    End Function

    'Integracion del concepto de INCAPACIDAD POR ENFERMEDAD GENERAL CON SUELDO
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02B")
                'Calculo CAPTURADO POR EL USUARIO
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Same scheme as the absence concept, but the captured days go into DINCAP
                        ' and the discount is days × daily wage, made negative.
                        mCONCEPTOS("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    ' Forces any captured positive amount to a discount, as for absences.
                    If .Total > 0 Then .Total = .Total * -1
                    'CALCULOS AUTOMATICOS
                Else
                    ' Automatic: the sick-leave days are read from DINCAP's Total and copied to
                    ' Cap1 so the discount keeps the day count.
                    .Cap1 = mCONCEPTOS("DINCAP").Total
                    .Total = mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch er As Exception
            System.Windows.Forms.MessageBox.Show("p_02B_IncapEG : " & er.Message)
        Finally

        End Try
    End Function

    'Integracion del concepto de INCAPACIDAD POR MATERNIDAD
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02C")
                'Calculo CAPTURADO POR EL USUARIO
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Maternity leave days are kept in DIASM. A captured day count replaces
                        ' it, and the Total is the negative of days × daily wage.
                        mCONCEPTOS("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    ' A positive captured amount is turned into a negative one.
                    If .Total > 0 Then .Total = .Total * -1
                    'CALCULOS AUTOMATICOS
                Else
                    ' For example, 7 days in DIASM at a wage of 200 gives Total -1400.
                    .Cap1 = mCONCEPTOS("DIASM").Total
                    .Total = mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch er As Exception
            System.Windows.Forms.MessageBox.Show("p_02C_IncapMaternidad : " & er.Message)
        Finally

        End Try
    End Function

    'Integracion del concepto de INCAPACIDAD POR RIESGO DE TRABAJO
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02D")
                'Calculo CAPTURADO POR EL USUARIO
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Work-risk leave days are kept in DIAST; a captured day count overwrites
                        ' them before the negative Total is computed.
                        mCONCEPTOS("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    ' A positive captured amount becomes a discount here too.
                    If .Total > 0 Then .Total = .Total * -1
                    'CALCULOS AUTOMATICOS
                Else
                    ' Automatic branch: DIAST days times the daily wage, negated.
                    .Cap1 = mCONCEPTOS("DIAST").Total
                    .Total = mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch er As Exception
            System.Windows.Forms.MessageBox.Show("p_02D_IncapRT : " & er.Message)
        Finally

        End Try
    End Function

    'Integracion del concepto de PERMISO CON GOCE DE SUELDO POR DECRETO SOLIDARIO
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02E")
                'Calculo CAPTURADO POR EL USUARIO
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' The days for this concept are kept in DIASO, and the result is still a
                        ' negative Total (days × daily wage × -1) even though it is labelled as
                        ' leave with pay.
                        mCONCEPTOS("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    ' A positive captured amount is made negative, as in the other discount
                    ' concepts.
                    If .Total > 0 Then .Total = .Total * -1
                    'CALCULOS AUTOMATICOS
                Else
                    ' Automatic branch: the days come from DIASO's Total and are copied to Cap1.
                    .Cap1 = mCONCEPTOS("DIASO").Total
                    .Total = mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch er As Exception
            System.Windows.Forms.MessageBox.Show("p_02E_PermisoSolidario : " & er.Message)
        Finally

        End Try
    End Function

    'Integracion del concepto de PERMISOS CON SUELDO
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02F")
                'Calculo CAPTURADO POR EL USUARIO
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' The days are kept in DIASP, and this concept also yields a negative
                        ' Total of days × daily wage.
                        mCONCEPTOS("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    ' A positive captured amount becomes negative.
                    If .Total > 0 Then .Total = .Total * -1
                    'CALCULOS AUTOMATICOS
                Else
                    ' Automatic: 1 day in DIASP at a wage of 300 gives Total -300.
                    .Cap1 = mCONCEPTOS("DIASP").Total
                    .Total = mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch er As Exception
            System.Windows.Forms.MessageBox.Show("p_02F_PermisoSSueldo : " & er.Message)
        Finally

        End Try
    End Function

    'Integracion del concepto de RETARDOS
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02G")
                'Calculo CAPTURADO POR EL USUARIO
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Late arrivals are counted in DIASR and discounted at a full daily wage
                        ' each: 2 in DIASR at 300 gives -600.
                        mCONCEPTOS("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    ' A captured positive amount is forced negative.
                    If .Total > 0 Then .Total = .Total * -1
                    'CALCULOS AUTOMATICOS
                Else
                    ' Automatic: the DIASR count is copied to Cap1 and turned into a negative
                    ' amount.
                    .Cap1 = mCONCEPTOS("DIASR").Total
                    .Total = mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch er As Exception
            System.Windows.Forms.MessageBox.Show("p_02G_Retardos : " & er.Message)
        Finally

        End Try
    End Function

    'Integracion del concepto de DIAS SUSPENDIDOS
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02H")
                'Calculo CAPTURADO POR EL USUARIO
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Suspension days are kept in DIASS; captured days give a negative Total.
                        mCONCEPTOS("DIASS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ' Unlike the other discount concepts, a third captured field is also tried.
                    ' There is no sign-forcing step, so a positive Cap2 or Cap3 stays positive.
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                    'CALCULOS AUTOMATICOS
                Else
                    ' Automatic: the DIASS days times the daily wage, negated.
                    .Cap1 = mCONCEPTOS("DIASS").Total
                    .Total = mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch er As Exception
            System.Windows.Forms.MessageBox.Show("p_02H_Suspendido : " & er.Message)
        Finally

        End Try
    End Function

    'Integracion del concepto de PERMISO SIN SUELDO
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02I")
                'Calculo CAPTURADO POR EL USUARIO
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' The days go into DIASC, and the Total here stays positive (days × daily
                        ' wage), so this concept adds to pay rather than discounting.
                        mCONCEPTOS("DIASC").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    'CALCULOS AUTOMATICOS
                Else
                    ' Automatic: 3 days in DIASC at a wage of 250 gives Total 750.
                    .Cap1 = mCONCEPTOS("DIASC").Total
                    .Total = mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario
                End If
                ' The whole amount is taxable.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch er As Exception
            System.Windows.Forms.MessageBox.Show("p_02I_PermisoCSueldo : " & er.Message)
        Finally

        End Try
    End Function

    'PERMISO PATERNIDAD
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02P")
                'Calculo CAPTURADO POR EL USUARIO
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Paternity days are kept in DPXP and paid as a positive amount of days ×
                        ' daily wage.
                        mCONCEPTOS("DPXP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If

                    'CALCULOS AUTOMATICOS
                Else
                    ' Automatic: the DPXP days are copied to Cap1 and priced at the daily wage.
                    .Cap1 = mCONCEPTOS("DPXP").Total
                    .Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                ' Paternity pay is fully taxable here.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch er As Exception
            System.Windows.Forms.MessageBox.Show("p_02P_PermisoPaternidad : " & er.Message)
        Finally

        End Try
    End Function

    'Integracion de las COMISIONES
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                'Calculo CAPTURADO POR EL USUARIO
                If .Item("03").Capturado Then
                    ' Cap1 holds the commission amount itself, not a day count. When the concept
                    ' is not captured, Total keeps any value already stored.
                    .Item("03").Total = .Item("03").Cap1
                End If


                ' Commissions are fully taxable.
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch er As Exception
            System.Windows.Forms.MessageBox.Show("p_03_COMISIONES_ : " & er.Message)
        Finally

        End Try
    End Function


    ''' <summary>
    ''' Pays extra rooms either from a captured count or from the totals returned by
    ''' CLS_CALCULO.CalculoCuartosExtras for the period's dates.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim dt As New DataTable
        Try
            With mCONCEPTOS
                Dim row As DataRow
                Dim sumPayment As Double = 0.0
                Dim sumCuartosExtras As Integer = 0

                ' Total is cleared first, so a missing result table in the automatic branch leaves
                ' the concept at zero instead of a stale amount.
                .Item("04").Total = 0.0

                'Calculo CAPTURADO POR EL USUARIO
                If .Item("04").Capturado Then
                    ' Captured Cap1 is a number of rooms priced at the rate in
                    ' gPARAMS02.CuartosExtras. For example, 3 rooms at 150 gives 450. Cap2 is
                    ' taken as an amount.
                    If .Item("04").Cap1 <> 0 Then
                        .Item("04").Total = .Item("04").Cap1 * LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.CuartosExtras
                    ElseIf .Item("04").Cap2 <> 0 Then
                        .Item("04").Total = .Item("04").Cap2
                    Else
                        .Item("04").Total = 0
                    End If


                Else
                    ' The query receives the company and worker keys, the period start and end
                    ' dates, the per-room rate and the upper-cased form key.
                    dt = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, mPERIODO.FechaInicial, mPERIODO.FechaFinal, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.CuartosExtras, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.ClaveFormulario.ToUpper.Trim)

                    ' Only the first row is read. If the table exists but has no rows, the sums
                    ' stay at zero, so both Cap1 and Total are set to 0.
                    If dt IsNot Nothing Then
                        If dt.Rows.Count > 0 Then
                            row = dt.Rows(0)
                            ' A DBNull column is read as 0. IIf returns Object and the value is
                            ' converted on assignment, with TOTAL_CUARTOS going into an Integer.
                            sumPayment = IIf(Not IsDBNull(row("COSTO_TOTAL")), row("COSTO_TOTAL"), 0)
                            sumCuartosExtras = IIf(Not IsDBNull(row("TOTAL_CUARTOS")), row("TOTAL_CUARTOS"), 0)
                        End If

                        ' The returned room count is stored in Cap1 so it stays with the concept
                        ' next to the returned cost.
                        .Item("04").Cap1 = sumCuartosExtras
                        .Item("04").Total = sumPayment
                    End If
                End If

                ' Extra rooms are fully taxable.
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function


    'Integracion de los DIAS PENDIENTES
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                'Asigna cero a los objetos que se van a utilizar para el calculo
                .Item("DPEND").Total = 0
                ' Both DPEND and concept 05 are reset so that a path that sets nothing yields zero
                ' pending days and zero pay.
                .Item("05").Total = 0
                'Primero toma encuenta los datos de CAPTURA, los siguientes no
                If .Item("DPEND").Capturado Then
                    ' A captured DPEND takes priority over any capture on 05. Its Cap1 days are
                    ' paid at the daily wage, so 4 days at 200 gives 800. A captured DPEND with
                    ' Cap1 zero leaves both values at zero.
                    If .Item("DPEND").Cap1 <> 0 Then
                        'El objeto .DPEND es el que indica los dias pendientes que se toman para el calculo en el Cto-05
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        'Se le transfiere los dias obtenidos en la formula a la captura en UDP para que se sume a los acumulados del trabajador
                        .Item("05").Cap1 = .Item("DPEND").Total
                        'El total es el produto de los dias pendienter por el sueldo.
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' A capture on 05 itself is read as a finished amount, not a day count, and
                    ' DPEND stays at zero.
                    If .Item("05").Capturado Then
                        If .Item("05").Cap1 <> 0 Then
                            .Item("05").Total = .Item("05").Cap1
                        End If
                    Else
                        ' Pending days are computed only when all of these hold: nothing was paid
                        ' in the previous period, the last movement is "A" or "R", and it falls
                        ' inside the previous period's dates.
                        If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") _
                                        AndAlso (mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt _
                                        And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt) Then
                            'Calcula los dias que faltaron por cobrar por diferencia de fechas, desde el ultimo movimiento hasta la inicial del periodo.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            ' DateDiff counts the days from the last movement to the start of the
                            ' current period. A movement on the 10th with a period starting on the
                            ' 16th gives 6 days, so 6 × 200 = 1200 at a wage of 200. A negative
                            ' difference is clamped to zero.
                            If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                            'Se le transfiere los dias obtenidos en la formula a la captura en UDP para que se sume a los acumulados del trabajador
                            .Item("05").Cap1 = .Item("DPEND").Total
                            'El Total son los dias pendientes * el sueldo del trabajador
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                End If
                ' Pending-day pay is fully taxable.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch er As Exception
            ' The message text carries this function's own label.
            System.Windows.Forms.MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & er.Message)
        Finally

        End Try
    End Function

    'Integracion del REMBOLSO INFONAVIT
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                'Calculo CAPTURADO POR EL USUARIO
                If .Item("06").Capturado Then
                    ' Cap1 holds the refund amount. When not captured, Total keeps its stored
                    ' value.
                    .Item("06").Total = .Item("06").Cap1
                End If
                'Aplicacion del CONCEPTO
                .Item("06").Exento = .Item("06").Total
                ' Unlike the other concepts in this class, the whole refund is exempt: Exento
                ' takes the full Total and Gravado is zero.
                .Item("06").Gravado = 0
            End With
        Catch er As Exception
            System.Windows.Forms.MessageBox.Show("p_06_RembolsoInfonavit : " & er.Message)
        Finally

        End Try
    End Function

End Class
