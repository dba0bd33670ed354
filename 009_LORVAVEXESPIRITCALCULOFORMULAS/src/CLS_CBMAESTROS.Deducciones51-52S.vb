' Works out one worker's tax and social-security deductions for the current payroll period by
' reading and rewriting concept Totals in the CLS_COLLECTION_CONCEPTOS passed in, keyed by concept
' code. Income tax (IMP1) and subsidy (CRED) are projected to a monthly base or taken from a tax
' table, then netted into 51 when positive or 51A when negative, with month-end overpayments moved
' to 890Z and 590Z. Other methods compute 51B for concepts 30, 21 and 29 flagged with Reglamento
' 86, turn a captured 51D adjustment into 890Z or 590Z, and compute IMSS (52, 52A) and 52S.
' Results travel only through the shared collection, and a concept marked Capturado has its manual
' Cap1 (or first non-zero Cap) win over the computed value. Call order matters:
' d_51D_AjusteAnualIspt clears the 51D capture it consumes, and d_51x_REGLAMENTO_86_ zeroes 51,
' 51A, IMP1 and CRED in special periods. Each method catches its own exceptions and shows them in
' a message box, so a failure can leave the collection partly updated.
Imports System.Math
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.COMUN
Imports LORVAVEX.ESPIRIT.SERVICIOS

