' Computes the payroll deduction concepts for one worker in one period. It reads and writes
' entries of a shared concept collection keyed by code strings, and each method follows the same
' pattern: when a concept is marked as captured, its Total comes from a captured field (usually
' Cap1). Otherwise the Total is derived from other concepts' Totals, worker fields, global
' parameters in gPARAMS02, or rows selected from the global DataTables. Several methods read
' Totals that other code must already have set (45, 42, PERC, 51, 52, NOGR, day concepts), and
' some write into other concepts (45, 54A, PGR1), so call order matters. No method returns a
' value; results travel only through the collection, and each method catches its own exceptions
' and shows them in a message box.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports System.Math
Partial Public Class CLS_BRISATIX : Implements I_FORMULARIO

        ''' <summary>
        ''' When captured, Cap1 goes into both 53 and 45. When not captured, 53 copies the Total of
        ''' 45, which must already be computed. Example: Cap1 = 200 leaves both Totals at 200.
        ''' </summary>
        Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) '<-- nombres iguales en todos

            Try

                With mCONCEPTOS

                    If .Item("53").Capturado = True Then

                        .Item("53").Total = .Item("53").Cap1
                        ' Overwriting 45 here means any later reader of 45 sees the captured
                        ' amount, not whatever 45 held before.
                        .Item("45").Total = .Item("53").Cap1 'temporal

                    Else

                        .Item("53").Total = .Item("45").Total

                    End If

                End With


            Catch ex As Exception

                ' Any exception, such as a code missing from the collection, is shown with the
                ' method name and then swallowed; Totals assigned before the failure stay as they
                ' are.
                MessageBox.Show("d_53_VALES_DESPENSA_ : " + ex.Message)

            End Try

        End Function


        ''' <summary>
        ''' When captured, Total becomes Cap1; otherwise the existing Total is kept as it was. That
        ''' Total is then added into PGR1 and split with Exento fixed at 0, so Gravado always equals
        ''' Total.
        ''' </summary>
        Public Function d_53A_CUOTA_SIND_EXTRAORD(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            Try

                With mCONCEPTOS

                    If .Item("53A").Capturado = True Then

                        .Item("53A").Total = .Item("53A").Cap1

                    End If


                    ' This is an accumulation, not an assignment: PGR1 is not reset here, so
                    ' running this method twice in one calculation adds the amount twice. Example:
                    ' Total 150 adds 150 to PGR1.
                    .Item("PGR1").Total += .Item("53A").Total


                    .Item("53A").Exento = 0
                    .Item("53A").Gravado = .Item("53A").Total - .Item("53A").Exento

                End With

            Catch ex As Exception

                MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD : " + ex.Message)

            End Try

        End Function


        ''' <summary>
        ''' Same captured-or-keep rule as 53A: the Total is added into PGR1 and treated as fully
        ''' taxable (Exento 0, Gravado = Total).
        ''' </summary>
        Public Function d_53B_C_SINDICAL_ORDINARIA(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            Try

                With mCONCEPTOS

                    If .Item("53B").Capturado = True Then

                        .Item("53B").Total = .Item("53B").Cap1

                    End If


                    ' Accumulates into PGR1 like 53A does, so the order and number of calls that
                    ' touch PGR1 decide its final value.
                    .Item("PGR1").Total += .Item("53B").Total


                    .Item("53B").Exento = 0
                    .Item("53B").Gravado = .Item("53B").Total - .Item("53B").Exento

                End With

            Catch ex As Exception

                MessageBox.Show("d_53B_C_SINDICAL_ORDINARIA : " + ex.Message)

            End Try

        End Function

        ''' <summary>
        ''' Only a captured concept gets a value (Cap1). Otherwise the Total is left untouched, and
        ''' unlike 53A and 53B it is not added to PGR1.
        ''' </summary>
        Public Function d_53C_CUOTASINDPRODEFUNCION(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try

                With mCONCEPTOS

                    If .Item("53C").Capturado = True Then

                        .Item("53C").Total = .Item("53C").Cap1

                    End If


                End With

            Catch ex As Exception

                MessageBox.Show("d_53C_CUOTASINDPRODEFUNCION : " + ex.Message)

            End Try

        End Function


        ''' <summary>
        ''' A captured, nonzero Cap1 sets both 54 and 54A. A captured Cap1 of zero changes neither.
        ''' When not captured, both copy the Total of 42, which must be computed before this call.
        ''' </summary>
        Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

            Try

                With mCONCEPTOS

                    If .Item("54").Capturado = True Then


                        If .Item("54").Cap1 <> 0 Then

                            .Item("54").Total = .Item("54").Cap1
                            .Item("54A").Total = .Item("54").Cap1

                        End If


                    Else

                        .Item("54").Total = .Item("42").Total
                        .Item("54A").Total = .Item("42").Total

                    End If

                End With

            Catch ex As Exception

                MessageBox.Show("d_54_FONDO_AHORRO_ : " + ex.Message)

            End Try

        End Function


        ''' <summary>
        ''' The outer With on the worker is shadowed by the inner With on the concepts, so every
        ''' leading dot below refers to the concept collection.
        ''' </summary>
        Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try

                With mTRABAJADOR

                    With mCONCEPTOS

                        ' Captured takes Cap1. Otherwise the worker's basic kardex is loaded
                        ' first, and then the shared calculation receives the company, worker,
                        ' payroll type and period keys. It also gets the Totals of PERC, 51, 51A,
                        ' 52 and NOGR (which must be computed earlier), plus six literal zeros.
                        If .Item("55").Capturado = True Then

                            .Item("55").Total = .Item("55").Cap1

                        Else

                            mTRABAJADOR.LoadKardexBasico()
                            .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, mPERIODO.TipoNomina, mPERIODO.Clave, .Item("PERC").Total, .Item("51").Total, .Item("51A").Total, .Item("52").Total, 0, 0, 0, 0, 0, 0, .Item("NOGR").Total)

                        End If

                    End With

                End With

            Catch ex As Exception

                MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " + ex.Message)

            End Try

        End Function

        ''' <summary>
        ''' Same pattern as 53A: a captured Cap1 or the existing Total is added into PGR1 and marked
        ''' fully taxable.
        ''' </summary>
        Public Function d_55A_PENSION_ALIMENTICIA2(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            Try

                With mCONCEPTOS

                    If .Item("55A").Capturado = True Then

                        .Item("55A").Total = .Item("55A").Cap1

                    End If


                    .Item("PGR1").Total += .Item("55A").Total


                    .Item("55A").Exento = 0
                    .Item("55A").Gravado = .Item("55A").Total - .Item("55A").Exento

                End With

            Catch ex As Exception

                MessageBox.Show("d_55A_PENSION_ALIMENTICIA2 : " + ex.Message)

            End Try

        End Function


        ''' <summary>
        ''' The credit deduction Total is either captured or derived from the worker's credit type.
        ''' Types 1 and 4 use a percentage of the integrated salary, type 2 a fixed amount, and type
        ''' 3 a multiple of a daily factor. Each is prorated by credit days.
        ''' </summary>
        Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            Dim mC As CLS_CONCEPTO, mP As CLS_PERIODO, mT As CLS_TRABAJADORc, mSaldoInfonavit As Double, mDiasM As Double, mDiasT As Double
            Dim mFactorDesc As Double, mDiasC As Double, mSalMinDF As Double, mSBC_VSMDF As Double, mDescBimensual As Double, mFechas As Double
            Dim aDESCUENTOSINFONAVIT() As DataRow
            Dim mDESCUENTO_INFONAVIT As Double = 0

            Try

                mP = mPERIODO : mT = mTRABAJADOR
                mDiasM = Date.DaysInMonth(mP.FechaInicial.Year, mP.FechaInicial.Month)
                mDiasT = mP.Dias
                With mCONCEPTOS
                    mC = .Item("56")

                    ' When captured, the first nonzero of Cap1, Cap2 and Cap3 wins, and all three
                    ' zero gives 0. Example: Cap1 = 0 and Cap2 = 80 gives 80.
                    If mC.Capturado = True Then

                        If mC.Cap1 <> 0 Then

                            mC.Total = mC.Cap1

                        ElseIf mC.Cap2 <> 0 Then

                            mC.Total = mC.Cap2

                        ElseIf mC.Cap3 <> 0 Then

                            mC.Total = mC.Cap3

                        Else

                            mC.Total = 0

                        End If

                    Else

                        ' A movement type of 1 forces Total to 0. Other movement types are
                        ' computed only for credit types 1 to 4; any other credit type leaves
                        ' Total unchanged.
                        If mT.Tipo_mov_infonavit <> 1 Then

                            If mT.TipoCredito = 1 Or mT.TipoCredito = 2 Or mT.TipoCredito = 3 Or mT.TipoCredito = 4 Then

                                ' Proportional credits take the worker's stored credit days plus
                                ' the DFXV Total, floored at 0. The non-proportional branch
                                ' instead builds days from this period's day concepts.
                                If mT.InfonavitProporcional = True Then

                                    mDiasC = mT.DiasCalculoInfonavit + .Item("DFXV").Total

                                    Dim mcODIGOfa, mCodigoInc As String
                                    Dim aFALTAS() As DataRow
                                    Dim aINCAPACIDAD() As DataRow
                                    Dim NREG As Integer


                                    ' Counts the worker's absence records of types F, O, P, R and
                                    ' S between the credit start date and the period end; the
                                    ' dates are written into the filter in dd/MM/yyyy form.
                                    mcODIGOfa = "(cve146='" + mT.Clave.Trim + "') and (fha194>='" + Format(mT.FechaIniciaCredito, "dd/MM/yyyy") + "' and fha194<='" + Format(mP.FechaFinal, "dd/MM/yyyy") + "') and (tipo IN ('F','O','P','R','S'))"
                                    aFALTAS = MOD_TABLAS.gdtFALTAS.Select(mcODIGOfa)
                                    NREG = aFALTAS.Length

                                    ' Adds the incapacity records of types I, M and T over the
                                    ' same date range to the running count.
                                    mcODIGOfa = "(CLAVE_TRABAJADOR='" + mT.Clave.Trim + "') and (FECHA>='" + Format(mT.FechaIniciaCredito, "dd/MM/yyyy") + "' and FECHA<='" + Format(mP.FechaFinal, "dd/MM/yyyy") + "') and (tipo in ('I','M','T'))"
                                    aINCAPACIDAD = MOD_TABLAS.gdtINCAPACIDADES.Select(mcODIGOfa)
                                    NREG += aINCAPACIDAD.Length

                                    If mDiasC <= 0 Then mDiasC = 0

                                Else
                                    ' The credit days are the sum of the period's day concepts,
                                    ' capped at the period's days. Example: a sum of 16 in a
                                    ' 15-day period gives 15.
                                    mDiasC = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total + .Item("DFXV").Total + .Item("DIASZ").Total
                                    mDiasC = IIf(mDiasC > mDiasT, mDiasT, mDiasC)

                                End If

                                ' Types 1 and 4 are percentage credits. For grants on or before
                                ' the cutoff, the percentage is looked up in a table using the
                                ' integrated salary expressed in multiples of the daily base;
                                ' otherwise ValorCredito itself is the percentage.
                                If mT.TipoCredito = 1 Or mT.TipoCredito = 4 Then

                                    ' The cutoff date is 30 January 1998, built without depending
                                    ' on the current culture.
                                    If mTRABAJADOR.FechaOtorgamiento <= New Date(1998, 1, 30) Then

                                        '08/07/2023 se creo un paramatro para buscar la Tabla de Infonavit que no existe por factores salariales

                                        mSalMinDF = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                        ' The salary-to-base ratio picks the table row. Example:
                                        ' integrated salary 500 over a base of 100 gives 5.0.
                                        mSBC_VSMDF = mT.SueldoIntegrado / mSalMinDF

                                        ' The range is open below and closed above, so a ratio of
                                        ' 5.0 matches a row from 4 to 5, not one from 5 to 6.
                                        aDESCUENTOSINFONAVIT = MOD_TABLAS.gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & mSBC_VSMDF & " AND Rango_superior >= " & mSBC_VSMDF)

                                        ' With no matching row the percentage stays 0, and the
                                        ' Total computed below becomes 0.
                                        If aDESCUENTOSINFONAVIT.Length > 0 Then


                                            ' ValorCredito values of 20, 25 and 30 choose the
                                            ' matching table column; any other value is used
                                            ' directly as the percentage.
                                            If mT.ValorCredito = 20 Then
                                                mDESCUENTO_INFONAVIT = aDESCUENTOSINFONAVIT(0)("20%")
                                            ElseIf mT.ValorCredito = 25 Then
                                                mDESCUENTO_INFONAVIT = aDESCUENTOSINFONAVIT(0)("25%")
                                            ElseIf mT.ValorCredito = 30 Then
                                                mDESCUENTO_INFONAVIT = aDESCUENTOSINFONAVIT(0)("30%")
                                            Else
                                                mDESCUENTO_INFONAVIT = mT.ValorCredito
                                            End If

                                        End If

                                    Else
                                        mDESCUENTO_INFONAVIT = mT.ValorCredito
                                    End If

                                    ' Percentage times integrated salary times credit days, over
                                    ' 100. Example: 25 percent, salary 400 and 15 days gives 25 ×
                                    ' 6000 / 100 = 1500.
                                    .Item("56").Total = ((mDESCUENTO_INFONAVIT * (mT.SueldoIntegrado * mDiasC) / 100))

                                    mDescBimensual = mT.SueldoIntegrado * (mDESCUENTO_INFONAVIT / 100)

                                ElseIf mT.TipoCredito = 2 Then

                                    'DESCUENTO CUOTA FIJA
                                    mSaldoInfonavit = mT.ValorCredito
                                    ' When the credit starts inside this period, the credit days
                                    ' are first limited to the days from start to period end. DateDiff
                                    ' does not count the start day, so a start on the 10th with
                                    ' the period ending on the 15th gives 5.
                                    If mT.FechaIniciaCredito >= mP.FechaInicial And mT.FechaIniciaCredito <= mP.FechaFinal Then
                                        ' The credit days can only shrink here, never grow,
                                        ' because the smaller of the date difference and the
                                        ' existing days is kept.
                                        mFechas = DateDiff(DateInterval.Day, mT.FechaIniciaCredito, mP.FechaFinal)
                                        mDiasC = IIf(mFechas < mDiasC, mFechas, mDiasC)
                                    End If
                                    ' ValorCredito is doubled and spread over the bimester's days,
                                    ' then multiplied by credit days. Example: 1000 × 2 / 61 × 15
                                    ' ≈ 491.80.
                                    .Item("56").Total = mSaldoInfonavit * 2 / mP.Dias_Bim * mDiasC

                                    mFactorDesc = mT.ValorCredito / 30

                                ElseIf mTRABAJADOR.TipoCredito = 3 Then

                                    ' Type 3 multiplies ValorCredito by the configured factor when
                                    ' that factor is positive; otherwise it uses the UMA or
                                    ' minimum-wage daily value picked by the concept's AplicaUma
                                    ' flag.
                                    If gPARAMS02.FactorSubcidio > 0 Then

                                        Dim Factor As Double = gPARAMS02.FactorSubcidio

                                        'Descuento = Factor * SUBCIDIO DIARIO*2(bimestral)/dias bim * dias del credito
                                        mSaldoInfonavit = Factor * mT.ValorCredito * 2 / mP.Dias_Bim * mDiasC
                                        ' Example: factor 2, ValorCredito 30, a 60-day bimester
                                        ' and 15 days gives 2 × 30 × 2 / 60 × 15 = 30.
                                        .Item("56").Total = mSaldoInfonavit

                                        mFactorDesc = Factor * mT.ValorCredito / 30

                                    Else

                                        '08/07/2023 tambien aqui se cambio por uma o salario minimo
                                        mSalMinDF = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                        'Descuento = SUBCIDIO DIARIO*2(bimestral)/dias bim * dias del credito
                                        mSaldoInfonavit = mSalMinDF * mT.ValorCredito * 2 / mP.Dias_Bim * mDiasC

                                        ' Same proration as the factor branch, with the daily base
                                        ' in place of the factor. A Dias_Bim of zero would divide
                                        ' by zero and fall into the catch.
                                        .Item("56").Total = mSaldoInfonavit

                                        mFactorDesc = mSalMinDF * mT.ValorCredito / 30
                                    End If

                                End If

                                If mP.IsBimestreFin Then

                                End If

                            End If

                        Else
                            .Item("56").Total = 0
                        End If

                    End If


                End With

            Catch ex As Exception

                MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " + ex.Message)

            End Try

        End Function

        ''' <summary>
        ''' Takes the first nonzero of Cap1, Cap2 and Cap3 without checking Capturado. If all three
        ''' are zero, the existing Total is kept rather than reset to 0, unlike concept 56.
        ''' </summary>
        Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try

                With mCONCEPTOS

                    If .Item("56A").Cap1 <> 0 Then

                        .Item("56A").Total = .Item("56A").Cap1

                    ElseIf .Item("56A").Cap2 <> 0 Then

                        .Item("56A").Total = .Item("56A").Cap2

                    ElseIf .Item("56A").Cap3 <> 0 Then

                        .Item("56A").Total = .Item("56A").Cap3

                    End If

                End With

            Catch ex As Exception

                MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " + ex.Message)

            End Try

        End Function

        ''' <summary>
        ''' Same first-nonzero rule as 56A: all-zero captures leave the existing Total untouched.
        ''' </summary>
        Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            Try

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

                MessageBox.Show("p_56C_ComplementoInfonavit : " + ex.Message)

            End Try

        End Function
        '*******************************************************************************************************************************************
        '
        '
        Public Function d_57A_FONACOT2(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            ' A captured Cap1 or the existing Total is marked fully exempt with Gravado 0, the
            ' opposite split from 53A, 53B and 55A. Nothing is added to PGR1.
            Try

                With mCONCEPTOS

                    If .Item("57A").Capturado = True Then

                        .Item("57A").Total = .Item("57A").Cap1

                    End If

                    .Item("57A").Exento = .Item("57A").Total
                    .Item("57A").Gravado = 0

                End With

            Catch ex As Exception

                MessageBox.Show("d_57A_FONACOT2 : " + ex.Message)

            End Try

        End Function

        '********************************************************************************************

        Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try

                With mCONCEPTOS

                    ' Resetting first means a worker who meets none of the conditions below ends
                    ' with 0 instead of a leftover Total.
                    .Item("58").Total = 0
                    If .Item("58").Capturado = True Then

                        If .Item("58").Cap1 <> 0 Then

                            .Item("58").Total = .Item("58").Cap1

                        Else

                            .Item("58").Total = 0

                        End If

                    Else

                        ' The automatic fee needs a period category starting with S and a worker
                        ' CategoriaFactor of S. It is also skipped when any of 46A to 46D has a
                        ' Total, since their sum must be exactly zero.
                        If Mid(mPERIODO.Categoria, 1, 1) = "S" AndAlso mTRABAJADOR.CategoriaFactor.Trim = "S" Then

                            If (.Item("46A").Total + .Item("46B").Total + .Item("46C").Total + .Item("46D").Total) = 0 Then

                                ' A nonzero per-position rate is applied to the sum of the salary,
                                ' commission and overtime concepts listed below. Otherwise the
                                ' flat fee from the parameters is charged. Example: a base of 5000
                                ' at rate 0.01 gives 50.
                                If mTRABAJADOR.CuotaSindPuesto <> 0 Then

                                    Dim mBASE_CUOTA_SIND_PUES As Double = 0

                                    mBASE_CUOTA_SIND_PUES = .Item("01").Total + .Item("02").Total + .Item("20").Total

                                    'sales con comision

                                    mBASE_CUOTA_SIND_PUES += .Item("02A").Total + .Item("02B").Total + .Item("02C").Total
                                    mBASE_CUOTA_SIND_PUES += .Item("02D").Total + .Item("02E").Total + .Item("02F").Total
                                    mBASE_CUOTA_SIND_PUES += .Item("02G").Total + .Item("02H").Total + .Item("02I").Total

                                    'sales horas extras pagadas en nivel
                                    mBASE_CUOTA_SIND_PUES += .Item("02J").Total + .Item("02K").Total

                                    ' CuotaSindPuesto is used as a direct multiplier, not a
                                    ' percentage, so it must be stored as a fraction.
                                    .Item("58").Total = mBASE_CUOTA_SIND_PUES * mTRABAJADOR.CuotaSindPuesto

                                Else

                                    .Item("58").Total = gPARAMS02.CuotaSindicalMonto

                                End If

                            End If 'pagar

                        End If

                    End If

                End With

            Catch ex As Exception

                MessageBox.Show("d_58_CUOTA_SINDICAL_() : " + ex.Message)

            End Try

        End Function

        ''' <summary>
        ''' A captured Cap1 of zero gives 0. When not captured, the enrollment fee is charged only
        ''' to S workers whose annual PERC accumulation is still zero; all others keep their
        ''' existing Total.
        ''' </summary>
        Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

            Try

                With mCONCEPTOS

                    If .Item("58A").Capturado = True Then


                        If .Item("58A").Cap1 <> 0 Then

                            .Item("58A").Total = .Item("58A").Cap1

                        Else

                            .Item("58A").Total = 0

                        End If

                    Else

                        ' Plain And evaluates both sides, so mANUALES must contain PERC even for
                        ' workers who are not S.
                        If mTRABAJADOR.CategoriaFactor.Trim = "S" And mANUALES.Item("PERC").AcumuladoAnual = 0 Then

                            .Item("58A").Total = gPARAMS02.InscripcionSindical

                        End If

                    End If

                End With

            Catch ex As Exception

                MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " + ex.Message)

            End Try

        End Function

        ''' <summary>
        ''' Reset to 0 and then set to Cap1 only when captured, so an uncaptured concept always ends
        ''' at 0.
        ''' </summary>
        Public Function d_58B_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try
                With mCONCEPTOS

                    .Item("58B").Total = 0

                    If .Item("58B").Capturado = True Then

                        .Item("58B").Total = .Item("58B").Cap1

                    End If

                End With

            Catch ex As Exception

                MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " + ex.Message)

            End Try

        End Function


        ''' <summary>
        ''' After the reset, a captured Cap1 wins. Otherwise S workers in a month-end period pay 2
        ''' percent of daily salary times their DVIG plus DVAC days.
        ''' </summary>
        Public Function d_58C_CUOTA_POR_PORCENTAJE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

            Try

                With mCONCEPTOS

                    .Item("58C").Total = 0

                    If .Item("58C").Capturado = True Then

                        .Item("58C").Total = .Item("58C").Cap1

                    Else

                        If mTRABAJADOR.CategoriaFactor.Trim = "S" AndAlso mPERIODO.IsMesFin Then

                            Dim mVAC_VIG As Double = 0

                            mVAC_VIG = .Item("DVIG").Total + .Item("DVAC").Total

                            With mANUALES

                                Dim mVAC_VIG_MES As Double = .Item("DVIG").AcumuladoMensual

                            End With

                            ' Example: daily salary 300 with 15 days gives 300 × 15 × 0.02 = 90.
                            ' Outside a month-end period the Total stays 0.
                            .Item("58C").Total = (mTRABAJADOR.SueldoDiario * mVAC_VIG) * 0.02

                        End If

                    End If

                End With

            Catch ex As Exception

                MessageBox.Show("d_58C_CUOTA_POR_PORCENTAJE_ : " + ex.Message)

            End Try

        End Function

        '********************************************************************************************

        Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            ' The Total is reset to 0. A captured Cap1 wins; otherwise the meal charge is a
            ' per-day amount times the days counted below, charged only when the parameter enables
            ' it.
            Try

                With mCONCEPTOS

                    Dim mRES As Double

                    mRES = IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    Dim mUSO_COMEDOR As String
                    Dim aDatosEXtras() As DataRow
                    Dim mDias As Integer
                    Dim mFactor As Integer

                    mDias = mPERIODO.Dias
                    .Item("59").Total = 0
                    If .Item("59").Capturado = True Then

                        .Item("59").Total = .Item("59").Cap1

                    Else

                        ' CInt rounds half to even, so 2.5 days becomes 2. Working days are capped
                        ' at the period days before DPEND is added, so the final count can exceed
                        ' the period. Example: 16 capped to 15, plus 1 DPEND gives 16.
                        mFactor = CInt(.Item("DVIG").Total + .Item("DIASC").Total + .Item("DIASZ").Total + .Item("DVAC").Total)
                        mFactor = IIf(mFactor > mDias, mDias, mFactor)
                        mFactor = CInt(mFactor + mCONCEPTOS.Item("DPEND").Total)
                        ' Negative counts, for instance from a negative DPEND, are floored at 0
                        ' before being stored in Cap2.
                        mFactor = IIf(mFactor < 0, 0, mFactor)
                        .Item("59").Cap2 = mFactor

                        'OBTENER CAMPO USO_COMEDOR()
                        mUSO_COMEDOR = ""
                        ' A worker with no extra-data row, or a null uso_comedor, ends with an
                        ' empty value and is therefore charged. Only a trimmed value starting with
                        ' N, in either case, skips the charge.
                        aDatosEXtras = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "'")
                        If aDatosEXtras.Length > 0 Then
                            mUSO_COMEDOR = IIf(Not IsDBNull(aDatosEXtras(0).Item("uso_comedor")), aDatosEXtras(0).Item("uso_comedor"), "")
                        End If

                        If gPARAMS02.DescuentoComedor = True And Mid(mUSO_COMEDOR.Trim.ToUpper, 1, 1) <> "N" Then

                            ' Example: a per-day amount of 40 and 16 days gives 640.
                            .Item("59").Total = gPARAMS02.Alimentos * mFactor

                        End If

                    End If

                End With

            Catch ex As Exception

                MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " + ex.Message)

            End Try

        End Function

        ''' <summary>
        ''' When not captured, a charge applies only when the hire date falls inside the period,
        ''' inclusive. It is three days of salary capped at 350: a daily salary of 100 gives 300,
        ''' and 150 gives 350. Otherwise the Total is left untouched.
        ''' </summary>
        Public Function d_60_UNIFORME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try

                With mCONCEPTOS

                    If .Item("60").Capturado = True Then

                        .Item("60").Total = .Item("60").Cap1

                    Else

                        If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then

                            .Item("60").Total = IIf(mTRABAJADOR.SueldoDiario * 3 < 350, mTRABAJADOR.SueldoDiario * 3, 350)

                        End If

                    End If

                End With

            Catch ex As Exception

                MessageBox.Show("d_60_UNIFORME_ : " + ex.Message)

            End Try

        End Function

        ''' <summary>
        ''' Only captured values set the Total; otherwise it is kept as it was.
        ''' </summary>
        Public Function d_60A_SEGVIDAMONT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try

                With mCONCEPTOS

                    If .Item("60A").Capturado = True Then

                        .Item("60A").Total = .Item("60A").Cap1

                    End If

                End With

            Catch ex As Exception

                MessageBox.Show("d_60A_SEGVIDAMONT_() : " + ex.Message)

            End Try

        End Function

        ''' <summary>
        ''' Ignores Capturado and always overwrites the Total as daily salary times Cap1 plus Cap2.
        ''' Example: 200 × 3 + 50 = 650. Empty captures give 0.
        ''' </summary>
        Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try

                Dim mTRA As CLS_TRABAJADORc
                Dim mCON As CLS_COLLECTION_CONCEPTOS

                mTRA = mTRABAJADOR
                mCON = mCONCEPTOS
                mCON.Item("61").Total = (mTRA.SueldoDiario * mCON.Item("61").Cap1) + mCON.Item("61").Cap2

            Catch ex As Exception

                MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " + ex.Message)

            End Try

        End Function

        ''' <summary>
        ''' Only a captured Cap1 sets the Total; an uncaptured loan keeps whatever Total it already
        ''' had.
        ''' </summary>
        Public Function d_63A_PRESTAMO_PERSONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try

                With mCONCEPTOS


                    If .Item("63A").Capturado = True Then

                        .Item("63A").Total = .Item("63A").Cap1

                    End If

                End With


            Catch ex As Exception

                MessageBox.Show("d_63A_PRESTAMO_PERSONAL_ : " + ex.Message)

            End Try

        End Function

    End Class
