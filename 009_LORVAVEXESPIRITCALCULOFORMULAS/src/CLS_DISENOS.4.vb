Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CLASES
Imports LORVAVEX.ESPIRIT.ACCESO_DATOS
Imports MINETRA.ESPIRIT.COMPONENTES
Imports LORVAVEX.ESPIRIT.NOMINAS.NEGOCIO.Reglas
Partial Public Class CLS_DISENOS
    Implements I_FORMULARIO
    ''' <summary>
    ''' Results are written into the concept collections. The function's return value is never set.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) 'AGUINALDO (PRIMA VACACIONAL)
        Try

            ' SI EL CONCEPTO 30 FUE CAPTURADO MANUALMENTE...
            If mCONCEPTOS.Concepto("30").Capturado Then
                ' Cap1 is a number of days paid at the daily wage and takes precedence. Cap2 is a
                ' direct amount used only when Cap1 is 0.
                If mCONCEPTOS.Concepto("30").Cap1 <> 0 Then
                    mCONCEPTOS.Concepto("30").Total = (mCONCEPTOS.Concepto("30").Cap1 * mTRABAJADOR.SueldoDiario)
                ElseIf mCONCEPTOS.Concepto("30").Cap2 <> 0 Then
                    mCONCEPTOS.Concepto("30").Total = mCONCEPTOS.Concepto("30").Cap2
                Else
                    mCONCEPTOS.Concepto("30").Total = 0.0
                End If
            Else
                ' PAGO NORMAL DEL CONCEPTO
                mCONCEPTOS.Concepto("30").Total = (mCONCEPTOS.Concepto("30").Cap1 * mTRABAJADOR.SueldoDiario)
            End If
            ' CALCULAR LA EXENCION DEL CONCEPTO 30
            Dim mEXENTO_SD As Double = IIf(mCONCEPTOS.Concepto("30").Exento_UMA, (gPARAMS02.UMA_Diario * 30), (gPARAMS02.SalarioMinimoDf * 30))
            'Se restan las exenciones acumuladas para sacar el resto de la exencion
            mEXENTO_SD = mEXENTO_SD - mANUALES.Concepto("EX30").AcumuladoAnual
            mEXENTO_SD = IIf((mEXENTO_SD < 0), 0, mEXENTO_SD)
            If mEXENTO_SD = 0 Then mEXENTO_SD = 0
            If mCONCEPTOS.Concepto("30").Total > mEXENTO_SD Then
                mCONCEPTOS.Concepto("EX30").Total = mEXENTO_SD
                ' PGR2 accumulates the taxable part across concepts, so this must run once per
                ' calculation pass.
                mCONCEPTOS.Concepto("PGR2").Total += (mCONCEPTOS.Concepto("30").Total - mCONCEPTOS.Concepto("EX30").Total)
                mCONCEPTOS.Concepto("30").Exento = mEXENTO_SD
                mCONCEPTOS.Concepto("30").Gravado = mCONCEPTOS.Concepto("30").Total - mCONCEPTOS.Concepto("30").Exento
            Else
                mCONCEPTOS.Concepto("EX30").Total = mCONCEPTOS.Concepto("30").Total
                mCONCEPTOS.Concepto("PGR2").Total += (mCONCEPTOS.Concepto("30").Total - mCONCEPTOS.Concepto("EX30").Total)
                mCONCEPTOS.Concepto("30").Exento = mCONCEPTOS.Concepto("30").Total
                mCONCEPTOS.Concepto("30").Gravado = mCONCEPTOS.Concepto("30").Total - mCONCEPTOS.Concepto("30").Exento
            End If
        Catch ex As Exception
            ' Errors are shown and swallowed. Concept values written before the failure stay as
            ' they were left.
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' SI EL CONCEPTO 31 FUE CAPTURADO MANUALMENTE...
                If .Concepto("31").Capturado Then
                    If .Concepto("31").Cap1 <> 0 Then
                        .Concepto("31").Total = .Concepto("31").Cap1
                    ElseIf .Concepto("31").Cap2 <> 0 Then
                        .Concepto("31").Total = .Concepto("31").Cap2
                    ElseIf .Concepto("31").Cap3 <> 0 Then
                        .Concepto("31").Total = .Concepto("31").Cap3
                    Else
                        .Concepto("31").Total = 0.0
                    End If
                End If
                ' A zero or negative total skips the split, so EX31, Exento and Gravado keep their
                ' previous values.
                If .Concepto("31").Total > 0 Then
                    ' CALCULAR LA EXENCION DEL CONCEPTO 31
                    ' (15 UMA DIARIO)
                    Dim mEXENTO_UMA As Double = IIf(.Concepto("31").Exento_UMA, (gPARAMS02.UMA_Diario * 15), (gPARAMS02.SalarioMinimoDf * 15))
                    ' RESTAR LA EXENCION UTILIZADA ANTERIORMENTE...
                    mEXENTO_UMA -= mANUALES.Concepto("EX31").AcumuladoAnual
                    mEXENTO_UMA = IIf((mEXENTO_UMA < 0), 0, mEXENTO_UMA)
                    ' TOTAL DEL CONCEPTO + ACUMULADO ANUAL PARA SABER SI SE PASA O NO DEL TOPE DE EXENCION
                    Dim mTOTAL_GRAVABLE As Double = (.Concepto("31").Total + mANUALES.Concepto("31").AcumuladoAnual)
                    If mTOTAL_GRAVABLE > mEXENTO_UMA Then
                        .Concepto("EX31").Total = mEXENTO_UMA
                        .Concepto("PGR2").Total += (mTOTAL_GRAVABLE - .Concepto("EX31").Total)
                        .Concepto("31").Exento = mEXENTO_UMA
                        .Concepto("31").Gravado = mTOTAL_GRAVABLE - .Concepto("31").Exento
                    Else
                        .Concepto("EX31").Total = mTOTAL_GRAVABLE
                        .Concepto("PGR2").Total += (mTOTAL_GRAVABLE - .Concepto("EX31").Total)
                        .Concepto("31").Exento = mTOTAL_GRAVABLE
                        .Concepto("31").Gravado = mTOTAL_GRAVABLE - .Concepto("31").Exento
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' No Capturado check here. If all captures are 0, Total keeps its incoming value.
                ' The amount is always fully taxable.
                If .Concepto("31A").Cap1 <> 0 Then
                    .Concepto("31A").Total = .Concepto("31A").Cap1
                ElseIf .Concepto("31A").Cap2 <> 0 Then
                    .Concepto("31A").Total = .Concepto("31A").Cap2
                ElseIf .Concepto("31A").Cap3 <> 0 Then
                    .Concepto("31A").Total = .Concepto("31A").Cap3
                End If
                .Concepto("31A").Exento = 0.0
                .Concepto("31A").Gravado = .Concepto("31A").Total - .Concepto("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function
    Public Function p_34A_CANASTANAVIDENA2020(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' When not captured, Total keeps whatever value it arrived with, and all of it is
                ' taxable.
                If .Concepto("34A").Capturado Then
                    .Concepto("34A").Total = .Concepto("34A").Cap1
                End If
                .Concepto("34A").Exento = 0.0
                .Concepto("34A").Gravado = .Concepto("34A").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_34A_CANASTANAVIDENA2020 : " & ex.Message)
        End Try
    End Function
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Const DIAS_MES = 30
            ' AplicaUma must be exactly "SI" to use UMA. Any other value falls back to the minimum
            ' wage.
            Dim mUMA As Double = IIf(mCONCEPTOS.Concepto("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mEXENTO_UMA As Double = IIf(mCONCEPTOS.Concepto("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' DIAS TS, INCAP STPS
            Dim mST As Double = mCONCEPTOS.Concepto("DINCAP").Total + mCONCEPTOS.Concepto("DIAST").Total + mCONCEPTOS.Concepto("DIASM").Total
            Dim mOT As Double = mCONCEPTOS.Concepto("DIASF").Total + mCONCEPTOS.Concepto("DIASO").Total + mCONCEPTOS.Concepto("DIASP").Total + mCONCEPTOS.Concepto("DIASR").Total + mCONCEPTOS.Concepto("DIASS").Total
            Dim DNOM As Double = mCONCEPTOS.Concepto("DNOM").Total + mST
            ' The cap is the daily base times paid days plus sick and work-risk days. For example,
            ' a base of 100 over 15 days gives 1,500.
            Dim TOPE As Double = mUMA * DNOM
            With mCONCEPTOS.Concepto("40")
                If .Capturado Then
                    .Total = .Cap1
                Else
                    ' Workers listed in Trab_p_punt leave before Exento, Gravado and EX40 are
                    ' written, so those keep their incoming values. Keys are matched between
                    ' commas.
                    If InStr(gPARAMS02.Trab_p_punt, "," & mTRABAJADOR.Clave.Trim & ",") Then Exit Function
                    Dim DIAS_LAB As Double
                    ' Any value other than "NO" pays on active days without subtracting absences.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' DIAS VIGENTES - DESCUENTO POR AUSENCIAS
                        DIAS_LAB = (mCONCEPTOS.Concepto("DVIG").Total + mCONCEPTOS.Concepto("SEPD").Total + mCONCEPTOS.Concepto("DPEND").Total + mST - mCONCEPTOS.Concepto("DAUS").Total)
                    Else
                        ' DIAS VIGENTES - SIN DESCUENTOS
                        DIAS_LAB = (mCONCEPTOS.Concepto("DVIG").Total + mCONCEPTOS.Concepto("SEPD").Total + mCONCEPTOS.Concepto("DPEND").Total + mST)
                    End If
                    Dim DIAS_PAGO As Double = 0
                    ' Only categories starting with Q (15 days) or S (7 days) set the divisor. A
                    ' fixed period amount is prorated by days, e.g. 1,500 / 15 * 12 = 1,200.
                    Select Case Mid(mPERIODO.Categoria, 1, 1)
                        Case "Q"
                            DIAS_PAGO = 15
                        Case "S"
                            DIAS_PAGO = 7
                    End Select
                    Dim mPAGO_SD As Double = (mTRABAJADOR.SueldoDiario * DIAS_LAB) + mCONCEPTOS.Concepto("21").Total + mCONCEPTOS.Concepto("02G").Total + mCONCEPTOS.Concepto("02Q").Total + mCONCEPTOS.Concepto("02R").Total
                    ' Category C uses the Cp/Cc parameters and every other category uses Sp/Sc.
                    ' The percentage of pay wins over the fixed amount when both are set.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioPuntualidadCp > 0 Then
                            .Total = mPAGO_SD * gPARAMS02.PremioPuntualidadCp
                        ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                            .Total = gPARAMS02.PremioPuntualidadCc / DIAS_PAGO * DIAS_LAB
                        End If
                    Else
                        If gPARAMS02.PremioPuntualidadSp > 0 Then
                            .Total = mPAGO_SD * gPARAMS02.PremioPuntualidadSp
                        ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                            .Total = gPARAMS02.PremioPuntualidadSc / DIAS_PAGO * DIAS_LAB
                        End If
                    End If
                    ' Only the computed path is capped. A captured Cap1 is paid as entered.
                    If .Total >= TOPE Then .Total = TOPE '(V2.2.4.16 ENERO 2020)
                End If
                ' This bonus is always fully taxable, and EX40 mirrors the zero exemption.
                .Exento = 0.0
                .Gravado = .Total
                mCONCEPTOS.Concepto("EX40").Total = .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Const DIAS_MES = 30
            Dim mUMA As Double = IIf(mCONCEPTOS.Concepto("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mEXENTO_UMA As Double = IIf(mCONCEPTOS.Concepto("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' DIAS TS, INCAP STPS
            Dim mST As Double = mCONCEPTOS.Concepto("DINCAP").Total + mCONCEPTOS.Concepto("DIAST").Total + mCONCEPTOS.Concepto("DIASM").Total
            Dim mOT As Double = mCONCEPTOS.Concepto("DIASF").Total + mCONCEPTOS.Concepto("DIASO").Total + mCONCEPTOS.Concepto("DIASP").Total + mCONCEPTOS.Concepto("DIASR").Total + mCONCEPTOS.Concepto("DIASS").Total
            Dim DNOM As Double = mCONCEPTOS.Concepto("DNOM").Total + mST
            Dim TOPE As Double = mUMA * DNOM
            With mCONCEPTOS.Concepto("41")
                If .Capturado Then
                    .Total = .Cap1
                Else
                    '________________________________________________________________
                    'REVISO SI NO ES EMP DE PROG GEO
                    If InStr(gPARAMS02.Trab_p_asis, "," & mTRABAJADOR.Clave.Trim & ",") Then Exit Function
                    '________________________________________________________________
                    Dim DIAS_LAB As Double
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' DIAS VIGENTES - DESCUENTO POR AUSENCIAS
                        DIAS_LAB = (mCONCEPTOS.Concepto("DVIG").Total + mCONCEPTOS.Concepto("SEPD").Total + mCONCEPTOS.Concepto("DPEND").Total + mST - mCONCEPTOS.Concepto("DAUS").Total)
                    Else
                        ' DIAS VIGENTES - SIN DESCUENTOS
                        DIAS_LAB = (mCONCEPTOS.Concepto("DVIG").Total + mCONCEPTOS.Concepto("SEPD").Total + mCONCEPTOS.Concepto("DPEND").Total + mST)
                    End If
                    Dim DIAS_PAGO As Double = 0
                    Select Case Mid(mPERIODO.Categoria, 1, 1)
                        Case "Q"
                            DIAS_PAGO = 15
                        Case "S"
                            DIAS_PAGO = 7
                    End Select
                    Dim mPAGO_SD As Double = (mTRABAJADOR.SueldoDiario * DIAS_LAB) + mCONCEPTOS.Concepto("21").Total + mCONCEPTOS.Concepto("02G").Total + mCONCEPTOS.Concepto("02Q").Total + mCONCEPTOS.Concepto("02R").Total
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioAsistenciaCp > 0 Then
                            .Total = mPAGO_SD * gPARAMS02.PremioAsistenciaCp
                        ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaCc / DIAS_PAGO * DIAS_LAB
                        End If
                    Else
                        ' In this branch the fixed amount Sc is checked before the percentage Sp,
                        ' the reverse of the C branch and of p_40.
                        If gPARAMS02.PremioAsistenciaSc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaSc / DIAS_PAGO * DIAS_LAB
                        ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                            .Total = mPAGO_SD * gPARAMS02.PremioAsistenciaSp
                        End If
                    End If
                    If .Total >= TOPE Then .Total = TOPE '(V2.2.4.16 ENERO 2020)
                End If
                .Exento = 0.0
                .Gravado = .Total
                mCONCEPTOS.Concepto("EX41").Total = .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        Try
            'NUEVA FORMA DE CALCULAR FONDO DE AHORRO - FEB. 18,2013
            ' 1. EL 13% PAGARLO POR MES SOBRE 10 MESES
            ' 2. DIVIDIRLO DENTRO DE 30 PARA PAGARLO O TOMARLO POR DIA LABORADO
            Const DIAS_MES = 30
            Dim TRAB As Double = 0
            Dim DIASO As Double = 0
            Dim MODO As String = MOD_CALCULO
            With mPERIODO
                With mTRABAJADOR
                    With mANUALES
                        ' Only the innermost With applies, so every bare .Concepto below reads
                        ' mCONCEPTOS, never mANUALES, mTRABAJADOR or mPERIODO.
                        With mCONCEPTOS
                            Dim mPORCING As Double = IIf(mCONCEPTOS.Concepto("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim mEXENTO_UMA As Double = IIf(mCONCEPTOS.Concepto("42").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim mST As Double = mCONCEPTOS.Concepto("DINCAP").Total + mCONCEPTOS.Concepto("DIAST").Total + mCONCEPTOS.Concepto("DIASM").Total
                            Dim mNETO As Double = 0.0
                            Dim DVAC As Double = 0.0
                            Dim mTOPE_MENSUAL As Double = 0.0
                            Dim mEXENTO_MENSUAL As Double = 0.0
                            ' CALCULAR EL TOPE MENSUAL PARA ACUMULAR MES ANTERIOR + MES ACTUAL
                            DVAC = .Concepto("DVAC").Total
                            ' Settlement mode leaves vacation days out of the monthly cap.
                            If MOD_CALCULO = "F" Then
                                DVAC = 0.0
                            End If
                            mTOPE_MENSUAL = ((mPORCING * DIAS_MES) * 10 * 0.13)
                            ' Example with a base of 100: 100 * 30 * 10 * 0.13 = 3,900 a month,
                            ' 130 a day, so 15 counted days cap the fund at 1,950.
                            mTOPE_MENSUAL = ((mTOPE_MENSUAL / 30) * (.Concepto("DNOM").Total + DVAC + .Concepto("SEPD").Total + .Concepto("DPEND").Total + .Concepto("DIASO").Total))
                            ' Uses the exemption base, which may differ from the cap base above,
                            ' minus the exemption already taken this month, and never goes below
                            ' 0.
                            mNETO = ((mEXENTO_UMA * DIAS_MES) * 10 * 0.13)
                            mNETO -= mANUALES.Concepto("EX42").AcumuladoMensual
                            mNETO = IIf(mNETO <= 0, 0, mNETO)
                            ' CALCULAR EL FONDO TOTAL E IMPORTE EXENTO PARA EL MES ACTUAL...
                            Dim mFONDO_TOTAL As Double = 0.0
                            Dim DIASREAL As Integer
                            DIASREAL = mPERIODO.Dias
                            If .Concepto("42").Capturado Then
                                .Concepto("42").Total = .Concepto("42").Cap1
                                mFONDO_TOTAL = .Concepto("42").Total
                                ' A captured amount is split only against the remaining monthly
                                ' exemption and is not limited by the monthly cap.
                                If mFONDO_TOTAL > mNETO Then
                                    .Concepto("42").Exento = mNETO
                                Else
                                    .Concepto("42").Exento = mFONDO_TOTAL
                                End If
                                If MOD_CALCULO = "F" And .Concepto("42").IsFiniquito = False Then
                                    mFONDO_TOTAL = 0.0
                                    .Concepto("42").Cap1 = mFONDO_TOTAL
                                    .Concepto("42").Cap2 = mFONDO_TOTAL
                                    .Concepto("42").Cap3 = mFONDO_TOTAL
                                    .Concepto("42").Total = mFONDO_TOTAL
                                    .Concepto("42").Capturado = False
                                End If
                            Else
                                ' Departments and positions in these lists leave without touching
                                ' concept 42 or PSGR. Each list must be wrapped in commas so the
                                ' first and last keys match.
                                If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then Exit Function
                                If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then Exit Function
                                ' CALCULAR DIAS - ANTES
                                Dim DIAS_LAB As Double = .Concepto("DVIG").Total + DVAC + .Concepto("SEPD").Total + .Concepto("DPEND").Total + mST
                                TRAB = DVAC + .Concepto("DIASC").Total + .Concepto("DPEND").Total + .Concepto("SEPD").Total + mST
                                ' Absences are reduced by DIASO days before being subtracted. For
                                ' example, DVIG 15, TRAB 0, DAUS 2 and DIASO 1 give 15 - 1 = 14
                                ' days.
                                DIASO = .Concepto("DAUS").Total - .Concepto("DIASO").Total

                                ' CALCULAR DIAS - AHORA
                                DIAS_LAB = (.Concepto("DVIG").Total + TRAB) - DIASO
                                ' Clamping to 0 keeps heavy absences from producing a negative
                                ' fund amount.
                                If DIAS_LAB <= 0 Then DIAS_LAB = 0
                                '-------------------------------------------------------------------------------
                                ' RQ2379-SE MODIFICA CALCULOS DE BONO POR DISEÑO Y FONDO DE AHORRO
                                ' 01/04/2021
                                '-------------------------------------------------------------------------------
                                Dim CPTE_PORCENTAJE As Double
                                ' Worker types starting with "S" use FondoAhorroSp, and all others
                                ' use FondoAhorroCp.
                                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                    CPTE_PORCENTAJE = gPARAMS02.FondoAhorroSp
                                Else
                                    CPTE_PORCENTAJE = gPARAMS02.FondoAhorroCp
                                End If
                                mFONDO_TOTAL = (((mTRABAJADOR.SueldoDiario * DIAS_LAB) + mCONCEPTOS.Concepto("21").Total + mCONCEPTOS.Concepto("02R").Total) * CPTE_PORCENTAJE)
                                '-------------------------------------------------------------------------------
                                .Concepto("42").Cap1 = DIAS_LAB
                                '-------------------------------------------------------------------------------
                                If MOD_CALCULO = "F" And .Concepto("42").IsFiniquito = False Then
                                    mFONDO_TOTAL = 0.0
                                    .Concepto("42").Cap1 = mFONDO_TOTAL
                                    .Concepto("42").Cap2 = mFONDO_TOTAL
                                    .Concepto("42").Cap3 = mFONDO_TOTAL
                                    .Concepto("42").Total = mFONDO_TOTAL
                                    .Concepto("42").Capturado = False
                                End If
                                ' The monthly cap is applied before the exempt split, so the
                                ' exempt part is taken from the capped amount. The captured path
                                ' above is never capped this way.
                                If mFONDO_TOTAL > mTOPE_MENSUAL Then mFONDO_TOTAL = mTOPE_MENSUAL

                                If mFONDO_TOTAL > mNETO Then
                                    .Concepto("42").Exento = mNETO
                                Else
                                    .Concepto("42").Exento = mFONDO_TOTAL
                                End If
                            End If
                            .Concepto("42").Total = mFONDO_TOTAL
                            .Concepto("EX42").Total = .Concepto("42").Exento
                            ' PSGR is added to, not assigned, so the taxable part of the fund
                            ' accumulates with whatever other concepts put there.
                            mCONCEPTOS.Concepto("PSGR").Total += (.Concepto("42").Total - .Concepto("EX42").Total)


                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Concepto("44")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    ' AQUI TOMAR EL TOTAL - ACUMULADO...YA SE CALCULA EN LA SECCION DE SALDOS
                    If mSALDOS.Concepto("54") IsNot Nothing Then
                        .Total = mSALDOS.Concepto("54").Saldo
                    End If
                End If
                .Exento = 0.0
                .Gravado = 0.0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Concepto("44A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    ' AQUI TOMAR EL TOTAL - ACUMULADO...YA SE CALCULA EN LA SECCION DE SALDOS
                    If mSALDOS.Concepto("54A") IsNot Nothing Then
                        .Total = mSALDOS.Concepto("54A").Saldo
                    End If
                End If
                .Exento = 0.0
                .Gravado = 0.0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' If all captures are 0, Total keeps its previous value, but 44, 44A and 28 are
                ' still zeroed below.
                If .Concepto("44Z").Capturado Then
                    If .Concepto("44Z").Cap1 <> 0 Then
                        .Concepto("44Z").Total = .Concepto("44Z").Cap1
                    ElseIf .Concepto("44Z").Cap2 <> 0 Then
                        .Concepto("44Z").Total = .Concepto("44Z").Cap2
                    ElseIf .Concepto("44Z").Cap3 <> 0 Then
                        .Concepto("44Z").Total = .Concepto("44Z").Cap3
                    End If
                Else
                    ' Must run after 44, 44A and 28 are set. Their amounts are folded into 44Z and
                    ' then zeroed, so the payment is counted only once.
                    .Concepto("44Z").Total = .Concepto("44").Total + .Concepto("44A").Total + .Concepto("28").Total
                End If
                .Concepto("44").Total = 0.0
                .Concepto("44A").Total = 0.0
                .Concepto("28").Total = 0.0
                .Concepto("44Z").Exento = 0.0
                .Concepto("44Z").Gravado = 0.0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function
End Class