Partial Public Class CLS_CBMAESTROS : Implements I_FORMULARIO

    '===============================================================================
    'GRATIFICACION
    '===============================================================================
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR As CLS_TRABAJADORc _
                                               , mPERIODO As CLS_PERIODO _
                                               , mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                               , mANUALES As CLS_COLLECTION_CONCEPTOS _
                                               , Operacion As String)
        '
        Try
            ' Projects the month's taxable pay, looks up tax and subsidy for that monthly amount,
            ' and turns the part not yet withheld or granted earlier in the month (mANUALES
            ' AcumuladoMensual) into this period's IMP1 and CRED. Their difference goes to 51 or
            ' 51A, and manual captures override the result at the end. Nothing is returned; all
            ' output is written into mCONCEPTOS.
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim mColConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPeriodoAct As CLS_PERIODO = mPERIODO
            Dim mColManuales As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim LimiteInferior As Double
            Dim LI As Double, CF As Double, ExcAr As Double, PorEx As Double
            Dim ImpAntesSubs As Double
            Dim InfoTabla As CLS_TABLAS_IMPUESTOS
            Dim InfoTablaSUBS As CLS_TABLAS_IMPUESTOS
            Dim MontoSubsidio As Double
            Dim Sueldo As Double
            Dim Impuestos As Double
            Dim Subsidios As Double
            Dim TopeCredito As Double = CLS_TABLAS_IMPUESTOS.GetTopeCRED
            Dim DiasProyecta As Double = gPARAMS02.DiasProyecta
            Dim RatioProyeccion As Double
            Dim SecTerminadas As Double
            Dim DiasLab As Double
            Dim DiasDeLaSecuencia As Double
            Dim DiasDesdeElStartDeLaSecuencia As Double
            Dim DiasDesdeElStartDelMes As Double
            Dim VecesSalarioRealesSecuancia As Double
            Dim DiasCotizadosProyectados As Integer
            'Obtengo las secuencias terminadas
            SecTerminadas = mPeriodoAct.SecuenciasMes - mPeriodoAct.SecuenciaActual + 1
            ' Counts the sequences from the current one to the month's last, inclusive: with 4
            ' sequences in the month and SecuenciaActual 2 this gives 3. The floor of 1 keeps the
            ' later divisions by SecTerminadas from hitting zero.
            If SecTerminadas <= 0 Then
                SecTerminadas = 1
            End If
            'Obtengo los dias laborados de las secuencias terminadas
            Dim DiasPorSecuencia As Integer = IIf(mPeriodoAct.Categoria = "SEMANAL", 7, 15)
            DiasDesdeElStartDeLaSecuencia = IIf(mPeriodoAct.IsMesFin, 0, SecTerminadas * DiasPorSecuencia)
            If DiasDesdeElStartDeLaSecuencia > 0 Then
                DiasDesdeElStartDeLaSecuencia = DiasDesdeElStartDeLaSecuencia - DiasPorSecuencia
            End If
            ' At month end this is 0, but it is used as a divisor only in the non-month-end
            ' QUINCENAL branches, where it is at least 15. Example: QUINCENAL, 2 sequences,
            ' current 1 gives 2 * 15 = 30.
            DiasDesdeElStartDelMes = IIf(mPeriodoAct.IsMesFin, 0, SecTerminadas * DiasPorSecuencia)
            DiasDeLaSecuencia = mPeriodoAct.SecuenciasMes * DiasPorSecuencia

            ' Days in this period only: valid, pending, vacation and SEPD days.
            DiasLab = mColConceptos("DVIG").Total + mColConceptos("DPEND").Total + mColConceptos("DVAC").Total + mColConceptos("SEPD").Total
            ' Same four day concepts plus what was already accumulated this month, so this is the
            ' month-to-date day count used to turn month-to-date pay into a daily rate.
            DiasCotizadosProyectados = mColConceptos("DVIG").Total + mColConceptos("DPEND").Total + mColConceptos("DVAC").Total + mColConceptos("SEPD").Total _
                + mColManuales("DVIG").AcumuladoMensual + mColManuales("DPEND").AcumuladoMensual + mColManuales("DVAC").AcumuladoMensual + mColManuales("SEPD").AcumuladoMensual
            'Tomo las percepciones gravadas
            If mColConceptos("PGR1").Capturado Or mColConceptos("PSGR").Capturado Then
                ' Once either pay concept is captured, both Totals are replaced; an uncaptured one
                ' is set to 0 even if it already held an amount.
                mColConceptos("PGR1").Total = IIf(mColConceptos("PGR1").Capturado, mColConceptos("PGR1").Cap1, 0)
                mColConceptos("PSGR").Total = IIf(mColConceptos("PSGR").Capturado, mColConceptos("PSGR").Cap1, 0)
                Sueldo = mColConceptos("PGR1").Total + mColConceptos("PSGR").Total
            Else
                'Proyecto las percepciones gravadas
                If mPeriodoAct.IsMesFin Then
                    ' At month end no projection is needed: the month's actual taxable pay is the
                    ' earlier accumulation plus this period.
                    Sueldo = mColManuales("PGR1").AcumuladoMensual _
                + mColConceptos("PGR1").Total _
                + mColManuales("PSGR").AcumuladoMensual _
                + mColConceptos("PSGR").Total
                ElseIf DiasCotizadosProyectados > 0 Then
                    'Renta del Numerador
                    Sueldo = ((mColManuales("PGR1").AcumuladoMensual _
                + mColConceptos("PGR1").Total _
                + mColManuales("PSGR").AcumuladoMensual _
                + mColConceptos("PSGR").Total) / DiasCotizadosProyectados) * DiasProyecta
                ElseIf DiasCotizadosProyectados = 0 And mColConceptos("PGR1").Total + mColConceptos("PSGR").Total > 0 Then
                    ' This branch is reached when no days are counted but the period still carries
                    ' taxable pay. When there are no days and no pay, Sueldo stays 0 and both IMP1
                    ' and CRED are zeroed below.
                    Sueldo = mColConceptos("PGR1").Total + mColConceptos("PSGR").Total
                End If

            End If


            ' Both lookups use the projected monthly Sueldo. The 113 table gives the tax bracket
            ' and the 115 table's CuotaFija is taken as the monthly subsidy.
            If Sueldo > 0 Then
                InfoTabla = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Sueldo)
                InfoTablaSUBS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Sueldo)
                ' A captured IMP1 skips the whole projection; the captured value is still netted
                ' with CRED below.
                If mColConceptos("IMP1").Capturado Then
                    mColConceptos("IMP1").Total = mColConceptos("IMP1").Cap1
                Else
                    LI = InfoTabla.LimiteInferior
                    CF = InfoTabla.CuotaFija
                    PorEx = InfoTabla.Excedente / 100
                    ' Bracket formula: excess over the lower limit times the marginal percentage
                    ' plus the fixed fee. Example: Sueldo 12160, LI 10000, Excedente 20, CF 1000
                    ' gives 2160 * 0.20 + 1000 = 1432.
                    ImpAntesSubs = ((Sueldo - LI) * PorEx) + CF
                    ' Only SEMANAL and QUINCENAL assign IMP1 here; any other category keeps
                    ' whatever IMP1 Total it already had.
                    If mPeriodoAct.Categoria = "SEMANAL" Then
                        If mPeriodoAct.IsMesFin Then
                            ' If no days were counted in the month, including this period, no tax
                            ' is charged.
                            If (DiasCotizadosProyectados + DiasLab = 0) Then
                                mColConceptos("IMP1").Total = 0
                            Else
                                ' Month end settles the monthly tax: whatever the month's tax
                                ' exceeds the amount already withheld is charged now. A negative
                                ' result is turned into the 890Z balance further down.
                                mColConceptos("IMP1").Total = ImpAntesSubs - mColManuales("IMP1").AcumuladoMensual
                            End If
                        Else
                            If (DiasCotizadosProyectados + DiasLab = 0) Then
                                mColConceptos("IMP1").Total = 0
                            Else
                                ' Spreads the tax still owed over the remaining weeks including
                                ' this one. Example: 1432 month tax, 400 already withheld,
                                ' SecTerminadas 3 gives (1432 - 400) / 3 = 344.
                                mColConceptos("IMP1").Total = (ImpAntesSubs - (mColManuales("IMP1").AcumuladoMensual)) / SecTerminadas
                            End If

                        End If
                    End If
                    ' Unlike the weekly branch, the non-month-end fortnight takes a
                    ' day-proportional share of the monthly tax and ignores what was already
                    ' withheld.
                    If mPeriodoAct.Categoria = "QUINCENAL" Then
                        If mPeriodoAct.IsMesFin Then
                            If (DiasCotizadosProyectados + DiasLab = 0) Then
                                mColConceptos("IMP1").Total = 0
                            Else
                                mColConceptos("IMP1").Total = ImpAntesSubs - mColManuales("IMP1").AcumuladoMensual
                            End If
                        Else
                            If (DiasCotizadosProyectados + DiasLab = 0) Then
                                mColConceptos("IMP1").Total = 0
                            Else
                                ' Example: 1432 monthly tax, 30 days to month end counted from
                                ' this fortnight, 15 days worked gives 1432 / 30 * 15 = 716.
                                mColConceptos("IMP1").Total = (ImpAntesSubs / DiasDesdeElStartDelMes) * DiasLab
                            End If

                        End If
                    End If
                End If
                ' CRED follows the same captured, month-end, weekly and fortnightly rules as IMP1,
                ' using the table's monthly subsidy instead of the tax.
                If mColConceptos("CRED").Capturado Then
                    mColConceptos("CRED").Total = mColConceptos("CRED").Cap1
                Else
                    MontoSubsidio = InfoTablaSUBS.CuotaFija
                    ' A zero subsidy from the table means the worker's projected pay is not
                    ' entitled to subsidy; that case is handled in the Else branch.
                    If MontoSubsidio > 0 Then
                        If mPeriodoAct.Categoria = "SEMANAL" Then
                            If mPeriodoAct.IsMesFin Then
                                If (DiasCotizadosProyectados + DiasLab = 0) Then
                                    mColConceptos("CRED").Total = 0
                                Else
                                    mColConceptos("CRED").Total = (MontoSubsidio - mColManuales("CRED").AcumuladoMensual)
                                End If
                            Else
                                If (DiasCotizadosProyectados + DiasLab = 0) Then
                                    mColConceptos("CRED").Total = 0
                                Else
                                    ' Example: monthly subsidy 300, 100 already granted, 2
                                    ' remaining weeks gives (300 - 100) / 2 = 100 this week.
                                    mColConceptos("CRED").Total = (MontoSubsidio - (mColManuales("CRED").AcumuladoMensual)) / SecTerminadas
                                End If
                            End If
                        End If
                        If mPeriodoAct.Categoria = "QUINCENAL" Then
                            If mPeriodoAct.IsMesFin Then
                                If (DiasCotizadosProyectados + DiasLab = 0) Then
                                    mColConceptos("CRED").Total = 0
                                Else
                                    mColConceptos("CRED").Total = MontoSubsidio - mColManuales("CRED").AcumuladoMensual
                                End If
                            Else
                                If (DiasCotizadosProyectados + DiasLab = 0) Then
                                    mColConceptos("CRED").Total = 0
                                Else
                                    ' Day-proportional share of the monthly subsidy, like the
                                    ' fortnightly IMP1 formula above.
                                    mColConceptos("CRED").Total = (MontoSubsidio / DiasDesdeElStartDelMes) * DiasLab
                                End If
                            End If
                        End If

                        ' Caps the month's total subsidy at TopeCredito. Example: cap 500, 300
                        ' already granted, 250 computed gives 500 - 300 = 200 this period.
                        If mColManuales("CRED").AcumuladoMensual + mColConceptos("CRED").Total > TopeCredito Then
                            mColConceptos("CRED").Total = TopeCredito - mColManuales("CRED").AcumuladoMensual
                        End If
                    Else
                        ' Asignaciones cuando no se justifica el subsidio
                        mColConceptos("CRED").Total = 0
                        ' At month end, subsidy granted earlier in a month that turns out not to
                        ' qualify is reversed as a negative CRED, which later becomes the 590Z
                        ' amount.
                        If mPeriodoAct.IsMesFin And mColManuales("CRED").AcumuladoMensual > 0 Then
                            mColConceptos("CRED").Total = mColManuales("CRED").AcumuladoMensual * -1
                        End If
                    End If
                End If
            Else
                ' asignaciones en 0 cuando IMP=0
                mColConceptos("IMP1").Total = 0
                ' Nothing is taxed, so neither tax nor subsidy is charged for this period.
                mColConceptos("CRED").Total = 0
            End If

            ' Saldos a favor y a cargo del beneficiario
            If mColConceptos("890Z").Capturado Then
                ' A captured 890Z takes its manual value and leaves a negative IMP1 unchanged.
                mColConceptos("890Z").Total = mColConceptos("890Z").Cap1
            Else
                ' At month end, over-withheld tax (negative IMP1) is moved to the 890Z balance as
                ' a positive amount, and IMP1 is cleared so the overpayment is not also netted
                ' into 51A.
                If mPeriodoAct.IsMesFin And mColConceptos("IMP1").Total < 0 Then
                    mColConceptos("890Z").Total = mColConceptos("IMP1").Total * -1
                    mColConceptos("IMP1").Total = 0
                End If
            End If
            'Modificado 45 arreglo a cargo
            If mColConceptos("590Z").Capturado Then
                ' Same rule as 890Z, applied to a negative month-end CRED, which moves to 590Z.
                mColConceptos("590Z").Total = mColConceptos("590Z").Cap1
            Else
                If mPeriodoAct.IsMesFin And mColConceptos("CRED").Total < 0 Then
                    mColConceptos("590Z").Total = mColConceptos("CRED").Total * -1
                    mColConceptos("CRED").Total = 0
                End If
            End If

            ' Impuesto - Subsidio
            Impuestos = mColConceptos("IMP1").Total
            ' These values are taken after the 890Z and 590Z moves, so a month-end negative is no
            ' longer part of the net.
            Subsidios = mColConceptos("CRED").Total

            ' ASIGNAR RESULTADO
            RatioProyeccion = Impuestos - Subsidios
            ' When the net is exactly 0, neither 51 nor 51A is touched here and both keep their
            ' earlier Totals.
            If mPeriodoAct.IsMesFin Then
                If RatioProyeccion > 0 Then
                    ' Tax exceeds subsidy: the positive difference is withheld as 51.
                    mColConceptos("51").Total = RatioProyeccion
                    mColConceptos("51A").Total = 0
                ElseIf RatioProyeccion < 0 Then
                    mColConceptos("51").Total = 0
                    ' Subsidy exceeds tax: 51A holds the negative difference, which is paid to the
                    ' worker.
                    mColConceptos("51A").Total = RatioProyeccion
                End If
            ElseIf Not mPeriodoAct.IsMesFin And RatioProyeccion < 0 Then
                ' Before month end an excess of subsidy is not paid out: CRED is cut down to IMP1
                ' so the net is zero and 51A stays 0. In this branch 51 keeps its earlier Total.
                mColConceptos("51A").Total = 0
                mColConceptos("CRED").Total = mColConceptos("IMP1").Total
            ElseIf Not mPeriodoAct.IsMesFin And RatioProyeccion > 0 Then
                ' In this branch 51A keeps its earlier Total.
                mColConceptos("51").Total = RatioProyeccion
            End If

            ' With Operacion "F", any net-negative result or any 890Z or 590Z balance is
            ' cancelled: 51, 51A and both balances become 0 and CRED is set equal to IMP1.
            If Operacion = "F" And (RatioProyeccion < 0 Or mColConceptos("590Z").Total <> 0 Or mColConceptos("890Z").Total <> 0) Then
                mColConceptos("51").Total = 0
                mColConceptos("51A").Total = 0
                mColConceptos("590Z").Total = 0
                mColConceptos("890Z").Total = 0
                ' Setting CRED to IMP1 makes tax minus subsidy zero, matching the cleared 51 and
                ' 51A.
                mColConceptos("CRED").Total = mColConceptos("IMP1").Total
            End If

            '------------------------------------------
            ' b) Modificacion Manual
            '-------------------------------------------
            If mColConceptos("51").Capturado Then
                ' The captured 51 value replaces the computed one and clears 51A, so only one of
                ' the pair holds an amount.
                mColConceptos("51").Total = mColConceptos("51").Cap1
                mColConceptos("51A").Total = 0
            End If

            ' This check runs after the 51 check, so if both are captured, 51A wins and 51 ends at
            ' 0.
            If mColConceptos("51A").Capturado Then
                mColConceptos("51A").Total = mColConceptos("51A").Cap1
                mColConceptos("51").Total = 0
            End If
        Catch ex As Exception
            ' The error is only shown, not rethrown; concepts already written above keep their new
            ' Totals.
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Non-projecting variant: PGR1 alone is passed with the period's Tabla_Ispt name to the table
    ''' routines, and the tax and subsidy replace IMP1 and CRED directly, with no month-to-date
    ''' accumulation, caps or balances. The net then goes to 51 or 51A, with manual captures
    ''' overriding it.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(mTRABAJADOR As CLS_TRABAJADORc _
                                               , mPERIODO As CLS_PERIODO _
                                               , mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '
        Try
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim mColConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim Sueldo As Double
            Dim Impuestos As Double
            Dim Subsidios As Double
            Dim RatioProyeccion As Double

            ' Only PGR1 counts here; PSGR and any captured pay values are not read.
            Sueldo = mColConceptos("PGR1").Total
            Impuestos = 0
            Subsidios = 0

            ' With no positive pay, both IMP1 and CRED are written as 0.
            If Sueldo > 0 Then
                Impuestos = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, Sueldo)
                Subsidios = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, Sueldo)
            End If

            mColConceptos("IMP1").Total = Impuestos
            mColConceptos("CRED").Total = Subsidios

            ' As in the projecting method, a net of exactly 0 leaves 51 and 51A unchanged.
            RatioProyeccion = mColConceptos("IMP1").Total - mColConceptos("CRED").Total
            If RatioProyeccion > 0 Then
                mColConceptos("51").Total = RatioProyeccion
                mColConceptos("51A").Total = 0
            ElseIf RatioProyeccion < 0 Then
                mColConceptos("51").Total = 0
                mColConceptos("51A").Total = RatioProyeccion
            End If


            '------------------------------------------
            ' b) Modificacion Manual
            '-------------------------------------------
            If mColConceptos("51").Capturado Then
                ' A captured 51 takes the first non-zero of Cap1, Cap2, Cap3; if all three are 0,
                ' 51 keeps the computed amount, but 51A is still cleared.
                mColConceptos("51A").Total = 0
                If mColConceptos("51").Cap1 <> 0 Then
                    mColConceptos("51").Total = mColConceptos("51").Cap1
                Else
                    If mColConceptos("51").Cap2 <> 0 Then
                        mColConceptos("51").Total = mColConceptos("51").Cap2
                    Else
                        If mColConceptos("51").Cap3 <> 0 Then
                            mColConceptos("51").Total = mColConceptos("51").Cap3
                        End If
                    End If
                End If
            End If

            ' Same first-non-zero rule for 51A. Because it runs second, a captured 51A clears 51
            ' even when 51 was also captured.
            If mColConceptos("51A").Capturado Then
                mColConceptos("51").Total = 0
                If mColConceptos("51A").Cap1 <> 0 Then
                    mColConceptos("51A").Total = mColConceptos("51A").Cap1
                Else
                    If mColConceptos("51A").Cap2 <> 0 Then
                        mColConceptos("51A").Total = mColConceptos("51A").Cap2
                    Else
                        If mColConceptos("51A").Cap3 <> 0 Then
                            mColConceptos("51A").Total = mColConceptos("51A").Cap3
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    '========================================================================================================
    '       AGUINALDO
    '========================================================================================================

    Public Function d_51B_ISR_RLISR_ART_148142_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Manual-only concept: 51B gets Cap1 when captured and otherwise keeps its Total. Exento
        ' and Gravado are always reset to 0.
        Try
            Dim mColConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mColConceptos.Item("51B").Capturado = True Then
                mColConceptos.Item("51B").Total = mColConceptos.Item("51B").Cap1
            End If
            mColConceptos.Item("51B").Exento = 0
            mColConceptos.Item("51B").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function

    '========================================================================================================
    '           INDEMNIZACIONES
    '========================================================================================================

    Public Function d_51C_ISR_INDEM_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Same manual-only handling for 51C: a captured Cap1 becomes the Total, and Exento and
        ' Gravado are always cleared.
        Try
            Dim mColConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mColConceptos.Item("51C").Capturado = True Then
                mColConceptos.Item("51C").Total = mColConceptos.Item("51C").Cap1
            End If
            mColConceptos.Item("51C").Exento = 0
            mColConceptos.Item("51C").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    '========================================================================================================
    '           AJUSTES
    '========================================================================================================

    Public Function d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Same manual-only handling for 51D. If d_51D_AjusteAnualIspt has already run, the capture
        ' is cleared and this leaves Total as that method set it.
        Try
            Dim mColConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mColConceptos.Item("51D").Capturado = True Then
                mColConceptos.Item("51D").Total = mColConceptos.Item("51D").Cap1
            End If
            mColConceptos.Item("51D").Exento = 0
            mColConceptos.Item("51D").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 51B as the tax attributable to concepts 30, 21 and 29 when each is flagged with
    ''' Reglamento 86. Each one's 30-day share of its annual amount is added to a 30-day salary, the
    ''' tax increase this causes gives an effective rate, and that rate is applied to the whole
    ''' amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ColConceptos As CLS_COLLECTION_CONCEPTOS
        Dim Diferencia As Double
        Dim NumSueldo As Double
        Dim DepImpDiario As Double
        Dim Numerador As Double
        Dim ISR_Dep As Double
        Dim ISR_Estatus28 As Double
        Dim DiasImp As Integer
        Dim SueldoDiario As Double
        Dim NumImp30 As Double
        Dim RatioReglamento As Double
        Dim ISR_30 As Double
        Dim ISR_21 As Double
        Dim ISR_29 As Double
        ' Three separate tax calculators are used so the base-salary tax in ISR_Depuracion stays
        ' available while the others are recalculated with higher bases.
        Dim ISR_Depuracion As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim ISR_Ex30 As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim ISR_Ex21 As CLS_IMPUESTOS = New CLS_IMPUESTOS
        'REGLAMENTO DE ISR vigente
        'ENTRADA:
        '            Trabajador
        '               SD    Salario Diarop
        '               Sb    Salario Base >= ds > I_Renta > 
        '            Periodo 
        '               Pi2    Percepciones de Impuesto = 
        '               Di2    Dias de Impuesto = 
        'SALIDA:
        '           Dep Diaria = Diferencia / DiasImp
        'PROCESO:
        '           Si SD * DiasImp <= I_Renta  
        '              Diferencia = Pimp - Ex
        '              Dep = Diferencia / Diasimp

        '           Si SD * DiasImp > I_Renta  
        '              Pimp30 = Quita el "Extra Tiempo"
        '              Dif = Pimp30 - Ex30
        '              ImpDifDiario = Dif / Diasimp
        '              SBase = SD*DiasImp + ImpDifDiario
        '              CalculoISPT(ISPTDep, Sbase)
        '              NumImp30 = ISPTDep - ISPT
        '              RatioReglamento = NumImp30 / DifDiariaPercepciones
        '              ISR_Existente_PER = Dif * RatioReglamento
        Try
            ColConceptos = mCONCEPTOS
            ' Fixed 30-day month; annual amounts are divided by 365 and multiplied by this to get
            ' their monthly share.
            DiasImp = 30
            SueldoDiario = mTRABAJADOR.SueldoDiario
            NumSueldo = SueldoDiario * DiasImp
            ' Tax on the plain 30-day salary, subtracted below to isolate the extra tax caused by
            ' each annual payment.
            ISR_Depuracion.CalculoReglamento113SinSubsEmp_(NumSueldo)
            'ESTATUS CINCO 30
            If ColConceptos.Item("30").Reglamento = 86 Then
                ' A captured 51B makes the concept 30 calculation unnecessary, since 51B is set to
                ' Cap1 at the end.
                If ColConceptos.Item("51B").Capturado Then
                    ISR_30 = ColConceptos.Item("51B").Cap1
                Else
                    ' Only the non-exempt part (Total minus EX30) is taxed.
                    Diferencia = ColConceptos.Item("30").Total - ColConceptos.Item("EX30").Total
                    ' Example: Diferencia 3650 gives 3650 / 365 * 30 = 300 as the monthly share.
                    DepImpDiario = (Diferencia / 365) * DiasImp
                    Numerador = NumSueldo + DepImpDiario
                    ISR_Ex30.CalculoReglamento113SinSubsEmp_(Numerador)
                    ' Extra tax caused by adding the monthly share to the salary. Example:
                    ' SueldoDiario 300 gives base 9000; if tax on 9300 exceeds tax on 9000 by 30,
                    ' NumImp30 is 30.
                    NumImp30 = ISR_Ex30.ISPT - ISR_Depuracion.ISPT
                    If DepImpDiario <> 0 Then
                        ' Effective rate on the monthly share, e.g. 30 / 300 = 0.10, applied to
                        ' the whole 3650 to give 365. The zero check prevents dividing by zero
                        ' when nothing is taxable.
                        RatioReglamento = NumImp30 / DepImpDiario
                        ISR_30 = Diferencia * RatioReglamento
                    Else
                        ISR_30 = 0
                    End If
                    ' The concept 30 tax is dropped when 890Z or 590Z is captured and either one
                    ' has a non-zero Cap1.
                    If (ColConceptos.Item("890Z").Capturado Or ColConceptos.Item("590Z").Capturado) And (ColConceptos.Item("890Z").Cap1 <> 0 Or ColConceptos.Item("590Z").Cap1 <> 0) Then
                        ISR_30 = 0
                    End If
                End If
            Else
                ' Concepts not flagged with Reglamento 86 contribute nothing to 51B.
                ISR_30 = 0
            End If
            'ESTATUS VEINTIUNO 28
            If ColConceptos.Item("21").Reglamento = 86 Then
                ' Concept 21 follows the same steps, with EX21 as its exempt part.
                Diferencia = ColConceptos.Item("21").Total - ColConceptos.Item("EX21").Total
                DepImpDiario = (Diferencia / 365) * DiasImp
                Numerador = NumSueldo + DepImpDiario
                ISR_Ex21.CalculoReglamento113SinSubsEmp_(Numerador)
                NumImp30 = ISR_Ex21.ISPT - ISR_Depuracion.ISPT
                If DepImpDiario <> 0 Then
                    RatioReglamento = NumImp30 / DepImpDiario
                    ISR_21 = Diferencia * RatioReglamento
                Else
                    ISR_21 = 0
                End If

            Else
                ISR_21 = 0
            End If
            'ESTATUS VEINTINUEVE 31
            If ColConceptos.Item("29").Reglamento = 86 Then
                ' Concept 29 uses its full Total; no exempt amount is subtracted.
                Diferencia = ColConceptos.Item("29").Total
                DepImpDiario = (Diferencia / 365) * DiasImp
                Numerador = NumSueldo + DepImpDiario
                ' Reuses the concept 21 calculator; ISR_21 is already stored in its own variable,
                ' so recalculating here does not change it.
                ISR_Ex21.CalculoReglamento113SinSubsEmp_(Numerador)
                NumImp30 = ISR_Ex21.ISPT - ISR_Depuracion.ISPT
                If DepImpDiario <> 0 Then
                    RatioReglamento = NumImp30 / DepImpDiario
                    ISR_29 = Diferencia * RatioReglamento
                Else
                    ISR_29 = 0
                End If
            Else
                ISR_29 = 0
            End If
            'ASIGNA LA DIFERENCIA DEL 51B Estatus cinco
            If ColConceptos.Item("51B").Capturado Then
                ' A captured 51B always wins over the computed sum.
                ColConceptos.Item("51B").Total = ColConceptos.Item("51B").Cap1
            Else
                ColConceptos.Item("51B").Total = ISR_30 + ISR_21 + ISR_29
                ' The sum can come out negative (for example when a concept's Total is below its
                ' exempt amount), so 51B is floored at 0.
                If ColConceptos.Item("51B").Total < 0 Then
                    ColConceptos.Item("51B").Total = 0
                End If
            End If

            ' In periods marked IsEspecial but not IsEspecial2, regular withholding and subsidy
            ' are cleared so that 51B is the only tax charged. This holds only if this method runs
            ' after the 51 methods.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                ColConceptos.Item("51A").Total = 0
                ColConceptos.Item("51").Total = 0
                ColConceptos.Item("IMP1").Total = 0
                ColConceptos.Item("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Turns a captured 51D annual-adjustment amount into a balance: a negative Cap1 becomes a
    ''' positive 890Z and a positive Cap1 becomes 590Z. The capture is then consumed so it is not
    ''' applied again.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' conc refers to the same collection item as mCONCEPTOS("51D"), so reads through conc
            ' see the captured values before they are cleared below.
            Dim conc As CLS_CONCEPTO = mCONCEPTOS("51D")
            If conc.Capturado Then
                If conc.Cap1 <> 0 Then
                    ' A zero Cap1 sets neither balance but still clears the capture.
                    If conc.Cap1 < 0 Then
                        mCONCEPTOS("890Z").Total = conc.Cap1 * -1
                    ElseIf conc.Cap1 > 0 Then
                        mCONCEPTOS("590Z").Total = conc.Cap1
                    End If
                End If
                ' Clearing Cap1 to Cap3 and Capturado makes a second call a no-op and makes
                ' d_51D_ISR_AJUSTE_ANUAL_ treat 51D as uncaptured. The new 590Z or 890Z Total,
                ' unless those concepts are themselves captured, makes a later
                ' d_51_ISPT_ProyectaSUBSMen run with Operacion "F" zero everything again.
                mCONCEPTOS("51D").Cap1 = 0
                mCONCEPTOS("51D").Cap2 = 0
                mCONCEPTOS("51D").Cap3 = 0
                mCONCEPTOS("51D").Total = 0
                mCONCEPTOS("51D").Exento = 0
                mCONCEPTOS("51D").Capturado = False
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes the worker's IMSS contribution 52 from the integrated daily wage (SueldoIntegrado),
    ''' the latest rates in MOD_TABLAS.dbPORCIMSS and contribution day counts reduced by incapacity
    ''' and similar days. Two of the parts are capped at a multiple of the base wage, and their sum
    ''' is also stored in 52A.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim conImss As CLS_CONCEPTO
            Dim mColConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim mColAnuales As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim Pm_De_Sm As Double
            Dim SB_PV_AVI As Double
            Dim p_IVM As Double = 0
            Dim PIVM As Double = 0
            Dim cuoFIJApt As Double = 0
            Dim CVFIJApt As Double = 0
            Dim pIVstp As Integer = 0
            Dim pCVstp As Integer = 0
            Dim TCV1 As Double 'TOTAL VACACIONES O 1.5 gract.
            Dim TCV2 As Double 'TOTAL VACACIONES O 1.5 gract.
            Dim TCV3 As Double 'TOTAL VACACIONES O 1.5 gract.

            Dim tCVfijapat As Double
            Dim tIVMApatr As Double
            Dim tCVstpat As Double
            Dim tIVMstpat As Double
            'OBTENER SALARIO MINIMO UMA
            Pm_De_Sm = IIf(mColConceptos.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            SB_PV_AVI = IIf(mColConceptos.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Despite its name, this holds the day count of whichever month contains the period's
            ' FechaInicial.
            Dim NumDiasFebrero As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            Dim Diaaus_acm As Integer = 0
            Dim DiasDif As Integer

            DiasDif = mColAnuales("DAUS").AcumuladoMensual
            DiasDif = DiasDif - (mColAnuales("DINCAP").AcumuladoMensual + mColAnuales("DIASM").AcumuladoMensual + mColAnuales("DIAST").AcumuladoMensual)
            If (Diaaus_acm >= 7) Then
                DiasDif = DiasDif - 7
            Else
                DiasDif = 0
            End If

            ' This period's DAUS minus incapacity and similar days. It is subtracted only from the
            ' two capped day counts (DD2, DV2).
            Dim Diaaus_ant As Integer = mColConceptos("DAUS").Total
            Diaaus_ant = Diaaus_ant - (mColConceptos("DINCAP").Total + mColConceptos("DIASM").Total + mColConceptos("DIAST").Total)

            Dim Totdias As Integer = DiasDif + Diaaus_ant

            Totdias = IIf(Totdias < 0, 0, Totdias)

            Dim TotImss As Integer
            Dim Num52_31vigte As Integer

            ' Contribution days start as valid plus pending days.
            TotImss = mColConceptos.Item("DVIG").Total + mColConceptos.Item("DPEND").Total
            Num52_31vigte = 0
            ' One extra day is added in 31-day months for periods whose category starts with Q or
            ' M, at month end, for workers with CategoriaFactor "C", when PagoConfianza is on.
            ' Example: DVIG 15 in the second fortnight of a 31-day month gives 16.
            If NumDiasFebrero = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mTrab.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                Num52_31vigte = 1
            End If
            conImss = mColConceptos.Item("52")

            TotImss = TotImss + Num52_31vigte

            Dim DiasImssDD As Integer
            Dim DiasImssDV As Integer
            Dim DiasImssDA As Integer
            Dim DiasImssDD2 As Integer
            Dim DiasImssDV2 As Integer

            ' DD, DV and DA are the same count: contribution days minus incapacity (DINCAP), DIASM
            ' and DIAST days.
            DiasImssDD = TotImss - (mColConceptos.Item("DINCAP").Total + mColConceptos.Item("DIASM").Total + mColConceptos.Item("DIAST").Total)
            DiasImssDV = TotImss - (mColConceptos.Item("DINCAP").Total + mColConceptos.Item("DIASM").Total + mColConceptos.Item("DIAST").Total)
            DiasImssDA = TotImss - (mColConceptos.Item("DINCAP").Total + mColConceptos.Item("DIASM").Total + mColConceptos.Item("DIAST").Total)
            ' The capped parts also subtract Diaaus_ant. Example: TotImss 16, DINCAP 2, DAUS 3
            ' gives Diaaus_ant 1 and DD2 = 16 - 1 - 2 = 13.
            DiasImssDD2 = TotImss - Diaaus_ant - (mColConceptos.Item("DINCAP").Total + mColConceptos.Item("DIASM").Total + mColConceptos.Item("DIAST").Total)
            DiasImssDV2 = TotImss - Diaaus_ant - (mColConceptos.Item("DINCAP").Total + mColConceptos.Item("DIASM").Total + mColConceptos.Item("DIAST").Total)

            ' Negative day counts are clamped to 0 so no part of the contribution turns negative.
            DiasImssDD = IIf(DiasImssDD < 0, 0, DiasImssDD)
            DiasImssDV = IIf(DiasImssDV < 0, 0, DiasImssDV)
            DiasImssDA = IIf(DiasImssDA < 0, 0, DiasImssDA)
            DiasImssDD2 = IIf(DiasImssDD2 < 0, 0, DiasImssDD2)
            DiasImssDV2 = IIf(DiasImssDV2 < 0, 0, DiasImssDV2)

            If conImss.Capturado Then
                ' A captured 52 takes the first non-zero of Cap1, Cap2, Cap3, or 0. 52A is not
                ' recalculated in this branch.
                If conImss.Cap1 <> 0 Then
                    conImss.Total = conImss.Cap1
                    ' Only a Cap1 capture is also added to DNOM's Total; a Cap2 or Cap3 capture is
                    ' not.
                    mColConceptos.Item("DNOM").Total += conImss.Cap1
                ElseIf conImss.Cap2 <> 0 Then
                    conImss.Total = conImss.Cap2
                ElseIf conImss.Cap3 <> 0 Then
                    conImss.Total = conImss.Cap3
                Else
                    conImss.Total = 0
                End If
            Else
                '-------------------------
                'Verificar si APLICA IMSS
                '-------------------------
                If mTrab.SueldoDiario < Pm_De_Sm * 1.0452 Then
                    ' Workers whose daily salary is below 1.0452 times the base amount pay no IMSS
                    ' here; 52A is left unchanged in this branch.
                    mColConceptos.Item("52").Total = 0
                Else
                    'Integrara de Vacaciones
                    Dim dbPV As Double, dbDV As Double
                    Dim dbCFV As Double, dbPFV As Double, dbDV2 As Double
                    '--------------- sin factor de integracion----------------------
                    dbPV = ((mColConceptos.Item("DVAC").Total * mColConceptos.Item("21").Total) + mColConceptos.Item("30").Total) / 365
                    dbDV = (mColConceptos.Item("10").Total + mColConceptos.Item("19").Total + mColConceptos.Item("18").Total + mColConceptos.Item("17").Total + mColConceptos.Item("45").Total) / TotImss

                    Dim SBC As Double
                    ' SBC is the integrated daily wage; every part below is daily wage times rate
                    ' percent times days.
                    SBC = mTrab.SueldoIntegrado

                    Dim dbESMM As Double
                    Dim dbESMP As Double
                    Dim dbESMI As Double
                    Dim dbPORDRCB As Double
                    Dim dbPORDRMB As Double

                    ' Takes rate rows effective on or before now, newest first, so Row(0) holds
                    ' the current rates. With no row, every rate and cap multiple stays 0 and 52
                    ' comes out 0.
                    Dim Row As DataRow() = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                    If Row.Length > 0 Then
                        Dim RowPOR As DataRow
                        Dim dbPORDRIB As Double

                        Dim dbPVvst As Double
                        Dim ivpvest As Integer
                        Dim dbPVbast As Double
                        Dim ivpbasest As Integer

                        ' A null column counts as a 0 rate.
                        RowPOR = Row(0)
                        dbESMM = IIf(Not IsDBNull(RowPOR.Item("cpt")), RowPOR.Item("cpt"), 0)
                        dbESMP = IIf(Not IsDBNull(RowPOR.Item("pdt")), RowPOR.Item("pdt"), 0)
                        dbESMI = IIf(Not IsDBNull(RowPOR.Item("crpt")), RowPOR.Item("crpt"), 0)
                        dbPORDRCB = IIf(Not IsDBNull(RowPOR.Item("ivt")), RowPOR.Item("ivt"), 0)
                        dbPORDRMB = IIf(Not IsDBNull(RowPOR.Item("cvt")), RowPOR.Item("cvt"), 0)

                        ' cvst and ivst are the cap multiples of the base amount used for the two
                        ' capped parts below.
                        pCVstp = IIf(Not IsDBNull(RowPOR.Item("cvst")), RowPOR.Item("cvst"), 0)
                        pIVstp = IIf(Not IsDBNull(RowPOR.Item("ivst")), RowPOR.Item("ivst"), 0)

                    End If

                    Dim ESArriba25SM As Double
                    Dim ESArriba3SM As Double
                    Dim EstaArribaCV As Double

                    ' Applies only to the part of SBC above three times the base amount, floored
                    ' at 0. Example: SBC 500, base 100, cpt 0.4, 14 days gives 200 * 0.004 * 14 =
                    ' 11.2.
                    ESArriba25SM = (SBC - (Pm_De_Sm * 3)) * (dbESMM / 100) * DiasImssDD
                    If ESArriba25SM < 0 Then
                        ESArriba25SM = 0
                    End If
                    'PREST DINERO
                    ESArriba3SM = SBC * (dbESMP / 100) * DiasImssDV

                    'G.TRABAJO
                    EstaArribaCV = SBC * (dbESMI / 100) * DiasImssDA


                    ' The wage used for this part is capped at ivst times the base amount.
                    ' Example: ivst 25 and base 100 cap it at 2500, so an SBC of 500 is used as is
                    ' and multiplied by the ivt percent and DD2.
                    If mTrab.SueldoIntegrado >= pIVstp * Pm_De_Sm Then
                        CVFIJApt = Pm_De_Sm * pIVstp * (dbPORDRCB / 100) * DiasImssDD2
                    Else
                        CVFIJApt = mTrab.SueldoIntegrado * (dbPORDRCB / 100) * DiasImssDD2
                    End If

                    ' Same cap rule with the cvst multiple, the cvt percent and DV2.
                    If mTrab.SueldoIntegrado >= pCVstp * Pm_De_Sm Then
                        p_IVM = Pm_De_Sm * pCVstp * (dbPORDRMB / 100) * DiasImssDV2
                    Else
                        p_IVM = mTrab.SueldoIntegrado * (dbPORDRMB / 100) * DiasImssDV2
                    End If


                    'Obtener suma de valores de IMSS
                    If ESArriba25SM < 0 Then
                        ESArriba25SM = 0
                    End If
                    ' 52 is the sum of all five parts.
                    mColConceptos("52").Total = ESArriba25SM + ESArriba3SM + EstaArribaCV + CVFIJApt + p_IVM


                    ' 52A holds just the two capped parts, which are also included in 52.
                    mColConceptos("52A").Total = CVFIJApt + p_IVM
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes 52S as 5% of total perceptions (PERC), or the captured Cap1 when 52S is captured.
    ''' </summary>
    Public Function d_52S_COSTOPREVSOCIAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mColConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Resetting first means 52S is 0 if PERC cannot be read and the exception is caught.
            mColConceptos.Item("52S").Total = 0
            If mColConceptos.Item("52S").Capturado Then
                mColConceptos.Item("52S").Total = mColConceptos.Item("52S").Cap1
            Else
                ' Example: PERC 10000 gives 52S = 500.
                mColConceptos.Item("52S").Total = mColConceptos.Item("PERC").Total * 0.05

            End If
        Catch ex As Exception
            MessageBox.Show("d_52S_COSTOPREVSOCIAL_ : " & ex.Message)
        End Try
    End Function

End Class
