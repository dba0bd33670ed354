' Computes the payroll deduction concepts 52 through 56 for one worker and period by writing
' Total, and for some codes Exento and Gravado, into the concept collection passed in, which every
' function reads and updates by concept code. Most functions share one pattern: a manually
' captured concept takes its captured amount, and otherwise the total is derived from other
' concepts, rate tables or worker data. Because totals are read from other codes, call order
' matters: 45 before d_53, d_53 before d_53D, 42 before d_54, and d_52 before d_52A, d_55 and
' d_56. Each function catches any exception, shows it in a message box and returns, leaving the
' totals already written in place.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_CALCULO

Partial Public Class CLS_CRYSTAL_CUN2
    Implements I_FORMULARIO


    ''' <summary>
    ''' Builds concept 52 from the integrated daily salary, the newest rate row in dbPORCIMSS and
    ''' several day counts, and also writes the 52A subtotal. A captured concept skips the whole
    ''' calculation.
    ''' </summary>
    Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                ByVal operacion As String _
                )
        Try
            'SALUD 1.12738-1.18825
            Dim Concepto As CLS_CONCEPTO
            Dim Periodo As CLS_PERIODO
            Dim Trabajador As CLS_TRABAJADORc
            Dim conceptos As CLS_COLLECTION_CONCEPTOS
            Dim Canuales As CLS_COLLECTION_CONCEPTOS
            Dim dw As DataRow()

            Dim Monto, PorcCPT, PorcPDT, PorcCRPT, PorcIVT, PorcCVT, PorcCVST, PorcIVST As Double
            Dim dInicioCarencia, nIvm, Horas, LimiteSMG, Uma, Uma_Cve As Double
            Dim CtoExcesoSup, CtoExcesoInf, CtoPrestDinero, CtoGasMed, CtoGasMedInf, CtoInvValm, CtoInvValm_ As Double
            Dim CtoCesEjeProlon, CtoCesEjeProlonInf, CtoCesVejez, CtoCesVejezInf As Double
            Dim nCvSTIvm, nIvSTIvm, aCVST, aIVST, nCV, nIV As Integer
            Dim CVST, IVST, GMED, IV, CV As Integer
            Dim dias As Integer
            Dim extra As Integer
            conceptos = mCONCEPTOS
            Trabajador = mTRABAJADOR
            Canuales = mANUALES
            ' The daily base is the UMA when concept 52 has AplicaUma set to "SI", and the DF
            ' minimum wage otherwise; every cap and threshold below is a multiple of it.
            Uma = IIf(conceptos("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Uma_Cve = IIf(conceptos("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim dd As Integer
            ' Days in the month of the period start; only the 31-day case matters, for the extra
            ' day granted further down.
            dd = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))

            Dim diasDescontar As Integer
            diasDescontar = Canuales("DAUS").AcumuladoMensual
            diasDescontar = diasDescontar - (Canuales("DINCAP").AcumuladoMensual + _
                                          Canuales("DIASM").AcumuladoMensual + _
                                          Canuales("DIAST").AcumuladoMensual)
            If dias >= 7 Then
                diasDescontar = diasDescontar - 7
            Else
                diasDescontar = 0
            End If

            Dim diasDescontarBimestre As Integer
            ' Day adjustment for the current period: DAUS minus the DINCAP, DIASM and DIAST
            ' totals. Example: DAUS 3 and DINCAP 1 give 2. It lowers only the IV and CV day
            ' counts.
            diasDescontarBimestre = conceptos("DAUS").Total
            diasDescontarBimestre = diasDescontarBimestre - (conceptos("DINCAP").Total + _
                                                 conceptos("DIASM").Total + _
                                                 conceptos("DIAST").Total)

            Dim diasDescontarTotal As Integer
            diasDescontarTotal = diasDescontar + diasDescontarBimestre
            diasDescontarTotal = IIf(diasDescontarTotal < 0, 0, diasDescontarTotal)
            ' Base day count (DVIG plus DPEND). All five per-branch day counts below are derived
            ' from it.
            extra = conceptos("DVIG").Total + conceptos("DPEND").Total

            Dim tieneConfianza As Integer = 0
            ' Adds one day in a 31-day month when all of these hold: the category starts with Q or
            ' M, the period closes the month, the worker's factor category is "C", the global
            ' PagoConfianza flag is on, and the operation is "N". VB's And and Or evaluate every
            ' operand.
            If dd = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or _
                            Mid(mPERIODO.Categoria, 1, 1) = "M") And _
                            mPERIODO.IsMesFin And _
                            mTRABAJADOR.CategoriaFactor = "C" And _
                            gPARAMS02.PagoConfianza And _
                            operacion = "N" Then

                tieneConfianza = 1

            End If
            Concepto = mCONCEPTOS.Item("52")

            extra = extra + tieneConfianza

            ' CVST, IVST and GMED are all the base days minus the incapacity and absence totals.
            ' Example: extra 15, DINCAP 2, DIASM 0, DIAST 1 give 12 days.
            CVST = extra - (conceptos("DINCAP").Total + _
                            conceptos("DIASM").Total + _
                            conceptos("DIAST").Total)

            IVST = extra - (conceptos("DINCAP").Total + _
                            conceptos("DIASM").Total + _
                            conceptos("DIAST").Total)

            GMED = extra - (conceptos("DINCAP").Total + _
                            conceptos("DIASM").Total + _
                            conceptos("DIAST").Total)

            ' IV and CV also subtract the period adjustment. Continuing the example with an
            ' adjustment of 2 gives 10 days.
            IV = extra - diasDescontarBimestre - (conceptos("DINCAP").Total + _
                                                  conceptos("DIASM").Total + _
                                                  conceptos("DIAST").Total)

            CV = extra - diasDescontarBimestre - (conceptos("DINCAP").Total + _
                                                  conceptos("DIASM").Total + _
                                                  conceptos("DIAST").Total)

            ' Negative day counts are clamped to 0, so no branch can produce a negative cost.
            CVST = IIf(CVST < 0, 0, CVST)
            IVST = IIf(IVST < 0, 0, IVST)
            GMED = IIf(GMED < 0, 0, GMED)
            IV = IIf(IV < 0, 0, IV)
            CV = IIf(CV < 0, 0, CV)
            'NUEVO 28072018
            If Concepto.Capturado Then


                ' Captured amounts take precedence in the order Cap1, Cap2, Cap3. Only a Cap1
                ' capture is also added to DNOM, which d_56 later reads as days when computed
                ' non-proportionally.
                If Concepto.Cap1 <> 0 Then

                    Concepto.Total = Concepto.Cap1
                    mCONCEPTOS("DNOM").Total += Concepto.Cap1
                ElseIf Concepto.Cap2 <> 0 Then

                    Concepto.Total = Concepto.Cap2
                ElseIf Concepto.Cap3 <> 0 Then

                    Concepto.Total = Concepto.Cap3
                Else
                    Concepto.Total = 0.0
                End If

            Else
                ' A worker at or below the DF minimum wage gets 52 set to 0 and the function
                ' returns early, so 52A is not written on this path.
                If Trabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    conceptos("52").Total = 0
                    Exit Function
                End If

                Dim nGratif As Double
                Dim nPrimaDominical As Double
                nGratif = (conceptos("DVAC").Total * conceptos("21").Total + conceptos("30").Total) / 365
                nPrimaDominical = (conceptos("10").Total + conceptos("19").Total + conceptos("18").Total + conceptos("17").Total + conceptos("45").Total) / extra

                Dim sd As Double
                ' Integrated daily salary, the basis for every branch below.
                sd = Trabajador.SueldoIntegrado
                ' Picks the latest rate row dated up to the period's end, since rows are sorted by
                ' FECHA descending. If no row qualifies, every rate stays 0 and every branch yields 0.
                dw = dbPORCIMSS.Select("FECHA<=#" & Format(mPERIODO.FechaFinal, "MM/dd/yyyy") & "#", "FECHA DESC")
                If dw.Length > 0 Then

                    Dim d_ As DataRow
                    d_ = dw(0)

                    ' Null rate columns become 0. Rates are percentages and are divided by 100
                    ' when applied.
                    PorcCPT = IIf(Not IsDBNull(d_("cpt")), d_("cpt"), 0)
                    PorcPDT = IIf(Not IsDBNull(d_("pdt")), d_("pdt"), 0)
                    PorcCRPT = IIf(Not IsDBNull(d_("crpt")), d_("crpt"), 0)
                    PorcIVT = IIf(Not IsDBNull(d_("ivt")), d_("ivt"), 0)
                    PorcCVT = IIf(Not IsDBNull(d_("cvt")), d_("cvt"), 0)

                    ' The cvst and ivst columns are salary-multiple caps. They are stored in
                    ' Integer variables, so any fractional value is rounded on conversion.
                    nCvSTIvm = IIf(Not IsDBNull(d_("cvst")), d_("cvst"), 0)
                    nIvSTIvm = IIf(Not IsDBNull(d_("ivst")), d_("ivst"), 0)

                End If

                ' Only the salary above three times the daily base is charged. Example: sd 500 and
                ' Uma 100 give 200; at a 0.4 rate that is 0.8 per day, times 12 CVST days is 9.6.
                ' A salary under 3×Uma goes negative and is clamped to 0.
                CtoExcesoSup = (sd - (Uma * 3))
                CtoExcesoSup = (CtoExcesoSup * (PorcCPT / 100)) * CVST

                If CtoExcesoSup < 0 Then
                    CtoExcesoSup = 0
                End If

                ' Cash benefits and medical expenses apply to the full salary. Example: sd 500 at
                ' 0.25 gives 1.25 per day, times 12 IVST days is 15.
                CtoPrestDinero = (sd * (PorcPDT / 100)) * IVST
                CtoGasMed = (sd * (PorcCRPT / 100)) * GMED

                ' The IV base is capped at nIvSTIvm times the daily base. Example: a cap of 25×100
                ' = 2500 leaves sd 500 uncapped, so at 0.625 with 10 days the charge is
                ' 500×0.00625×10 = 31.25.
                If Trabajador.SueldoIntegrado >= (nIvSTIvm * Uma) Then

                    CtoInvValm = Uma * (nIvSTIvm) * (PorcIVT / 100) * (IV)

                Else
                    CtoInvValm = (Trabajador.SueldoIntegrado) * (PorcIVT / 100) * IV

                End If

                ' CV uses the same capping rule, with its own multiple nCvSTIvm and the cvt rate.
                If Trabajador.SueldoIntegrado >= (nCvSTIvm * Uma) Then

                    CtoCesVejez = Uma * (nCvSTIvm) * (PorcCVT / 100) * (CV)

                Else
                    CtoCesVejez = (Trabajador.SueldoIntegrado) * (PorcCVT / 100) * CV
                End If

                If CtoExcesoSup < 0 Then
                    CtoExcesoSup = 0
                End If

                '52 VARIABLE
                conceptos("52").Total = (CtoExcesoSup + _
                                         CtoPrestDinero + _
                                         CtoGasMed + _
                                         CtoInvValm + _
                                         CtoCesVejez)

                '52A CESENTIA VEJEZ
                conceptos("52A").Total = CtoInvValm + CtoCesVejez

            End If

        Catch ex As Exception
            ' On error the message is shown and any totals already assigned stay as they are.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Overrides 52A with Cap1 only when it is captured; otherwise the value d_52 stored is kept.
    ''' Exento and Gravado are always reset to 0, so this must run after d_52.
    ''' </summary>
    Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                )
        Try

            With mCONCEPTOS
                'NUEVO 28072018
                If .Item("52A").Capturado Then
                    .Item("52A").Total = .Item("52A").Cap1
                End If

                .Item("52A").Exento = 0.0
                .Item("52A").Gravado = 0.0
            End With
        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 52D has no derived value: a capture sets Total from Cap1, and Exento and Gravado are
    ''' always reset to 0.
    ''' </summary>
    Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
               )
        Try
            With mCONCEPTOS
                'NUEVO 28072018
                If .Item("52D").Capturado Then
                    .Item("52D").Total = .Item("52D").Cap1
                End If

                .Item("52D").Exento = 0.0
                .Item("52D").Gravado = 0.0
            End With
        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A capture writes Cap1 to both 53 and 45, so 45 mirrors the captured voucher amount.
    ''' Otherwise 53 copies 45, which must already be computed.
    ''' </summary>
    Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                )
        Try
            'VALES SMDF
            With mCONCEPTOS
                'NUEVO 28072018
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                    .Item("45").Total = .Item("53").Cap1
                Else

                    .Item("53").Total = .Item("45").Total
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as 52A: Cap1 only when captured, and Exento and Gravado always reset to 0.
    ''' </summary>
    Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                )
        Try
            With mCONCEPTOS
                'NUEVO 28072018
                If .Item("53A").Capturado Then
                    .Item("53A").Total = .Item("53A").Cap1
                End If

                .Item("53A").Exento = 0.0
                .Item("53A").Gravado = 0.0
            End With
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets the total; without a capture, 53B keeps whatever Total it already
    ''' had.
    ''' </summary>
    Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                )
        Try
            With mCONCEPTOS
                'NUEVO 28072018
                If .Item("53B").Capturado Then
                    .Item("53B").Total = .Item("53B").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-only rule as 53B: uncaptured, the existing Total is left unchanged.
    ''' </summary>
    Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
               )
        Try
            With mCONCEPTOS
                'NUEVO 28072018
                If .Item("53C").Capturado Then
                    .Item("53C").Total = .Item("53C").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Without a capture, 53D is 0.1% of 53. Example: 53 = 1000 gives 1. It therefore runs after
    ''' d_53.
    ''' </summary>
    Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                )
        Try
            With mCONCEPTOS
                'NUEVO 28072018
                If .Item("53D").Capturado Then
                    .Item("53D").Total = .Item("53D").Cap1
                Else
                    .Item("53D").Total = .Item("53").Total * 0.001
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A capture with Cap1 of 0 leaves both 54 and 54A untouched. Uncaptured, both copy 42, except
    ''' that payroll type 6 forces both to 0.
    ''' </summary>
    Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                )
        Try
            With mCONCEPTOS
                'NUEVO 28072018
                If .Item("54").Capturado Then
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If

                Else

                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                    If mPERIODO.TipoNomina = 6 Then
                        .Item("54").Total = 0
                        .Item("54A").Total = 0
                    End If
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only concept: Cap1 sets 54D, and otherwise the total is left as it was.
    ''' </summary>
    Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                )
        Try
            With mCONCEPTOS
                'NUEVO 28072018
                If .Item("54D").Capturado Then
                    .Item("54D").Total = .Item("54D").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uncaptured alimony is delegated to CLS_CONCEPTO.CalculaPensionAlimenticia. It receives the
    ''' worker and period keys, the PERC total, the legal deductions 51, 51B and 51C summed
    ''' together, 51A, 52 and NOGR, so all of these must be final before this runs.
    ''' </summary>
    Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
            )
        Try
            With mCONCEPTOS
                'NUEVO 28072018
                If .Item("55").Capturado Then
                    .Item("55").Total = .Item("55").Cap1
                Else
                    Dim nDeduc_Legales As Double
                    nDeduc_Legales = .Item("51").Total + .Item("51B").Total + .Item("51C").Total
                    ' The worker's basic kardex load is invoked before the shared pension
                    ' calculation.
                    mTRABAJADOR.LoadKardexBasico()
                    .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, mPERIODO.TipoNomina, mPERIODO.Clave, .Item("PERC").Total, _
                                                                       nDeduc_Legales, .Item("51A").Total, .Item("52").Total, _
                                                                       0, 0, 0, 0, _
                                                                       0, 0, .Item("NOGR").Total)
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the housing credit deduction 56 by credit type: a percentage of salary, a fixed
    ''' monthly amount or salary-multiple units, each scaled by a day count.
    ''' </summary>
    Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
            )
        'INFONAVIT.26502-.26760
        Try
            Dim Concepto As CLS_CONCEPTO
            Dim Periodo As CLS_PERIODO
            Dim Trabajador As CLS_TRABAJADORc
            Dim CtoCreditoInfonavit As Double
            Dim dias As Double
            Dim Uma As Double
            Dim sueldo As Double
            Dim datos() As DataRow
            Dim Porcentaje As Double = 0

            Periodo = mPERIODO
            Trabajador = mTRABAJADOR
            ' Here Uma is a month-length divisor, not a wage: 30 for factor category "C",
            ' otherwise the actual days in the period's month. Example: February for a non-C
            ' worker gives 28.
            Uma = IIf(Trabajador.CategoriaFactor.Trim = "C", 30, DateTime.DaysInMonth(Periodo.FechaInicial.Year, Periodo.FechaInicial.Month))

            Dim resta As Integer
            Dim query, status As String
            Dim drr() As DataRow
            Dim dd As Integer = 0
            ' Extra day under the same conditions as in d_52, except that the operation type is
            ' not checked.
            If DateTime.DaysInMonth(Periodo.FechaInicial.Year, Periodo.FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or _
                                 Mid(mPERIODO.Categoria, 1, 1) = "M") And _
                                 mPERIODO.IsMesFin And _
                                 mTRABAJADOR.CategoriaFactor = "C" And _
                                 gPARAMS02.PagoConfianza Then
                dd = 1
            End If

            Concepto = mCONCEPTOS.Item("56")
            'NUEVO 28072018
            If Concepto.Capturado Then


                ' Captured amounts take precedence in the order Cap1, Cap2, Cap3; if all are 0,
                ' Total becomes 0.
                If Concepto.Cap1 <> 0 Then

                    Concepto.Total = Concepto.Cap1
                ElseIf Concepto.Cap2 <> 0 Then

                    Concepto.Total = Concepto.Cap2
                ElseIf Concepto.Cap3 <> 0 Then

                    Concepto.Total = Concepto.Cap3
                Else
                    Concepto.Total = 0.0
                End If

            Else

                ' A movement type of 1 zeroes the deduction; credit types other than 1 to 4 leave
                ' Total unchanged.
                If mTRABAJADOR.Tipo_mov_infonavit = 1 Then 'Suspencion
                    Concepto.Total = 0
                Else

                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                        If mTRABAJADOR.InfonavitProporcional = True Then

                            ' In proportional mode, days start from DiasCalculoInfonavit and lose
                            ' one per absence row (types F, O, P, R, S) and per incapacity row (I,
                            ' M, T) from the credit start to the period end. Example: 15, 2
                            ' absences and 1 incapacity give 12. Doubling apostrophes keeps the
                            ' key valid inside the filter expression.
                            dias = mTRABAJADOR.DiasCalculoInfonavit
                            query = "(cve146='" & Trabajador.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(Trabajador.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(Periodo.FechaFinal, "dd/MM/yyyy") & "') and " & _
                                          "(tipo IN ('F','O','P','R','S'))"
                            drr = gdtFALTAS.Select(query)
                            resta = drr.Length
                            query = "(CLAVE_TRABAJADOR='" & Trabajador.Clave.Trim.Replace("'", "''") & "') and " & _
                                      "(FECHA>='" & Format(Trabajador.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(Periodo.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"

                            drr = gdtINCAPACIDADES.Select(query)
                            resta += drr.Length
                            dias = dias - resta
                            If dias <= 0 Then dias = 0
                        Else
                            ' In non-proportional mode, days are the DNOM, DVAC, DIASC, DPEND and
                            ' SEPD totals plus the extra day. DNOM may already include a Cap1
                            ' amount added by d_52.
                            dias = mCONCEPTOS("DNOM").Total + _
                                 mCONCEPTOS("DVAC").Total + _
                                 mCONCEPTOS("DIASC").Total + _
                                 mCONCEPTOS("DPEND").Total + _
                                 mCONCEPTOS("SEPD").Total
                            dias = dias + dd
                        End If

                        '           Cuota Fija
                        '        Porcentaje INFONAVIT
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then

                            ' Credits granted up to the cut-off look up their percentage in the
                            ' discount table by salary multiples; later credits use ValorCredito
                            ' directly.
                            If mTRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then
                                Dim UmaDescuento, FaccNumVeces As Double
                                Dim Temp() As DataRow

                                UmaDescuento = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' Salary expressed in multiples of the UMA or the minimum wage.
                                ' Example: 500 / 100 = 5 matches the row whose lower bound is
                                ' below 5 and whose upper bound is at least 5.
                                FaccNumVeces = mTRABAJADOR.SueldoIntegrado / UmaDescuento
                                Temp = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & FaccNumVeces & _
                                                                    " AND Rango_superior >= " & FaccNumVeces)
                                ' Credit values 20, 25 and 30 select the matching table column,
                                ' and any other value is used as the percentage itself. If no row
                                ' matches, Porcentaje stays 0 and the total is 0.
                                If Temp.Length > 0 Then
                                    If mTRABAJADOR.ValorCredito = 20 Then
                                        Porcentaje = Temp(0)("20%")
                                    ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                        Porcentaje = Temp(0)("25%")
                                    ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                        Porcentaje = Temp(0)("30%")
                                    Else
                                        Porcentaje = mTRABAJADOR.ValorCredito
                                    End If


                                End If
                            Else
                                Porcentaje = mTRABAJADOR.ValorCredito

                            End If

                            ' Example: 20% of 500 salary over 15 days is 20×7500/100 = 1500.
                            Concepto.Total = Porcentaje * (mTRABAJADOR.SueldoIntegrado * dias) / 100
                            sueldo = mTRABAJADOR.SueldoIntegrado
                            Dim Factor As Double
                            Factor = Porcentaje / 100


                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' The fixed monthly amount is prorated by month length. Example: 1500
                            ' / 30 × 15 days = 750.
                            Concepto.Total = (((mTRABAJADOR.ValorCredito) / Uma) * dias)
                            sueldo = (mTRABAJADOR.ValorCredito) / 30
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            ' Salary-multiple credits use FactorSubcidio as the daily base when it
                            ' is positive, and otherwise the UMA or minimum wage. The amount is
                            ' doubled for the bimester, then spread over the bimester's days.
                            ' Example: 100×10×2/61×15 ≈ 491.80.
                            If gPARAMS02.FactorSubcidio > 0 Then
                                Dim Factor As Double
                                Factor = gPARAMS02.FactorSubcidio
                                Concepto.Total = (Factor * mTRABAJADOR.ValorCredito * 2 / Periodo.Dias_Bim * dias)
                                sueldo = (Factor * mTRABAJADOR.ValorCredito / 30)
                            Else
                                Dim Uma_ As Double
                                Uma_ = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                Concepto.Total = (Uma_ * mTRABAJADOR.ValorCredito * 2 / Periodo.Dias_Bim * dias)
                                sueldo = (Uma_ * mTRABAJADOR.ValorCredito / 30)

                            End If
                        End If

                    End If
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Capture-only concept: Cap1 sets 56B when captured, and otherwise Total is unchanged.
    ''' </summary>
    Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
            )
        '56B REEMBOLSO INFONAVIT.26505-.26765
        Try
            With mCONCEPTOS
                'NUEVO 28072018
                If .Item("56B").Capturado Then
                    .Item("56B").Total = .Item("56B").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' There is no Capturado check; the first nonzero of Cap1, Cap2 and Cap3 wins. If all are 0,
    ''' Total is left as it was rather than set to 0.
    ''' </summary>
    Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
              ByVal mPERIODO As CLS_PERIODO, _
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
              )
        Try


            With mCONCEPTOS
                'NUEVO 28072018
                If .Item("56A").Cap1 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap1
                ElseIf .Item("56A").Cap2 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap2
                ElseIf .Item("56A").Cap3 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero rule as 56A, applied to 56C. With no nonzero capture, the existing Total
    ''' remains.
    ''' </summary>
    Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
            )
        Try
            'NUEVO 28072018
            With mCONCEPTOS
                If .Item("56C").Cap1 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap1
                ElseIf .Item("56C").Cap2 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap2
                ElseIf .Item("56C").Cap3 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap3
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function

End Class
